Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
''' <summary>
''' A block of a technician's time on a work order: an activity of the catalogue from desde_fh for
''' duracion hours, and, once reported, the technical report it belongs to (programacion_codigo keeps
''' the id of that report for programmings made by the app).
''' </summary>
<Serializable()> _
Public Class ort_programacion
    ''' <summary>
    ''' The public a_ fields are the working values that callers read and change.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_programacion As String = ""
    Public a_str_programacion_codigo As String = ""
    Public a_dat_desde_fh As Date = #1/1/1900#
    Public a_dbl_duracion As Double = 0
    Public a_int_id_documento_ot As Integer = 0
    Public a_int_id_catalogo_actividad As Integer = 0
    Public a_int_id_tipoProgramacion As Integer = 0
    Public a_int_id_usuario As Integer = 0
    Public a_int_id_reporteTecnico As Integer = 0
    Public a_int_id_sesionMaquina As Integer = 0
    ''' <summary>
    ''' The m_ fields mirror the a_ fields as last loaded. f_strActualizar compares each pair to
    ''' decide which parameters to send, so these must only change when the row is read.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_programacion As String = ""
    Private m_str_programacion_codigo As String = ""
    Private m_dat_desde_fh As Date = #1/1/1900#
    Private m_dbl_duracion As Double = 0
    Private m_int_id_documento_ot As Integer = 0
    Private m_int_id_catalogo_actividad As Integer = 0
    Private m_int_id_tipoProgramacion As Integer = 0
    Private m_int_id_usuario As Integer = 0
    Private m_int_id_reporteTecnico As Integer = 0
    Private m_int_id_sesionMaquina As Integer = 0
    ''' <summary>
    ''' uid and eid are filled by the loading constructor or by f_strInsertar, and are passed only
    ''' on insert.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' This user is sent as creator and modifier on insert, and as modifier on every update.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' The connection object is excluded from serialization, so a deserialized instance has it as
    ''' Nothing. f_strInsertar re-creates it in that case.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

    ''' <summary>An empty record for inserting; the user is creator and modifier.</summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' No row is read here, so the m_ mirrors keep their defaults. Every a_ field changed from
        ' its default therefore counts as a difference for f_strActualizar.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>Loads one record by id; with no row every field keeps its default and a_int_id stays 0.</summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ldr_Lector As SqlDataReader = Nothing
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("reg_ort_programacion")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, p_id)
        Try
            ldr_Lector = m_db.ExecuteReader(lcmd_Comando)
            If ldr_Lector.Read Then
                ' Each column is copied only when its value is not DBNull, tested by the runtime
                ' type name; a null column keeps the field default. A field is set for both its a_
                ' and m_ copies so a fresh load shows no differences.
                If ldr_Lector("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = ldr_Lector("uid")
                If ldr_Lector("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = ldr_Lector("eid")
                If ldr_Lector("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = ldr_Lector("id")
                    m_int_id = a_int_id
                End If
                If ldr_Lector("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = ldr_Lector("active")
                    m_bol_active = a_bol_active
                End If
                If ldr_Lector("programacion").GetType().ToString() <> "System.DBNull" Then
                    a_str_programacion = ldr_Lector("programacion")
                    m_str_programacion = a_str_programacion
                End If
                If ldr_Lector("programacion_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_programacion_codigo = ldr_Lector("programacion_codigo")
                    m_str_programacion_codigo = a_str_programacion_codigo
                End If
                If ldr_Lector("desde_fh").GetType().ToString() <> "System.DBNull" Then
                    a_dat_desde_fh = ldr_Lector("desde_fh")
                    m_dat_desde_fh = a_dat_desde_fh
                End If
                If ldr_Lector("duracion").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_duracion = ldr_Lector("duracion")
                    m_dbl_duracion = a_dbl_duracion
                End If
                ' The reader column names use a dot (id_documento.ot, id_catalogo.actividad),
                ' while the update and insert parameters use an underscore.
                If ldr_Lector("id_documento.ot").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento_ot = ldr_Lector("id_documento.ot")
                    m_int_id_documento_ot = a_int_id_documento_ot
                End If
                If ldr_Lector("id_catalogo.actividad").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_catalogo_actividad = ldr_Lector("id_catalogo.actividad")
                    m_int_id_catalogo_actividad = a_int_id_catalogo_actividad
                End If
                If ldr_Lector("id_tipoProgramacion").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_tipoProgramacion = ldr_Lector("id_tipoProgramacion")
                    m_int_id_tipoProgramacion = a_int_id_tipoProgramacion
                End If
                If ldr_Lector("id_usuario").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_usuario = ldr_Lector("id_usuario")
                    m_int_id_usuario = a_int_id_usuario
                End If
                If ldr_Lector("id_reporteTecnico").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_reporteTecnico = ldr_Lector("id_reporteTecnico")
                    m_int_id_reporteTecnico = a_int_id_reporteTecnico
                End If
                If ldr_Lector("id_sesionMaquina").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_sesionMaquina = ldr_Lector("id_sesionMaquina")
                    m_int_id_sesionMaquina = a_int_id_sesionMaquina
                End If
            End If
        Catch e As Exception
            ' Read failures are rethrown with the class name prefixed to the message, unlike the
            ' update and insert methods, which return the message as a string.
            Throw New Exception(Me.GetType().Name() & "- New   : " & e.Message)
        Finally
            ' The reader is closed in every outcome, including when Read found no row or a column
            ' lookup threw.
            If ldr_Lector IsNot Nothing Then
                If Not ldr_Lector.IsClosed Then ldr_Lector.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends only the fields whose working value differs from the loaded one. Returns an empty
    ''' string on success and the exception message on failure.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lstr_Error As String = ""
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("upd_ort_programacion")
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        ' The id and the modifying user are always sent, whether or not anything changed.
        m_db.AddInParameter(lcmd_Comando, "@p_id", DbType.Int32, a_int_id)
        ' Each remaining field is sent only if its working value differs from the loaded one.
        ' Example: loaded duracion 2 and set to 3.5 sends @p_duracion=3.5, while unchanged fields
        ' are left out. The m_ copies are not refreshed afterwards, so a second call sends the
        ' same differences again.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(lcmd_Comando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_programacion <> m_str_programacion Then m_db.AddInParameter(lcmd_Comando, "@p_programacion", DbType.String, a_str_programacion)
        If a_str_programacion_codigo <> m_str_programacion_codigo Then m_db.AddInParameter(lcmd_Comando, "@p_programacion_codigo", DbType.String, a_str_programacion_codigo)
        If a_dat_desde_fh <> m_dat_desde_fh Then m_db.AddInParameter(lcmd_Comando, "@p_desde_fh", DbType.DateTime, a_dat_desde_fh)
        If a_dbl_duracion <> m_dbl_duracion Then m_db.AddInParameter(lcmd_Comando, "@p_duracion", DbType.Double, a_dbl_duracion)
        If a_int_id_documento_ot <> m_int_id_documento_ot Then m_db.AddInParameter(lcmd_Comando, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
        If a_int_id_catalogo_actividad <> m_int_id_catalogo_actividad Then m_db.AddInParameter(lcmd_Comando, "@p_id_catalogo_actividad", DbType.Int32, a_int_id_catalogo_actividad)
        If a_int_id_tipoProgramacion <> m_int_id_tipoProgramacion Then m_db.AddInParameter(lcmd_Comando, "@p_id_tipoProgramacion", DbType.Int32, a_int_id_tipoProgramacion)
        If a_int_id_usuario <> m_int_id_usuario Then m_db.AddInParameter(lcmd_Comando, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
        If a_int_id_reporteTecnico <> m_int_id_reporteTecnico Then m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id_reporteTecnico)
        If a_int_id_sesionMaquina <> m_int_id_sesionMaquina Then m_db.AddInParameter(lcmd_Comando, "@p_id_sesionMaquina", DbType.Int32, a_int_id_sesionMaquina)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins it and the caller decides commit or rollback;
            ' without one, the command runs on its own.
            If p_trn IsNot Nothing Then
                m_db.ExecuteNonQuery(lcmd_Comando, p_trn)
            Else
                m_db.ExecuteNonQuery(lcmd_Comando)
            End If
        Catch ex As Exception
            ' Errors become the return value, so callers must check for a non-empty string.
            lstr_Error = ex.Message
        End Try
        Return lstr_Error
    End Function

    ''' <summary>Creates the row and keeps the new id in a_int_id. Returns an empty string or the error.</summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' This re-creates the connection when m_db is Nothing, for example after deserialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ldr_Lector As SqlDataReader = Nothing
        Dim lcmd_Comando As DbCommand
        lcmd_Comando = m_db.GetSqlStringCommand("ins_ort_programacion")
        Dim lstr_Error As String = ""
        ' The given uid and eid are stored on the instance, then sent as parameters.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_Comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, m_str_eid)
        ' Every field is sent, including untouched defaults such as a desde_fh of 1/1/1900 or ids
        ' of 0. a_bol_active is not among the parameters.
        m_db.AddInParameter(lcmd_Comando, "@p_programacion", DbType.String, a_str_programacion)
        m_db.AddInParameter(lcmd_Comando, "@p_programacion_codigo", DbType.String, a_str_programacion_codigo)
        m_db.AddInParameter(lcmd_Comando, "@p_desde_fh", DbType.DateTime, a_dat_desde_fh)
        m_db.AddInParameter(lcmd_Comando, "@p_duracion", DbType.Double, a_dbl_duracion)
        m_db.AddInParameter(lcmd_Comando, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
        m_db.AddInParameter(lcmd_Comando, "@p_id_catalogo_actividad", DbType.Int32, a_int_id_catalogo_actividad)
        m_db.AddInParameter(lcmd_Comando, "@p_id_tipoProgramacion", DbType.Int32, a_int_id_tipoProgramacion)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
        m_db.AddInParameter(lcmd_Comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id_reporteTecnico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_sesionMaquina", DbType.Int32, a_int_id_sesionMaquina)
        ' Both creator and modifier are the user given to the constructor.
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(lcmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ldr_Lector = m_db.ExecuteReader(lcmd_Comando, p_trn)
            Else
                ldr_Lector = m_db.ExecuteReader(lcmd_Comando)
            End If
            ' The procedure is expected to return the new id in the first row. When no row comes
            ' back, the Spanish "not inserted" message is returned instead. The m_ mirrors stay at
            ' their previous values.
            If ldr_Lector.Read Then
                a_int_id = ldr_Lector("id")
            Else
                lstr_Error = "No se insertó el registro"
            End If
        Catch ex As Exception
            lstr_Error = ex.Message
        Finally
            If ldr_Lector IsNot Nothing Then
                If Not ldr_Lector.IsClosed Then ldr_Lector.Close()
            End If
        End Try
        Return lstr_Error
    End Function

    ''' <summary>Rows by a filter, order and field list written by the caller; an empty one sends no parameter.</summary>
    Public Shared Function f_dttort_programaciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ldts_Datos As New DataSet
        Dim lcmd_Comando As DbCommand
        Dim lo_database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' An empty eid runs sel_ort_programaciones without @p_eid; any other value runs
        ' sel_ort_programaciones_m with it.
        If p_str_eid = "" Then
            lcmd_Comando = lo_database.GetSqlStringCommand("sel_ort_programaciones")
        Else
            lcmd_Comando = lo_database.GetSqlStringCommand("sel_ort_programaciones_m")
            lo_database.AddInParameter(lcmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_Comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then lo_database.AddInParameter(lcmd_Comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then lo_database.AddInParameter(lcmd_Comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then lo_database.AddInParameter(lcmd_Comando, "@p_campos", DbType.String, p_str_campos)
        Try
            ldts_Datos = lo_database.ExecuteDataSet(lcmd_Comando)
            ' Only the first result table is returned, renamed to ort_programacion.
            ldts_Datos.Tables(0).TableName = "ort_programacion"
            Return ldts_Datos.Tables(0)
        Catch e As Exception
            ' A failure is rethrown as a new Exception carrying the method name and the original
            ' message.
            Throw New Exception("f_dttort_programaciones : " & e.Message)
        End Try
    End Function
End Class
End Namespace
