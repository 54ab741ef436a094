' Reads and writes subtype-of-catalog records through Enterprise Library `Database` calls to
' stored procedures. Public `a_` fields hold the values a caller edits, and private `m_` fields
' keep the values as loaded, so an update sends only the columns that differ. An object is either
' loaded by id or built empty and inserted; both paths set `a_int_id`, which the later instance
' queries and updates use as their key. Write methods return an error message string that is empty
' on success, while read methods rethrow errors wrapped with the method name. Shared methods open
' their own `Database` per call.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
''' <summary>
''' Holds one record, and is marked serializable so that it can be copied or stored. Only the fields
''' travel with it; the database handle is rebuilt on demand.
''' </summary>
<Serializable()> Public Class cat_subtipoCatalogo
    ''' <summary>
    ''' Editable values. Callers change these, and then `f_strActualizar`, `f_strActivar` or
    ''' `f_strInsertar` send them.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_subtipoCatalogo As String = ""
    Public a_str_subtipoCatalogo_codigo As String = ""
    Public a_int_id_tipoCatalogo As Integer = 0
    ''' <summary>
    ''' Filled only by `f_str_enlazarAuxiliares` and never sent back to the database.
    ''' </summary>
    Public a_str_tipoCatalogo_aux As String = ""
    ''' <summary>
    ''' Snapshot of the values as they were loaded. `f_strActualizar` compares each `a_` field with
    ''' its `m_` twin to decide which parameters to add. Nothing in this class updates the snapshot
    ''' after a write.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_subtipoCatalogo As String = ""
    Private m_str_subtipoCatalogo_codigo As String = ""
    Private m_int_id_tipoCatalogo As Integer = 0
    Private m_str_tipoCatalogo_aux As String = ""
    ''' <summary>
    ''' Set only by the loading constructor or by `f_strInsertar`. They have no public setter and
    ''' are sent only on insert.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id supplied at construction. Every write sends it as the modifier, and insert also
    ''' sends it as the creator.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Field initializers do not run during deserialization, so this field is Nothing on a
    ''' deserialized copy. The instance methods rebuild it before use.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    ''' <summary>
    ''' Read-only accessors. They keep their initial values until the record is loaded by id or
    ''' inserted.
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
    ''' Builds a blank record for insertion without touching the database. The `a_` and `m_` fields
    ''' start equal at their defaults.
    ''' </summary>
    Sub New(p_int_idUsuarioModifico As Integer)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one record with `reg_cat_subtipoCatalogo`. If no row comes back, every field keeps its
    ''' default, including `a_int_id` = 0. Each non-null column is copied into both the `a_` and the
    ''' `m_` field, so the object starts with nothing to update.
    ''' </summary>
    Sub New(p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim dtrDatos As SqlClient.SqlDataReader = Nothing
        Dim cmdConsultaDatos As DbCommand = m_db.GetSqlStringCommand("reg_cat_subtipoCatalogo")
        cmdConsultaDatos.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmdConsultaDatos, "@p_id", DbType.Int32, p_id)
        Try
            dtrDatos = m_db.ExecuteReader(cmdConsultaDatos)
            If dtrDatos.Read Then
                ' Checks the runtime type name so that a null column leaves the default in place
                ' instead of failing the conversion.
                If dtrDatos("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = dtrDatos("id")
                    m_int_id = a_int_id
                End If
                ' These two are not in the editable pair, so they are stored only privately.
                If dtrDatos("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = dtrDatos("uid")
                If dtrDatos("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = dtrDatos("eid")
                If dtrDatos("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = dtrDatos("active")
                    m_bol_active = a_bol_active
                End If
                If dtrDatos("subtipoCatalogo").GetType.ToString <> "System.DBNull" Then
                    a_str_subtipoCatalogo = dtrDatos("subtipoCatalogo")
                    m_str_subtipoCatalogo = a_str_subtipoCatalogo
                End If
                If dtrDatos("subtipoCatalogo_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_subtipoCatalogo_codigo = dtrDatos("subtipoCatalogo_codigo")
                    m_str_subtipoCatalogo_codigo = a_str_subtipoCatalogo_codigo
                End If
                If dtrDatos("id_tipoCatalogo").GetType.ToString <> "System.DBNull" Then
                    a_int_id_tipoCatalogo = dtrDatos("id_tipoCatalogo")
                    m_int_id_tipoCatalogo = a_int_id_tipoCatalogo
                End If
            End If
        Catch ex As Exception
            ' The reader may already be open when the error hits, so it is closed here. The
            ' `IsClosed` test in `Finally` stops a second close. The message is rethrown with the
            ' class name as a prefix.
            If dtrDatos IsNot Nothing AndAlso Not dtrDatos.IsClosed Then dtrDatos.Close()
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If dtrDatos IsNot Nothing AndAlso Not dtrDatos.IsClosed Then dtrDatos.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Updates the record keyed by `a_int_id` with `upd_cat_subtipoCatalogo`. It always sends the
    ''' id and the modifying user, plus only the fields whose `a_` value differs from the snapshot.
    ''' </summary>
    Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim intFilasAfectadas As Integer
        Dim strError As String = ""
        Dim cmdActualizar As DbCommand = m_db.GetSqlStringCommand("upd_cat_subtipoCatalogo")
        cmdActualizar.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, a_int_id)
        ' The snapshot is never refreshed here, so a second call sends the same changed parameters
        ' again. For an object built with only a user id, any `a_` value that differs from its
        ' default is sent.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_subtipoCatalogo <> m_str_subtipoCatalogo Then m_db.AddInParameter(cmdActualizar, "@p_subtipoCatalogo", DbType.String, a_str_subtipoCatalogo)
        If a_str_subtipoCatalogo_codigo <> m_str_subtipoCatalogo_codigo Then m_db.AddInParameter(cmdActualizar, "@p_subtipoCatalogo_codigo", DbType.String, a_str_subtipoCatalogo_codigo)
        If a_int_id_tipoCatalogo <> m_int_id_tipoCatalogo Then m_db.AddInParameter(cmdActualizar, "@p_id_tipoCatalogo", DbType.Int32, a_int_id_tipoCatalogo)
        m_db.AddInParameter(cmdActualizar, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' When a transaction is passed, the command runs on that transaction's connection, so the
        ' caller decides whether to commit. The affected-row count is not checked, so an update
        ' that matches no row still returns an empty string.
        Try
            If p_trn IsNot Nothing Then
                intFilasAfectadas = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
            Else
                intFilasAfectadas = m_db.ExecuteNonQuery(cmdActualizar)
            End If
        Catch ex As Exception
            ' Errors are returned rather than thrown. Only the raw exception message comes back,
            ' with no class prefix.
            strError = ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Inserts with `ins_cat_subtipoCatalogo`, sending every editable field except `active` and
    ''' `id`. It expects the procedure to return a row with an `id` column, which becomes
    ''' `a_int_id`. The snapshot is not updated, so a later `f_strActualizar` on this object
    ''' compares against the defaults.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dtrDatos As SqlClient.SqlDataReader = Nothing
        Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_cat_subtipoCatalogo")
        Dim strError As String = ""
        ' The uid and eid are stored before execution, so they stay on the object even if the
        ' insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmdInsertar.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmdInsertar, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmdInsertar, "@p_subtipoCatalogo", DbType.String, a_str_subtipoCatalogo)
        m_db.AddInParameter(cmdInsertar, "@p_subtipoCatalogo_codigo", DbType.String, a_str_subtipoCatalogo_codigo)
        m_db.AddInParameter(cmdInsertar, "@p_id_tipoCatalogo", DbType.Int32, a_int_id_tipoCatalogo)
        m_db.AddInParameter(cmdInsertar, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmdInsertar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dtrDatos = m_db.ExecuteReader(cmdInsertar, p_trn)
            Else
                dtrDatos = m_db.ExecuteReader(cmdInsertar)
            End If
            ' If the procedure returns no row, the method reports a fixed message and `a_int_id`
            ' keeps its previous value.
            If dtrDatos.Read Then
                a_int_id = dtrDatos("id")
            Else
                strError = "No se insertó el registro"
            End If
        Catch ex As Exception
            strError = ex.Message
        Finally
            If dtrDatos IsNot Nothing AndAlso Not dtrDatos.IsClosed Then dtrDatos.Close()
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Sets the active flag of the record keyed by `a_int_id` through `act_cat_subtipoCatalogo`.
    ''' Unlike `f_strActualizar`, it sends `a_bol_active` unconditionally. Errors come back prefixed
    ''' with the class and method names.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim intFilasAfectadas As Integer
        Dim strError As String = ""
        Dim cmdActualizar As DbCommand = m_db.GetSqlStringCommand("act_cat_subtipoCatalogo")
        cmdActualizar.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmdActualizar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                intFilasAfectadas = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
            Else
                intFilasAfectadas = m_db.ExecuteNonQuery(cmdActualizar)
            End If
        Catch ex As Exception
            strError = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' A shared version of `f_strActivar` for callers that have only string values. The id string
    ''' is converted with `CInt` before the `Try` block, so a non-numeric id throws instead of being
    ''' returned as a message. `p_trn` is required but may be `Nothing`.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As DbTransaction) As String
        Dim intFilasAfectadas As Integer
        Dim strError As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmdActualizar As DbCommand = db.GetSqlStringCommand("act_cat_subtipoCatalogo")
        cmdActualizar.CommandType = CommandType.StoredProcedure

        db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive; any other text, including an empty string,
        ' sets active. For example, "1" gives True and "0" gives False.
        db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmdActualizar, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                intFilasAfectadas = db.ExecuteNonQuery(cmdActualizar, p_trn)
            Else
                intFilasAfectadas = db.ExecuteNonQuery(cmdActualizar)
            End If
        Catch ex As Exception
            strError = " - f_strActivarXID : " & ex.Message
        End Try
        Return strError
    End Function
    Public Shared Function f_dttcat_subtipoCatalogos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmdDatos As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmdDatos = db.GetSqlStringCommand("sel_cat_subtipoCatalogos")
        Else
            cmdDatos = db.GetSqlStringCommand("sel_cat_subtipoCatalogos_m")
            db.AddInParameter(cmdDatos, "@p_eid", DbType.String, p_str_eid)
        End If
        cmdDatos.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then db.AddInParameter(cmdDatos, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(cmdDatos, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(cmdDatos, "@p_campos", DbType.String, p_str_campos)
        Try
            ds = db.ExecuteDataSet(cmdDatos)
            ds.Tables(0).TableName = "cat_subtipoCatalogo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_subtipoCatalogos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same eid switch as `f_dttcat_subtipoCatalogos`, but with no filter, order or field
    ''' parameters.
    ''' </summary>
    Public Shared Function f_dttListacat_subtipoCatalogos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmdDatos As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmdDatos = db.GetSqlStringCommand("lis_cat_subtipoCatalogos")
        Else
            cmdDatos = db.GetSqlStringCommand("lis_cat_subtipoCatalogos_m")
            db.AddInParameter(cmdDatos, "@p_eid", DbType.String, p_str_eid)
        End If
        cmdDatos.CommandType = CommandType.StoredProcedure
        Try
            ds = db.ExecuteDataSet(cmdDatos)
            ds.Tables(0).TableName = "cat_subtipoCatalogo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_subtipoCatalogos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the parent type name for `a_int_id` with `reg_cat_subtipoCatalogo_aux`, so the id
    ''' must already be set. The value is taken only when the result is exactly one table with
    ''' exactly one row; otherwise `a_str_tipoCatalogo_aux` keeps its current value.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dtsDatos As New DataSet
        Dim cmdConsultaDatos As DbCommand = m_db.GetSqlStringCommand("reg_cat_subtipoCatalogo_aux")
        cmdConsultaDatos.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdConsultaDatos, "@p_id", DbType.Int32, a_int_id)

        Try
            dtsDatos = m_db.ExecuteDataSet(cmdConsultaDatos)
            If dtsDatos.Tables.Count = 1 AndAlso dtsDatos.Tables(0).Rows.Count = 1 Then
                ' There is no `DBNull` check here, so a null name raises a conversion error that
                ' is rethrown wrapped with the method name.
                a_str_tipoCatalogo_aux = dtsDatos.Tables(0).Rows(0)("tipoCatalogo")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the catalogs that belong to this subtype, keyed by `a_int_id`, using the same
    ''' empty/non-empty eid switch as the shared list methods.
    ''' </summary>
    Public Function f_dtt_catalogos(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ds As New DataSet
        Dim cmdDatos As DbCommand

        If p_str_eid = "" Then
            cmdDatos = m_db.GetSqlStringCommand("sel_cat_catalogosXsubtipoCatalogo")
        Else
            cmdDatos = m_db.GetSqlStringCommand("sel_cat_catalogosXsubtipoCatalogo_m")
            m_db.AddInParameter(cmdDatos, "@p_eid", DbType.String, p_str_eid)
        End If
        cmdDatos.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmdDatos, "@p_id_subtipoCatalogo", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmdDatos)
            ' The returned table gets the same name as in the other queries, so callers that merge
            ' tables by name should expect it.
            ds.Tables(0).TableName = "cat_subtipoCatalogo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttcatalogo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the commissions linked to this subtype by `a_int_id`. It uses the same eid switch
    ''' and the same table naming as `f_dtt_catalogos`.
    ''' </summary>
    Public Function f_dtt_comisiones(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ds As New DataSet
        Dim cmdDatos As DbCommand

        If p_str_eid = "" Then
            cmdDatos = m_db.GetSqlStringCommand("sel_com_comisionesXsubtipoCatalogo")
        Else
            cmdDatos = m_db.GetSqlStringCommand("sel_com_comisionesXsubtipoCatalogo_m")
            m_db.AddInParameter(cmdDatos, "@p_eid", DbType.String, p_str_eid)
        End If
        cmdDatos.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmdDatos, "@p_id_subtipoCatalogo", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmdDatos)
            ds.Tables(0).TableName = "cat_subtipoCatalogo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttcomision : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs `ins_cat_subtipoCatalogo_aux` with descriptive text values rather than ids. It returns
    ''' the `v_count` value as a string, or the exception text on failure. Callers must tell a count
    ''' apart from an error message by content, because both arrive as a string.
    ''' </summary>
    Public Function f_strActualizar_cat_subtipoCatalogo_aux(ByVal p_str_uid As String, ByVal p_str_subtipoCatalogo As String, ByVal p_str_subtipoCatalogo_codigo As String, ByVal p_str_subtipoCatalogo_tipoCatalogo_tipoCatalogo As String, ByVal p_str_subtipoCatalogo_tipoCatalogo_tipoCatalogo_codigo As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ds As New DataSet
        Dim strMen As String = ""
        Dim cmdPrdconsu As DbCommand = m_db.GetSqlStringCommand("ins_cat_subtipoCatalogo_aux")
        cmdPrdconsu.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdPrdconsu, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmdPrdconsu, "@p_subtipoCatalogo", DbType.String, p_str_subtipoCatalogo)
        m_db.AddInParameter(cmdPrdconsu, "@p_subtipoCatalogo_codigo", DbType.String, p_str_subtipoCatalogo_codigo)
        m_db.AddInParameter(cmdPrdconsu, "@p_subtipoCatalogo_tipoCatalogo_tipoCatalogo", DbType.String, p_str_subtipoCatalogo_tipoCatalogo_tipoCatalogo)
        m_db.AddInParameter(cmdPrdconsu, "@p_subtipoCatalogo_tipoCatalogo_tipoCatalogo_codigo", DbType.String, p_str_subtipoCatalogo_tipoCatalogo_tipoCatalogo_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmdPrdconsu)
            ' Reads the first row of the last result set, where `v_count` is expected. An empty
            ' result raises an index error that becomes the returned message.
            strMen = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strMen = ex.Message
        End Try
        Return strMen
    End Function


    ''' <summary>
    ''' Sends the same five text parameters to the same procedure as
    ''' `f_strActualizar_cat_subtipoCatalogo_aux`. It returns either `v_count` from the first row of
    ''' the final result set or the exception message.
    ''' </summary>
    Public Function f_strInsertar_cat_subtipoCatalogo_aux(ByVal p_str_uid As String, ByVal p_str_subtipoCatalogo As String, ByVal p_str_subtipoCatalogo_codigo As String, ByVal p_str_subtipoCatalogo_tipoCatalogo_tipoCatalogo As String, ByVal p_str_subtipoCatalogo_tipoCatalogo_tipoCatalogo_codigo As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ds As New DataSet
        Dim strMen As String = ""
        Dim cmdPrdconsu As DbCommand = m_db.GetSqlStringCommand("ins_cat_subtipoCatalogo_aux")
        cmdPrdconsu.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdPrdconsu, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmdPrdconsu, "@p_subtipoCatalogo", DbType.String, p_str_subtipoCatalogo)
        m_db.AddInParameter(cmdPrdconsu, "@p_subtipoCatalogo_codigo", DbType.String, p_str_subtipoCatalogo_codigo)
        m_db.AddInParameter(cmdPrdconsu, "@p_subtipoCatalogo_tipoCatalogo_tipoCatalogo", DbType.String, p_str_subtipoCatalogo_tipoCatalogo_tipoCatalogo)
        m_db.AddInParameter(cmdPrdconsu, "@p_subtipoCatalogo_tipoCatalogo_tipoCatalogo_codigo", DbType.String, p_str_subtipoCatalogo_tipoCatalogo_tipoCatalogo_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmdPrdconsu)
            strMen = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strMen = ex.Message
        End Try
        Return strMen
    End Function


End Class
End Namespace
