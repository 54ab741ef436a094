' Maps one row of the ter_cargoContacto data to an object and wraps the stored procedures that
' read, insert, update, activate and list those rows, each run through an Enterprise Library
' Database built from the conexion connection string. An instance is either empty (first
' constructor, used before f_strInsertar) or loaded by id (second constructor), which fills the
' public a_ fields and copies them into private m_ snapshots. f_strActualizar compares the two
' sets so that only edited columns are sent, then resyncs the snapshot when exactly one row
' changes. Instance write methods return an empty string on success and an error text otherwise,
' while the shared list functions return a DataTable and rethrow failures with a prefixed message.
' Every write method accepts a DbTransaction (optional on the instance ones) so several saves can
' share one transaction.
Imports System.Data.Common
Imports System.Data.SqlClient

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Namespace capadatos.samm_datos
''' <summary>
''' Marked serializable so instances can be stored or passed between layers; the Database handle is
''' excluded and rebuilt on demand.
''' </summary>
<System.Serializable()> Public Class ter_cargoContacto
    'Datos originales
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Public values that callers edit; they keep these defaults when the loaded row has a NULL in
    ''' the matching column.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_cargoContacto As String = ""
    Public a_str_cargoContacto_codigo As String = ""


    'datos temporales 
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' Snapshot of the public values, taken at load and after a successful update; f_strActualizar
    ''' compares against it to decide which parameters to send.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_cargoContacto As String = ""
    Private m_str_cargoContacto_codigo As String = ""

    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    'para transacciones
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
    ''' Builds an unsaved record: a_int_id stays 0 until f_strInsertar reads the new id back.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        MyBase.New()
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with id p_id. If the procedure returns no row, no error is raised and every
    ''' field keeps its default, so a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)
        MyBase.New()
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lc_dtr_dataReader As SqlDataReader = Nothing

        Dim lc_dbc_comando As DbCommand
        lc_dbc_comando = m_db.GetSqlStringCommand("reg_ter_cargoContacto")
        lc_dbc_comando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(lc_dbc_comando, "@p_id", DbType.Int32, p_id)

        Try
            lc_dtr_dataReader = m_db.ExecuteReader(lc_dbc_comando)
            If lc_dtr_dataReader.Read Then
                ' A NULL column comes back as DBNull; comparing the type name skips it so the
                ' default value is kept instead of a failed conversion.
                If lc_dtr_dataReader("id").GetType.ToString <> "System.DBNull" Then
                    Me.a_int_id = lc_dtr_dataReader("id")
                    m_int_id = Me.a_int_id
                End If
                If lc_dtr_dataReader("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = lc_dtr_dataReader("uid")
                End If
                If lc_dtr_dataReader("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = lc_dtr_dataReader("eid")
                End If
                If lc_dtr_dataReader("active").GetType.ToString <> "System.DBNull" Then
                    Me.a_bol_active = lc_dtr_dataReader("active")
                    m_bol_active = Me.a_bol_active
                End If
                If lc_dtr_dataReader("cargoContacto").GetType.ToString <> "System.DBNull" Then
                    Me.a_str_cargoContacto = lc_dtr_dataReader("cargoContacto")
                    m_str_cargoContacto = Me.a_str_cargoContacto
                End If
                If lc_dtr_dataReader("cargoContacto_codigo").GetType.ToString <> "System.DBNull" Then
                    Me.a_str_cargoContacto_codigo = lc_dtr_dataReader("cargoContacto_codigo")
                    m_str_cargoContacto_codigo = Me.a_str_cargoContacto_codigo
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing; the Finally block checks IsClosed again, so
            ' it does not close it a second time.
            If Not lc_dtr_dataReader Is Nothing Then
                If Not lc_dtr_dataReader.IsClosed Then
                    lc_dtr_dataReader.Close()
                End If
            End If
            ' Only the message is carried over, prefixed with the class name, e.g.
            ' "ter_cargoContacto- New   : " followed by the database error text.
            Throw(New Exception(Me.GetType.Name + "- New   : " + ex.Message))
        Finally
            If Not lc_dtr_dataReader Is Nothing Then
                If Not lc_dtr_dataReader.IsClosed Then
                    lc_dtr_dataReader.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when exactly one row is updated, otherwise a count message or the
    ''' exception text; it never throws from the execution step.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lc_int_resultado As Integer
        Dim lc_str_resultado As String = ""

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim lc_dbc_comando As DbCommand
        lc_dbc_comando = m_db.GetSqlStringCommand("upd_ter_cargoContacto")
        lc_dbc_comando.CommandType = CommandType.StoredProcedure

        ' The id is always sent, so an instance that was never loaded or inserted targets id 0.
        m_db.AddInParameter(lc_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)

        ' Only fields whose public value differs from the snapshot taken at load or at the last
        ' update are sent. An omitted parameter leaves that column to the procedure's handling.
        ' The snapshot is refreshed after an update that affects exactly one row.
        If Me.a_bol_active <> m_bol_active Then
            m_db.AddInParameter(lc_dbc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If

        If Me.a_str_cargoContacto <> m_str_cargoContacto Then
            m_db.AddInParameter(lc_dbc_comando, "@p_cargoContacto", DbType.String, Me.a_str_cargoContacto)
        End If
        If Me.a_str_cargoContacto_codigo <> m_str_cargoContacto_codigo Then
            m_db.AddInParameter(lc_dbc_comando, "@p_cargoContacto_codigo", DbType.String, Me.a_str_cargoContacto_codigo)
        End If

        ' The modifying user is always sent, even when no field changed.
        m_db.AddInParameter(lc_dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                ' With a transaction the command runs on that transaction's connection, so the
                ' change commits or rolls back with the caller's other work.
                lc_int_resultado = m_db.ExecuteNonQuery(lc_dbc_comando, p_trn)
            Else
                lc_int_resultado = m_db.ExecuteNonQuery(lc_dbc_comando)
            End If
            ' Example: if no row matches the id, the result is "Registros actualizados: 0" and the
            ' snapshot is left unchanged, so a retry sends the same changed fields again.
            If Not lc_int_resultado = 1 Then
                lc_str_resultado = "Registros actualizados: " + CStr(lc_int_resultado)
            Else
                m_bol_active = Me.a_bol_active
                m_str_cargoContacto = Me.a_str_cargoContacto
                m_str_cargoContacto_codigo = Me.a_str_cargoContacto_codigo
            End If
        Catch ex As Exception
            ' Database errors are turned into the returned text rather than rethrown, so callers
            ' must check for a non-empty result.
            lc_str_resultado = ex.Message
        End Try
        Return lc_str_resultado
    End Function

    ''' <summary>
    ''' Sends every value except active regardless of the snapshot, and reads the new id from the
    ''' first row the procedure returns; an empty result means success.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' m_db is not serialized, so an instance restored from serialization arrives here with
        ' Nothing. This method, f_strActualizar, f_strActivar and f_dtt_contactos rebuild it.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim lc_dtr_dataReader As SqlDataReader = Nothing

        Dim lc_dbc_comando As DbCommand
        lc_dbc_comando = m_db.GetSqlStringCommand("ins_ter_cargoContacto")
        Dim lc_str_resultado As String = ""

        ' uid and eid are stored before execution, so they stay set on the object even if the
        ' insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        lc_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(lc_dbc_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(lc_dbc_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(lc_dbc_comando, "@p_cargoContacto", DbType.String, Me.a_str_cargoContacto)
        m_db.AddInParameter(lc_dbc_comando, "@p_cargoContacto_codigo", DbType.String, Me.a_str_cargoContacto_codigo)
        m_db.AddInParameter(lc_dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(lc_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                lc_dtr_dataReader = m_db.ExecuteReader(lc_dbc_comando, p_trn)
            Else
                lc_dtr_dataReader = m_db.ExecuteReader(lc_dbc_comando)
            End If
            If lc_dtr_dataReader.Read Then
                ' If the returned id is NULL this conversion throws, and the Catch turns it into
                ' the returned message.
                Me.a_int_id = lc_dtr_dataReader("id")
            Else
                ' The procedure ran but returned no row, so no id was obtained and a_int_id keeps
                ' its previous value.
                lc_str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            lc_str_resultado = ex.Message
        Finally

            If Not lc_dtr_dataReader Is Nothing Then
                If Not lc_dtr_dataReader.IsClosed Then
                    lc_dtr_dataReader.Close()
                End If
            End If


        End Try

        Return lc_str_resultado
    End Function

    ''' <summary>
    ''' Sends the current a_bol_active to the activation procedure without checking the snapshot;
    ''' m_bol_active is not refreshed here, so a later f_strActualizar still sees active as changed
    ''' against the older snapshot.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lc_int_resultado As Integer
        Dim lc_str_resultado As String = ""

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim lc_dbc_comando As DbCommand
        lc_dbc_comando = m_db.GetSqlStringCommand("act_ter_cargoContacto")
        lc_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(lc_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(lc_dbc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(lc_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing Then
                lc_int_resultado = m_db.ExecuteNonQuery(lc_dbc_comando)
            Else
                lc_int_resultado = m_db.ExecuteNonQuery(lc_dbc_comando, p_trn)
            End If
            ' Any count other than one, including zero for an unknown id, is reported as text; one
            ' affected row yields an empty string.
            If lc_int_resultado <> 1 Then
                lc_str_resultado = "Registros inactivados: " + CStr(lc_int_resultado)
            Else
            End If
        Catch ex As Exception
            lc_str_resultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return lc_str_resultado
    End Function

    ''' <summary>
    ''' Shared variant for callers that only have the id and the flag as strings; it builds its own
    ''' Database, so no instance is needed.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, p_int_idUsuario As Int32, ByVal p_trn As DbTransaction) As String
        Dim lc_int_resultado As Integer
        Dim lc_str_resultado As String = ""

        Dim m_db As Database 'para transacciones
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim lc_dbc_comando As DbCommand
        lc_dbc_comando = m_db.GetSqlStringCommand("act_ter_cargoContacto")
        lc_dbc_comando.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try, so a non-numeric id raises an exception to the caller instead
        ' of returning a message.
        m_db.AddInParameter(lc_dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" deactivates: "0" gives False, while "1", "", or "false" all
        ' give True.
        m_db.AddInParameter(lc_dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(lc_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn Is Nothing Then
                lc_int_resultado = m_db.ExecuteNonQuery(lc_dbc_comando)
            Else
                lc_int_resultado = m_db.ExecuteNonQuery(lc_dbc_comando, p_trn)
            End If
            If lc_int_resultado <> 1 Then
                lc_str_resultado = "Registros inactivados: " + CStr(lc_int_resultado)
            Else
            End If
        Catch ex As Exception
            lc_str_resultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return lc_str_resultado
    End Function


    Public Shared Function f_dttter_cargoContactos(ByVal p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        Dim lc_dst_datos As New DataSet
        Dim lc_dbc_comando As DbCommand
        Dim m_db As Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            lc_dbc_comando = m_db.GetSqlStringCommand("sel_ter_cargoContactos")
        Else
            lc_dbc_comando = m_db.GetSqlStringCommand("sel_ter_cargoContactos_m")
            m_db.AddInParameter(lc_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        lc_dbc_comando.CommandType = CommandType.StoredProcedure
        ' Empty filter, order or field strings add no parameter, leaving the procedure to apply
        ' its own handling for the missing arguments.
        If Not p_str_filtro = "" Then
            m_db.AddInParameter(lc_dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If Not p_str_orden = "" Then
            m_db.AddInParameter(lc_dbc_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If Not p_str_campos = "" Then
            m_db.AddInParameter(lc_dbc_comando, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            lc_dst_datos = m_db.ExecuteDataSet(lc_dbc_comando)
            ' The table is renamed so callers and bindings can find it by a fixed name whatever
            ' the procedure returns.
            lc_dst_datos.Tables(0).TableName = "ter_cargoContacto"
            Return lc_dst_datos.Tables(0)
        Catch ex As Exception
            ' Any failure, including a procedure that returns no table, is rethrown with the
            ' function name prefixed to the message.
            Throw (New Exception("f_dttter_cargoContactos : " + ex.Message))
        End Try

    End Function
    ''' <summary>
    ''' Same eid switch as f_dttter_cargoContactos but without filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListater_cargoContactos(p_str_eid As String) As DataTable
        Dim lc_dst_datos As New DataSet
        Dim lc_dbc_comando As DbCommand
        Dim m_db As Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            lc_dbc_comando = m_db.GetSqlStringCommand("lis_ter_cargoContactos")
        Else
            lc_dbc_comando = m_db.GetSqlStringCommand("lis_ter_cargoContactos_m")
            m_db.AddInParameter(lc_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        lc_dbc_comando.CommandType = CommandType.StoredProcedure


        Try
            lc_dst_datos = m_db.ExecuteDataSet(lc_dbc_comando)
            lc_dst_datos.Tables(0).TableName = "ter_cargoContacto"
            Return lc_dst_datos.Tables(0)
        Catch ex As Exception
            Throw (New Exception(" - f_dttListater_cargoContactos : " + ex.Message))
        End Try

    End Function
    ''' <summary>
    ''' Uses m_db without rebuilding it, so on an instance restored from serialization one of the
    ''' rebuilding methods must run first.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim lc_dst_datos As New DataSet
        Dim lc_dbc_comando As DbCommand
        lc_dbc_comando = m_db.GetSqlStringCommand("reg_ter_cargoContacto_aux")
        lc_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lc_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)

        Try
            lc_dst_datos = m_db.ExecuteDataSet(lc_dbc_comando)
            If lc_dst_datos.Tables.Count = 1 AndAlso lc_dst_datos.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            ' Failures are rethrown with the class and method name prefixed to the message.
            Throw (New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message))
        End Try

    End Sub
    ''' <summary>
    ''' Lists the contacts linked to this record through a_int_id, scoped by eid when one is given;
    ''' with a_int_id still 0 the procedure is queried for id 0.
    ''' </summary>
    Public Function f_dtt_contactos(p_str_eid As String) As DataTable
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim lc_dst_datos As New DataSet
        Dim lc_dbc_comando As DbCommand
        If p_str_eid = "" Then
            lc_dbc_comando = m_db.GetSqlStringCommand("sel_ter_contactosXcargoContacto")
        Else
            lc_dbc_comando = m_db.GetSqlStringCommand("sel_ter_contactosXcargoContacto_m")
            m_db.AddInParameter(lc_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        lc_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lc_dbc_comando, "@p_id_cargoContacto", DbType.Int32, Me.a_int_id)

        Try
            lc_dst_datos = m_db.ExecuteDataSet(lc_dbc_comando)
            ' The result is named "ter_cargoContacto" here too, the same name the list functions
            ' use, so code that looks tables up by name sees the same key for both.
            lc_dst_datos.Tables(0).TableName = "ter_cargoContacto"
            Return lc_dst_datos.Tables(0)
        Catch ex As Exception
            Throw (New Exception(Me.GetType.Name + " - f_dttcontacto : " + ex.Message))
        End Try

    End Function


End Class
End Namespace
