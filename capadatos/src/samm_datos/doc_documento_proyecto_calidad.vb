' Maps one row that links an id_calidad to an id_documento.proyecto, and reads, inserts, updates
' and toggles it through stored procedures on an Enterprise Library Database handle. The public a_
' fields hold the editable values, while the private m_ fields keep the values as they were
' loaded, and f_strActualizar sends only the columns where the two differ. Write methods report
' failure by returning the error text, and an empty string means success. They also take an
' optional transaction, so the two synchronization methods can run many activations and inserts
' under a single commit or rollback. Shared methods return rows as a DataTable, optionally scoped
' by an eid.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
''' <summary>
''' An instance is either blank (user-only constructor, ready for f_strInsertar) or loaded from one
''' row (id constructor, ready for f_strActualizar and f_strActivar).
''' </summary>
<Serializable>
Public Class doc_documento_proyecto_calidad
#Region "Campos"
    Public a_int_id As Int32 = 0 'Llave primaria
    Public a_bol_active As Boolean = True 
    Public a_str_documento_proyecto_calidad As String = ""
    Public a_int_id_calidad As Int32 = 0 
    Public a_str_calidad_aux As String = ""
    Public a_int_id_documento_proyecto As Int32 = 0 
    Public a_str_documento_proyecto_aux As String = ""
    ''' <summary>
    ''' The m_ values below are the snapshot taken by the id constructor; f_strActualizar compares
    ''' each a_ field against its m_ twin to decide which parameters to send, and nothing in this
    ''' class refreshes them after a write.
    ''' </summary>
    private m_int_id As Int32 = 0 'Llave primaria
    private m_bol_active As Boolean = True
    private m_str_documento_proyecto_calidad As String = ""
    private m_int_id_calidad As Int32 = 0
    private m_str_calidad_aux As String = ""
    private m_int_id_documento_proyecto As Int32 = 0
    private m_str_documento_proyecto_aux As String = ""
    ''' <summary>
    ''' uid and eid come from the loaded row or from the arguments of f_strInsertar; the eid also
    ''' selects the _m variants of the listing procedures.
    ''' </summary>
    private m_str_uid As String = ""
    private m_str_eid As String = ""
    ''' <summary>
    ''' Passed as the modifying user on every write and also as the creating user on insert.
    ''' </summary>
    private m_int_id_usuario_modifico As Int32 = 0
    ''' <summary>
    ''' The database handle is not serialized. After deserialization it is Nothing, and the insert,
    ''' update, activation and synchronization methods recreate it.
    ''' </summary>
    <NonSerialized>
    private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
#End Region
#Region "Metodos Get"
''' <summary>
''' The three getters expose the audit values that have no public a_ field.
''' </summary>
Public Function f_str_getUid() As String
    Return m_str_uid
End Function
Public Function f_str_getEid() As String
    Return m_str_eid
End Function
Public Function f_int_getIdUsuarioModifico() As Int32
    Return m_int_id_usuario_modifico
End Function
#End Region
#Region "Constructores"
    ''' <summary>
    ''' Prepares an empty record for insertion; every a_ field keeps its default until the caller
    ''' sets it.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one row by primary key. If the procedure returns no row, the fields keep their
    ''' defaults, so a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Int32)
        Dim v_cmdTmp As Common.DbCommand
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_drdTmp As SqlDataReader = Nothing
        ' The text is a procedure name; it only runs as a procedure because CommandType is
        ' switched on the next line.
        v_cmdTmp = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_calidad")
        v_cmdTmp.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(v_cmdTmp, "@p_id", DbType.Int32, p_id)
        Try
            v_drdTmp = m_db.ExecuteReader(v_cmdTmp)
            If v_drdTmp.Read Then
                ' Columns that come back as DBNull are skipped, leaving the field at its default
                ' (0, "" or True) instead of failing the conversion.
                If v_drdTmp.Item("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = v_drdTmp.Item("id")
                    m_int_id = a_int_id
                End If
                If v_drdTmp.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = v_drdTmp.Item("uid")
                End If
                If v_drdTmp.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = v_drdTmp.Item("eid")
                End If
                If v_drdTmp.Item("active").GetType().ToString() <> "System.DBNull" Then
                    ' Each value goes into both the a_ and the m_ field, so a freshly loaded
                    ' object has no differences and an immediate f_strActualizar sends only @p_id
                    ' and the user.
                    a_bol_active = v_drdTmp.Item("active")
                    m_bol_active = a_bol_active
                End If
                If v_drdTmp.Item("documento.proyecto_calidad").GetType().ToString() <> "System.DBNull" Then
                    a_str_documento_proyecto_calidad = v_drdTmp.Item("documento.proyecto_calidad")
                    m_str_documento_proyecto_calidad = a_str_documento_proyecto_calidad
                End If
                If v_drdTmp.Item("id_calidad").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_calidad = v_drdTmp.Item("id_calidad")
                    m_int_id_calidad = a_int_id_calidad
                End If
                If v_drdTmp.Item("id_documento.proyecto").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento_proyecto = v_drdTmp.Item("id_documento.proyecto")
                    m_int_id_documento_proyecto = a_int_id_documento_proyecto
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here before rethrowing; the IsClosed check in Finally then
            ' keeps it from being closed a second time.
            If Not v_drdTmp Is Nothing Then
                If Not v_drdTmp.IsClosed Then v_drdTmp.Close()
            End If
            ' The message is prefixed with the class name, and the original exception is not
            ' attached as the inner exception.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not v_drdTmp Is Nothing Then
                If Not v_drdTmp.IsClosed Then v_drdTmp.Close()
            End If
        End Try
    End Sub
#End Region

#Region "Metodos Generador"
    ''' <summary>
    ''' Returns "" on success or the exception message. The affected-row count is stored but never
    ''' checked, so an update that matches no row still returns "".
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_cmdTmp As Common.DbCommand
        Dim v_int_filas_efectadas As Integer
        Dim v_str_retorno As [String] = ""
        v_cmdTmp = m_db.GetSqlStringCommand("upd_doc_documento_proyecto_calidad")
        v_cmdTmp.CommandType = CommandType.StoredProcedure
        ' The id is always sent, but the other columns are sent only when changed; e.g. loaded
        ' id_calidad 4 and a_int_id_calidad set to 9 sends just @p_id, @p_id_calidad and
        ' @p_id_usuario_Modifico.
        m_db.AddInParameter(v_cmdTmp, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(v_cmdTmp, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_documento_proyecto_calidad <> m_str_documento_proyecto_calidad Then m_db.AddInParameter(v_cmdTmp, "@p_documento_proyecto_calidad", DbType.String, a_str_documento_proyecto_calidad)
        If a_int_id_calidad <> m_int_id_calidad Then m_db.AddInParameter(v_cmdTmp, "@p_id_calidad", DbType.Int32, a_int_id_calidad)
        If a_int_id_documento_proyecto <> m_int_id_documento_proyecto Then m_db.AddInParameter(v_cmdTmp, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        m_db.AddInParameter(v_cmdTmp, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                ' With a transaction, Enterprise Library runs the command on that transaction's
                ' connection, so it commits or rolls back with the caller's other work.
                v_int_filas_efectadas = m_db.ExecuteNonQuery(v_cmdTmp, p_trn)
            Else
                v_int_filas_efectadas = m_db.ExecuteNonQuery(v_cmdTmp)
            End If
        Catch ex As Exception
            v_str_retorno = ex.Message
        End Try
        Return v_str_retorno
    End Function
    'insertar un registro en la BD
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_cmdTmp As Common.DbCommand
        Dim v_drdTmp As SqlDataReader = Nothing
        v_cmdTmp = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_calidad")
        Dim v_str_retorno As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        v_cmdTmp.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmdTmp, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(v_cmdTmp, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(v_cmdTmp, "@p_documento_proyecto_calidad", DbType.String, a_str_documento_proyecto_calidad)
        m_db.AddInParameter(v_cmdTmp, "@p_id_calidad", DbType.Int32, a_int_id_calidad)
        m_db.AddInParameter(v_cmdTmp, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        ' The same user id fills both the creator and the modifier parameters.
        m_db.AddInParameter(v_cmdTmp, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(v_cmdTmp, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                v_drdTmp = m_db.ExecuteReader(v_cmdTmp, p_trn)
            Else
                v_drdTmp = m_db.ExecuteReader(v_cmdTmp)
            End If
            ' The procedure is expected to return the new row's id in its first row; that id
            ' becomes a_int_id for later activation or update calls.
            If v_drdTmp.Read Then
                a_int_id = v_drdTmp.Item("id")
            Else
                ' No row back and no exception counts as a failure, so this text makes the caller
                ' treat the insert as failed.
                v_str_retorno = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_str_retorno = ex.Message
        Finally
            If Not v_drdTmp Is Nothing Then
                If Not v_drdTmp.IsClosed Then v_drdTmp.Close()
            End If
        End Try
        Return v_str_retorno
    End Function
#End Region
#Region "Metodos Activar, Actualizar"
    ''' <summary>
    ''' Unlike f_strActualizar, this always sends a_bol_active, whatever the snapshot holds; the
    ''' synchronization methods set a_int_id and a_bol_active before each call.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_cmdTmp As Common.DbCommand
        Dim v_int_filas_efectadas As Integer
        Dim v_str_retorno As [String] = ""
        v_cmdTmp = m_db.GetSqlStringCommand("act_doc_documento_proyecto_calidad")
        v_cmdTmp.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmdTmp, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(v_cmdTmp, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(v_cmdTmp, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                v_int_filas_efectadas = m_db.ExecuteNonQuery(v_cmdTmp, p_trn)
            Else
                v_int_filas_efectadas = m_db.ExecuteNonQuery(v_cmdTmp)
            End If
        Catch ex As Exception
            ' The error text is prefixed with the class and method name; any non-empty return is
            ' read as failure by the synchronization methods.
            v_str_retorno = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return v_str_retorno
    End Function
''' <summary>
''' Shared variant that needs no loaded instance; it builds its own handle and takes the id and flag
''' as text.
''' </summary>
Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Int32, ByVal p_trn As Common.DbTransaction) As String
    Dim v_int_filas_efectadas As Integer
    Dim v_str_retorno As [String] = ""
    Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    Dim v_cmdTmp As Common.DbCommand
    v_cmdTmp = m_db.GetSqlStringCommand("act_doc_documento_proyecto_calidad")
    v_cmdTmp.CommandType = CommandType.StoredProcedure
    ' CInt runs before the Try, so an id that cannot be converted throws to the caller instead of
    ' being returned as text.
    m_db.AddInParameter(v_cmdTmp, "@p_id", DbType.Int32, CInt(p_int_id))
    ' Only the exact text "0" gives False; any other text, such as "1", gives True.
    m_db.AddInParameter(v_cmdTmp, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
    m_db.AddInParameter(v_cmdTmp, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

    Try
        If Not p_trn Is Nothing Then
            v_int_filas_efectadas = m_db.ExecuteNonQuery(v_cmdTmp, p_trn)
        Else
            v_int_filas_efectadas = m_db.ExecuteNonQuery(v_cmdTmp)
        End If
    Catch ex As Exception
        v_str_retorno = " - f_strActivarXID : " + ex.Message
    End Try
    Return v_str_retorno
End Function
#End Region
#Region "Metodos Select para obtener datos varios"
    'Obtiene todos los registros
Public Shared Function f_dttdoc_documento_proyecto_calidades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
	Dim v_dtsTmp As New DataSet
    Dim v_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    Dim v_cmdTmp As Common.DbCommand
    
    ' An empty eid picks the procedure without the _m suffix and sends no @p_eid; otherwise the _m
    ' procedure receives the eid.
    If p_str_eid = "" Then
        v_cmdTmp = v_db.GetSqlStringCommand("sel_doc_documento_proyecto_calidades")
    Else
        v_cmdTmp = v_db.GetSqlStringCommand("sel_doc_documento_proyecto_calidades_m")
        v_db.AddInParameter(v_cmdTmp, "@p_eid", DbType.String, p_str_eid)
    End If
    v_cmdTmp.CommandType = CommandType.StoredProcedure
    ' Empty filter, order or field-list arguments are left out of the command entirely. The filter
    ' is passed as raw text, which is why callers build it with bracketed column names.
    If p_str_filtro <> "" Then v_db.AddInParameter(v_cmdTmp, "@p_filtro", DbType.String, p_str_filtro)
    If p_str_orden <> "" Then v_db.AddInParameter(v_cmdTmp, "@p_orden", DbType.String, p_str_orden)
    If p_str_campos <> "" Then v_db.AddInParameter(v_cmdTmp, "@p_campos", DbType.String, p_str_campos)
    Try
        v_dtsTmp = v_db.ExecuteDataSet(v_cmdTmp)
        ' Only the first result table is returned, renamed; errors are rethrown with the method
        ' name prepended.
        v_dtsTmp.Tables(0).TableName = "doc_documento.proyecto_calidad"
        Return v_dtsTmp.Tables(0)
    Catch ex As Exception
        Throw New Exception("f_dttdoc_documento.proyecto_calidades : " + ex.Message)
    End Try
End Function
''' <summary>
''' Same eid-based choice between the plain and _m procedures as the method above, but with no
''' filter, order or field list.
''' </summary>
Public Shared Function f_dttListadoc_documento_proyecto_calidades(ByVal p_str_eid As String) As DataTable
  Dim v_dtsTmp As New DataSet
    Dim v_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    Dim v_cmdTmp As Common.DbCommand
    
    If p_str_eid = "" Then
        v_cmdTmp = v_db.GetSqlStringCommand("lis_doc_documento_proyecto_calidades")
    Else
        v_cmdTmp = v_db.GetSqlStringCommand("lis_doc_documento_proyecto_calidades_m")
        v_db.AddInParameter(v_cmdTmp, "@p_eid", DbType.String, p_str_eid)
    End If
    v_cmdTmp.CommandType = CommandType.StoredProcedure
    Try
        v_dtsTmp = v_db.ExecuteDataSet(v_cmdTmp)
        v_dtsTmp.Tables(0).TableName = "doc_documento_proyecto_calidad"
        Return v_dtsTmp.Tables(0)
    Catch ex As Exception
        Throw New Exception( " - f_dttListadoc_documento.proyecto_calidades : " + ex.Message)
    End Try
End Function
''' <summary>
''' Uses m_db without recreating it, so it needs an instance whose handle is set, which both
''' constructors do. The auxiliary text fields are filled only when exactly one table with exactly
''' one row comes back; otherwise they keep their previous values.
''' </summary>
Public Sub f_str_enlazarAuxiliares()
    Dim v_cmdTmp As Common.DbCommand
    Dim v_dtst As New DataSet
    v_cmdTmp = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_calidad_aux")
    v_cmdTmp.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(v_cmdTmp, "@p_id", DbType.Int32, a_int_id)
    Try
        v_dtst = m_db.ExecuteDataSet(v_cmdTmp)
        If (v_dtst.Tables.Count = 1 AndAlso v_dtst.Tables(0).Rows.Count = 1) Then
            With v_dtst.Tables(0).Rows(0)
                a_str_calidad_aux = .Item("calidad")
                a_str_documento_proyecto_aux = .Item("documento_proyecto")
            End With
        End If
    Catch ex As Exception
        Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
    End Try
End Sub
''' <summary>
''' Runs the same insert procedure as f_strInsertar_doc_documento_proyecto_calidad_aux with the same
''' parameters, and needs m_db to be set.
''' </summary>
Public Function f_strActualizar_doc_documento_proyecto_calidad_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_calidad_calidad_calidad As String, ByVal p_str_documento_proyecto_calidad_calidad_calidad_codigo As String) As String
    Dim v_dtsTmp As New DataSet
      Dim v_str_retorno As [String] = ""
    Dim v_cmdTmp As Common.DbCommand
    v_cmdTmp = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_calidad_aux")
    v_cmdTmp.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(v_cmdTmp, "@p_uid", DbType.String, p_str_uid)
    m_db.AddInParameter(v_cmdTmp, "@p_documento_proyecto_calidad_calidad_calidad", DbType.String, p_str_documento_proyecto_calidad_calidad_calidad)
    m_db.AddInParameter(v_cmdTmp, "@p_documento_proyecto_calidad_calidad_calidad_codigo", DbType.String, p_str_documento_proyecto_calidad_calidad_calidad_codigo)
    Try
    v_dtsTmp = m_db.ExecuteDataSet(v_cmdTmp)
    ' The result is v_count from the first row of the last table, as text. If that table has no
    ' rows, Rows(0) throws and the message is returned in its place.
    v_str_retorno = v_dtsTmp.Tables(v_dtsTmp.Tables.Count - 1).Rows(0).Item("v_count")
    v_dtsTmp.Dispose()
    Catch ex As Exception
    v_str_retorno = ex.Message
    End Try
    Return v_str_retorno
  End Function
''' <summary>
''' Returns the v_count value of the last result table on success, or the exception message on
''' failure, so callers must tell a count from an error by its content.
''' </summary>
Public Function f_strInsertar_doc_documento_proyecto_calidad_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_calidad_calidad_calidad As String, ByVal p_str_documento_proyecto_calidad_calidad_calidad_codigo As String) As String
    Dim v_dtsTmp As New DataSet
      Dim v_str_retorno As [String] = ""
    Dim v_cmdTmp As Common.DbCommand
    v_cmdTmp = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_calidad_aux")
    v_cmdTmp.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(v_cmdTmp, "@p_uid", DbType.String, p_str_uid)
    m_db.AddInParameter(v_cmdTmp, "@p_documento_proyecto_calidad_calidad_calidad", DbType.String, p_str_documento_proyecto_calidad_calidad_calidad)
    m_db.AddInParameter(v_cmdTmp, "@p_documento_proyecto_calidad_calidad_calidad_codigo", DbType.String, p_str_documento_proyecto_calidad_calidad_calidad_codigo)
    Try
        v_dtsTmp = m_db.ExecuteDataSet(v_cmdTmp)
        v_str_retorno = v_dtsTmp.Tables(v_dtsTmp.Tables.Count - 1).Rows(0).Item("v_count")
        v_dtsTmp.Dispose()
    Catch ex As Exception
        v_str_retorno = ex.Message
    End Try
    Return v_str_retorno
  End Function
''' <summary>
''' Makes the active links of one id_documento.proyecto match the calidad array. E.g. existing rows
''' 10 (calidad 3) and 11 (calidad 7) with calidad {3,5}: both rows are deactivated, row 10 is
''' reactivated, row 11 stays inactive, and a new row for calidad 5 is inserted.
''' </summary>
Public Function f_str_actualizarXdocumento_proyecto(ByVal calidad As Int32(), ByVal p_int_iddocumento_proyecto As Int32, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_tra As Common.DbTransaction
        Dim v_dtt As DataTable
        Dim v_row As DataRow
        Dim v_str_retorno As String = ""
        ' One connection and transaction is opened here and passed to every f_strActivar and
        ' f_strInsertar call, so all the changes commit or roll back together.
        Using v_cnn As Common.DbConnection = m_db.CreateConnection
            v_cnn.Open()
            v_tra = v_cnn.BeginTransaction
            Try
                'obtenemos todas las relaciones
                v_dtt = f_dttdoc_documento_proyecto_calidades("[id_documento.proyecto]=" & p_int_iddocumento_proyecto, "", "id,[id_calidad],active", p_str_eid)
                ' Boolean False, so the loop below deactivates every existing link first.
                a_bol_active = 0
                ' f_strActivar and f_strInsertar return errors as text instead of throwing. Their
                ' messages are appended to the result, and the transaction is then rolled back.
                For Each v_row In v_dtt.Rows
                    a_int_id = v_row("id")
                    v_str_retorno = v_str_retorno + f_strActivar(v_tra)
                Next

                ' v_dtt is not re-read after inserts, so an id that appears twice in the array
                ' with no existing row is inserted once for each occurrence.
                For Each v_int_idcalidad As Int32 In calidad
                    a_bol_active = 0
                    For Each v_row_det As DataRow In v_dtt.Rows
                        ' Exit For stops at the first row with this id_calidad, so only that row
                        ' is reactivated if several rows match.
                        If v_int_idcalidad = v_row_det("id_calidad") Then
                            a_bol_active = 1
                            a_int_id = v_row_det("id")
                            v_str_retorno = v_str_retorno + f_strActivar(v_tra)
                            Exit For
                        End If
                    Next
                    ' a_bol_active is still False only when no existing row matched, and that is
                    ' what triggers the insert.
                    If a_bol_active = 0 Then
                        a_int_id_documento_proyecto = p_int_iddocumento_proyecto
                        a_int_id_calidad = v_int_idcalidad
                        v_str_retorno = v_str_retorno + f_strInsertar(p_str_uid, p_str_eid, v_tra)
                    End If
                Next
                ' Commits only when every activation and insert returned "", otherwise the whole
                ' batch is rolled back.
                If v_str_retorno = "" Then v_tra.Commit() Else v_tra.Rollback()
            Catch ex As Exception
                ' If the rollback itself fails, its type and message are added to the result
                ' rather than thrown.
                Try
                    v_tra.Rollback()
                    v_str_retorno = v_str_retorno + ex.Message
                Catch ex2 As Exception
                    v_str_retorno = v_str_retorno & "Rollback Exception Type: " & ex2.GetType.ToString()
                    v_str_retorno = v_str_retorno + " - Message: " + ex2.Message
                End Try
            Finally
                v_cnn.Close()
            End Try
        End Using
        Return v_str_retorno
    End Function
    ''' <summary>
    ''' Mirror of f_str_actualizarXdocumento_proyecto with the roles swapped: one id_calidad is kept
    ''' fixed and the array lists the id_documento.proyecto values that should end up active.
    ''' </summary>
    Public Function f_str_actualizarXcalidad(ByVal documento_proyecto As Int32(), ByVal p_int_idcalidad As Int32, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_tra As Common.DbTransaction
        Dim v_dtt As DataTable
        Dim v_row As DataRow
        Dim v_str_retorno As String = ""
        Using v_cnn As Common.DbConnection = m_db.CreateConnection
            v_cnn.Open()
            v_tra = v_cnn.BeginTransaction
            Try
                'obtenemos todas las relaciones
                v_dtt = f_dttdoc_documento_proyecto_calidades("[id_calidad]=" & p_int_idcalidad, "", "id,[id_documento.proyecto],active", p_str_eid)
                a_bol_active = 0
                ' Errors from f_strActivar and f_strInsertar come back as text, so they are
                ' appended and the transaction is rolled back.
                For Each v_row In v_dtt.Rows
                    a_int_id = v_row("id")
                    v_str_retorno = v_str_retorno + f_strActivar(v_tra)
                Next

                ' As in the mirror method, each array entry either reactivates the first matching
                ' existing row or inserts a new link, and repeated entries with no existing row
                ' insert more than once.
                For Each v_int_iddocumento_proyecto As Int32 In documento_proyecto
                    a_bol_active = 0
                    For Each v_row_det As DataRow In v_dtt.Rows
                        If v_int_iddocumento_proyecto = v_row_det("id_documento.proyecto") Then
                            a_bol_active = 1
                            a_int_id = v_row_det("id")
                            v_str_retorno = v_str_retorno + f_strActivar(v_tra)
                            Exit For
                        End If
                    Next
                    If a_bol_active = 0 Then
                        a_int_id_calidad = p_int_idcalidad
                        a_int_id_documento_proyecto = v_int_iddocumento_proyecto
                        v_str_retorno = v_str_retorno + f_strInsertar(p_str_uid, p_str_eid, v_tra)
                    End If
                Next
                ' A single non-empty result from any step rolls back every deactivation,
                ' reactivation and insert made in this call.
                If v_str_retorno = "" Then v_tra.Commit() Else v_tra.Rollback()
            Catch ex As Exception
                Try
                    v_tra.Rollback()
                    v_str_retorno = v_str_retorno + ex.Message
                Catch ex2 As Exception
                    v_str_retorno = v_str_retorno & "Rollback Exception Type: " & ex2.GetType.ToString()
                    v_str_retorno = v_str_retorno + " - Message: " + ex2.Message
                End Try
            Finally
                v_cnn.Close()
            End Try
        End Using
        Return v_str_retorno
    End Function
#End Region
End Class
End Namespace
