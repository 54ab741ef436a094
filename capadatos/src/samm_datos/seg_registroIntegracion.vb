' Reads and writes one integration log row through stored procedures on an Enterprise Library
' Database. It can load a row by id, insert a new row, update only the changed columns, and set
' the active flag, and shared functions return lists as DataTables. The a_ fields hold the values
' being edited, and the m_ snapshot holds what was last loaded or saved. A row must be loaded, or
' inserted first, so that a_int_id and the snapshot are set before f_strActualizar or f_strActivar
' runs. Instance writes return an error text, which is empty on success, while loading and the
' list queries throw a wrapped exception.
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Integration log record. Each public a_ field has a private m_ twin holding the value last read
''' from or saved to the database, so an update sends only the fields whose a_ value differs.
''' </summary>
<Serializable>
Public Class seg_registroIntegracion
    ''' <summary>
    ''' Key of the row. It stays 0 when the loading constructor finds no row, and the update and
    ''' activation procedures receive whatever value it holds.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_registroIntegracion As String = ""
    Public a_str_registroIntegracion_codigo As String = ""
    Public a_str_mensaje As String = ""
    Public a_str_respuesta As String = ""
    Public a_str_codigoRespuesta As String = ""
    Public a_int_idObjeto As Integer = 0
    Public a_int_id_puntoIntegracion As Integer = 0
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares. It has no snapshot comparison and no insert
    ''' parameter, so it is never written back.
    ''' </summary>
    Public a_str_puntoIntegracion_aux As String = ""
    Public a_int_numeroReintento As Integer = 0
    ''' <summary>
    ''' Snapshot of the loaded values, compared against the a_ fields in f_strActualizar. The
    ''' loading constructor fills it, and a successful update or insert refreshes it.
    ''' </summary>
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' p_copiarInstantanea does not copy this field. f_strActualizar refreshes it itself, while
    ''' f_strInsertar and f_strActivar leave it as it was.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_registroIntegracion As String = ""
    Private m_str_registroIntegracion_codigo As String = ""
    Private m_str_mensaje As String = ""
    Private m_str_respuesta As String = ""
    Private m_str_codigoRespuesta As String = ""
    Private m_int_idObjeto As Integer = 0
    Private m_int_id_puntoIntegracion As Integer = 0
    Private m_str_puntoIntegracion_aux As String = ""
    Private m_int_numeroReintento As Integer = 0
    ''' <summary>
    ''' uid and eid have no public a_ field. They come only from the loading constructor or from the
    ''' f_strInsertar arguments, and they are read through the getters.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on update and activation, and as both creator and modifier on
    ''' insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' It is excluded from serialization, so a deserialized instance holds Nothing here. Only
    ''' f_strInsertar recreates it, and the other instance methods call it directly.
    ''' </summary>
    <NonSerialized>
    Private m_db As Database

    'Obtiene el UID del registro
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    'Obtiene el EID del registro
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Builds an empty record for a later f_strInsertar. Nothing is read, so the snapshot keeps its
    ''' defaults.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with the given id. If no row comes back, every field keeps its default and no
    ''' error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lector As SqlClient.SqlDataReader = Nothing
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_seg_registroIntegracion")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            lector = m_db.ExecuteReader(cmd)
            If lector.Read Then
                ' A NULL column leaves both the a_ field and its snapshot at their defaults, so
                ' the two still match and an update will not send that column.
                If lector("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = lector("id")
                    m_int_id = a_int_id
                End If
                If lector("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = lector("uid")
                End If
                If lector("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = lector("eid")
                End If
                If lector("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = lector("active")
                    m_bol_active = a_bol_active
                End If
                If lector("registroIntegracion").GetType.ToString <> "System.DBNull" Then
                    a_str_registroIntegracion = lector("registroIntegracion")
                    m_str_registroIntegracion = a_str_registroIntegracion
                End If
                If lector("registroIntegracion_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_registroIntegracion_codigo = lector("registroIntegracion_codigo")
                    m_str_registroIntegracion_codigo = a_str_registroIntegracion_codigo
                End If
                If lector("mensaje").GetType.ToString <> "System.DBNull" Then
                    a_str_mensaje = lector("mensaje")
                    m_str_mensaje = a_str_mensaje
                End If
                If lector("respuesta").GetType.ToString <> "System.DBNull" Then
                    a_str_respuesta = lector("respuesta")
                    m_str_respuesta = a_str_respuesta
                End If
                If lector("codigoRespuesta").GetType.ToString <> "System.DBNull" Then
                    a_str_codigoRespuesta = lector("codigoRespuesta")
                    m_str_codigoRespuesta = a_str_codigoRespuesta
                End If
                If lector("idObjeto").GetType.ToString <> "System.DBNull" Then
                    a_int_idObjeto = lector("idObjeto")
                    m_int_idObjeto = a_int_idObjeto
                End If
                If lector("id_puntoIntegracion").GetType.ToString <> "System.DBNull" Then
                    a_int_id_puntoIntegracion = lector("id_puntoIntegracion")
                    m_int_id_puntoIntegracion = a_int_id_puntoIntegracion
                End If
                If lector("numeroReintento").GetType.ToString <> "System.DBNull" Then
                    a_int_numeroReintento = lector("numeroReintento")
                    m_int_numeroReintento = a_int_numeroReintento
                End If
            End If
        Catch ex As Exception
            If lector IsNot Nothing Then
                If lector.IsClosed = False Then lector.Close()
            End If
            ' The reader is closed before the rethrow, and the message is prefixed with the type
            ' name.
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If lector IsNot Nothing Then
                If lector.IsClosed = False Then lector.Close()
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional p_trn As Common.DbTransaction = Nothing) As String
        Dim reg As Integer
        Dim str_error As String = ""
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("upd_seg_registroIntegracion")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_registroIntegracion <> m_str_registroIntegracion Then
            m_db.AddInParameter(cmd, "@p_registroIntegracion", DbType.String, a_str_registroIntegracion)
        End If
        If a_str_registroIntegracion_codigo <> m_str_registroIntegracion_codigo Then
            m_db.AddInParameter(cmd, "@p_registroIntegracion_codigo", DbType.String, a_str_registroIntegracion_codigo)
        End If
        If a_str_mensaje <> m_str_mensaje Then
            m_db.AddInParameter(cmd, "@p_mensaje", DbType.String, a_str_mensaje)
        End If
        If a_str_respuesta <> m_str_respuesta Then
            m_db.AddInParameter(cmd, "@p_respuesta", DbType.String, a_str_respuesta)
        End If
        If a_str_codigoRespuesta <> m_str_codigoRespuesta Then
            m_db.AddInParameter(cmd, "@p_codigoRespuesta", DbType.String, a_str_codigoRespuesta)
        End If
        If a_int_idObjeto <> m_int_idObjeto Then
            m_db.AddInParameter(cmd, "@p_idObjeto", DbType.Int32, a_int_idObjeto)
        End If
        If a_int_id_puntoIntegracion <> m_int_id_puntoIntegracion Then
            m_db.AddInParameter(cmd, "@p_id_puntoIntegracion", DbType.Int32, a_int_id_puntoIntegracion)
        End If
        If a_int_numeroReintento <> m_int_numeroReintento Then
            m_db.AddInParameter(cmd, "@p_numeroReintento", DbType.Int32, a_int_numeroReintento)
        End If
        ' With no changed fields, the call still runs with only the id and the user.
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                reg = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                reg = m_db.ExecuteNonQuery(cmd)
            End If
            ' Refreshing the snapshot after success means a second call without edits sends no
            ' optional fields.
            p_copiarInstantanea()
            ' Needed because p_copiarInstantanea leaves m_bol_active out.
            m_bol_active = a_bol_active
        Catch ex As Exception
            ' On failure the snapshot is left alone, so a retry sends the same changed fields
            ' again.
            str_error = ex.Message
        End Try
        Return str_error
    End Function

    ''' <summary>
    ''' Copies every editable a_ field into the snapshot except active and the aux text. After this,
    ''' f_strActualizar sees no differences until the fields are edited again.
    ''' </summary>
    Private Sub p_copiarInstantanea()
        m_int_id = a_int_id
        m_str_registroIntegracion = a_str_registroIntegracion
        m_str_registroIntegracion_codigo = a_str_registroIntegracion_codigo
        m_str_mensaje = a_str_mensaje
        m_str_respuesta = a_str_respuesta
        m_str_codigoRespuesta = a_str_codigoRespuesta
        m_int_idObjeto = a_int_idObjeto
        m_int_id_puntoIntegracion = a_int_id_puntoIntegracion
        m_int_numeroReintento = a_int_numeroReintento
    End Sub

    ''' <summary>
    ''' Sends every editable field except active and returns the new id from the first row the
    ''' procedure returns. With a transaction the command joins it; otherwise the Database opens its
    ''' own connection.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As Common.DbTransaction = Nothing) As String
        ' Recreates the connection here, so an instance whose m_db is Nothing, such as a
        ' deserialized one, can still insert.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lector As SqlClient.SqlDataReader = Nothing
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_registroIntegracion")
        Dim str_error As String = ""
        ' uid and eid are stored before the call runs, so they stay set even when the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd, "@p_registroIntegracion", DbType.String, a_str_registroIntegracion)
        m_db.AddInParameter(cmd, "@p_registroIntegracion_codigo", DbType.String, a_str_registroIntegracion_codigo)
        m_db.AddInParameter(cmd, "@p_mensaje", DbType.String, a_str_mensaje)
        m_db.AddInParameter(cmd, "@p_respuesta", DbType.String, a_str_respuesta)
        m_db.AddInParameter(cmd, "@p_codigoRespuesta", DbType.String, a_str_codigoRespuesta)
        m_db.AddInParameter(cmd, "@p_idObjeto", DbType.Int32, a_int_idObjeto)
        m_db.AddInParameter(cmd, "@p_id_puntoIntegracion", DbType.Int32, a_int_id_puntoIntegracion)
        m_db.AddInParameter(cmd, "@p_numeroReintento", DbType.Int32, a_int_numeroReintento)
        ' The same user id is passed as both creator and modifier.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                lector = m_db.ExecuteReader(cmd, p_trn)
            Else
                lector = m_db.ExecuteReader(cmd)
            End If
            ' Only the first row is read, and its id column becomes a_int_id before the snapshot
            ' is copied.
            If lector.Read Then
                a_int_id = lector("id")
                p_copiarInstantanea()
            Else
                ' An empty result is reported as an error text rather than an exception.
                str_error = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_error = ex.Message
        Finally
            If lector IsNot Nothing Then
                If lector.IsClosed = False Then lector.Close()
            End If
        End Try
        Return str_error
    End Function

    Public Function f_strActivar(Optional p_trn As Common.DbTransaction = Nothing) As String
        Dim reg As Integer
        Dim str_error As String = ""

        Dim cmd As Common.DbCommand

        cmd = m_db.GetSqlStringCommand("act_seg_registroIntegracion")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        ' The flag is sent even when it has not changed.
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                reg = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                reg = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            str_error = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        Return str_error
    End Function

    'Activar Inactivar Registro via ID.
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As Common.DbTransaction) As String
        ' Shared version of f_strActivar that needs no loaded instance. Passing Nothing as the
        ' transaction runs the command on its own connection.
        Dim reg As Integer
        Dim str_error As String = ""
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim cmd As Common.DbCommand

        cmd = m_db.GetSqlStringCommand("act_seg_registroIntegracion")
        cmd.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id raises an exception instead of coming back
        ' as error text.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" means inactive. Any other text, including "" or "false", sends
        ' True.
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                reg = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                reg = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            str_error = " - f_strActivarXID : " & ex.Message
        End Try
        Return str_error
    End Function

    ''' <summary>
    ''' Returns the first result table, renamed to seg_registroIntegracion. If the procedure returns
    ''' no table, the Tables(0) access fails and is rethrown with this function's name.
    ''' </summary>
    Public Shared Function f_dttseg_registroIntegraciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts_datos As New DataSet
        Dim cmd As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' An empty eid, or Nothing, which VB compares as "", chooses the procedure without the
        ' @p_eid parameter. Any other value chooses the _m procedure and passes it.
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_seg_registroIntegraciones")
        Else
            cmd = db.GetSqlStringCommand("sel_seg_registroIntegraciones_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        ' Empty filter, order or field-list text leaves that parameter out, so the procedure's own
        ' default applies.
        If p_str_filtro <> "" Then db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
        Try
            dts_datos = db.ExecuteDataSet(cmd)
            ' The rename lets callers find the table under the entity name whatever name the
            ' procedure gave it.
            dts_datos.Tables(0).TableName = "seg_registroIntegracion"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttseg_registroIntegraciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Picks its procedure by eid in the same way as f_dttseg_registroIntegraciones, but takes no
    ''' filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListaseg_registroIntegraciones(ByVal p_str_eid As String) As DataTable
        Dim dts_datos As New DataSet
        Dim cmd As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_seg_registroIntegraciones")
        Else
            cmd = db.GetSqlStringCommand("lis_seg_registroIntegraciones_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        Try
            dts_datos = db.ExecuteDataSet(cmd)
            dts_datos.Tables(0).TableName = "seg_registroIntegracion"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaseg_registroIntegraciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the display text for the integration point of the current a_int_id and stores it in
    ''' a_str_puntoIntegracion_aux. It uses m_db directly, so it needs an instance built by a
    ''' constructor.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dts_datos As New DataSet
        Dim cmd As Common.DbCommand

        cmd = m_db.GetSqlStringCommand("reg_seg_registroIntegracion_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            dts_datos = m_db.ExecuteDataSet(cmd)
            ' The text is taken only when exactly one table with exactly one row comes back. Any
            ' other shape leaves the previous value unchanged without an error.
            If dts_datos.Tables.Count = 1 Then
                If dts_datos.Tables(0).Rows.Count = 1 Then
                    a_str_puntoIntegracion_aux = dts_datos.Tables(0).Rows(0).Item("puntoIntegracion")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
