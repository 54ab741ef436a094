Imports capadatos.conexion
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports capadatos
Imports capadatos.comunes.clases
Namespace capadatos.samm_datos
    ''' <summary>
    ''' Holds one project document. Public a_ fields are for editing, a private m_ snapshot is used
    ''' for change detection, and a per-instance Database object runs the stored procedures. A
    ''' caller builds an instance with either constructor, edits a_ fields, then calls
    ''' f_strInsertar, f_strActualizar or f_strActivar. Shared methods list records without an
    ''' instance. Instance methods read child rows for a_int_id or write child and auxiliary rows
    ''' from their own arguments.
    ''' </summary>
    <Serializable()> _
Public Class doc_documento_proyecto
    Inherits doc_documento
    ''' <summary>
    ''' The public a_ fields hold the values callers edit. The private m_ fields below keep the
    ''' values as loaded, so f_strActualizar can send only what changed. Both sets start with the
    ''' same defaults ("0", 1/1/1900, 0), so on an instance that was never loaded nothing counts as
    ''' changed until a caller assigns an a_ field.
    ''' </summary>
    Public a_str_documento_proyecto As String = ""
    ''' <summary>
    ''' Text fields start as "0", not "". f_strInsertar sends a_ values without checking them, so a
    ''' new record saved without setting nombre or descripcion stores "0".
    ''' </summary>
    Public a_str_nombre As String = "0"
    ''' <summary>
    ''' Both estimated dates start at 1/1/1900. An insert that never sets them sends that date as a
    ''' real DateTime value, not as a null.
    ''' </summary>
    Public a_dat_fechaInicioEstimada As Date = #1/1/1900#
    Public a_dat_fechaFinEstimada As Date = #1/1/1900#
    Public a_str_descripcion As String = "0"
    ''' <summary>
    ''' The budget starts at 0 and is sent as a Double. The update compares it exactly against
    ''' m_dbl_presupuesto.
    ''' </summary>
    Public a_dbl_presupuesto As Double = 0
    ''' <summary>
    ''' The m_ snapshot is written only by the loading constructor. Neither f_strActualizar nor
    ''' f_strInsertar refreshes it, so after a successful update a second call resends the same
    ''' changes.
    ''' </summary>
    Private m_str_documento_proyecto As String = ""
    ''' <summary>
    ''' Each m_ default equals the matching a_ default. On a fresh instance, assigning an a_ field
    ''' its default value still counts as no change.
    ''' </summary>
    Private m_str_nombre As String = "0"
    Private m_dat_fechaInicioEstimada As Date = #1/1/1900#
    Private m_dat_fechaFinEstimada As Date = #1/1/1900#
    Private m_str_descripcion As String = "0"
    Private m_dbl_presupuesto As Double = 0
    ''' <summary>
    ''' uid and eid have no public setter. They are exposed only through f_str_getUid and
    ''' f_str_getEid, and f_strActualizar never sends them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set once by whichever constructor runs and never changed afterwards. Every write built from
    ''' instance state reports it as the modifying user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' m_db is skipped on serialization, so a deserialized instance has m_db = Nothing. Only
    ''' f_strInsertar recreates it; every other instance method uses m_db directly and needs an
    ''' instance built by a constructor.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database
    ''' <summary>
    ''' uid and eid stay empty until the loading constructor finds them or f_strInsertar sets them.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    ''' <summary>
    ''' Returns the user id passed to the constructor. No method reassigns it, so it is stable for
    ''' the life of the instance.
    ''' </summary>
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
    ''' <summary>
    ''' Builds an instance for a new record without reading anything. The user id is kept as creator
    ''' and modifier for f_strInsertar and as modifier for later writes.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' The base doc_documento is initialised first with the same user id, before this class
        ' creates its own m_db.
        MyBase.New(p_int_idUsuarioModifico)
        ' Each instance gets its own Database object from the configured connection string.
        ' Connections are opened by the Execute calls, not here.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' Stored so that f_strInsertar can send it as both creator and modifier, and
        ' f_strActualizar and f_strActivar as modifier.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one project document by id through reg_doc_documento_proyecto. The user id is kept as
    ''' the modifier reported on later writes.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        ' The base constructor receives the id and user first. The project-specific columns are
        ' then read here with a separate call to reg_doc_documento_proyecto.
        MyBase.New(p_id, p_int_idUsuarioModifico)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' Starts as Nothing so the Catch and Finally blocks can tell whether ExecuteReader
        ' returned a reader before the failure.
        Dim dtr As SqlDataReader = Nothing
        ' GetSqlStringCommand is used for every call, but CommandType is then set to
        ' StoredProcedure, so the text is taken as a procedure name.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_proyecto")
        dbc.CommandType = CommandType.StoredProcedure
        ' The user id is kept before the read runs, matching the first constructor.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        ' The id is the only input to the read procedure. A value such as 0 that matches no row
        ' leaves the instance at its defaults, as described below.
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_id)
        Try
            ' The reader is filled by reg_doc_documento_proyecto, and the columns below are taken
            ' from it by name.
            dtr = m_db.ExecuteReader(dbc)
            ' Only the first row is read. If no row matches p_id, nothing here is assigned, no
            ' error is raised and the fields set in this block keep their defaults.
            If dtr.Read Then
                ' A null column leaves the field at its declared default in both a_ and m_, so it
                ' still compares as unchanged. Each non-null value is copied to a_ and m_ together
                ' for the same reason.
                If dtr("id").GetType.ToString <> "System.DBNull" Then a_int_id = dtr("id") : m_int_id = a_int_id
                ' uid and eid go only to the private fields. There is no a_ copy, so nothing a
                ' caller does can mark them as changed.
                If dtr("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = dtr("uid")
                If dtr("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = dtr("eid")
                ' The active flag is inherited. Filling both copies keeps f_strActualizar from
                ' sending @p_active unless a caller flips a_bol_active afterwards.
                If dtr("active").GetType.ToString <> "System.DBNull" Then a_bol_active = dtr("active") : m_bol_active = a_bol_active
                ' This column name contains a dot and must match the result set exactly. A missing
                ' column makes the reader indexer throw, which surfaces as the wrapped exception
                ' below.
                If dtr("documento.proyecto").GetType.ToString <> "System.DBNull" Then a_str_documento_proyecto = dtr("documento.proyecto") : m_str_documento_proyecto = a_str_documento_proyecto
                ' The column value is converted implicitly to String. A name stored as "Obra
                ' norte" ends up in both a_str_nombre and m_str_nombre.
                If dtr("nombre").GetType.ToString <> "System.DBNull" Then a_str_nombre = dtr("nombre") : m_str_nombre = a_str_nombre
                ' Implicit conversion to Date. A column value that cannot convert throws here and
                ' is reported through the wrapped exception.
                If dtr("fechaInicioEstimada").GetType.ToString <> "System.DBNull" Then a_dat_fechaInicioEstimada = dtr("fechaInicioEstimada") : m_dat_fechaInicioEstimada = a_dat_fechaInicioEstimada
                ' Same rule as the start date. A null end date leaves both copies at 1/1/1900.
                If dtr("fechaFinEstimada").GetType.ToString <> "System.DBNull" Then a_dat_fechaFinEstimada = dtr("fechaFinEstimada") : m_dat_fechaFinEstimada = a_dat_fechaFinEstimada
                ' A null description keeps "0" in both copies, so the update does not send it
                ' unless a caller changes it.
                If dtr("descripcion").GetType.ToString <> "System.DBNull" Then a_str_descripcion = dtr("descripcion") : m_str_descripcion = a_str_descripcion
                ' The budget is converted to Double. A stored 1500.25 becomes 1500.25 in both
                ' copies and compares as equal until edited.
                If dtr("presupuesto").GetType.ToString <> "System.DBNull" Then a_dbl_presupuesto = dtr("presupuesto") : m_dbl_presupuesto = a_dbl_presupuesto
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, and Finally checks again. IsClosed guards
            ' both places, so the reader is closed once whichever path runs.
            If Not dtr Is Nothing Then If Not dtr.IsClosed Then dtr.Close()
            ' Only the message of the original exception is kept, prefixed with the class name;
            ' its type and stack trace are not attached.
            Throw New Exception(MyClass.GetType.Name + "- New   : " + ex.Message)
        Finally
            ' Runs on success too. This is the only place the reader is closed when no exception
            ' occurs.
            If Not dtr Is Nothing Then If Not dtr.IsClosed Then dtr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the record identified by a_int_id. Only changed project fields are sent, together
    ''' with the modifier and the inherited document fields.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lint_resultado As Integer
        ' Stays "" unless the Catch block replaces it with the database error text.
        Dim lstr_resultado As String = ""
        ' The update procedure receives @p_id and the modifier on every call, but only the project
        ' fields that differ from the snapshot.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("upd_doc_documento_proyecto")
        dbc.CommandType = CommandType.StoredProcedure
        ' The target row comes from the editable a_int_id, not from m_int_id. Changing a_int_id
        ' after loading writes to a different row.
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)
        ' A field counts as changed when its public a_ value differs from the m_ snapshot. An
        ' unchanged field adds no parameter at all, so upd_doc_documento_proyecto has to accept
        ' each of these parameters as optional.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, a_bol_active)
        ' Example: loaded "P-01" and a_str_documento_proyecto still "P-01" means no parameter. Set
        ' to "P-02", @p_documento_proyecto is sent with "P-02".
        If a_str_documento_proyecto <> m_str_documento_proyecto Then m_db.AddInParameter(dbc, "@p_documento_proyecto", DbType.String, a_str_documento_proyecto)
        ' Example: loaded name "Obra A", caller sets "Obra B", so @p_nombre carries "Obra B".
        ' Setting it back to "Obra A" sends nothing.
        If a_str_nombre <> m_str_nombre Then m_db.AddInParameter(dbc, "@p_nombre", DbType.String, a_str_nombre)
        ' Date inequality compares the full value including time of day. A date that differs only
        ' by hours from the loaded one is still sent.
        If a_dat_fechaInicioEstimada <> m_dat_fechaInicioEstimada Then m_db.AddInParameter(dbc, "@p_fechaInicioEstimada", DbType.DateTime, a_dat_fechaInicioEstimada)
        ' Same rule as the start date, against m_dat_fechaFinEstimada.
        If a_dat_fechaFinEstimada <> m_dat_fechaFinEstimada Then m_db.AddInParameter(dbc, "@p_fechaFinEstimada", DbType.DateTime, a_dat_fechaFinEstimada)
        ' String comparison here is exact, so a change of case alone, such as "obra" to "Obra", is
        ' sent.
        If a_str_descripcion <> m_str_descripcion Then m_db.AddInParameter(dbc, "@p_descripcion", DbType.String, a_str_descripcion)
        ' The budget is compared exactly as a Double, so any difference, however small, sends
        ' @p_presupuesto.
        If a_dbl_presupuesto <> m_dbl_presupuesto Then m_db.AddInParameter(dbc, "@p_presupuesto", DbType.Double, a_dbl_presupuesto)
        ' The modifier and every inherited document field below are always sent, with whatever
        ' values the instance holds at the moment of the call.
        m_db.AddInParameter(dbc, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' The inherited document fields start here. They are listed in the same order as in
        ' f_strInsertar, and each is added on every update.
        m_db.AddInParameter(dbc, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
        m_db.AddInParameter(dbc, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
        m_db.AddInParameter(dbc, "@p_prefijo", DbType.String, a_str_prefijo)
        m_db.AddInParameter(dbc, "@p_subtotal", DbType.Double, a_dbl_subtotal)
        m_db.AddInParameter(dbc, "@p_descuento", DbType.Double, a_dbl_descuento)
        m_db.AddInParameter(dbc, "@p_iva", DbType.Double, a_dbl_iva)
        m_db.AddInParameter(dbc, "@p_total", DbType.Double, a_dbl_total)
        m_db.AddInParameter(dbc, "@p_costo", DbType.Double, a_dbl_costo)
        m_db.AddInParameter(dbc, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
        m_db.AddInParameter(dbc, "@p_trm", DbType.Double, a_dbl_trm)
        ' The four document dates are sent as DateTime with whatever value the inherited fields
        ' hold at call time.
        m_db.AddInParameter(dbc, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
        m_db.AddInParameter(dbc, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
        m_db.AddInParameter(dbc, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
        m_db.AddInParameter(dbc, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
        ' The related ids that follow are sent as Int32 exactly as held.
        m_db.AddInParameter(dbc, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
        m_db.AddInParameter(dbc, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
        m_db.AddInParameter(dbc, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(dbc, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
        m_db.AddInParameter(dbc, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
        m_db.AddInParameter(dbc, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
        m_db.AddInParameter(dbc, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(dbc, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
        ' The planned amounts are sent as Double alongside the actual amounts added above.
        m_db.AddInParameter(dbc, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
        m_db.AddInParameter(dbc, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
        m_db.AddInParameter(dbc, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
        m_db.AddInParameter(dbc, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
        m_db.AddInParameter(dbc, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
        ' The assigned and in-use user ids are the last inherited fields. The command is complete
        ' after this line.
        m_db.AddInParameter(dbc, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
        m_db.AddInParameter(dbc, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)
        ' Only execution is guarded. Building the command above is outside the Try, so a failure
        ' there throws instead of returning text.
        Try
            ' With a transaction the command runs on that transaction's connection; without one
            ' the block uses a connection of its own. The affected row count is not checked, so an
            ' id that matches no row still returns "".
            If p_trn IsNot Nothing Then lint_resultado = m_db.ExecuteNonQuery(dbc, p_trn) Else lint_resultado = m_db.ExecuteNonQuery(dbc)
        Catch ex As Exception
            ' Errors are returned as text, not thrown. "" means success, and anything else is the
            ' database message, without the class name that f_strActivar adds.
            lstr_resultado = ex.Message
        End Try
        ' "" on success, otherwise the raw exception message. A caller must compare against "" to
        ' know the outcome.
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Creates a new project document. The caller supplies uid and eid, and every project and
    ''' inherited field is sent as it stands, without comparing to the snapshot. The prepared
    ''' command is handed to the inherited f_str_crearDocumento for execution.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Recreates the database object for an instance whose m_db was lost through serialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dtr As SqlDataReader = Nothing
        ' ins_doc_documento_proyecto is the insert procedure. Its command is only built here and
        ' is run by the inherited method.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto")
        Dim lstr_resultado As String = ""
        ' uid and eid are stored on the instance before the call, so they stay set even when the
        ' insert fails.
        m_str_eid = p_str_eid : m_str_uid = p_str_uid
        ' CommandType is set after the uid and eid assignment. The text is still taken as a
        ' procedure name when the command runs.
        dbc.CommandType = CommandType.StoredProcedure
        ' Read from the instance fields just assigned, so the parameter and f_str_getUid report
        ' the same value.
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, m_str_eid)
        ' Unlike the update, project fields are sent unconditionally. An instance never edited
        ' sends "0" for the text fields, 1/1/1900 for the dates and 0 for the budget.
        m_db.AddInParameter(dbc, "@p_documento_proyecto", DbType.String, a_str_documento_proyecto)
        m_db.AddInParameter(dbc, "@p_nombre", DbType.String, a_str_nombre)
        m_db.AddInParameter(dbc, "@p_fechaInicioEstimada", DbType.DateTime, a_dat_fechaInicioEstimada)
        m_db.AddInParameter(dbc, "@p_fechaFinEstimada", DbType.DateTime, a_dat_fechaFinEstimada)
        m_db.AddInParameter(dbc, "@p_descripcion", DbType.String, a_str_descripcion)
        m_db.AddInParameter(dbc, "@p_presupuesto", DbType.Double, a_dbl_presupuesto)
        ' The inherited document fields follow, with the same names and types as in
        ' f_strActualizar.
        m_db.AddInParameter(dbc, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
        m_db.AddInParameter(dbc, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
        m_db.AddInParameter(dbc, "@p_prefijo", DbType.String, a_str_prefijo)
        m_db.AddInParameter(dbc, "@p_subtotal", DbType.Double, a_dbl_subtotal)
        m_db.AddInParameter(dbc, "@p_descuento", DbType.Double, a_dbl_descuento)
        m_db.AddInParameter(dbc, "@p_iva", DbType.Double, a_dbl_iva)
        m_db.AddInParameter(dbc, "@p_total", DbType.Double, a_dbl_total)
        m_db.AddInParameter(dbc, "@p_costo", DbType.Double, a_dbl_costo)
        m_db.AddInParameter(dbc, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
        m_db.AddInParameter(dbc, "@p_trm", DbType.Double, a_dbl_trm)
        m_db.AddInParameter(dbc, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
        m_db.AddInParameter(dbc, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
        m_db.AddInParameter(dbc, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
        m_db.AddInParameter(dbc, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
        m_db.AddInParameter(dbc, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
        m_db.AddInParameter(dbc, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
        m_db.AddInParameter(dbc, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(dbc, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
        m_db.AddInParameter(dbc, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
        m_db.AddInParameter(dbc, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
        m_db.AddInParameter(dbc, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(dbc, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
        ' The planned amounts are sent as Double, as in the update.
        m_db.AddInParameter(dbc, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
        m_db.AddInParameter(dbc, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
        m_db.AddInParameter(dbc, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
        m_db.AddInParameter(dbc, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
        m_db.AddInParameter(dbc, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
        m_db.AddInParameter(dbc, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
        m_db.AddInParameter(dbc, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)
        ' The same user id is sent as creator and as last modifier of the new record.
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        ' The modifier parameter is spelled @p_id_usuario_modifico here, while f_strActualizar
        ' uses @p_id_usuario_Modifico.
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' The command and the optional transaction are handed to the inherited
        ' f_str_crearDocumento, and its result is returned unchanged.
        Return f_str_crearDocumento(dbc, p_trn)
    End Function
    ''' <summary>
    ''' Sends a_bol_active as it stands, whether or not it differs from the loaded value, and sends
    ''' no other project field. Errors come back as text prefixed with the class and method name; ""
    ''' means success.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lint_resultado As Integer
        Dim lstr_resultado As String = ""
        ' act_doc_documento_proyecto is shared with the shared f_strActivarXID. Both send the same
        ' three parameters.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("act_doc_documento_proyecto")
        dbc.CommandType = CommandType.StoredProcedure
        ' The row is chosen by a_int_id. An instance built with the one-argument constructor
        ' targets whatever id the caller has assigned, or 0 if none.
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)
        ' The flag sent is a_bol_active, so the caller sets it before calling. m_bol_active is
        ' neither read nor updated here.
        m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, a_bol_active)
        ' The modifier is the user given to the constructor, not one passed to this call.
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With p_trn the call joins the caller's transaction and connection. Without it, the
            ' block opens and closes its own connection.
            If Not p_trn Is Nothing Then lint_resultado = m_db.ExecuteNonQuery(dbc, p_trn) Else lint_resultado = m_db.ExecuteNonQuery(dbc)
        Catch ex As Exception
            ' Example result: "doc_documento_proyecto - f_strActivar : " followed by the database
            ' message. GetType gives the runtime type, so a derived class's name would appear
            ' instead.
            lstr_resultado = MyClass.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Shared variant for callers without an instance. It creates its own database object and takes
    ''' the id and the flag as strings. p_trn must be passed but may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        ' The affected row count is received but not examined, so an id that matches no row still
        ' returns "".
        Dim lint_resultado As Integer
        Dim lstr_resultado As String = ""
        ' A local Database object named like the instance field. The method is Shared, so it
        ' cannot reach any instance's m_db.
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("act_doc_documento_proyecto")
        dbc.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id such as "abc" throws to the caller instead
        ' of coming back as text like the database errors do.
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive. "0" gives False, while "1", "", "false" and
        ' "no" all give True.
        m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        ' The modifying user comes from the argument, unlike f_strActivar, which uses the instance
        ' value.
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            ' Same transaction rule as f_strActivar: the caller's transaction when given,
            ' otherwise a connection of the block's own.
            If Not p_trn Is Nothing Then lint_resultado = m_db.ExecuteNonQuery(dbc, p_trn) Else lint_resultado = m_db.ExecuteNonQuery(dbc)
        Catch ex As Exception
            ' Unlike f_strActivar, the message carries no class name, only the method name.
            lstr_resultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Lists project documents as a DataTable. The eid selects between the plain and the _m
    ''' procedure, and filter, order and field list are passed only when non-empty. Any failure is
    ''' thrown with the method name prefixed.
    ''' </summary>
    Public Shared Function f_dttdoc_documento_proyectos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        ' Replaced by the result of ExecuteDataSet, so its initial contents never reach the
        ' caller.
        Dim dst As New DataSet
        ' A new Database object is created on each call from the configured connection string.
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbc As DbCommand
        ' In Visual Basic a Nothing string compares equal to "", so both select the procedure
        ' without the _m suffix. Any other value selects the _m variant and is passed as @p_eid.
        If p_str_eid = "" Then
            ' With an empty or Nothing eid, no @p_eid parameter is added at all.
            dbc = m_db.GetSqlStringCommand("sel_doc_documento_proyectos")
        Else
            ' The _m variant is the only one that receives @p_eid.
            dbc = m_db.GetSqlStringCommand("sel_doc_documento_proyectos_m")
            ' The eid is passed as a string exactly as received.
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        ' Setting CommandType after adding @p_eid is harmless, because parameters are kept apart
        ' from the command type.
        dbc.CommandType = CommandType.StoredProcedure
        ' An empty or Nothing filter, order or field list adds no parameter. Non-empty strings are
        ' passed to the procedure exactly as given.
        If p_str_filtro <> "" Then m_db.AddInParameter(dbc, "@p_filtro", DbType.String, p_str_filtro)
        ' The order text is passed as given and is not checked here.
        If p_str_orden <> "" Then m_db.AddInParameter(dbc, "@p_orden", DbType.String, p_str_orden)
        ' The field list is likewise passed unchanged when non-empty.
        If p_str_campos <> "" Then m_db.AddInParameter(dbc, "@p_campos", DbType.String, p_str_campos)
        Try
            ' Only the first result set is used below. Any further tables returned by the
            ' procedure stay in the DataSet and are not handed back.
            dst = m_db.ExecuteDataSet(dbc)
            ' This table is named "doc_documento.proyecto" with a dot, while
            ' f_dttListadoc_documento_proyectos names its table with an underscore. Code that
            ' looks tables up by name must use the exact one. If the procedure returns no result
            ' set, Tables(0) throws and the error is wrapped below.
            dst.Tables(0).TableName = "doc_documento.proyecto"
            ' The returned table still belongs to dst. Adding it to another DataSet would need a
            ' copy or removal first.
            Return (dst.Tables(0))
        Catch ex As Exception
            ' Listing errors are thrown, unlike the write methods, which return their message as
            ' text.
            Throw New Exception("f_dttdoc_documento.proyectos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same eid rule as f_dttdoc_documento_proyectos but takes no filter, order or
    ''' field list. Errors are thrown with the method name.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_proyectos(ByVal p_str_eid As String) As DataTable
        ' Same DataSet handling as f_dttdoc_documento_proyectos.
        Dim dst As New DataSet
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbc As DbCommand
        If p_str_eid = "" Then
            ' The lis_ procedures receive no parameters except the optional @p_eid.
            dbc = m_db.GetSqlStringCommand("lis_doc_documento_proyectos")
        Else
            dbc = m_db.GetSqlStringCommand("lis_doc_documento_proyectos_m")
            ' As in the listing above, @p_eid exists only for the _m variant.
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        Try
            ' An empty result set still gives Tables(0) with zero rows, which is returned as an
            ' empty table.
            dst = m_db.ExecuteDataSet(dbc)
            ' This name uses an underscore, matching the child reads but not the dot used by
            ' f_dttdoc_documento_proyectos.
            dst.Tables(0).TableName = "doc_documento_proyecto"
            Return (dst.Tables(0))
        Catch ex As Exception
            ' The message starts with " - " and carries no class name, the same format as
            ' f_strActivarXID.
            Throw New Exception(" - f_dttListadoc_documento.proyectos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the auxiliary read for a_int_id. Database errors are rethrown with the class and method
    ''' name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim lDtsEnlace As New DataSet
        ' Uses the instance m_db, so it needs an instance created by a constructor.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_aux")
        dbc.CommandType = CommandType.StoredProcedure
        ' The id comes from a_int_id, set by the loading constructor or by the caller.
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)
        Try
            ' The procedure runs through ExecuteDataSet, and its result is held only in the local
            ' DataSet.
            lDtsEnlace = m_db.ExecuteDataSet(dbc)
            If lDtsEnlace.Tables.Count = 1 Then
                If lDtsEnlace.Tables(0).Rows.Count = 1 Then
                End If
            End If
        Catch ex As Exception
            ' Failures are thrown, not returned, with class and method name prefixed.
            Throw New Exception(MyClass.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Child reads use a_int_id as the parent id, so the instance must be loaded or have its id set
    ''' first; with id 0 the procedure is asked for parent 0. The eid rule is the same as in the
    ''' listings: empty or Nothing selects the variant without _m.
    ''' </summary>
    Public Function f_dtt_documento_proyecto_etapas(ByVal p_str_eid As String) As DataTable
        ' Returns the first result set of the stage procedure for the current a_int_id.
        Dim dst As New DataSet
        Dim dbc As DbCommand
        If p_str_eid = "" Then
            ' The brackets keep the dot inside the procedure name. Without them SQL Server would
            ' read the part before the dot as a schema name.
            dbc = m_db.GetSqlStringCommand("[sel_doc_documento.proyecto_etapasXdocumento_proyecto]")
        Else
            dbc = m_db.GetSqlStringCommand("[sel_doc_documento.proyecto_etapasXdocumento_proyecto_m]")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        ' The parent id is added after the eid, but parameters are bound by name, so the order
        ' does not matter.
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, a_int_id)
        Try
            dst = m_db.ExecuteDataSet(dbc)
            ' Every child read names its table doc_documento_proyecto, whatever the child, so the
            ' table name does not tell the results apart.
            dst.Tables(0).TableName = "doc_documento_proyecto"
            Return (dst.Tables(0))
        Catch ex As Exception
            ' The label in this message is not the method name, so logs show
            ' "f_dttdocumento.proyecto_etapa".
            Throw New Exception(MyClass.GetType.Name + " - f_dttdocumento.proyecto_etapa : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads branch rows for the current project. Same structure and eid rule as
    ''' f_dtt_documento_proyecto_etapas.
    ''' </summary>
    Public Function f_dtt_documento_proyecto_sucursales(ByVal p_str_eid As String) As DataTable
        Dim dst As New DataSet
        Dim dbc As DbCommand
        If p_str_eid = "" Then
            ' Bracketed for the same reason as the stage read: the procedure name contains a dot.
            dbc = m_db.GetSqlStringCommand("[sel_doc_documento.proyecto_sucursalesXdocumento_proyecto]")
        Else
            dbc = m_db.GetSqlStringCommand("[sel_doc_documento.proyecto_sucursalesXdocumento_proyecto_m]")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        ' The parent id is a_int_id. With an unloaded instance it is 0 unless assigned.
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, a_int_id)
        Try
            dst = m_db.ExecuteDataSet(dbc)
            dst.Tables(0).TableName = "doc_documento_proyecto"
            Return (dst.Tables(0))
        Catch ex As Exception
            ' The message label here is "f_dttdocumento.proyecto_sucursal".
            Throw New Exception(MyClass.GetType.Name + " - f_dttdocumento.proyecto_sucursal : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads executor rows for the current project with the same eid selection and parent id.
    ''' </summary>
    Public Function f_dtt_documento_proyecto_ejecutoreses(ByVal p_str_eid As String) As DataTable
        Dim dst As New DataSet
        Dim dbc As DbCommand
        If p_str_eid = "" Then
            ' Bracketed because of the dot in the procedure name.
            dbc = m_db.GetSqlStringCommand("[sel_doc_documento.proyecto_ejecutoresesXdocumento_proyecto]")
        Else
            dbc = m_db.GetSqlStringCommand("[sel_doc_documento.proyecto_ejecutoresesXdocumento_proyecto_m]")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, a_int_id)
        Try
            dst = m_db.ExecuteDataSet(dbc)
            dst.Tables(0).TableName = "doc_documento_proyecto"
            Return (dst.Tables(0))
        Catch ex As Exception
            ' The message label here is "f_dttdocumento.proyecto_ejecutores".
            Throw New Exception(MyClass.GetType.Name + " - f_dttdocumento.proyecto_ejecutores : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads schedule rows for the current project. Same pattern as the other child reads.
    ''' </summary>
    Public Function f_dtt_horarioProyectos(ByVal p_str_eid As String) As DataTable
        Dim dst As New DataSet
        Dim dbc As DbCommand
        If p_str_eid = "" Then
            ' This name has no dot, so it needs no brackets.
            dbc = m_db.GetSqlStringCommand("sel_pro_horarioProyectosXdocumento_proyecto")
        Else
            dbc = m_db.GetSqlStringCommand("sel_pro_horarioProyectosXdocumento_proyecto_m")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, a_int_id)
        Try
            dst = m_db.ExecuteDataSet(dbc)
            dst.Tables(0).TableName = "doc_documento_proyecto"
            Return (dst.Tables(0))
        Catch ex As Exception
            ' The message label here is "f_dtthorarioProyecto".
            Throw New Exception(MyClass.GetType.Name + " - f_dtthorarioProyecto : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads quality rows for the current project.
    ''' </summary>
    Public Function f_dtt_documento_proyecto_calidades(ByVal p_str_eid As String) As DataTable
        Dim dst As New DataSet
        Dim dbc As DbCommand
        If p_str_eid = "" Then
            ' Bracketed because the name contains a dot.
            dbc = m_db.GetSqlStringCommand("[sel_doc_documento.proyecto_calidadesXdocumento_proyecto]")
        Else
            dbc = m_db.GetSqlStringCommand("[sel_doc_documento.proyecto_calidadesXdocumento_proyecto_m]")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, a_int_id)
        Try
            dst = m_db.ExecuteDataSet(dbc)
            dst.Tables(0).TableName = "doc_documento_proyecto"
            Return (dst.Tables(0))
        Catch ex As Exception
            ' The message label here is "f_dttdocumento.proyecto_calidad".
            Throw New Exception(MyClass.GetType.Name + " - f_dttdocumento.proyecto_calidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads success-factor rows for the current project.
    ''' </summary>
    Public Function f_dtt_factorexitos(ByVal p_str_eid As String) As DataTable
        Dim dst As New DataSet
        Dim dbc As DbCommand
        If p_str_eid = "" Then
            ' No dot in this name, so no brackets are needed.
            dbc = m_db.GetSqlStringCommand("sel_pro_factorexitosXdocumento_proyecto")
        Else
            dbc = m_db.GetSqlStringCommand("sel_pro_factorexitosXdocumento_proyecto_m")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, a_int_id)
        Try
            dst = m_db.ExecuteDataSet(dbc)
            dst.Tables(0).TableName = "doc_documento_proyecto"
            Return (dst.Tables(0))
        Catch ex As Exception
            ' The message label here is "f_dttfactorexito".
            Throw New Exception(MyClass.GetType.Name + " - f_dttfactorexito : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads milestone rows for the current project.
    ''' </summary>
    Public Function f_dtt_hitos(ByVal p_str_eid As String) As DataTable
        Dim dst As New DataSet
        Dim dbc As DbCommand
        If p_str_eid = "" Then
            ' No dot in this name, so no brackets.
            dbc = m_db.GetSqlStringCommand("sel_pro_hitosXdocumento_proyecto")
        Else
            dbc = m_db.GetSqlStringCommand("sel_pro_hitosXdocumento_proyecto_m")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, a_int_id)
        Try
            dst = m_db.ExecuteDataSet(dbc)
            dst.Tables(0).TableName = "doc_documento_proyecto"
            Return (dst.Tables(0))
        Catch ex As Exception
            ' The message label here is "f_dtthito".
            Throw New Exception(MyClass.GetType.Name + " - f_dtthito : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads deliverable rows for the current project.
    ''' </summary>
    Public Function f_dtt_documento_proyecto_entregables(ByVal p_str_eid As String) As DataTable
        Dim dst As New DataSet
        Dim dbc As DbCommand
        If p_str_eid = "" Then
            ' Bracketed because the name contains a dot.
            dbc = m_db.GetSqlStringCommand("[sel_doc_documento.proyecto_entregablesXdocumento_proyecto]")
        Else
            dbc = m_db.GetSqlStringCommand("[sel_doc_documento.proyecto_entregablesXdocumento_proyecto_m]")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, a_int_id)
        Try
            dst = m_db.ExecuteDataSet(dbc)
            dst.Tables(0).TableName = "doc_documento_proyecto"
            Return (dst.Tables(0))
        Catch ex As Exception
            ' The message label here is "f_dttdocumento.proyecto_entregable".
            Throw New Exception(MyClass.GetType.Name + " - f_dttdocumento.proyecto_entregable : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sends the uid and project text to ins_doc_documento_proyecto_aux and returns the v_count it
    ''' reports as text. Any exception comes back as its message instead.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto As String) As String
        ' Replaced by the result of ExecuteDataSet. The new empty DataSet is only a starting
        ' value.
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        ' The aux procedure is called with ins_ in its name even though this method is the update
        ' variant.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_aux")
        dbc.CommandType = CommandType.StoredProcedure
        ' The uid is taken from the argument, not from m_str_uid, so it need not belong to this
        ' instance.
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_documento_proyecto", DbType.String, p_str_documento_proyecto)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' The count is read from the last result set, so the procedure may return other result
            ' sets first; with three sets this reads Tables(2). If there is no result set, no row
            ' or a null v_count, the exception is caught and its message is returned in place of
            ' the count. Callers must tell a number from an error text themselves.
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Builds the same command as f_strActualizar_doc_documento_proyecto_aux, with the same
    ''' procedure and parameters, so the two calls are interchangeable from this side.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto As String) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_documento_proyecto", DbType.String, p_str_documento_proyecto)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' The v_count value is converted implicitly to String. An integer 1 comes back as "1".
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' All values come from the arguments, not from the instance. p_int_id_documento_proyecto is
    ''' sent as given and need not equal a_int_id; only m_db is taken from the instance.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_calidad(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_proyecto_calidad As String, ByVal p_int_id_calidad As Integer, ByVal p_int_id_documento_proyecto As Integer) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        ' Quality rows are written with ins_doc_documento_proyecto_calidad for this update variant
        ' too.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_calidad")
        dbc.CommandType = CommandType.StoredProcedure
        ' The child row id is sent as given. What the procedure does with it is decided on the
        ' database side.
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        ' Creator and modifier are both separate arguments here, not taken from
        ' m_int_id_usuario_modifico.
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date travels as a string, so its format must be one the procedure can
        ' convert; no conversion is done here.
        m_db.AddInParameter(dbc, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_calidad", DbType.String, p_str_documento_proyecto_calidad)
        m_db.AddInParameter(dbc, "@p_id_calidad", DbType.Int32, p_int_id_calidad)
        ' The parent project id is bound last, after the quality id. The entregable and sucursal
        ' writes bind it before their own id.
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, p_int_id_documento_proyecto)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' Same last-table read as the aux writes. An error message can come back in place of
            ' the count.
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Same procedure and parameters as f_strActualizar_doc_documento_proyecto_calidad, so both
    ''' produce the same call.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_calidad(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_proyecto_calidad As String, ByVal p_int_id_calidad As Integer, ByVal p_int_id_documento_proyecto As Integer) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_calidad")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date is passed as a string here as well, without conversion.
        m_db.AddInParameter(dbc, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_calidad", DbType.String, p_str_documento_proyecto_calidad)
        m_db.AddInParameter(dbc, "@p_id_calidad", DbType.Int32, p_int_id_calidad)
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, p_int_id_documento_proyecto)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Sends a uid and two text values to the quality aux procedure and returns the last table's
    ''' v_count as text, or an error message.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_calidad_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_calidad_calidad_calidad As String, ByVal p_str_documento_proyecto_calidad_calidad_calidad_codigo As String) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_calidad_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        ' The parameter name repeats the argument name, so the procedure must declare exactly this
        ' name.
        m_db.AddInParameter(dbc, "@p_documento_proyecto_calidad_calidad_calidad", DbType.String, p_str_documento_proyecto_calidad_calidad_calidad)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_calidad_calidad_calidad_codigo", DbType.String, p_str_documento_proyecto_calidad_calidad_calidad_codigo)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' The count is taken from row 0 of the last result set, as in the other aux writes.
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Builds the same command as f_strActualizar_doc_documento_proyecto_calidad_aux.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_calidad_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_calidad_calidad_calidad As String, ByVal p_str_documento_proyecto_calidad_calidad_calidad_codigo As String) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_calidad_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_calidad_calidad_calidad", DbType.String, p_str_documento_proyecto_calidad_calidad_calidad)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_calidad_calidad_calidad_codigo", DbType.String, p_str_documento_proyecto_calidad_calidad_calidad_codigo)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Writes one executor row through ins_doc_documento_proyecto_ejecutores. All values come from
    ''' the arguments, and the last table's v_count comes back as text, or an error message instead.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_ejecutores(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_proyecto_ejecutores As String, ByVal p_int_id_ejecutores As Integer, ByVal p_int_id_documento_proyecto As Integer) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        ' Only m_db is taken from the instance. a_int_id and the m_ fields play no part in this
        ' write.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_ejecutores")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(dbc, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_ejecutores", DbType.String, p_str_documento_proyecto_ejecutores)
        ' The executor id is bound before the parent project id, the same order as the quality and
        ' stage writes.
        m_db.AddInParameter(dbc, "@p_id_ejecutores", DbType.Int32, p_int_id_ejecutores)
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, p_int_id_documento_proyecto)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' A database error or a missing v_count gives the exception message instead of a
            ' number.
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Same procedure and parameters as f_strActualizar_doc_documento_proyecto_ejecutores.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_ejecutores(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_proyecto_ejecutores As String, ByVal p_int_id_ejecutores As Integer, ByVal p_int_id_documento_proyecto As Integer) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_ejecutores")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(dbc, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        ' The executor text is sent as a string alongside the ids.
        m_db.AddInParameter(dbc, "@p_documento_proyecto_ejecutores", DbType.String, p_str_documento_proyecto_ejecutores)
        m_db.AddInParameter(dbc, "@p_id_ejecutores", DbType.Int32, p_int_id_ejecutores)
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, p_int_id_documento_proyecto)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' In this signature the project id comes before the deliverable id, the reverse of the stage
    ''' and quality writes. Parameters are bound by name, so only the caller's argument order
    ''' matters.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_entregable(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_proyecto_entregable As String, ByVal p_int_id_documento_proyecto As Integer, ByVal p_int_id_entregable As Integer) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        ' Deliverable rows are written with ins_doc_documento_proyecto_entregable for this update
        ' variant as well.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_entregable")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(dbc, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_entregable", DbType.String, p_str_documento_proyecto_entregable)
        ' Bound by name, so the parameter order here does not need to match the procedure's
        ' declaration.
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, p_int_id_documento_proyecto)
        m_db.AddInParameter(dbc, "@p_id_entregable", DbType.Int32, p_int_id_entregable)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' Returns the last table's v_count as text, or the exception message on any failure.
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Same procedure and parameters as f_strActualizar_doc_documento_proyecto_entregable,
    ''' including the project-before-deliverable argument order.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_entregable(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_proyecto_entregable As String, ByVal p_int_id_documento_proyecto As Integer, ByVal p_int_id_entregable As Integer) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_entregable")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(dbc, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_entregable", DbType.String, p_str_documento_proyecto_entregable)
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, p_int_id_documento_proyecto)
        m_db.AddInParameter(dbc, "@p_id_entregable", DbType.Int32, p_int_id_entregable)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Sends a uid and three text values to the deliverable aux procedure. The project text comes
    ''' first, then the deliverable text and its code.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_entregable_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_entregable_documento_proyecto_documento_proyecto As String, ByVal p_str_documento_proyecto_entregable_entregable_entregable As String, ByVal p_str_documento_proyecto_entregable_entregable_entregable_codigo As String) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_entregable_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        ' The parameter name must match the procedure's declaration exactly, including the
        ' repeated segments.
        m_db.AddInParameter(dbc, "@p_documento_proyecto_entregable_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_entregable_documento_proyecto_documento_proyecto)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_entregable_entregable_entregable", DbType.String, p_str_documento_proyecto_entregable_entregable_entregable)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_entregable_entregable_entregable_codigo", DbType.String, p_str_documento_proyecto_entregable_entregable_entregable_codigo)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' Reads v_count from the last result set. With no rows, Rows(0) throws and the message
            ' is returned.
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Builds the same command as f_strActualizar_doc_documento_proyecto_entregable_aux.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_entregable_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_entregable_documento_proyecto_documento_proyecto As String, ByVal p_str_documento_proyecto_entregable_entregable_entregable As String, ByVal p_str_documento_proyecto_entregable_entregable_entregable_codigo As String) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_entregable_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_entregable_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_entregable_documento_proyecto_documento_proyecto)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_entregable_entregable_entregable", DbType.String, p_str_documento_proyecto_entregable_entregable_entregable)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_entregable_entregable_entregable_codigo", DbType.String, p_str_documento_proyecto_entregable_entregable_entregable_codigo)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Writes one stage row through ins_doc_documento_proyecto_etapa from the arguments alone. The
    ''' stage id comes before the parent project id.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_etapa(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_proyecto_etapa As String, ByVal p_int_id_etapa As Integer, ByVal p_int_id_documento_proyecto As Integer) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        ' The update variant uses the ins_ procedure, as the other child writes do.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_etapa")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(dbc, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_etapa", DbType.String, p_str_documento_proyecto_etapa)
        m_db.AddInParameter(dbc, "@p_id_etapa", DbType.Int32, p_int_id_etapa)
        ' The parent id comes from the argument and is independent of a_int_id.
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, p_int_id_documento_proyecto)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' The result is the last table's v_count converted to text.
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Same procedure and parameters as f_strActualizar_doc_documento_proyecto_etapa.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_etapa(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_proyecto_etapa As String, ByVal p_int_id_etapa As Integer, ByVal p_int_id_documento_proyecto As Integer) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_etapa")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(dbc, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_etapa", DbType.String, p_str_documento_proyecto_etapa)
        m_db.AddInParameter(dbc, "@p_id_etapa", DbType.Int32, p_int_id_etapa)
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, p_int_id_documento_proyecto)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Sends a uid and three text values to the stage aux procedure. Here the stage text and code
    ''' come before the project text, the reverse of the deliverable and branch aux writes.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_etapa_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_etapa_etapa_etapa As String, ByVal p_str_documento_proyecto_etapa_etapa_etapa_codigo As String, ByVal p_str_documento_proyecto_etapa_documento_proyecto_documento_proyecto As String) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_etapa_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        ' The stage text is the first of the three text values, matching the argument order.
        m_db.AddInParameter(dbc, "@p_documento_proyecto_etapa_etapa_etapa", DbType.String, p_str_documento_proyecto_etapa_etapa_etapa)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_etapa_etapa_etapa_codigo", DbType.String, p_str_documento_proyecto_etapa_etapa_etapa_codigo)
        ' The project text is bound last in this method only.
        m_db.AddInParameter(dbc, "@p_documento_proyecto_etapa_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_etapa_documento_proyecto_documento_proyecto)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Builds the same command as f_strActualizar_doc_documento_proyecto_etapa_aux.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_etapa_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_etapa_etapa_etapa As String, ByVal p_str_documento_proyecto_etapa_etapa_etapa_codigo As String, ByVal p_str_documento_proyecto_etapa_documento_proyecto_documento_proyecto As String) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_etapa_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_etapa_etapa_etapa", DbType.String, p_str_documento_proyecto_etapa_etapa_etapa)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_etapa_etapa_etapa_codigo", DbType.String, p_str_documento_proyecto_etapa_etapa_etapa_codigo)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_etapa_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_etapa_documento_proyecto_documento_proyecto)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' As with deliverables, the project id comes before the branch id here. Callers passing
    ''' arguments by position must follow this order.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_sucursal(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_proyecto_sucursal As String, ByVal p_int_id_documento_proyecto As Integer, ByVal p_int_id_sucursal As Integer) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        ' Branch rows are written with ins_doc_documento_proyecto_sucursal for this update variant
        ' as well.
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_sucursal")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(dbc, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_sucursal", DbType.String, p_str_documento_proyecto_sucursal)
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, p_int_id_documento_proyecto)
        ' The branch id is bound after the project id, following the signature order.
        m_db.AddInParameter(dbc, "@p_id_sucursal", DbType.Int32, p_int_id_sucursal)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' Returns the last table's v_count as text, or the exception message on failure.
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Same procedure and parameters as f_strActualizar_doc_documento_proyecto_sucursal, with the
    ''' project id before the branch id.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_sucursal(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_proyecto_sucursal As String, ByVal p_int_id_documento_proyecto As Integer, ByVal p_int_id_sucursal As Integer) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_sucursal")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(dbc, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_sucursal", DbType.String, p_str_documento_proyecto_sucursal)
        m_db.AddInParameter(dbc, "@p_id_documento_proyecto", DbType.Int32, p_int_id_documento_proyecto)
        m_db.AddInParameter(dbc, "@p_id_sucursal", DbType.Int32, p_int_id_sucursal)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Sends a uid, the project text and the branch text and code to the branch aux procedure, with
    ''' the same argument layout as the deliverable aux write.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_sucursal_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_sucursal_documento_proyecto_documento_proyecto As String, ByVal p_str_documento_proyecto_sucursal_sucursal_sucursal As String, ByVal p_str_documento_proyecto_sucursal_sucursal_sucursal_codigo As String) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_sucursal_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        ' The parameter name must match the procedure's declaration exactly.
        m_db.AddInParameter(dbc, "@p_documento_proyecto_sucursal_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_sucursal_documento_proyecto_documento_proyecto)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_sucursal_sucursal_sucursal", DbType.String, p_str_documento_proyecto_sucursal_sucursal_sucursal)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_sucursal_sucursal_sucursal_codigo", DbType.String, p_str_documento_proyecto_sucursal_sucursal_sucursal_codigo)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' As in the other aux writes, only row 0 of the last result set is read.
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
    ''' <summary>
    ''' Builds the same command as f_strActualizar_doc_documento_proyecto_sucursal_aux.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_sucursal_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_sucursal_documento_proyecto_documento_proyecto As String, ByVal p_str_documento_proyecto_sucursal_sucursal_sucursal As String, ByVal p_str_documento_proyecto_sucursal_sucursal_sucursal_codigo As String) As String
        Dim ldts_resultado As New DataSet()
        Dim lstr_resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_sucursal_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_sucursal_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_sucursal_documento_proyecto_documento_proyecto)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_sucursal_sucursal_sucursal", DbType.String, p_str_documento_proyecto_sucursal_sucursal_sucursal)
        m_db.AddInParameter(dbc, "@p_documento_proyecto_sucursal_sucursal_sucursal_codigo", DbType.String, p_str_documento_proyecto_sucursal_sucursal_sucursal_codigo)
        Try
            ldts_resultado = m_db.ExecuteDataSet(dbc)
            ' A failure anywhere in execution or in reading v_count returns the exception message
            ' in place of the count.
            lstr_resultado = ldts_resultado.Tables(ldts_resultado.Tables.Count - 1).Rows(0)("v_count")
            ldts_resultado.Dispose()
        Catch ex As Exception
            lstr_resultado = ex.Message
        End Try
        Return lstr_resultado
    End Function
End Class
End Namespace
