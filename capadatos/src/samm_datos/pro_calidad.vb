' Reads, inserts, updates and switches the active flag of one quality grade row through stored
' procedures, and lists grade rows as DataTables. An instance gets its Database from conexion; the
' two-argument constructor also loads a row by id into both the editable a_ fields and the
' snapshot that f_strActualizar compares against. Instance writes report failure as a returned
' message string, empty on success, while the loading constructor, the list functions and
' f_str_enlazarAuxiliares throw wrapped exceptions. Each write can join a caller's DbTransaction,
' and the shared functions build their own Database, so they need no instance.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports capadatos
Imports Microsoft.Practices.EnterpriseLibrary.Data


Namespace capadatos.samm_datos
''' <summary>
''' Data access for one quality grade. Public a_ fields hold the values being edited. Private m_
''' fields hold the values last read by the loading constructor or saved by an update, so an update
''' can tell which fields changed.
''' </summary>
<Serializable> Public Class pro_calidad
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_calidad As String = ""
    Public a_str_calidad_codigo As String = ""

    ''' <summary>
    ''' Snapshot of the loaded row. The loading constructor sets these and a successful update
    ''' refreshes them; after an insert they no longer match the a_ fields.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_calidad As String = ""
    Private m_str_calidad_codigo As String = ""
    ''' <summary>
    ''' Set from the loaded row or from the values passed to f_strInsertar; no update sends uid or
    ''' eid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given to the constructor, sent as the modifying user by every instance write and
    ''' also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0


    'VARIABLE DE CONEXION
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
    ''' Builds an empty instance for inserting; only the Database is created and no query runs.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        Dim lo_conexion As New conexion
        m_db = conexion.CrearBaseDatos(lo_conexion.f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the row with id p_id through reg_pro_calidad. Each column that is not DBNull is copied
    ''' into its a_ field and mirrored into the m_ snapshot, so a freshly loaded object has no
    ''' pending changes. If no row comes back, every field keeps its default and no error is raised,
    ''' leaving a_int_id at 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim lo_conexion As New conexion
        m_db = conexion.CrearBaseDatos(lo_conexion.f_str_cadenaConexion())
        Dim lo_cmd As DbCommand
        Dim lo_dtr As SqlDataReader = Nothing
        lo_cmd = m_db.GetSqlStringCommand("reg_pro_calidad")
        lo_cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(lo_cmd, "@p_id", DbType.Int32, p_id)

        Try

            lo_dtr = m_db.ExecuteReader(lo_cmd)
            If lo_dtr.Read Then
                ' The type-name test skips DBNull columns, which the assignments below could not
                ' convert to Integer, Boolean or String.
                If lo_dtr.Item("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = lo_dtr.Item("id")
                    m_int_id = a_int_id
                End If
                ' uid and eid have no a_ counterpart and are only readable through f_str_getUid
                ' and f_str_getEid.
                If lo_dtr.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = lo_dtr.Item("uid")

                End If
                If lo_dtr.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = lo_dtr.Item("eid")

                End If
                If lo_dtr.Item("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = lo_dtr.Item("active")
                    m_bol_active = a_bol_active
                End If
                If lo_dtr.Item("calidad").GetType().ToString() <> "System.DBNull" Then
                    a_str_calidad = lo_dtr.Item("calidad")
                    m_str_calidad = a_str_calidad
                End If
                If lo_dtr.Item("calidad_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_calidad_codigo = lo_dtr.Item("calidad_codigo")
                    m_str_calidad_codigo = a_str_calidad_codigo
                End If
            End If

        Catch lo_Exception As Exception
            ' The reader is closed before the error is rethrown; the Finally block repeats the
            ' check, and the IsClosed test keeps the second Close from running.
            If Not lo_dtr Is Nothing Then
                If Not lo_dtr.IsClosed Then
                    lo_dtr.Close()
                End If
            End If
            ' Only the message of the caught exception is kept, wrapped in a plain Exception
            ' prefixed with the class name.
            Throw New Exception(Me.GetType.Name + "- New   : " + _
                              lo_Exception.Message)
        Finally
            If Not lo_dtr Is Nothing Then
                If Not lo_dtr.IsClosed Then
                    lo_dtr.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs upd_pro_calidad and returns an empty string on success or the exception message when
    ''' the database call fails, so callers must check the result instead of catching.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lo_cmd As DbCommand
        Dim li_regeEfectados As Integer
        Dim lo_str_error As String = ""
        If m_db Is Nothing Then
            Dim lo_conexion As New conexion
            m_db = conexion.CrearBaseDatos(lo_conexion.f_str_cadenaConexion())
        End If
        lo_cmd = m_db.GetSqlStringCommand("upd_pro_calidad")
        lo_cmd.CommandType = CommandType.StoredProcedure

        ' The id and the modifying user are always sent. Each other parameter is sent only when
        ' its a_ value differs from the m_ snapshot. For example, if only a_str_calidad
        ' changed, @p_active and @p_calidad_codigo are left out of the call.
        m_db.AddInParameter(lo_cmd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(lo_cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_calidad <> m_str_calidad Then
            m_db.AddInParameter(lo_cmd, "@p_calidad", DbType.String, a_str_calidad)
        End If
        If a_str_calidad_codigo <> m_str_calidad_codigo Then
            m_db.AddInParameter(lo_cmd, "@p_calidad_codigo", DbType.String, a_str_calidad_codigo)
        End If
        m_db.AddInParameter(lo_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command joins it, and commit or rollback is left to the
            ' caller.
            If Not p_trn Is Nothing Then
                li_regeEfectados = m_db.ExecuteNonQuery(lo_cmd, p_trn)
            Else
                li_regeEfectados = m_db.ExecuteNonQuery(lo_cmd)
            End If
            ' The snapshot is refreshed only after the call succeeds, so after a failure the same
            ' changes are detected and sent again on the next call.
            m_bol_active = a_bol_active
            m_str_calidad = a_str_calidad
            m_str_calidad_codigo = a_str_calidad_codigo
        Catch ex As Exception
            lo_str_error = ex.Message
        End Try
        Return lo_str_error
    End Function

    ''' <summary>
    ''' Inserts a row from a_str_calidad, a_str_calidad_codigo and the given uid and eid, then reads
    ''' the new id into a_int_id. Returns an empty string on success, a fixed message when the
    ''' procedure returns no row, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        If m_db Is Nothing Then
            Dim lo_conexion As New conexion
            m_db = conexion.CrearBaseDatos(lo_conexion.f_str_cadenaConexion())
        End If
        Dim lo_cmd As DbCommand
        Dim lo_dtr As SqlDataReader = Nothing
        Dim lo_str_error As String = ""
        lo_cmd = m_db.GetSqlStringCommand("ins_pro_calidad")
        ' uid and eid are stored before execution, so they stay set on the object even when the
        ' insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        lo_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lo_cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(lo_cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(lo_cmd, "@p_calidad", DbType.String, a_str_calidad)
        m_db.AddInParameter(lo_cmd, "@p_calidad_codigo", DbType.String, a_str_calidad_codigo)
        m_db.AddInParameter(lo_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(lo_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                lo_dtr = m_db.ExecuteReader(lo_cmd, p_trn)
            Else
                lo_dtr = m_db.ExecuteReader(lo_cmd)
            End If
            ' The procedure must return the new id in a column named id; an empty result is
            ' treated as a failed insert.
            If lo_dtr.Read Then
                a_int_id = lo_dtr.Item("id")
            Else
                lo_str_error = "No se insertó el registro"
            End If
        Catch lo_Exception As Exception
            lo_str_error = lo_Exception.Message
        Finally
            If Not lo_dtr Is Nothing Then
                If Not lo_dtr.IsClosed Then
                    lo_dtr.Close()
                End If
            End If
        End Try
        Return lo_str_error
    End Function

    ''' <summary>
    ''' Sends the current a_bol_active for a_int_id through act_pro_calidad, so set a_bol_active
    ''' before calling. No other field is sent and the snapshot is left unchanged. Uses the m_db set
    ''' by a constructor. The error text is prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lo_cmd As DbCommand
        Dim li_regeEfectados As Integer
        Dim lo_str_error As String = ""
        lo_cmd = m_db.GetSqlStringCommand("act_pro_calidad")
        lo_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lo_cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(lo_cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(lo_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                li_regeEfectados = m_db.ExecuteNonQuery(lo_cmd, p_trn)
            Else
                li_regeEfectados = m_db.ExecuteNonQuery(lo_cmd)
            End If
        Catch lo_Exception As Exception
            lo_str_error = String.Concat(Me.GetType.Name, " - f_strActivar : ", _
                              lo_Exception.Message)
        End Try
        Return lo_str_error
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar taking id and flag as text. p_int_id must parse as an integer:
    ''' CType runs before the Try, so a parse error reaches the caller as an exception rather than a
    ''' returned message.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, _
                                           ByVal p_bol_active As String, _
                                           ByVal p_int_idUsuario As Integer, _
                                           ByVal p_trn As DbTransaction) As String
        Dim lo_conexion As New conexion
        Dim lo_cmd As DbCommand
        Dim li_regeEfectados As Integer
        Dim lo_str_error As String = ""
        Dim lo_db As Database = conexion.CrearBaseDatos(lo_conexion.f_str_cadenaConexion)
        lo_cmd = lo_db.GetSqlStringCommand("act_pro_calidad")
        lo_cmd.CommandType = CommandType.StoredProcedure
        lo_db.AddInParameter(lo_cmd, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact text "0" means inactive; any other text, for example "1" or "false", sets
        ' the flag to True.
        lo_db.AddInParameter(lo_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        lo_db.AddInParameter(lo_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                li_regeEfectados = lo_db.ExecuteNonQuery(lo_cmd, p_trn)
            Else
                li_regeEfectados = lo_db.ExecuteNonQuery(lo_cmd)
            End If
        Catch lo_Exception As Exception
            lo_str_error = String.Concat(" - f_strActivarXID : ", _
                              lo_Exception.Message)
        End Try
        Return lo_str_error
    End Function

    ''' <summary>
    ''' Returns grade rows from sel_pro_calidades, or from sel_pro_calidades_m scoped to p_str_eid
    ''' when one is given. Filter, order and field list are added only when non-empty, so an omitted
    ''' one is not passed to the procedure at all.
    ''' </summary>
    Public Shared Function f_dttpro_calidades(ByVal p_str_filtro As String, _
                                            ByVal p_str_orden As String, _
                                            ByVal p_str_campos As String,
                                            ByVal p_str_eid As String) As DataTable
        Dim lo_conexion As New conexion
        Dim lo_dts As New DataSet
        Dim lo_cmd As DbCommand
        Dim lo_db As Database = conexion.CrearBaseDatos(lo_conexion.f_str_cadenaConexion)
        If p_str_eid = "" Then
            lo_cmd = lo_db.GetSqlStringCommand("sel_pro_calidades")
        Else
            lo_cmd = lo_db.GetSqlStringCommand("sel_pro_calidades_m")
            lo_db.AddInParameter(lo_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        lo_cmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            lo_db.AddInParameter(lo_cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            lo_db.AddInParameter(lo_cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            lo_db.AddInParameter(lo_cmd, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            lo_dts = lo_db.ExecuteDataSet(lo_cmd)
            ' Only the first result table is returned, renamed pro_calidad; if the procedure
            ' returns no table, Tables(0) throws and the error is rewrapped with the function
            ' name.
            lo_dts.Tables(0).TableName = "pro_calidad"
            Return lo_dts.Tables(0)

        Catch lo_Exception As Exception
            Throw New Exception("f_dttpro_calidades : " + _
                              lo_Exception.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same eid choice as f_dttpro_calidades, but with the lis_ procedures and no filter, order or
    ''' field list.
    ''' </summary>
    Public Shared Function f_dttListapro_calidades(ByVal p_str_eid As String) As DataTable
        Dim lo_conexion As New conexion
        Dim lo_dts As New DataSet
        Dim lo_cmd As DbCommand
        Dim lo_db As Database = conexion.CrearBaseDatos(lo_conexion.f_str_cadenaConexion)
        If p_str_eid = "" Then
            lo_cmd = lo_db.GetSqlStringCommand("lis_pro_calidades")
        Else
            lo_cmd = lo_db.GetSqlStringCommand("lis_pro_calidades_m")
            lo_db.AddInParameter(lo_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        lo_cmd.CommandType = CommandType.StoredProcedure
        Try
            lo_dts = lo_db.ExecuteDataSet(lo_cmd)
            lo_dts.Tables(0).TableName = "pro_calidad"
            Return lo_dts.Tables(0)

        Catch lo_Exception As Exception
            Throw New Exception(" - f_dttListapro_calidades : " + _
                              lo_Exception.Message)
        End Try

    End Function
    ''' <summary>
    ''' Runs reg_pro_calidad_aux for the current a_int_id on m_db and checks for exactly one table
    ''' with exactly one row; any error is rethrown prefixed with the class and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim lo_dts As New DataSet
        Dim lo_cmd As DbCommand
        lo_cmd = m_db.GetSqlStringCommand("reg_pro_calidad_aux")
        lo_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lo_cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            lo_dts = m_db.ExecuteDataSet(lo_cmd)
            If lo_dts.Tables.Count = 1 Then
                If lo_dts.Tables(0).Rows.Count = 1 Then

                End If

            End If

        Catch lo_Exception As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + _
                              lo_Exception.Message)
        End Try
    End Sub
End Class
End Namespace
