' Maps one cancellation-reason row to an object and moves it to and from the database through
' stored procedures run by an Enterprise Library Database. The loading constructor fills the
' public fields and their private copies from one row. f_strInsertar and f_strActualizar write the
' public fields back and refresh the copies, so a later update sends only the fields changed since
' then. The related-data and auxiliary instance methods use the connection set up by a
' constructor, while the shared methods build their own and need no instance. Insert, update and
' both activation methods return an empty string on success and the error text otherwise, whereas
' the constructor and the readers throw a wrapped exception.
Imports capadatos
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Namespace capadatos.samm_datos
''' <summary>
''' One cancellation reason. Callers edit the public fields; the private copies hold what was
''' loaded or last saved.
''' </summary>
<System.Serializable()> Public Class ort_motivoCancelacion
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_motivoCancelacion As String = ""
    Public a_str_motivoCancelacion_codigo As String = ""
    Public a_bol_responsableServicio As Boolean = False


    ''' <summary>
    ''' Values as last loaded from the database, kept apart from the public fields so
    ''' f_strActualizar can tell which fields changed. The loading constructor sets them, and a
    ''' successful insert or update refreshes them.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_motivoCancelacion As String = ""
    Private m_str_motivoCancelacion_codigo As String = ""
    Private m_bol_responsableServicio As Boolean = False


    ''' <summary>
    ''' Set only by the loading constructor or by f_strInsertar; no public field holds it, so
    ''' callers read it through f_str_getUid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given to either constructor; every write sends it as the modifying user, and an
    ''' insert sends it as both creator and modifier.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' This is not serialized, so it is Nothing after deserialization; f_strInsertar, f_strActualizar
    ''' and f_strActivar rebuild it, and the other instance methods need it set.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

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
    ''' Blank record for inserting: it opens the connection and records the acting user, leaving all
    ''' fields and their copies at their defaults.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record for p_id through reg_ort_motivoCancelacion and reads only the first row. If
    ''' no row comes back, no error is raised and every field keeps its default, so a_int_id stays 0
    ''' and callers can test for that.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim sql_cmd As DbCommand = m_db.GetSqlStringCommand("reg_ort_motivoCancelacion")
        sql_cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(sql_cmd, "@p_id", DbType.Int32, p_id)
        Try
            dr = m_db.ExecuteReader(sql_cmd)
            If dr.Read Then
                ' Each column is checked for DBNull before it is assigned, so a NULL column leaves
                ' both the public field and its copy at their defaults instead of failing the
                ' conversion.
                If dr.Item("id").GetType().ToString <> "System.DBNull" Then a_int_id = dr.Item("id") : m_int_id = a_int_id
                If dr.Item("uid").GetType().ToString <> "System.DBNull" Then m_str_uid = dr.Item("uid")
                If dr.Item("eid").GetType().ToString <> "System.DBNull" Then m_str_eid = dr.Item("eid")
                If dr.Item("active").GetType().ToString <> "System.DBNull" Then a_bol_active = dr.Item("active") : m_bol_active = a_bol_active
                If dr.Item("motivoCancelacion").GetType().ToString <> "System.DBNull" Then a_str_motivoCancelacion = dr.Item("motivoCancelacion") : m_str_motivoCancelacion = a_str_motivoCancelacion
                If dr.Item("motivoCancelacion_codigo").GetType().ToString <> "System.DBNull" Then a_str_motivoCancelacion_codigo = dr.Item("motivoCancelacion_codigo") : m_str_motivoCancelacion_codigo = a_str_motivoCancelacion_codigo
                If dr.Item("responsableServicio").GetType().ToString <> "System.DBNull" Then a_bol_responsableServicio = dr.Item("responsableServicio") : m_bol_responsableServicio = a_bol_responsableServicio
            End If
        Catch ex As Exception
            ' The reader is closed before the wrapped exception is thrown; the IsClosed guard
            ' turns the second close in Finally into a no-op.
            If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim resupd As Integer, str_err As String = ""
        Dim sql_cmd As DbCommand = m_db.GetSqlStringCommand("upd_ort_motivoCancelacion")
        sql_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_cmd, "@p_id", DbType.Int32, a_int_id)
        ' A field is sent only when its public value differs from the private copy taken at load or last save,
        ' so an update carries @p_id, the user id and just the fields the caller changed. With the
        ' one-argument constructor the copies equal the defaults until an insert, so only fields
        ' moved off their defaults are sent.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(sql_cmd, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_motivoCancelacion <> m_str_motivoCancelacion Then m_db.AddInParameter(sql_cmd, "@p_motivoCancelacion", DbType.String, a_str_motivoCancelacion)
        If a_str_motivoCancelacion_codigo <> m_str_motivoCancelacion_codigo Then m_db.AddInParameter(sql_cmd, "@p_motivoCancelacion_codigo", DbType.String, a_str_motivoCancelacion_codigo)
        If a_bol_responsableServicio <> m_bol_responsableServicio Then m_db.AddInParameter(sql_cmd, "@p_responsableServicio", DbType.Boolean, a_bol_responsableServicio)
        ' The user id is always added, so even with no changed fields the procedure still runs
        ' with just the id and the user. Example: after loading a row whose motivoCancelacion is
        ' "A" and setting it to "B", the call carries @p_id, @p_motivoCancelacion and
        ' @p_id_usuario_Modifico only.
        m_db.AddInParameter(sql_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn Is Nothing Then
                resupd = m_db.ExecuteNonQuery(sql_cmd)
            Else
                resupd = m_db.ExecuteNonQuery(sql_cmd, p_trn)
            End If
            ' The copies are refreshed only after ExecuteNonQuery returns without throwing, so
            ' after a failed update a retry sends the same changed fields again. The row count in
            ' resupd is not examined, so an update that matches no row still returns an empty
            ' string.
            m_bol_active = a_bol_active
            m_str_motivoCancelacion = a_str_motivoCancelacion
            m_str_motivoCancelacion_codigo = a_str_motivoCancelacion_codigo
            m_bol_responsableServicio = a_bol_responsableServicio
        Catch ex As Exception
            ' Errors are returned as text rather than thrown, so callers must test the result for
            ' an empty string.
            str_err = ex.Message
        End Try
        Return str_err
    End Function

    ''' <summary>
    ''' Inserts the public fields with the given uid and eid, inside p_trn when one is passed. The
    ''' uid and eid are stored on the object before the call, so they stay set even if the insert
    ''' fails.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim sql_cmd As DbCommand = m_db.GetSqlStringCommand("ins_ort_motivoCancelacion")
        Dim str_err As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        sql_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(sql_cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(sql_cmd, "@p_motivoCancelacion", DbType.String, a_str_motivoCancelacion)
        m_db.AddInParameter(sql_cmd, "@p_motivoCancelacion_codigo", DbType.String, a_str_motivoCancelacion_codigo)
        m_db.AddInParameter(sql_cmd, "@p_responsableServicio", DbType.Boolean, a_bol_responsableServicio)
        m_db.AddInParameter(sql_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(sql_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn Is Nothing Then
                dr = m_db.ExecuteReader(sql_cmd)
            Else
                dr = m_db.ExecuteReader(sql_cmd, p_trn)
            End If
            ' The procedure must return a row with an id column; that id becomes a_int_id, so
            ' later updates and related-data queries address the new record.
            If dr.Read Then
                a_int_id = dr.Item("id")
                m_int_id = a_int_id
                ' Refreshing the copies here means a following f_strActualizar sends only fields
                ' changed after the insert.
                m_str_motivoCancelacion = a_str_motivoCancelacion
                m_str_motivoCancelacion_codigo = a_str_motivoCancelacion_codigo
                m_bol_responsableServicio = a_bol_responsableServicio
            Else
                ' A call that runs but returns no row is reported with a fixed message instead of
                ' an empty string, so callers still see a failure.
                str_err = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_err = ex.Message
        Finally
            If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try

        Return str_err
    End Function
    ''' <summary>
    ''' Sends only a_int_id, a_bol_active and the user to act_ort_motivoCancelacion, whatever other
    ''' fields were changed; any error text is prefixed with the type and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim resupd As Integer, str_err As String = ""
        Dim sql_cmd As DbCommand = m_db.GetSqlStringCommand("act_ort_motivoCancelacion")
        sql_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(sql_cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(sql_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn Is Nothing Then
                resupd = m_db.ExecuteNonQuery(sql_cmd)
            Else
                resupd = m_db.ExecuteNonQuery(sql_cmd, p_trn)
            End If
        Catch ex As Exception
            str_err = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return str_err
    End Function
    ''' <summary>
    ''' Shared form for callers that hold only an id, using its own connection. CInt runs before the
    ''' Try, so a non-numeric id throws to the caller instead of being returned as text. An active
    ''' value of "0" means False and any other string means True, so "1" and "" both activate.
    ''' Passing Nothing for p_trn runs the call outside a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim resupd As Integer, str_err As String = ""
        Dim m_db As Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim sql_cmd As DbCommand = m_db.GetSqlStringCommand("act_ort_motivoCancelacion")
        sql_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        m_db.AddInParameter(sql_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(sql_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn Is Nothing Then
                resupd = m_db.ExecuteNonQuery(sql_cmd)
            Else
                resupd = m_db.ExecuteNonQuery(sql_cmd, p_trn)
            End If
        Catch ex As Exception
            str_err = " - f_strActivarXID : " + ex.Message
        End Try
        Return str_err
    End Function
    Public Shared Function f_dttort_motivoCancelaciones(ByVal p_str_filtro As String,
                                          ByVal p_str_orden As String,
                                          ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet, sql_cmd As DbCommand, m_db As Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            sql_cmd = m_db.GetSqlStringCommand("sel_ort_motivoCancelaciones")
        Else
            sql_cmd = m_db.GetSqlStringCommand("sel_ort_motivoCancelaciones_m")
            m_db.AddInParameter(sql_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        sql_cmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then m_db.AddInParameter(sql_cmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(sql_cmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(sql_cmd, "@p_campos", DbType.String, p_str_campos)
        Try
            ds = m_db.ExecuteDataSet(sql_cmd)
            ' Only the first result table is returned, and renaming it gives callers the same
            ' table name whichever procedure ran.
            ds.Tables(0).TableName = "ort_motivoCancelacion"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttort_motivoCancelaciones : " + ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Unfiltered list using the same eid rule with the lis_ procedures; the first result table is
    ''' returned under the fixed name.
    ''' </summary>
    Public Shared Function f_dttListaort_motivoCancelaciones(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet, sql_cmd As DbCommand, m_db As Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            sql_cmd = m_db.GetSqlStringCommand("lis_ort_motivoCancelaciones")
        Else
            sql_cmd = m_db.GetSqlStringCommand("lis_ort_motivoCancelaciones_m")
            m_db.AddInParameter(sql_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        sql_cmd.CommandType = CommandType.StoredProcedure
        Try
            ds = m_db.ExecuteDataSet(sql_cmd)
            ds.Tables(0).TableName = "ort_motivoCancelacion"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaort_motivoCancelaciones : " + ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the auxiliary query for a_int_id on m_db, so it needs an instance whose connection is
    ''' set, and rethrows failures with the type and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        Dim sql_cmd As DbCommand
        sql_cmd = m_db.GetSqlStringCommand("reg_ort_motivoCancelacion_aux")
        sql_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(sql_cmd)
            If ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Documents linked to this reason by a_int_id, with the same eid rule choosing the _m
    ''' procedure. The names are bracketed because they contain a dot. It uses m_db as it stands, so
    ''' after deserialization an insert, update or activation must run first to rebuild it.
    ''' </summary>
    Public Function f_dtt_documento_otes(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet, sql_cmd As DbCommand
        If p_str_eid = "" Then
            sql_cmd = m_db.GetSqlStringCommand("[sel_doc_documento.otesXmotivoCancelacion]")
        Else
            sql_cmd = m_db.GetSqlStringCommand("[sel_doc_documento.otesXmotivoCancelacion_m]")
            m_db.AddInParameter(sql_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        sql_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_cmd, "@p_id_motivoCancelacion", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(sql_cmd)
            ds.Tables(0).TableName = "ort_motivoCancelacion"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttdocumento.ot : " + ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Scheduling rows linked to this reason by a_int_id, following the same eid and connection
    ''' rules as f_dtt_documento_otes.
    ''' </summary>
    Public Function f_dtt_programaciones(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet, sql_cmd As DbCommand
        If p_str_eid = "" Then
            sql_cmd = m_db.GetSqlStringCommand("sel_ort_programacionesXmotivoCancelacion")
        Else
            sql_cmd = m_db.GetSqlStringCommand("sel_ort_programacionesXmotivoCancelacion_m")
            m_db.AddInParameter(sql_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        sql_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_cmd, "@p_id_motivoCancelacion", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(sql_cmd)
            ds.Tables(0).TableName = "ort_motivoCancelacion"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttprogramacion : " + ex.Message)
        End Try
        Return Nothing
    End Function
''' <summary>
''' Sends the given uid and values, not the public fields, and returns the v_count column of the
''' first row of the last result table as text, or the exception message when the call fails.
''' </summary>
Public Function f_strActualizar_ort_motivoCancelacion_aux(ByVal p_str_uid As String, ByVal p_str_motivoCancelacion As String, ByVal p_str_motivoCancelacion_codigo As String) As String
        Dim ds As New DataSet, str_err As String = ""
        Dim sql_cmd As DbCommand = m_db.GetSqlStringCommand("ins_ort_motivoCancelacion_aux")
        sql_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(sql_cmd, "@p_motivoCancelacion", DbType.String, p_str_motivoCancelacion)
        m_db.AddInParameter(sql_cmd, "@p_motivoCancelacion_codigo", DbType.String, p_str_motivoCancelacion_codigo)
        Try
            ds = m_db.ExecuteDataSet(sql_cmd)
            ' Reading the last table skips any earlier result sets; if that table has no rows,
            ' Rows(0) throws and the message becomes the result, so callers cannot tell a count
            ' from an error by emptiness alone.
            str_err = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            str_err = ex.Message
        End Try
        Return str_err
    End Function
''' <summary>
''' Same call and result rule as f_strActualizar_ort_motivoCancelacion_aux: the v_count value from
''' the last table as text, or the exception message.
''' </summary>
Public Function f_strInsertar_ort_motivoCancelacion_aux(ByVal p_str_uid As String, ByVal p_str_motivoCancelacion As String, ByVal p_str_motivoCancelacion_codigo As String) As String
        Dim ds As New DataSet, str_err As String = ""
        Dim sql_cmd As DbCommand = m_db.GetSqlStringCommand("ins_ort_motivoCancelacion_aux")
        sql_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(sql_cmd, "@p_motivoCancelacion", DbType.String, p_str_motivoCancelacion)
        m_db.AddInParameter(sql_cmd, "@p_motivoCancelacion_codigo", DbType.String, p_str_motivoCancelacion_codigo)
        Try
            ds = m_db.ExecuteDataSet(sql_cmd)
            str_err = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            str_err = ex.Message
        End Try
        Return str_err
    End Function
End Class
End Namespace
