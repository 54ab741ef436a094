Imports System.Data.SqlClient
Imports System.Data.Common
Namespace capadatos.samm_datos
''' <summary>
''' Un correo de una corrida de envío masivo (gen_registroEnvio): el objeto, su dirección, la
''' respuesta del envío, si salió (estado) y si falló teniendo dirección (reintentar).
''' </summary>
<Serializable()> _
Public Class gen_detalleRegistroEnvio
    ''' <summary>
    ''' Stays 0 until the loading constructor finds a row or f_strInsertar succeeds.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    ''' <summary>
    ''' The id of the parent gen_registroEnvio run. It is sent as given and is not checked here.
    ''' </summary>
    Public a_int_id_registroEnvio As Integer = 0
    Public a_int_idObjeto As Integer = 0
    Public a_str_email As String = ""
    Public a_str_respuesta As String = ""
    ''' <summary>
    ''' The estado and reintentar flags start False, so a new detail counts as not sent and not to
    ''' retry unless the caller sets them.
    ''' </summary>
    Public a_bol_estado As Boolean = False
    Public a_bol_reintentar As Boolean = False

    ''' <summary>
    ''' The m_ fields are the snapshot from the loading constructor. f_strActualizar compares the a_
    ''' fields against them.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_int_id_registroEnvio As Integer = 0
    Private m_int_idObjeto As Integer = 0
    Private m_str_email As String = ""
    Private m_str_respuesta As String = ""
    Private m_bol_estado As Boolean = False
    Private m_bol_reintentar As Boolean = False
    ''' <summary>
    ''' The uid and eid are filled on load or by f_strInsertar and are never sent on update.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not serialized, so after deserialization m_db is Nothing. Only f_strInsertar rebuilds it.
    ''' </summary>
    <NonSerialized()> Private m_db As Database = Nothing

    ''' <summary>
    ''' Builds an empty detail for insertion, with the snapshot left at the defaults.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Reads one row through reg_gen_detalleRegistroEnvio. If no row is found, nothing is raised
    ''' and all fields keep their defaults.
    ''' </summary>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim objReader As SqlDataReader = Nothing
        Dim dbcmd As DbCommand = m_db.GetSqlStringCommand("reg_gen_detalleRegistroEnvio")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, p_id)
        Try
            objReader = m_db.ExecuteReader(dbcmd)
            If objReader.Read Then
                ' A DBNull column is skipped, so its field keeps "", 0 or False.
                If Not IsDBNull(objReader.Item("id")) Then Me.a_int_id = objReader.Item("id")
                If Not IsDBNull(objReader.Item("uid")) Then m_str_uid = objReader.Item("uid")
                If Not IsDBNull(objReader.Item("eid")) Then m_str_eid = objReader.Item("eid")
                ' Both statements after the colon belong to the single-line If, so the a_ field
                ' and its snapshot are set together and start equal.
                If Not IsDBNull(objReader.Item("active")) Then Me.a_bol_active = objReader.Item("active") : m_bol_active = Me.a_bol_active
                If Not IsDBNull(objReader.Item("id_registroEnvio")) Then Me.a_int_id_registroEnvio = objReader.Item("id_registroEnvio") : m_int_id_registroEnvio = Me.a_int_id_registroEnvio
                If Not IsDBNull(objReader.Item("idObjeto")) Then Me.a_int_idObjeto = objReader.Item("idObjeto") : m_int_idObjeto = Me.a_int_idObjeto
                If Not IsDBNull(objReader.Item("email")) Then Me.a_str_email = objReader.Item("email") : m_str_email = Me.a_str_email
                If Not IsDBNull(objReader.Item("respuesta")) Then Me.a_str_respuesta = objReader.Item("respuesta") : m_str_respuesta = Me.a_str_respuesta
                If Not IsDBNull(objReader.Item("estado")) Then Me.a_bol_estado = objReader.Item("estado") : m_bol_estado = Me.a_bol_estado
                If Not IsDBNull(objReader.Item("reintentar")) Then Me.a_bol_reintentar = objReader.Item("reintentar") : m_bol_reintentar = Me.a_bol_reintentar
            End If
        Catch ex As Exception
            ' Any failure is rethrown with the class name before the original message.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            ' The reader is closed even on error, which frees its connection.
            If Not objReader Is Nothing AndAlso Not objReader.IsClosed Then objReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Devuelve "" o el mensaje de error; solo envía los campos que cambiaron desde la carga.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Returns "" on success or the exception message. The caller must check it, because
        ' nothing is rethrown.
        Dim strError As String = ""
        Dim dbcmd As DbCommand = m_db.GetSqlStringCommand("upd_gen_detalleRegistroEnvio")
        dbcmd.CommandType = CommandType.StoredProcedure
        ' The id always goes, because it names the row. For example, if a detail loaded with
        ' estado False is set to True after a send, only @p_id, @p_estado and the user are sent.
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, Me.a_int_id)
        If Me.a_bol_active <> m_bol_active Then m_db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        If Me.a_int_id_registroEnvio <> m_int_id_registroEnvio Then m_db.AddInParameter(dbcmd, "@p_id_registroEnvio", DbType.Int32, Me.a_int_id_registroEnvio)
        If Me.a_int_idObjeto <> m_int_idObjeto Then m_db.AddInParameter(dbcmd, "@p_idObjeto", DbType.Int32, Me.a_int_idObjeto)
        ' A changed address is sent, but reintentar is not recomputed from it here. Each flag goes
        ' only if the caller changed it.
        If Me.a_str_email <> m_str_email Then m_db.AddInParameter(dbcmd, "@p_email", DbType.String, Me.a_str_email)
        If Me.a_str_respuesta <> m_str_respuesta Then m_db.AddInParameter(dbcmd, "@p_respuesta", DbType.String, Me.a_str_respuesta)
        If Me.a_bol_estado <> m_bol_estado Then m_db.AddInParameter(dbcmd, "@p_estado", DbType.Boolean, Me.a_bol_estado)
        If Me.a_bol_reintentar <> m_bol_reintentar Then m_db.AddInParameter(dbcmd, "@p_reintentar", DbType.Boolean, Me.a_bol_reintentar)
        ' The modifying user goes on every call, even when no field differs from the snapshot.
        m_db.AddInParameter(dbcmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ' The affected row count is ignored, so an unknown id still returns "".
                m_db.ExecuteNonQuery(dbcmd, p_trn)
            Else
                m_db.ExecuteNonQuery(dbcmd)
            End If
        Catch ex As Exception
            ' The snapshot is not refreshed after success. Calling again resends the same changed
            ' fields.
            strError = ex.Message
        End Try
        Return strError
    End Function

    ''' <summary>
    ''' Inserta y deja el id nuevo en a_int_id; devuelve "" o el mensaje de error.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the Database lost in serialization before the command is created.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim strError As String = ""
        Dim dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_gen_detalleRegistroEnvio")
        m_str_uid = p_str_uid
        m_str_eid = p_str_eid
        dbcmd.CommandType = CommandType.StoredProcedure
        ' Every field is sent as it stands, whatever the snapshot holds. The snapshot stays at its
        ' defaults after the insert.
        m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbcmd, "@p_id_registroEnvio", DbType.Int32, Me.a_int_id_registroEnvio)
        m_db.AddInParameter(dbcmd, "@p_idObjeto", DbType.Int32, Me.a_int_idObjeto)
        m_db.AddInParameter(dbcmd, "@p_email", DbType.String, Me.a_str_email)
        m_db.AddInParameter(dbcmd, "@p_respuesta", DbType.String, Me.a_str_respuesta)
        m_db.AddInParameter(dbcmd, "@p_estado", DbType.Boolean, Me.a_bol_estado)
        m_db.AddInParameter(dbcmd, "@p_reintentar", DbType.Boolean, Me.a_bol_reintentar)
        ' The same user is recorded as creator and modifier.
        m_db.AddInParameter(dbcmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ' With a transaction, the row is written in the caller's transaction, and the
                ' caller decides commit or rollback.
                dr = m_db.ExecuteReader(dbcmd, p_trn)
            Else
                dr = m_db.ExecuteReader(dbcmd)
            End If
            ' Only the first row is read, and its id column becomes a_int_id. No row gives the
            ' not-inserted message.
            If dr.Read = True Then
                Me.a_int_id = dr("id")
            Else
                strError = "No se insertó el registro"
            End If
        Catch ex As Exception
            ' Exceptions become the returned message instead of propagating.
            strError = ex.Message
        Finally
            ' The reader is closed in every case, releasing the connection when no transaction was
            ' given.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
        Return strError
    End Function

    ''' <summary>
    ''' Un eid vacío usa el procedimiento sin _m; si no, el _m con el eid.
    ''' </summary>
    Public Shared Function f_dttgen_detalleRegistroEnvios(ByVal p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        ' Empty filter, order and field list are left out. An empty eid uses
        ' sel_gen_detalleRegistroEnvios, and any other eid uses the _m procedure with @p_eid.
        Dim ds As New DataSet
        Dim dbcmd As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcmd = db.GetSqlStringCommand("sel_gen_detalleRegistroEnvios")
        Else
            dbcmd = db.GetSqlStringCommand("sel_gen_detalleRegistroEnvios_m")
            db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then db.AddInParameter(dbcmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbcmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbcmd, "@p_campos", DbType.String, p_str_campos)
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ' Renamed so callers can find the table by name.
            ds.Tables(0).TableName = "gen_detalleRegistroEnvio"
            Return ds.Tables(0)
        Catch ex As Exception
            ' Any failure, including a missing result table, is rethrown prefixed with the method
            ' name.
            Throw New Exception("f_dttgen_detalleRegistroEnvios : " + ex.Message)
        End Try
    End Function
End Class
End Namespace
