' Reads, inserts, updates and switches the active state of one security group row, and lists
' groups and a group's users, all through stored procedures on an Enterprise Library Database
' built by conexion.CrearBaseDatos. A row is loaded by the constructor that takes an id. Callers
' then edit the a_ fields and call f_strActualizar, which compares them with the m_ snapshot. For
' a new row, callers use the constructor without an id, set the a_ fields and call f_strInsertar,
' which stores the new id in a_int_id. The instance write methods return an empty string on
' success and message text on failure, while the loading constructor and the listing functions
' throw wrapped exceptions. Each write method accepts an optional transaction and runs inside it
' when one is given.
Namespace capadatos.samm_datos
''' <summary>
''' Data access for one security group row. Public a_ fields hold the values being edited. The
''' matching private m_ fields keep the values last read or saved, so updates can send only
''' what changed.
''' </summary>
<Serializable()> Public Class seg_grupo
    Public a_int_id As Integer 
    Public a_bol_active As Boolean = True 
    Public a_str_grupo As String = "" 
    Public a_str_grupo_codigo As String = "" 
    Public a_bol_activo As Boolean = True 

    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_grupo As String = ""
    Private m_str_grupo_codigo As String = ""
    Private m_bol_activo As Boolean = True
    ''' <summary>
    ''' Filled from the loaded row or from the f_strInsertar arguments, and exposed only through the
    ''' getters; the update never sends it.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""


    ''' <summary>
    ''' Sent as the modifier in update and activate, and as both creator and modifier in insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0


    ''' <summary>
    ''' Not serialized, so it is Nothing after deserialization until a method recreates it.
    ''' f_strInsertar, f_strActualizar, f_strActivar and f_dtt_usuarios check for that.
    ''' </summary>
    <NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
#Region "Public Function"

    Public Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return Me.m_int_id_usuario_modifico
    End Function

#End Region


    ''' <summary>
    ''' Prepares an empty instance for insert; no database read happens here.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' If reg_seg_grupo returns no row, no exception is raised: every field keeps its default and
    ''' a_int_id stays 0. Each non-null column is copied into both its a_ and m_ field, so an
    ''' immediate f_strActualizar sends no optional parameters.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim l_drd_resultado As SqlClient.SqlDataReader = Nothing
        Dim l_cmd_comando As Common.DbCommand
        Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        l_cmd_comando = Me.m_db.GetSqlStringCommand("reg_seg_grupo")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_id)
        Try
            l_drd_resultado = Me.m_db.ExecuteReader(l_cmd_comando)
            If l_drd_resultado.Read Then
                ' DBNull is detected by comparing the value's type name, so a null column leaves
                ' the field's default in place.
                If Not l_drd_resultado.Item("id").GetType.ToString = "System.DBNull" Then
                    Me.a_int_id = l_drd_resultado.Item("id")
                    Me.m_int_id = Me.a_int_id
                End If
                If Not l_drd_resultado.Item("uid").GetType.ToString = "System.DBNull" Then Me.m_str_uid = l_drd_resultado.Item("uid")
                If Not l_drd_resultado.Item("eid").GetType.ToString = "System.DBNull" Then Me.m_str_eid = l_drd_resultado.Item("eid")
                If Not l_drd_resultado.Item("active").GetType.ToString = "System.DBNull" Then
                    Me.a_bol_active = l_drd_resultado.Item("active")
                    Me.m_bol_active = Me.a_bol_active
                End If
                If Not l_drd_resultado.Item("grupo").GetType.ToString = "System.DBNull" Then
                    Me.a_str_grupo = l_drd_resultado.Item("grupo")
                    Me.m_str_grupo = Me.a_str_grupo
                End If
                If Not l_drd_resultado.Item("grupo_codigo").GetType.ToString = "System.DBNull" Then
                    Me.a_str_grupo_codigo = l_drd_resultado.Item("grupo_codigo")
                    Me.m_str_grupo_codigo = Me.a_str_grupo_codigo
                End If
                If Not l_drd_resultado.Item("activo").GetType.ToString = "System.DBNull" Then
                    Me.a_bol_activo = l_drd_resultado.Item("activo")
                    Me.m_bol_activo = Me.a_bol_activo
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before the wrapped exception is thrown; the IsClosed guard lets
            ' the Finally block below run the same close without repeating it.
            If Not l_drd_resultado Is Nothing Then If Not l_drd_resultado.IsClosed Then l_drd_resultado.Close()
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not l_drd_resultado Is Nothing Then If Not l_drd_resultado.IsClosed Then l_drd_resultado.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Returns an empty string on success and the exception message on failure. The affected-row
    ''' count is stored but not examined, so an update that matches no row still returns an empty
    ''' string.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim l_rtn_filas As Integer
        Dim l_str_resultado As String = ""
        If Me.m_db Is Nothing Then Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim cmdTransac As Common.DbCommand = m_db.GetSqlStringCommand("upd_seg_grupo")
        cmdTransac.CommandType = CommandType.StoredProcedure
        ' The key comes from a_int_id, not from the m_int_id snapshot.
        m_db.AddInParameter(cmdTransac, "@p_id", DbType.Int32, Me.a_int_id)
        ' A field is sent only when its a_ value differs from the m_ value loaded or last updated.
        ' Unchanged fields are left out, so the procedure receives no value for them. The m_
        ' values are refreshed after a successful update.
        If Not Me.a_bol_active = Me.m_bol_active Then m_db.AddInParameter(cmdTransac, "@p_active", DbType.Boolean, Me.a_bol_active)
        If Not Me.a_str_grupo = Me.m_str_grupo Then m_db.AddInParameter(cmdTransac, "@p_grupo", DbType.String, Me.a_str_grupo)
        If Not Me.a_str_grupo_codigo = Me.m_str_grupo_codigo Then m_db.AddInParameter(cmdTransac, "@p_grupo_codigo", DbType.String, Me.a_str_grupo_codigo)
        If Not Me.a_bol_activo = Me.m_bol_activo Then m_db.AddInParameter(cmdTransac, "@p_activo", DbType.Boolean, Me.a_bol_activo)
        ' Sent on every call, so an update with no edits still passes @p_id and this value.
        m_db.AddInParameter(cmdTransac, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                l_rtn_filas = Me.m_db.ExecuteNonQuery(cmdTransac, p_trn)
            Else
                l_rtn_filas = Me.m_db.ExecuteNonQuery(cmdTransac)
            End If
            ' The snapshot is refreshed only after the command succeeds, so after a failure the
            ' next call resends the same changes. Example: load grupo "A", set it to "B" and have
            ' the update fail; m_str_grupo is still "A", so the retry sends @p_grupo again. After
            ' a success, a second call with no edits sends only @p_id and the modifier.
            Me.m_bol_active = Me.a_bol_active
            Me.m_str_grupo = Me.a_str_grupo
            Me.m_str_grupo_codigo = Me.a_str_grupo_codigo
            Me.m_bol_activo = Me.a_bol_activo
        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try
        Return l_str_resultado
    End Function

    ''' <summary>
    ''' Sends every editable field apart from a_bol_active, whatever the m_ values hold, and reads
    ''' the new key from the "id" column of the first returned row. The m_ snapshot is not refreshed
    ''' here, so a later f_strActualizar compares with the constructor defaults ("" and True) and
    ''' resends any non-default values.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If Me.m_db Is Nothing Then Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim l_drd_resultado As SqlClient.SqlDataReader = Nothing
        Dim l_cmd_comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_seg_grupo")
        Dim l_str_resultado As String = ""
        ' Stored before the command runs, so these values remain set even when the insert fails.
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, Me.m_str_uid)
        Me.m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, Me.m_str_eid)
        m_db.AddInParameter(l_cmd_comando, "@p_grupo", DbType.String, Me.a_str_grupo)
        m_db.AddInParameter(l_cmd_comando, "@p_grupo_codigo", DbType.String, Me.a_str_grupo_codigo)
        m_db.AddInParameter(l_cmd_comando, "@p_activo", DbType.Boolean, Me.a_bol_activo)
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                l_drd_resultado = Me.m_db.ExecuteReader(l_cmd_comando, p_trn)
            Else
                l_drd_resultado = Me.m_db.ExecuteReader(l_cmd_comando)
            End If

            ' No returned row gives a fixed message instead of an id, and a_int_id keeps its
            ' previous value.
            If l_drd_resultado.Read Then Me.a_int_id = l_drd_resultado.Item("id") Else l_str_resultado = "No se insertó el registro"
        Catch ex As Exception
            l_str_resultado = ex.Message
        Finally
            If Not l_drd_resultado Is Nothing Then If Not l_drd_resultado.IsClosed Then l_drd_resultado.Close()
        End Try
        Return l_str_resultado
    End Function


    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim l_rtn_filas As Integer
        Dim l_str_resultado As String = ""
        If Me.m_db Is Nothing Then Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim l_cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("act_seg_grupo")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                l_rtn_filas = Me.m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
            Else
                l_rtn_filas = Me.m_db.ExecuteNonQuery(l_cmd_comando)
            End If
        Catch ex As Exception
            l_str_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return l_str_resultado
    End Function

    ''' <summary>
    ''' Works without an instance and opens its own Database, but it runs inside p_trn when one is
    ''' passed. The id and flag arrive as strings and are converted below.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        Dim l_rtn_filas As Integer
        Dim l_str_resultado As String = ""
        Dim l_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim l_cmd_comando As Common.DbCommand = l_db.GetSqlStringCommand("act_seg_grupo")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        ' The CInt conversion runs before the Try, so a non-numeric id raises an exception to the
        ' caller instead of returning message text.
        l_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" gives False; any other text, including "" or "false", gives
        ' True.
        l_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                l_rtn_filas = l_db.ExecuteNonQuery(l_cmd_comando, p_trn)
            Else
                l_rtn_filas = l_db.ExecuteNonQuery(l_cmd_comando)
            End If
        Catch ex As Exception
            l_str_resultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return l_str_resultado
    End Function

    Public Shared Function f_dttseg_grupos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As DataSet = New DataSet
        Dim l_cmd_comando As Common.DbCommand
        Dim l_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            l_cmd_comando = l_db.GetSqlStringCommand("sel_seg_grupos")
        Else
            l_cmd_comando = l_db.GetSqlStringCommand("sel_seg_grupos_m")
            l_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        l_cmd_comando.CommandType = CommandType.StoredProcedure
        If Not p_str_filtro = "" Then l_db.AddInParameter(l_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        If Not p_str_orden = "" Then l_db.AddInParameter(l_cmd_comando, "@p_orden", DbType.String, p_str_orden)
        If Not p_str_campos = "" Then l_db.AddInParameter(l_cmd_comando, "@p_campos", DbType.String, p_str_campos)
        Try
            l_dts_datos = l_db.ExecuteDataSet(l_cmd_comando)
            ' Only the first result table is returned, renamed "seg_grupo"; any further tables are
            ' dropped.
            l_dts_datos.Tables(0).TableName = "seg_grupo"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttseg_grupos : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same eid branching as f_dttseg_grupos, with no filter, order or field-list parameters.
    ''' </summary>
    Public Shared Function f_dttListaseg_grupos(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As DataSet = New DataSet
        Dim l_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim l_cmd_comando As Common.DbCommand
        If p_str_eid = "" Then
            l_cmd_comando = l_db.GetSqlStringCommand("lis_seg_grupos")
        Else
            l_cmd_comando = l_db.GetSqlStringCommand("lis_seg_grupos_m")
            l_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd_comando.CommandType = CommandType.StoredProcedure

        Try
            l_dts_datos = l_db.ExecuteDataSet(l_cmd_comando)
            l_dts_datos.Tables(0).TableName = "seg_grupo"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaseg_grupos : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs reg_seg_grupo_aux for a_int_id and throws a wrapped exception on failure. It uses m_db
    ''' directly, so m_db must already be set, as it is after either constructor.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dts_aux As DataSet = New DataSet
        Dim l_cmd_comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("reg_seg_grupo_aux")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            l_dts_aux = Me.m_db.ExecuteDataSet(l_cmd_comando)
            If l_dts_aux.Tables.Count = 1 AndAlso l_dts_aux.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the users linked to a_int_id, choosing the procedure by eid as the listing functions
    ''' do, and recreates m_db if needed. The returned table is named "seg_grupo" as well.
    ''' </summary>
    Public Function f_dtt_usuarios(ByVal p_str_eid As String) As DataTable
        If Me.m_db Is Nothing Then Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim l_dts_datos As DataSet = New DataSet
        Dim l_cmd_comando As Common.DbCommand
        If p_str_eid = "" Then
            l_cmd_comando = Me.m_db.GetSqlStringCommand("sel_seg_usuariosXgrupo")
        Else
            l_cmd_comando = Me.m_db.GetSqlStringCommand("sel_seg_usuariosXgrupo_m")
            Me.m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(l_cmd_comando, "@p_id_grupo", DbType.Int32, Me.a_int_id)

        Try
            l_dts_datos = Me.m_db.ExecuteDataSet(l_cmd_comando)
            l_dts_datos.Tables(0).TableName = "seg_grupo"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttusuario : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calls ins_seg_grupo_aux with the given values rather than the a_ fields. It returns the
    ''' v_count value as text on success and the exception message on failure, and uses m_db without
    ''' recreating it.
    ''' </summary>
    Public Function f_strActualizar_seg_grupo_aux(ByVal p_str_uid As String, ByVal p_str_grupo As String, ByVal p_str_grupo_codigo As String) As String
        Dim l_dts_aux As DataSet = New DataSet
        Dim l_str_resultado As String = ""
        Dim l_cmd_comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_seg_grupo_aux")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        Me.m_db.AddInParameter(l_cmd_comando, "@p_grupo", DbType.String, p_str_grupo)
        Me.m_db.AddInParameter(l_cmd_comando, "@p_grupo_codigo", DbType.String, p_str_grupo_codigo)
        Try
            l_dts_aux = Me.m_db.ExecuteDataSet(l_cmd_comando)
            ' Reads the first row of the last result table. If that table has no rows, Rows(0)
            ' throws, and the message becomes the result.
            l_str_resultado = l_dts_aux.Tables(l_dts_aux.Tables.Count - 1).Rows(0)("v_count")
            ' The DataSet is disposed only on success; the Catch path skips this.
            l_dts_aux.Dispose()
        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try
        Return l_str_resultado
    End Function

    ''' <summary>
    ''' Same procedure, parameters and result handling as f_strActualizar_seg_grupo_aux; the two
    ''' methods differ only in name.
    ''' </summary>
    Public Function f_strInsertar_seg_grupo_aux(ByVal p_str_uid As String, ByVal p_str_grupo As String, ByVal p_str_grupo_codigo As String) As String
        Dim l_dts_aux As DataSet = New DataSet
        Dim l_str_resultado As String = ""
        Dim l_cmd_comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_seg_grupo_aux")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        Me.m_db.AddInParameter(l_cmd_comando, "@p_grupo", DbType.String, p_str_grupo)
        Me.m_db.AddInParameter(l_cmd_comando, "@p_grupo_codigo", DbType.String, p_str_grupo_codigo)
        Try
            l_dts_aux = Me.m_db.ExecuteDataSet(l_cmd_comando)
            l_str_resultado = l_dts_aux.Tables(l_dts_aux.Tables.Count - 1).Rows(0)("v_count")
            l_dts_aux.Dispose()
        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try
        Return l_str_resultado
    End Function


End Class
End Namespace
