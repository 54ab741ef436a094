' Wraps the stored procedures for one tipoFuncionalidad record and its lists through an Enterprise
' Library Database. An instance loads a row in its id constructor and copies each value into a
' public a_ field, which callers edit, and a private m_ field, which keeps the loaded value.
' f_strActualizar compares the two sets and sends only the fields that differ. Shared methods list
' rows or set the active flag by id without an instance. Instance writes return an empty string on
' success or the error text, while the read methods throw a wrapped exception.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
<Serializable()> _
Public Class gui_tipoFuncionalidad
    ''' <summary>
    ''' Callers edit these a_ fields directly. The Integer default of Nothing is 0, so a new
    ''' instance has id 0 until f_strInsertar or the loading constructor sets it.
    ''' </summary>
    Public a_int_id As Integer = Nothing
    Public a_bol_active As Boolean = True
    Public a_str_tipoFuncionalidad As String = ""
    Public a_str_tipoFuncionalidad_codigo As String = ""

    ''' <summary>
    ''' These m_ fields hold the values as loaded and are set only by the id constructor.
    ''' f_strActualizar does not refresh them after it runs, so calling it again resends the same
    ''' changes.
    ''' </summary>
    Private m_int_id As Integer = Nothing
    Private m_bol_active As Boolean = True
    Private m_str_tipoFuncionalidad As String = ""
    Private m_str_tipoFuncionalidad_codigo As String = ""
    ''' <summary>
    ''' The uid and eid values come from the loaded row or from the arguments of f_strInsertar, and
    ''' callers read them only through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' This user id is sent as the modifying user on every write and also as the creating user on
    ''' insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = Nothing
    ''' <summary>
    ''' Marked NonSerialized, so after deserialization m_db is Nothing. f_strInsertar, f_strActualizar
    ''' and f_strActivar rebuild it; the other instance methods use it directly.
    ''' </summary>
    <NonSerialized()> Dim m_db As Database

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
    ''' Builds a record that has not been saved yet: active is True, both strings are empty and the
    ''' id is 0 until f_strInsertar fills it.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        Dim p_ass_conexion As New conexion
        Dim p_str_conexionLocal As String
        p_str_conexionLocal = p_ass_conexion.f_str_cadenaConexion
        m_db = conexion.CrearBaseDatos(p_str_conexionLocal)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one record through reg_gui_tipoFuncionalidad. Only the first row is read; if the
    ''' procedure returns no row, every field keeps its default and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim p_ass_conexion As New conexion
        Dim p_str_conexionLocal As String
        p_str_conexionLocal = p_ass_conexion.f_str_cadenaConexion
        m_db = conexion.CrearBaseDatos(p_str_conexionLocal)

        Dim p_rdr_tabla As SqlDataReader = Nothing

        Dim p_dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_gui_tipoFuncionalidad")
        p_dbc_comando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(p_dbc_comando, "@p_id", DbType.Int32, p_id)
        Try
            p_rdr_tabla = m_db.ExecuteReader(p_dbc_comando)

            If p_rdr_tabla.Read() Then
                ' Tests for DBNull by the value's type name. A null column leaves both the a_ and
                ' m_ field at the same default, so later updates treat that field as unchanged.
                If Not p_rdr_tabla.Item("id").GetType().ToString() = "System.DBNull" Then
                    a_int_id = p_rdr_tabla.Item("id")
                    m_int_id = a_int_id
                End If
                If Not p_rdr_tabla.Item("uid").GetType().ToString() = "System.DBNull" Then
                    m_str_uid = p_rdr_tabla.Item("uid")
                End If
                If Not p_rdr_tabla.Item("eid").GetType().ToString() = "System.DBNull" Then
                    m_str_eid = p_rdr_tabla.Item("eid")
                End If
                If Not p_rdr_tabla.Item("active").GetType().ToString() = "System.DBNull" Then
                    ' Setting both copies to the same value means f_strActualizar omits @p_active
                    ' unless the caller later changes a_bol_active.
                    a_bol_active = p_rdr_tabla.Item("active")
                    m_bol_active = a_bol_active
                End If
                If Not p_rdr_tabla.Item("tipoFuncionalidad").GetType().ToString() = "System.DBNull" Then
                    a_str_tipoFuncionalidad = p_rdr_tabla.Item("tipoFuncionalidad")
                    m_str_tipoFuncionalidad = a_str_tipoFuncionalidad
                End If
                If Not p_rdr_tabla.Item("tipoFuncionalidad_codigo").GetType().ToString() = "System.DBNull" Then
                    a_str_tipoFuncionalidad_codigo = p_rdr_tabla.Item("tipoFuncionalidad_codigo")
                    m_str_tipoFuncionalidad_codigo = a_str_tipoFuncionalidad_codigo
                End If
            End If
            
        Catch ex As Exception
            ' Closes the reader before rethrowing with the class name and "New" as a prefix. The
            ' Finally block checks IsClosed, so the reader is not closed twice.
            If Not p_rdr_tabla Is Nothing Then If Not p_rdr_tabla.IsClosed() Then p_rdr_tabla.Close()
            Throw New System.Exception(Me.GetType().Name.ToString() + "- New   : " + ex.Message)
        Finally
            If Not p_rdr_tabla Is Nothing Then
                If Not p_rdr_tabla.IsClosed() Then p_rdr_tabla.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string on success or the exception text on failure. The affected-row count
    ''' is not checked, so an id that matches no row also returns an empty string.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            Dim p_ass_conexion As New conexion
            Dim p_str_conexionLocal As String
            p_str_conexionLocal = p_ass_conexion.f_str_cadenaConexion
            m_db = conexion.CrearBaseDatos(p_str_conexionLocal)
        End If
        Dim p_int_filasInsertadas As Integer
        Dim p_str_mensaje As String = ""
        Dim p_dbc_comando As Common.DbCommand
        p_dbc_comando = m_db.GetSqlStringCommand("upd_gui_tipoFuncionalidad")
        p_dbc_comando.CommandType = CommandType.StoredProcedure

        ' The id and the modifying user are always sent; the three data fields are sent only when
        ' they differ from the loaded copy.
        m_db.AddInParameter(p_dbc_comando, "@p_id", DbType.Int32, a_int_id)

        ' Example: the row loads with active True and the caller sets a_bol_active to False
        ' without touching the strings. The command then carries only @p_id, @p_active and
        ' @p_id_usuario_Modifico.
        If Not a_bol_active = m_bol_active Then
            m_db.AddInParameter(p_dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_tipoFuncionalidad <> m_str_tipoFuncionalidad Then
            m_db.AddInParameter(p_dbc_comando, "@p_tipoFuncionalidad", DbType.String, a_str_tipoFuncionalidad)
        End If
        If a_str_tipoFuncionalidad_codigo <> m_str_tipoFuncionalidad_codigo Then
            m_db.AddInParameter(p_dbc_comando, "@p_tipoFuncionalidad_codigo", DbType.String, a_str_tipoFuncionalidad_codigo)
        End If

        m_db.AddInParameter(p_dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the update joins it and its connection; without one it runs as a
            ' separate call.
            If Not p_trn Is Nothing Then
                p_int_filasInsertadas = m_db.ExecuteNonQuery(p_dbc_comando, p_trn)
            Else
                p_int_filasInsertadas = m_db.ExecuteNonQuery(p_dbc_comando)
            End If
        Catch ex As Exception
            p_str_mensaje = ex.Message
        End Try

        Return (p_str_mensaje)
    End Function

    ''' <summary>
    ''' Inserts with the current a_ strings and stores the new key in a_int_id. The active flag is
    ''' not sent. Returns an empty string on success, a fixed message when no row comes back, or the
    ''' exception text.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            Dim p_ass_conexion As New conexion
            Dim p_str_conexionLocal As String
            p_str_conexionLocal = p_ass_conexion.f_str_cadenaConexion
            m_db = conexion.CrearBaseDatos(p_str_conexionLocal)
        End If
        Dim p_rdr_tabla As SqlDataReader = Nothing
        Dim p_int_ultimoId As Integer
        Dim p_dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_gui_tipoFuncionalidad")
        Dim p_str_mensaje As String = ""

        ' uid and eid are stored before the call, so they stay set on the instance even if the
        ' insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        p_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(p_dbc_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(p_dbc_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(p_dbc_comando, "@p_tipoFuncionalidad", DbType.String, a_str_tipoFuncionalidad)
        m_db.AddInParameter(p_dbc_comando, "@p_tipoFuncionalidad_codigo", DbType.String, a_str_tipoFuncionalidad_codigo)
        m_db.AddInParameter(p_dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(p_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                p_rdr_tabla = m_db.ExecuteReader(p_dbc_comando, p_trn)
            Else
                p_rdr_tabla = m_db.ExecuteReader(p_dbc_comando)
            End If

            If p_rdr_tabla.Read() Then
                ' Only a_int_id is updated, not the m_ copies. A later f_strActualizar on the same
                ' instance therefore sees any non-empty strings as changed and sends them.
                a_int_id = p_rdr_tabla.Item("id")
            Else
                p_str_mensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            p_str_mensaje = ex.Message
        Finally
            If Not p_rdr_tabla Is Nothing Then
                If Not p_rdr_tabla.IsClosed() Then p_rdr_tabla.Close()
            End If
        End Try
        Return p_str_mensaje
    End Function

    ''' <summary>
    ''' Writes a_bol_active for a_int_id through act_gui_tipoFuncionalidad. Errors are returned as
    ''' text with the class name and method as a prefix, not thrown.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            Dim p_ass_conexion As New conexion
            Dim p_str_conexionLocal As String
            p_str_conexionLocal = p_ass_conexion.f_str_cadenaConexion
            m_db = conexion.CrearBaseDatos(p_str_conexionLocal)
        End If
        Dim p_int_filasActivadas As Integer
        Dim p_str_mensaje As String = ""
        Dim p_dbc_comando As Common.DbCommand
        p_dbc_comando = m_db.GetSqlStringCommand("act_gui_tipoFuncionalidad")
        p_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(p_dbc_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(p_dbc_comando, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(p_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                p_int_filasActivadas = m_db.ExecuteNonQuery(p_dbc_comando, p_trn)
            Else
                p_int_filasActivadas = m_db.ExecuteNonQuery(p_dbc_comando)
            End If
        Catch ex As Exception
            p_str_mensaje = Me.GetType().Name.ToString + " - f_strActivar : " + ex.Message
        End Try

        Return p_str_mensaje
    End Function

    ''' <summary>
    ''' Does the same job as f_strActivar for callers that hold only string values. The shared
    ''' method opens its own Database and returns an empty string on success or the error text.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String

        Dim p_int_filasActivadas As Integer
        Dim p_str_mensaje As String = ""

        Dim p_ass_conexion As New conexion
        Dim p_str_conexionLocal As String
        p_str_conexionLocal = p_ass_conexion.f_str_cadenaConexion
        Dim p_db As Database = conexion.CrearBaseDatos(p_str_conexionLocal)
        Dim p_dbc_comando As Common.DbCommand

        p_dbc_comando = p_db.GetSqlStringCommand("act_gui_tipoFuncionalidad")
        p_dbc_comando.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try block, so an id that is not numeric throws to the caller
        ' instead of coming back as a message.
        p_db.AddInParameter(p_dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))

        ' Only the exact string "0" means inactive. Any other text, including "", "false" or "1",
        ' sends True.
        p_db.AddInParameter(p_dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        p_db.AddInParameter(p_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                p_int_filasActivadas = p_db.ExecuteNonQuery(p_dbc_comando, p_trn)
            Else
                p_int_filasActivadas = p_db.ExecuteNonQuery(p_dbc_comando)
            End If
        Catch ex As Exception
            p_str_mensaje = " - f_strActivarXID : " + ex.Message
        End Try

        Return p_str_mensaje
    End Function

    ''' <summary>
    ''' Lists rows with an optional filter, order and column list. An empty string leaves that
    ''' parameter out of the command, and the first result table is returned.
    ''' </summary>
    Public Shared Function f_dttgui_tipoFuncionalidades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim p_dts_tabla As New DataSet

        Dim p_ass_conexion As New conexion
        Dim p_str_conexionLocal As String
        p_str_conexionLocal = p_ass_conexion.f_str_cadenaConexion

        Dim p_db As Database = conexion.CrearBaseDatos(p_str_conexionLocal)
        Dim p_dbc_comando As Common.DbCommand
        ' An empty eid calls the unscoped procedure; any other value calls the _m variant and
        ' passes it as @p_eid.
        If p_str_eid = "" Then
            p_dbc_comando = p_db.GetSqlStringCommand("sel_gui_tipoFuncionalidades")
        Else
            p_dbc_comando = p_db.GetSqlStringCommand("sel_gui_tipoFuncionalidades_m")
            p_db.AddInParameter(p_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        p_dbc_comando.CommandType = CommandType.StoredProcedure
        If Not p_str_filtro = "" Then
            p_db.AddInParameter(p_dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If Not p_str_orden = "" Then
            p_db.AddInParameter(p_dbc_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If Not p_str_campos = "" Then
            p_db.AddInParameter(p_dbc_comando, "@p_campos", DbType.String, p_str_campos)
        End If

        ' Create the DataAdapter & DataSet 
        Try
            p_dts_tabla = p_db.ExecuteDataSet(p_dbc_comando)
            ' The table is renamed to gui_tipoFuncionalidad, so every list method returns a table
            ' with the same name whatever the procedure produced.
            p_dts_tabla.Tables(0).TableName = "gui_tipoFuncionalidad"
            Return (p_dts_tabla.Tables(0))

        Catch ex As Exception
            Throw New System.Exception("f_dttgui_tipoFuncionalidades : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unfiltered list that chooses its procedure by eid in the same way as
    ''' f_dttgui_tipoFuncionalidades. Errors are rethrown with the method name.
    ''' </summary>
    Public Shared Function f_dttListagui_tipoFuncionalidades(ByVal p_str_eid As String) As DataTable
        Dim p_dts_tabla As New DataSet

        Dim p_ass_conexion As New conexion
        Dim p_str_conexionLocal As String
        p_str_conexionLocal = p_ass_conexion.f_str_cadenaConexion

        Dim p_db As Database = conexion.CrearBaseDatos(p_str_conexionLocal)
        Dim p_dbc_comando As Common.DbCommand
        If p_str_eid = "" Then
            p_dbc_comando = p_db.GetSqlStringCommand("lis_gui_tipoFuncionalidades")
        Else
            p_dbc_comando = p_db.GetSqlStringCommand("lis_gui_tipoFuncionalidades_m")
            p_db.AddInParameter(p_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        p_dbc_comando.CommandType = CommandType.StoredProcedure

        ' Create the DataAdapter & DataSet 
        Try
            p_dts_tabla = p_db.ExecuteDataSet(p_dbc_comando)
            p_dts_tabla.Tables(0).TableName = "gui_tipoFuncionalidad"
            Return (p_dts_tabla.Tables(0))

        Catch ex As Exception
            Throw New System.Exception(" - f_dttListagui_tipoFuncionalidades : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs reg_gui_tipoFuncionalidad_aux for a_int_id using m_db directly. Besides running the
    ''' query, the only visible effect is a wrapped exception if the call fails.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim p_dts_tabla As New DataSet
        Dim p_dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_gui_tipoFuncionalidad_aux")

        p_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(p_dbc_comando, "@p_id", DbType.Int32, a_int_id)

        ' Create the DataAdapter & DataSet 
        Try
            p_dts_tabla = m_db.ExecuteDataSet(p_dbc_comando)

            If p_dts_tabla.Tables.Count = 1 Then
                If p_dts_tabla.Tables(0).Rows.Count = 1 Then

                End If
            End If
        Catch ex As Exception
            Throw New System.Exception(Me.GetType().Name.ToString() + " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    Public Function f_dtt_funcionalidades(ByVal p_str_eid As String) As DataTable

        Dim p_dts_tabla As New DataSet
        Dim p_dbc_comando As Common.DbCommand

        If p_str_eid = "" Then
            p_dbc_comando = m_db.GetSqlStringCommand("sel_gui_funcionalidadesXtipoFuncionalidad")
        Else
            p_dbc_comando = m_db.GetSqlStringCommand("sel_gui_funcionalidadesXtipoFuncionalidad_m")
            m_db.AddInParameter(p_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        p_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(p_dbc_comando, "@p_id_tipoFuncionalidad", DbType.Int32, a_int_id)

        ' Create the DataAdapter & DataSet 
        Try
            p_dts_tabla = m_db.ExecuteDataSet(p_dbc_comando)
            p_dts_tabla.Tables(0).TableName = "gui_tipoFuncionalidad"
            Return (p_dts_tabla.Tables(0))

        Catch ex As Exception
            Throw New System.Exception(Me.GetType().Name.ToString() + " - f_dttfuncionalidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calls ins_gui_tipoFuncionalidad_aux and returns v_count as text. Any failure, including a
    ''' missing row, returns the exception message in the same string, so callers must tell a count
    ''' apart from an error.
    ''' </summary>
    Public Function f_strActualizar_gui_tipoFuncionalidad_aux(ByVal p_str_uid As String, ByVal p_str_tipoFuncionalidad As String, ByVal p_str_tipoFuncionalidad_codigo As String) As String

        Dim p_dts_tabla As New DataSet
        Dim p_str_respuesta As String = ""

        Dim p_dbc_comando As Common.DbCommand
        p_dbc_comando = m_db.GetSqlStringCommand("ins_gui_tipoFuncionalidad_aux")
        p_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(p_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(p_dbc_comando, "@p_tipoFuncionalidad", DbType.String, p_str_tipoFuncionalidad)
        m_db.AddInParameter(p_dbc_comando, "@p_tipoFuncionalidad_codigo", DbType.String, p_str_tipoFuncionalidad_codigo)
        Try
            p_dts_tabla = m_db.ExecuteDataSet(p_dbc_comando)
            ' The count is read from row 0 of the last result set. For example, with three tables
            ' returned, index 2 is used. If that table has no rows, the indexing throws and the
            ' message is returned instead.
            p_str_respuesta = p_dts_tabla.Tables(p_dts_tabla.Tables.Count - 1).Rows(0)("v_count")
            ' The DataSet is disposed only on the success path.
            p_dts_tabla.Dispose()
        Catch ex As Exception
            p_str_respuesta = ex.Message
        End Try

        Return p_str_respuesta
    End Function

    ''' <summary>
    ''' Sends the same procedure and parameters as the method above and returns in the same way:
    ''' v_count as text, or the exception message.
    ''' </summary>
    Public Function f_strInsertar_gui_tipoFuncionalidad_aux(ByVal p_str_uid As String, ByVal p_str_tipoFuncionalidad As String, ByVal p_str_tipoFuncionalidad_codigo As String) As String

        Dim p_dts_tabla As New DataSet
        Dim p_str_respuesta As String = ""

        Dim p_dbc_comando As Common.DbCommand
        p_dbc_comando = m_db.GetSqlStringCommand("ins_gui_tipoFuncionalidad_aux")
        p_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(p_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(p_dbc_comando, "@p_tipoFuncionalidad", DbType.String, p_str_tipoFuncionalidad)
        m_db.AddInParameter(p_dbc_comando, "@p_tipoFuncionalidad_codigo", DbType.String, p_str_tipoFuncionalidad_codigo)
        Try
            p_dts_tabla = m_db.ExecuteDataSet(p_dbc_comando)
            p_str_respuesta = p_dts_tabla.Tables(p_dts_tabla.Tables.Count - 1).Rows(0)("v_count")
            p_dts_tabla.Dispose()
        Catch ex As Exception
            p_str_respuesta = ex.Message
        End Try

        Return p_str_respuesta
    End Function


End Class
End Namespace
