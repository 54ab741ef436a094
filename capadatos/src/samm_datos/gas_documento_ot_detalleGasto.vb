' Reads and writes one row that links a work-order document to an expense detail and a document
' item, through stored procedures called with the Enterprise Library data block. Public a_ fields
' hold the values callers edit. The loading constructor also copies each loaded column into the
' matching private m_ field, and f_strActualizar sends only the columns whose a_ value differs
' from that snapshot. Insert, activate and update return an error text that is empty on success
' instead of throwing, while the loading constructor and the query methods throw. The two sync
' methods combine the shared query, f_strActivar and f_strInsertar in one transaction to bring the
' active links for one document or one expense detail in line with a list of ids.
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
<Serializable()> _
Public Class gas_documento_ot_detalleGasto
    ''' <summary>
    ''' Editable values: callers set these before f_strInsertar or f_strActualizar, and a_int_id is
    ''' the key that every instance procedure sends. The three _aux strings are filled only by
    ''' f_str_enlazarAuxiliares and are never sent back to the database.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_documento_ot_detalleGasto As String = ""
    Public a_int_id_detalleGasto As Integer = 0
    Public a_str_detalleGasto_aux As String = ""
    Public a_int_id_documento_ot As Integer = 0
    Public a_str_documento_ot_aux As String = ""
    Public a_int_id_itemDocumento As Integer = 0
    Public a_str_itemDocumento_aux As String = ""
    ''' <summary>
    ''' Snapshot of the values as loaded by the id constructor; f_strActualizar compares each a_
    ''' field against its m_ counterpart. Neither insert nor update refreshes this snapshot, so a
    ''' later update call sends the same differences again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documento_ot_detalleGasto As String = ""
    Private m_int_id_detalleGasto As Integer = 0
    Private m_str_detalleGasto_aux As String = ""
    Private m_int_id_documento_ot As Integer = 0
    Private m_str_documento_ot_aux As String = ""
    Private m_int_id_itemDocumento As Integer = 0
    Private m_str_itemDocumento_aux As String = ""
    ''' <summary>
    ''' Set from the loaded row or from the arguments of f_strInsertar, and read back only through
    ''' the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id supplied at construction. It is sent as the modifier on update and activate, and as
    ''' both creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' The database handle is not serialized, so it is Nothing after deserialization. The insert,
    ''' update, activate and sync methods re-create it; the other instance methods use it directly.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database
    ''' <summary>
    ''' Read-only access to the uid, eid and acting user, which have no public fields of their own.
    ''' </summary>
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
    ''' Builds an empty instance for a new record. Only the connection and the acting user are set;
    ''' every field keeps its default (ids 0, active True, strings empty).
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one record by id through the reg_ procedure. If no row comes back, the fields keep
    ''' their defaults, so a_int_id stays 0 and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lector As SqlClient.SqlDataReader = Nothing
        Dim cmm As Common.DbCommand
        cmm = m_db.GetSqlStringCommand("reg_gas_documento_ot_detalleGasto")
        cmm.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmm, "@p_id", DbType.Int32, p_id)
        Try
            lector = m_db.ExecuteReader(cmm)
            If lector.Read() Then
                ' A column holding DBNull is skipped, which leaves both the a_ and the m_ field at
                ' its default. A null in the database therefore reads the same as the default
                ' value.
                If lector("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = lector("id")
                    m_int_id = a_int_id
                End If
                If lector("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = lector("uid")
                End If
                If lector("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = lector("eid")
                End If
                If lector("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = lector("active")
                    m_bol_active = a_bol_active
                End If
                ' These reader columns use a dot (documento.ot), while the procedure parameters
                ' and fields use an underscore. The names must match the result set exactly, or
                ' the lookup throws.
                If lector("documento.ot_detalleGasto").GetType().ToString <> "System.DBNull" Then
                    a_str_documento_ot_detalleGasto = lector("documento.ot_detalleGasto")
                    m_str_documento_ot_detalleGasto = a_str_documento_ot_detalleGasto
                End If
                If lector("id_detalleGasto").GetType().ToString <> "System.DBNull" Then
                    a_int_id_detalleGasto = lector("id_detalleGasto")
                    m_int_id_detalleGasto = a_int_id_detalleGasto
                End If
                If lector("id_documento.ot").GetType().ToString <> "System.DBNull" Then
                    a_int_id_documento_ot = lector("id_documento.ot")
                    m_int_id_documento_ot = a_int_id_documento_ot
                End If
                If lector("id_itemDocumento").GetType().ToString <> "System.DBNull" Then
                    a_int_id_itemDocumento = lector("id_itemDocumento")
                    m_int_id_itemDocumento = a_int_id_itemDocumento
                End If
            End If
        Catch mue As Exception
            ' The reader is closed before rethrowing, and the Finally block tries again; its
            ' IsClosed check skips the second close.
            If Not lector Is Nothing Then
                If Not lector.IsClosed Then
                    lector.Close()
                End If
            End If
            ' The exception is rewrapped with only its message and the class name, so the inner
            ' stack trace is not passed to the caller.
            Throw New Exception(Me.GetType().Name + "- New   : " + mue.Message)
        Finally
            If Not lector Is Nothing Then
                If Not lector.IsClosed Then
                    lector.Close()
                End If
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim res As Integer
        Dim cmm As Common.DbCommand
        Dim str_error As String = ""
        cmm = m_db.GetSqlStringCommand("upd_gas_documento_ot_detalleGasto")
        cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmm, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmm, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_documento_ot_detalleGasto <> m_str_documento_ot_detalleGasto Then
            m_db.AddInParameter(cmm, "@p_documento_ot_detalleGasto", DbType.String, a_str_documento_ot_detalleGasto)
        End If
        If a_int_id_detalleGasto <> m_int_id_detalleGasto Then
            m_db.AddInParameter(cmm, "@p_id_detalleGasto", DbType.Int32, a_int_id_detalleGasto)
        End If
        If a_int_id_documento_ot <> m_int_id_documento_ot Then
            m_db.AddInParameter(cmm, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
        End If
        If a_int_id_itemDocumento <> m_int_id_itemDocumento Then
            m_db.AddInParameter(cmm, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
        End If
        m_db.AddInParameter(cmm, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction, the command runs on that transaction's connection, which is how
            ' the sync methods group several writes. Without one, the library opens its own
            ' connection.
            If Not p_trn Is Nothing Then
                res = m_db.ExecuteNonQuery(cmm, p_trn)
            Else
                res = m_db.ExecuteNonQuery(cmm)
            End If
        Catch mue As Exception
            str_error = mue.Message
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Inserts a new row and sends every field whether or not it changed. Stores the given uid and
    ''' eid on the instance, then reads the new key from the first returned row into a_int_id;
    ''' m_int_id is not updated.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lector As SqlClient.SqlDataReader = Nothing
        Dim cmm As Common.DbCommand
        Dim str_error As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmm = m_db.GetSqlStringCommand("ins_gas_documento_ot_detalleGasto")
        cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmm, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmm, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmm, "@p_documento_ot_detalleGasto", DbType.String, a_str_documento_ot_detalleGasto)
        m_db.AddInParameter(cmm, "@p_id_detalleGasto", DbType.Int32, a_int_id_detalleGasto)
        m_db.AddInParameter(cmm, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
        m_db.AddInParameter(cmm, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
        m_db.AddInParameter(cmm, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmm, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                lector = m_db.ExecuteReader(cmm, p_trn)
            Else
                lector = m_db.ExecuteReader(cmm)
            End If
            ' If the procedure completes without returning a row, this is reported as an error
            ' text rather than an exception.
            If lector.Read() Then
                a_int_id = lector("id")
            Else
                str_error = "No se insertó el registro"
            End If
        Catch mue As Exception
            str_error = mue.Message
        Finally
            If Not lector Is Nothing Then
                If Not lector.IsClosed Then
                    lector.Close()
                End If
            End If
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Writes a_bol_active for row a_int_id and always sends the flag, changed or not; the sync
    ''' methods set both fields before each call. Errors come back prefixed with the class and
    ''' method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim res As Integer
        Dim cmm As Common.DbCommand
        Dim str_error As String = ""
        cmm = m_db.GetSqlStringCommand("act_gas_documento_ot_detalleGasto")
        cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmm, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmm, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmm, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                res = m_db.ExecuteNonQuery(cmm, p_trn)
            Else
                res = m_db.ExecuteNonQuery(cmm)
            End If
        Catch mue As Exception
            str_error = Me.GetType().Name + " - f_strActivar : " + mue.Message
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Shared form of f_strActivar for callers that hold the id and flag as text. It uses its own
    ''' Database handle.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
        Dim res As Integer
        Dim cmm As Common.DbCommand
        Dim str_error As String = ""
        Dim p_db As Database
        p_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        cmm = p_db.GetSqlStringCommand("act_gas_documento_ot_detalleGasto")
        cmm.CommandType = CommandType.StoredProcedure
        ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of returning
        ' an error text.
        p_db.AddInParameter(cmm, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" marks the row inactive; any other value, including "" or
        ' "False", activates it.
        p_db.AddInParameter(cmm, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        p_db.AddInParameter(cmm, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                res = p_db.ExecuteNonQuery(cmm, p_trn)
            Else
                res = p_db.ExecuteNonQuery(cmm)
            End If
        Catch mue As Exception
            str_error = " - f_strActivarXID : " + mue.Message
        End Try
        Return str_error
    End Function
    Public Shared Function f_dttgas_documento_ot_detalleGastos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim Dataset As New DataSet
        Dim p_db As Database
        p_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmm As Common.DbCommand
        If p_str_eid = "" Then
            cmm = p_db.GetSqlStringCommand("sel_gas_documento_ot_detalleGastos")
        Else
            cmm = p_db.GetSqlStringCommand("sel_gas_documento_ot_detalleGastos_m")
            p_db.AddInParameter(cmm, "@p_eid", DbType.String, p_str_eid)
        End If
        cmm.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            p_db.AddInParameter(cmm, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            p_db.AddInParameter(cmm, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            p_db.AddInParameter(cmm, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            Dataset = p_db.ExecuteDataSet(cmm)
            ' The returned table is named with a dot, unlike the list method's underscore name.
            ' Code that looks the table up by name must use the matching form.
            Dataset.Tables(0).TableName = "gas_documento.ot_detalleGasto"
            Return Dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttgas_documento.ot_detalleGastos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same empty-or-not eid switch as the select method, but takes no filter, order or
    ''' field arguments.
    ''' </summary>
    Public Shared Function f_dttListagas_documento_ot_detalleGastos(ByVal p_str_eid As String) As DataTable
        Dim Dataset As New DataSet
        Dim p_db As Database
        p_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmm As Common.DbCommand
        If p_str_eid = "" Then
            cmm = p_db.GetSqlStringCommand("lis_gas_documento_ot_detalleGastos")
        Else
            cmm = p_db.GetSqlStringCommand("lis_gas_documento_ot_detalleGastos_m")
            p_db.AddInParameter(cmm, "@p_eid", DbType.String, p_str_eid)
        End If
        cmm.CommandType = CommandType.StoredProcedure
        Try
            Dataset = p_db.ExecuteDataSet(cmm)
            Dataset.Tables(0).TableName = "gas_documento_ot_detalleGasto"
            Return Dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListagas_documento.ot_detalleGastos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    '''Recupera las los Campos Auxiliares Inner Join 
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        ' Reads the display texts for the linked expense detail, document and item of row
        ' a_int_id.
        Dim dts_aux As New DataSet
        Dim cmm As Common.DbCommand
        cmm = m_db.GetSqlStringCommand("reg_gas_documento_ot_detalleGasto_aux")
        cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmm, "@p_id", DbType.Int32, a_int_id)
        Try
            dts_aux = m_db.ExecuteDataSet(cmm)
            ' The aux strings are set only when the result is exactly one table with exactly one
            ' row. Any other shape leaves them unchanged and raises no error.
            If dts_aux.Tables.Count = 1 Then
                If dts_aux.Tables(0).Rows.Count = 1 Then
                    a_str_detalleGasto_aux = dts_aux.Tables(0).Rows(0).Item("detalleGasto")
                    a_str_documento_ot_aux = dts_aux.Tables(0).Rows(0).Item("documento_ot")
                    a_str_itemDocumento_aux = dts_aux.Tables(0).Rows(0).Item("itemDocumento")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the ins_ aux procedure on the instance connection, without a transaction. Parameters
    ''' and result handling are the same as in f_strInsertar_gas_documento_ot_detalleGasto_aux
    ''' below, and every value is passed as text.
    ''' </summary>
    Public Function f_strActualizar_gas_documento_ot_detalleGasto_aux( _
        ByVal p_str_uid As String, _
        ByVal p_str_documento_ot_detalleGasto_detalleGasto_detalleGasto As String, _
        ByVal p_str_documento_ot_detalleGasto_detalleGasto_detalleGasto_codigo As String, _
        ByVal p_str_documento_ot_detalleGasto_documento_ot_documento_ot As String, _
        ByVal p_str_documento_ot_detalleGasto_itemDocumento_itemDocumento As String, _
        ByVal p_str_documento_ot_detalleGasto_itemDocumento_itemDocumento_codigo As String _
    ) As String
        Dim dts_Insertar As New DataSet
        Dim str_error As String = ""
        Dim cmmInsertar As Common.DbCommand
        cmmInsertar = m_db.GetSqlStringCommand("ins_gas_documento_ot_detalleGasto_aux")
        cmmInsertar.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmmInsertar, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmmInsertar, "@p_documento_ot_detalleGasto_detalleGasto_detalleGasto", DbType.String, p_str_documento_ot_detalleGasto_detalleGasto_detalleGasto)
        m_db.AddInParameter(cmmInsertar, "@p_documento_ot_detalleGasto_detalleGasto_detalleGasto_codigo", DbType.String, p_str_documento_ot_detalleGasto_detalleGasto_detalleGasto_codigo)
        m_db.AddInParameter(cmmInsertar, "@p_documento_ot_detalleGasto_documento_ot_documento_ot", DbType.String, p_str_documento_ot_detalleGasto_documento_ot_documento_ot)
        m_db.AddInParameter(cmmInsertar, "@p_documento_ot_detalleGasto_itemDocumento_itemDocumento", DbType.String, p_str_documento_ot_detalleGasto_itemDocumento_itemDocumento)
        m_db.AddInParameter(cmmInsertar, "@p_documento_ot_detalleGasto_itemDocumento_itemDocumento_codigo", DbType.String, p_str_documento_ot_detalleGasto_itemDocumento_itemDocumento_codigo)
        Try
            dts_Insertar = m_db.ExecuteDataSet(cmmInsertar)
            ' The result is the v_count value from the first row of the last returned table,
            ' converted to text. The same string carries the exception message when the Catch
            ' runs. If that table has no rows, Rows(0) throws and its message is returned.
            str_error = dts_Insertar.Tables(dts_Insertar.Tables.Count - 1).Rows(0).Item("v_count")
            dts_Insertar.Dispose()
        Catch ex As Exception
            str_error = ex.Message
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Sends the uid and the five texts to the aux insert procedure on the instance connection,
    ''' without a transaction.
    ''' </summary>
    Public Function f_strInsertar_gas_documento_ot_detalleGasto_aux( _
        ByVal p_str_uid As String, _
        ByVal p_str_documento_ot_detalleGasto_detalleGasto_detalleGasto As String, _
        ByVal p_str_documento_ot_detalleGasto_detalleGasto_detalleGasto_codigo As String, _
        ByVal p_str_documento_ot_detalleGasto_documento_ot_documento_ot As String, _
        ByVal p_str_documento_ot_detalleGasto_itemDocumento_itemDocumento As String, _
        ByVal p_str_documento_ot_detalleGasto_itemDocumento_itemDocumento_codigo As String _
    ) As String
        Dim dts_Insertar As New DataSet
        Dim str_error As String = ""
        Dim cmmInsertar As Common.DbCommand
        cmmInsertar = m_db.GetSqlStringCommand("ins_gas_documento_ot_detalleGasto_aux")
        cmmInsertar.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmmInsertar, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmmInsertar, "@p_documento_ot_detalleGasto_detalleGasto_detalleGasto", DbType.String, p_str_documento_ot_detalleGasto_detalleGasto_detalleGasto)
        m_db.AddInParameter(cmmInsertar, "@p_documento_ot_detalleGasto_detalleGasto_detalleGasto_codigo", DbType.String, p_str_documento_ot_detalleGasto_detalleGasto_detalleGasto_codigo)
        m_db.AddInParameter(cmmInsertar, "@p_documento_ot_detalleGasto_documento_ot_documento_ot", DbType.String, p_str_documento_ot_detalleGasto_documento_ot_documento_ot)
        m_db.AddInParameter(cmmInsertar, "@p_documento_ot_detalleGasto_itemDocumento_itemDocumento", DbType.String, p_str_documento_ot_detalleGasto_itemDocumento_itemDocumento)
        m_db.AddInParameter(cmmInsertar, "@p_documento_ot_detalleGasto_itemDocumento_itemDocumento_codigo", DbType.String, p_str_documento_ot_detalleGasto_itemDocumento_itemDocumento_codigo)
        Try
            dts_Insertar = m_db.ExecuteDataSet(cmmInsertar)
            ' Reads v_count from the last table in the same way as the method above, so an empty
            ' last table ends in the Catch.
            str_error = dts_Insertar.Tables(dts_Insertar.Tables.Count - 1).Rows(0).Item("v_count")
            dts_Insertar.Dispose()
        Catch ex As Exception
            str_error = ex.Message
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Makes the active links of one document match the given expense-detail ids, inside one
    ''' transaction. First every existing link of the document is deactivated; then each listed id
    ''' either reactivates its row or gets a new row. Example: rows for details 5 (id 10) and 7 (id
    ''' 11), list {7, 9}: both go inactive, row 11 is reactivated, a row for detail 9 is inserted,
    ''' and row 10 stays inactive.
    ''' </summary>
    Public Function f_str_actualizarXdocumento_ot(ByVal detalleGasto() As Integer, ByVal p_int_iddocumento_ot As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim str_error As String = ""
        Dim cnn As Common.DbConnection
        cnn = m_db.CreateConnection
        Using cnn
            cnn.Open()
            Dim trn As System.Data.Common.DbTransaction
            trn = cnn.BeginTransaction
            Try
                Dim dtt As DataTable
                ' The existing links are read through the shared select method, which opens its
                ' own connection rather than using trn. They are read only once, so rows inserted
                ' below are not in dtt, and an id listed twice with no existing row is inserted
                ' twice.
                dtt = f_dttgas_documento_ot_detalleGastos(
                    "[id_documento.ot]=" + CType(p_int_iddocumento_ot, String),
                    "",
                    "id,[id_detalleGasto],active",
                    p_str_eid)
                ' a_bol_active is set once before the loop, so each f_strActivar call writes False
                ' for the row whose id was just placed in a_int_id.
                Me.a_bol_active = False
                For Each dtr As DataRow In dtt.Rows
                    a_int_id = dtr("id")
                    str_error = str_error + f_strActivar(trn)
                Next
                For Each elemento As Integer In detalleGasto
                    ' a_bol_active doubles as the found flag. It is reset for each listed id and
                    ' set True when a row matches; if it is still False afterwards, an insert is
                    ' needed.
                    Me.a_bol_active = False
                    For Each dtr As DataRow In dtt.Rows
                        If elemento = dtr("id_detalleGasto") Then
                            a_bol_active = True
                            Me.a_int_id = dtr("id")
                            str_error = str_error + f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If Me.a_bol_active = False Then
                        ' The new row takes a_int_id_itemDocumento and
                        ' a_str_documento_ot_detalleGasto as they currently stand on the instance.
                        ' f_strInsertar then overwrites a_int_id with the new key.
                        Me.a_int_id_documento_ot = p_int_iddocumento_ot
                        Me.a_int_id_detalleGasto = elemento
                        str_error = str_error + f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' f_strActivar and f_strInsertar catch their own exceptions and return text, so
                ' their failures are appended and do not stop the commit. Only exceptions raised
                ' in this method, such as a failed read or cast, reach the rollback.
                trn.Commit()
            Catch ex As Exception
                Try
                    ' If the rollback itself fails, its type and message are appended instead of
                    ' the message of the exception that caused it.
                    trn.Rollback()
                    str_error = str_error + ex.Message
                Catch ex2 As Exception
                    str_error = str_error + "Rollback Exception Type: " & ex2.GetType.ToString()
                    str_error = str_error + " - Message: " & ex2.Message
                End Try
            Finally
                ' Both this Close and the end of the Using block release the connection; by this
                ' point the transaction has been committed or rolled back, unless the rollback
                ' threw.
                cnn.Close()
            End Try
        End Using
        Return str_error
    End Function
    ''' <summary>
    ''' Mirror of f_str_actualizarXdocumento_ot with the roles swapped: the active links of one
    ''' expense detail are made to match the given document ids. It follows the same deactivate-all,
    ''' then reactivate-or-insert sequence, in one transaction, and returns error text the same way.
    ''' </summary>
    Public Function f_str_actualizarXdetalleGasto(ByVal documento_ot() As Integer, ByVal p_int_iddetalleGasto As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim str_error As String = ""
        Dim cnn As Common.DbConnection
        cnn = m_db.CreateConnection
        Using cnn
            cnn.Open()
            Dim trn As System.Data.Common.DbTransaction
            trn = cnn.BeginTransaction
            Try
                Dim dtt As DataTable
                ' The filter text and the column read below use the dotted name id_documento.ot,
                ' bracketed in the filter. As in the method above, dtt is read once, outside trn.
                dtt = f_dttgas_documento_ot_detalleGastos(
                    "[id_detalleGasto]=" + CType(p_int_iddetalleGasto, String),
                    "",
                    "id,[id_documento.ot],active",
                    p_str_eid)
                Me.a_bol_active = False
                For Each dtr As DataRow In dtt.Rows
                    a_int_id = dtr("id")
                    str_error = str_error + f_strActivar(trn)
                Next
                For Each elemento As Integer In documento_ot
                    Me.a_bol_active = False
                    For Each dtr As DataRow In dtt.Rows
                        If elemento = dtr("id_documento.ot") Then
                            a_bol_active = True
                            Me.a_int_id = dtr("id")
                            str_error = str_error + f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If Me.a_bol_active = False Then
                        ' a_int_id_itemDocumento and a_str_documento_ot_detalleGasto are carried
                        ' over from the instance into each inserted row.
                        Me.a_int_id_detalleGasto = p_int_iddetalleGasto
                        Me.a_int_id_documento_ot = elemento
                        str_error = str_error + f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' As above, failures returned as text by f_strActivar and f_strInsertar are
                ' appended to the result and do not prevent this commit.
                trn.Commit()
            Catch ex As Exception
                Try
                    trn.Rollback()
                    str_error = str_error + ex.Message
                Catch ex2 As Exception
                    str_error = str_error + "Rollback Exception Type: " & ex2.GetType.ToString()
                    str_error = str_error + " - Message: " & ex2.Message
                End Try
            Finally
                cnn.Close()
            End Try
        End Using
        Return str_error
    End Function
End Class
End Namespace
