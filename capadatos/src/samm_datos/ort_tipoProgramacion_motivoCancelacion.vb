' Maps one row that links an id_tipoProgramacion to an id_motivoCancelacion and runs the stored
' procedures that load, insert, update, activate and list those rows through Enterprise Library's
' Database. Callers edit the public a_ fields, while the private m_ fields keep the values the
' loading constructor read, so f_strActualizar can send only what changed. The shared methods open
' their own Database. The two f_str_actualizarX methods reuse one instance inside one transaction:
' they deactivate every existing link for an id, reactivate the links named in an array and insert
' the ones that are missing. Insert, update and activate return an empty string on success and
' message text on failure, while the constructor, f_str_enlazarAuxiliares and the query methods
' throw.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports capadatos.fenvovel_datos

Namespace capadatos.samm_datos
<Serializable()>
Public Class ort_tipoProgramacion_motivoCancelacion
     
    ''' <summary>
    ''' Working values that callers set. f_strActualizar compares each one with its m_ twin, and the
    ''' two _aux strings are filled only by f_str_enlazarAuxiliares.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_tipoProgramacion_motivoCancelacion As String = ""
    Public a_int_id_tipoProgramacion As Integer = 0
    Public a_str_tipoProgramacion_aux As String = ""
    Public a_int_id_motivoCancelacion As Integer = 0
    Public a_str_motivoCancelacion_aux As String = ""
     
    ''' <summary>
    ''' Only the loading constructor assigns these baselines, and no save refreshes them, so a
    ''' second f_strActualizar on the same instance sends the same differing fields again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_tipoProgramacion_motivoCancelacion As String = ""
    Private m_int_id_tipoProgramacion As Integer = 0
    Private m_str_tipoProgramacion_aux As String = ""
    Private m_int_id_motivoCancelacion As Integer = 0
    Private m_str_motivoCancelacion_aux As String = ""
    ''' <summary>
    ''' Set by the loading constructor or by f_strInsertar, and exposed only through the getters
    ''' below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    
    ''' <summary>
    ''' Set only by the constructors, and sent as the acting user by insert, update and activate.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' This field is not serialized, so a deserialized instance has m_db as Nothing.
    ''' f_strInsertar, f_strActualizar, f_strActivar and f_str_enlazarAuxiliares recreate it before use.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
     
    ''' <summary>
    ''' Passes one motivoCancelacion id and six flags to the procedure and returns the first cell of
    ''' its first result row as text. It returns an empty string when there is no table, no row, or
    ''' the cell is DBNull.
    ''' </summary>
    Public Shared Function f_str_asociarTiposProgramacion(ByVal p_int_idMotivoCancelacion As Integer, p_bol_disponible As Boolean, p_bol_noDisponible As Boolean, p_bol_otAsignada As Boolean, p_bol_aplazamiento As Boolean, p_bol_cancelada As Boolean, p_bol_reportado As Boolean, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_dts_datos As DataSet

        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim dbCmd As DbCommand = db.GetSqlStringCommand("_asociarTiposProgramacionAMotivoCancelacion")

        ' GetSqlStringCommand builds a text command, and switching CommandType makes its text run
        ' as a procedure name. Every command in the class is built this way.
        dbCmd.CommandType = CommandType.StoredProcedure

        db.AddInParameter(dbCmd, "@p_id_motivoCancelacion", DbType.Int64, p_int_idMotivoCancelacion)
        db.AddInParameter(dbCmd, "@p_disponible", DbType.Boolean, p_bol_disponible)
        db.AddInParameter(dbCmd, "@p_no_disponible", DbType.Boolean, p_bol_noDisponible)
        db.AddInParameter(dbCmd, "@p_ot_asignada", DbType.Boolean, p_bol_otAsignada)
        db.AddInParameter(dbCmd, "@p_aplazada", DbType.Boolean, p_bol_aplazamiento)
        db.AddInParameter(dbCmd, "@p_cancelada", DbType.Boolean, p_bol_cancelada)
        db.AddInParameter(dbCmd, "@p_reportada", DbType.Boolean, p_bol_reportado)

        db.AddInParameter(dbCmd, "@p_eid", DbType.String, p_str_eid)
        db.AddInParameter(dbCmd, "@p_uid", DbType.String, p_str_uid)
        db.AddInParameter(dbCmd, "@p_id_usuario", DbType.Int64, p_int_idUsuario)


        Try
            l_dts_datos = db.ExecuteDataSet(dbCmd)

            ' The checks short-circuit in order, so Rows(0) is only touched when a row exists, and
            ' the type-name test catches a database null.
            If l_dts_datos.Tables.Count > 0 AndAlso l_dts_datos.Tables(0).Rows.Count > 0 AndAlso l_dts_datos.Tables(0).Rows(0)(0).GetType().ToString() <> "System.DBNull" Then
                Return CStr(l_dts_datos.Tables(0).Rows(0)(0))
            Else
                Return String.Empty
            End If
        Catch Exep As Exception
            ' Callers receive a plain Exception carrying only the method name and the inner
            ' message, not the original exception type.
            Throw New Exception($"{NameOf(f_str_asociarTiposProgramacion)}: " & Exep.Message)
        End Try
    End Function

    Public Shared Function f_dtt_obtenerXTipoProgramacion(ByVal p_int_idTipoProgramacion As Integer, p_str_eid As String) As DataTable
        ' Builds the @p_filtro text by concatenation. For id 7 it becomes "id_tipoProgramacion = 7
        ' and active = 1 and exists (...)", which keeps only active links whose referenced
        ' ort_motivoCancelacion row is also active. The empty order and field arguments add no
        ' parameters.
        Return ort_tipoProgramacion_motivoCancelacion.f_dttort_tipoProgramacion_motivoCancelaciones("id_tipoProgramacion = " & p_int_idTipoProgramacion & " and active = 1 and exists (select mc.id from ort_motivoCancelacion mc where id_motivoCancelacion = mc.id and mc.active = 1)", "", "", p_str_eid)
    End Function

    Public Shared Function f_dtt_obtenerXMotivoCancelacion(ByVal p_int_idMotivoCancelacion As Integer, p_str_eid As String) As DataTable
        ' Unlike the lookup by tipoProgramacion, this checks only that the link itself is active,
        ' not the referenced row.
        Return ort_tipoProgramacion_motivoCancelacion.f_dttort_tipoProgramacion_motivoCancelaciones("id_motivoCancelacion = " & p_int_idMotivoCancelacion & " and active = 1", "", "", p_str_eid)
    End Function

    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
    
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with id p_id, copying each non-null column into both the a_ and the m_ field,
    ''' so nothing counts as changed right after loading. If no row comes back, every field keeps
    ''' its default and a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim dbCmd As DbCommand

        dbCmd = m_db.GetSqlStringCommand("reg_ort_tipoProgramacion_motivoCancelacion")
        dbCmd.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbCmd, "@p_id", DbType.Int32, p_id)
        Try
            dr = m_db.ExecuteReader(dbCmd)

            ' Only the first row returned is read.
            If dr.Read Then
                'campos para auditoria
                If dr("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = dr("id")
                    m_int_id = a_int_id
                End If
                If dr("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = dr("uid")
                End If
                If dr("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = dr("eid")
                End If

                If dr("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = dr("active")
                    m_bol_active = a_bol_active
                End If


                If dr("tipoProgramacion_motivoCancelacion").GetType().ToString <> "System.DBNull" Then
                    a_str_tipoProgramacion_motivoCancelacion = dr("tipoProgramacion_motivoCancelacion")
                    m_str_tipoProgramacion_motivoCancelacion = a_str_tipoProgramacion_motivoCancelacion
                End If

                If dr("id_tipoProgramacion").GetType().ToString <> "System.DBNull" Then
                    a_int_id_tipoProgramacion = dr("id_tipoProgramacion")
                    m_int_id_tipoProgramacion = a_int_id_tipoProgramacion
                End If

                If dr("id_motivoCancelacion").GetType().ToString <> "System.DBNull" Then
                    a_int_id_motivoCancelacion = dr("id_motivoCancelacion")
                    m_int_id_motivoCancelacion = a_int_id_motivoCancelacion
                End If
            End If
        Catch Exep As Exception
            ' The reader is closed here before rethrowing, and the Finally block checks IsClosed
            ' again, so it ends up closed on both paths.
            If (Not dr Is Nothing) Then If Not dr.IsClosed Then dr.Close()
            Throw New Exception(Me.GetType().Name + "- New   : " & Exep.Message)
        Finally
            If (Not dr Is Nothing) Then If Not dr.IsClosed Then dr.Close()
        End Try

    End Sub
    Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
        Dim l_int_registrosAfectados As Integer

        Dim l_str_retorno As String = ""
        Dim dbCmd As DbCommand

        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        dbCmd = m_db.GetSqlStringCommand("upd_ort_tipoProgramacion_motivoCancelacion")
        dbCmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCmd, "@p_id", DbType.Int32, a_int_id)

        ' A field that did not change adds no parameter at all, so the procedure receives only the
        ' differences.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbCmd, "@p_active", DbType.Boolean, a_bol_active)
        End If

        If a_str_tipoProgramacion_motivoCancelacion <> m_str_tipoProgramacion_motivoCancelacion Then
            m_db.AddInParameter(dbCmd, "@p_tipoProgramacion_motivoCancelacion", DbType.String, a_str_tipoProgramacion_motivoCancelacion)
        End If

        If a_int_id_tipoProgramacion <> m_int_id_tipoProgramacion Then
            m_db.AddInParameter(dbCmd, "@p_id_tipoProgramacion", DbType.Int32, a_int_id_tipoProgramacion)
        End If

        If a_int_id_motivoCancelacion <> m_int_id_motivoCancelacion Then
            m_db.AddInParameter(dbCmd, "@p_id_motivoCancelacion", DbType.Int32, a_int_id_motivoCancelacion)
        End If

        m_db.AddInParameter(dbCmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                l_int_registrosAfectados = m_db.ExecuteNonQuery(dbCmd, p_trn)
            Else
                l_int_registrosAfectados = m_db.ExecuteNonQuery(dbCmd)
            End If
        Catch Exep As Exception
            l_str_retorno = Exep.Message
        End Try
        Return l_str_retorno
    End Function

    ''' <summary>
    ''' Stores uid and eid on the instance and sends the a_ values, with the same user as both
    ''' creator and modifier; active is not sent. On success the new key is read back into a_int_id,
    ''' and the m_ baselines are left untouched.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim dbCmd As DbCommand = m_db.GetSqlStringCommand("ins_ort_tipoProgramacion_motivoCancelacion")
        Dim l_str_salida As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        dbCmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbCmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbCmd, "@p_tipoProgramacion_motivoCancelacion", DbType.String, a_str_tipoProgramacion_motivoCancelacion)
        m_db.AddInParameter(dbCmd, "@p_id_tipoProgramacion", DbType.Int32, a_int_id_tipoProgramacion)
        m_db.AddInParameter(dbCmd, "@p_id_motivoCancelacion", DbType.Int32, a_int_id_motivoCancelacion)
        m_db.AddInParameter(dbCmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbCmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                dr = m_db.ExecuteReader(dbCmd, p_trn)
            Else
                dr = m_db.ExecuteReader(dbCmd)
            End If
            ' The procedure is expected to return a row with an id column. With no row, a fixed
            ' message is returned instead of an empty string.
            If dr.Read Then
                a_int_id = dr("id")
            Else
                l_str_salida = "No se insertó el registro"
            End If

        Catch Exep As Exception
            l_str_salida = Exep.Message
        Finally
            If (Not dr Is Nothing) Then If Not dr.IsClosed Then dr.Close()
        End Try
        Return l_str_salida
    End Function

    ''' <summary>
    ''' Writes a_bol_active for a_int_id unconditionally, without comparing it to m_bol_active.
    ''' Errors come back prefixed with the type name.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
        Dim l_int_registrosAfectados As Integer

        Dim l_str_retorno As String = ""
        Dim dbCmd As DbCommand

        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        dbCmd = m_db.GetSqlStringCommand("act_ort_tipoProgramacion_motivoCancelacion")
        dbCmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbCmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbCmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                l_int_registrosAfectados = m_db.ExecuteNonQuery(dbCmd, p_trn)
            Else
                l_int_registrosAfectados = m_db.ExecuteNonQuery(dbCmd)
            End If
        Catch Exep As Exception
            l_str_retorno = Me.GetType.Name & " - f_strActivar : " & Exep.Message
        End Try
        Return l_str_retorno
    End Function


    ''' <summary>
    ''' Shared form that takes the id and the flag as text. CInt runs before the Try, so a
    ''' non-numeric id throws instead of returning a message. A flag of "0" gives False, and any
    ''' other text, such as "1" or "", gives True.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        Dim l_int_registrosAfectados As Integer

        Dim l_str_retorno As String = ""

        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim dbCmd As DbCommand
        dbCmd = db.GetSqlStringCommand("act_ort_tipoProgramacion_motivoCancelacion")
        dbCmd.CommandType = CommandType.StoredProcedure

        db.AddInParameter(dbCmd, "@p_id", DbType.Int32, CInt(p_int_id))
        db.AddInParameter(dbCmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbCmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                l_int_registrosAfectados = db.ExecuteNonQuery(dbCmd, p_trn)
            Else
                l_int_registrosAfectados = db.ExecuteNonQuery(dbCmd)
            End If
        Catch Exep As Exception
            l_str_retorno = " - f_strActivarXID : " & Exep.Message
        End Try
        Return l_str_retorno
    End Function
    
    Public Shared Function f_dttort_tipoProgramacion_motivoCancelaciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dtsDatos As New DataSet
        Dim dbCmd As DbCommand

        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

        If p_str_eid = "" Then
            dbCmd = db.GetSqlStringCommand("sel_ort_tipoProgramacion_motivoCancelaciones")
        Else
            dbCmd = db.GetSqlStringCommand("sel_ort_tipoProgramacion_motivoCancelaciones_m")
            db.AddInParameter(dbCmd, "@p_eid", DbType.String, p_str_eid)
        End If
        dbCmd.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then db.AddInParameter(dbCmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbCmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbCmd, "@p_campos", DbType.String, p_str_campos)

        Try
            dtsDatos = db.ExecuteDataSet(dbCmd)
            ' The first result table is renamed to the entity name before it is returned. A result
            ' with no table fails here and is rethrown with the method prefix.
            dtsDatos.Tables(0).TableName = "ort_tipoProgramacion_motivoCancelacion"
            Return dtsDatos.Tables(0)
        Catch Exep As Exception
            Throw New Exception("f_dttort_tipoProgramacion_motivoCancelaciones : " & Exep.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same eid-based choice of procedure as the filtered query, but with no filter, order or field
    ''' parameters.
    ''' </summary>
    Public Shared Function f_dttListaort_tipoProgramacion_motivoCancelaciones(ByVal p_str_eid As String) As DataTable
        Dim dtsDatos As New DataSet
        Dim dbCmd As DbCommand

        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

        If p_str_eid = "" Then
            dbCmd = db.GetSqlStringCommand("lis_ort_tipoProgramacion_motivoCancelaciones")
        Else
            dbCmd = db.GetSqlStringCommand("lis_ort_tipoProgramacion_motivoCancelaciones_m")
            db.AddInParameter(dbCmd, "@p_eid", DbType.String, p_str_eid)
        End If
        dbCmd.CommandType = CommandType.StoredProcedure

        Try
            dtsDatos = db.ExecuteDataSet(dbCmd)
            dtsDatos.Tables(0).TableName = "ort_tipoProgramacion_motivoCancelacion"
            Return dtsDatos.Tables(0)
        Catch Exep As Exception
            Throw New Exception(" - f_dttListaort_tipoProgramacion_motivoCancelaciones : " & Exep.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the two related names for a_int_id. They are copied only when the procedure returns
    ''' exactly one table with exactly one row; otherwise both _aux strings keep their previous
    ''' values.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsDatos As New DataSet
        Dim dbCmd As DbCommand

        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        dbCmd = m_db.GetSqlStringCommand("reg_ort_tipoProgramacion_motivoCancelacion_aux")

        dbCmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCmd, "@p_id", DbType.Int32, a_int_id)

        Try
            dtsDatos = m_db.ExecuteDataSet(dbCmd)
            If dtsDatos.Tables.Count = 1 Then
                If dtsDatos.Tables(0).Rows.Count = 1 Then
                    a_str_tipoProgramacion_aux = dtsDatos.Tables(0).Rows(0)("tipoProgramacion")
                    a_str_motivoCancelacion_aux = dtsDatos.Tables(0).Rows(0)("motivoCancelacion")
                End If
            End If
        Catch Exep As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & Exep.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Syncs every link of one tipoProgramacion with the array of motivoCancelacion ids. For
    ''' example, with existing rows id 10 (motivo 1) and id 11 (motivo 2) and the array {2,3}: rows
    ''' 10 and 11 are first deactivated, then 11 is reactivated, and a new link for motivo 3 is
    ''' inserted. The result is committed only when every call returned an empty string.
    ''' </summary>
    Public Function f_str_actualizarXtipoProgramacion(ByVal motivoCancelacion() As Integer, ByVal p_int_idtipoProgramacion As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_retorno As String = ""
        Dim cn As DbConnection = m_db.CreateConnection()
        Dim trn As DbTransaction
        Using cn
            cn.Open()
            trn = cn.BeginTransaction
            Try
                Dim dt As DataTable
                ' This read runs on its own connection, outside trn. Its filter has no active
                ' condition, so inactive links are found and reused rather than inserted again.
                dt = f_dttort_tipoProgramacion_motivoCancelaciones("[id_tipoProgramacion]=" & p_int_idtipoProgramacion, "", "id,[id_motivoCancelacion],active", p_str_eid)
                ' One False value serves every row in the deactivation loop that follows.
                Me.a_bol_active = False
                For Each dr As DataRow In dt.Rows
                    Me.a_int_id = dr("id")
                    l_str_retorno &= Me.f_strActivar(trn)
                Next
                For Each int_id As Integer In motivoCancelacion
                    ' a_bol_active doubles as a found flag: reset per id, and set True on a match
                    ' so the insert below is skipped.
                    Me.a_bol_active = False
                    For Each dr As DataRow In dt.Rows
                        ' dt is not reloaded inside the loop, so an id repeated in the array
                        ' reactivates the same row again if it exists, and is inserted once per
                        ' occurrence if it does not.
                        If int_id = dr("id_motivoCancelacion") Then
                            Me.a_bol_active = True
                            Me.a_int_id = dr("id")
                            l_str_retorno &= Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If Not Me.a_bol_active Then
                        Me.a_int_id_tipoProgramacion = p_int_idtipoProgramacion
                        Me.a_int_id_motivoCancelacion = int_id
                        ' f_strInsertar overwrites a_int_id with the new key and also sends
                        ' whatever a_str_tipoProgramacion_motivoCancelacion the instance already
                        ' holds.
                        l_str_retorno &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' f_strActivar and f_strInsertar report errors as text rather than throwing, so
                ' any returned message rolls the work back instead of committing. Their messages
                ' are joined into the returned string.
                If l_str_retorno = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' If the rollback itself fails, that failure's type and message are appended in
                ' place of the original exception message.
                Try
                    trn.Rollback()
                    l_str_retorno &= ex.Message
                Catch exc As Exception
                    l_str_retorno &= "Rollback Exception Type: " & exc.GetType.ToString
                    l_str_retorno &= " - Message: " & exc.Message
                End Try
            Finally
                ' The connection is closed here and disposed again when the Using block ends.
                cn.Close()
            End Try
        End Using
        Return l_str_retorno
    End Function

    ''' <summary>
    ''' Mirror of f_str_actualizarXtipoProgramacion with the roles swapped. The motivoCancelacion id
    ''' is fixed and the array holds tipoProgramacion ids, with the same deactivate, reactivate and
    ''' insert order and the same all-or-nothing commit.
    ''' </summary>
    Public Function f_str_actualizarXmotivoCancelacion(ByVal tipoProgramacion() As Integer, ByVal p_int_idmotivoCancelacion As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_retorno As String = ""
        Dim cn As DbConnection = m_db.CreateConnection()
        Dim trn As DbTransaction
        Using cn
            cn.Open()
            trn = cn.BeginTransaction
            Try
                Dim dt As DataTable
                ' Reads every link of this motivoCancelacion, active or not, outside the
                ' transaction, so a matching inactive link is reused rather than inserted again.
                dt = f_dttort_tipoProgramacion_motivoCancelaciones("[id_motivoCancelacion]=" & p_int_idmotivoCancelacion, "", "id,[id_tipoProgramacion],active", p_str_eid)
                Me.a_bol_active = False
                For Each dr As DataRow In dt.Rows
                    Me.a_int_id = dr("id")
                    l_str_retorno &= Me.f_strActivar(trn)
                Next
                For Each int_id As Integer In tipoProgramacion
                    Me.a_bol_active = False
                    For Each dr As DataRow In dt.Rows
                        ' Same reuse of a_bol_active as a found flag. Repeated array ids behave as
                        ' in the tipoProgramacion version.
                        If int_id = dr("id_tipoProgramacion") Then
                            Me.a_bol_active = True
                            Me.a_int_id = dr("id")
                            l_str_retorno &= Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If Not Me.a_bol_active Then
                        Me.a_int_id_motivoCancelacion = p_int_idmotivoCancelacion
                        Me.a_int_id_tipoProgramacion = int_id
                        l_str_retorno &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                If l_str_retorno = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                Try
                    trn.Rollback()
                    l_str_retorno &= ex.Message
                Catch exc As Exception
                    l_str_retorno &= "Rollback Exception Type: " & exc.GetType.ToString
                    l_str_retorno &= " - Message: " & exc.Message
                End Try
            Finally
                cn.Close()
            End Try
        End Using
        Return l_str_retorno
    End Function

End Class

End Namespace
