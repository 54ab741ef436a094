' Reads and writes one cost-center record through stored procedures, using an Enterprise Library
' Database built from the connection string that conexion supplies. Callers edit the public a_
' fields, while the private m_ fields keep the values as they were loaded, so f_strActualizar can
' send only the columns that changed. The id constructor loads a row; the other constructor only
' opens the database handle, for a record that f_strInsertar will create. Instance methods use
' m_db, while the Shared methods build their own handle on each call. Write methods return an
' empty string on success or an error message, and read methods throw a new exception carrying
' only the original message.
Imports capadatos.samm_datos

Namespace capadatos.samm_datos
<Serializable()> _
Public Class doc_centroCosto
    ''' <summary>
    ''' Working copy that callers read and edit; these are the values sent to insert, update and
    ''' activate.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_centroCosto As String = ""
    Public a_str_centroCosto_codigo As String = ""

    ''' <summary>
    ''' Values as read by the id constructor. The update compares against them, and nothing here
    ''' refreshes them after a write, so repeating f_strActualizar with the same edits sends the
    ''' same parameters again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_centroCosto As String = ""
    Private m_str_centroCosto_codigo As String = ""
    ''' <summary>
    ''' Set either by the load or by f_strInsertar, and exposed only through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Passed to every write as the modifying user, and on insert also as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not carried through serialization, so after deserializing it is Nothing until something
    ''' recreates it; of the instance methods, only f_strInsertar does that.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

    '-----------------------------------------------------------------------
    'Getters
    '-----------------------------------------------------------------------
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    'Constructor 
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Opens the database handle only, with no read, so every field keeps its default: id 0,
        ' active True and empty strings.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record with id p_id; if the procedure returns no row, the object keeps its
    ''' defaults (a_int_id stays 0) and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        Dim m_dtr_reader As SqlClient.SqlDataReader = Nothing
        Dim m_cmd As Common.DbCommand

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' The procedure name is passed as command text, and switching CommandType makes that text
        ' run as a stored procedure.
        m_cmd = m_db.GetSqlStringCommand("reg_doc_centroCosto")
        m_cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(m_cmd, "@p_id", DbType.Int32, p_id)

        Try
            ' The cast assumes the Database is backed by the SQL Server client provider.
            m_dtr_reader = CType(m_db.ExecuteReader(m_cmd), SqlClient.SqlDataReader)


            ' Only the first row is used.
            If m_dtr_reader.Read Then

                ' A column that is DBNull is skipped, so both the a_ and m_ copies keep the same
                ' default, and a later update treats that field as unchanged.
                If m_dtr_reader.Item("id").GetType.ToString <> "System.DBNull" Then
                    ' Id, active and the two text fields are copied into both the a_ and m_
                    ' copies, which makes them equal right after loading.
                    a_int_id = m_dtr_reader.Item("id")
                    m_int_id = a_int_id
                End If

                If m_dtr_reader.Item("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = m_dtr_reader.Item("uid")
                End If

                If m_dtr_reader.Item("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = m_dtr_reader.Item("eid")
                End If

                If m_dtr_reader.Item("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = m_dtr_reader.Item("active")
                    m_bol_active = a_bol_active
                End If

                If m_dtr_reader.Item("centroCosto").GetType.ToString <> "System.DBNull" Then
                    a_str_centroCosto = m_dtr_reader.Item("centroCosto")
                    m_str_centroCosto = a_str_centroCosto
                End If

                If m_dtr_reader.Item("centroCosto_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_centroCosto_codigo = m_dtr_reader.Item("centroCosto_codigo")
                    m_str_centroCosto_codigo = a_str_centroCosto_codigo
                End If

            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing; Finally would close it too, and the IsClosed
            ' checks prevent a second Close.
            If m_dtr_reader IsNot Nothing Then
                If Not m_dtr_reader.IsClosed Then
                    m_dtr_reader.Close()
                End If
            End If
            ' Only the message is kept, prefixed with the class name; the original exception is
            ' not attached.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If m_dtr_reader IsNot Nothing Then
                If Not m_dtr_reader.IsClosed Then
                    m_dtr_reader.Close()
                End If
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional p_trn As Common.DbTransaction = Nothing) As String

        Dim m_cmd As Common.DbCommand
        Dim m_int_value As Integer
        Dim m_str_mensaje As String = ""

        m_cmd = m_db.GetSqlStringCommand("upd_doc_centroCosto")
        m_cmd.CommandType = CommandType.StoredProcedure
        ' The target row comes from a_int_id, not m_int_id, so changing a_int_id redirects the
        ' update.
        m_db.AddInParameter(m_cmd, "@p_id", DbType.Int32, a_int_id)
        ' On an instance from the one-argument constructor the snapshot holds defaults, so only
        ' values that differ from True or "" are sent.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(m_cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_centroCosto <> m_str_centroCosto Then
            m_db.AddInParameter(m_cmd, "@p_centroCosto", DbType.String, a_str_centroCosto)
        End If
        If a_str_centroCosto_codigo <> m_str_centroCosto_codigo Then
            m_db.AddInParameter(m_cmd, "@p_centroCosto_codigo", DbType.String, a_str_centroCosto_codigo)
        End If

        m_db.AddInParameter(m_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins it; otherwise it runs on its own connection.
            If p_trn IsNot Nothing Then
                m_int_value = m_db.ExecuteNonQuery(m_cmd, p_trn)
            Else
                m_int_value = m_db.ExecuteNonQuery(m_cmd)
            End If
        Catch ex As Exception
            m_str_mensaje = ex.Message
        End Try
        Return m_str_mensaje
    End Function

    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As Common.DbTransaction = Nothing) As String
        ' Recreates the handle when it is missing, for example on a deserialized instance.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim m_dtr_reader As SqlClient.SqlDataReader = Nothing
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_centroCosto")
        Dim m_str_mensaje As String = ""

        ' Stored so that f_str_getUid and f_str_getEid return the values used for the insert.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)

        ' Active is not sent on insert; only the two text fields and the user ids are.
        m_db.AddInParameter(cmd, "@p_centroCosto", DbType.String, a_str_centroCosto)
        m_db.AddInParameter(cmd, "@p_centroCosto_codigo", DbType.String, a_str_centroCosto_codigo)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If p_trn IsNot Nothing Then
                m_dtr_reader = CType(m_db.ExecuteReader(cmd, p_trn), SqlClient.SqlDataReader)
            Else
                m_dtr_reader = CType(m_db.ExecuteReader(cmd), SqlClient.SqlDataReader)
            End If

            ' The new id is read from the first row's "id" column into a_int_id only; m_int_id
            ' keeps its previous value. No row gives a fixed error message instead.
            If m_dtr_reader.Read Then
                Me.a_int_id = m_dtr_reader.Item("id")
            Else
                m_str_mensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            m_str_mensaje = ex.Message
        Finally
            If m_dtr_reader IsNot Nothing Then
                If Not m_dtr_reader.IsClosed Then
                    m_dtr_reader.Close()
                End If
            End If
        End Try
        Return m_str_mensaje
    End Function

    ''' <summary>
    ''' Unlike the update, this sends a_bol_active every time, whether or not it differs from the
    ''' snapshot. Errors are returned with the class and method name as a prefix.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As Common.DbTransaction = Nothing) As String

        Dim m_cmd As Common.DbCommand
        Dim m_int_value As Integer
        Dim m_str_mensaje As String = ""

        m_cmd = m_db.GetSqlStringCommand("act_doc_centroCosto")
        m_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(m_cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(m_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                m_int_value = m_db.ExecuteNonQuery(m_cmd, p_trn)
            Else
                m_int_value = m_db.ExecuteNonQuery(m_cmd)
            End If
        Catch ex As Exception
            m_str_mensaje = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return m_str_mensaje
    End Function

    ''' <summary>
    ''' Shared form taking id and active as strings. CInt runs before the Try, so a non-numeric id
    ''' throws instead of coming back as a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        ' Each call builds its own Database, so no instance state is needed.
        Dim m As New conexion
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(m.f_str_cadenaConexion)
        Dim m_cmd As Common.DbCommand
        Dim m_int_value As Integer
        Dim m_str_mensaje As String = ""

        m_cmd = m_db.GetSqlStringCommand("act_doc_centroCosto")
        m_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means False; any other value, such as "1", "false" or "",
        ' becomes True.
        m_db.AddInParameter(m_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(m_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                m_int_value = m_db.ExecuteNonQuery(m_cmd, p_trn)
            Else
                m_int_value = m_db.ExecuteNonQuery(m_cmd)
            End If
        Catch ex As Exception
            m_str_mensaje = " - f_strActivarXID : " + ex.Message
        End Try
        Return m_str_mensaje
    End Function

    ''' <summary>
    ''' Returns the first result table renamed to "doc_centroCosto". An empty filter, order or field
    ''' list leaves that parameter out; under VB string comparison Nothing equals "", so Nothing is
    ''' treated the same way.
    ''' </summary>
    Public Shared Function f_dttdoc_centroCostos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        Dim m_dts_aux As New DataSet
        Dim m_cmd As Common.DbCommand

        Dim m As New conexion
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(m.f_str_cadenaConexion)

        ' An empty eid selects the plain procedure; otherwise the _m variant is used and receives
        ' @p_eid.
        If p_str_eid = "" Then
            m_cmd = m_db.GetSqlStringCommand("sel_doc_centroCostos")
        Else
            m_cmd = m_db.GetSqlStringCommand("sel_doc_centroCostos_m")
            m_db.AddInParameter(m_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        m_cmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            m_db.AddInParameter(m_cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            m_db.AddInParameter(m_cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            m_db.AddInParameter(m_cmd, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            m_dts_aux = m_db.ExecuteDataSet(m_cmd)
            ' If the procedure returns no result set, Tables(0) fails and the failure is rethrown
            ' with the method name.
            m_dts_aux.Tables(0).TableName = "doc_centroCosto"
            Return m_dts_aux.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_centroCostos : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same selection by eid as f_dttdoc_centroCostos, but with no filter, order or field
    ''' parameters.
    ''' </summary>
    Public Shared Function f_dttListadoc_centroCostos(ByVal p_str_eid As String) As DataTable

        Dim m_dts_aux As New DataSet
        Dim m_cmd As Common.DbCommand

        Dim m As New conexion
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(m.f_str_cadenaConexion)

        If p_str_eid = "" Then
            m_cmd = m_db.GetSqlStringCommand("lis_doc_centroCostos")
        Else
            m_cmd = m_db.GetSqlStringCommand("lis_doc_centroCostos_m")
            m_db.AddInParameter(m_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        m_cmd.CommandType = CommandType.StoredProcedure

        Try
            m_dts_aux = m_db.ExecuteDataSet(m_cmd)
            m_dts_aux.Tables(0).TableName = "doc_centroCosto"
            Return m_dts_aux.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_centroCostos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs reg_doc_centroCosto_aux for the current a_int_id; any failure is rethrown with the
    ''' class and method names.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim m_dts_resultado As New DataSet
        Dim m_cmd As Common.DbCommand

        m_cmd = m_db.GetSqlStringCommand("reg_doc_centroCosto_aux")
        m_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmd, "@p_id", DbType.Int32, Me.a_int_id)

        Try
            m_dts_resultado = m_db.ExecuteDataSet(m_cmd)
            ' The test requires exactly one table holding exactly one row.
            If (m_dts_resultado.Tables.Count = 1 AndAlso m_dts_resultado.Tables(0).Rows.Count = 1) Then

            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists documents for this cost center, keyed by a_int_id, so it needs a loaded or inserted
    ''' instance and a live m_db.
    ''' </summary>
    Public Function f_dtt_documento_ot_centroCostos(ByVal p_str_eid As String) As DataTable

        Dim m_dts_aux As New DataSet
        Dim m_cmd As Common.DbCommand

        If p_str_eid = "" Then
            ' The procedure names include a dot and are used as written.
            m_cmd = m_db.GetSqlStringCommand("sel_doc_documento.ot_centroCostosXcentroCosto")
        Else
            m_cmd = m_db.GetSqlStringCommand("sel_doc_documento.ot_centroCostosXcentroCosto_m")
            m_db.AddInParameter(m_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        m_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(m_cmd, "@p_id_centroCosto", DbType.Int32, Me.a_int_id)

        Try
            m_dts_aux = m_db.ExecuteDataSet(m_cmd)
            ' The result table gets the same name as the cost-center lists.
            m_dts_aux.Tables(0).TableName = "doc_centroCosto"
            Return m_dts_aux.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttdocumento.ot_centroCosto : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as f_dtt_documento_ot_centroCostos, but for item documents keyed by a_int_id.
    ''' </summary>
    Public Function f_dtt_itemDocumentos(ByVal p_str_eid As String) As DataTable

        Dim m_dts_aux As New DataSet
        Dim m_cmd As Common.DbCommand

        If p_str_eid = "" Then
            m_cmd = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXcentroCosto")
        Else
            m_cmd = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXcentroCosto_m")
            m_db.AddInParameter(m_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        m_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(m_cmd, "@p_id_centroCosto", DbType.Int32, Me.a_int_id)

        Try
            m_dts_aux = m_db.ExecuteDataSet(m_cmd)
            m_dts_aux.Tables(0).TableName = "doc_centroCosto"
            Return m_dts_aux.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttitemDocumento : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends the three arguments, not the instance fields, to ins_doc_centroCosto_aux. It returns
    ''' the v_count value as a string, or the exception text on failure, so the same string carries
    ''' either a count or an error.
    ''' </summary>
    Public Function f_strActualizar_doc_centroCosto_aux(ByVal p_str_uid As String, ByVal p_str_centroCosto As String, ByVal p_str_centroCosto_codigo As String) As String


        Dim m_dts_aux As New DataSet
        Dim m_str_d_count As String = ""
        Dim m_cmd As Common.DbCommand

        m_cmd = m_db.GetSqlStringCommand("ins_doc_centroCosto_aux")
        m_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmd, "@p_centroCosto", DbType.String, p_str_centroCosto)
        m_db.AddInParameter(m_cmd, "@p_centroCosto_codigo", DbType.String, p_str_centroCosto_codigo)
        Try
            m_dts_aux = m_db.ExecuteDataSet(m_cmd)
            ' Reads the last result set, so earlier ones are ignored; with two sets it reads
            ' Tables(1). An empty last set makes Rows(0) fail, and that message is returned.
            m_str_d_count = m_dts_aux.Tables(m_dts_aux.Tables.Count - 1).Rows(0).Item("v_count")
            ' Reached only on success; on failure the DataSet is not disposed.
            m_dts_aux.Dispose()
        Catch ex As Exception
            m_str_d_count = ex.Message
        End Try
        Return m_str_d_count

    End Function

    ''' <summary>
    ''' Calls the same procedure with the same parameters and result handling as
    ''' f_strActualizar_doc_centroCosto_aux.
    ''' </summary>
    Public Function f_strInsertar_doc_centroCosto_aux(ByVal p_str_uid As String, ByVal p_str_centroCosto As String, ByVal p_str_centroCosto_codigo As String) As String

        Dim m_dts_aux As New DataSet
        Dim m_str_d_count As String = ""
        Dim m_cmd As Common.DbCommand

        m_cmd = m_db.GetSqlStringCommand("ins_doc_centroCosto_aux")
        m_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmd, "@p_centroCosto", DbType.String, p_str_centroCosto)
        m_db.AddInParameter(m_cmd, "@p_centroCosto_codigo", DbType.String, p_str_centroCosto_codigo)
        Try
            m_dts_aux = m_db.ExecuteDataSet(m_cmd)
            ' Takes v_count from the first row of the last result set, the same way as the method
            ' above.
            m_str_d_count = m_dts_aux.Tables(m_dts_aux.Tables.Count - 1).Rows(0).Item("v_count")
            m_dts_aux.Dispose()
        Catch ex As Exception
            m_str_d_count = ex.Message
        End Try
        Return m_str_d_count

    End Function
End Class
End Namespace
