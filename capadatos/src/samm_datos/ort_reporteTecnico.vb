' Reads and writes technical report records and their related lists through stored procedures,
' using the Enterprise Library Database built from the connection string that conexion supplies.
' An instance is loaded by id into pairs of public a_ fields and private m_ snapshot fields.
' Callers edit the a_ fields, and f_strActualizar sends only the ones that now differ from their
' snapshot. f_strInsertar creates a record and stores the new id in a_int_id, and the child query
' methods then use that id as the parent key. Shared methods list, validate and toggle records
' without an instance. Insert, update and activation return an empty string or an error text, the
' _aux, _falla and _ot methods return a v_count value or an error text, and the read methods throw
' a new Exception that prefixes a method name to the original message.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports capadatos.samm_seguridad
Imports capadatos.tde
Imports capadatos.tde.tde_fm
Imports capadatos.tde.tde_workFlow
Imports capadatos.samm_datos.ort
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


Namespace capadatos.samm_datos
''' <summary>
''' Serializable, so a stored and restored instance keeps its a_ values, its m_ snapshots, uid, eid
''' and user id. The pairs travel together, so the change detection in f_strActualizar still works
''' after a round trip.
''' </summary>
<Serializable()> _
Public Class ort_reporteTecnico
    ''' <summary>
    ''' a_int_id is the record key used by f_strActualizar, f_strActivar, f_str_enlazarAuxiliares
    ''' and every child query. It stays 0 until the loading constructor reads a row or f_strInsertar
    ''' receives the new id.
    ''' </summary>
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Public a_ fields are the values callers edit. Each one below, apart from the _aux display
    ''' strings, has a private m_ twin that f_strActualizar compares it against before deciding
    ''' whether to send it.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_reporteTecnico As String = ""
    Public a_str_reporteTecnico_codigo As String = ""
    Public a_str_numero As String = ""
    Public a_str_trabajos As String = ""
    Public a_str_recomendaciones As String = ""
    Public a_str_compromisos As String = ""
    Public a_int_id_gasto As Integer = 0
    ''' <summary>
    ''' The three _aux strings are filled only by f_str_enlazarAuxiliares. No insert or update here
    ''' sends them.
    ''' </summary>
    Public a_str_gasto_aux As String = ""
    Public a_int_id_canalAtencion As Integer = 0
    Public a_str_canalAtencion_aux As String = ""
    Public a_str_diagnostico As String = ""
    Public a_int_id_documento_gasto As Integer = 0
    Public a_str_documento_gasto_aux As String = ""
    Public a_str_trabajos_enriquecido As String = ""
    Public a_str_recomendaciones_enriquecido As String = ""
    Public a_str_compromisos_enriquecido As String = ""
    Public a_str_diagnostico_enriquecido As String = ""
    ''' <summary>
    ''' The loading constructor sets each snapshot together with its a_ field, so right after
    ''' loading every pair is equal and an immediate f_strActualizar sends only the id and the user.
    ''' On an instance built with the one-argument constructor the snapshots keep these declared
    ''' defaults, so f_strActualizar sends every a_ field that was changed from its default.
    ''' </summary>
    Dim m_int_id As Integer = 0
    Dim m_bol_active As Boolean = True
    Dim m_str_reporteTecnico As String = ""
    Dim m_str_reporteTecnico_codigo As String = ""
    Dim m_str_numero As String = ""
    Dim m_str_trabajos As String = ""
    Dim m_str_recomendaciones As String = ""
    Dim m_str_compromisos As String = ""
    Dim m_int_id_gasto As Integer = 0
    Dim m_str_gasto_aux As String = ""
    Dim m_int_id_canalAtencion As Integer = 0
    Dim m_str_canalAtencion_aux As String = ""
    Dim m_str_diagnostico As String = ""
    Dim m_int_id_documento_gasto As Integer = 0
    Dim m_str_documento_gasto_aux As String = ""
    Dim m_str_trabajos_enriquecido As String = ""
    Dim m_str_recomendaciones_enriquecido As String = ""
    Dim m_str_compromisos_enriquecido As String = ""
    Dim m_str_diagnostico_enriquecido As String = ""
    ''' <summary>
    ''' Set from the loaded row or from the arguments of f_strInsertar, and exposed only through
    ''' f_str_getUid and f_str_getEid. f_strActualizar does not send them.
    ''' </summary>
    Dim m_str_uid As String = ""
    Dim m_str_eid As String = ""
    ''' <summary>
    ''' Given to both constructors. f_strActualizar and f_strActivar send it as the modifying user,
    ''' and f_strInsertar sends it as both creator and modifier.
    ''' </summary>
    Dim m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so a deserialized instance has no Database. f_strInsertar, f_strActualizar,
    ''' f_strActivar, the aux methods and the list methods recreate it when it is missing; the
    ''' _falla and _ot methods use m_db as it is.
    ''' </summary>
    <NonSerialized()>
    Dim m_db As Database

    ''' <summary>
    ''' funcion que devuelve la bandeja de servicios del cliente que están en proceso de ejecución.
    ''' </summary>
    ''' <param name="p_int_idUsuario">Id usuario</param>
    ''' <param name="p_str_eid">Llave compuesta.</param>
    ''' <returns>datatable</returns>
    Public Shared Function f_dtt_serviciosCliente(ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As DataTable
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        Dim lcla_conexión As New conexion
        ' Builds its own Database on every call, independent of any instance, so no report has to
        ' be loaded first.
        Dim lo_database As Database = conexion.CrearBaseDatos(lcla_conexión.f_str_cadenaConexion)
        lcmd_Comando = lo_database.GetSqlStringCommand("mob_serviciosCliente")
        lo_database.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        ' Parameters are matched by name for a stored procedure, so setting CommandType between
        ' the two AddInParameter calls does not change what is sent.
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        lo_database.AddInParameter(lcmd_Comando, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
        Try
            ldts_Datos = lo_database.ExecuteDataSet(lcmd_Comando)
            ' Only the first result set is returned. If the procedure returns none, Tables(0)
            ' throws and the catch wraps the message.
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            Throw New Exception("f_dtt_bandejaServicios : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Función que realiza la validación de los trabajos reportados por los técnicos en relación a fecha, ots y número de técnicos.
    ''' </summary>
    ''' <param name="p_str_idsOts">Ids ots.</param>
    ''' <param name="p_str_idsUsuarios">Ids usuarios.</param>
    ''' <param name="p_dat_fecha">Fecha.</param>
    ''' <returns>string</returns>
    Public Shared Function f_str_validarReporteTecnico(ByVal p_str_idsOts As String, ByVal p_str_idsUsuarios As String, ByVal p_dat_fecha As DateTime, ByVal p_str_eid As String) As String
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        Dim lcla_conexión As New conexion
        Dim lo_database As Database = conexion.CrearBaseDatos(lcla_conexión.f_str_cadenaConexion)
        ' The ot ids and user ids arrive as single strings and are passed on unparsed, so their
        ' format is whatever val_ReporteTecnico expects.
        lcmd_Comando = lo_database.GetSqlStringCommand("val_ReporteTecnico")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        lo_database.AddInParameter(lcmd_Comando, "@p_ids_ots", DbType.String, p_str_idsOts)
        lo_database.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        lo_database.AddInParameter(lcmd_Comando, "@p_ids_usuarios", DbType.String, p_str_idsUsuarios)
        lo_database.AddInParameter(lcmd_Comando, "@p_fecha", DbType.Date, p_dat_fecha)

        Try
            ldts_Datos = lo_database.ExecuteDataSet(lcmd_Comando)
            ' A procedure that returns no result set yields an empty string rather than an
            ' exception.
            If ldts_Datos.Tables.Count = 0 Then
                Return String.Empty
            End If

            ' The first cell of the first row is converted to String by late binding. If that
            ' table has no rows, Rows(0) throws, and a NULL cell fails the conversion; in both
            ' cases the catch rethrows with this method's name.
            Return ldts_Datos.Tables(0).Rows(0)(0)
        Catch e As Exception
            Throw New Exception("f_str_validarReporteTecnico : " & e.Message)
        End Try
    End Function
    ''' <summary>
    ''' uid, eid and the user id have no public field, so these getters are the only read access to
    ''' them.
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
    ''' Builds an empty instance for inserting. The Database is created now, and every a_ and m_
    ''' field keeps its declared default, with id 0.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the record with id p_id. When no row comes back nothing is copied, and the instance
    ''' behaves like a new one with a_int_id 0 and no error raised. A failure closes the reader and
    ''' throws with the type name prefixed.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ldr_Lector As SqlDataReader = Nothing
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("reg_ort_reporteTecnico")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, p_id)
        Try
            ldr_Lector = m_db.ExecuteReader(lcmd_Comando)
            ' Only the first row is read, and any further rows are ignored.
            If ldr_Lector.Read Then
                ' A NULL column comes back as DBNull and is detected by its runtime type name. The
                ' field then keeps its declared default (0, True or "") instead of failing the
                ' conversion. Each non-null value goes into both the a_ field and its m_ snapshot,
                ' and this equality is what lets f_strActualizar detect later edits.
                If ldr_Lector("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = ldr_Lector("id")
                    m_int_id = a_int_id
                End If
                ' uid and eid have no public twin, so they are stored only in the private fields
                ' read by the getters.
                If ldr_Lector("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = ldr_Lector("uid")
                End If
                If ldr_Lector("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = ldr_Lector("eid")
                End If
                If ldr_Lector("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = ldr_Lector("active")
                    m_bol_active = a_bol_active
                End If
                If ldr_Lector("reporteTecnico").GetType().ToString() <> "System.DBNull" Then
                    a_str_reporteTecnico = ldr_Lector("reporteTecnico")
                    m_str_reporteTecnico = a_str_reporteTecnico
                End If
                If ldr_Lector("reporteTecnico_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_reporteTecnico_codigo = ldr_Lector("reporteTecnico_codigo")
                    m_str_reporteTecnico_codigo = a_str_reporteTecnico_codigo
                End If
                If ldr_Lector("numero").GetType().ToString() <> "System.DBNull" Then
                    a_str_numero = ldr_Lector("numero")
                    m_str_numero = a_str_numero
                End If
                If ldr_Lector("trabajos").GetType().ToString() <> "System.DBNull" Then
                    a_str_trabajos = ldr_Lector("trabajos")
                    m_str_trabajos = a_str_trabajos
                End If
                If ldr_Lector("recomendaciones").GetType().ToString() <> "System.DBNull" Then
                    a_str_recomendaciones = ldr_Lector("recomendaciones")
                    m_str_recomendaciones = a_str_recomendaciones
                End If
                If ldr_Lector("compromisos").GetType().ToString() <> "System.DBNull" Then
                    a_str_compromisos = ldr_Lector("compromisos")
                    m_str_compromisos = a_str_compromisos
                End If
                If ldr_Lector("id_gasto").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_gasto = ldr_Lector("id_gasto")
                    m_int_id_gasto = a_int_id_gasto
                End If
                If ldr_Lector("id_canalAtencion").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_canalAtencion = ldr_Lector("id_canalAtencion")
                    m_int_id_canalAtencion = a_int_id_canalAtencion
                End If
                If ldr_Lector("diagnostico").GetType().ToString() <> "System.DBNull" Then
                    a_str_diagnostico = ldr_Lector("diagnostico")
                    m_str_diagnostico = a_str_diagnostico
                End If
                If ldr_Lector("id_documento.gasto").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento_gasto = ldr_Lector("id_documento.gasto")
                    m_int_id_documento_gasto = a_int_id_documento_gasto
                End If
                If ldr_Lector("trabajos_enriquecido").GetType().ToString() <> "System.DBNull" Then
                    a_str_trabajos_enriquecido = ldr_Lector("trabajos_enriquecido")
                    m_str_trabajos_enriquecido = a_str_trabajos_enriquecido
                End If
                If ldr_Lector("recomendaciones_enriquecido").GetType().ToString() <> "System.DBNull" Then
                    a_str_recomendaciones_enriquecido = ldr_Lector("recomendaciones_enriquecido")
                    m_str_recomendaciones_enriquecido = a_str_recomendaciones_enriquecido
                End If
                If ldr_Lector("compromisos_enriquecido").GetType().ToString() <> "System.DBNull" Then
                    a_str_compromisos_enriquecido = ldr_Lector("compromisos_enriquecido")
                    m_str_compromisos_enriquecido = a_str_compromisos_enriquecido
                End If
                If ldr_Lector("diagnostico_enriquecido").GetType().ToString() <> "System.DBNull" Then
                    a_str_diagnostico_enriquecido = ldr_Lector("diagnostico_enriquecido")
                    m_str_diagnostico_enriquecido = a_str_diagnostico_enriquecido
                End If


            End If
        Catch e As Exception
            ' The reader is closed before rethrowing, and Finally checks it again. The IsClosed
            ' test lets both paths run without calling Close a second time.
            If ldr_Lector IsNot Nothing Then
                If Not ldr_Lector.IsClosed Then ldr_Lector.Close()
            End If
            Throw New Exception(Me.GetType().Name() & "- New   : " & e.Message)
        Finally
            If ldr_Lector IsNot Nothing Then
                If Not ldr_Lector.IsClosed Then ldr_Lector.Close()
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            ' Recreates the Database when the instance was restored without one.
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim lint_filasAfectadas As Integer
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("upd_ort_reporteTecnico")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, a_int_id)
        ' Only the final value is compared. Changing a_bol_active from True to False and back to
        ' True before the call sends no @p_active.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(lcmd_Comando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_reporteTecnico <> m_str_reporteTecnico Then m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico", DbType.String, a_str_reporteTecnico)
        If a_str_reporteTecnico_codigo <> m_str_reporteTecnico_codigo Then m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_codigo", DbType.String, a_str_reporteTecnico_codigo)
        If a_str_numero <> m_str_numero Then m_db.AddInParameter(lcmd_Comando, "@p_numero", DbType.String, a_str_numero)
        If a_str_trabajos <> m_str_trabajos Then m_db.AddInParameter(lcmd_Comando, "@p_trabajos", DbType.String, a_str_trabajos)
        If a_str_recomendaciones <> m_str_recomendaciones Then m_db.AddInParameter(lcmd_Comando, "@p_recomendaciones", DbType.String, a_str_recomendaciones)
        If a_str_compromisos <> m_str_compromisos Then m_db.AddInParameter(lcmd_Comando, "@p_compromisos", DbType.String, a_str_compromisos)
        If a_int_id_gasto <> m_int_id_gasto Then m_db.AddInParameter(lcmd_Comando, "@p_id_gasto", DbType.Int32, a_int_id_gasto)
        If a_int_id_canalAtencion <> m_int_id_canalAtencion Then m_db.AddInParameter(lcmd_Comando, "@p_id_canalAtencion", DbType.Int32, a_int_id_canalAtencion)
        If a_str_diagnostico <> m_str_diagnostico Then m_db.AddInParameter(lcmd_Comando, "@p_diagnostico", DbType.String, a_str_diagnostico)
        If a_int_id_documento_gasto <> m_int_id_documento_gasto Then m_db.AddInParameter(lcmd_Comando, "@p_id_documento_gasto", DbType.Int32, a_int_id_documento_gasto)
        If a_str_trabajos_enriquecido <> m_str_trabajos_enriquecido Then m_db.AddInParameter(lcmd_Comando, "@p_trabajos_enriquecido", DbType.String, a_str_trabajos_enriquecido)
        If a_str_recomendaciones_enriquecido <> m_str_recomendaciones_enriquecido Then m_db.AddInParameter(lcmd_Comando, "@p_recomendaciones_enriquecido", DbType.String, a_str_recomendaciones_enriquecido)
        If a_str_compromisos_enriquecido <> m_str_compromisos_enriquecido Then m_db.AddInParameter(lcmd_Comando, "@p_compromisos_enriquecido", DbType.String, a_str_compromisos_enriquecido)
        If a_str_diagnostico_enriquecido <> m_str_diagnostico_enriquecido Then m_db.AddInParameter(lcmd_Comando, "@p_diagnostico_enriquecido", DbType.String, a_str_diagnostico_enriquecido)
        ' The modifying user is sent even when no field changed, so the call still reaches the
        ' procedure with just the id and the user.
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs on that transaction and the caller decides
            ' commit or rollback. Without one, the Database opens and closes its own connection
            ' for the call.
            If p_trn IsNot Nothing Then
                lint_filasAfectadas = m_db.ExecuteNonQuery(lcmd_Comando, p_trn)
            Else
                lint_filasAfectadas = m_db.ExecuteNonQuery(lcmd_Comando)
            End If
        Catch ex As Exception
            ' The error is returned bare, without the type or method prefix that f_strActivar
            ' adds.
            lstr_Error = ex.Message
        End Try
        Return lstr_Error
    End Function
    ''' <summary>
    ''' Inserts a new record from every a_ field, whether or not it changed, and stores the returned
    ''' id in a_int_id. The uid and eid are kept before the call, so the getters return them even if
    ''' the insert fails. Returns "" on success, "No se insertó el registro" when no row comes back,
    ''' or the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldr_Lector As SqlDataReader = Nothing
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_ort_reporteTecnico")
        Dim lstr_Error As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        ' uid and eid come from the arguments, not from values loaded earlier, so an instance
        ' loaded by id and inserted again is saved under the new pair.
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico", DbType.String, a_str_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_codigo", DbType.String, a_str_reporteTecnico_codigo)
        m_db.AddInParameter(lcmd_Comando, "@p_numero", DbType.String, a_str_numero)
        m_db.AddInParameter(lcmd_Comando, "@p_trabajos", DbType.String, a_str_trabajos)
        m_db.AddInParameter(lcmd_Comando, "@p_recomendaciones", DbType.String, a_str_recomendaciones)
        m_db.AddInParameter(lcmd_Comando, "@p_compromisos", DbType.String, a_str_compromisos)
        m_db.AddInParameter(lcmd_Comando, "@p_id_gasto", DbType.Int32, a_int_id_gasto)
        m_db.AddInParameter(lcmd_Comando, "@p_id_canalAtencion", DbType.Int32, a_int_id_canalAtencion)
        m_db.AddInParameter(lcmd_Comando, "@p_diagnostico", DbType.String, a_str_diagnostico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_documento_gasto", DbType.Int32, a_int_id_documento_gasto)
        m_db.AddInParameter(lcmd_Comando, "@p_trabajos_enriquecido", DbType.String, a_str_trabajos_enriquecido)
        m_db.AddInParameter(lcmd_Comando, "@p_recomendaciones_enriquecido", DbType.String, a_str_recomendaciones_enriquecido)
        m_db.AddInParameter(lcmd_Comando, "@p_compromisos_enriquecido", DbType.String, a_str_compromisos_enriquecido)
        m_db.AddInParameter(lcmd_Comando, "@p_diagnostico_enriquecido", DbType.String, a_str_diagnostico_enriquecido)
        ' The same stored user id fills both the creator and the modifier parameter.
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ldr_Lector = m_db.ExecuteReader(lcmd_Comando, p_trn)
            Else
                ldr_Lector = m_db.ExecuteReader(lcmd_Comando)
            End If
            ' The new id is read from the first returned row. The m_ snapshots are not updated, so
            ' a following f_strActualizar on this instance sends every a_ field that differs from
            ' its declared default.
            If ldr_Lector.Read Then
                a_int_id = ldr_Lector("id")
            Else
                lstr_Error = "No se insertó el registro"
            End If
        Catch ex As Exception
            lstr_Error = ex.Message
        Finally
            ' Finally closes the reader on success, on a missing row and on an exception alike.
            If ldr_Lector IsNot Nothing Then
                If Not ldr_Lector.IsClosed Then ldr_Lector.Close()
            End If
        End Try
        Return lstr_Error
    End Function

    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim lint_filasAfectadas As Integer
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("act_ort_reporteTecnico")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(lcmd_Comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                lint_filasAfectadas = m_db.ExecuteNonQuery(lcmd_Comando, p_trn)
            Else
                lint_filasAfectadas = m_db.ExecuteNonQuery(lcmd_Comando)
            End If
        Catch ex As Exception
            ' The prefix carries the runtime type name and this method's name, unlike the bare
            ' message from f_strActualizar and f_strInsertar.
            lstr_Error = Me.GetType().Name() & " - f_strActivar : " & ex.Message
        End Try
        Return lstr_Error
    End Function

    ''' <summary>
    ''' Función que realiza la activación o desactivación de un reporte técnico.
    ''' </summary>
    ''' <param name="p_int_id">ID reporte técnico</param>
    ''' <param name="p_bol_active">Reporte activo/inactivo</param>
    ''' <param name="p_int_idUsuario">ID usuario que modifica el reporte</param>
    ''' <returns></returns>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As DbTransaction) As String

        Dim lint_filasAfectadas As Integer
        Dim lstr_Error As String = ""
        Dim lcla_conexion As New conexion
        ' Like the other shared methods, it builds its own Database. When a transaction is given,
        ' the command runs on that transaction.
        Dim lo_database As Database = conexion.CrearBaseDatos(lcla_conexion.f_str_cadenaConexion)
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = lo_database.GetSqlStringCommand("act_ort_reporteTecnico")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        ' The string id is converted before the Try, so a non-numeric value such as "abc" throws
        ' to the caller instead of coming back as a message.
        lo_database.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" means inactive. "1", "", "false" or any other text all send
        ' True.
        lo_database.AddInParameter(lcmd_Comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        lo_database.AddInParameter(lcmd_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            ' p_trn has to be passed but may be Nothing, in which case the command runs outside
            ' any transaction.
            If p_trn IsNot Nothing Then
                lint_filasAfectadas = lo_database.ExecuteNonQuery(lcmd_Comando, p_trn)
            Else
                lint_filasAfectadas = lo_database.ExecuteNonQuery(lcmd_Comando)
            End If
        Catch ex As Exception
            ' The prefix has the method name but not the type name.
            lstr_Error = " - f_strActivarXID : " & ex.Message
        End Try
        Return lstr_Error
    End Function
    Public Shared Function f_dttort_reporteTecnicos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        Dim lcla_conexión As New conexion
        Dim lo_database As Database = conexion.CrearBaseDatos(lcla_conexión.f_str_cadenaConexion)
        If p_str_eid = "" Then
            lcmd_Comando = lo_database.GetSqlStringCommand("sel_ort_reporteTecnicos")
        Else
            lcmd_Comando = lo_database.GetSqlStringCommand("sel_ort_reporteTecnicos_m")
            lo_database.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        ' These texts are passed through unchanged, and how they are applied is decided by the
        ' procedure.
        If p_str_filtro <> "" Then
            lo_database.AddInParameter(lcmd_Comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            lo_database.AddInParameter(lcmd_Comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            lo_database.AddInParameter(lcmd_Comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ldts_Datos = lo_database.ExecuteDataSet(lcmd_Comando)
            ' If the procedure returns no result set, Tables(0) throws and the catch rethrows with
            ' the method name.
            ldts_Datos.Tables(0).TableName = "ort_reporteTecnico"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            Throw New Exception("f_dttort_reporteTecnicos : " & e.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same eid switch as f_dttort_reporteTecnicos, without filter, order or field parameters. The
    ''' result table is likewise renamed "ort_reporteTecnico".
    ''' </summary>
    Public Shared Function f_dttListaort_reporteTecnicos(ByVal p_str_eid As String) As DataTable
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        Dim lcla_conexión As New conexion
        Dim lo_database As Database = conexion.CrearBaseDatos(lcla_conexión.f_str_cadenaConexion)
        If p_str_eid = "" Then
            lcmd_Comando = lo_database.GetSqlStringCommand("lis_ort_reporteTecnicos")
        Else
            lcmd_Comando = lo_database.GetSqlStringCommand("lis_ort_reporteTecnicos_m")
            lo_database.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        Try
            ldts_Datos = lo_database.ExecuteDataSet(lcmd_Comando)
            ldts_Datos.Tables(0).TableName = "ort_reporteTecnico"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            Throw New Exception(" - f_dttListaort_reporteTecnicos : " & e.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the three _aux display strings for a_int_id. Values are copied only when the procedure
    ''' returns exactly one table with exactly one row; any other shape leaves the previous values
    ''' untouched without an error. A NULL in gasto, canalAtencion or documento_gasto cannot convert
    ''' to String and is rethrown with the type name prefix.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand

        lcmd_Comando = m_db.GetSqlStringCommand("reg_ort_reporteTecnico_aux")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        ' a_int_id must already be set by loading or inserting. On a fresh instance it is 0.
        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, a_int_id)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            If ldts_Datos.Tables.Count = 1 AndAlso ldts_Datos.Tables(0).Rows.Count = 1 Then
                a_str_gasto_aux = ldts_Datos.Tables(0).Rows(0)("gasto")
                a_str_canalAtencion_aux = ldts_Datos.Tables(0).Rows(0)("canalAtencion")
                a_str_documento_gasto_aux = ldts_Datos.Tables(0).Rows(0)("documento_gasto")
            End If
        Catch e As Exception
            Throw New Exception(Me.GetType().Name() & " - f_str_enlazarAuxiliares : " & e.Message)
        End Try
    End Sub
    Public Function f_dtt_pendienteDocumentos(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand

        If p_str_eid = "" Then
            lcmd_Comando = m_db.GetSqlStringCommand("sel_doc_pendienteDocumentosXreporteTecnico")
        Else
            lcmd_Comando = m_db.GetSqlStringCommand("sel_doc_pendienteDocumentosXreporteTecnico_m")
            m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        ' The parent key is a_int_id, so a report that was neither loaded nor inserted is queried
        ' with 0.
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ldts_Datos.Tables(0).TableName = "ort_reporteTecnico"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            Throw New Exception(Me.GetType().Name() & " - f_dttpendienteDocumento : " & e.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as f_dtt_pendienteDocumentos: the eid picks the procedure, a_int_id is the
    ''' parent key, and the first table is renamed "ort_reporteTecnico".
    ''' </summary>
    Public Function f_dtt_trazabilidades(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        If p_str_eid = "" Then
            lcmd_Comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXreporteTecnico")
        Else
            lcmd_Comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXreporteTecnico_m")
            m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ldts_Datos.Tables(0).TableName = "ort_reporteTecnico"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            Throw New Exception(Me.GetType().Name() & " - f_dtttrazabilidad : " & e.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, over the comment rows linked to this report through a_int_id.
    ''' </summary>
    Public Function f_dtt_documentoComentarios(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        If p_str_eid = "" Then
            lcmd_Comando = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXreporteTecnico")
        Else
            lcmd_Comando = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXreporteTecnico_m")
            m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ldts_Datos.Tables(0).TableName = "ort_reporteTecnico"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            Throw New Exception(Me.GetType().Name() & " - f_dttdocumentoComentario : " & e.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, over the programaciones linked to this report through a_int_id.
    ''' </summary>
    Public Function f_dtt_programaciones(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        If p_str_eid = "" Then
            lcmd_Comando = m_db.GetSqlStringCommand("sel_ort_programacionesXreporteTecnico")
        Else
            lcmd_Comando = m_db.GetSqlStringCommand("sel_ort_programacionesXreporteTecnico_m")
            m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ldts_Datos.Tables(0).TableName = "ort_reporteTecnico"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            Throw New Exception(Me.GetType().Name() & " - f_dttprogramacion : " & e.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, over the falla rows linked to this report through a_int_id. The insert and
    ''' update helpers for those rows are further down.
    ''' </summary>
    Public Function f_dtt_reporteTecnico_fallas(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        If p_str_eid = "" Then
            lcmd_Comando = m_db.GetSqlStringCommand("sel_ort_reporteTecnico_fallasXreporteTecnico")
        Else
            lcmd_Comando = m_db.GetSqlStringCommand("sel_ort_reporteTecnico_fallasXreporteTecnico_m")
            m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ldts_Datos.Tables(0).TableName = "ort_reporteTecnico"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            Throw New Exception(Me.GetType().Name() & " - f_dttreporteTecnico_falla : " & e.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, over equipment attributes linked to this report through a_int_id.
    ''' </summary>
    Public Function f_dtt_equipoAtributos(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        If p_str_eid = "" Then
            lcmd_Comando = m_db.GetSqlStringCommand("sel_equ_equipoAtributosXreporteTecnico")
        Else
            lcmd_Comando = m_db.GetSqlStringCommand("sel_equ_equipoAtributosXreporteTecnico_m")
            m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ldts_Datos.Tables(0).TableName = "ort_reporteTecnico"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            Throw New Exception(Me.GetType().Name() & " - f_dttequipoAtributo : " & e.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern, over the ot rows linked to this report through a_int_id.
    ''' f_strInsertar_ort_reporteTecnico_ot and f_strActualizar_ort_reporteTecnico_ot write them.
    ''' </summary>
    Public Function f_dtt_reporteTecnico_otes(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        If p_str_eid = "" Then
            lcmd_Comando = m_db.GetSqlStringCommand("sel_ort_reporteTecnico_otesXreporteTecnico")
        Else
            lcmd_Comando = m_db.GetSqlStringCommand("sel_ort_reporteTecnico_otesXreporteTecnico_m")
            m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ldts_Datos.Tables(0).TableName = "ort_reporteTecnico"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            Throw New Exception(Me.GetType().Name() & " - f_dttreporteTecnico_ot : " & e.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calls ins_ort_reporteTecnico_aux with the five given strings. No a_ or m_ field is read or
    ''' changed, and only the Database comes from the instance, recreated here if missing.
    ''' </summary>
    Public Function f_strActualizar_ort_reporteTecnico_aux(ByVal p_str_uid As String, ByVal p_str_reporteTecnico As String, ByVal p_str_reporteTecnico_codigo As String, ByVal p_str_reporteTecnico_gasto_gasto As String, ByVal p_str_reporteTecnico_gasto_gasto_codigo As String) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_ort_reporteTecnico_aux")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico", DbType.String, p_str_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_codigo", DbType.String, p_str_reporteTecnico_codigo)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_gasto_gasto", DbType.String, p_str_reporteTecnico_gasto_gasto)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_gasto_gasto_codigo", DbType.String, p_str_reporteTecnico_gasto_gasto_codigo)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ' The result is v_count from the first row of the last result table. For example, with
            ' three tables it reads Tables(2).Rows(0)("v_count"). With no tables, Tables(-1)
            ' throws; with an empty last table, Rows(0) throws. Either way the exception message
            ' is returned instead, so callers tell a count from an error only by its content.
            lstr_Error = ldts_Datos.Tables(ldts_Datos.Tables.Count - 1).Rows(0)("v_count")
            ' Dispose runs only after the value has been read.
            ldts_Datos.Dispose()
        Catch ex As Exception
            lstr_Error = ex.Message
        End Try
        Return lstr_Error
    End Function

    ''' <summary>
    ''' Sends the same five strings to ins_ort_reporteTecnico_aux and reads v_count from the last
    ''' result table in the same way.
    ''' </summary>
    Public Function f_strInsertar_ort_reporteTecnico_aux(ByVal p_str_uid As String, ByVal p_str_reporteTecnico As String, ByVal p_str_reporteTecnico_codigo As String, ByVal p_str_reporteTecnico_gasto_gasto As String, ByVal p_str_reporteTecnico_gasto_gasto_codigo As String) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_ort_reporteTecnico_aux")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico", DbType.String, p_str_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_codigo", DbType.String, p_str_reporteTecnico_codigo)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_gasto_gasto", DbType.String, p_str_reporteTecnico_gasto_gasto)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_gasto_gasto_codigo", DbType.String, p_str_reporteTecnico_gasto_gasto_codigo)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ' Same v_count rule: the first row of the last table, or the exception message if that
            ' lookup or the call fails.
            lstr_Error = ldts_Datos.Tables(ldts_Datos.Tables.Count - 1).Rows(0)("v_count")
            ldts_Datos.Dispose()
        Catch ex As Exception
            lstr_Error = ex.Message
        End Try
        Return lstr_Error
    End Function
    ''' <summary>
    ''' Every value, including the record id, the creator and the creation date, comes from the
    ''' arguments, and nothing is read from a_ or m_ fields. One loaded report can therefore write
    ''' falla rows for any p_int_id_reporteTecnico.
    ''' </summary>
    Public Function f_strActualizar_ort_reporteTecnico_falla(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_reporteTecnico_falla As String, ByVal p_int_id_reporteTecnico As Integer, ByVal p_int_id_falla As Integer, ByVal p_int_id_falla_causa As Integer, ByVal p_int_id_falla_efecto As Integer) As String
        Dim ldts_Datos As New DataSet
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_ort_reporteTecnico_falla")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date travels as a plain string and is not parsed here, so its format must
        ' be one the procedure accepts.
        m_db.AddInParameter(lcmd_Comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_falla", DbType.String, p_str_reporteTecnico_falla)
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, p_int_id_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_falla", DbType.Int32, p_int_id_falla)
        m_db.AddInParameter(lcmd_Comando, "@p_id_falla_causa", DbType.Int32, p_int_id_falla_causa)
        m_db.AddInParameter(lcmd_Comando, "@p_id_falla_efecto", DbType.Int32, p_int_id_falla_efecto)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ' Returns v_count from the first row of the last table, or the exception message if
            ' that lookup or the call fails.
            lstr_Error = ldts_Datos.Tables(ldts_Datos.Tables.Count - 1).Rows(0)("v_count")
            ldts_Datos.Dispose()
        Catch ex As Exception
            lstr_Error = ex.Message
        End Try
        Return lstr_Error
    End Function

    ''' <summary>
    ''' Takes the same eleven arguments as f_strActualizar_ort_reporteTecnico_falla, calls
    ''' ins_ort_reporteTecnico_falla and returns v_count or the error text in the same way.
    ''' </summary>
    Public Function f_strInsertar_ort_reporteTecnico_falla(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_reporteTecnico_falla As String, ByVal p_int_id_reporteTecnico As Integer, ByVal p_int_id_falla As Integer, ByVal p_int_id_falla_causa As Integer, ByVal p_int_id_falla_efecto As Integer) As String
        Dim ldts_Datos As New DataSet
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_ort_reporteTecnico_falla")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(lcmd_Comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_falla", DbType.String, p_str_reporteTecnico_falla)
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, p_int_id_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_falla", DbType.Int32, p_int_id_falla)
        m_db.AddInParameter(lcmd_Comando, "@p_id_falla_causa", DbType.Int32, p_int_id_falla_causa)
        m_db.AddInParameter(lcmd_Comando, "@p_id_falla_efecto", DbType.Int32, p_int_id_falla_efecto)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            lstr_Error = ldts_Datos.Tables(ldts_Datos.Tables.Count - 1).Rows(0)("v_count")
            ldts_Datos.Dispose()
        Catch ex As Exception
            lstr_Error = ex.Message
        End Try
        Return lstr_Error
    End Function

    ''' <summary>
    ''' Sends the given uid and the four descriptive strings to ins_ort_reporteTecnico_falla_aux. No
    ''' instance field is involved apart from the Database.
    ''' </summary>
    Public Function f_strActualizar_ort_reporteTecnico_falla_aux(ByVal p_str_uid As String, ByVal p_str_reporteTecnico_falla_reporteTecnico_reporteTecnico As String, ByVal p_str_reporteTecnico_falla_reporteTecnico_reporteTecnico_codigo As String, ByVal p_str_reporteTecnico_falla_falla_falla As String, ByVal p_str_reporteTecnico_falla_falla_falla_codigo As String) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_ort_reporteTecnico_falla_aux")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_falla_reporteTecnico_reporteTecnico", DbType.String, p_str_reporteTecnico_falla_reporteTecnico_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_falla_reporteTecnico_reporteTecnico_codigo", DbType.String, p_str_reporteTecnico_falla_reporteTecnico_reporteTecnico_codigo)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_falla_falla_falla", DbType.String, p_str_reporteTecnico_falla_falla_falla)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_falla_falla_falla_codigo", DbType.String, p_str_reporteTecnico_falla_falla_falla_codigo)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ' v_count from the first row of the last table, or the exception message when the
            ' tables or row are missing.
            lstr_Error = ldts_Datos.Tables(ldts_Datos.Tables.Count - 1).Rows(0)("v_count")
            ldts_Datos.Dispose()
        Catch ex As Exception
            lstr_Error = ex.Message
        End Try
        Return lstr_Error
    End Function
    ''' <summary>
    ''' Same parameters and same v_count result handling as
    ''' f_strActualizar_ort_reporteTecnico_falla_aux.
    ''' </summary>
    Public Function f_strInsertar_ort_reporteTecnico_falla_aux(ByVal p_str_uid As String, ByVal p_str_reporteTecnico_falla_reporteTecnico_reporteTecnico As String, ByVal p_str_reporteTecnico_falla_reporteTecnico_reporteTecnico_codigo As String, ByVal p_str_reporteTecnico_falla_falla_falla As String, ByVal p_str_reporteTecnico_falla_falla_falla_codigo As String) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim ldts_Datos As New DataSet
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_ort_reporteTecnico_falla_aux")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_falla_reporteTecnico_reporteTecnico", DbType.String, p_str_reporteTecnico_falla_reporteTecnico_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_falla_reporteTecnico_reporteTecnico_codigo", DbType.String, p_str_reporteTecnico_falla_reporteTecnico_reporteTecnico_codigo)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_falla_falla_falla", DbType.String, p_str_reporteTecnico_falla_falla_falla)
        m_db.AddInParameter(lcmd_Comando, "@p_reporteTecnico_falla_falla_falla_codigo", DbType.String, p_str_reporteTecnico_falla_falla_falla_codigo)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            lstr_Error = ldts_Datos.Tables(ldts_Datos.Tables.Count - 1).Rows(0)("v_count")
            ldts_Datos.Dispose()
        Catch ex As Exception
            lstr_Error = ex.Message
        End Try
        Return lstr_Error
    End Function

    ''' <summary>
    ''' Writes an ot row for report p_int_id_reporteTecnico from the arguments alone, with the
    ''' creation date again passed as an unparsed string.
    ''' </summary>
    Public Function f_strActualizar_ort_reporteTecnico_ot(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_int_id_reporteTecnico As Integer, ByVal p_int_id_documento_ot As Integer, ByVal p_str_observaciones As String) As String
        Dim ldts_Datos As New DataSet
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_ort_reporteTecnico_ot")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(lcmd_Comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, p_int_id_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_documento_ot", DbType.Int32, p_int_id_documento_ot)
        m_db.AddInParameter(lcmd_Comando, "@p_observaciones", DbType.String, p_str_observaciones)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            ' v_count from the first row of the last table, or the exception message when the call
            ' or that lookup fails.
            lstr_Error = ldts_Datos.Tables(ldts_Datos.Tables.Count - 1).Rows(0)("v_count")
            ldts_Datos.Dispose()
        Catch ex As Exception
            lstr_Error = ex.Message
        End Try
        Return lstr_Error
    End Function

    ''' <summary>
    ''' Same nine arguments as f_strActualizar_ort_reporteTecnico_ot, sent to
    ''' ins_ort_reporteTecnico_ot. The result is read from the last table's v_count in the same way.
    ''' </summary>
    Public Function f_strInsertar_ort_reporteTecnico_ot(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_int_id_reporteTecnico As Integer, ByVal p_int_id_documento_ot As Integer, ByVal p_str_observaciones As String) As String
        Dim ldts_Datos As New DataSet
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_ort_reporteTecnico_ot")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(lcmd_Comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, p_int_id_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_documento_ot", DbType.Int32, p_int_id_documento_ot)
        m_db.AddInParameter(lcmd_Comando, "@p_observaciones", DbType.String, p_str_observaciones)
        Try
            ldts_Datos = m_db.ExecuteDataSet(lcmd_Comando)
            lstr_Error = ldts_Datos.Tables(ldts_Datos.Tables.Count - 1).Rows(0)("v_count")
            ldts_Datos.Dispose()
        Catch ex As Exception
            lstr_Error = ex.Message
        End Try
        Return lstr_Error
    End Function

End Class
End Namespace
