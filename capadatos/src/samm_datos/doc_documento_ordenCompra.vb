' Loads, inserts, updates and activates purchase-order documents through stored procedures, on top
' of the generic document fields inherited from doc_documento. Each public a_ field holds the
' value a caller edits, and its private m_ twin holds the value read by the loading constructor,
' so f_strActualizar can send only the order-specific fields that changed. The loading constructor
' must run before f_strActualizar or f_str_enlazarAuxiliares, since both use the id and database
' handle it sets. Writes return an empty string on success or an error message, while reads and
' loads throw a wrapped exception. The shared functions open their own connection and need no
' instance.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
''' <summary>
''' Serializable so the whole order can be copied or stored, with the database handle left out (see
''' m_db).
''' </summary>
<System.Serializable()> Public Class doc_documento_ordenCompra
    Inherits doc_documento
    ''' <summary>
    ''' Editable values: callers set these, and insert and update read them. Strings start empty and
    ''' ids start at 0 when no row has been loaded.
    ''' </summary>
    Public a_str_documento_ordenCompra As String = ""
    Public a_str_telefonoEntrega As String = ""
    Public a_str_direccionEntrega As String = ""
    Public a_str_asunto As String = ""
    Public a_str_observaciones As String = ""
    ''' <summary>
    ''' 1 January 1900 serves as the default date here and in the matching m_ field, so an untouched
    ''' date compares as unchanged in f_strActualizar.
    ''' </summary>
    Public a_dat_fechaPago_ff As Date = #1/1/1900#
    Public a_str_solicitante As String = ""
    Public a_int_id_formaPago As Integer = 0
    Public a_str_formaPago_aux As String = ""
    Public a_int_id_sucursal As Integer = 0
    Public a_str_sucursal_aux As String = ""
    ''' <summary>
    ''' Snapshot of the values as loaded. The loading constructor sets each one together with its a_
    ''' twin, and only f_strActualizar reads them, to tell which a_ fields were edited.
    ''' </summary>
    Private m_str_documento_ordenCompra As String = ""
    Private m_str_telefonoEntrega As String = ""
    Private m_str_direccionEntrega As String = ""
    Private m_str_asunto As String = ""
    Private m_str_observaciones As String = ""
    Private m_dat_fechaPago_ff As Date = #1/1/1900#
    Private m_str_solicitante As String = ""
    Private m_int_id_formaPago As Integer = 0
    Private m_str_formaPago_aux As String = ""
    Private m_int_id_sucursal As Integer = 0
    Private m_str_sucursal_aux As String = ""
    ''' <summary>
    ''' Set by the loading constructor from the row, or by f_strInsertar from its arguments; callers
    ''' read them through f_str_getUid and f_str_getEid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on update and activation, and as both creator and modifier on
    ''' insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so it is Nothing after deserialization. f_strInsertar re-creates it in that
    ''' case; the other instance methods use it as it stands.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
    ''' <summary>
    ''' Read-only access to the identifiers kept in private fields.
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
    ''' Builds an empty, unsaved order for later f_strInsertar, opening the database handle from the
    ''' shared connection string.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        MyBase.New(p_int_idUsuarioModifico)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads order p_id through reg_doc_documento_ordenCompra. If the procedure returns no row,
    ''' every field keeps its default and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        MyBase.New(p_id, p_int_idUsuarioModifico)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' Declared before the Try so that Catch and Finally can close it even when ExecuteReader
        ' fails.
        Dim r As SqlClient.SqlDataReader = Nothing
        Dim dbCommand As Common.DbCommand
        dbCommand = m_db.GetSqlStringCommand("reg_doc_documento_ordenCompra")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, p_id)

        Try
            r = m_db.ExecuteReader(dbCommand)
            ' Only the first row is read. Any further rows are ignored.
            If r.Read() Then
                ' Each column is copied only when it is not DBNull, so null columns leave the
                ' field default (empty string, 0 or 1/1/1900) instead of failing the implicit
                ' conversion.
                If r("id").GetType().ToString <> "System.DBNull" Then
                    Me.a_int_id = r("id")
                    Me.m_int_id = Me.a_int_id
                End If
                If r("uid").GetType.ToString <> "System.DBNull" Then
                    Me.m_str_uid = r("uid")
                End If
                If r("eid").GetType.ToString <> "System.DBNull" Then
                    Me.m_str_eid = r("eid")
                End If
                If r("active").GetType.ToString <> "System.DBNull" Then
                    Me.a_bol_active = r("active")
                    Me.m_bol_active = Me.a_bol_active
                End If
                ' The column name contains a dot, unlike the parameter name
                ' @p_documento_ordenCompra used on insert and update.
                If r("documento.ordenCompra").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_documento_ordenCompra = r("documento.ordenCompra")
                    Me.m_str_documento_ordenCompra = Me.a_str_documento_ordenCompra
                End If
                If r("telefonoEntrega").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_telefonoEntrega = r("telefonoEntrega")
                    Me.m_str_telefonoEntrega = Me.a_str_telefonoEntrega
                End If
                If r("direccionEntrega").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_direccionEntrega = r("direccionEntrega")
                    Me.m_str_direccionEntrega = Me.a_str_direccionEntrega
                End If
                If r("asunto").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_asunto = r("asunto")
                    Me.m_str_asunto = Me.a_str_asunto
                End If
                If r("observaciones").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_observaciones = r("observaciones")
                    Me.m_str_observaciones = Me.a_str_observaciones
                End If
                If r("fechaPago_ff").GetType().ToString <> "System.DBNull" Then
                    Me.a_dat_fechaPago_ff = r("fechaPago_ff")
                    Me.m_dat_fechaPago_ff = Me.a_dat_fechaPago_ff
                End If
                If r("solicitante").GetType().ToString <> "System.DBNull" Then
                    Me.a_str_solicitante = r("solicitante")
                    Me.m_str_solicitante = Me.a_str_solicitante
                End If
                If r("id_formaPago").GetType.ToString <> "System.DBNull" Then
                    Me.a_int_id_formaPago = r("id_formaPago")
                    Me.m_int_id_formaPago = Me.a_int_id_formaPago
                End If
                If r("id_sucursal").GetType.ToString <> "System.DBNull" Then
                    Me.a_int_id_sucursal = r("id_sucursal")
                    Me.m_int_id_sucursal = Me.a_int_id_sucursal
                End If
            End If
        Catch ex As System.Exception
            ' Closes the reader before rethrowing. The IsClosed check stops the Finally block from
            ' closing it a second time.
            If Not r Is Nothing Then
                If Not r.IsClosed Then r.Close()
            End If
            ' Wraps the error with the runtime type name, which for a subclass is the subclass
            ' name, so the caller can tell which loader failed.
            Throw New System.Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            ' Runs on success too, so the reader's connection is released whether or not a row was
            ' found.
            If Not r Is Nothing Then
                If Not r.IsClosed Then r.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves edits via upd_doc_documento_ordenCompra, inside p_trn when one is given. Returns an
    ''' empty string on success or the exception message, and never throws from the execution. The
    ''' m_ snapshot is not refreshed here, so it still holds the loaded values after a successful
    ''' update.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim result As Integer
        Dim v_str_Mensaje As String = ""
        Dim dbCommand As Common.DbCommand
        dbCommand = m_db.GetSqlStringCommand("upd_doc_documento_ordenCompra")
        dbCommand.CommandType = CommandType.StoredProcedure

        ' @p_id, the modifying user and every inherited document field are sent on each call; only
        ' the order-specific fields and active depend on a change.
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, Me.a_int_id)
        ' Example: loaded with asunto "A", caller sets a_str_asunto to "B" and leaves
        ' telefonoEntrega alone; @p_asunto is added as "B" and no @p_telefonoEntrega parameter is
        ' sent at all.
        If Me.a_bol_active <> Me.m_bol_active Then
            m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If Me.a_str_documento_ordenCompra <> Me.m_str_documento_ordenCompra Then
            m_db.AddInParameter(dbCommand, "@p_documento_ordenCompra", DbType.String, Me.a_str_documento_ordenCompra)
        End If
        If Me.a_str_telefonoEntrega <> Me.m_str_telefonoEntrega Then
            m_db.AddInParameter(dbCommand, "@p_telefonoEntrega", DbType.String, Me.a_str_telefonoEntrega)
        End If
        If Me.a_str_direccionEntrega <> Me.m_str_direccionEntrega Then
            m_db.AddInParameter(dbCommand, "@p_direccionEntrega", DbType.String, Me.a_str_direccionEntrega)
        End If
        If Me.a_str_asunto <> Me.m_str_asunto Then
            m_db.AddInParameter(dbCommand, "@p_asunto", DbType.String, Me.a_str_asunto)
        End If
        If Me.a_str_observaciones <> Me.m_str_observaciones Then
            m_db.AddInParameter(dbCommand, "@p_observaciones", DbType.String, Me.a_str_observaciones)
        End If
        If Me.a_dat_fechaPago_ff <> Me.m_dat_fechaPago_ff Then
            m_db.AddInParameter(dbCommand, "@p_fechaPago_ff", DbType.DateTime, Me.a_dat_fechaPago_ff)
        End If
        If Me.a_str_solicitante <> Me.m_str_solicitante Then
            m_db.AddInParameter(dbCommand, "@p_solicitante", DbType.String, Me.a_str_solicitante)
        End If
        If Me.a_int_id_formaPago <> Me.m_int_id_formaPago Then
            m_db.AddInParameter(dbCommand, "@p_id_formaPago", DbType.Int32, Me.a_int_id_formaPago)
        End If
        If Me.a_int_id_sucursal <> Me.m_int_id_sucursal Then
            m_db.AddInParameter(dbCommand, "@p_id_sucursal", DbType.Int32, Me.a_int_id_sucursal)
        End If
        ' Inherited document fields follow, sent unconditionally with their current a_ values.
        m_db.AddInParameter(dbCommand, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(dbCommand, "@p_documento_codigo", DbType.String, Me.a_str_documento_codigo)
        m_db.AddInParameter(dbCommand, "@p_documento_numero", DbType.Int32, Me.a_int_documento_numero)
        m_db.AddInParameter(dbCommand, "@p_prefijo", DbType.String, Me.a_str_prefijo)
        m_db.AddInParameter(dbCommand, "@p_subtotal", DbType.Double, Me.a_dbl_subtotal)
        m_db.AddInParameter(dbCommand, "@p_descuento", DbType.Double, Me.a_dbl_descuento)
        m_db.AddInParameter(dbCommand, "@p_iva", DbType.Double, Me.a_dbl_iva)
        m_db.AddInParameter(dbCommand, "@p_total", DbType.Double, Me.a_dbl_total)
        m_db.AddInParameter(dbCommand, "@p_costo", DbType.Double, Me.a_dbl_costo)
        m_db.AddInParameter(dbCommand, "@p_rentabilidad", DbType.Double, Me.a_dbl_rentabilidad)
        m_db.AddInParameter(dbCommand, "@p_trm", DbType.Double, Me.a_dbl_trm)
        m_db.AddInParameter(dbCommand, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
        m_db.AddInParameter(dbCommand, "@p_fechaSugerida_fh", DbType.DateTime, Me.a_dat_fechaSugerida_fh)
        m_db.AddInParameter(dbCommand, "@p_fechaCierre_ff", DbType.DateTime, Me.a_dat_fechaCierre_ff)
        m_db.AddInParameter(dbCommand, "@p_fechaLimite_fh", DbType.DateTime, Me.a_dat_fechaLimite_fh)
        m_db.AddInParameter(dbCommand, "@p_id_subtipoDocumento", DbType.Int32, Me.a_int_id_subtipoDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_tercero_cliente", DbType.Int32, Me.a_int_id_tercero_cliente)
        m_db.AddInParameter(dbCommand, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
        m_db.AddInParameter(dbCommand, "@p_id_tercero_proveedor", DbType.Int32, Me.a_int_id_tercero_proveedor)
        m_db.AddInParameter(dbCommand, "@p_id_prioridadDocumento", DbType.Int32, Me.a_int_id_prioridadDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_moneda", DbType.Int32, Me.a_int_id_moneda)
        m_db.AddInParameter(dbCommand, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_motivoestado", DbType.Int32, Me.a_int_id_motivoestado)
        m_db.AddInParameter(dbCommand, "@p_subtotalPlaneado", DbType.Double, Me.a_dbl_subtotalPlaneado)
        m_db.AddInParameter(dbCommand, "@p_descuentoPlaneado", DbType.Double, Me.a_dbl_descuentoPlaneado)
        m_db.AddInParameter(dbCommand, "@p_ivaPlaneado", DbType.Double, Me.a_dbl_ivaPlaneado)
        m_db.AddInParameter(dbCommand, "@p_totalPlaneado", DbType.Double, Me.a_dbl_totalPlaneado)
        m_db.AddInParameter(dbCommand, "@p_costoPlaneado", DbType.Double, Me.a_dbl_costoPlaneado)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_asignado", DbType.Int32, Me.a_int_id_usuario_asignado)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_enUso", DbType.Int32, Me.a_int_id_usuario_enUso)
        ' With a transaction the command joins the caller's connection and commit scope; without
        ' one it runs on its own connection. The affected-row count is not checked.
        Try
            If p_trn IsNot Nothing Then
                result = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                result = m_db.ExecuteNonQuery(dbCommand)
            End If
        Catch ex As System.Exception
            ' Plain message with no method prefix, unlike f_strActivar.
            v_str_Mensaje = ex.Message
        Finally
        End Try
        Return v_str_Mensaje
    End Function

    ''' <summary>
    ''' Creates a new order via ins_doc_documento_ordenCompra, storing p_str_uid and p_str_eid in
    ''' the private fields first so f_str_getUid and f_str_getEid report them afterwards.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the handle when it is missing, as after deserialization, since this method can
        ' run on an object that never went through a constructor here.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim r As SqlClient.SqlDataReader = Nothing
        Dim dbCommand As Common.DbCommand
        dbCommand = m_db.GetSqlStringCommand("ins_doc_documento_ordenCompra")
        Dim result As String = ""
        ' Every field is sent on insert, changed or not, so defaults such as 0 ids and the
        ' 1/1/1900 date reach the procedure as they are.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbCommand, "@p_documento_ordenCompra", DbType.String, Me.a_str_documento_ordenCompra)
        m_db.AddInParameter(dbCommand, "@p_telefonoEntrega", DbType.String, Me.a_str_telefonoEntrega)
        m_db.AddInParameter(dbCommand, "@p_direccionEntrega", DbType.String, Me.a_str_direccionEntrega)
        m_db.AddInParameter(dbCommand, "@p_asunto", DbType.String, Me.a_str_asunto)
        m_db.AddInParameter(dbCommand, "@p_observaciones", DbType.String, Me.a_str_observaciones)
        m_db.AddInParameter(dbCommand, "@p_fechaPago_ff", DbType.DateTime, Me.a_dat_fechaPago_ff)
        m_db.AddInParameter(dbCommand, "@p_solicitante", DbType.String, Me.a_str_solicitante)
        m_db.AddInParameter(dbCommand, "@p_id_formaPago", DbType.Int32, Me.a_int_id_formaPago)
        m_db.AddInParameter(dbCommand, "@p_id_sucursal", DbType.Int32, Me.a_int_id_sucursal)
        'parametros heredados documento
        m_db.AddInParameter(dbCommand, "@p_documento_codigo", DbType.String, Me.a_str_documento_codigo)
        m_db.AddInParameter(dbCommand, "@p_documento_numero", DbType.Int32, Me.a_int_documento_numero)
        m_db.AddInParameter(dbCommand, "@p_prefijo", DbType.String, Me.a_str_prefijo)
        m_db.AddInParameter(dbCommand, "@p_subtotal", DbType.Double, Me.a_dbl_subtotal)
        m_db.AddInParameter(dbCommand, "@p_descuento", DbType.Double, Me.a_dbl_descuento)
        m_db.AddInParameter(dbCommand, "@p_iva", DbType.Double, Me.a_dbl_iva)
        m_db.AddInParameter(dbCommand, "@p_total", DbType.Double, Me.a_dbl_total)
        m_db.AddInParameter(dbCommand, "@p_costo", DbType.Double, Me.a_dbl_costo)
        m_db.AddInParameter(dbCommand, "@p_rentabilidad", DbType.Double, Me.a_dbl_rentabilidad)
        m_db.AddInParameter(dbCommand, "@p_trm", DbType.Double, Me.a_dbl_trm)
        m_db.AddInParameter(dbCommand, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
        m_db.AddInParameter(dbCommand, "@p_fechaSugerida_fh", DbType.DateTime, Me.a_dat_fechaSugerida_fh)
        m_db.AddInParameter(dbCommand, "@p_fechaCierre_ff", DbType.DateTime, Me.a_dat_fechaCierre_ff)
        m_db.AddInParameter(dbCommand, "@p_fechaLimite_fh", DbType.DateTime, Me.a_dat_fechaLimite_fh)
        m_db.AddInParameter(dbCommand, "@p_id_subtipoDocumento", DbType.Int32, Me.a_int_id_subtipoDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_tercero_cliente", DbType.Int32, Me.a_int_id_tercero_cliente)
        m_db.AddInParameter(dbCommand, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
        m_db.AddInParameter(dbCommand, "@p_id_tercero_proveedor", DbType.Int32, Me.a_int_id_tercero_proveedor)
        m_db.AddInParameter(dbCommand, "@p_id_prioridadDocumento", DbType.Int32, Me.a_int_id_prioridadDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_moneda", DbType.Int32, Me.a_int_id_moneda)
        m_db.AddInParameter(dbCommand, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_motivoestado", DbType.Int32, Me.a_int_id_motivoestado)
        m_db.AddInParameter(dbCommand, "@p_subtotalPlaneado", DbType.Double, Me.a_dbl_subtotalPlaneado)
        m_db.AddInParameter(dbCommand, "@p_descuentoPlaneado", DbType.Double, Me.a_dbl_descuentoPlaneado)
        m_db.AddInParameter(dbCommand, "@p_ivaPlaneado", DbType.Double, Me.a_dbl_ivaPlaneado)
        m_db.AddInParameter(dbCommand, "@p_totalPlaneado", DbType.Double, Me.a_dbl_totalPlaneado)
        m_db.AddInParameter(dbCommand, "@p_costoPlaneado", DbType.Double, Me.a_dbl_costoPlaneado)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_asignado", DbType.Int32, Me.a_int_id_usuario_asignado)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_enUso", DbType.Int32, Me.a_int_id_usuario_enUso)
        ' The same user id fills both creator and modifier.
        m_db.AddInParameter(dbCommand, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        ' Execution and the returned string come from f_str_crearDocumento in doc_documento, which
        ' receives the fully built command and the optional transaction.
        Return Me.f_str_crearDocumento(dbCommand, p_trn)

    End Function

    ''' <summary>
    ''' Sets the active flag of the loaded order through act_doc_documento_ordenCompra. a_bol_active
    ''' is always sent, whether or not it differs from the loaded value.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim result As Integer
        Dim v_str_Mensaje As String = ""
        Dim dbCommand As Common.DbCommand
        dbCommand = m_db.GetSqlStringCommand("act_doc_documento_ordenCompra")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, Me.a_int_id)
        ' Caller sets a_bol_active beforehand; no comparison with m_bol_active is made here.
        m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                result = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                result = m_db.ExecuteNonQuery(dbCommand)
            End If

        Catch ex As System.Exception
            ' Failures come back as a message prefixed with the type and method name instead of an
            ' exception.
            v_str_Mensaje = Me.GetType().Name & " - f_strActivar : " & ex.Message
        Finally
        End Try
        Return v_str_Mensaje
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar for callers holding only string values, as from a grid or query
    ''' string. It opens its own database, and p_trn may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim result As Integer
        Dim v_str_Mensaje As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbCommand As Common.DbCommand
        dbCommand = db.GetSqlStringCommand("act_doc_documento_ordenCompra")
        dbCommand.CommandType = CommandType.StoredProcedure
        ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of being
        ' returned as a message.
        db.AddInParameter(dbCommand, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only "0" means inactive; "1", "true", an empty string or any other text all become True.
        db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                result = db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                result = db.ExecuteNonQuery(dbCommand)
            End If

        Catch ex As System.Exception
            ' No type name is available in a shared method, so the prefix starts with the method
            ' name.
            v_str_Mensaje = " - f_strActivarXID : " & ex.Message
        Finally
        End Try
        Return v_str_Mensaje
    End Function
    Public Shared Function f_dttdoc_documento_ordenCompras(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dtResult As New DataSet
        Dim dbCommand As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbCommand = db.GetSqlStringCommand("sel_doc_documento_ordenCompras")
        Else
            dbCommand = db.GetSqlStringCommand("sel_doc_documento_ordenCompras_m")
            db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        dbCommand.CommandType = CommandType.StoredProcedure
        ' Empty filter, order or field list arguments are left out entirely instead of being sent
        ' as empty strings.
        If p_str_filtro <> "" Then
            db.AddInParameter(dbCommand, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(dbCommand, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(dbCommand, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            dtResult = db.ExecuteDataSet(dbCommand)
            ' Renames the first result table; the name uses a dot, while the listing function
            ' below uses an underscore.
            dtResult.Tables(0).TableName = "doc_documento.ordenCompra"
            Return dtResult.Tables(0)
        Catch ex As System.Exception
            ' Errors are rethrown wrapped, so callers must catch, unlike the write methods that
            ' return messages.
            Throw New System.Exception("f_dttdoc_documento.ordenCompras : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lighter listing through lis_ procedures, with the same empty versus non-empty p_str_eid
    ''' choice as the function above.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_ordenCompras(ByVal p_str_eid As String) As DataTable
        Dim dtResult As New DataSet
        Dim dbCommand As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbCommand = db.GetSqlStringCommand("lis_doc_documento_ordenCompras")
        Else
            dbCommand = db.GetSqlStringCommand("lis_doc_documento_ordenCompras_m")
            db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        dbCommand.CommandType = CommandType.StoredProcedure
        Try
            dtResult = db.ExecuteDataSet(dbCommand)
            dtResult.Tables(0).TableName = "doc_documento_ordenCompra"
            Return dtResult.Tables(0)
        Catch ex As System.Exception
            Throw New System.Exception(" - f_dttListadoc_documento.ordenCompras : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the display texts a_str_formaPago_aux and a_str_sucursal_aux for the current a_int_id,
    ''' so the order must be loaded or have its id set first.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsAux As New DataSet
        Dim dbCommand As Common.DbCommand
        dbCommand = m_db.GetSqlStringCommand("reg_doc_documento_ordenCompra_aux")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            dtsAux = m_db.ExecuteDataSet(dbCommand)
            ' Values are copied only when the result is exactly one table with exactly one row;
            ' any other shape leaves both texts as they were, without an error.
            If dtsAux.Tables.Count = 1 Then
                If dtsAux.Tables(0).Rows.Count = 1 Then
                    ' A DBNull in these columns fails the conversion to String and surfaces as the
                    ' wrapped exception below.
                    Me.a_str_formaPago_aux = dtsAux.Tables(0).Rows(0)("formaPago")
                    Me.a_str_sucursal_aux = dtsAux.Tables(0).Rows(0)("sucursal")
                End If
            End If
        Catch ex As System.Exception
            Throw New System.Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Calls ins_doc_documento_ordenCompra_aux with the four given strings and returns the
    ''' procedure's v_count as text. On failure it returns the exception message in the same string.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_ordenCompra_aux(ByVal p_str_uid As String, ByVal p_str_documento_ordenCompra As String, ByVal p_str_documento_ordenCompra_formaPago_formaPago As String, ByVal p_str_documento_ordenCompra_formaPago_formaPago_codigo As String) As String
        Dim dtsAux As New DataSet
        Dim v_str_Mensaje As String = ""
        Dim dbCommand As Common.DbCommand
        ' The same insert procedure as f_strInsertar_doc_documento_ordenCompra_aux, so both
        ' methods have identical effects.
        dbCommand = m_db.GetSqlStringCommand("ins_doc_documento_ordenCompra_aux")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbCommand, "@p_documento_ordenCompra", DbType.String, p_str_documento_ordenCompra)
        m_db.AddInParameter(dbCommand, "@p_documento_ordenCompra_formaPago_formaPago", DbType.String, p_str_documento_ordenCompra_formaPago_formaPago)
        m_db.AddInParameter(dbCommand, "@p_documento_ordenCompra_formaPago_formaPago_codigo", DbType.String, p_str_documento_ordenCompra_formaPago_formaPago_codigo)
        Try

            dtsAux = m_db.ExecuteDataSet(dbCommand)
            ' Reads v_count from the first row of the last result table. If that table has no
            ' rows, Rows(0) throws and the caught message is returned instead.
            v_str_Mensaje = dtsAux.Tables(dtsAux.Tables.Count - 1).Rows(0)("v_count")
            dtsAux.Dispose()

        Catch ex As System.Exception
            ' The caller gets either a count or an error text and has to tell them apart by
            ' content.
            v_str_Mensaje = ex.Message
        Finally
        End Try
        Return v_str_Mensaje
    End Function

    ''' <summary>
    ''' Sends the given uid, order text and payment-form name and code to
    ''' ins_doc_documento_ordenCompra_aux. Returns v_count from the last result table as a string,
    ''' or the exception message when the call or the read fails.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_ordenCompra_aux(ByVal p_str_uid As String, ByVal p_str_documento_ordenCompra As String, ByVal p_str_documento_ordenCompra_formaPago_formaPago As String, ByVal p_str_documento_ordenCompra_formaPago_formaPago_codigo As String) As String
        Dim dtsAux As New DataSet
        Dim v_str_Mensaje As String = ""
        Dim dbCommand As Common.DbCommand
        dbCommand = m_db.GetSqlStringCommand("ins_doc_documento_ordenCompra_aux")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbCommand, "@p_documento_ordenCompra", DbType.String, p_str_documento_ordenCompra)
        m_db.AddInParameter(dbCommand, "@p_documento_ordenCompra_formaPago_formaPago", DbType.String, p_str_documento_ordenCompra_formaPago_formaPago)
        m_db.AddInParameter(dbCommand, "@p_documento_ordenCompra_formaPago_formaPago_codigo", DbType.String, p_str_documento_ordenCompra_formaPago_formaPago_codigo)
        Try

            dtsAux = m_db.ExecuteDataSet(dbCommand)
            v_str_Mensaje = dtsAux.Tables(dtsAux.Tables.Count - 1).Rows(0)("v_count")
            dtsAux.Dispose()

        Catch ex As System.Exception
            v_str_Mensaje = ex.Message
        Finally
        End Try
        Return v_str_Mensaje
    End Function

End Class
End Namespace
