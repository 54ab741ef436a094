' Maps one task record to an object and moves it to and from the database through stored
' procedures run on an Enterprise Library Database. The public a_ fields hold the editable values.
' The private m_ fields hold a snapshot taken by the loading constructor, and the update compares
' the two so it sends only the columns that changed. Instance methods work through the m_db
' created in the constructors and accept an optional transaction, while the shared methods build
' their own Database for listings and for activation by id. Write methods return an empty string
' on success or an error message instead, whereas read methods throw a wrapped exception.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
<Serializable()> Public Class doc_tarea

    'Atributos
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' The a_ fields are the caller-editable values sent by insert, update and activate; each has a
    ''' matching m_ field except a_int_id, whose private twin is set only when loading.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_tarea As String = ""
    Public a_str_tarea_codigo As String = ""
    Public a_int_id_catalogo As Integer = 0
    ''' <summary>
    ''' The _aux strings are not read by the loading constructor; only f_str_enlazarAuxiliares fills
    ''' them, with display names for the catalog, cargo and document ids.
    ''' </summary>
    Public a_str_catalogo_aux As String = ""
    Public a_int_id_cargo As Integer = 0
    Public a_str_cargo_aux As String = ""
    Public a_dat_fechaPlaneada_fh As Date = #1/1/1900#
    Public a_int_porcentajeAvance As Integer = 0
    Public a_int_id_documento As Integer = 0
    Public a_str_documento_aux As String = ""

    'Atributos Privados 
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' Snapshot of the values as loaded by the id constructor; f_strActualizar sends a column only
    ''' when its a_ field differs from the m_ field here, so these must not be changed after
    ''' loading.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_tarea As String = ""
    Private m_str_tarea_codigo As String = ""
    Private m_int_id_catalogo As Integer = 0
    Private m_str_catalogo_aux As String = ""
    Private m_int_id_cargo As Integer = 0
    Private m_str_cargo_aux As String = ""
    Private m_dat_fechaPlaneada_fh As Date = #1/1/1900#
    Private m_int_porcentajeAvance As Integer = 0
    Private m_int_id_documento As Integer = 0
    Private m_str_documento_aux As String = ""
    ''' <summary>
    ''' uid and eid are never editable by callers; they come only from the loaded row or from the
    ''' arguments given to f_strInsertar.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id passed to every constructor and sent as the modifying user, and as the creating user
    ''' on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Excluded from serialization, so a deserialized instance has Nothing here until f_strInsertar
    ''' rebuilds it; the other instance methods use it directly.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

    'Propiedades Publicas
    Public Function f_str_getUid() As String
        ' Empty until the record is loaded by id or inserted.
        Return m_str_uid
    End Function


    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function


    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    
    'Metodo Constructor
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        'iniciar objeto de conexion a la base de datos
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' This constructor runs no query, so the m_ snapshot keeps its defaults; a later update
        ' will send only the fields the caller set to something other than those defaults.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one record through reg_doc_tarea and copies each non-null column into both the a_
    ''' field and its m_ snapshot. If no row comes back, every field keeps its default and a_int_id
    ''' stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        'iniciar objeto de conexion a la base de datos
        Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        'Iniciar el objeto command que ejecuta las operaciones contra la base de datos m_db
        Dim l_dtr_reader As SqlDataReader = Nothing
        Dim l_cmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_tarea")
        l_cmd.CommandType = CommandType.StoredProcedure
        ' Set before the query so the user id is kept even if loading fails and the exception is
        ' rethrown.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, p_id)
        Try
            l_dtr_reader = m_db.ExecuteReader(l_cmd)

            If l_dtr_reader.Read Then
                ' A DBNull column is detected by its type name and skipped, so the field keeps its
                ' initial default, such as 0, "" or 1/1/1900.
                If l_dtr_reader.Item("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = CInt(l_dtr_reader.Item("id"))
                    m_int_id = a_int_id
                End If

                ' uid and eid go only into private fields, readable through f_str_getUid and
                ' f_str_getEid.
                If l_dtr_reader.Item("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = CStr(l_dtr_reader.Item("uid"))
                End If

                If l_dtr_reader.Item("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = CStr(l_dtr_reader.Item("eid"))
                End If

                If l_dtr_reader.Item("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = CBool(l_dtr_reader.Item("active"))
                    m_bol_active = a_bol_active
                End If

                If l_dtr_reader.Item("tarea").GetType().ToString <> "System.DBNull" Then
                    a_str_tarea = CStr(l_dtr_reader.Item("tarea"))
                    m_str_tarea = a_str_tarea
                End If

                If l_dtr_reader.Item("tarea_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_tarea_codigo = CStr(l_dtr_reader.Item("tarea_codigo"))
                    m_str_tarea_codigo = a_str_tarea_codigo
                End If

                If l_dtr_reader.Item("id_catalogo").GetType().ToString <> "System.DBNull" Then
                    a_int_id_catalogo = CInt(l_dtr_reader.Item("id_catalogo"))
                    m_int_id_catalogo = a_int_id_catalogo
                End If

                If l_dtr_reader.Item("id_cargo").GetType().ToString <> "System.DBNull" Then
                    a_int_id_cargo = CInt(l_dtr_reader.Item("id_cargo"))
                    m_int_id_cargo = a_int_id_cargo
                End If

                If l_dtr_reader.Item("fechaPlaneada_fh").GetType().ToString <> "System.DBNull" Then
                    a_dat_fechaPlaneada_fh = CDate(l_dtr_reader.Item("fechaPlaneada_fh"))
                    m_dat_fechaPlaneada_fh = a_dat_fechaPlaneada_fh
                End If

                If l_dtr_reader.Item("porcentajeAvance").GetType().ToString <> "System.DBNull" Then
                    a_int_porcentajeAvance = CInt(l_dtr_reader.Item("porcentajeAvance"))
                    m_int_porcentajeAvance = a_int_porcentajeAvance
                End If

                If l_dtr_reader.Item("id_documento").GetType().ToString <> "System.DBNull" Then
                    a_int_id_documento = CInt(l_dtr_reader.Item("id_documento"))
                    m_int_id_documento = a_int_id_documento
                End If

            End If
        Catch ex As Exception
            ' Closes the reader before wrapping the error; the Finally block checks IsClosed, so
            ' it does not close it a second time.
            If Not l_dtr_reader Is Nothing Then
                If Not l_dtr_reader.IsClosed Then
                    l_dtr_reader.Close()
                End If
            End If
            ' The original exception is replaced, so the caller sees only the class name and the
            ' inner message, not the original stack trace.
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            If Not l_dtr_reader Is Nothing Then
                If Not l_dtr_reader.IsClosed Then
                    l_dtr_reader.Close()
                End If
            End If
        End Try
    End Sub


    Public Function f_strActualizar(Optional ByVal p_trn As common.DbTransaction = Nothing) As String
        Dim l_int_filasafectadas As Integer
        Dim l_str_resultado As String = ""
        Dim l_cmd As Common.DbCommand = m_db.GetSqlStringCommand("upd_doc_tarea")

        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, a_int_id)

        ' Because the snapshot is set only by the loading constructor, a second call on the same
        ' object sends the same changed columns again.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(l_cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If

        If a_str_tarea <> m_str_tarea Then
            m_db.AddInParameter(l_cmd, "@p_tarea", DbType.String, a_str_tarea)
        End If

        If a_str_tarea_codigo <> m_str_tarea_codigo Then
            m_db.AddInParameter(l_cmd, "@p_tarea_codigo", DbType.String, a_str_tarea_codigo)
        End If

        If a_int_id_catalogo <> m_int_id_catalogo Then
            m_db.AddInParameter(l_cmd, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        End If

        If a_int_id_cargo <> m_int_id_cargo Then
            m_db.AddInParameter(l_cmd, "@p_id_cargo", DbType.Int32, a_int_id_cargo)
        End If

        ' Dates are compared by value, so a loaded date that is reassigned the same moment adds no
        ' parameter.
        If a_dat_fechaPlaneada_fh <> m_dat_fechaPlaneada_fh Then
            m_db.AddInParameter(l_cmd, "@p_fechaPlaneada_fh", DbType.DateTime, a_dat_fechaPlaneada_fh)
        End If

        If a_int_porcentajeAvance <> m_int_porcentajeAvance Then
            m_db.AddInParameter(l_cmd, "@p_porcentajeAvance", DbType.Int32, a_int_porcentajeAvance)
        End If

        If a_int_id_documento <> m_int_id_documento Then
            m_db.AddInParameter(l_cmd, "@p_id_documento", DbType.Int32, a_int_id_documento)
        End If

        ' The parameter name here is capitalised differently from the one used by insert and
        ' activate; SQL Server parameter names normally match without regard to case.
        m_db.AddInParameter(l_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction, the command joins it and its connection; without one, the
            ' Database opens and closes its own connection.
            If Not p_trn Is Nothing Then
                l_int_filasafectadas = m_db.ExecuteNonQuery(l_cmd, p_trn)
            Else
                l_int_filasafectadas = m_db.ExecuteNonQuery(l_cmd)
            End If
        Catch ex As Exception
            ' The affected-row count is not examined, so success means only that no exception was
            ' raised; zero rows updated still returns "".
            l_str_resultado = ex.Message
        End Try
        Return l_str_resultado
    End Function


    ''' <summary>
    ''' Inserts every field through ins_doc_tarea, storing the given uid and eid first so the
    ''' accessors return them afterwards. Active is not sent, and the same user id is sent as both
    ''' creator and modifier.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As common.DbTransaction = Nothing) As String

        ' Needed after deserialization, because m_db is marked NonSerialized and comes back as
        ' Nothing.
        If m_db Is Nothing Then
            'inicializar el objeto que controla el acceso a la base de datos
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        Dim l_dtr_reader As SqlDataReader = Nothing
        Dim l_cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_tarea")
        Dim l_str_resultado As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        l_cmd.CommandType = CommandType.StoredProcedure

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, m_str_uid)

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, m_str_eid)

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_tarea", DbType.String, a_str_tarea)

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_tarea_codigo", DbType.String, a_str_tarea_codigo)

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_id_cargo", DbType.Int32, a_int_id_cargo)

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_fechaPlaneada_fh", DbType.DateTime, a_dat_fechaPlaneada_fh)

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_porcentajeAvance", DbType.Int32, a_int_porcentajeAvance)

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_id_documento", DbType.Int32, a_int_id_documento)

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)

        'Agrega el valor a la consulta
        m_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                l_dtr_reader = m_db.ExecuteReader(l_cmd, p_trn)
            Else
                l_dtr_reader = m_db.ExecuteReader(l_cmd)
            End If
            If l_dtr_reader.Read Then
                ' The procedure is expected to return the new id in its first row; it goes into
                ' a_int_id only, so m_int_id is left unchanged.
                a_int_id = CInt(l_dtr_reader.Item("id"))
            Else
                ' An empty result set is reported as a message rather than an exception, the same
                ' as a database error.
                l_str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            l_str_resultado = ex.Message
        Finally
            If Not l_dtr_reader Is Nothing Then
                If Not l_dtr_reader.IsClosed Then
                    l_dtr_reader.Close()
                End If
            End If
        End Try

        Return l_str_resultado

    End Function


    ''' <summary>
    ''' Sends the current a_bol_active for a_int_id without comparing it to the snapshot, so this
    ''' works on an object that was never loaded, as long as a_int_id is set.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As common.DbTransaction = Nothing) As String
        Dim l_int_filasafectadas As Integer
        Dim l_str_resultado As String = ""
        Dim l_cmd As Common.DbCommand = m_db.GetSqlStringCommand("act_doc_tarea")

        l_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_cmd, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                l_int_filasafectadas = m_db.ExecuteNonQuery(l_cmd, p_trn)
            Else
                l_int_filasafectadas = m_db.ExecuteNonQuery(l_cmd)
            End If
        Catch ex As Exception
            ' The error text is prefixed with the class and method name, unlike f_strActualizar
            ' and f_strInsertar, which return the bare message.
            l_str_resultado = Me.GetType().Name & " - f_strActivar : " & ex.Message
        End Try

        Return l_str_resultado
    End Function

    
    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and the flag as strings and opens its own
    ''' Database, so no instance is needed.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As common.DbTransaction) As String
        Dim l_int_filasafectadas As Integer
        Dim l_str_resultado As String = ""

        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim l_cmd As Common.DbCommand = l_db.GetSqlStringCommand("act_doc_tarea")

        l_cmd.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try, so a non-numeric id such as "abc" throws to the caller instead
        ' of being returned as a message.
        l_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive; "1", "false" or "" all become True.
        l_db.AddInParameter(l_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        l_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            ' A transaction can be passed as Nothing, in which case the command runs on its own
            ' connection.
            If Not p_trn Is Nothing Then
                l_int_filasafectadas = l_db.ExecuteNonQuery(l_cmd, p_trn)
            Else
                l_int_filasafectadas = l_db.ExecuteNonQuery(l_cmd)
            End If
        Catch ex As Exception
            l_str_resultado = " - f_strActivarXID : " & ex.Message
        End Try

        Return l_str_resultado
    End Function

    
    ''' <summary>
    ''' Chooses the plain or the eid-scoped select procedure, then adds filter, order and field-list
    ''' parameters only when they are non-empty. The text is passed as parameter values, and how it
    ''' is applied is decided inside the procedures.
    ''' </summary>
    Public Shared Function f_dttdoc_tareas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_cmd As Common.DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' An empty eid selects sel_doc_tareas with no @p_eid; any other value selects the _m
        ' variant scoped by @p_eid.
        If p_str_eid = "" Then
            l_cmd = l_db.GetSqlStringCommand("sel_doc_tareas")
        Else
            l_cmd = l_db.GetSqlStringCommand("sel_doc_tareas_m")
            l_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        l_cmd.CommandType = CommandType.StoredProcedure

        'Solo agrega el filtro si filtro diferente de nada
        If p_str_filtro <> "" Then
            l_db.AddInParameter(l_cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        'Solo agrega el Orden si Orden diferente de nada
        If p_str_orden <> "" Then
            l_db.AddInParameter(l_cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        'Solo agrega los campos si los campos son diferentes de nada
        If p_str_campos <> "" Then
            l_db.AddInParameter(l_cmd, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            l_dts_datos = l_db.ExecuteDataSet(l_cmd)
            ' Only the first result table is returned, renamed so that bound controls or merged
            ' DataSets see it as doc_tarea.
            l_dts_datos.Tables(0).TableName = "doc_tarea"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            ' Errors are rethrown with the method name prefixed, unlike the write methods, which
            ' return the message.
            Throw New Exception("f_dttdoc_tareas : " & ex.Message)
        End Try
    End Function
    

    ''' <summary>
    ''' Same eid choice as f_dttdoc_tareas, but with no filter, order or field options;
    ''' lis_doc_tareas or its _m variant defines the columns.
    ''' </summary>
    Public Shared Function f_dttListadoc_tareas(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_cmd As Common.DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            l_cmd = l_db.GetSqlStringCommand("lis_doc_tareas")
        Else
            l_cmd = l_db.GetSqlStringCommand("lis_doc_tareas_m")
            l_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        l_cmd.CommandType = CommandType.StoredProcedure
        Try
            l_dts_datos = l_db.ExecuteDataSet(l_cmd)
            l_dts_datos.Tables(0).TableName = "doc_tarea"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_tareas : " & ex.Message)
        End Try
    End Function

    
    ''' <summary>
    ''' Fills the three _aux display names for a_int_id, but only when the procedure returns exactly
    ''' one table with exactly one row; any other shape leaves them unchanged.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dts_datos As New DataSet
        Dim l_cmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_tarea_aux")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_cmd)
            If l_dts_datos.Tables.Count = 1 Then
                If l_dts_datos.Tables(0).Rows.Count = 1 Then
                    ' Each item is an Object assigned to a String, so a DBNull in catalogo, cargo
                    ' or documento raises a conversion error, which is rethrown wrapped.
                    a_str_catalogo_aux = l_dts_datos.Tables(0).Rows(0).Item("catalogo")
                    a_str_cargo_aux = l_dts_datos.Tables(0).Rows(0).Item("cargo")
                    a_str_documento_aux = l_dts_datos.Tables(0).Rows(0).Item("documento")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try

    End Sub


    Public Function f_dtt_documentoComentarios(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_cmd As Common.DbCommand
        If p_str_eid = "" Then
            l_cmd = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXtarea")
        Else
            l_cmd = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXtarea_m")
            m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        
        l_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_cmd, "@p_id_tarea", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_cmd)
            ' The returned table is named doc_tarea even though it holds comments, matching the
            ' naming used by the listing methods.
            l_dts_datos.Tables(0).TableName = "doc_tarea"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumentoComentario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs ins_doc_tarea_aux with text codes and names for the task, its catalog and its cargo
    ''' instead of numeric ids, and returns the procedure's v_count value as a string.
    ''' </summary>
    Public Function f_strActualizar_doc_tarea_aux(ByVal p_str_uid As String,
        ByVal p_str_tarea As String, ByVal p_str_tarea_codigo As String,
        ByVal p_str_tarea_catalogo_catalogo As String,
        ByVal p_str_tarea_catalogo_catalogo_codigo As String, ByVal p_str_tarea_cargo_cargo As String,
        ByVal p_str_tarea_cargo_cargo_codigo As String) As String

        'Iniciar el objeto command que ejecuta las operaciones contra la base de datos
        Dim l_dts_resultado As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_tarea_aux")
        l_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_tarea", DbType.String, p_str_tarea)
        m_db.AddInParameter(l_cmd, "@p_tarea_codigo", DbType.String, p_str_tarea_codigo)
        m_db.AddInParameter(l_cmd, "@p_tarea_catalogo_catalogo", DbType.String, p_str_tarea_catalogo_catalogo)
        m_db.AddInParameter(l_cmd, "@p_tarea_catalogo_catalogo_codigo", DbType.String, p_str_tarea_catalogo_catalogo_codigo)
        m_db.AddInParameter(l_cmd, "@p_tarea_cargo_cargo", DbType.String, p_str_tarea_cargo_cargo)
        m_db.AddInParameter(l_cmd, "@p_tarea_cargo_cargo_codigo", DbType.String, p_str_tarea_cargo_cargo_codigo)

        Try
            l_dts_resultado = m_db.ExecuteDataSet(l_cmd)
            ' v_count is read from the first row of the last result table, so procedures that
            ' return earlier result sets still work; an empty last table throws and the message is
            ' returned instead.
            l_str_resultado = l_dts_resultado.Tables(l_dts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ' Disposed only on the success path; when an error occurs the DataSet is left for the
            ' garbage collector.
            l_dts_resultado.Dispose()
        Catch ex As Exception
            ' Callers receive either the count text or an error message in the same string, so
            ' they must tell the two apart by content.
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado


    End Function

    ''' <summary>
    ''' Sends the same procedure and parameters as f_strActualizar_doc_tarea_aux and returns v_count
    ''' in the same way.
    ''' </summary>
    Public Function f_strInsertar_doc_tarea_aux(ByVal p_str_uid As String,
        ByVal p_str_tarea As String, ByVal p_str_tarea_codigo As String,
        ByVal p_str_tarea_catalogo_catalogo As String,
        ByVal p_str_tarea_catalogo_catalogo_codigo As String, ByVal p_str_tarea_cargo_cargo As String,
        ByVal p_str_tarea_cargo_cargo_codigo As String) As String

        'Iniciar el objeto command que ejecuta las operaciones contra la base de datos
        Dim l_dts_resultado As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_tarea_aux")
        l_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_tarea", DbType.String, p_str_tarea)
        m_db.AddInParameter(l_cmd, "@p_tarea_codigo", DbType.String, p_str_tarea_codigo)
        m_db.AddInParameter(l_cmd, "@p_tarea_catalogo_catalogo", DbType.String, p_str_tarea_catalogo_catalogo)
        m_db.AddInParameter(l_cmd, "@p_tarea_catalogo_catalogo_codigo", DbType.String, p_str_tarea_catalogo_catalogo_codigo)
        m_db.AddInParameter(l_cmd, "@p_tarea_cargo_cargo", DbType.String, p_str_tarea_cargo_cargo)
        m_db.AddInParameter(l_cmd, "@p_tarea_cargo_cargo_codigo", DbType.String, p_str_tarea_cargo_cargo_codigo)

        Try
            l_dts_resultado = m_db.ExecuteDataSet(l_cmd)
            ' As in the update version, the last result table is used, and a missing row turns
            ' into a returned error message.
            l_str_resultado = l_dts_resultado.Tables(l_dts_resultado.Tables.Count - 1).Rows(0)("v_count")
            l_dts_resultado.Dispose()
        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado


    End Function

End Class
End Namespace
