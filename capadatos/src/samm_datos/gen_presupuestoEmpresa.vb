' Maps one database record to public fields and reads and writes it through stored procedures. The
' class keeps each editable value twice: callers change the public a_ fields, and the private m_
' snapshot holds the values the database is known to have. Loading by key fills both copies. An
' update sends only the fields that differ from the snapshot and then refreshes it, while an
' insert sends every field and takes the new key from the procedure's result. Shared functions
' list rows into a DataTable, and instance helpers fetch a related name or call an auxiliary
' insert procedure that returns a count. The key and the snapshot must come from the key
' constructor or f_strInsertar before f_strActualizar, f_strActivar or f_str_enlazarAuxiliares
' run.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Namespace capadatos.samm_datos
<Serializable()>
Public Class gen_presupuestoEmpresa

 #Region "Declaraciones Locales"

    Public a_int_id As integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_presupuestoEmpresa As String = ""
    Public a_str_presupuestoEmpresa_codigo As String = ""
    ''' <summary>
    ''' Both dates default to 1/1/1900, the same as their snapshot copies, so a date that is never
    ''' set is not sent by f_strActualizar.
    ''' </summary>
    Public a_dat_fechaInicio_ff As Date = #1/1/1900#
    Public a_dat_fechaFin_ff As Date = #1/1/1900#
    Public a_dbl_Valor As Double = 0.0
    Public a_int_id_empresa As integer = 0

    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares from the "empresa" column. It is never sent to a
    ''' procedure, so changing it has no effect on the database.
    ''' </summary>
    Public a_str_empresa_aux As String = ""

    ''' <summary>
    ''' These private copies are the snapshot that f_strActualizar compares against. They are set
    ''' when loading by key and refreshed after a successful update or insert.
    ''' </summary>
    Private m_int_id As integer = 0
    ''' <summary>
    ''' p_refrescarCopia does not copy this flag, so f_strActualizar assigns it on its own after a
    ''' successful call.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_presupuestoEmpresa As String = ""
    Private m_str_presupuestoEmpresa_codigo As String = ""
    Private m_dat_fechaInicio_ff As Date = #1/1/1900#
    Private m_dat_fechaFin_ff As Date = #1/1/1900#
    Private m_dbl_Valor As Double = 0.0
    Private m_int_id_empresa As integer = 0

    Private m_str_empresa_aux As String = ""

    'Campos para auditoria
    Private m_str_uid As String = ""
    ''' <summary>
    ''' uid and eid come from the reader when loading by key, or from the arguments of
    ''' f_strInsertar. The update and activate procedures never send them.
    ''' </summary>
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set by both constructors. It is sent as the modifying user by update and activate, and as
    ''' both the creating and the modifying user by insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As integer = 0

    ''' <summary>
    ''' The connection is not serialized, so after deserialization m_db is Nothing. Insert,
    ''' update, activate and auxiliary load recreate it; the aux insert methods use it directly.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

    Public Function f_str_getUid() As String

        Return m_str_uid

    End Function

    Public Function f_str_getEid() As String

        Return m_str_eid

    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer

        Return m_int_id_usuario_modifico

    End Function

    ''' <summary>
    ''' Copies the seven editable values into the snapshot so the next f_strActualizar sends only
    ''' changes made after this point. The active flag, uid, eid and the auxiliary name are left
    ''' untouched.
    ''' </summary>
    Private Sub p_refrescarCopia()
        m_int_id = a_int_id
        m_str_presupuestoEmpresa = a_str_presupuestoEmpresa
        m_str_presupuestoEmpresa_codigo = a_str_presupuestoEmpresa_codigo
        m_dat_fechaInicio_ff = a_dat_fechaInicio_ff
        m_dat_fechaFin_ff = a_dat_fechaFin_ff
        m_dbl_Valor = a_dbl_Valor
        m_int_id_empresa = a_int_id_empresa
    End Sub

#End Region

#Region "Constructor New por defecto"
    ''' <summary>
    ''' Prepares an empty record for insertion. Every field keeps its default until the caller sets
    ''' it and calls f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub
#End Region

#Region "Constructor New por PK"
    ''' <summary>
    ''' Loads a record by key through reg_gen_presupuestoEmpresa and reads only the first row. If no
    ''' row comes back, no error is raised; every field keeps its default and a_int_id stays 0, so
    ''' callers should check it.
    ''' </summary>
    Public Sub New(ByVal p_id As integer, ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim drd_datos As SqlClient.SqlDataReader = Nothing
        Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_gen_presupuestoEmpresa")
        cmd_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, p_id)

        Try
            drd_datos = m_db.ExecuteReader(cmd_comando)

            If drd_datos.Read Then
                ' Each column is copied only when it is not DBNull, detected by its type name. A
                ' null column leaves the field and its snapshot at the same default, so update
                ' will not send it unless the caller changes it.
                If drd_datos("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = drd_datos("id")
                    m_int_id = a_int_id
                End If
                If drd_datos("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = drd_datos("uid")
                End If
                If drd_datos("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = drd_datos("eid")
                End If
                If drd_datos("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = drd_datos("active")
                    m_bol_active = a_bol_active
                End If
                If drd_datos("presupuestoEmpresa").GetType.ToString <> "System.DBNull" Then
                    a_str_presupuestoEmpresa = drd_datos("presupuestoEmpresa")
                    m_str_presupuestoEmpresa = a_str_presupuestoEmpresa
                End If
                If drd_datos("presupuestoEmpresa_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_presupuestoEmpresa_codigo = drd_datos("presupuestoEmpresa_codigo")
                    m_str_presupuestoEmpresa_codigo = a_str_presupuestoEmpresa_codigo
                End If
                If drd_datos("fechaInicio_ff").GetType.ToString <> "System.DBNull" Then
                    a_dat_fechaInicio_ff = drd_datos("fechaInicio_ff")
                    m_dat_fechaInicio_ff = a_dat_fechaInicio_ff
                End If
                If drd_datos("fechaFin_ff").GetType.ToString <> "System.DBNull" Then
                    a_dat_fechaFin_ff = drd_datos("fechaFin_ff")
                    m_dat_fechaFin_ff = a_dat_fechaFin_ff
                End If
                If drd_datos("Valor").GetType.ToString <> "System.DBNull" Then
                    a_dbl_Valor = drd_datos("Valor")
                    m_dbl_Valor = a_dbl_Valor
                End If
                If drd_datos("id_empresa").GetType.ToString <> "System.DBNull" Then
                    a_int_id_empresa = drd_datos("id_empresa")
                    m_int_id_empresa = a_int_id_empresa
                End If
            End If

        Catch Ex As Exception
            ' On failure the reader is closed and the error is rethrown with the class name as a
            ' prefix. The IsClosed checks stop the Finally block from closing it a second time.
            If drd_datos IsNot Nothing Then
                If Not drd_datos.IsClosed Then
                    drd_datos.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + Ex.Message)
        Finally
            If drd_datos IsNot Nothing Then
                If Not drd_datos.IsClosed Then
                    drd_datos.Close()
                End If
            End If
        End Try

    End Sub
#End Region

#Region "Metodo f_strActualizar"
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim str_mensaje As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("upd_gen_presupuestoEmpresa")
        cmd_comando.CommandType = CommandType.StoredProcedure

        Dim int_registros_afectados As Integer

        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)

        ' Strings are compared with VB <> and doubles exactly, so any difference at all, even 0.1
        ' against 0.10000001, causes the parameter to be sent.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If

        If a_str_presupuestoEmpresa <> m_str_presupuestoEmpresa Then
            m_db.AddInParameter(cmd_comando, "@p_presupuestoEmpresa", DbType.String, a_str_presupuestoEmpresa)
        End If

        If a_str_presupuestoEmpresa_codigo <> m_str_presupuestoEmpresa_codigo Then
            m_db.AddInParameter(cmd_comando, "@p_presupuestoEmpresa_codigo", DbType.String, a_str_presupuestoEmpresa_codigo)
        End If

        If a_dat_fechaInicio_ff <> m_dat_fechaInicio_ff Then
            m_db.AddInParameter(cmd_comando, "@p_fechaInicio_ff", DbType.DateTime, a_dat_fechaInicio_ff)
        End If

        If a_dat_fechaFin_ff <> m_dat_fechaFin_ff Then
            m_db.AddInParameter(cmd_comando, "@p_fechaFin_ff", DbType.DateTime, a_dat_fechaFin_ff)
        End If

        If a_dbl_Valor <> m_dbl_Valor Then
            m_db.AddInParameter(cmd_comando, "@p_Valor", DbType.Double, a_dbl_Valor)
        End If

        If a_int_id_empresa <> m_int_id_empresa Then
            m_db.AddInParameter(cmd_comando, "@p_id_empresa", DbType.Int32, a_int_id_empresa)
        End If

        m_db.AddInParameter(cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' When a transaction is passed, the command runs inside it, and the caller still owns
            ' the commit or rollback.
            If p_trn IsNot Nothing Then
                int_registros_afectados = m_db.ExecuteNonQuery(cmd_comando, p_trn)
            Else
                int_registros_afectados = m_db.ExecuteNonQuery(cmd_comando)
            End If
            ' The snapshot is refreshed whenever the call does not throw, because the affected row
            ' count is not checked. On an exception the snapshot is kept, so a retry resends the
            ' same changed fields.
            p_refrescarCopia()
            m_bol_active = a_bol_active

        Catch ex As Exception
            str_mensaje = ex.Message
        End Try

        Return str_mensaje

    End Function
#End Region

#Region "Metodo f_strInsertar"
    ''' <summary>
    ''' Inserts a new record, sending every editable value except the active flag. uid and eid are
    ''' stored in the private fields before the call, so they keep the new values even if the insert
    ''' fails.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim drd_datos As SqlClient.SqlDataReader = Nothing
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_gen_presupuestoEmpresa")
        Dim str_mensaje As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(comando, "@p_uid", DbType.String, m_str_uid)

        m_db.AddInParameter(comando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(comando, "@p_presupuestoEmpresa", DbType.String, a_str_presupuestoEmpresa)

        m_db.AddInParameter(comando, "@p_presupuestoEmpresa_codigo", DbType.String, a_str_presupuestoEmpresa_codigo)

        m_db.AddInParameter(comando, "@p_fechaInicio_ff", DbType.DateTime, a_dat_fechaInicio_ff)

        m_db.AddInParameter(comando, "@p_fechaFin_ff", DbType.DateTime, a_dat_fechaFin_ff)

        m_db.AddInParameter(comando, "@p_Valor", DbType.Double, a_dbl_Valor)

        m_db.AddInParameter(comando, "@p_id_empresa", DbType.Int32, a_int_id_empresa)

        ' The same user id is sent as both the creating and the modifying user.
        m_db.AddInParameter(comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)

        m_db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                drd_datos = m_db.ExecuteReader(comando, p_trn)
            Else
                drd_datos = m_db.ExecuteReader(comando)
            End If


            ' The procedure must return the new key in an "id" column of its first row. Only
            ' a_int_id is set; the snapshot is then refreshed from the sent values.
            If drd_datos.Read Then
                a_int_id = drd_datos("id")
                p_refrescarCopia()
            Else
                ' With no row returned, a_int_id and the snapshot stay as they were, and this
                ' message is the only sign of failure.
                str_mensaje = "No se insertó el registro"
            End If
        Catch Ex As Exception
            str_mensaje = Ex.Message
        Finally
            ' The reader is closed in every case, which frees the connection for later commands on
            ' the same transaction.
            If drd_datos IsNot Nothing Then
                If Not drd_datos.IsClosed Then
                    drd_datos.Close()
                End If
            End If
        End Try

        Return str_mensaje

    End Function
#End Region

#Region "Metodo f_strActivar"
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim str_mensaje As String = ""
        Dim int_registros_afectados As Integer
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("act_gen_presupuestoEmpresa")
        comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                int_registros_afectados = m_db.ExecuteNonQuery(comando, p_trn)
            Else
                int_registros_afectados = m_db.ExecuteNonQuery(comando)
            End If
        Catch Ex As Exception
            str_mensaje = Me.GetType().Name + " - f_strActivar : " + Ex.Message
        End Try

        Return str_mensaje

    End Function

    ''' <summary>
    ''' A shared form of activation for callers holding only string values. The id conversion runs
    ''' before the Try, so a non-numeric id throws instead of returning a message. An active value
    ''' of exactly "0" means False, and any other string, including "" or "false", means True. p_trn
    ''' may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String

        Dim int_registros_afectados As Integer
        Dim str_mensaje As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim comando As Common.DbCommand = db.GetSqlStringCommand("act_gen_presupuestoEmpresa")
        comando.CommandType = CommandType.StoredProcedure

        db.AddInParameter(comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        db.AddInParameter(comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                int_registros_afectados = db.ExecuteNonQuery(comando, p_trn)
            Else
                int_registros_afectados = db.ExecuteNonQuery(comando)
            End If
        Catch ex As Exception
            str_mensaje = " - f_strActivarXID : " + ex.Message
        End Try

        Return str_mensaje

    End Function
#End Region

#Region "Shared f_dttgen_presupuestoEmpresas"
    Public Shared Function f_dttgen_presupuestoEmpresas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim dst_datos As New DataSet

        Dim cmd_comando As Common.DbCommand

        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then

            cmd_comando = db.GetSqlStringCommand("sel_gen_presupuestoEmpresas")

        Else

            cmd_comando = db.GetSqlStringCommand("sel_gen_presupuestoEmpresas_m")
            db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)

        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then
            db.AddInParameter(cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If

        If p_str_orden <> "" Then
            db.AddInParameter(cmd_comando, "@p_orden", DbType.String, p_str_orden)
        End If

        If p_str_campos <> "" Then
            db.AddInParameter(cmd_comando, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            dst_datos = db.ExecuteDataSet(cmd_comando)
            dst_datos.Tables(0).TableName = "gen_presupuestoEmpresa"
            Return dst_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttgen_presupuestoEmpresas : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same eid-based choice between the lis_ procedure and its _m variant, with no filter
    ''' parameters; returns the first result table under the same name.
    ''' </summary>
    Public Shared Function f_dttListagen_presupuestoEmpresas(ByVal p_str_eid As String) As DataTable

        Dim dst_datos As New DataSet

        Dim cmd_comando As Common.DbCommand

        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then

            cmd_comando = db.GetSqlStringCommand("lis_gen_presupuestoEmpresas")

        Else

            cmd_comando = db.GetSqlStringCommand("lis_gen_presupuestoEmpresas_m")
            db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)

        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        Try
            dst_datos = db.ExecuteDataSet(cmd_comando)
            dst_datos.Tables(0).TableName = "gen_presupuestoEmpresa"
            Return dst_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListagen_presupuestoEmpresas : " + ex.Message)
        End Try

    End Function

#End Region

#Region "Metodo f_str_enlazarAuxiliares"

    ''' <summary>
    ''' Uses a_int_id, so the record must be loaded or inserted first. The name is taken only when
    ''' the result has exactly one table with exactly one row; otherwise a_str_empresa_aux keeps its
    ''' previous value.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim dst_datos As DataSet = New DataSet
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_gen_presupuestoEmpresa_aux")
        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)

        Try
            dst_datos = m_db.ExecuteDataSet(cmd_comando)

            If dst_datos.Tables.Count = 1 AndAlso dst_datos.Tables(0).Rows.Count = 1 Then

                ' A null "empresa" value cannot be converted to String, so the error reaches the
                ' Catch and is rethrown with the class name.
                a_str_empresa_aux = dst_datos.Tables(0).Rows(0)("empresa")

            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub

#End Region

#Region "Metodo f_strActualizar_gen_presupuestoEmpresa_aux"
    ''' <summary>
    ''' Calls ins_gen_presupuestoEmpresa_aux with five strings and returns the v_count value from
    ''' the last result table as text. It uses m_db directly, so after deserialization, where m_db
    ''' is Nothing, the command creation throws before the Try.
    ''' </summary>
    Public Function f_strActualizar_gen_presupuestoEmpresa_aux(ByVal p_str_uid As String, _
                                     ByVal p_str_presupuestoEmpresa As String, _
                                     ByVal p_str_presupuestoEmpresa_codigo As String, _
                                     ByVal p_str_presupuestoEmpresa_empresa_empresa As String, _
                                     ByVal p_str_presupuestoEmpresa_empresa_empresa_codigo As String) As String

        Dim dstcontador As DataSet = New DataSet
        Dim str_mensaje As String = ""
        Dim comando_contador As Common.DbCommand = m_db.GetSqlStringCommand("ins_gen_presupuestoEmpresa_aux")
        comando_contador.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(comando_contador, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(comando_contador, "@p_presupuestoEmpresa", DbType.String, p_str_presupuestoEmpresa)
        m_db.AddInParameter(comando_contador, "@p_presupuestoEmpresa_codigo", DbType.String, p_str_presupuestoEmpresa_codigo)
        m_db.AddInParameter(comando_contador, "@p_presupuestoEmpresa_empresa_empresa", DbType.String, p_str_presupuestoEmpresa_empresa_empresa)
        m_db.AddInParameter(comando_contador, "@p_presupuestoEmpresa_empresa_empresa_codigo", DbType.String, p_str_presupuestoEmpresa_empresa_empresa_codigo)

        Try

            dstcontador = m_db.ExecuteDataSet(comando_contador)

            ' Reads the first row of the last table. An empty table throws, and the caught message
            ' is returned, so callers cannot tell a count from an error message by type.
            str_mensaje = dstcontador.Tables(dstcontador.Tables.Count - 1).Rows(0).Item("v_count")

            dstcontador.Dispose()

        Catch ex As Exception

            str_mensaje = ex.Message

        End Try

        Return str_mensaje

    End Function

#End Region

#Region "Metodo f_strInsertar_gen_presupuestoEmpresa_aux"
    ''' <summary>
    ''' Sends the same procedure and parameters as f_strActualizar_gen_presupuestoEmpresa_aux and
    ''' behaves the same way, including returning v_count or the error text.
    ''' </summary>
    Public Function f_strInsertar_gen_presupuestoEmpresa_aux(ByVal p_str_uid As String, _
                                     ByVal p_str_presupuestoEmpresa As String, _
                                     ByVal p_str_presupuestoEmpresa_codigo As String, _
                                     ByVal p_str_presupuestoEmpresa_empresa_empresa As String, _
                                     ByVal p_str_presupuestoEmpresa_empresa_empresa_codigo As String) As String

        Dim dstcontador As DataSet = New DataSet
        Dim str_mensaje As String = ""

        Dim comando_contador As Common.DbCommand = m_db.GetSqlStringCommand("ins_gen_presupuestoEmpresa_aux")
        comando_contador.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(comando_contador, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(comando_contador, "@p_presupuestoEmpresa", DbType.String, p_str_presupuestoEmpresa)
        m_db.AddInParameter(comando_contador, "@p_presupuestoEmpresa_codigo", DbType.String, p_str_presupuestoEmpresa_codigo)
        m_db.AddInParameter(comando_contador, "@p_presupuestoEmpresa_empresa_empresa", DbType.String, p_str_presupuestoEmpresa_empresa_empresa)
        m_db.AddInParameter(comando_contador, "@p_presupuestoEmpresa_empresa_empresa_codigo", DbType.String, p_str_presupuestoEmpresa_empresa_empresa_codigo)

        Try

            dstcontador = m_db.ExecuteDataSet(comando_contador)

            ' v_count is implicitly converted to String. On any exception the DataSet is not
            ' disposed before the message is returned.
            str_mensaje = dstcontador.Tables(dstcontador.Tables.Count - 1).Rows(0).Item("v_count")

            dstcontador.Dispose()

        Catch ex As Exception

            str_mensaje = ex.Message

        End Try

        Return str_mensaje

    End Function

#End Region


End Class
End Namespace
