' Maps one visit-detail row of a contract to an object and saves it through stored procedures
' called with the Enterprise Library Database class. Loading by id fills both the public a_ fields
' and the private m_ snapshot. Callers edit the a_ fields, then insert or update, and the update
' sends only fields that differ from the snapshot and refreshes it on success. The
' String-returning write methods report failure as message text, while the loading constructor and
' the DataTable queries throw wrapped exceptions. In the shared queries, a non-empty eid argument
' switches to the _m variant of each procedure, which also receives @p_eid.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
    ''' <summary>
    ''' Marked serializable so the a_ and m_ fields travel with the object, which lets a pending
    ''' edit and its snapshot survive a round trip together.
    ''' </summary>
    <System.Serializable()>
    Public Class cnt_contratoDetalleVisita
        ''' <summary>
        ''' atributo para almacenar  la contrato CONTRATO_VISITA reg
        ''' </summary>
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' Public a_ fields hold the values the caller edits. The matching private m_ fields
        ''' further down keep the values as loaded or last saved, and f_strActualizar compares the two.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_contratoDetalleVisita As String = ""
        Public a_str_contratoDetalleVisita_codigo As String = ""
        Public a_int_frecuencia As Integer = 0
        Public a_dbl_cadaN As Double = 0.0
        Public a_int_dia As Integer = 0
        Public a_int_estrategia As Integer = 0
        Public a_bol_porTrabajo As Boolean = False
        Public a_bol_incluirMenores As Boolean = False
        Public a_int_aproximarA As Integer = 0
        Public a_dat_fecha_ff As DateTime = Now()
        Public a_int_id_contrato As Integer = 0

        ''' <summary>
        ''' Filled only by f_str_enlazarAuxiliares; neither insert nor update sends it.
        ''' </summary>
        Public a_str_contrato_aux As String = ""
        Public a_int_diaHabil As Integer = 0

        ' atributos privados
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_contratoDetalleVisita As String = ""
        Private m_str_contratoDetalleVisita_codigo As String = ""
        Private m_int_frecuencia As Integer = 0
        Private m_dbl_cadaN As Double = 0.0
        Private m_int_dia As Integer = 0
        Private m_int_estrategia As Integer = 0
        Private m_bol_porTrabajo As Boolean = False
        Private m_bol_incluirMenores As Boolean = False
        Private m_int_aproximarA As Integer = 0
        Private m_dat_fecha_ff As DateTime = Now()
        Private m_int_id_contrato As Integer = 0

        Private m_str_contrato_aux As String = ""
        Private m_int_diaHabil As Integer = 0
        ''' <summary>
        ''' uid and eid have no public field; they are set by the loading constructor or by
        ''' f_strInsertar and read back through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Set only by the constructors and sent as the acting user on every write this instance
        ''' makes.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' Database is not serialized with the object, and field initializers do not run on
        ''' deserialization, so a deserialized copy holds Nothing here until the insert, update,
        ''' activate or lookup methods recreate it.
        ''' </summary>
        <NonSerialized()> Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ''' <summary>
        ''' Builds an empty object with default values and no database row; call f_strInsertar to
        ''' create the row.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico ' id del usuario logueado (operación del sistema)
        End Sub
        Function f_str_getUid() As String
            Return m_str_uid
        End Function
        Function f_str_getEid() As String
            Return m_str_eid
        End Function
        Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Runs after a successful insert or update so the next f_strActualizar sends only later
        ''' edits; it does not copy active or contrato_aux, so f_strActualizar sets m_bol_active
        ''' itself.
        ''' </summary>
        Private Sub p_fijarCopia()
            m_int_id = a_int_id
            m_str_contratoDetalleVisita = a_str_contratoDetalleVisita
            m_str_contratoDetalleVisita_codigo = a_str_contratoDetalleVisita_codigo
            m_int_frecuencia = a_int_frecuencia
            m_dbl_cadaN = a_dbl_cadaN
            m_int_dia = a_int_dia
            m_int_estrategia = a_int_estrategia
            m_bol_porTrabajo = a_bol_porTrabajo
            m_bol_incluirMenores = a_bol_incluirMenores
            m_int_aproximarA = a_int_aproximarA
            m_dat_fecha_ff = a_dat_fecha_ff
            m_int_id_contrato = a_int_id_contrato
            m_int_diaHabil = a_int_diaHabil
        End Sub

        ''' <summary>
        ''' Loads the row with id p_id through reg_cnt_contratoDetalleVisita, filling each a_ field
        ''' and its m_ copy from the column of the same name.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)
            Dim dtr As SqlDataReader = Nothing
            ' m_db is already usable here because field initializers run before the constructor
            ' body.
            Dim dbCmd As DbCommand = m_db.GetSqlStringCommand("reg_cnt_contratoDetalleVisita")
            dbCmd.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico 'id del usuario logueado (operación del sistema)
            m_db.AddInParameter(dbCmd, "@p_id", DbType.Int32, p_id)
            Try
                dtr = m_db.ExecuteReader(dbCmd)
                ' If no row comes back nothing is thrown and every field keeps its default, so
                ' a_int_id stays 0, which is how a caller can tell the id was not found.
                If dtr.Read() Then
                    ' A column is copied only when its value is not DBNull, so a null column
                    ' leaves both a_ and m_ at their defaults, for example frecuencia stays 0.
                    If dtr("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = dtr("id")
                        m_int_id = a_int_id
                    End If
                    If dtr("uid").GetType().ToString() <> "System.DBNull" Then
                        m_str_uid = dtr("uid")
                    End If
                    If dtr("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = dtr("eid")
                    End If
                    If dtr("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = dtr("active")
                        m_bol_active = a_bol_active
                    End If
                    If dtr("contratoDetalleVisita").GetType().ToString() <> "System.DBNull" Then
                        a_str_contratoDetalleVisita = dtr("contratoDetalleVisita")
                        m_str_contratoDetalleVisita = a_str_contratoDetalleVisita
                    End If
                    If dtr("contratoDetalleVisita_codigo").GetType().ToString() <> "System.DBNull" Then
                        a_str_contratoDetalleVisita_codigo = dtr("contratoDetalleVisita_codigo")
                        m_str_contratoDetalleVisita_codigo = a_str_contratoDetalleVisita_codigo
                    End If
                    If dtr("frecuencia").GetType().ToString() <> "System.DBNull" Then
                        a_int_frecuencia = dtr("frecuencia")
                        m_int_frecuencia = a_int_frecuencia
                    End If
                    If dtr("cadaN").GetType().ToString() <> "System.DBNull" Then
                        a_dbl_cadaN = dtr("cadaN")
                        m_dbl_cadaN = a_dbl_cadaN
                    End If
                    If dtr("dia").GetType().ToString() <> "System.DBNull" Then
                        a_int_dia = dtr("dia")
                        m_int_dia = a_int_dia
                    End If
                    If dtr("estrategia").GetType().ToString() <> "System.DBNull" Then
                        a_int_estrategia = dtr("estrategia")
                        m_int_estrategia = a_int_estrategia
                    End If
                    If dtr("porTrabajo").GetType().ToString() <> "System.DBNull" Then
                        a_bol_porTrabajo = dtr("porTrabajo")
                        m_bol_porTrabajo = a_bol_porTrabajo
                    End If
                    If dtr("incluirMenores").GetType().ToString() <> "System.DBNull" Then
                        a_bol_incluirMenores = dtr("incluirMenores")
                        m_bol_incluirMenores = a_bol_incluirMenores
                    End If
                    If dtr("aproximarA").GetType().ToString() <> "System.DBNull" Then
                        a_int_aproximarA = dtr("aproximarA")
                        m_int_aproximarA = a_int_aproximarA
                    End If
                    If dtr("fecha_ff").GetType().ToString() <> "System.DBNull" Then
                        a_dat_fecha_ff = dtr("fecha_ff")
                        m_dat_fecha_ff = a_dat_fecha_ff
                    End If
                    If dtr("id_contrato").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_contrato = dtr("id_contrato")
                        m_int_id_contrato = a_int_id_contrato
                    End If
                    If dtr("diaHabil").GetType().ToString() <> "System.DBNull" Then
                        a_int_diaHabil = dtr("diaHabil")
                        m_int_diaHabil = a_int_diaHabil
                    End If

                End If
            Catch ex As System.Exception
                ' The reader is closed here and again in Finally; the IsClosed check makes the
                ' second close a no-op. The new exception keeps only the message, prefixed with
                ' the class name, so the original type and stack trace are lost to the caller.
                If dtr IsNot Nothing Then
                    If Not dtr.IsClosed Then dtr.Close()
                End If
                Throw New System.Exception(Me.GetType().Name + "- New   : " & ex.Message)
            Finally
                If dtr IsNot Nothing Then
                    If Not dtr.IsClosed Then dtr.Close()
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Returns "" when the call does not throw, otherwise the exception message. The affected
        ''' row count is never checked, so an update that matches no row also returns "". The m_
        ''' values are refreshed after a call that does not throw.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim intRegistrosAfectados As Integer
            Dim strRes As String = ""
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbCmd As DbCommand = m_db.GetSqlStringCommand("upd_cnt_contratoDetalleVisita")
            dbCmd.CommandType = CommandType.StoredProcedure

            ' The id is always sent to identify the row; on an object built with the one-argument
            ' constructor and never inserted it is 0.
            m_db.AddInParameter(dbCmd, "@p_id", DbType.Int32, a_int_id)

            ' Only fields whose a_ value differs from the m_ snapshot are sent, so the stored
            ' procedure must accept each of these parameters as optional. The constructor that
            ' loads by id fills the snapshot, and a successful insert or update refreshes it. The
            ' insert does not send active, so its snapshot keeps the default until an update.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(dbCmd, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_contratoDetalleVisita <> m_str_contratoDetalleVisita Then
                m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita", DbType.String, a_str_contratoDetalleVisita)
            End If
            If a_str_contratoDetalleVisita_codigo <> m_str_contratoDetalleVisita_codigo Then
                m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita_codigo", DbType.String, a_str_contratoDetalleVisita_codigo)
            End If
            If a_int_frecuencia <> m_int_frecuencia Then
                m_db.AddInParameter(dbCmd, "@p_frecuencia", DbType.Int32, a_int_frecuencia)
            End If
            If a_dbl_cadaN <> m_dbl_cadaN Then
                m_db.AddInParameter(dbCmd, "@p_cadaN", DbType.Double, a_dbl_cadaN)
            End If
            If a_int_dia <> m_int_dia Then
                m_db.AddInParameter(dbCmd, "@p_dia", DbType.Int32, a_int_dia)
            End If
            If a_int_estrategia <> m_int_estrategia Then
                m_db.AddInParameter(dbCmd, "@p_estrategia", DbType.Int32, a_int_estrategia)
            End If
            If a_bol_porTrabajo <> m_bol_porTrabajo Then
                m_db.AddInParameter(dbCmd, "@p_porTrabajo", DbType.Boolean, a_bol_porTrabajo)
            End If
            If a_bol_incluirMenores <> m_bol_incluirMenores Then
                m_db.AddInParameter(dbCmd, "@p_incluirMenores", DbType.Boolean, a_bol_incluirMenores)
            End If
            If a_int_aproximarA <> m_int_aproximarA Then
                m_db.AddInParameter(dbCmd, "@p_aproximarA", DbType.Int32, a_int_aproximarA)
            End If
            ' Example: loaded fecha_ff is one day and the caller sets a_dat_fecha_ff to the next;
            ' only then is @p_fecha_ff added, carrying the new date.
            If a_dat_fecha_ff <> m_dat_fecha_ff Then
                m_db.AddInParameter(dbCmd, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
            End If
            If a_int_id_contrato <> m_int_id_contrato Then
                m_db.AddInParameter(dbCmd, "@p_id_contrato", DbType.Int32, a_int_id_contrato)
            End If
            If a_int_diaHabil <> m_int_diaHabil Then
                m_db.AddInParameter(dbCmd, "@p_diaHabil", DbType.Int32, a_int_diaHabil)
            End If
            ' The acting user is sent even when no field changed, so an update with nothing edited
            ' still calls the procedure with just @p_id and this parameter.
            m_db.AddInParameter(dbCmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)


            Try
                ' With a transaction the command runs on that transaction's connection, and
                ' committing or rolling back is left to the caller.
                If p_trn IsNot Nothing Then
                    intRegistrosAfectados = m_db.ExecuteNonQuery(dbCmd, p_trn)
                Else
                    intRegistrosAfectados = m_db.ExecuteNonQuery(dbCmd)
                End If
            Catch ex As Exception
                strRes = ex.Message
            End Try
            ' m_bol_active is set here because p_fijarCopia does not copy it. Example: a row
            ' loaded active True, caller sets False, update succeeds, snapshot becomes False and
            ' the next update omits @p_active.
            If strRes = "" Then
                m_bol_active = a_bol_active
                p_fijarCopia()
            End If

            Return strRes
        End Function


        ''' <summary>
        ''' Creates the row from the current a_ fields, stores uid and eid, and on success takes the
        ''' new id from the procedure's result set.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim dtr As SqlDataReader = Nothing
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbCmd As DbCommand = m_db.GetSqlStringCommand("ins_cnt_contratoDetalleVisita")
            Dim strRes As String = ""
            ' uid and eid are stored before the call runs, so they stay on the object even when
            ' the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            dbCmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCmd, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbCmd, "@p_eid", DbType.String, m_str_eid)
            ' Every field is sent regardless of the snapshot, since there is no row yet to compare
            ' against.
            m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita", DbType.String, a_str_contratoDetalleVisita)
            m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita_codigo", DbType.String, a_str_contratoDetalleVisita_codigo)
            m_db.AddInParameter(dbCmd, "@p_frecuencia", DbType.Int32, a_int_frecuencia)
            m_db.AddInParameter(dbCmd, "@p_cadaN", DbType.Double, a_dbl_cadaN)
            m_db.AddInParameter(dbCmd, "@p_dia", DbType.Int32, a_int_dia)
            m_db.AddInParameter(dbCmd, "@p_estrategia", DbType.Int32, a_int_estrategia)
            m_db.AddInParameter(dbCmd, "@p_porTrabajo", DbType.Boolean, a_bol_porTrabajo)
            m_db.AddInParameter(dbCmd, "@p_incluirMenores", DbType.Boolean, a_bol_incluirMenores)
            m_db.AddInParameter(dbCmd, "@p_aproximarA", DbType.Int32, a_int_aproximarA)
            m_db.AddInParameter(dbCmd, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
            m_db.AddInParameter(dbCmd, "@p_id_contrato", DbType.Int32, a_int_id_contrato)
            m_db.AddInParameter(dbCmd, "@p_diaHabil", DbType.Int32, a_int_diaHabil)
            ' The same user id is sent as both creator and modifier.
            m_db.AddInParameter(dbCmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbCmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    dtr = m_db.ExecuteReader(dbCmd, p_trn)
                Else
                    dtr = m_db.ExecuteReader(dbCmd)
                End If
                ' The procedure must return a row with an id column; only the first row is read.
                ' If that id is DBNull the assignment throws, the message is returned, and the
                ' snapshot is not refreshed.
                If dtr.Read() Then
                    a_int_id = dtr("id")
                    p_fijarCopia()
                Else
                    strRes = "No se insertó el registro"
                End If
            Catch ex As System.Exception
                strRes = ex.Message
            Finally
                If dtr IsNot Nothing Then
                    If Not dtr.IsClosed Then dtr.Close()
                End If
            End Try
            Return strRes
        End Function


        Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim intRegistrosAfectados As Integer
            Dim strRes As String = ""

            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbCmd As DbCommand = m_db.GetSqlStringCommand("act_cnt_contratoDetalleVisita")
            dbCmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCmd, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(dbCmd, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(dbCmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    intRegistrosAfectados = m_db.ExecuteNonQuery(dbCmd, p_trn)
                Else
                    intRegistrosAfectados = m_db.ExecuteNonQuery(dbCmd)
                End If
            Catch ex As System.Exception
                ' Errors come back as text prefixed with the class and method name rather than
                ' being thrown.
                strRes = Me.GetType().Name + " - f_strActivar : " & ex.Message
            End Try

            Return strRes
        End Function

        ''' <summary>
        ''' Shared form of f_strActivar for callers holding only the id and flag as strings; it
        ''' builds its own Database, and p_trn may be Nothing to run outside a transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
            Dim intRegistrosAfectados As Integer
            Dim strRes As String = ""
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbCmd As DbCommand = db.GetSqlStringCommand("act_cnt_contratoDetalleVisita")
            dbCmd.CommandType = CommandType.StoredProcedure
            ' CInt runs before the Try, so a non-numeric id such as "abc" throws to the caller
            ' instead of being returned as a message.
            db.AddInParameter(dbCmd, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" gives False; "1", "" and "false" all give True.
            db.AddInParameter(dbCmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(dbCmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    intRegistrosAfectados = db.ExecuteNonQuery(dbCmd, p_trn)
                Else
                    intRegistrosAfectados = db.ExecuteNonQuery(dbCmd)
                End If

            Catch ex As Exception
                strRes = " - f_strActivarXID : " & ex.Message
            End Try

            Return strRes

        End Function

        ''' <summary>
        ''' Returns the rows chosen by the optional filter, order and field list as one DataTable
        ''' named after this class.
        ''' </summary>
        Public Shared Function f_dttcnt_contratoDetalleVisitas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim dts As New DataSet
            Dim dbCmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            ' An empty eid calls the unscoped procedure; any other value calls the _m variant and
            ' passes it as @p_eid.
            If p_str_eid = "" Then
                dbCmd = db.GetSqlStringCommand("sel_cnt_contratoDetalleVisitas")
            Else
                dbCmd = db.GetSqlStringCommand("sel_cnt_contratoDetalleVisitas_m")
                db.AddInParameter(dbCmd, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCmd.CommandType = CommandType.StoredProcedure
            ' Empty strings are left out entirely, so the procedure's own defaults apply for
            ' filter, order and fields.
            If p_str_filtro <> "" Then db.AddInParameter(dbCmd, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then db.AddInParameter(dbCmd, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then db.AddInParameter(dbCmd, "@p_campos", DbType.String, p_str_campos)

            Try
                dts = db.ExecuteDataSet(dbCmd)
                ' Tables(0) throws if the procedure returns no result set; that error is rethrown
                ' with the method name prefixed.
                dts.Tables(0).TableName = "cnt_contratoDetalleVisita"
                Return dts.Tables(0)
            Catch ex As System.Exception
                Throw New System.Exception("f_dttcnt_contratoDetalleVisitas : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same eid switch as above but with the lis_ procedures and no filter, order or field
        ''' arguments.
        ''' </summary>
        Public Shared Function f_dttListacnt_contratoDetalleVisitas(ByVal p_str_eid As String) As DataTable
            Dim dts As New DataSet
            Dim dbCmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            If p_str_eid = "" Then
                dbCmd = db.GetSqlStringCommand("lis_cnt_contratoDetalleVisitas")
            Else
                dbCmd = db.GetSqlStringCommand("lis_cnt_contratoDetalleVisitas_m")
                db.AddInParameter(dbCmd, "@p_eid", DbType.String, p_str_eid)
            End If

            dbCmd.CommandType = CommandType.StoredProcedure
            Try
                dts = db.ExecuteDataSet(dbCmd)
                dts.Tables(0).TableName = "cnt_contratoDetalleVisita"
                Return dts.Tables(0)
            Catch ex As Exception
                Throw New System.Exception(" - f_dttListacnt_contratoDetalleVisitas : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Looks up the contract text for the current a_int_id and stores it in a_str_contrato_aux;
        ''' despite returning nothing, it throws on database errors.
        ''' </summary>
        Sub f_str_enlazarAuxiliares()
            Dim dts As New DataSet
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbCmd As DbCommand = m_db.GetSqlStringCommand("reg_cnt_contratoDetalleVisita_aux")
            dbCmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCmd, "@p_id", DbType.Int32, a_int_id)
            Try
                dts = m_db.ExecuteDataSet(dbCmd)
                ' The value is taken only when there is exactly one table with exactly one row;
                ' otherwise a_str_contrato_aux keeps its previous value. A DBNull contrato fails
                ' the string conversion and is rethrown wrapped.
                If dts.Tables.Count = 1 Then
                    If dts.Tables(0).Rows.Count = 1 Then
                        a_str_contrato_aux = dts.Tables(0).Rows(0)("contrato")
                    End If
                End If
            Catch ex As Exception
                Throw New System.Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Lists the equipment rows linked to this visit detail, keyed by a_int_id, so it is
        ''' meaningful only after loading or inserting; with id 0 it queries id 0.
        ''' </summary>
        Public Function f_dtt_contratoEquipos(ByVal p_str_eid As String) As DataTable
            Dim dts As New DataSet
            Dim dbCmd As DbCommand
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                dbCmd = m_db.GetSqlStringCommand("sel_cnt_contratoEquiposXcontratoDetalleVisita")
            Else
                dbCmd = m_db.GetSqlStringCommand("sel_cnt_contratoEquiposXcontratoDetalleVisita_m")
                m_db.AddInParameter(dbCmd, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCmd, "@p_id_contratoDetalleVisita", DbType.Int32, a_int_id)

            Try
                dts = m_db.ExecuteDataSet(dbCmd)
                ' The table is named after this class even though its rows come from the equipment
                ' procedure.
                dts.Tables(0).TableName = "cnt_contratoDetalleVisita"
                Return dts.Tables(0)
            Catch ex As Exception
                Throw New System.Exception(Me.GetType().Name + " - f_dttcontratoEquipo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Lists the fixed visits linked to this visit detail, using the same eid switch and the
        ''' same dependence on a_int_id as f_dtt_contratoEquipos.
        ''' </summary>
        Public Function f_dtt_visitaFijas(ByVal p_str_eid As String) As DataTable
            Dim dts As New DataSet
            Dim dbCmd As DbCommand
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                dbCmd = m_db.GetSqlStringCommand("sel_cnt_visitaFijasXcontratoDetalleVisita")
            Else
                dbCmd = m_db.GetSqlStringCommand("sel_cnt_visitaFijasXcontratoDetalleVisita_m")
                m_db.AddInParameter(dbCmd, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbCmd, "@p_id_contratoDetalleVisita", DbType.Int32, a_int_id)

            Try
                dts = m_db.ExecuteDataSet(dbCmd)
                dts.Tables(0).TableName = "cnt_contratoDetalleVisita"
                Return dts.Tables(0)
            Catch ex As Exception
                Throw New System.Exception(Me.GetType().Name + " - f_dttvisitaFija : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Calls the same ins_cnt_contratoDetalleVisita_aux procedure with the same parameters as
        ''' f_strInsertar_cnt_contratoDetalleVisita_aux, so the two behave alike; neither reads or
        ''' writes the a_ fields.
        ''' </summary>
        Public Function f_strActualizar_cnt_contratoDetalleVisita_aux(ByVal p_str_uid As String,
                                                               ByVal p_str_contratoDetalleVisita As String,
                                                               ByVal p_str_contratoDetalleVisita_codigo As String,
                                                               ByVal p_str_contratoDetalleVisita_contrato_contrato As String,
                                                               ByVal p_str_contratoDetalleVisita_contrato_contrato_codigo As String) As String
            Dim dts As New DataSet
            Dim strRes As String = ""
            ' m_db is not recreated here, so on a deserialized copy this line throws before the
            ' Try unless another method has already recreated it.
            Dim dbCmd As DbCommand = m_db.GetSqlStringCommand("ins_cnt_contratoDetalleVisita_aux")
            dbCmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita", DbType.String, p_str_contratoDetalleVisita)
            m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita_codigo", DbType.String, p_str_contratoDetalleVisita_codigo)
            m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita_contrato_contrato", DbType.String, p_str_contratoDetalleVisita_contrato_contrato)
            m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita_contrato_contrato_codigo", DbType.String, p_str_contratoDetalleVisita_contrato_contrato_codigo)

            Try
                dts = m_db.ExecuteDataSet(dbCmd)
                ' The result is v_count from the first row of the last table, converted to a
                ' string; on error the message is returned in the same string, so callers tell the
                ' two apart only by content. An empty last table throws and its message is
                ' returned.
                strRes = dts.Tables(dts.Tables.Count - 1).Rows(0)("v_count")
                ' The DataSet is disposed only when reading succeeds.
                dts.Dispose()
            Catch ex As Exception
                strRes = ex.Message
            End Try
            Return strRes
        End Function

        ''' <summary>
        ''' Runs ins_cnt_contratoDetalleVisita_aux with the given strings and returns its v_count or
        ''' an error message, exactly as the method above.
        ''' </summary>
        Public Function f_strInsertar_cnt_contratoDetalleVisita_aux(ByVal p_str_uid As String,
                                                              ByVal p_str_contratoDetalleVisita As String,
                                                              ByVal p_str_contratoDetalleVisita_codigo As String,
                                                              ByVal p_str_contratoDetalleVisita_contrato_contrato As String,
                                                              ByVal p_str_contratoDetalleVisita_contrato_contrato_codigo As String) As String
            Dim dts As New DataSet
            Dim strRes As String = ""
            Dim dbCmd As DbCommand = m_db.GetSqlStringCommand("ins_cnt_contratoDetalleVisita_aux")
            dbCmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbCmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita", DbType.String, p_str_contratoDetalleVisita)
            m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita_codigo", DbType.String, p_str_contratoDetalleVisita_codigo)
            m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita_contrato_contrato", DbType.String, p_str_contratoDetalleVisita_contrato_contrato)
            m_db.AddInParameter(dbCmd, "@p_contratoDetalleVisita_contrato_contrato_codigo", DbType.String, p_str_contratoDetalleVisita_contrato_contrato_codigo)
            Try
                dts = m_db.ExecuteDataSet(dbCmd)
                ' Same lookup as above: first row of the last result table, column v_count.
                strRes = dts.Tables(dts.Tables.Count - 1).Rows(0)("v_count")
                dts.Dispose()
            Catch ex As Exception
                strRes = ex.Message
            End Try
            Return strRes
        End Function

    End Class
End Namespace
