' Reads, inserts, updates and toggles the active flag of a costing record ("costeo") through
' stored procedures, using an Enterprise Library Database built from conexion. An instance is
' created with the id of the user making changes, and optionally with a record id. Loading a
' record copies each column into both the public a_ fields and the private m_ snapshot. The caller
' then edits the a_ fields, and f_strActualizar sends only the values that differ from that
' snapshot. Shared methods open their own Database and either return DataTables or return error
' text instead of throwing.
Imports Microsoft.VisualBasic
Imports System.Math
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
<Serializable()>
Public Class doc_costeo

    'customer_fields 
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_costeo As String = ""
    Public a_str_costeo_codigo As String = ""
    'customer_fields
    'system_fields
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_costeo As String = ""
    Private m_str_costeo_codigo As String = ""
    ''' <summary>
    ''' Set from the loaded row or by f_strInsertar, and exposed only through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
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
    ''' The connection object is not serialized, so a deserialized instance has m_db as Nothing;
    ''' only f_strInsertar checks for this and rebuilds it.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database
    ''' <summary>
    ''' Prepares an empty record without querying: all fields keep their defaults and a_int_id stays
    ''' 0.
    ''' </summary>
    Sub New(p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads record p_id through reg_doc_costeo, reading only the first row; if no row comes back,
    ''' every field keeps its default. Each column is tested for DBNull by type name, so a null
    ''' column leaves the a_ and m_ pair at equal defaults.
    ''' </summary>
    Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim l_dtr_reader As SqlDataReader = Nothing
        Dim l_cmd_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_costeo")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_id)
        Try
            ' The cast requires the provider to return a SqlDataReader; if it does not, the cast
            ' fails inside the Try and is rethrown as a wrapped message.
            l_dtr_reader = DirectCast(m_db.ExecuteReader(l_cmd_comando), System.Data.SqlClient.SqlDataReader)
            If l_dtr_reader.Read Then
                If l_dtr_reader.Item("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = l_dtr_reader.Item("id")
                    m_int_id = a_int_id
                End If
                If l_dtr_reader.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = l_dtr_reader.Item("uid")
                End If
                If l_dtr_reader.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = l_dtr_reader.Item("eid")
                End If
                If l_dtr_reader.Item("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = l_dtr_reader.Item("active")
                    m_bol_active = a_bol_active
                End If
                If l_dtr_reader.Item("costeo").GetType().ToString() <> "System.DBNull" Then
                    a_str_costeo = l_dtr_reader.Item("costeo")
                    m_str_costeo = a_str_costeo
                End If
                If l_dtr_reader.Item("costeo_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_costeo_codigo = l_dtr_reader.Item("costeo_codigo")
                    m_str_costeo_codigo = a_str_costeo_codigo
                End If
            End If
        Catch ex As Exception
            ' Closes the reader before rethrowing; the Finally block repeats the check, and the
            ' IsClosed test keeps the second close from running on an already closed reader.
            If l_dtr_reader IsNot Nothing Then
                If Not l_dtr_reader.IsClosed Then
                    l_dtr_reader.Close()
                End If
            End If

            ' Only the message text is carried into the new exception, prefixed with the class
            ' name.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If l_dtr_reader IsNot Nothing Then
                If Not l_dtr_reader.IsClosed Then
                    l_dtr_reader.Close()
                End If
            End If
        End Try
    End Sub
    Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim l_int_proceso As Integer
        Dim l_str_error As String = ""
        Dim l_cmd_command As DbCommand = m_db.GetSqlStringCommand("upd_doc_costeo")
        l_cmd_command.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_command, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(l_cmd_command, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_costeo <> m_str_costeo Then
            m_db.AddInParameter(l_cmd_command, "@p_costeo", DbType.String, a_str_costeo)
        End If
        If a_str_costeo_codigo <> m_str_costeo_codigo Then
            m_db.AddInParameter(l_cmd_command, "@p_costeo_codigo", DbType.String, a_str_costeo_codigo)
        End If
        m_db.AddInParameter(l_cmd_command, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' A supplied transaction makes the update run inside the caller's transaction;
            ' otherwise the library executes it on its own connection.
            If p_trn IsNot Nothing Then
                l_int_proceso = m_db.ExecuteNonQuery(l_cmd_command, p_trn)
            Else
                l_int_proceso = m_db.ExecuteNonQuery(l_cmd_command)
            End If
        Catch ex As Exception
            l_str_error = ex.Message
        End Try
        Return l_str_error
    End Function
    ''' <summary>
    ''' Inserts a new record from the a_ values plus the given uid and eid, then stores the returned
    ''' id in a_int_id (m_int_id is left unchanged). The active flag is not sent. Returns "" on
    ''' success, a fixed message when no row comes back, or the exception text.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim ldtr_reader As SqlDataReader = Nothing
        Dim lcmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_costeo")
        Dim lstr_error As String = ""
        ' uid and eid are stored before execution, so they remain on the object even if the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        lcmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(lcmd_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(lcmd_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(lcmd_comando, "@p_costeo", DbType.String, a_str_costeo)
        m_db.AddInParameter(lcmd_comando, "@p_costeo_codigo", DbType.String, a_str_costeo_codigo)
        ' The same user id is recorded as both creator and modifier of the new row.
        m_db.AddInParameter(lcmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(lcmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ldtr_reader = DirectCast(m_db.ExecuteReader(lcmd_comando, p_trn), System.Data.SqlClient.SqlDataReader)
            Else
                ldtr_reader = DirectCast(m_db.ExecuteReader(lcmd_comando), System.Data.SqlClient.SqlDataReader)
            End If
            If ldtr_reader.Read Then
                ' A DBNull id would make this assignment throw, which the Catch turns into a
                ' returned message.
                a_int_id = ldtr_reader.Item("id")
            Else
                lstr_error = "No se insertó el registro"
            End If
        Catch ex As Exception
            lstr_error = ex.Message
        Finally
            If ldtr_reader IsNot Nothing Then
                If Not ldtr_reader.IsClosed Then
                    ldtr_reader.Close()
                End If
            End If
        End Try
        Return lstr_error
    End Function
    ''' <summary>
    ''' Unlike f_strActualizar, sends the current a_bol_active every time, whether or not it
    ''' changed; errors are prefixed with the class and method name.
    ''' </summary>
    Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim l_int_proceso As Integer
        Dim l_str_error As String = ""

        Dim l_cmd_command As DbCommand = m_db.GetSqlStringCommand("act_doc_costeo")
        l_cmd_command.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_command, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_cmd_command, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_cmd_command, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                l_int_proceso = m_db.ExecuteNonQuery(l_cmd_command, p_trn)
            Else
                l_int_proceso = m_db.ExecuteNonQuery(l_cmd_command)
            End If
        Catch ex As Exception
            l_str_error = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return l_str_error
    End Function
    ''' <summary>
    ''' Activation without an instance: opens its own Database and takes id and state as strings.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
        Dim l_int_proceso As Integer
        Dim l_str_error As String = ""
        Dim l_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim l_cmd_command As DbCommand = l_db.GetSqlStringCommand("act_doc_costeo")
        l_cmd_command.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id throws to the caller instead of being
        ' returned as text.
        l_db.AddInParameter(l_cmd_command, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only "0" maps to False; any other string, including "" or "false", maps to True.
        ' Example: "1" gives True, "0" gives False.
        l_db.AddInParameter(l_cmd_command, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_db.AddInParameter(l_cmd_command, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                l_int_proceso = l_db.ExecuteNonQuery(l_cmd_command, p_trn)
            Else
                l_int_proceso = l_db.ExecuteNonQuery(l_cmd_command)
            End If
        Catch ex As Exception
            l_str_error = " - f_strActivarXID : " + ex.Message
        End Try
        Return l_str_error
    End Function
    Public Shared Function f_dttdoc_costeos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, p_str_eid As String) As DataTable
        Dim ldts_datos As New DataSet
        Dim lcmd_comando As DbCommand
        Dim ldb_basedatos As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            lcmd_comando = ldb_basedatos.GetSqlStringCommand("sel_doc_costeos")
        Else
            lcmd_comando = ldb_basedatos.GetSqlStringCommand("sel_doc_costeos_m")
            ldb_basedatos.AddInParameter(lcmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then ldb_basedatos.AddInParameter(lcmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then ldb_basedatos.AddInParameter(lcmd_comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then ldb_basedatos.AddInParameter(lcmd_comando, "@p_campos", DbType.String, p_str_campos)
        Try
            ldts_datos = ldb_basedatos.ExecuteDataSet(lcmd_comando)
            ' Renames the first result table to "doc_costeo"; if the procedure returns no table,
            ' Tables(0) throws and the error is rethrown.
            ldts_datos.Tables(0).TableName = "doc_costeo"

            Return ldts_datos.Tables(0)
        Catch ex As Exception

            Throw New Exception("f_dttdoc_costeos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure selection by eid as f_dttdoc_costeos, but with no filter, order or field
    ''' parameters.
    ''' </summary>
    Public Shared Function f_dttListadoc_costeos(p_str_eid As String) As DataTable
        Dim ldts_datos As New DataSet
        Dim lcmd_comando As DbCommand
        Dim ldb_basedatos As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            lcmd_comando = ldb_basedatos.GetSqlStringCommand("lis_doc_costeos")
        Else
            lcmd_comando = ldb_basedatos.GetSqlStringCommand("lis_doc_costeos_m")
            ldb_basedatos.AddInParameter(lcmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_comando.CommandType = CommandType.StoredProcedure
        Try
            ldts_datos = ldb_basedatos.ExecuteDataSet(lcmd_comando)
            ldts_datos.Tables(0).TableName = "doc_costeo"
            Return ldts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_costeos : " + ex.Message)
        End Try
    End Function
#Region " Origenes "

    Public Sub f_str_enlazarAuxiliares()
        Dim ldts_tablas As New DataSet

        ' Runs reg_doc_costeo_aux for the current a_int_id, so an id must be loaded or set first;
        ' a failure is rethrown with the class and method name.
        Dim lcmd_Comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_costeo_aux")
        lcmd_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, a_int_id)

        Try
            ldts_tablas = m_db.ExecuteDataSet(lcmd_Comando)
            If ldts_tablas.Tables.Count = 1 Then
                If ldts_tablas.Tables(0).Rows.Count = 1 Then

                End If
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub


#End Region


    ''' <summary>
    ''' Calls ins_doc_costeo_aux with the given values and returns the "v_count" column of the first
    ''' row in the last result table, converted to a string. Example: with two result tables it
    ''' reads Tables(1).Rows(0). Any failure, including an empty result, returns the exception
    ''' message instead, so the caller receives both outcomes as strings.
    ''' </summary>
    Public Function f_strActualizar_doc_costeo_aux(ByVal p_str_uid As String _
                                                , ByVal p_str_costeo As String _
                                                , ByVal p_str_costeo_codigo As String _
                                                ) As String

        Dim l_ds_datos As New DataSet
        Dim l_str_respuesta As String = ""
        '----------------------------------------------------
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_costeo_aux")
        '----------------------------------------------------
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_costeo", DbType.String, p_str_costeo)
        m_db.AddInParameter(cmd, "@p_costeo_codigo", DbType.String, p_str_costeo_codigo)
        '----------------------------------------------------
        Try
            l_ds_datos = m_db.ExecuteDataSet(cmd)
            l_str_respuesta = l_ds_datos.Tables(l_ds_datos.Tables.Count - 1).Rows(0).Item("v_count")
            ' The DataSet is disposed only on the success path.
            l_ds_datos.Dispose()
        Catch e As Exception
            l_str_respuesta = e.Message
        End Try

        Return l_str_respuesta
    End Function
    ''' <summary>
    ''' Uses the same procedure, parameters and return convention as f_strActualizar_doc_costeo_aux:
    ''' v_count from the last table, or the exception message.
    ''' </summary>
    Public Function f_strInsertar_doc_costeo_aux(ByVal p_str_uid As String _
                                                , ByVal p_str_costeo As String _
                                                , ByVal p_str_costeo_codigo As String _
                                                ) As String

        Dim l_ds_datos As New DataSet
        Dim l_str_respuesta As String = ""
        '----------------------------------------------------
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_costeo_aux")
        '----------------------------------------------------
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_costeo", DbType.String, p_str_costeo)
        m_db.AddInParameter(cmd, "@p_costeo_codigo", DbType.String, p_str_costeo_codigo)
        '----------------------------------------------------
        Try
            l_ds_datos = m_db.ExecuteDataSet(cmd)
            l_str_respuesta = l_ds_datos.Tables(l_ds_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_ds_datos.Dispose()
        Catch e As Exception
            l_str_respuesta = e.Message
        End Try

        Return l_str_respuesta
    End Function
End Class
End Namespace
