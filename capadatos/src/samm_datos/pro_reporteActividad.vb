' Maps one activity-report row to an object and back through stored procedures, using the
' Enterprise Library Database abstraction. The constructor that takes an id loads the row into
' both the public current fields and the private snapshot fields. Callers then edit the public
' fields and call f_strActualizar, which sends only the changes, or fill a new object and call
' f_strInsertar, which sends every field and stores the returned id. f_strActivar and
' f_strActivarXID switch the active flag. The shared functions return DataTables without needing
' an instance. The write methods report failure through a returned message, while loading and
' selection throw.
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Namespace capadatos.samm_datos
''' <summary>
''' Each editable value exists twice: the public a_ field holds the current value and the private m_
''' field keeps the value as loaded or last updated, so f_strActualizar can send only the fields that differ.
''' </summary>
<Serializable()>
Public Class pro_reporteActividad
    ''' <summary>
    ''' Stays 0 until the loading constructor or a successful f_strInsertar sets it.
    ''' f_strActualizar, f_strActivar and f_str_enlazarAuxiliares all identify the row by this
    ''' value.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_reporteActividad As String = ""
    Public a_str_reporteActividad_codigo As String = ""
    Public a_int_id_actividad As Integer = 0
    ''' <summary>
    ''' The four _aux strings are display text filled only by f_str_enlazarAuxiliares. The loading
    ''' constructor does not set them, and neither insert nor update sends them.
    ''' </summary>
    Public a_str_actividad_aux As String = ""
    Public a_int_id_SesionActividad As Integer = 0
    Public a_str_SesionActividad_aux As String = ""
    Public a_int_id_ejecutores As Integer = 0
    Public a_str_ejecutores_aux As String = ""
    Public a_int_id_sucursal As Integer = 0
    Public a_str_sucursal_aux As String = ""
    Public a_dat_fecha_inicio As Date = #1/1/1900#
    Public a_dbl_duracion As Double = 0.0
    Public a_str_texto As String = ""
    Public a_dbl_porcentaje_avance As Double = 0.0

    ''' <summary>
    ''' These snapshot fields change in the loading constructor and after a successful
    ''' f_strActualizar. Insert and activate never refresh them.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_reporteActividad As String = ""
    Private m_str_reporteActividad_codigo As String = ""
    Private m_int_id_actividad As Integer = 0
    Private m_str_actividad_aux As String = ""
    Private m_int_id_SesionActividad As Integer = 0
    Private m_str_SesionActividad_aux As String = ""
    Private m_int_id_ejecutores As Integer = 0
    Private m_str_ejecutores_aux As String = ""
    Private m_int_id_sucursal As Integer = 0
    Private m_str_sucursal_aux As String = ""
    Private m_dat_fecha_inicio As Date = #1/1/1900#
    Private m_dbl_duracion As Double = 0.0
    Private m_str_texto As String = ""
    Private m_dbl_porcentaje_avance As Double = 0.0
    ''' <summary>
    ''' uid and eid are set only by the loading constructor and by f_strInsertar. They are read back
    ''' through f_str_getUid and f_str_getEid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set only by the constructors. It is sent as the modifying user on update and activate, and
    ''' as both creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not serialized, so after deserialization m_db is Nothing. The instance methods recreate it
    ''' when it is missing.
    ''' </summary>
    <NonSerialized()> Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
    ''' <summary>
    ''' Builds its own Database, runs a_sel_reportesXidProyecto for the given project id and returns
    ''' the first result table. Any failure is rethrown as a new Exception carrying only the
    ''' original message after a leading space.
    ''' </summary>
    Public Shared Function f_dtt_reportesXidProyecto(p_int_idproyecto As Integer) As DataTable
        Dim dtsLista As New DataSet
        Dim cmdTransaccionFactory As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' The text passed here is a procedure name, not SQL. It is treated as a procedure only
        ' because the next line sets CommandType to StoredProcedure.
        cmdTransaccionFactory = db.GetSqlStringCommand("a_sel_reportesXidProyecto")
        cmdTransaccionFactory.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmdTransaccionFactory, "@id_proyecto", DbType.Int32, p_int_idproyecto)
        Try
            dtsLista = db.ExecuteDataSet(cmdTransaccionFactory)
            Dim dtt = dtsLista.Tables(0)
            Return dtt
        Catch ex As Exception
            Throw New Exception(" " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads back the uid captured at load or insert. There is no public setter.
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
    ''' Constructor for records that do not exist yet. It stores only the user id, and every data
    ''' field keeps its default until the caller fills it before f_strInsertar.
    ''' </summary>
    Public Sub New(
                    p_int_idUsuarioModifico As Integer
                  )
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    Public Sub New(
                    p_id As Integer,
                    p_int_idUsuarioModifico As Integer
                  )
        Dim dtrLector As SqlDataReader = Nothing
        ' m_db is already set here because the field initializer runs before the constructor body,
        ' so this path does not need the null check the other instance methods perform.
        Dim cmdTransaccionFactory As DbCommand = m_db.GetSqlStringCommand("reg_pro_reporteActividad")
        cmdTransaccionFactory.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id", DbType.Int32, p_id)
        Try
            dtrLector = m_db.ExecuteReader(cmdTransaccionFactory)
            ' If the procedure returns no row, nothing is assigned and no error is raised. The
            ' object keeps its defaults with a_int_id at 0.
            If dtrLector.Read Then
                ' Columns that are DBNull, detected by type name, are skipped. The current and
                ' snapshot fields then both keep their equal defaults, so f_strActualizar will not
                ' send that column unless the caller edits it.
                If dtrLector.Item("id").GetType().ToString() <> "System.DBNull" Then
                    ' The Item value is an Object. Assigning it to a typed field relies on
                    ' implicit conversion, so a column of an incompatible type raises an exception
                    ' that lands in the Catch below.
                    a_int_id = dtrLector.Item("id")
                    m_int_id = a_int_id
                End If
                If dtrLector.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = dtrLector.Item("uid")
                End If
                If dtrLector.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = dtrLector.Item("eid")
                End If
                If dtrLector.Item("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = dtrLector.Item("active")
                    m_bol_active = a_bol_active
                End If
                If dtrLector.Item("reporteActividad").GetType().ToString() <> "System.DBNull" Then
                    a_str_reporteActividad = dtrLector.Item("reporteActividad")
                    m_str_reporteActividad = a_str_reporteActividad
                End If
                If dtrLector.Item("reporteActividad_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_reporteActividad_codigo = dtrLector.Item("reporteActividad_codigo")
                    m_str_reporteActividad_codigo = a_str_reporteActividad_codigo
                End If
                If dtrLector.Item("id_actividad").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_actividad = dtrLector.Item("id_actividad")
                    m_int_id_actividad = a_int_id_actividad
                End If
                If dtrLector.Item("id_SesionActividad").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_SesionActividad = dtrLector.Item("id_SesionActividad")
                    m_int_id_SesionActividad = a_int_id_SesionActividad
                End If
                If dtrLector.Item("id_ejecutores").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_ejecutores = dtrLector.Item("id_ejecutores")
                    m_int_id_ejecutores = a_int_id_ejecutores
                End If
                If dtrLector.Item("id_sucursal").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_sucursal = dtrLector.Item("id_sucursal")
                    m_int_id_sucursal = a_int_id_sucursal
                End If
                If dtrLector.Item("fecha_inicio").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fecha_inicio = dtrLector.Item("fecha_inicio")
                    m_dat_fecha_inicio = a_dat_fecha_inicio
                End If
                If dtrLector.Item("duracion").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_duracion = dtrLector.Item("duracion")
                    m_dbl_duracion = a_dbl_duracion
                End If
                If dtrLector.Item("texto").GetType().ToString() <> "System.DBNull" Then
                    a_str_texto = dtrLector.Item("texto")
                    m_str_texto = a_str_texto
                End If
                If dtrLector.Item("porcentaje_avance").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_porcentaje_avance = dtrLector.Item("porcentaje_avance")
                    m_dbl_porcentaje_avance = a_dbl_porcentaje_avance
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here before the throw and again checked in Finally. The
            ' IsClosed test keeps the second close from running on an already closed reader.
            If dtrLector IsNot Nothing AndAlso Not dtrLector.IsClosed Then
                dtrLector.Close()
            End If
            ' The caller receives a new Exception whose message is prefixed with the class name
            ' and "- New", with only the inner message text kept.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If dtrLector IsNot Nothing AndAlso Not dtrLector.IsClosed Then
                dtrLector.Close()
            End If
        End Try
    End Sub

    '/Actualizar
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim filasAfectadas As Integer
        Dim str_error As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim cmdTransaccionFactory As DbCommand = m_db.GetSqlStringCommand("upd_pro_reporteActividad")
        cmdTransaccionFactory.CommandType = CommandType.StoredProcedure
        ' The id is always sent, as is the user id added after the optional parameters. With no
        ' edits, the procedure receives just those two values.
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id", DbType.Int32, a_int_id)
        ' Each optional parameter is added only when the value differs from the snapshot. For
        ' example, a_dbl_duracion = 2.5 with m_dbl_duracion = 0.0 sends @p_duracion = 2.5. After a
        ' successful update the snapshot holds 2.5, so setting it back to 0.0 sends 0.0.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_reporteActividad <> m_str_reporteActividad Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_reporteActividad", DbType.String, a_str_reporteActividad)
        End If
        If a_str_reporteActividad_codigo <> m_str_reporteActividad_codigo Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_reporteActividad_codigo", DbType.String, a_str_reporteActividad_codigo)
        End If
        If a_int_id_actividad <> m_int_id_actividad Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_id_actividad", DbType.Int32, a_int_id_actividad)
        End If
        If a_int_id_SesionActividad <> m_int_id_SesionActividad Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_id_SesionActividad", DbType.Int32, a_int_id_SesionActividad)
        End If
        If a_int_id_ejecutores <> m_int_id_ejecutores Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_id_ejecutores", DbType.Int32, a_int_id_ejecutores)
        End If
        If a_int_id_sucursal <> m_int_id_sucursal Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        End If
        If a_dat_fecha_inicio <> m_dat_fecha_inicio Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_fecha_inicio", DbType.DateTime, a_dat_fecha_inicio)
        End If
        If a_dbl_duracion <> m_dbl_duracion Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_duracion", DbType.Double, a_dbl_duracion)
        End If
        If a_str_texto <> m_str_texto Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_texto", DbType.String, a_str_texto)
        End If
        If a_dbl_porcentaje_avance <> m_dbl_porcentaje_avance Then
            m_db.AddInParameter(cmdTransaccionFactory, "@p_porcentaje_avance", DbType.Double, a_dbl_porcentaje_avance)
        End If
        ' The modifying user is added on every call, whether or not any data field changed.
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs on that transaction's connection. Without one,
            ' the Database object handles its own connection for this single call.
            If p_trn IsNot Nothing Then
                filasAfectadas = m_db.ExecuteNonQuery(cmdTransaccionFactory, p_trn)
            Else
                filasAfectadas = m_db.ExecuteNonQuery(cmdTransaccionFactory)
            End If
            ' The snapshot is refreshed only when ExecuteNonQuery returns without an exception,
            ' whatever row count it reports. On failure the Catch leaves the snapshot untouched,
            ' so the next call resends the same changes. Neither a_int_id nor uid/eid take part in
            ' this refresh.
            m_bol_active = a_bol_active
            m_str_reporteActividad = a_str_reporteActividad
            m_str_reporteActividad_codigo = a_str_reporteActividad_codigo
            m_int_id_actividad = a_int_id_actividad
            m_int_id_SesionActividad = a_int_id_SesionActividad
            m_int_id_ejecutores = a_int_id_ejecutores
            m_int_id_sucursal = a_int_id_sucursal
            m_dat_fecha_inicio = a_dat_fecha_inicio
            m_dbl_duracion = a_dbl_duracion
            m_str_texto = a_str_texto
            m_dbl_porcentaje_avance = a_dbl_porcentaje_avance
        Catch ex As Exception
            ' Failure comes back as the bare exception message. An empty string means success, so
            ' callers must test the result rather than catch.
            str_error = ex.Message
        End Try
        Return str_error
    End Function

    '/Insert
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Sends every data field regardless of the snapshot, but not a_bol_active. The snapshot is
        ' not refreshed afterwards. For example, after inserting with a_dbl_duracion = 2.5 the
        ' snapshot still holds 0.0, so a following f_strActualizar sends @p_duracion = 2.5 again.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dtrLector As SqlDataReader = Nothing
        Dim cmdTransaccionFactory As DbCommand = m_db.GetSqlStringCommand("ins_pro_reporteActividad")
        Dim strError As String = ""
        ' uid and eid are stored before the procedure runs, so they keep the passed values even
        ' when the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmdTransaccionFactory.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdTransaccionFactory, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_reporteActividad", DbType.String, Me.a_str_reporteActividad)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_reporteActividad_codigo", DbType.String, Me.a_str_reporteActividad_codigo)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id_actividad", DbType.Int32, Me.a_int_id_actividad)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id_SesionActividad", DbType.Int32, Me.a_int_id_SesionActividad)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id_ejecutores", DbType.Int32, Me.a_int_id_ejecutores)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id_sucursal", DbType.Int32, Me.a_int_id_sucursal)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_fecha_inicio", DbType.DateTime, Me.a_dat_fecha_inicio)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_duracion", DbType.Double, Me.a_dbl_duracion)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_texto", DbType.String, Me.a_str_texto)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_porcentaje_avance", DbType.Double, Me.a_dbl_porcentaje_avance)
        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not IsNothing(p_trn) Then
                dtrLector = m_db.ExecuteReader(cmdTransaccionFactory, p_trn)
            Else
                dtrLector = m_db.ExecuteReader(cmdTransaccionFactory)
            End If
            ' The new id is read from the "id" column of the first returned row. If no row comes
            ' back, a fixed message is returned and a_int_id keeps its previous value.
            If dtrLector.Read Then
                ' A DBNull or non-numeric id fails the conversion. The Catch then turns that into
                ' the returned message.
                Me.a_int_id = dtrLector.Item("id")
            Else
                strError = "No se insertó el registro"
            End If
        Catch ex As Exception
            strError = ex.Message
        Finally
            If dtrLector IsNot Nothing AndAlso Not dtrLector.IsClosed Then
                dtrLector.Close()
            End If
        End Try
        Return strError
    End Function

    '/Activar
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Sends a_bol_active unconditionally and never updates m_bol_active. A later
        ' f_strActualizar therefore still sends @p_active if the current flag differs from the
        ' snapshot.
        Dim filasAfectadas As Integer
        Dim str_error As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim cmdTransaccionFactory As DbCommand = m_db.GetSqlStringCommand("act_pro_reporteActividad")
        cmdTransaccionFactory.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                filasAfectadas = m_db.ExecuteNonQuery(cmdTransaccionFactory, p_trn)
            Else
                filasAfectadas = m_db.ExecuteNonQuery(cmdTransaccionFactory)
            End If
        Catch ex As Exception
            ' Errors are returned with the class name and method name prefixed to the message. An
            ' empty string means success.
            str_error = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return str_error
    End Function

    '/Activar
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
        ' Shared form of f_strActivar for callers holding only an id and a flag as text. p_trn
        ' must be supplied but may be Nothing, in which case the command runs without a
        ' transaction.
        Dim filasAfectadas As Integer
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim str_error As String = ""
        Dim cmdTransaccionFactory As DbCommand = db.GetSqlStringCommand("act_pro_reporteActividad")
        cmdTransaccionFactory.CommandType = CommandType.StoredProcedure
        ' CInt runs outside the Try. A non-numeric id therefore throws to the caller instead of
        ' coming back as a returned message.
        db.AddInParameter(cmdTransaccionFactory, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" maps to False. Any other value, such as "1", "false" or "",
        ' maps to True.
        db.AddInParameter(cmdTransaccionFactory, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmdTransaccionFactory, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                filasAfectadas = db.ExecuteNonQuery(cmdTransaccionFactory, p_trn)
            Else
                filasAfectadas = db.ExecuteNonQuery(cmdTransaccionFactory)
            End If
        Catch ex As Exception
            str_error = " - f_strActivarXID : " + ex.Message
        End Try
        Return str_error
    End Function

    '/Seleccionar Tabla
    Public Shared Function f_dttpro_reporteActividades(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        ' An empty eid selects sel_pro_reporteActividades. Any other value selects
        ' sel_pro_reporteActividades_m and passes the eid. Filter, order and field list are added
        ' only when non-empty, so omitted ones fall back to whatever the procedure does without
        ' them.
        Dim dtsLista As New DataSet
        Dim cmdTransaccionFactory As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            cmdTransaccionFactory = db.GetSqlStringCommand("sel_pro_reporteActividades")
        Else
            cmdTransaccionFactory = db.GetSqlStringCommand("sel_pro_reporteActividades_m")
            db.AddInParameter(cmdTransaccionFactory, "@p_eid", DbType.String, p_str_eid)
        End If
        cmdTransaccionFactory.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            ' The filter, order and field strings are passed through as parameter values. How the
            ' procedure applies them is not decided here.
            db.AddInParameter(cmdTransaccionFactory, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(cmdTransaccionFactory, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(cmdTransaccionFactory, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            dtsLista = db.ExecuteDataSet(cmdTransaccionFactory)
            ' The first result table is renamed pro_reporteActividad before being returned.
            ' Failures are rethrown with the method name prefixed.
            dtsLista.Tables(0).TableName = "pro_reporteActividad"
            Return dtsLista.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttpro_reporteActividades : " + ex.Message)
        End Try
    End Function

    '/Seleccionar Tabla
    Public Shared Function f_dttListapro_reporteActividades(p_str_eid As String) As DataTable
        ' Same eid switch as f_dttpro_reporteActividades, choosing lis_pro_reporteActividades or
        ' its _m variant, but with no filter, order or field parameters.
        Dim dtsLista As New DataSet
        Dim cmdTransaccionFactory As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            cmdTransaccionFactory = db.GetSqlStringCommand("lis_pro_reporteActividades")
        Else
            cmdTransaccionFactory = db.GetSqlStringCommand("lis_pro_reporteActividades_m")
            db.AddInParameter(cmdTransaccionFactory, "@p_eid", DbType.String, p_str_eid)
        End If
        cmdTransaccionFactory.CommandType = CommandType.StoredProcedure
        Try
            dtsLista = db.ExecuteDataSet(cmdTransaccionFactory)
            dtsLista.Tables(0).TableName = "pro_reporteActividad"
            Return dtsLista.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListapro_reporteActividades : " + ex.Message)
        End Try
    End Function

    '/Enlazar
    Public Sub f_str_enlazarAuxiliares()
        ' Fills the four _aux display fields for the row identified by a_int_id, so call it after
        ' loading or inserting. The fields change only when the procedure returns exactly one
        ' table with exactly one row. Any other shape leaves them as they were without an error.
        Dim dtsLista As New DataSet
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim cmdTransaccionFactory As DbCommand = m_db.GetSqlStringCommand("reg_pro_reporteActividad_aux")
        cmdTransaccionFactory.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdTransaccionFactory, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            dtsLista = m_db.ExecuteDataSet(cmdTransaccionFactory)
            If dtsLista.Tables.Count = 1 Then
                If dtsLista.Tables(0).Rows.Count = 1 Then
                    ' Reads the columns actividad, SesionActividad, ejecutores and sucursal. Each
                    ' value is converted implicitly to String, and a conversion failure goes to
                    ' the Catch.
                    Me.a_str_actividad_aux = dtsLista.Tables(0).Rows(0).Item("actividad")
                    Me.a_str_SesionActividad_aux = dtsLista.Tables(0).Rows(0).Item("SesionActividad")
                    Me.a_str_ejecutores_aux = dtsLista.Tables(0).Rows(0).Item("ejecutores")
                    Me.a_str_sucursal_aux = dtsLista.Tables(0).Rows(0).Item("sucursal")
                End If
            End If
        Catch ex As Exception
            ' Errors are rethrown as a new Exception prefixed with the class and method name.
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

End Class
End Namespace
