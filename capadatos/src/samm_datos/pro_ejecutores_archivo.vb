' Maps one row of the pro_ejecutores_archivo table, which links an ejecutores record to an archivo
' record with review and approval data. Every read and write goes through stored procedures on a
' Database built from capadatos.conexion. Public a_ fields hold the values callers edit. Matching
' private m_ fields keep the values loaded by the id constructor, so f_strActualizar can send only
' the columns that changed. Instance writes return error text (empty on success) and accept an
' optional DbTransaction, which lets the two batch methods deactivate, reactivate and insert links
' inside one transaction.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Namespace capadatos.samm_datos
<Serializable()> _
Public Class pro_ejecutores_archivo
    ''' <summary>
    ''' Caller-editable values, filled by the id constructor and read by every write method. The two
    ''' aux strings are filled only by f_str_enlazarAuxiliares and are never sent by any write.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_ejecutor_archivo As String = ""
    Public a_bol_revisado As Boolean = False
    Public a_bol_aprobado As Boolean = False
    ''' <summary>
    ''' Dates travel as strings, so this default is passed unchanged to the insert procedure unless
    ''' the caller sets a value.
    ''' </summary>
    Public a_str_fecha_revision As String = "1/1/1900"
    Public a_str_fecha_aprobacion As String = "1/1/1900"
    Public a_int_id_archivo As Integer = 0
    Public a_str_archivo_aux As String = ""
    Public a_int_id_ejecutores As Integer = 0
    Public a_str_ejecutores_aux As String = ""
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_ejecutor_archivo As String = ""
    Private m_bol_revisado As Boolean = False
    Private m_bol_aprobado As Boolean = False
    Private m_str_fecha_revision As String = "1/1/1900"
    Private m_str_fecha_aprobacion As String = "1/1/1900"
    Private m_int_id_archivo As Integer = 0
    Private m_str_archivo_aux As String = ""
    Private m_int_id_ejecutores As Integer = 0
    Private m_str_ejecutores_aux As String = ""
    ''' <summary>
    ''' uid and eid have no a_ twin: they come from the loaded row or from the arguments of
    ''' f_strInsertar, and f_strActualizar never sends them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Not serialized, so a deserialized copy has m_db = Nothing; only f_strInsertar rebuilds it
    ''' before use.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

    ''' <summary>
    ''' User id passed as the modifier to every instance write; f_strInsertar also sends it as the
    ''' creator.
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
    ''' Builds a blank record without reading the database; every field keeps its default until the
    ''' caller sets it.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub


    ''' <summary>
    ''' Loads one row through reg_pro_ejecutores_archivo and copies each non-null column into both
    ''' its a_ and m_ field, so f_strActualizar sees no changes until an a_ field is edited. If no
    ''' row comes back, every field keeps its default and a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
        Dim dtrEntidad As SqlDataReader = Nothing
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("reg_pro_ejecutores_archivo")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)
        Try
            dtrEntidad = m_db.ExecuteReader(dbcComando)
            If dtrEntidad.Read Then
                ' A column is skipped when the runtime type name of its value is System.DBNull,
                ' which keeps the field's default. A column missing from the result makes Item
                ' throw, and control lands in the Catch.
                If dtrEntidad.Item("id").GetType.ToString <> "System.DBNull" Then a_int_id = dtrEntidad.Item("id") : m_int_id = a_int_id
                If dtrEntidad.Item("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = dtrEntidad.Item("uid")
                If dtrEntidad.Item("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = dtrEntidad.Item("eid")
                If dtrEntidad.Item("active").GetType.ToString <> "System.DBNull" Then a_bol_active = dtrEntidad.Item("active") : m_bol_active = a_bol_active
                If dtrEntidad.Item("ejecutor_archivo").GetType.ToString <> "System.DBNull" Then a_str_ejecutor_archivo = dtrEntidad.Item("ejecutor_archivo") : m_str_ejecutor_archivo = a_str_ejecutor_archivo
                If dtrEntidad.Item("revisado").GetType.ToString <> "System.DBNull" Then a_bol_revisado = dtrEntidad.Item("revisado") : m_bol_revisado = a_bol_revisado
                If dtrEntidad.Item("aprobado").GetType.ToString <> "System.DBNull" Then a_bol_aprobado = dtrEntidad.Item("aprobado") : m_bol_aprobado = a_bol_aprobado
                If dtrEntidad.Item("fecha_revision").GetType.ToString <> "System.DBNull" Then a_str_fecha_revision = dtrEntidad.Item("fecha_revision") : m_str_fecha_revision = a_str_fecha_revision
                If dtrEntidad.Item("fecha_aprobacion").GetType.ToString <> "System.DBNull" Then a_str_fecha_aprobacion = dtrEntidad.Item("fecha_aprobacion") : m_str_fecha_aprobacion = a_str_fecha_aprobacion
                If dtrEntidad.Item("id_archivo").GetType.ToString <> "System.DBNull" Then a_int_id_archivo = dtrEntidad.Item("id_archivo") : m_int_id_archivo = a_int_id_archivo
                If dtrEntidad.Item("id_ejecutores").GetType.ToString <> "System.DBNull" Then a_int_id_ejecutores = dtrEntidad.Item("id_ejecutores") : m_int_id_ejecutores = a_int_id_ejecutores
            End If
        Catch ex As Exception
            If dtrEntidad IsNot Nothing Then
                If Not dtrEntidad.IsClosed Then
                    dtrEntidad.Close()
                End If
            End If
            ' The reader is closed here and again in Finally; the IsClosed check makes the second
            ' close do nothing. Only the caught message survives, prefixed with the class name, in
            ' a plain Exception.
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If dtrEntidad IsNot Nothing Then
                If Not dtrEntidad.IsClosed Then
                    dtrEntidad.Close()
                End If
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim rows_affected As Integer
        Dim str_error As String = ""
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("upd_pro_ejecutores_archivo")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", System.Data.DbType.Int32, a_int_id)
        If Not a_bol_active = m_bol_active Then m_db.AddInParameter(dbcComando, "@p_active", System.Data.DbType.Boolean, a_bol_active)
        If Not a_str_ejecutor_archivo = m_str_ejecutor_archivo Then m_db.AddInParameter(dbcComando, "@p_ejecutor_archivo", System.Data.DbType.String, a_str_ejecutor_archivo)
        If Not a_bol_revisado = m_bol_revisado Then m_db.AddInParameter(dbcComando, "@p_revisado", System.Data.DbType.Boolean, a_bol_revisado)
        If Not a_bol_aprobado = m_bol_aprobado Then m_db.AddInParameter(dbcComando, "@p_aprobado", System.Data.DbType.Boolean, a_bol_aprobado)
        If Not a_str_fecha_revision = m_str_fecha_revision Then m_db.AddInParameter(dbcComando, "@p_fecha_revision", System.Data.DbType.String, a_str_fecha_revision)
        If Not a_str_fecha_aprobacion = m_str_fecha_aprobacion Then m_db.AddInParameter(dbcComando, "@p_fecha_aprobacion", System.Data.DbType.String, a_str_fecha_aprobacion)
        If Not a_int_id_archivo = m_int_id_archivo Then m_db.AddInParameter(dbcComando, "@p_id_archivo", System.Data.DbType.Int32, a_int_id_archivo)
        If Not a_int_id_ejecutores = m_int_id_ejecutores Then m_db.AddInParameter(dbcComando, "@p_id_ejecutores", System.Data.DbType.Int32, a_int_id_ejecutores)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", System.Data.DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs on that transaction's connection and commits or
            ' rolls back with it; without one the library opens its own connection.
            If p_trn IsNot Nothing Then
                rows_affected = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                rows_affected = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            str_error = ex.Message
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Inserts a new link from the current a_ fields plus the given uid and eid. Those two are
    ''' stored on the object before the call, so they stay set even if the insert fails. The
    ''' procedure must return a row with an id column, which becomes a_int_id; no row yields the
    ''' Spanish message instead.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
        Dim dtrEntidad As SqlDataReader = Nothing
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("ins_pro_ejecutores_archivo")
        Dim str_error As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbcComando, "@p_ejecutor_archivo", DbType.String, a_str_ejecutor_archivo)
        m_db.AddInParameter(dbcComando, "@p_revisado", System.Data.DbType.Boolean, a_bol_revisado)
        m_db.AddInParameter(dbcComando, "@p_aprobado", System.Data.DbType.Boolean, a_bol_aprobado)
        m_db.AddInParameter(dbcComando, "@p_fecha_revision", DbType.String, a_str_fecha_revision)
        m_db.AddInParameter(dbcComando, "@p_fecha_aprobacion", DbType.String, a_str_fecha_aprobacion)
        m_db.AddInParameter(dbcComando, "@p_id_archivo", System.Data.DbType.Int32, a_int_id_archivo)
        m_db.AddInParameter(dbcComando, "@p_id_ejecutores", System.Data.DbType.Int32, a_int_id_ejecutores)
        ' The same user id is recorded as both creator and last modifier.
        m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dtrEntidad = m_db.ExecuteReader(dbcComando, p_trn)
            Else
                dtrEntidad = m_db.ExecuteReader(dbcComando)
            End If
            ' Only the first returned row is read; any further rows are ignored.
            If dtrEntidad.Read Then
                a_int_id = dtrEntidad("id")
            Else
                str_error = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_error = ex.Message
        Finally
            ' Closed in Finally so that neither a missing row nor an exception leaves the reader
            ' open.
            If dtrEntidad IsNot Nothing Then
                If Not dtrEntidad.IsClosed Then
                    dtrEntidad.Close()
                End If
            End If
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Writes a_bol_active for a_int_id without comparing against loaded values, unlike
    ''' f_strActualizar. The batch methods set both fields before each call. Errors come back
    ''' prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim rows_affected As Integer
        Dim str_error As String = ""
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("act_pro_ejecutores_archivo")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", System.Data.DbType.Int32, a_int_id)
        m_db.AddInParameter(dbcComando, "@p_active", System.Data.DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                rows_affected = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                rows_affected = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            str_error = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Shared variant that takes the id and flag as strings. The id is converted with CType before
    ''' the Try, so a non-numeric id throws instead of returning text. The flag is False only for
    ''' exactly "0", so "", "false" or "1" all mean True. It builds its own Database, and p_trn may
    ''' be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim rows_affected As Integer
        Dim str_error As String = ""
        Dim m_db As Database = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("act_pro_ejecutores_archivo")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", System.Data.DbType.Int32, CType(p_int_id, Integer))
        m_db.AddInParameter(dbcComando, "@p_active", System.Data.DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                rows_affected = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                rows_affected = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            str_error = " - f_strActivarXID : " & ex.Message
        End Try
        Return str_error
    End Function
    Public Shared Function f_dttpro_ejecutores_archivos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim m_ds As New DataSet
        Dim dbcComando As DbCommand
        Dim m_db As Database = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("sel_pro_ejecutores_archivos")
        Else
            dbcComando = m_db.GetSqlStringCommand("sel_pro_ejecutores_archivos_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then m_db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
        Try
            m_ds = m_db.ExecuteDataSet(dbcComando)
            ' Tables(0) throws if the procedure returns no result set; the Catch rethrows that
            ' like any other failure.
            m_ds.Tables(0).TableName = "pro_ejecutores_archivo"
            Return m_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttpro_ejecutores_archivos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same eid-based choice between the lis_ procedure and its _m variant as
    ''' f_dttpro_ejecutores_archivos, but with no filter, order or column parameters.
    ''' </summary>
    Public Shared Function f_dttListapro_ejecutores_archivos(ByVal p_str_eid As String) As DataTable
        Dim m_ds As New DataSet
        Dim dbcComando As DbCommand
        Dim m_db As Database = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("lis_pro_ejecutores_archivos")
        Else
            dbcComando = m_db.GetSqlStringCommand("lis_pro_ejecutores_archivos_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        Try
            m_ds = m_db.ExecuteDataSet(dbcComando)
            m_ds.Tables(0).TableName = "pro_ejecutores_archivo"
            Return m_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListapro_ejecutores_archivos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads display text for the archivo and ejecutores linked to a_int_id, which must already be
    ''' set, for example by the id constructor or f_strInsertar.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim m_ds As DataSet = New DataSet
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("reg_pro_ejecutores_archivo_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", System.Data.DbType.Int32, a_int_id)
        Try
            m_ds = m_db.ExecuteDataSet(dbcComando)
            ' The aux fields are assigned only when exactly one table with exactly one row comes
            ' back; otherwise they keep their previous values.
            If m_ds.Tables.Count = 1 Then
                If m_ds.Tables(0).Rows.Count = 1 Then
                    ' A DBNull in either column cannot convert to String and throws, which is
                    ' rethrown with the class name.
                    a_str_archivo_aux = m_ds.Tables(0).Rows(0)("archivo")
                    a_str_ejecutores_aux = m_ds.Tables(0).Rows(0)("ejecutores")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Makes the active links of one ejecutores record match the given archivo ids, inside one
    ''' transaction on a new connection. Every existing link is set inactive first. Then each
    ''' requested archivo either reactivates its existing row or gets a new row. Example: existing
    ''' rows id 5 for archivo 10 and id 6 for archivo 11, with archivo = {11, 12}: rows 5 and 6 are
    ''' deactivated, row 6 is reactivated, and a row for archivo 12 is inserted. An empty array
    ''' leaves every link inactive.
    ''' </summary>
    Public Function f_str_actualizarXejecutores(ByVal archivo() As Integer, ByVal p_int_idejecutores As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_strMessage As String = ""
        Dim trnTransaccion As DbTransaction
        Dim cnnConexion As DbConnection = m_db.CreateConnection
        Using cnnConexion
            cnnConexion.Open()
            trnTransaccion = cnnConexion.BeginTransaction
            Try


                'proceso
                'generar todos los objetos inactivos
                Dim dttData As DataTable = capadatos.samm_datos.pro_ejecutores_archivo.f_dttpro_ejecutores_archivos("[id_ejecutores]=" & p_int_idejecutores, "", "id,[id_archivo],active", p_str_eid)
                ' a_bol_active serves twice: it is the value f_strActivar writes, and in the loop
                ' below it flags whether a matching row was found.
                a_bol_active = False
                For Each DRR As DataRow In dttData.Rows
                    a_int_id = CType(DRR("id"), Integer)
                    ' f_strActivar and f_strInsertar return failures as text instead of throwing.
                    ' Their messages pile up here, and any message makes the transaction roll
                    ' back instead of committing.
                    l_strMessage = l_strMessage & f_strActivar(trnTransaccion)
                Next
                ' Each requested id resets the flag before searching. dttData is never reread, so
                ' an id listed twice with no existing row is inserted twice.
                For Each i_int_idarchivo As Integer In archivo
                    a_bol_active = False
                    For Each DRR As DataRow In dttData.Rows
                        If i_int_idarchivo = DRR("id_archivo") Then
                            a_bol_active = True
                            a_int_id = CType(DRR("id"), Integer)
                            l_strMessage = l_strMessage & f_strActivar(trnTransaccion)
                            Exit For
                        End If
                    Next

                    If Not a_bol_active Then
                        ' The insert reads the object's current a_ fields, so revisado, aprobado,
                        ' the dates and ejecutor_archivo carry whatever values this instance holds
                        ' now.
                        a_int_id_ejecutores = p_int_idejecutores
                        a_int_id_archivo = i_int_idarchivo
                        l_strMessage = l_strMessage & f_strInsertar(p_str_uid, p_str_eid, trnTransaccion)
                    End If
                Next
                If l_strMessage = "" Then
                    trnTransaccion.Commit()
                Else
                    ' Any returned error text rolls back every step, including inserts that
                    ' reported success, although a_int_id still holds the last inserted id.
                    trnTransaccion.Rollback()
                End If
            Catch ex As Exception
                ' A thrown error also rolls back. If Rollback itself throws, its type and message
                ' are appended instead of the first error's message.
                Try
                    trnTransaccion.Rollback()
                    l_strMessage = l_strMessage & ex.Message
                Catch ex_r As Exception
                    l_strMessage = l_strMessage & String.Concat("Rollback Exception Type: ", ex_r.GetType)
                    l_strMessage = l_strMessage & " - Message: " & ex_r.Message
                End Try
            Finally
                ' Close runs before Using disposes the connection, so it is released whether the
                ' batch committed, rolled back or threw.
                cnnConexion.Close()
            End Try
        End Using
        Return l_strMessage
    End Function
    ''' <summary>
    ''' Takes the set of ejecutores ids that should stay linked to one archivo record. Returns the
    ''' joined error text, which is empty when the transaction committed.
    ''' </summary>
    Public Function f_str_actualizarXarchivo(ByVal ejecutores() As Integer, ByVal p_int_idarchivo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_strMessage As String = ""
        Dim trnTransaccion As DbTransaction
        Dim cnnConexion As DbConnection = m_db.CreateConnection
        Using cnnConexion
            cnnConexion.Open()
            trnTransaccion = cnnConexion.BeginTransaction
            Try


                'proceso
                'generar todos los objetos inactivos
                Dim dttData As DataTable = capadatos.samm_datos.pro_ejecutores_archivo.f_dttpro_ejecutores_archivos("[id_archivo]=" & p_int_idarchivo, "", "id,[id_ejecutores],active", p_str_eid)
                ' This mirrors f_str_actualizarXejecutores, keyed by file instead of person.
                ' Existing links are deactivated, those in ejecutores are reactivated, and the
                ' rest are inserted. Errors returned as text also roll the transaction back here.
                a_bol_active = False
                ' Example: existing rows id 3 for ejecutores 4 and id 8 for ejecutores 9, with
                ' ejecutores = {4}: both rows are deactivated, row 3 is reactivated, and nothing
                ' is inserted.
                For Each DRR As DataRow In dttData.Rows
                    a_int_id = CType(DRR("id"), Integer)
                    l_strMessage = l_strMessage & f_strActivar(trnTransaccion)
                Next
                For Each i_int_idejecutores As Integer In ejecutores
                    a_bol_active = False
                    For Each DRR As DataRow In dttData.Rows
                        ' This lookup depends on the column list passed above including
                        ' [id_ejecutores]; without it the cell read would fail and the Catch would
                        ' roll back.
                        If i_int_idejecutores = DRR("id_ejecutores") Then
                            a_bol_active = True
                            a_int_id = CType(DRR("id"), Integer)
                            l_strMessage = l_strMessage & f_strActivar(trnTransaccion)
                            Exit For
                        End If
                    Next

                    If Not a_bol_active Then
                        ' Both link ids are set before each insert; only a_int_id_ejecutores
                        ' changes between iterations, and the other a_ fields carry over from the
                        ' object.
                        a_int_id_archivo = p_int_idarchivo
                        a_int_id_ejecutores = i_int_idejecutores
                        l_strMessage = l_strMessage & f_strInsertar(p_str_uid, p_str_eid, trnTransaccion)
                    End If
                Next
                If l_strMessage = "" Then
                    trnTransaccion.Commit()
                Else
                    trnTransaccion.Rollback()
                End If
            Catch ex As Exception
                Try
                    trnTransaccion.Rollback()
                    l_strMessage = l_strMessage & ex.Message
                Catch ex_r As Exception
                    ' Rollback failures replace the first error's message with the rollback
                    ' exception's type and message, as in f_str_actualizarXejecutores.
                    l_strMessage = l_strMessage & String.Concat("Rollback Exception Type: ", ex_r.GetType)
                    l_strMessage = l_strMessage & " - Message: " & ex_r.Message
                End Try
            Finally
                cnnConexion.Close()
            End Try
        End Using
        Return l_strMessage
    End Function
End Class
End Namespace
