' Reads and writes one company record through stored procedures, using an Enterprise Library
' Database built from the connection string that conexion supplies. The public a_ fields are the
' values callers read and edit. The private m_ fields keep the values as they were loaded, so
' f_strActualizar sends only the columns that differ. The id constructor loads a row into both
' sets, while the single-argument constructor prepares an empty object for f_strInsertar. Shared
' functions return DataTables and switch to the "_m" procedure variant when a non-empty eid is
' given. Read methods rethrow errors with a prefix, while write methods return the error text and
' return "" on success.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports capadatos

Namespace capadatos.samm_datos
''' <summary>
''' m_db is NonSerialized, so a deserialized copy has m_db as Nothing; of the instance methods, only
''' f_strInsertar re-creates it.
''' </summary>
<Serializable()>
Public Class gen_empresa
    ''' <summary>
    ''' Editable working values. Callers change these, and the write methods send them as procedure
    ''' parameters.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_empresa As String = ""
    Public a_str_empresa_codigo As String = ""
    Public a_str_codigo As String = ""
    Public a_dbl_costoAdministrativoMes As Double = 0
    Public a_int_id_empresa As Integer = 0
    Public a_str_empresa_aux As String = ""

    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_empresa As String = ""
    Private m_str_empresa_codigo As String = ""
    Private m_str_codigo As String = ""
    Private m_dbl_costoAdministrativoMes As Double = 0
    Private m_int_id_empresa As Integer = 0
    Private m_str_empresa_aux As String = ""

    ''' <summary>
    ''' Filled from the loaded row or from the f_strInsertar arguments. They are readable only
    ''' through the getters, and f_strActualizar never sends them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' Set by both constructors. It is sent as the modifier on updates and activations, and as both
    ''' creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    <NonSerialized()> Private m_db As Database

    Public Shared Function f_dtt_empresasTodas(ByVal p_str_eid As String) As DataTable
        Dim l_dts As New DataSet
        Dim l_dbc As Common.DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            l_dbc = l_db.GetSqlStringCommand("a_sel_gen_empresasTodas")
        Else
            l_dbc = l_db.GetSqlStringCommand("a_sel_gen_empresasTodas_m")
            l_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        ' GetSqlStringCommand builds a text command, so CommandType must be switched before
        ' execution or the procedure name would run as plain SQL text.
        l_dbc.CommandType = CommandType.StoredProcedure

        Try
            l_dts = l_db.ExecuteDataSet(l_dbc)
            l_dts.Tables(0).TableName = "gen_empresa"
            Return l_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_todasEmpresas : " & ex.Message)
        End Try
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

    ''' <summary>
    ''' Constructor for new records. Nothing is loaded and every a_ field keeps its default until
    ''' the caller fills it and calls f_strInsertar.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row for p_id through reg_gen_empresa. If no row comes back, every field keeps its
    ''' default and no error is raised. Each column is copied into both the a_ and the m_ field, so
    ''' an f_strActualizar right after loading sends only the id and the user.
    ''' </summary>
    Public Sub New(p_id As Int32, p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim l_dtr_lector As SqlClient.SqlDataReader = Nothing
        Dim l_dbc_consulta As Common.DbCommand

        l_dbc_consulta = m_db.GetSqlStringCommand("reg_gen_empresa")
        l_dbc_consulta.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_dbc_consulta, "@p_id", DbType.Int32, p_id)
        Try
            l_dtr_lector = m_db.ExecuteReader(l_dbc_consulta)
            If l_dtr_lector.Read Then
                ' A DBNull column is detected by the type name of the value read. In that case the
                ' field keeps its default, for example 0 or "".
                If l_dtr_lector("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = l_dtr_lector("id")
                    m_int_id = a_int_id
                End If
                If l_dtr_lector("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = l_dtr_lector("uid")
                End If
                If l_dtr_lector("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = l_dtr_lector("eid")
                End If
                If l_dtr_lector("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = l_dtr_lector("active")
                    m_bol_active = a_bol_active
                End If
                If l_dtr_lector("empresa").GetType().ToString <> "System.DBNull" Then
                    a_str_empresa = l_dtr_lector("empresa")
                    m_str_empresa = a_str_empresa
                End If
                If l_dtr_lector("empresa_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_empresa_codigo = l_dtr_lector("empresa_codigo")
                    m_str_empresa_codigo = a_str_empresa_codigo
                End If
                If l_dtr_lector("codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_codigo = l_dtr_lector("codigo")
                    m_str_codigo = a_str_codigo
                End If
                If l_dtr_lector("costoAdministrativoMes").GetType().ToString <> "System.DBNull" Then
                    a_dbl_costoAdministrativoMes = l_dtr_lector("costoAdministrativoMes")
                    m_dbl_costoAdministrativoMes = a_dbl_costoAdministrativoMes
                End If
                If l_dtr_lector("id_empresa").GetType().ToString <> "System.DBNull" Then
                    a_int_id_empresa = l_dtr_lector("id_empresa")
                    m_int_id_empresa = a_int_id_empresa
                End If
            End If
        Catch ex As Exception
            ' Closes the reader before rethrowing, with the type name prefixed to the message. The
            ' Finally block then runs too, and its IsClosed check avoids a second Close.
            If Not l_dtr_lector Is Nothing Then
                If Not l_dtr_lector.IsClosed Then
                    l_dtr_lector.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If Not l_dtr_lector Is Nothing Then
                If Not l_dtr_lector.IsClosed Then
                    l_dtr_lector.Close()
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" on success or the exception text on failure. The affected-row count is not
    ''' inspected, so an update that matches no row still returns "". The m_ snapshot is not
    ''' refreshed afterwards, so calling again resends the same changed columns.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim l_int_filasAfectadas As Integer
        Dim l_str_e As String = ""
        Dim l_dbc_act As Common.DbCommand

        l_dbc_act = m_db.GetSqlStringCommand("upd_gen_empresa")
        l_dbc_act.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_act, "@p_id", DbType.Int32, a_int_id)
        ' Each optional column is added only when its a_ value differs from the loaded m_ value.
        ' Unchanged columns are simply absent from the parameter list.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(l_dbc_act, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_empresa <> m_str_empresa Then
            m_db.AddInParameter(l_dbc_act, "@p_empresa", DbType.String, a_str_empresa)
        End If
        If a_str_empresa_codigo <> m_str_empresa_codigo Then
            m_db.AddInParameter(l_dbc_act, "@p_empresa_codigo", DbType.String, a_str_empresa_codigo)
        End If
        If a_str_codigo <> m_str_codigo Then
            m_db.AddInParameter(l_dbc_act, "@p_codigo", DbType.String, a_str_codigo)
        End If
        ' A Double is compared exactly here, so any difference, however small, counts as a change.
        If a_dbl_costoAdministrativoMes <> m_dbl_costoAdministrativoMes Then
            m_db.AddInParameter(l_dbc_act, "@p_costoAdministrativoMes", DbType.Double, a_dbl_costoAdministrativoMes)
        End If
        If a_int_id_empresa <> m_int_id_empresa Then
            m_db.AddInParameter(l_dbc_act, "@p_id_empresa", DbType.Int32, a_int_id_empresa)
        End If
        ' The modifier is added on every call, even when no column changed.
        m_db.AddInParameter(l_dbc_act, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction, the command joins the caller's transaction and connection.
            ' Without one, the Database runs it on its own connection.
            If Not p_trn Is Nothing Then
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc_act, p_trn)
            Else
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc_act)
            End If
        Catch ex As Exception
            l_str_e = ex.Message

        End Try
        Return l_str_e
    End Function

    ''' <summary>
    ''' Stores uid and eid, then sends every a_ value except id and active. The new id is read from
    ''' the first result row into a_int_id. The return value is "", a fixed message when no row
    ''' comes back, or the exception text. m_int_id and the other m_ fields stay at their defaults,
    ''' so a later f_strActualizar treats every non-default a_ value as changed.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        ' Needed for objects whose m_db is Nothing, such as deserialized copies.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim l_drd_consulta As SqlClient.SqlDataReader = Nothing
        Dim l_dbc_consulta As Common.DbCommand
        Dim l_str_e As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        l_dbc_consulta = m_db.GetSqlStringCommand("ins_gen_empresa")
        l_dbc_consulta.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_consulta, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_dbc_consulta, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(l_dbc_consulta, "@p_empresa", DbType.String, a_str_empresa)
        m_db.AddInParameter(l_dbc_consulta, "@p_empresa_codigo", DbType.String, a_str_empresa_codigo)
        m_db.AddInParameter(l_dbc_consulta, "@p_codigo", DbType.String, a_str_codigo)
        m_db.AddInParameter(l_dbc_consulta, "@p_costoAdministrativoMes", DbType.Double, a_dbl_costoAdministrativoMes)
        m_db.AddInParameter(l_dbc_consulta, "@p_id_empresa", DbType.Int32, a_int_id_empresa)

        m_db.AddInParameter(l_dbc_consulta, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_consulta, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                l_drd_consulta = m_db.ExecuteReader(l_dbc_consulta, p_trn)
            Else
                l_drd_consulta = m_db.ExecuteReader(l_dbc_consulta)
            End If
            ' The procedure is expected to return the new id as a row; without a row, a_int_id
            ' stays unchanged.
            If l_drd_consulta.Read Then
                a_int_id = l_drd_consulta("id")
            Else
                l_str_e = "No se insertó el registro"
            End If
        Catch ex As Exception
            l_str_e = ex.Message
        Finally
            If Not l_drd_consulta Is Nothing Then
                If Not l_drd_consulta.IsClosed Then
                    l_drd_consulta.Close()
                End If
            End If
        End Try
        Return l_str_e
    End Function

    ''' <summary>
    ''' Unlike f_strActualizar, this always sends a_bol_active whether or not it changed. Errors
    ''' come back as text prefixed with the type and method names.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim l_int_filasAfectadas As Integer
        Dim l_str_e As String = ""
        Dim l_dbc_act As Common.DbCommand

        l_dbc_act = m_db.GetSqlStringCommand("act_gen_empresa")
        l_dbc_act.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_act, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_dbc_act, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(l_dbc_act, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc_act, p_trn)
            Else
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc_act)
            End If
        Catch ex As Exception
            l_str_e = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        Return l_str_e
    End Function


    ''' <summary>
    ''' Shared form of activation that takes the id and flag as strings. The CType conversion of
    ''' p_int_id runs before the Try, so a non-numeric id throws instead of being returned as text.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String,
    ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String

        Dim l_int_filasAfectadas As Integer
        Dim l_str_e As String = ""
        Dim l_dbc_act As Common.DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

        l_dbc_act = l_db.GetSqlStringCommand("act_gen_empresa")
        l_dbc_act.CommandType = CommandType.StoredProcedure

        l_db.AddInParameter(l_dbc_act, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only "0" gives False; any other string, including "" or "1", gives True.
        l_db.AddInParameter(l_dbc_act, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        l_db.AddInParameter(l_dbc_act, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            ' p_trn is not Optional here, but Nothing is accepted and runs the command outside any
            ' transaction.
            If Not p_trn Is Nothing Then
                l_int_filasAfectadas = l_db.ExecuteNonQuery(l_dbc_act, p_trn)
            Else
                l_int_filasAfectadas = l_db.ExecuteNonQuery(l_dbc_act)
            End If
        Catch ex As Exception
            l_str_e = " - f_strActivarXID : " & ex.Message
        End Try
        Return l_str_e
    End Function

    ''' <summary>
    ''' Filter, order and field list are each passed only when non-empty, so "" leaves that
    ''' parameter out entirely. The eid switch works as in f_dtt_empresasTodas.
    ''' </summary>
    Public Shared Function f_dttgen_empresas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_dts As New DataSet
        Dim l_dbc As Common.DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            l_dbc = l_db.GetSqlStringCommand("sel_gen_empresas")
        Else
            l_dbc = l_db.GetSqlStringCommand("sel_gen_empresas_m")
            l_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            l_db.AddInParameter(l_dbc, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            l_db.AddInParameter(l_dbc, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            l_db.AddInParameter(l_dbc, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            l_dts = l_db.ExecuteDataSet(l_dbc)
            l_dts.Tables(0).TableName = "gen_empresa"
            Return l_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttgen_empresas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' List variant with the same eid switch. Failures are rethrown with the method name prefixed.
    ''' </summary>
    Public Shared Function f_dttListagen_empresas(ByVal p_str_eid As String) As DataTable
        Dim l_dts As New DataSet
        Dim l_dbc As Common.DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            l_dbc = l_db.GetSqlStringCommand("lis_gen_empresas")
        Else
            l_dbc = l_db.GetSqlStringCommand("lis_gen_empresas_m")
            l_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        l_dbc.CommandType = CommandType.StoredProcedure

        Try
            l_dts = l_db.ExecuteDataSet(l_dbc)
            l_dts.Tables(0).TableName = "gen_empresa"
            Return l_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListagen_empresas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets a_str_empresa_aux from the "empresa" column only when the result holds exactly one
    ''' table with exactly one row. Any other shape leaves the field unchanged. It relies on
    ''' a_int_id, so the object must be loaded or inserted first.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim l_dts As New DataSet
        Dim l_dbc As Common.DbCommand

        l_dbc = m_db.GetSqlStringCommand("reg_gen_empresa_aux")
        l_dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, a_int_id)

        Try
            l_dts = m_db.ExecuteDataSet(l_dbc)
            If l_dts.Tables.Count = 1 Then
                If l_dts.Tables(0).Rows.Count = 1 Then
                    a_str_empresa_aux = l_dts.Tables(0).Rows(0).Item("empresa")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    Public Function f_dtt_presupuestoEmpresas(ByVal p_str_eid As String) As DataTable
        Dim l_dts As New DataSet
        Dim l_dbc As Common.DbCommand
        If p_str_eid = "" Then
            l_dbc = m_db.GetSqlStringCommand("sel_gen_presupuestoEmpresasXempresa")
        Else
            l_dbc = m_db.GetSqlStringCommand("sel_gen_presupuestoEmpresasXempresa_m")
            m_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc, "@p_id_empresa", DbType.Int32, a_int_id)
        Try
            l_dts = m_db.ExecuteDataSet(l_dbc)
            l_dts.Tables(0).TableName = "gen_empresa"
            Return l_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttpresupuestoEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as f_dtt_presupuestoEmpresas, with the company procedures instead.
    ''' </summary>
    Public Function f_dtt_empresas(ByVal p_str_eid As String) As DataTable
        Dim l_dts As New DataSet
        Dim l_dbc As Common.DbCommand
        If p_str_eid = "" Then
            l_dbc = m_db.GetSqlStringCommand("sel_gen_empresasXempresa")
        Else
            l_dbc = m_db.GetSqlStringCommand("sel_gen_empresasXempresa_m")
            m_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc, "@p_id_empresa", DbType.Int32, a_int_id)
        Try
            l_dts = m_db.ExecuteDataSet(l_dbc)
            l_dts.Tables(0).TableName = "gen_empresa"
            Return l_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttempresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs ins_gen_empresa_aux with the same three parameters as f_strInsertar_gen_empresa_aux.
    ''' The return is either the v_count value as text or the exception message.
    ''' </summary>
    Public Function f_strActualizar_gen_empresa_aux(ByVal p_str_uid As String, ByVal p_str_empresa As String,
        ByVal p_str_empresa_codigo As String) As String
        Dim l_str_Retorno As String = ""
        Dim l_dst_Datos As New DataSet
        Dim l_dbc_Comando As Common.DbCommand
        l_dbc_Comando = m_db.GetSqlStringCommand("ins_gen_empresa_aux")
        l_dbc_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_Comando, "@p_empresa", DbType.String, p_str_empresa)
        m_db.AddInParameter(l_dbc_Comando, "@p_empresa_codigo", DbType.String, p_str_empresa_codigo)


        Try
            l_dst_Datos = m_db.ExecuteDataSet(l_dbc_Comando)
            ' v_count is read from the first row of the last result set. If that table has no
            ' rows, Rows(0) throws and the caught message is returned instead.
            l_str_Retorno = l_dst_Datos.Tables(l_dst_Datos.Tables.Count - 1).Rows(0).Item("v_count")
            ' The DataSet is disposed only on the success path.
            l_dst_Datos.Dispose()
        Catch ex As Exception
            l_str_Retorno = ex.Message
        End Try
        Return l_str_Retorno
    End Function

    ''' <summary>
    ''' Runs the same procedure and returns the same values as f_strActualizar_gen_empresa_aux.
    ''' </summary>
    Public Function f_strInsertar_gen_empresa_aux(ByVal p_str_uid As String, ByVal p_str_empresa As String, ByVal p_str_empresa_codigo As String) As String

        Dim l_str_Retorno As String = ""
        Dim l_dst_Datos As New DataSet
        Dim l_dbc_Comando As Common.DbCommand
        l_dbc_Comando = m_db.GetSqlStringCommand("ins_gen_empresa_aux")
        l_dbc_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_Comando, "@p_empresa", DbType.String, p_str_empresa)
        m_db.AddInParameter(l_dbc_Comando, "@p_empresa_codigo", DbType.String, p_str_empresa_codigo)

        Try
            l_dst_Datos = m_db.ExecuteDataSet(l_dbc_Comando)
            l_str_Retorno = l_dst_Datos.Tables(l_dst_Datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dst_Datos.Dispose()
        Catch ex As Exception
            l_str_Retorno = ex.Message
        End Try
        Return l_str_Retorno
    End Function

End Class
End Namespace
