' Loads, inserts, updates, activates and lists replacement-type records by calling stored
' procedures through the Enterprise Library Database that conexion.CrearBaseDatos builds from the
' connection string. An instance is either created empty and saved with f_strInsertar, or loaded
' by id, which fills both the a_ and m_ copies so that f_strActualizar can send only the
' differences. Write methods return the exception message on failure and an empty string on
' success. The constructor and the reading methods instead throw a new Exception carrying the
' method name. Shared methods open their own Database and need no instance. Insert, update and
' activate use a DbTransaction when one is given, so several calls can commit or roll back
' together.
Imports Microsoft.VisualBasic
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Namespace capadatos.samm_datos
''' <summary>
''' Data access for one replacement type. The public a_ fields hold editable values and the private
''' m_ fields hold the values as loaded or last updated, so updates can send only what changed.
''' </summary>
<Serializable()> _
Public Class cat_tipoReemplazo
    ''' <summary>
    ''' Record id, set by the loading constructor or by a successful f_strInsertar. Update, activate
    ''' and the per-record queries send it as their id parameter, so it stays 0 on a new instance
    ''' until the insert succeeds.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_tipoReemplazo As String = ""
    Public a_str_tipoReemplazo_codigo As String = ""
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_tipoReemplazo As String = ""
    Private m_str_tipoReemplazo_codigo As String = ""
    ''' <summary>
    ''' The uid and eid are set only on load or by f_strInsertar, and are read back through
    ''' f_str_getUid and f_str_getEid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given to each constructor and sent as the creating or modifying user on every
    ''' instance write; f_strActivarXID takes its own user id instead.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so after deserialization this is Nothing. f_strInsertar, f_strActualizar and
    ''' f_strActivar recreate it; the other instance methods need it set.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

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
    ''' Creates a blank record with the field defaults (id 0, active True, empty strings) ready for
    ''' f_strInsertar; it only builds the Database and runs no query.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one record through reg_cat_tipoReemplazo. If no row comes back, every field keeps its
    ''' default and no error is raised, so a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim rs As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_cat_tipoReemplazo")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            rs = m_db.ExecuteReader(cmd)
            If rs.Read Then
                ' Each column is copied only when its value is not DBNull, tested by type name. A
                ' null column leaves the default in both a_ and m_, so a later update sees them
                ' equal and does not send that field unless it is edited.
                If (rs.Item("id").GetType().ToString <> "System.DBNull") Then a_int_id = rs.Item("id") : m_int_id = a_int_id
                If (rs.Item("uid").GetType().ToString <> "System.DBNull") Then m_str_uid = rs.Item("uid")
                If (rs.Item("eid").GetType().ToString <> "System.DBNull") Then m_str_eid = rs.Item("eid")
                If (rs.Item("active").GetType().ToString <> "System.DBNull") Then a_bol_active = rs.Item("active") : m_bol_active = a_bol_active
                If (rs.Item("tipoReemplazo").GetType().ToString <> "System.DBNull") Then a_str_tipoReemplazo = rs.Item("tipoReemplazo") : m_str_tipoReemplazo = a_str_tipoReemplazo
                If (rs.Item("tipoReemplazo_codigo").GetType().ToString <> "System.DBNull") Then a_str_tipoReemplazo_codigo = rs.Item("tipoReemplazo_codigo") : m_str_tipoReemplazo_codigo = a_str_tipoReemplazo_codigo
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing; the IsClosed check in Finally then skips a
            ' second close.
            If Not rs Is Nothing Then If (Not rs.IsClosed) Then rs.Close()
            ' Callers get a new Exception whose message holds the type name followed by the
            ' original message.
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If Not rs Is Nothing Then If (Not rs.IsClosed) Then rs.Close()
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim n As Integer
        Dim str As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_cat_tipoReemplazo")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        ' Each field is sent only when a_ differs from m_. The m_ copies are refreshed after a
        ' successful call, so a second call sends only what changed since then.
        If (Not a_bol_active = m_bol_active) Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        ' Example: a record loaded with tipoReemplazo "A" and then edited to "B", with the other
        ' fields untouched, produces a command carrying only @p_id, @p_tipoReemplazo = "B" and the
        ' user id.
        If (Not a_str_tipoReemplazo = m_str_tipoReemplazo) Then m_db.AddInParameter(cmd, "@p_tipoReemplazo", DbType.String, a_str_tipoReemplazo)
        If (Not a_str_tipoReemplazo_codigo = m_str_tipoReemplazo_codigo) Then m_db.AddInParameter(cmd, "@p_tipoReemplazo_codigo", DbType.String, a_str_tipoReemplazo_codigo)
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the update joins the caller's unit of work; otherwise it runs on
            ' its own. The affected count n is not inspected, so an update that matches no row
            ' still returns an empty string.
            If Not p_trn Is Nothing Then n = m_db.ExecuteNonQuery(cmd, p_trn) Else n = m_db.ExecuteNonQuery(cmd)
            ' The m_ copies are refreshed only when the call returns without an exception. After a
            ' failure they keep their old values, so a retry sends the same changes again.
            m_bol_active = a_bol_active
            m_str_tipoReemplazo = a_str_tipoReemplazo
            m_str_tipoReemplazo_codigo = a_str_tipoReemplazo_codigo
        Catch ex As Exception
            ' Errors are returned as a bare message rather than thrown, and an empty string means
            ' success.
            str = ex.Message
        End Try
        Return str
    End Function

    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim rs As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_tipoReemplazo")
        Dim str As String = ""
        ' The uid and eid are stored before the call, so the getters return them even when the
        ' insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd, "@p_tipoReemplazo", DbType.String, a_str_tipoReemplazo)
        m_db.AddInParameter(cmd, "@p_tipoReemplazo_codigo", DbType.String, a_str_tipoReemplazo_codigo)
        ' The same user id is recorded as both creator and last modifier.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' A reader is used because the procedure returns a row, and that row's id column
            ' becomes a_int_id.
            If Not p_trn Is Nothing Then rs = m_db.ExecuteReader(cmd, p_trn) Else rs = m_db.ExecuteReader(cmd)
            If rs.Read Then
                a_int_id = rs.Item("id")
            Else
                ' No returned row is treated as a failure with a fixed message, and a_int_id keeps
                ' its previous value.
                str = "No se insertó el registro"
            End If
        Catch ex As Exception
            str = ex.Message
        Finally
            If Not rs Is Nothing Then If (Not rs.IsClosed) Then rs.Close()
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Sends a_bol_active every time, unlike f_strActualizar, so the flag is written even when
    ''' unchanged; the m_ copy is not touched here.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim n As Integer
        Dim str As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_cat_tipoReemplazo")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then n = m_db.ExecuteNonQuery(cmd, p_trn) Else n = m_db.ExecuteNonQuery(cmd)
        Catch ex As Exception
            str = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Takes the id and the flag as strings. CInt runs before the Try, so a non-numeric id throws
    ''' to the caller instead of being returned as a message. The flag is False only for exactly
    ''' "0"; any other text, such as "1" or "true", gives True. p_trn may be Nothing, in which case
    ''' the call runs without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim n As Integer
        Dim str As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = db.GetSqlStringCommand("act_cat_tipoReemplazo")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then n = db.ExecuteNonQuery(cmd, p_trn) Else n = db.ExecuteNonQuery(cmd)
        Catch ex As Exception
            str = " - f_strActivarXID : " & ex.Message
        End Try
        Return str
    End Function

    Public Shared Function f_dttcat_tipoReemplazos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        'new conect from helper
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_cat_tipoReemplazos")
        Else
            cmd = db.GetSqlStringCommand("sel_cat_tipoReemplazos_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        If (Not p_str_filtro = "") Then db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        If (Not p_str_orden = "") Then db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        If (Not p_str_campos = "") Then db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
        Try
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "cat_tipoReemplazo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_tipoReemplazos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same eid switch as f_dttcat_tipoReemplazos, but with the lis_ procedures and no
    ''' filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListacat_tipoReemplazos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        'new conect from helper
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_cat_tipoReemplazos")
        Else
            cmd = db.GetSqlStringCommand("lis_cat_tipoReemplazos_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        Try
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "cat_tipoReemplazo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_tipoReemplazos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs reg_cat_tipoReemplazo_aux for a_int_id, and any error is rethrown with the type and
    ''' method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_cat_tipoReemplazo_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(cmd)
            If ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    Public Function f_dtt_reemplazos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_cat_reemplazosXtipoReemplazo")
        Else
            cmd = m_db.GetSqlStringCommand("sel_cat_reemplazosXtipoReemplazo_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_tipoReemplazo", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "cat_tipoReemplazo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttreemplazo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes its values from the parameters rather than the a_ fields and returns the v_count value
    ''' as a string on success, or the exception message on failure.
    ''' </summary>
    Public Function f_strActualizar_cat_tipoReemplazo_aux(ByVal p_str_uid As String, ByVal p_str_tipoReemplazo As String, ByVal p_str_tipoReemplazo_codigo As String) As String
        Dim ds As New DataSet
        Dim str As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_tipoReemplazo_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_tipoReemplazo", DbType.String, p_str_tipoReemplazo)
        m_db.AddInParameter(cmd, "@p_tipoReemplazo_codigo", DbType.String, p_str_tipoReemplazo_codigo)
        Try
            ds = m_db.ExecuteDataSet(cmd)
            ' Tables.Count - 1 picks the last result set however many the procedure returns. An
            ' empty last table makes Rows(0) throw, and that message becomes the return value.
            str = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            str = ex.Message
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Sends the same procedure and parameters as f_strActualizar_cat_tipoReemplazo_aux and returns
    ''' v_count or the error message in the same way.
    ''' </summary>
    Public Function f_strInsertar_cat_tipoReemplazo_aux(ByVal p_str_uid As String, ByVal p_str_tipoReemplazo As String, ByVal p_str_tipoReemplazo_codigo As String) As String
        Dim ds As New DataSet
        Dim str As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_tipoReemplazo_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_tipoReemplazo", DbType.String, p_str_tipoReemplazo)
        m_db.AddInParameter(cmd, "@p_tipoReemplazo_codigo", DbType.String, p_str_tipoReemplazo_codigo)
        Try
            ds = m_db.ExecuteDataSet(cmd)
            ' As above, v_count comes from the first row of the last result table; a missing row
            ' or column ends in the Catch and returns its message.
            str = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            str = ex.Message
        End Try
        Return str
    End Function
End Class
End Namespace
