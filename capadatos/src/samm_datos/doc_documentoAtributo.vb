' Reads, inserts, updates and activates one document-attribute record through stored procedures on
' an Enterprise Library database, and lists such records. An instance is built either empty (for
' insert) or from an id (loaded via reg_doc_documentoAtributo). Callers then edit the public a_
' fields and call f_strInsertar, f_strActualizar or f_strActivar, which take an optional
' transaction. The shared methods open their own connection and need no instance. Write methods
' return an empty string on success and the error text on failure, while the load, list and
' auxiliary-lookup methods throw with the method name prefixed.
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
<Serializable()> _
Public Class doc_documentoAtributo
#Region "Datos"
    ''' <summary>
    ''' The public a_ fields hold the caller's edits. The private m_ fields below hold the values
    ''' last read from or saved to the database, and f_strActualizar compares the two.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_documentoAtributo As String = ""
    Public a_str_documentoAtributo_codigo As String = ""
    Public a_int_id_documento As Integer = 0
    ''' <summary>
    ''' The three _aux strings are display text filled only by f_str_enlazarAuxiliares. Insert and
    ''' update never send them.
    ''' </summary>
    Public a_str_documento_aux As String = ""
    Public a_int_id_atributo As Integer = 0
    Public a_str_atributo_aux As String = ""
    Public a_int_id_opcionAtributo As Integer = 0
    Public a_str_opcionAtributo_aux As String = ""
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documentoAtributo As String = ""
    Private m_str_documentoAtributo_codigo As String = ""
    Private m_int_id_documento As Integer = 0
    Private m_str_documento_aux As String = ""
    Private m_int_id_atributo As Integer = 0
    Private m_str_atributo_aux As String = ""
    Private m_int_id_opcionAtributo As Integer = 0
    Private m_str_opcionAtributo_aux As String = ""
    ''' <summary>
    ''' uid and eid come either from a load or from the arguments of f_strInsertar, and callers can
    ''' only read them through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id given to the constructor. It is sent as the modifier on every write and as both
    ''' creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' The connection is excluded from serialization, so an instance restored from a serialized
    ''' copy has m_db set to Nothing.
    ''' </summary>
    <NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
#End Region
#Region "Métodos Públicos"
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
    ''' Prepares an empty record for insertion. All a_ and m_ fields keep their declared defaults.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the record with id p_id and fills both the a_ edit fields and the m_ snapshot, so the
    ''' two start out equal and nothing counts as changed.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dtr_lector As SqlDataReader = Nothing
        Dim dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_documentoAtributo")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, p_id)
        Try
            dtr_lector = m_db.ExecuteReader(dbc_comando)
            ' If the procedure returns no row, every field keeps its default and no error is
            ' raised. a_int_id then stays 0.
            If dtr_lector.Read() Then
                ' A column that comes back as DBNull leaves its field at the default. For example,
                ' a null id_opcionAtributo leaves both a_ and m_ at 0, so f_strActualizar will not
                ' send it unless the caller changes it.
                If dtr_lector("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = dtr_lector("id")
                    m_int_id = a_int_id
                End If
                If dtr_lector("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = dtr_lector("uid")
                End If
                If dtr_lector("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = dtr_lector("eid")
                End If
                If dtr_lector("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = dtr_lector("active")
                    m_bol_active = a_bol_active
                End If
                If dtr_lector("documentoAtributo").GetType().ToString() <> "System.DBNull" Then
                    a_str_documentoAtributo = dtr_lector("documentoAtributo")
                    m_str_documentoAtributo = a_str_documentoAtributo
                End If
                If dtr_lector("documentoAtributo_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_documentoAtributo_codigo = dtr_lector("documentoAtributo_codigo")
                    m_str_documentoAtributo_codigo = a_str_documentoAtributo_codigo
                End If
                If dtr_lector("id_documento").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento = dtr_lector("id_documento")
                    m_int_id_documento = a_int_id_documento
                End If
                If dtr_lector("id_atributo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_atributo = dtr_lector("id_atributo")
                    m_int_id_atributo = a_int_id_atributo
                End If
                If dtr_lector("id_opcionAtributo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_opcionAtributo = dtr_lector("id_opcionAtributo")
                    m_int_id_opcionAtributo = a_int_id_opcionAtributo
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here and checked again in Finally. The IsClosed test keeps that
            ' second step from closing it twice.
            If Not (dtr_lector Is Nothing) AndAlso Not dtr_lector.IsClosed Then
                dtr_lector.Close()
            End If
            ' Only the message of the original exception is kept, prefixed with the class name.
            ' Its type is lost.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not (dtr_lector Is Nothing) Then
                If Not dtr_lector.IsClosed Then
                    dtr_lector.Close()
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sends the edited fields to upd_doc_documentoAtributo, keyed by a_int_id.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim v_resultado As String = ""
        Dim v_count As Integer
        Dim dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("upd_doc_documentoAtributo")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        ' Only fields whose edited (a_) value differs from the loaded (m_) snapshot are sent. The
        ' id and the modifying user are always sent. The snapshot is refreshed after a
        ' successful call, so calling again sends only fields changed since then.
        If Not (a_bol_active = m_bol_active) Then
            m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If Not (a_str_documentoAtributo = m_str_documentoAtributo) Then
            m_db.AddInParameter(dbc_comando, "@p_documentoAtributo", DbType.String, a_str_documentoAtributo)
        End If
        If Not (a_str_documentoAtributo_codigo = m_str_documentoAtributo_codigo) Then
            m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_codigo", DbType.String, a_str_documentoAtributo_codigo)
        End If
        If Not (a_int_id_documento = m_int_id_documento) Then
            m_db.AddInParameter(dbc_comando, "@p_id_documento", DbType.Int32, a_int_id_documento)
        End If
        If Not (a_int_id_atributo = m_int_id_atributo) Then
            m_db.AddInParameter(dbc_comando, "@p_id_atributo", DbType.Int32, a_int_id_atributo)
        End If
        If Not (a_int_id_opcionAtributo = m_int_id_opcionAtributo) Then
            m_db.AddInParameter(dbc_comando, "@p_id_opcionAtributo", DbType.Int32, a_int_id_opcionAtributo)
        End If
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins it. Without one, the library runs it on its own
            ' connection.
            If p_trn IsNot Nothing Then
                v_count = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                v_count = m_db.ExecuteNonQuery(dbc_comando)
            End If
            ' The snapshot is refreshed only when ExecuteNonQuery does not throw. After a failure
            ' the a_ values stay different from m_, so the next call sends them again.
            m_bol_active = a_bol_active
            m_str_documentoAtributo = a_str_documentoAtributo
            m_str_documentoAtributo_codigo = a_str_documentoAtributo_codigo
            m_int_id_documento = a_int_id_documento
            m_int_id_atributo = a_int_id_atributo
            m_int_id_opcionAtributo = a_int_id_opcionAtributo
        Catch ex As Exception
            ' Failures come back as message text rather than an exception, so callers must test
            ' for a non-empty result.
            v_resultado = ex.Message
        End Try
        Return v_resultado
    End Function
    ''' <summary>
    ''' Inserts a new record from the a_ fields and stores the given uid and eid on the instance.
    ''' a_int_id is set from the first row the procedure returns.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        ' Because m_db is not serialized, this recreates the connection for an instance restored
        ' from a serialized copy.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dtr_lector As SqlDataReader = Nothing
        Dim dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documentoAtributo")
        Dim v_resultado As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", System.Data.DbType.String, m_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_eid", System.Data.DbType.String, m_str_eid)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo", System.Data.DbType.String, a_str_documentoAtributo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_codigo", System.Data.DbType.String, a_str_documentoAtributo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_id_documento", System.Data.DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(dbc_comando, "@p_id_atributo", System.Data.DbType.Int32, a_int_id_atributo)
        m_db.AddInParameter(dbc_comando, "@p_id_opcionAtributo", System.Data.DbType.Int32, a_int_id_opcionAtributo)
        ' The same user id is sent as both the creator and the modifier.
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_creo", System.Data.DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", System.Data.DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dtr_lector = m_db.ExecuteReader(dbc_comando, p_trn)
            Else
                dtr_lector = m_db.ExecuteReader(dbc_comando)
            End If
            ' On success only a_int_id is updated. The m_ snapshot keeps its defaults, so a later
            ' f_strActualizar sends every field that differs from them. For example, after
            ' inserting with a_int_id_documento = 5, m_int_id_documento is still 0 and
            ' @p_id_documento = 5 is sent.
            If dtr_lector.Read() Then
                a_int_id = dtr_lector.Item("id")
            Else
                ' An empty result set counts as a failure and returns this fixed message.
                v_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_resultado = ex.Message
        Finally
            If Not (dtr_lector Is Nothing) Then
                If Not (dtr_lector.IsClosed) Then
                    dtr_lector.Close()
                End If
            End If
        End Try
        Return v_resultado
    End Function
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim v_resultado As String = ""
        Dim v_count As Integer
        Dim dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("act_doc_documentoAtributo")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                v_count = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                v_count = m_db.ExecuteNonQuery(dbc_comando)
            End If
        Catch ex As Exception
            v_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return v_resultado
    End Function
    ''' <summary>
    ''' Sets the active flag of any record by id without loading it. It builds its own connection on
    ''' every call.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, _
                         ByVal p_bol_active As String, _
                         ByVal p_int_idUsuario As Integer, _
                         ByVal p_trn As Common.DbTransaction) As String

        Dim v_resultado As String = ""
        Dim v_count As Integer
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("act_doc_documentoAtributo")
        dbc_comando.CommandType = CommandType.StoredProcedure
        ' The string id is converted before the Try block, so a non-numeric value raises an
        ' exception to the caller instead of being returned as text.
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" means inactive. Any other value, including "" or "false",
        ' sends True.
        m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try

            If p_trn IsNot Nothing Then
                v_count = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                v_count = m_db.ExecuteNonQuery(dbc_comando)
            End If

        Catch ex As Exception
            ' The error text starts with " - f_strActivarXID" and has no class name in front.
            v_resultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return v_resultado
    End Function
    ''' <summary>
    ''' Returns the rows from a selection procedure as a table named doc_documentoAtributo.
    ''' </summary>
    Public Shared Function f_dttdoc_documentoAtributos(ByVal p_str_filtro As String, _
                                                ByVal p_str_orden As String, _
                                                ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim v_dts_datos As New DataSet
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbc_comando As Common.DbCommand
        ' An empty eid selects sel_doc_documentoAtributos with no eid parameter. Any other value
        ' selects the _m variant and passes it as @p_eid.
        If p_str_eid = "" Then
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_documentoAtributos")
        Else
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_documentoAtributos_m")
            m_db.AddInParameter(dbc_comando, "@p_eid", System.Data.DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure
        ' Empty filter, order or field-list strings are left out of the call rather than sent as
        ' empty values.
        If Not p_str_filtro = "" Then
            m_db.AddInParameter(dbc_comando, "@p_filtro", System.Data.DbType.String, p_str_filtro)
        End If
        If Not p_str_orden = "" Then
            m_db.AddInParameter(dbc_comando, "@p_orden", System.Data.DbType.String, p_str_orden)
        End If
        If Not p_str_campos = "" Then
            m_db.AddInParameter(dbc_comando, "@p_campos", System.Data.DbType.String, p_str_campos)
        End If
        Try
            v_dts_datos = m_db.ExecuteDataSet(dbc_comando)
            ' Only the first result table is returned, renamed so it has a fixed name. If the
            ' procedure returns no table, this line throws and the error is rethrown with the
            ' method name.
            v_dts_datos.Tables(0).TableName = "doc_documentoAtributo"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_documentoAtributos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same eid-based choice between lis_doc_documentoAtributos and its _m variant, with no filter,
    ''' order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListadoc_documentoAtributos(ByVal p_str_eid As String) As DataTable
        Dim v_dts_datos As New DataSet
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbc_comando As Common.DbCommand
        If p_str_eid = "" Then
            dbc_comando = m_db.GetSqlStringCommand("lis_doc_documentoAtributos")
        Else
            dbc_comando = m_db.GetSqlStringCommand("lis_doc_documentoAtributos_m")
            m_db.AddInParameter(dbc_comando, "@p_eid", System.Data.DbType.String, p_str_eid)
        End If

        dbc_comando.CommandType = CommandType.StoredProcedure
        Try
            v_dts_datos = m_db.ExecuteDataSet(dbc_comando)
            v_dts_datos.Tables(0).TableName = "doc_documentoAtributo"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_documentoAtributos : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills the three _aux display strings for the record in a_int_id from
    ''' reg_doc_documentoAtributo_aux.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim v_dts_datos As New DataSet
        Dim dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_documentoAtributo_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        Try
            v_dts_datos = m_db.ExecuteDataSet(dbc_comando)
            ' The strings are set only when exactly one table with exactly one row comes back.
            ' With no rows or several, they keep their earlier values and no error is raised.
            If v_dts_datos.Tables.Count = 1 Then
                If v_dts_datos.Tables(0).Rows.Count = 1 Then
                    ' Column values are assigned straight to String fields. A DBNull in any of
                    ' them raises a conversion error, which is rethrown below with the method
                    ' name.
                    a_str_documento_aux = v_dts_datos.Tables(0).Rows(0)("documento")
                    a_str_atributo_aux = v_dts_datos.Tables(0).Rows(0)("atributo")
                    a_str_opcionAtributo_aux = v_dts_datos.Tables(0).Rows(0)("opcionAtributo")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Calls ins_doc_documentoAtributo_aux with the same parameters as
    ''' f_strInsertar_doc_documentoAtributo_aux. All values come from the arguments, not from the a_
    ''' or m_ fields, which this method leaves untouched.
    ''' </summary>
    Public Function f_strActualizar_doc_documentoAtributo_aux(ByVal p_str_uid As String, _
  ByVal p_str_documentoAtributo As String, _
  ByVal p_str_documentoAtributo_codigo As String, _
  ByVal p_str_documentoAtributo_documento_documento As String, _
  ByVal p_str_documentoAtributo_documento_documento_codigo As String, _
  ByVal p_int_documentoAtributo_documento_documento_numero As Integer, _
  ByVal p_str_documentoAtributo_atributo_atributo As String, _
  ByVal p_str_documentoAtributo_atributo_atributo_codigo As String, _
  ByVal p_str_documentoAtributo_opcionAtributo_opcionAtributo As String, _
  ByVal p_str_documentoAtributo_opcionAtributo_opcionAtributo_codigo As String _
) As String
        Dim v_dts_datos As New DataSet
        Dim v_count As String = ""
        Dim dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documentoAtributo_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo", DbType.String, p_str_documentoAtributo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_codigo", DbType.String, p_str_documentoAtributo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_documento_documento", DbType.String, p_str_documentoAtributo_documento_documento)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_documento_documento_codigo", DbType.String, p_str_documentoAtributo_documento_documento_codigo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_documento_documento_numero", DbType.Int32, p_int_documentoAtributo_documento_documento_numero)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_atributo_atributo", DbType.String, p_str_documentoAtributo_atributo_atributo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_atributo_atributo_codigo", DbType.String, p_str_documentoAtributo_atributo_atributo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_opcionAtributo_opcionAtributo", DbType.String, p_str_documentoAtributo_opcionAtributo_opcionAtributo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_opcionAtributo_opcionAtributo_codigo", DbType.String, p_str_documentoAtributo_opcionAtributo_opcionAtributo_codigo)
        Try
            v_dts_datos = m_db.ExecuteDataSet(dbc_comando)
            ' The result is the v_count column of the first row of the last table returned. If
            ' that table has no rows, the error is caught and its message is returned in the same
            ' string, so the value and an error text reach the caller the same way.
            v_count = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0)("v_count")
            v_dts_datos.Dispose()
        Catch ex As Exception
            v_count = ex.Message
        End Try
        Return v_count
    End Function
    ''' <summary>
    ''' Sends the given document, attribute and option names and codes to
    ''' ins_doc_documentoAtributo_aux by uid. It does not read or change the instance's fields.
    ''' </summary>
    Public Function f_strInsertar_doc_documentoAtributo_aux(ByVal p_str_uid As String, _
  ByVal p_str_documentoAtributo As String, _
  ByVal p_str_documentoAtributo_codigo As String, _
  ByVal p_str_documentoAtributo_documento_documento As String, _
  ByVal p_str_documentoAtributo_documento_documento_codigo As String, _
  ByVal p_int_documentoAtributo_documento_documento_numero As Integer, _
  ByVal p_str_documentoAtributo_atributo_atributo As String, _
  ByVal p_str_documentoAtributo_atributo_atributo_codigo As String, _
  ByVal p_str_documentoAtributo_opcionAtributo_opcionAtributo As String, _
  ByVal p_str_documentoAtributo_opcionAtributo_opcionAtributo_codigo As String _
) As String
        Dim v_dts_datos As New DataSet
        Dim v_count As String = ""
        Dim dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documentoAtributo_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo", DbType.String, p_str_documentoAtributo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_codigo", DbType.String, p_str_documentoAtributo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_documento_documento", DbType.String, p_str_documentoAtributo_documento_documento)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_documento_documento_codigo", DbType.String, p_str_documentoAtributo_documento_documento_codigo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_documento_documento_numero", DbType.Int32, p_int_documentoAtributo_documento_documento_numero)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_atributo_atributo", DbType.String, p_str_documentoAtributo_atributo_atributo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_atributo_atributo_codigo", DbType.String, p_str_documentoAtributo_atributo_atributo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_opcionAtributo_opcionAtributo", DbType.String, p_str_documentoAtributo_opcionAtributo_opcionAtributo)
        m_db.AddInParameter(dbc_comando, "@p_documentoAtributo_opcionAtributo_opcionAtributo_codigo", DbType.String, p_str_documentoAtributo_opcionAtributo_opcionAtributo_codigo)
        Try
            v_dts_datos = m_db.ExecuteDataSet(dbc_comando)
            ' As in the update variant, this returns the v_count value from the last result table,
            ' or the exception message when the call or the row lookup fails.
            v_count = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0)("v_count")
            v_dts_datos.Dispose()
        Catch ex As Exception
            v_count = ex.Message
        End Try
        Return v_count
    End Function
End Class
End Namespace
