' Stores and reads mail sender settings (sender address and code, server, port, credentials,
' certificate account and file, and the GSuite and certificate flags) through stored procedures on
' an Enterprise Library Database. The id constructor loads one row into the public a_ fields and
' also into the private m_ snapshot. f_strActualizar compares the two sets and sends only the
' columns that differ, then copies a_ back into the snapshot. f_strInsertar sends every field and
' reads back the new id. The shared functions open their own connection for listing and for
' activation by id. f_strActivar, f_str_enlazarAuxiliares and f_dtt_envioCorreos use m_db without
' checking it, so they need an instance built by a constructor in this process.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
''' <summary>
''' Serializable; the database handle is excluded from serialization, so it is Nothing after a
''' deserialize. Only f_strInsertar and f_strActualizar re-create it when missing.
''' </summary>
<Serializable()> _
Public Class gen_remitenteCorreo

    ''' <summary>
    ''' Stays 0 until the loading constructor finds a non-null id or f_strInsertar reads one back;
    ''' update, activate and the send-list query all key on this value.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_remitenteCorreo As String = ""
    Public a_str_remitenteCorreo_codigo As String = ""
    Public a_str_servidor As String = ""
    Public a_bol_certificado As Boolean = False
    ''' <summary>
    ''' The port is kept and sent as text (DbType.String), so any numeric check has to happen before
    ''' it reaches this class.
    ''' </summary>
    Public a_str_puerto As String = ""
    ''' <summary>
    ''' Sent to the procedures exactly as held here; nothing in this class transforms the value.
    ''' </summary>
    Public a_str_credenciales As String = ""
    Public a_str_cuentaCertificado As String = ""
    Public a_str_archivoCertificado As String = ""
    Public a_bol_esGSuite As Boolean = False

    ''' <summary>
    ''' Snapshot of the loaded row. The loading constructor fills it, f_strActualizar refreshes it
    ''' after a successful update, and nothing here refreshes it after an activation.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_remitenteCorreo As String = ""
    Private m_str_remitenteCorreo_codigo As String = ""
    Private m_str_servidor As String = ""
    Private m_bol_certificado As Boolean = False
    Private m_str_puerto As String = ""
    Private m_str_credenciales As String = ""
    Private m_str_cuentaCertificado As String = ""
    Private m_str_archivoCertificado As String = ""
    Private m_bol_esGSuite As Boolean = False
    ''' <summary>
    ''' uid and eid have no public copy; they are filled only by the loading constructor or by the
    ''' arguments of f_strInsertar, and no update sends them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The audit user id from the constructor; it is sent as the modifier on update and activate,
    ''' and as both creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    <NonSerialized()> Private m_db As Database = Nothing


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
    ''' Prepares an empty record for f_strInsertar; no row is read, so every field keeps its
    ''' declared default.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)  'instanciar la base 
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    'constructores
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)  'instanciar la base 
        Dim objReader As SqlDataReader = Nothing
        ' The command is created from the procedure name and then switched to StoredProcedure, so
        ' the text is treated as a procedure name, not as SQL.
        Dim dbcmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_gen_remitenteCorreo")
        dbcmd.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, p_id)

        Try
            objReader = m_db.ExecuteReader(dbcmd)
            ' If the id matches no row, no error is raised: the object keeps its defaults and
            ' a_int_id stays 0, which callers can test to detect a missing record.
            If objReader.Read Then
                ' A column is copied only when its value is not DBNull; a null column leaves both
                ' the public field and the snapshot at their defaults, so the two still match and
                ' update will not send that column.
                If objReader.Item("id").GetType().ToString() <> "System.DBNull" Then
                    ' Each value arrives as Object and is converted to the field's type on
                    ' assignment; a column of an unexpected type fails here and goes to the Catch.
                    Me.a_int_id = objReader.Item("id")
                    m_int_id = Me.a_int_id
                End If
                If objReader.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    ' uid and eid go only into private fields and are exposed through f_str_getUid
                    ' and f_str_getEid.
                    m_str_uid = objReader.Item("uid")
                End If
                If objReader.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = objReader.Item("eid")
                End If
                If objReader.Item("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = objReader.Item("active")
                    m_bol_active = Me.a_bol_active
                End If
                If objReader.Item("remitenteCorreo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_remitenteCorreo = objReader.Item("remitenteCorreo")
                    m_str_remitenteCorreo = Me.a_str_remitenteCorreo
                End If
                If objReader.Item("remitenteCorreo_codigo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_remitenteCorreo_codigo = objReader.Item("remitenteCorreo_codigo")
                    m_str_remitenteCorreo_codigo = Me.a_str_remitenteCorreo_codigo
                End If
                If objReader.Item("servidor").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_servidor = objReader.Item("servidor")
                    m_str_servidor = Me.a_str_servidor
                End If
                If objReader.Item("certificado").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_certificado = objReader.Item("certificado")
                    m_bol_certificado = Me.a_bol_certificado
                End If
                If objReader.Item("puerto").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_puerto = objReader.Item("puerto")
                    m_str_puerto = Me.a_str_puerto
                End If
                If objReader.Item("credenciales").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_credenciales = objReader.Item("credenciales")
                    m_str_credenciales = Me.a_str_credenciales
                End If
                If objReader.Item("cuentaCertificado").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_cuentaCertificado = objReader.Item("cuentaCertificado")
                    m_str_cuentaCertificado = Me.a_str_cuentaCertificado
                End If
                If objReader.Item("archivoCertificado").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_archivoCertificado = objReader.Item("archivoCertificado")
                    m_str_archivoCertificado = Me.a_str_archivoCertificado
                End If
                If objReader.Item("esGSuite").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_esGSuite = objReader.Item("esGSuite")
                    m_bol_esGSuite = Me.a_bol_esGSuite
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing and the Finally block checks IsClosed again,
            ' so the second close is skipped on this path.
            If Not objReader Is Nothing Then
                If Not objReader.IsClosed Then
                    objReader.Close()
                End If
            End If
            ' Only the message text is carried, prefixed with the class name, so the first
            ' exception's type and stack trace are not available to the caller.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not objReader Is Nothing Then
                If Not objReader.IsClosed Then
                    objReader.Close()
                End If
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Returns an empty string on success or the exception message on failure; it never throws from
    ''' the execute step. A caller-supplied transaction is used as given, and this method does not
    ''' commit or roll it back.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim intNumRegAfec As Integer
        Dim strError As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)  'instanciar la base 
        End If
        Dim dbcmd As Common.DbCommand = m_db.GetSqlStringCommand("upd_gen_remitenteCorreo")
        dbcmd.CommandType = CommandType.StoredProcedure
        ' The id is always sent, along with the modifier below. Example: a row loaded with
        ' servidor "a" and puerto "25", where only servidor is changed to "b", produces a command
        ' with @p_id, @p_servidor and @p_id_usuario_Modifico only.
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, Me.a_int_id)
        If Me.a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        ' VB's <> on strings treats Nothing and "" as equal, so setting a field to Nothing after
        ' it loaded as "" sends no parameter.
        If Me.a_str_remitenteCorreo <> m_str_remitenteCorreo Then
            m_db.AddInParameter(dbcmd, "@p_remitenteCorreo", DbType.String, Me.a_str_remitenteCorreo)
        End If
        If Me.a_str_remitenteCorreo_codigo <> m_str_remitenteCorreo_codigo Then
            m_db.AddInParameter(dbcmd, "@p_remitenteCorreo_codigo", DbType.String, Me.a_str_remitenteCorreo_codigo)
        End If
        If Me.a_str_servidor <> m_str_servidor Then
            m_db.AddInParameter(dbcmd, "@p_servidor", DbType.String, Me.a_str_servidor)
        End If
        If Me.a_bol_certificado <> m_bol_certificado Then
            m_db.AddInParameter(dbcmd, "@p_certificado", DbType.Boolean, Me.a_bol_certificado)
        End If
        If Me.a_str_puerto <> m_str_puerto Then
            m_db.AddInParameter(dbcmd, "@p_puerto", DbType.String, Me.a_str_puerto)
        End If
        If Me.a_str_credenciales <> m_str_credenciales Then
            m_db.AddInParameter(dbcmd, "@p_credenciales", DbType.String, Me.a_str_credenciales)
        End If
        If Me.a_str_cuentaCertificado <> m_str_cuentaCertificado Then
            m_db.AddInParameter(dbcmd, "@p_cuentaCertificado", DbType.String, Me.a_str_cuentaCertificado)
        End If
        If Me.a_str_archivoCertificado <> m_str_archivoCertificado Then
            m_db.AddInParameter(dbcmd, "@p_archivoCertificado", DbType.String, Me.a_str_archivoCertificado)
        End If
        If Me.a_bol_esGSuite <> m_bol_esGSuite Then
            m_db.AddInParameter(dbcmd, "@p_esGSuite", DbType.Boolean, Me.a_bol_esGSuite)
        End If
        m_db.AddInParameter(dbcmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ' The affected-row count is not examined, so an update that matches zero rows
                ' still returns an empty string.
                intNumRegAfec = m_db.ExecuteNonQuery(dbcmd, p_trn)
            Else
                intNumRegAfec = m_db.ExecuteNonQuery(dbcmd)
            End If
            ' The snapshot is refreshed only after the execute returns. If it throws, the snapshot
            ' keeps its old values, so a retry sends the same changed columns again.
            m_bol_active = Me.a_bol_active
            m_str_remitenteCorreo = Me.a_str_remitenteCorreo
            m_str_remitenteCorreo_codigo = Me.a_str_remitenteCorreo_codigo
            m_str_servidor = Me.a_str_servidor
            m_bol_certificado = Me.a_bol_certificado
            m_str_puerto = Me.a_str_puerto
            m_str_credenciales = Me.a_str_credenciales
            m_str_cuentaCertificado = Me.a_str_cuentaCertificado
            m_str_archivoCertificado = Me.a_str_archivoCertificado
            m_bol_esGSuite = Me.a_bol_esGSuite
        Catch ex As Exception
            strError = ex.Message
        End Try
        Return strError
    End Function

    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)  'instanciar la base 
        End If
        Dim objReader As SqlDataReader = Nothing
        Dim dbcmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_gen_remitenteCorreo")
        Dim strErr = ""

        ' uid and eid are stored before the execute, so they stay on the object even if the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcmd, "@p_eid", DbType.String, m_str_eid)

        ' Every field is sent whether or not it changed. a_bol_active is not a parameter, so the
        ' active state of a new row is decided by the procedure.
        m_db.AddInParameter(dbcmd, "@p_remitenteCorreo", DbType.String, Me.a_str_remitenteCorreo)
        m_db.AddInParameter(dbcmd, "@p_remitenteCorreo_codigo", DbType.String, Me.a_str_remitenteCorreo_codigo)
        m_db.AddInParameter(dbcmd, "@p_servidor", DbType.String, Me.a_str_servidor)
        m_db.AddInParameter(dbcmd, "@p_certificado", DbType.Boolean, Me.a_bol_certificado)
        m_db.AddInParameter(dbcmd, "@p_puerto", DbType.String, Me.a_str_puerto)
        m_db.AddInParameter(dbcmd, "@p_credenciales", DbType.String, Me.a_str_credenciales)
        m_db.AddInParameter(dbcmd, "@p_cuentaCertificado", DbType.String, Me.a_str_cuentaCertificado)
        m_db.AddInParameter(dbcmd, "@p_archivoCertificado", DbType.String, Me.a_str_archivoCertificado)
        m_db.AddInParameter(dbcmd, "@p_esGSuite", DbType.Boolean, Me.a_bol_esGSuite)
        ' The same audit user is passed as both creator and modifier.
        m_db.AddInParameter(dbcmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                objReader = m_db.ExecuteReader(dbcmd, p_trn)
            Else
                objReader = m_db.ExecuteReader(dbcmd)
            End If
            ' The procedure must return a row containing the new id; an empty result gives the
            ' message "No se insertó el registro" rather than an exception.
            If objReader.Read Then
                ' Only a_int_id is updated here; the m_ snapshot keeps its defaults. Example:
                ' after inserting servidor "x", m_str_servidor is still "", so a following
                ' f_strActualizar sends @p_servidor again.
                Me.a_int_id = objReader.Item("id")
            Else
                strErr = "No se insertó el registro"
            End If
        Catch ex As System.Exception
            strErr = ex.Message
        Finally
            If Not objReader Is Nothing Then
                If Not objReader.IsClosed Then
                    objReader.Close()
                End If
            End If
        End Try

        Return strErr
    End Function
    '''<exclude />
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim intNumRegAfec As Integer
        Dim strError As String = ""
        ' Uses m_db directly; on an object that was just deserialized, this line fails before the
        ' Try block.
        Dim dbcmd As Common.DbCommand = m_db.GetSqlStringCommand("act_gen_remitenteCorreo")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, Me.a_int_id)
        ' Sends the current a_bol_active without comparing it to the snapshot, so the same value
        ' can be resent without effect.
        m_db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                intNumRegAfec = m_db.ExecuteNonQuery(dbcmd, p_trn)
            Else
                intNumRegAfec = m_db.ExecuteNonQuery(dbcmd)
            End If
        Catch ex As Exception
            ' Errors come back as text prefixed with the class and method name, and an empty
            ' string means success.
            strError = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return strError
    End Function


    '''<exclude />
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        Dim intNumRegAfec As Integer
        Dim strError As String = ""
        ' Opens its own connection, so it works without an instance and without any loaded row.
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion) 'instanciar la base 
        Dim dbcmd As Common.DbCommand = db.GetSqlStringCommand("act_gen_remitenteCorreo")
        dbcmd.CommandType = CommandType.StoredProcedure
        ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of coming
        ' back as an error string.
        db.AddInParameter(dbcmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" gives False. "1", "" and "false" all give True.
        db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, IIf((p_bol_active = "0"), False, True))
        db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            ' The transaction parameter is required, but passing Nothing runs the command without
            ' a transaction.
            If p_trn IsNot Nothing Then
                intNumRegAfec = db.ExecuteNonQuery(dbcmd, p_trn)
            Else
                intNumRegAfec = db.ExecuteNonQuery(dbcmd)
            End If
        Catch ex As Exception
            strError = " - f_strActivarXID : " + ex.Message
        End Try
        Return strError
    End Function

    Public Shared Function f_dttgen_remitenteCorreos(ByVal p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbcmd As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion) 'instanciar la base 

        ' An empty eid selects the procedure without the _m suffix and sends no @p_eid; any other
        ' value selects the _m variant and passes eid through.
        If p_str_eid = "" Then
            dbcmd = db.GetSqlStringCommand("sel_gen_remitenteCorreos")
        Else
            dbcmd = db.GetSqlStringCommand("sel_gen_remitenteCorreos_m")
            db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcmd.CommandType = CommandType.StoredProcedure
        ' Empty filter, order and field-list arguments are left out entirely, so the procedure
        ' sees its own defaults for them.
        If p_str_filtro <> "" Then
            db.AddInParameter(dbcmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(dbcmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(dbcmd, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ' The first result table is renamed to "gen_remitenteCorreo" before it is returned;
            ' any further result sets are dropped.
            ds.Tables(0).TableName = "gen_remitenteCorreo"
            Return ds.Tables(0)
        Catch ex As Exception
            ' Unlike update and insert, read failures are thrown, wrapped with the method name.
            Throw New Exception("f_dttgen_remitenteCorreos : " + ex.Message)
        End Try
    End Function

    Public Shared Function f_dttListagen_remitenteCorreos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbcmd As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion) 'instanciar la base 

        ' Uses the same eid rule as f_dttgen_remitenteCorreos but accepts no filter, order or
        ' field arguments.
        If p_str_eid = "" Then
            dbcmd = db.GetSqlStringCommand("lis_gen_remitenteCorreos")
        Else
            dbcmd = db.GetSqlStringCommand("lis_gen_remitenteCorreos_m")
            db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcmd.CommandType = CommandType.StoredProcedure
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ds.Tables(0).TableName = "gen_remitenteCorreo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListagen_remitenteCorreos : " + ex.Message)
        End Try
    End Function

    '''<exclude />
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        ' Reads m_db directly and keys on a_int_id, so it needs an instance built by a constructor
        ' in this process.
        Dim dbcmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_gen_remitenteCorreo_aux")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            ds = m_db.ExecuteDataSet(dbcmd)
            If ds.Tables.Count = 1 Then
                If ds.Tables(0).Rows.Count = 1 Then
                End If
            End If
        Catch ex As Exception
            ' A failure is thrown with the class and method name prefixed to the message.
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub


    '''<exclude />
    Public Function f_dtt_envioCorreos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbcmd As Common.DbCommand
        ' With a non-empty eid, the _m procedure receives both @p_eid and the sender id added
        ' below; otherwise it receives only the sender id.
        If p_str_eid = "" Then
            dbcmd = m_db.GetSqlStringCommand("sel_gen_envioCorreosXremitenteCorreo")
        Else
            dbcmd = m_db.GetSqlStringCommand("sel_gen_envioCorreosXremitenteCorreo_m")
            m_db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcmd.CommandType = CommandType.StoredProcedure
        ' Filters the send records by this object's a_int_id; with a_int_id still 0, the procedure
        ' is called with 0.
        m_db.AddInParameter(dbcmd, "@p_id_remitenteCorreo", DbType.Int32, Me.a_int_id)
        Try
            ds = m_db.ExecuteDataSet(dbcmd)
            ds.Tables(0).TableName = "gen_remitenteCorreo"
            Return ds.Tables(0)
        Catch ex As Exception
            ' The error label reads "f_dttenvioCorreo", which is the text to search for in logs
            ' for this method.
            Throw New Exception(Me.GetType.Name + " - f_dttenvioCorreo : " + ex.Message)
        End Try
    End Function


End Class
End Namespace
