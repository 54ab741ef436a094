' Reads and writes one pro_actividad row through stored procedures of the Enterprise Library Data
' block. Each public a_ field has a private m_ copy holding the value last loaded or written: the
' loading constructor fills both, f_strActualizar sends only the pairs that differ, and
' f_strInsertar sends every field and reads back the new id. Shared functions list rows or switch
' the active flag by id without an instance. Instance report functions query related data keyed by
' a_int_id. The ejecutor, etapa, hito, recursoFisico and _aux functions pass their own arguments
' to insert procedures and return a v_count value or an error text.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
''' <summary>
''' The class is marked Serializable, so instances can be serialized with their a_ and m_ pairs,
''' uid, eid and user id, which keeps pending changes intact across the round trip. Only the
''' database handle is excluded.
''' </summary>
<Serializable()> Public Class pro_actividad

    'Propiedades publicas relacionadas con los campos de la tabla pro_actividad
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_actividad As String = ""
    Public a_str_actividad_codigo As String = ""
    ''' <summary>
    ''' Both this field and its m_ copy start at "0". A new object that is inserted without setting
    ''' it therefore stores "0", not an empty string.
    ''' </summary>
    Public a_str_descripcionDetallada As String = "0"
    ''' <summary>
    ''' Every date field defaults to #1/1/1900#. f_strInsertar sends that value unchanged when the
    ''' caller leaves a date alone, and the loading constructor keeps it when the column is NULL.
    ''' </summary>
    Public a_dat_fechainicioPlaneada As Date = #1/1/1900#
    Public a_dat_fechainicioProyectada As Date = #1/1/1900#
    Public a_dat_fechaInicioReal As Date = #1/1/1900#
    ''' <summary>
    ''' The duration is compared with &lt;&gt; in f_strActualizar, which is an exact Double
    ''' comparison. For example, 1.0 against 1.0000001 counts as a change and is sent.
    ''' </summary>
    Public a_dbl_duracion As Double = 0
    Public a_dat_fechaTerminacionPlaneada As Date = #1/1/1900#
    Public a_dat_fechaTerminacionProyectada As Date = #1/1/1900#
    Public a_dat_fechaTerminacionReal As Date = #1/1/1900#

    'variables privadas relacionados con el acceso de datos
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' These copies are assigned in the loading constructor and refreshed after each successful
    ''' f_strActualizar. f_strActualizar writes a field
    ''' only when it differs from its copy here.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_actividad As String = ""
    Private m_str_actividad_codigo As String = ""
    Private m_str_descripcionDetallada As String = "0"
    Private m_dat_fechainicioPlaneada As Date = #1/1/1900#
    Private m_dat_fechainicioProyectada As Date = #1/1/1900#
    Private m_dat_fechaInicioReal As Date = #1/1/1900#
    Private m_dbl_duracion As Double = 0
    Private m_dat_fechaTerminacionPlaneada As Date = #1/1/1900#
    Private m_dat_fechaTerminacionProyectada As Date = #1/1/1900#
    Private m_dat_fechaTerminacionReal As Date = #1/1/1900#

    ''' <summary>
    ''' uid and eid are empty until the loading constructor reads them or f_strInsertar stores its
    ''' arguments. They have no public field, only the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set by both constructors. Every write of the activity itself sends it as the modifier, and
    ''' f_strInsertar also sends it as the creator. The ejecutor, etapa, hito and recursoFisico
    ''' methods take their user ids as arguments instead.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Serialization skips this field, so a deserialized object has m_db = Nothing. f_strInsertar,
    ''' f_strActualizar, f_strActivar, f_str_enlazarAuxiliares and the report methods re-create it;
    ''' every other instance method uses m_db as is and expects it to be set.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
 
    'devuelve el id unico universal del registro
    Function f_str_getUid() As String
        Return m_str_uid
    End Function

    'devuelve el id de registro global de la entidad
    Function f_str_getEid() As String
        ' Returns an empty string until the record has been loaded or f_strInsertar has stored the
        ' eid it was given.
        Return m_str_eid
    End Function

    'devuelve el id del usuario que modifica el objeto del registro
    Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    'constructor de la clase
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row whose id is p_id through reg_pro_actividad. m_db can be used here because
    ''' field initializers run before the constructor body. Only the first row is read. When no row
    ''' comes back, no error is raised and every field keeps its default, so a_int_id stays 0, which
    ''' callers can test to detect a missing record.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        Dim r_dtr As SqlClient.SqlDataReader = Nothing
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("reg_pro_actividad")
        ' The text given to GetSqlStringCommand is the procedure name, which is why CommandType is
        ' switched to StoredProcedure before parameters are added. The same pattern repeats in
        ' every method below.
        m_cmm.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, p_id)
        Try
            r_dtr = m_db.ExecuteReader(m_cmm)
            ' A false Read means no matching row. The Try block ends without touching any field.
            If r_dtr.Read() Then
                ' Each column is copied to both the a_ field and its m_ copy, so the object starts
                ' with no pending changes. A DBNull column is skipped and leaves the default in
                ' both. For example, a NULL fechaInicioReal leaves both at #1/1/1900#, so
                ' f_strActualizar will not send it until the caller changes a_dat_fechaInicioReal.
                If r_dtr("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = r_dtr("id")
                    m_int_id = r_dtr("id")
                End If
                ' uid and eid go only into private storage. They are never compared or sent by
                ' f_strActualizar.
                If r_dtr("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = r_dtr("uid")
                End If
                If r_dtr("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = r_dtr("eid")
                End If
                If r_dtr("active").GetType().ToString <> "System.DBNull" Then
                    ' The reader returns Object, and the assignment relies on VB's implicit
                    ' conversion. A column value that cannot convert to the field's type throws,
                    ' and the Catch below wraps the error.
                    a_bol_active = r_dtr("active")
                    m_bol_active = r_dtr("active")
                End If
                If r_dtr("actividad").GetType().ToString <> "System.DBNull" Then
                    a_str_actividad = r_dtr("actividad")
                    m_str_actividad = r_dtr("actividad")
                End If
                If r_dtr("actividad_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_actividad_codigo = r_dtr("actividad_codigo")
                    m_str_actividad_codigo = r_dtr("actividad_codigo")
                End If
                If r_dtr("descripcionDetallada").GetType().ToString <> "System.DBNull" Then
                    a_str_descripcionDetallada = r_dtr("descripcionDetallada")
                    m_str_descripcionDetallada = r_dtr("descripcionDetallada")
                End If
                If r_dtr("fechainicioPlaneada").GetType().ToString <> "System.DBNull" Then
                    a_dat_fechainicioPlaneada = r_dtr("fechainicioPlaneada")
                    m_dat_fechainicioPlaneada = r_dtr("fechainicioPlaneada")
                End If
                If r_dtr("fechainicioProyectada").GetType().ToString <> "System.DBNull" Then
                    a_dat_fechainicioProyectada = r_dtr("fechainicioProyectada")
                    m_dat_fechainicioProyectada = r_dtr("fechainicioProyectada")
                End If
                If r_dtr("fechaInicioReal").GetType().ToString <> "System.DBNull" Then
                    a_dat_fechaInicioReal = r_dtr("fechaInicioReal")
                    m_dat_fechaInicioReal = r_dtr("fechaInicioReal")
                End If
                ' A non-NULL duracion must convert to Double. Any numeric column type the
                ' procedure returns is narrowed or widened here.
                If r_dtr("duracion").GetType().ToString <> "System.DBNull" Then
                    a_dbl_duracion = r_dtr("duracion")
                    m_dbl_duracion = r_dtr("duracion")
                End If
                If r_dtr("fechaTerminacionPlaneada").GetType().ToString <> "System.DBNull" Then
                    a_dat_fechaTerminacionPlaneada = r_dtr("fechaTerminacionPlaneada")
                    m_dat_fechaTerminacionPlaneada = r_dtr("fechaTerminacionPlaneada")
                End If
                If r_dtr("fechaTerminacionProyectada").GetType().ToString <> "System.DBNull" Then
                    a_dat_fechaTerminacionProyectada = r_dtr("fechaTerminacionProyectada")
                    m_dat_fechaTerminacionProyectada = r_dtr("fechaTerminacionProyectada")
                End If
                If r_dtr("fechaTerminacionReal").GetType().ToString <> "System.DBNull" Then
                    a_dat_fechaTerminacionReal = r_dtr("fechaTerminacionReal")
                    m_dat_fechaTerminacionReal = r_dtr("fechaTerminacionReal")
                End If
                
            End If
        Catch ex As Exception
            ' The reader is closed before the wrapped exception is thrown. The Finally block
            ' checks IsClosed again, so it skips a second Close in that case.
            If Not r_dtr Is Nothing Then
                If Not r_dtr.IsClosed Then
                    r_dtr.Close()
                End If
            End If
            ' The message starts with the runtime type name, which differs from pro_actividad when
            ' a subclass is constructed. Only the original message text carries over into the new
            ' exception.
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            If Not r_dtr Is Nothing Then
                If Not r_dtr.IsClosed Then
                    r_dtr.Close()
                End If
            End If
        End Try

    End Sub

    'proceso de escritura de la clase mediante procedimientos almacenados
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim r_int_filasAfectadas As Integer
        Dim r_str_error As String = ""

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("upd_pro_actividad")
        m_cmm.CommandType = CommandType.StoredProcedure
        'si la propiedad y la propiedad copia son diferentes
        '   se escribe el dato en la base
        'siempre se pasa el id del registro que se va a actualizar
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, a_int_id)
        ' The m_ copies are set by the loading constructor and refreshed after a successful
        ' write, so a later call sends only fields changed since then. Example: an activity is
        ' loaded with actividad "A", actividad is
        ' set to "B" and the code is left alone; the command then carries only @p_id, @p_actividad
        ' and @p_id_usuario_Modifico.
        If a_bol_active <> m_bol_active Then
            ' f_strActivar does not refresh m_bol_active. After an activation, this call still
            ' sends @p_active whenever a_bol_active differs from the copy taken at load or at the
            ' last update.
            m_db.AddInParameter(m_cmm, "@p_active", DbType.Boolean, a_bol_active)
        End If
        ' VB string comparison treats Nothing and "" as equal. Setting a text field to Nothing
        ' when its copy is "" therefore sends nothing for that field.
        If a_str_actividad <> m_str_actividad Then
            m_db.AddInParameter(m_cmm, "@p_actividad", DbType.String, a_str_actividad)
        End If
        If a_str_actividad_codigo <> m_str_actividad_codigo Then
            m_db.AddInParameter(m_cmm, "@p_actividad_codigo", DbType.String, a_str_actividad_codigo)
        End If
        If a_str_descripcionDetallada <> m_str_descripcionDetallada Then
            m_db.AddInParameter(m_cmm, "@p_descripcionDetallada", DbType.String, a_str_descripcionDetallada)
        End If
        ' Dates compare by their full value, time of day included. For example, the same day with
        ' 10:00 instead of 00:00 counts as a change and is sent.
        If a_dat_fechainicioPlaneada <> m_dat_fechainicioPlaneada Then
            m_db.AddInParameter(m_cmm, "@p_fechainicioPlaneada", DbType.DateTime, a_dat_fechainicioPlaneada)
        End If
        If a_dat_fechainicioProyectada <> m_dat_fechainicioProyectada Then
            m_db.AddInParameter(m_cmm, "@p_fechainicioProyectada", DbType.DateTime, a_dat_fechainicioProyectada)
        End If
        If a_dat_fechaInicioReal <> m_dat_fechaInicioReal Then
            m_db.AddInParameter(m_cmm, "@p_fechaInicioReal", DbType.DateTime, a_dat_fechaInicioReal)
        End If
        If a_dbl_duracion <> m_dbl_duracion Then
            m_db.AddInParameter(m_cmm, "@p_duracion", DbType.Double, a_dbl_duracion)
        End If
        If a_dat_fechaTerminacionPlaneada <> m_dat_fechaTerminacionPlaneada Then
            m_db.AddInParameter(m_cmm, "@p_fechaTerminacionPlaneada", DbType.DateTime, a_dat_fechaTerminacionPlaneada)
        End If
        If a_dat_fechaTerminacionProyectada <> m_dat_fechaTerminacionProyectada Then
            m_db.AddInParameter(m_cmm, "@p_fechaTerminacionProyectada", DbType.DateTime, a_dat_fechaTerminacionProyectada)
        End If
        If a_dat_fechaTerminacionReal <> m_dat_fechaTerminacionReal Then
            m_db.AddInParameter(m_cmm, "@p_fechaTerminacionReal", DbType.DateTime, a_dat_fechaTerminacionReal)
        End If
        
        ' The modifier is the only parameter besides @p_id that is always sent. An update in which
        ' no field changed still runs the procedure with just these two.
        m_db.AddInParameter(m_cmm, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        'Ejecuta la instruccion SQL dentro de un Bloque Try para capturar errores
        Try
            ' With a transaction, the command runs on that transaction's connection and commit or
            ' rollback is left to the caller. Without one, the call stands on its own.
            If Not p_trn Is Nothing Then
                r_int_filasAfectadas = m_db.ExecuteNonQuery(m_cmm, p_trn)
            Else
                r_int_filasAfectadas = m_db.ExecuteNonQuery(m_cmm)
            End If
            ' The copies are refreshed only after ExecuteNonQuery returns, and regardless of the
            ' number of affected rows. When the call throws, the copies keep their old values, so
            ' the next call sends the same changed fields again.
            m_bol_active = a_bol_active
            m_str_actividad = a_str_actividad
            m_str_actividad_codigo = a_str_actividad_codigo
            m_str_descripcionDetallada = a_str_descripcionDetallada
            m_dat_fechainicioPlaneada = a_dat_fechainicioPlaneada
            m_dat_fechainicioProyectada = a_dat_fechainicioProyectada
            m_dat_fechaInicioReal = a_dat_fechaInicioReal
            m_dbl_duracion = a_dbl_duracion
            m_dat_fechaTerminacionPlaneada = a_dat_fechaTerminacionPlaneada
            m_dat_fechaTerminacionProyectada = a_dat_fechaTerminacionProyectada
            m_dat_fechaTerminacionReal = a_dat_fechaTerminacionReal
        Catch ex As Exception
            ' The error is returned as text, not thrown. Callers must treat any non-empty result
            ' as a failure.
            r_str_error = ex.Message
        End Try

        Return r_str_error

    End Function

    ''' <summary>
    ''' Inserts a new row with ins_pro_actividad and sends every field, changed or not, except
    ''' active. It returns "" on success, a fixed message when no row comes back, or the exception
    ''' message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim r_dtr As SqlClient.SqlDataReader = Nothing
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad")
        Dim r_str_error As String = ""

        ' uid and eid are stored before the command runs, so they stay on the object even when the
        ' insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(m_cmm, "@p_actividad", DbType.String, a_str_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_codigo", DbType.String, a_str_actividad_codigo)
        m_db.AddInParameter(m_cmm, "@p_descripcionDetallada", DbType.String, a_str_descripcionDetallada)
        m_db.AddInParameter(m_cmm, "@p_fechainicioPlaneada", DbType.DateTime, a_dat_fechainicioPlaneada)
        m_db.AddInParameter(m_cmm, "@p_fechainicioProyectada", DbType.DateTime, a_dat_fechainicioProyectada)
        m_db.AddInParameter(m_cmm, "@p_fechaInicioReal", DbType.DateTime, a_dat_fechaInicioReal)
        m_db.AddInParameter(m_cmm, "@p_duracion", DbType.Double, a_dbl_duracion)
        m_db.AddInParameter(m_cmm, "@p_fechaTerminacionPlaneada", DbType.DateTime, a_dat_fechaTerminacionPlaneada)
        m_db.AddInParameter(m_cmm, "@p_fechaTerminacionProyectada", DbType.DateTime, a_dat_fechaTerminacionProyectada)
        m_db.AddInParameter(m_cmm, "@p_fechaTerminacionReal", DbType.DateTime, a_dat_fechaTerminacionReal)
        ' The same user id is sent as creator and as modifier, since a new record has had no other
        ' editor.
        m_db.AddInParameter(m_cmm, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
 
        Try
            If Not p_trn Is Nothing Then
                ' ExecuteReader is used instead of ExecuteNonQuery because the procedure is
                ' expected to return the new id in a result row.
                r_dtr = m_db.ExecuteReader(m_cmm, p_trn)
            Else
                r_dtr = m_db.ExecuteReader(m_cmm)
            End If
            ' The first row's id column becomes a_int_id, and the m_ copies are left as they were.
            ' A later f_strActualizar on this object compares against the values the copies held
            ' before the insert. A NULL id raises a cast error, which ends up as the returned
            ' message.
            If r_dtr.Read() Then
                a_int_id = r_dtr("id")
            Else
                ' No row back is treated as a failed insert even though no exception was raised.
                ' a_int_id keeps its previous value.
                r_str_error = "No se insertó el registro"
            End If
        Catch ex As Exception
            r_str_error = ex.Message
        Finally
            ' The reader is closed on every path, including after a failed Read or a caught
            ' exception, so it is never left open when the method returns.
            If Not r_dtr Is Nothing Then
                If Not r_dtr.IsClosed Then
                    r_dtr.Close()
                End If
            End If
        End Try

        Return r_str_error

    End Function

    'proceso de activacion o desactivación registro
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim r_int_filasAfectadas As Integer
        Dim r_str_error As String = ""

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("act_pro_actividad")
        m_cmm.CommandType = CommandType.StoredProcedure
        ' As in f_strActualizar, a_int_id must already hold the record's id. With the default 0,
        ' the procedure receives id 0.
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(m_cmm, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                r_int_filasAfectadas = m_db.ExecuteNonQuery(m_cmm, p_trn)
            Else
                r_int_filasAfectadas = m_db.ExecuteNonQuery(m_cmm)
            End If
        Catch ex As Exception
            r_str_error = Me.GetType().Name & " - f_strActivar : " & ex.Message
        End Try

        Return r_str_error

    End Function

    ''' <summary>
    ''' Shared version of f_strActivar for callers that hold only an id and a flag as strings. It
    ''' always builds its own Database, so it works without an instance and does not depend on m_db.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As DbTransaction) As String

        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim r_int_filasAfectadas As Integer
        Dim r_str_error As String = ""

        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("act_pro_actividad")
        m_cmm.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try block. A non-numeric or out-of-range p_int_id therefore throws
        ' to the caller instead of coming back as a message.
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive. Any other value gives True, for example "1", "
        ' 0" or "".
        m_db.AddInParameter(m_cmm, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            ' p_trn has no default but may be Nothing. In that case the command runs on its own,
            ' as in the instance methods.
            If Not p_trn Is Nothing Then
                r_int_filasAfectadas = m_db.ExecuteNonQuery(m_cmm, p_trn)
            Else
                r_int_filasAfectadas = m_db.ExecuteNonQuery(m_cmm)
            End If
        Catch ex As Exception
            ' The prefix has no type name because the method is shared. Callers see only the
            ' method label and the database message.
            r_str_error = " - f_strActivarXID : " & ex.Message
        End Try

        Return r_str_error

    End Function

    ''' <summary>
    ''' Returns pro_actividad rows as a DataTable and throws a wrapped exception on any failure. The
    ''' eid chooses between the unscoped procedure and the _m variant.
    ''' </summary>
    Public Shared Function f_dttpro_actividades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim m_cmm As DbCommand
        Dim r_dts As New DataSet


        ' An empty p_str_eid selects sel_pro_actividades without @p_eid. VB also treats Nothing as
        ' equal to "", so Nothing takes this branch too.
        If p_str_eid = "" Then
            m_cmm = m_db.GetSqlStringCommand("sel_pro_actividades")
        Else
            m_cmm = m_db.GetSqlStringCommand("sel_pro_actividades_m")
            m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        End If

        m_cmm.CommandType = CommandType.StoredProcedure
        ' Filter, order and field list are sent only when non-empty. Their text passes unchanged
        ' to the procedure, and an omitted one is simply not sent.
        If p_str_filtro <> "" Then
            m_db.AddInParameter(m_cmm, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            m_db.AddInParameter(m_cmm, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            m_db.AddInParameter(m_cmm, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            ' Only the first result table is kept and renamed pro_actividad, for example so that
            ' it binds or serializes under that name. A result with no tables makes Tables(0)
            ' throw inside the Try, and the error is wrapped like any other.
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_dts.Tables(0).TableName = "pro_actividad"
            Return r_dts.Tables(0)
        Catch ex As Exception
            ' Only the message text carries over into the new exception.
            Throw New Exception("f_dttpro_actividades : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same eid switch as f_dttpro_actividades, but with no filter, order or field parameters. It
    ''' returns the first table of lis_pro_actividades or its _m variant, renamed pro_actividad.
    ''' </summary>
    Public Shared Function f_dttListapro_actividades(ByVal p_str_eid As String) As DataTable

        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim m_cmm As DbCommand
        Dim r_dts As New DataSet


        If p_str_eid = "" Then
            m_cmm = m_db.GetSqlStringCommand("lis_pro_actividades")
        Else
            m_cmm = m_db.GetSqlStringCommand("lis_pro_actividades_m")
            m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        End If

        m_cmm.CommandType = CommandType.StoredProcedure

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_dts.Tables(0).TableName = "pro_actividad"
            Return r_dts.Tables(0)
        Catch ex As Exception
            ' The exception text starts with a dash and the method name, without a type name,
            ' because the method is shared.
            Throw New Exception(" - f_dttListapro_actividades : " & ex.Message)
        End Try

    End Function


    'Funcion para traer los registros que componen el objeto respectivo
    Public Sub f_str_enlazarAuxiliares()

        Dim r_dst As New DataSet
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("reg_pro_actividad_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        ' a_int_id is read at call time, so call this method after the object has been loaded or
        ' inserted.
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, a_int_id)

        Try
            r_dst = m_db.ExecuteDataSet(m_cmm)
            If r_dst.Tables.Count = 1 Then
                If r_dst.Tables(0).Rows.Count = 1 Then
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try


    End Sub

    Public Function f_dtt_reporteActividades(ByVal p_str_eid As String) As DataTable

        Dim r_dts As New DataSet
        Dim m_cmm As DbCommand


        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        ' The empty-eid test works the same way in every report method below: "" or Nothing picks
        ' the plain procedure, and anything else picks the _m variant with @p_eid.
        If p_str_eid = "" Then
            m_cmm = m_db.GetSqlStringCommand("sel_pro_reporteActividadesXactividad")
        Else
            m_cmm = m_db.GetSqlStringCommand("sel_pro_reporteActividadesXactividad_m")
            m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        End If

        m_cmm.CommandType = CommandType.StoredProcedure
        ' @p_id_actividad is added after the eid parameter. With a_int_id still 0, the query runs
        ' for id 0 instead of failing.
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, a_int_id)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            ' The table is renamed pro_actividad whatever the report returns. Every report method
            ' uses the same name, so callers merging several results into one DataSet need to
            ' rename them.
            r_dts.Tables(0).TableName = "pro_actividad"
            Return r_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttreporteActividad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the physical resources linked to this activity through the XActividad procedure or
    ''' its _m variant, keyed by a_int_id. Errors are wrapped and thrown.
    ''' </summary>
    Public Function f_dtt_actividad_recursoFisicos(ByVal p_str_eid As String) As DataTable

        Dim r_dts As New DataSet
        Dim m_cmm As DbCommand


        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        If p_str_eid = "" Then
            m_cmm = m_db.GetSqlStringCommand("sel_pro_actividad_recursoFisicosXactividad")
        Else
            m_cmm = m_db.GetSqlStringCommand("sel_pro_actividad_recursoFisicosXactividad_m")
            m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        End If

        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, a_int_id)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            ' As in the other report methods, only the first table is returned. Extra result sets
            ' from the procedure are dropped.
            r_dts.Tables(0).TableName = "pro_actividad"
            Return r_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttactividad_recursoFisico : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the executors linked to this activity, keyed by a_int_id, with the same eid switch
    ''' and error wrapping as the other report methods.
    ''' </summary>
    Public Function f_dtt_actividad_ejecutores(ByVal p_str_eid As String) As DataTable

        Dim r_dts As New DataSet
        Dim m_cmm As DbCommand


        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        If p_str_eid = "" Then
            m_cmm = m_db.GetSqlStringCommand("sel_pro_actividad_ejecutoresXactividad")
        Else
            m_cmm = m_db.GetSqlStringCommand("sel_pro_actividad_ejecutoresXactividad_m")
            m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        End If

        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, a_int_id)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_dts.Tables(0).TableName = "pro_actividad"
            Return r_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttactividad_ejecutor : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the stages linked to this activity, keyed by a_int_id. The DataSet is not disposed,
    ''' and the returned table stays reachable through it.
    ''' </summary>
    Public Function f_dtt_actividad_etapas(ByVal p_str_eid As String) As DataTable

        Dim r_dts As New DataSet
        Dim m_cmm As DbCommand


        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        If p_str_eid = "" Then
            m_cmm = m_db.GetSqlStringCommand("sel_pro_actividad_etapasXactividad")
        Else
            m_cmm = m_db.GetSqlStringCommand("sel_pro_actividad_etapasXactividad_m")
            m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        End If

        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, a_int_id)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_dts.Tables(0).TableName = "pro_actividad"
            Return r_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttactividad_etapa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the milestones linked to this activity, keyed by a_int_id. It follows the same eid
    ''' switch and wrapped-exception pattern.
    ''' </summary>
    Public Function f_dtt_actividad_hitos(ByVal p_str_eid As String) As DataTable

        Dim r_dts As New DataSet
        Dim m_cmm As DbCommand


        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        If p_str_eid = "" Then
            m_cmm = m_db.GetSqlStringCommand("sel_pro_actividad_hitosXactividad")
        Else
            m_cmm = m_db.GetSqlStringCommand("sel_pro_actividad_hitosXactividad_m")
            m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        End If

        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, a_int_id)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_dts.Tables(0).TableName = "pro_actividad"
            Return r_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttactividad_hito : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the session data linked to this activity, keyed by a_int_id, from
    ''' sel_pro_SesionActividadesXactividad or its _m variant.
    ''' </summary>
    Public Function f_dtt_SesionActividades(ByVal p_str_eid As String) As DataTable

        Dim r_dts As New DataSet
        Dim m_cmm As DbCommand


        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        If p_str_eid = "" Then
            m_cmm = m_db.GetSqlStringCommand("sel_pro_SesionActividadesXactividad")
        Else
            m_cmm = m_db.GetSqlStringCommand("sel_pro_SesionActividadesXactividad_m")
            m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        End If

        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, a_int_id)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_dts.Tables(0).TableName = "pro_actividad"
            Return r_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttSesionActividad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs ins_pro_actividad_aux with a uid and the activity name and code taken from the
    ''' arguments, not from the object's fields. The command is built exactly as in
    ''' f_strInsertar_pro_actividad_aux, so the two give the same result for the same arguments.
    ''' </summary>
    Function f_strActualizar_pro_actividad_aux(p_str_uid As String, p_str_actividad As String, p_str_actividad_codigo As String) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_actividad", DbType.String, p_str_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_codigo", DbType.String, p_str_actividad_codigo)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            ' The answer is the v_count column of the first row of the last result table,
            ' converted implicitly to String. When that table has no rows, Rows(0) throws and the
            ' exception text is returned instead.
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            ' The DataSet is disposed only on the success path. After a failure it is left for the
            ' garbage collector.
            r_dts.Dispose()

        Catch ex As Exception
            ' Success and failure both come back as strings. Callers can tell a v_count from an
            ' exception text only by its content.
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    Function f_strInsertar_pro_actividad_aux(p_str_uid As String, p_str_actividad As String, p_str_actividad_codigo As String) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_actividad", DbType.String, p_str_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_codigo", DbType.String, p_str_actividad_codigo)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Sends one executor link to ins_pro_actividad_ejecutor. Every value comes from the arguments,
    ''' including the activity id, so the object's own a_int_id and user id play no part. The result
    ''' is v_count or the exception text.
    ''' </summary>
    Function f_strActualizar_pro_actividad_ejecutor(p_int_id As Integer,
                                                p_str_uid As String,
                                                p_str_eid As String,
                                                p_int_id_usuario_modifico As Integer,
                                                p_int_id_usuario_creo As Integer,
                                                p_str_fechaCreacion As String,
                                                p_str_actividad_ejecutor As String,
                                                p_int_id_ejecutores As Integer,
                                                p_int_id_actividad As Integer) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_ejecutor")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date travels as a string, so its format must be one the procedure can
        ' interpret. This method does no parsing.
        m_db.AddInParameter(m_cmm, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(m_cmm, "@p_actividad_ejecutor", DbType.String, p_str_actividad_ejecutor)
        m_db.AddInParameter(m_cmm, "@p_id_ejecutores", DbType.Int32, p_int_id_ejecutores)
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, p_int_id_actividad)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Builds the same ins_pro_actividad_ejecutor command as
    ''' f_strActualizar_pro_actividad_ejecutor, with the same parameters and the same
    ''' v_count-or-message result.
    ''' </summary>
    Function f_strInsertar_pro_actividad_ejecutor(p_int_id As Integer,
                                            p_str_uid As String,
                                            p_str_eid As String,
                                            p_int_id_usuario_modifico As Integer,
                                            p_int_id_usuario_creo As Integer,
                                            p_str_fechaCreacion As String,
                                            p_str_actividad_ejecutor As String,
                                            p_int_id_ejecutores As Integer,
                                            p_int_id_actividad As Integer) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_ejecutor")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(m_cmm, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(m_cmm, "@p_actividad_ejecutor", DbType.String, p_str_actividad_ejecutor)
        m_db.AddInParameter(m_cmm, "@p_id_ejecutores", DbType.Int32, p_int_id_ejecutores)
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, p_int_id_actividad)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Sends a uid plus the activity name and code and the executor name and code to
    ''' ins_pro_actividad_ejecutor_aux. The result is the last table's first v_count, or the
    ''' exception text.
    ''' </summary>
    Function f_strActualizar_pro_actividad_ejecutor_aux(p_str_uid As String, p_str_actividad_ejecutor_actividad_actividad As String, p_str_actividad_ejecutor_actividad_actividad_codigo As String, p_str_actividad_ejecutor_ejecutores_ejecutores As String, p_str_actividad_ejecutor_ejecutores_ejecutores_codigo As String) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_ejecutor_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_actividad_ejecutor_actividad_actividad", DbType.String, p_str_actividad_ejecutor_actividad_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_ejecutor_actividad_actividad_codigo", DbType.String, p_str_actividad_ejecutor_actividad_actividad_codigo)
        m_db.AddInParameter(m_cmm, "@p_actividad_ejecutor_ejecutores_ejecutores", DbType.String, p_str_actividad_ejecutor_ejecutores_ejecutores)
        m_db.AddInParameter(m_cmm, "@p_actividad_ejecutor_ejecutores_ejecutores_codigo", DbType.String, p_str_actividad_ejecutor_ejecutores_ejecutores_codigo)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Identical command and result handling to f_strActualizar_pro_actividad_ejecutor_aux. Either
    ''' can be called with the same five strings.
    ''' </summary>
    Function f_strInsertar_pro_actividad_ejecutor_aux(p_str_uid As String, p_str_actividad_ejecutor_actividad_actividad As String, p_str_actividad_ejecutor_actividad_actividad_codigo As String, p_str_actividad_ejecutor_ejecutores_ejecutores As String, p_str_actividad_ejecutor_ejecutores_ejecutores_codigo As String) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_ejecutor_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_actividad_ejecutor_actividad_actividad", DbType.String, p_str_actividad_ejecutor_actividad_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_ejecutor_actividad_actividad_codigo", DbType.String, p_str_actividad_ejecutor_actividad_actividad_codigo)
        m_db.AddInParameter(m_cmm, "@p_actividad_ejecutor_ejecutores_ejecutores", DbType.String, p_str_actividad_ejecutor_ejecutores_ejecutores)
        m_db.AddInParameter(m_cmm, "@p_actividad_ejecutor_ejecutores_ejecutores_codigo", DbType.String, p_str_actividad_ejecutor_ejecutores_ejecutores_codigo)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Sends one stage link to ins_pro_actividad_etapa with all values from the arguments, the
    ''' activity id included. It returns v_count from the last result table, or the exception text.
    ''' </summary>
    Function f_strActualizar_pro_actividad_etapa(p_int_id As Integer,
                                                p_str_uid As String,
                                                p_str_eid As String,
                                                p_int_id_usuario_modifico As Integer,
                                                p_int_id_usuario_creo As Integer,
                                                p_str_fechaCreacion As String,
                                                p_str_actividad_etapa As String,
                                                p_int_id_etapa As Integer,
                                                p_int_id_actividad As Integer) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_etapa")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' As with executors, the creation date is passed as a string and its format is left to the
        ' caller.
        m_db.AddInParameter(m_cmm, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(m_cmm, "@p_actividad_etapa", DbType.String, p_str_actividad_etapa)
        m_db.AddInParameter(m_cmm, "@p_id_etapa", DbType.Int32, p_int_id_etapa)
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, p_int_id_actividad)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Same procedure, parameters and result handling as f_strActualizar_pro_actividad_etapa.
    ''' </summary>
    Function f_strInsertar_pro_actividad_etapa(p_int_id As Integer,
                                            p_str_uid As String,
                                            p_str_eid As String,
                                            p_int_id_usuario_modifico As Integer,
                                            p_int_id_usuario_creo As Integer,
                                            p_str_fechaCreacion As String,
                                            p_str_actividad_etapa As String,
                                            p_int_id_etapa As Integer,
                                            p_int_id_actividad As Integer) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_etapa")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(m_cmm, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(m_cmm, "@p_actividad_etapa", DbType.String, p_str_actividad_etapa)
        m_db.AddInParameter(m_cmm, "@p_id_etapa", DbType.Int32, p_int_id_etapa)
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, p_int_id_actividad)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Sends a uid and the stage and activity names and codes to ins_pro_actividad_etapa_aux. It
    ''' returns v_count or the exception message.
    ''' </summary>
    Function f_strActualizar_pro_actividad_etapa_aux(p_str_uid As String, p_str_actividad_etapa_etapa_etapa As String, p_str_actividad_etapa_etapa_etapa_codigo As String, p_str_actividad_etapa_actividad_actividad As String, p_str_actividad_etapa_actividad_actividad_codigo As String) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_etapa_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_actividad_etapa_etapa_etapa", DbType.String, p_str_actividad_etapa_etapa_etapa)
        m_db.AddInParameter(m_cmm, "@p_actividad_etapa_etapa_etapa_codigo", DbType.String, p_str_actividad_etapa_etapa_etapa_codigo)
        m_db.AddInParameter(m_cmm, "@p_actividad_etapa_actividad_actividad", DbType.String, p_str_actividad_etapa_actividad_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_etapa_actividad_actividad_codigo", DbType.String, p_str_actividad_etapa_actividad_actividad_codigo)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Builds the same ins_pro_actividad_etapa_aux command as
    ''' f_strActualizar_pro_actividad_etapa_aux.
    ''' </summary>
    Function f_strInsertar_pro_actividad_etapa_aux(p_str_uid As String, p_str_actividad_etapa_etapa_etapa As String, p_str_actividad_etapa_etapa_etapa_codigo As String, p_str_actividad_etapa_actividad_actividad As String, p_str_actividad_etapa_actividad_actividad_codigo As String) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_etapa_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_actividad_etapa_etapa_etapa", DbType.String, p_str_actividad_etapa_etapa_etapa)
        m_db.AddInParameter(m_cmm, "@p_actividad_etapa_etapa_etapa_codigo", DbType.String, p_str_actividad_etapa_etapa_etapa_codigo)
        m_db.AddInParameter(m_cmm, "@p_actividad_etapa_actividad_actividad", DbType.String, p_str_actividad_etapa_actividad_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_etapa_actividad_actividad_codigo", DbType.String, p_str_actividad_etapa_actividad_actividad_codigo)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Sends one milestone link to ins_pro_actividad_hito with values taken only from the
    ''' arguments. It returns v_count from the last table's first row, or the exception text when
    ''' the call or the lookup fails.
    ''' </summary>
    Function f_strActualizar_pro_actividad_hito(p_int_id As Integer,
                                                p_str_uid As String,
                                                p_str_eid As String,
                                                p_int_id_usuario_modifico As Integer,
                                                p_int_id_usuario_creo As Integer,
                                                p_str_fechaCreacion As String,
                                                p_str_actividad_hito As String,
                                                p_int_id_hito As Integer,
                                                p_int_id_actividad As Integer) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_hito")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(m_cmm, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(m_cmm, "@p_actividad_hito", DbType.String, p_str_actividad_hito)
        m_db.AddInParameter(m_cmm, "@p_id_hito", DbType.Int32, p_int_id_hito)
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, p_int_id_actividad)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Same ins_pro_actividad_hito command and v_count handling as
    ''' f_strActualizar_pro_actividad_hito.
    ''' </summary>
    Function f_strInsertar_pro_actividad_hito(p_int_id As Integer,
                                            p_str_uid As String,
                                            p_str_eid As String,
                                            p_int_id_usuario_modifico As Integer,
                                            p_int_id_usuario_creo As Integer,
                                            p_str_fechaCreacion As String,
                                            p_str_actividad_hito As String,
                                            p_int_id_hito As Integer,
                                            p_int_id_actividad As Integer) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_hito")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(m_cmm, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(m_cmm, "@p_actividad_hito", DbType.String, p_str_actividad_hito)
        m_db.AddInParameter(m_cmm, "@p_id_hito", DbType.Int32, p_int_id_hito)
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, p_int_id_actividad)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Sends a uid and the milestone and activity names and codes to ins_pro_actividad_hito_aux. It
    ''' returns v_count or the exception text.
    ''' </summary>
    Function f_strActualizar_pro_actividad_hito_aux(p_str_uid As String, p_str_actividad_hito_hito_hito As String, p_str_actividad_hito_hito_hito_codigo As String, p_str_actividad_hito_actividad_actividad As String, p_str_actividad_hito_actividad_actividad_codigo As String) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_hito_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_actividad_hito_hito_hito", DbType.String, p_str_actividad_hito_hito_hito)
        m_db.AddInParameter(m_cmm, "@p_actividad_hito_hito_hito_codigo", DbType.String, p_str_actividad_hito_hito_hito_codigo)
        m_db.AddInParameter(m_cmm, "@p_actividad_hito_actividad_actividad", DbType.String, p_str_actividad_hito_actividad_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_hito_actividad_actividad_codigo", DbType.String, p_str_actividad_hito_actividad_actividad_codigo)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Builds the same ins_pro_actividad_hito_aux command as
    ''' f_strActualizar_pro_actividad_hito_aux.
    ''' </summary>
    Function f_strInsertar_pro_actividad_hito_aux(p_str_uid As String, p_str_actividad_hito_hito_hito As String, p_str_actividad_hito_hito_hito_codigo As String, p_str_actividad_hito_actividad_actividad As String, p_str_actividad_hito_actividad_actividad_codigo As String) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_hito_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_actividad_hito_hito_hito", DbType.String, p_str_actividad_hito_hito_hito)
        m_db.AddInParameter(m_cmm, "@p_actividad_hito_hito_hito_codigo", DbType.String, p_str_actividad_hito_hito_hito_codigo)
        m_db.AddInParameter(m_cmm, "@p_actividad_hito_actividad_actividad", DbType.String, p_str_actividad_hito_actividad_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_hito_actividad_actividad_codigo", DbType.String, p_str_actividad_hito_actividad_actividad_codigo)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Sends one physical-resource link to ins_pro_actividad_recursoFisico. Unlike the other link
    ''' methods, it adds a duration and a quantity, and it returns v_count or the exception text.
    ''' </summary>
    Function f_strActualizar_pro_actividad_recursoFisico(p_int_id As Integer,
                                                p_str_uid As String,
                                                p_str_eid As String,
                                                p_int_id_usuario_modifico As Integer,
                                                p_int_id_usuario_creo As Integer,
                                                p_str_fechaCreacion As String,
                                                p_str_actividad_recursoFisico As String,
                                                p_str_duracion As String,
                                                p_int_cantidad As Integer,
                                                p_int_id_recursoFisico As Integer,
                                                p_int_id_actividad As Integer) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_recursoFisico")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(m_cmm, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(m_cmm, "@p_actividad_recursoFisico", DbType.String, p_str_actividad_recursoFisico)
        ' The resource duration goes out as a string, while the activity's own duration is a
        ' Double. Any numeric format in p_str_duracion is passed through unchecked.
        m_db.AddInParameter(m_cmm, "@p_duracion", DbType.String, p_str_duracion)
        m_db.AddInParameter(m_cmm, "@p_cantidad", DbType.Int32, p_int_cantidad)
        m_db.AddInParameter(m_cmm, "@p_id_recursoFisico", DbType.Int32, p_int_id_recursoFisico)
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, p_int_id_actividad)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Same ins_pro_actividad_recursoFisico command, eleven parameters and result handling as
    ''' f_strActualizar_pro_actividad_recursoFisico.
    ''' </summary>
    Function f_strInsertar_pro_actividad_recursoFisico(p_int_id As Integer,
                                            p_str_uid As String,
                                            p_str_eid As String,
                                            p_int_id_usuario_modifico As Integer,
                                            p_int_id_usuario_creo As Integer,
                                            p_str_fechaCreacion As String,
                                            p_str_actividad_recursoFisico As String,
                                            p_str_duracion As String,
                                            p_int_cantidad As Integer,
                                            p_int_id_recursoFisico As Integer,
                                            p_int_id_actividad As Integer) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_recursoFisico")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(m_cmm, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(m_cmm, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(m_cmm, "@p_actividad_recursoFisico", DbType.String, p_str_actividad_recursoFisico)
        m_db.AddInParameter(m_cmm, "@p_duracion", DbType.String, p_str_duracion)
        m_db.AddInParameter(m_cmm, "@p_cantidad", DbType.Int32, p_int_cantidad)
        m_db.AddInParameter(m_cmm, "@p_id_recursoFisico", DbType.Int32, p_int_id_recursoFisico)
        m_db.AddInParameter(m_cmm, "@p_id_actividad", DbType.Int32, p_int_id_actividad)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Sends a uid and the resource and activity names and codes to
    ''' ins_pro_actividad_recursoFisico_aux. It returns v_count or the exception message.
    ''' </summary>
    Function f_strActualizar_pro_actividad_recursoFisico_aux(p_str_uid As String, p_str_actividad_recursoFisico_recursoFisico_recursoFisico As String, p_str_actividad_recursoFisico_recursoFisico_recursoFisico_codigo As String, p_str_actividad_recursoFisico_actividad_actividad As String, p_str_actividad_recursoFisico_actividad_actividad_codigo As String) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_recursoFisico_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_actividad_recursoFisico_recursoFisico_recursoFisico", DbType.String, p_str_actividad_recursoFisico_recursoFisico_recursoFisico)
        m_db.AddInParameter(m_cmm, "@p_actividad_recursoFisico_recursoFisico_recursoFisico_codigo", DbType.String, p_str_actividad_recursoFisico_recursoFisico_recursoFisico_codigo)
        m_db.AddInParameter(m_cmm, "@p_actividad_recursoFisico_actividad_actividad", DbType.String, p_str_actividad_recursoFisico_actividad_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_recursoFisico_actividad_actividad_codigo", DbType.String, p_str_actividad_recursoFisico_actividad_actividad_codigo)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

    ''' <summary>
    ''' Builds the same ins_pro_actividad_recursoFisico_aux command as
    ''' f_strActualizar_pro_actividad_recursoFisico_aux. Like every link method, it uses m_db as it
    ''' stands.
    ''' </summary>
    Function f_strInsertar_pro_actividad_recursoFisico_aux(p_str_uid As String, p_str_actividad_recursoFisico_recursoFisico_recursoFisico As String, p_str_actividad_recursoFisico_recursoFisico_recursoFisico_codigo As String, p_str_actividad_recursoFisico_actividad_actividad As String, p_str_actividad_recursoFisico_actividad_actividad_codigo As String) As String

        Dim r_dts As New DataSet
        Dim r_str_retorno As String = ""
        Dim m_cmm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_recursoFisico_aux")
        m_cmm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_cmm, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_cmm, "@p_actividad_recursoFisico_recursoFisico_recursoFisico", DbType.String, p_str_actividad_recursoFisico_recursoFisico_recursoFisico)
        m_db.AddInParameter(m_cmm, "@p_actividad_recursoFisico_recursoFisico_recursoFisico_codigo", DbType.String, p_str_actividad_recursoFisico_recursoFisico_recursoFisico_codigo)
        m_db.AddInParameter(m_cmm, "@p_actividad_recursoFisico_actividad_actividad", DbType.String, p_str_actividad_recursoFisico_actividad_actividad)
        m_db.AddInParameter(m_cmm, "@p_actividad_recursoFisico_actividad_actividad_codigo", DbType.String, p_str_actividad_recursoFisico_actividad_actividad_codigo)

        Try
            r_dts = m_db.ExecuteDataSet(m_cmm)
            r_str_retorno = r_dts.Tables(r_dts.Tables.Count - 1).Rows(0).Item("v_count")
            r_dts.Dispose()

        Catch ex As Exception
            r_str_retorno = ex.Message
        End Try

        Return r_str_retorno

    End Function

End Class
End Namespace
