' Maps one requisition document onto its stored procedures, adding delivery phone and address,
' subject, notes, requester and branch to the fields of the doc_documento base. Each public a_
' field has a private m_ twin. The id constructor loads a row through
' reg_doc_documento_requisicion into both copies, and f_strActualizar later sends only the a_
' values that differ from their twin, together with the full set of base fields. Instance methods
' share m_db, while the Shared methods build their own Database on each call for activation by id
' and for table queries. f_strActualizar, f_strActivar, f_strActivarXID and the aux writers report
' failure as a returned message; the constructor, f_str_enlazarAuxiliares and the table queries
' throw instead.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
''' <summary>
''' Marked Serializable, so every field except m_db travels with the instance, including both halves
''' of each a_/m_ pair that f_strActualizar compares.
''' </summary>
<Serializable()> _
Public Class doc_documento_requisicion
  Inherits doc_documento
  ''' <summary>
  ''' Editable values that the caller sets before f_strInsertar or f_strActualizar; the id
  ''' constructor fills them from the loaded row.
  ''' </summary>
  Public a_str_documento_requisicion As String = "" 
  Public a_str_telefonoEntrega As String = "" 
  Public a_str_direccionEntrega As String = "" 
  Public a_str_asunto As String = "" 
  Public a_str_observaciones As String = "" 
  Public a_str_solicitante As String = "" 
  Public a_int_id_sucursal As Integer = 0 
  ''' <summary>
  ''' Filled only by f_str_enlazarAuxiliares from the sucursal column; no write method in this class
  ''' sends it.
  ''' </summary>
  Public a_str_sucursal_aux As String = ""
#Region " Variables Friend (Para exposicion de propiedades de la clase) "
  ''' <summary>
  ''' Snapshot of the values as loaded: only the id constructor assigns these, and f_strActualizar
  ''' compares each a_ field to its twin here to decide which optional parameters to send.
  ''' </summary>
  Private m_str_documento_requisicion As String = "" 
  Private m_str_telefonoEntrega As String = "" 
  Private m_str_direccionEntrega As String = "" 
  Private m_str_asunto As String = "" 
  Private m_str_observaciones As String = "" 
  Private m_str_solicitante As String = "" 
  Private m_int_id_sucursal As Integer = 0 
  Private m_str_sucursal_aux As String = ""
#End Region
#Region " Variables Private (Para definir campos de la tabla) "
  ''' <summary>
  ''' uid and eid come from the loaded row, or are set by f_strInsertar from its arguments before
  ''' the insert command is built.
  ''' </summary>
  Private m_str_uid As String = ""
  Private m_str_eid As String = ""
  ''' <summary>
  ''' Sent as the modifying user by every instance write, and also as the creating user on insert.
  ''' </summary>
  Private m_int_id_usuario_modifico As Integer = 0
  ''' <summary>
  ''' Not serialized, so a deserialized instance has m_db = Nothing; f_strInsertar, f_strActualizar,
  ''' f_strActivar and f_str_enlazarAuxiliares create it again, and the other instance methods use
  ''' it as it is.
  ''' </summary>
  <NonSerialized()> _
  Private m_db As Database
#End Region
#Region " Inicializacion de propiedades (variables Friend) de la clase (Estado:Old)"
  ''' <summary>
  ''' Read-only accessors for uid, eid and the modifying user, which have no public a_ field.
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
#End Region
#Region " Constructor vacio de la clase "
  ''' <summary>
  ''' Builds an empty instance for a new document. Nothing is loaded, so every m_ twin stays at its
  ''' empty string or zero default, and a later f_strActualizar sends any a_ field that is not empty
  ''' or zero.
  ''' </summary>
  Public Sub New(
               ByVal p_int_idUsuarioModifico As Integer
              )
    MyBase.New(p_int_idUsuarioModifico)
    m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    m_int_id_usuario_modifico = p_int_idUsuarioModifico
  End Sub
#End Region
#Region " Constructor de la clase con parametros (id) "
  ''' <summary>
  ''' Loads the document with the given id. If the procedure returns no row, the fields keep their
  ''' defaults and no error is raised. If reading the row or a column fails, the reader is closed
  ''' and the error is rethrown, prefixed with the class name.
  ''' </summary>
  Public Sub New(
               ByVal p_id As Integer,
               ByVal p_int_idUsuarioModifico As Integer
              )
    MyBase.New(p_id, p_int_idUsuarioModifico)
    m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    Dim lc_dtrReader As SqlClient.SqlDataReader = Nothing
    'LLamado al procedimiento almacenado
    Dim lc_cmdComando As System.Data.Common.DbCommand = _
       m_db.GetSqlStringCommand("reg_doc_documento_requisicion")
    ' GetSqlStringCommand takes the procedure name as text, so the command type has to be switched
    ' to StoredProcedure for the name to run as a procedure.
    lc_cmdComando.CommandType = System.Data.CommandType.StoredProcedure
    'Capturar la identificacion de usuario que modifica al documento
    m_int_id_usuario_modifico = p_int_idUsuarioModifico
    'Declarar parametros'
    m_db.AddInParameter(lc_cmdComando, "@p_id", DbType.Int32, p_id)
    Try
      lc_dtrReader = m_db.ExecuteReader(lc_cmdComando)
      ' Only the first row is read; any further rows are ignored.
      If lc_dtrReader.Read Then
        ' A NULL column arrives as DBNull, whose type name is checked here. On NULL the field
        ' keeps its default, because assigning DBNull directly to a String, Integer or Boolean
        ' would throw.
        If lc_dtrReader("id").GetType.ToString <> "System.DBNull" Then
          a_int_id = lc_dtrReader("id")
          m_int_id = a_int_id
        End If
        If lc_dtrReader("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = lc_dtrReader("uid")
        If lc_dtrReader("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = lc_dtrReader("eid")
        If lc_dtrReader("active").GetType.ToString <> "System.DBNull" Then
          a_bol_active = lc_dtrReader("active")
          m_bol_active = a_bol_active
        End If
        If lc_dtrReader("documento.requisicion").GetType.ToString <> "System.DBNull" Then
          a_str_documento_requisicion = lc_dtrReader("documento.requisicion")
          ' Both copies get the same value, so a fresh load counts as unchanged when
          ' f_strActualizar compares them.
          m_str_documento_requisicion = a_str_documento_requisicion
        End If
        If lc_dtrReader("telefonoEntrega").GetType.ToString <> "System.DBNull" Then
          a_str_telefonoEntrega = lc_dtrReader("telefonoEntrega")
          m_str_telefonoEntrega = a_str_telefonoEntrega
        End If
        If lc_dtrReader("direccionEntrega").GetType.ToString <> "System.DBNull" Then
          a_str_direccionEntrega = lc_dtrReader("direccionEntrega")
          m_str_direccionEntrega = a_str_direccionEntrega
        End If
        If lc_dtrReader("asunto").GetType.ToString <> "System.DBNull" Then
          a_str_asunto = lc_dtrReader("asunto")
          m_str_asunto = a_str_asunto
        End If
        If lc_dtrReader("observaciones").GetType.ToString <> "System.DBNull" Then
          a_str_observaciones = lc_dtrReader("observaciones")
          m_str_observaciones = a_str_observaciones
        End If
        If lc_dtrReader("solicitante").GetType.ToString <> "System.DBNull" Then
          a_str_solicitante = lc_dtrReader("solicitante")
          m_str_solicitante = a_str_solicitante
        End If
        If lc_dtrReader("id_sucursal").GetType.ToString <> "System.DBNull" Then
          a_int_id_sucursal = lc_dtrReader("id_sucursal")
          m_int_id_sucursal = a_int_id_sucursal
        End If
      End If
    Catch ex As Exception
      ' The reader is closed before rethrowing. The Finally block repeats the same check, and the
      ' IsClosed test keeps it from closing twice.
      If Not lc_dtrReader Is Nothing Then
        If Not lc_dtrReader.IsClosed Then
          lc_dtrReader.Close()
        End If
      End If
      ' The new exception carries only the message text, so the original exception type and stack
      ' trace do not reach the caller.
      Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
    Finally
      If Not lc_dtrReader Is Nothing Then
        If Not lc_dtrReader.IsClosed Then
          lc_dtrReader.Close()
        End If
      End If
    End Try
  End Sub
#End Region
#Region " Metodo Actualizar"
  ''' <summary>
  ''' Updates the document with id a_int_id. It returns an empty string on success or the exception
  ''' message on failure, and execution errors are not thrown. The command runs inside p_trn when
  ''' one is given, otherwise on its own connection.
  ''' </summary>
  Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
    Dim lc_bolResultado As Integer
    Dim lc_strError As String = ""
    ' m_db is Nothing after deserialization, so it is rebuilt before the command is created.
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    'LLamado al procedimiento almacenado
    Dim lc_cmdComando As System.Data.Common.DbCommand = _
       m_db.GetSqlStringCommand("upd_doc_documento_requisicion")
    lc_cmdComando.CommandType = System.Data.CommandType.StoredProcedure
    'Parametros'
    m_db.AddInParameter(lc_cmdComando, "@p_id", DbType.Int32, a_int_id)
    ' Each requisition field is sent only if it differs from its loaded twin; an unchanged field
    ' is left out of the parameter list. Example: a row loaded with asunto "A", then a_str_asunto
    ' set to "B", adds only @p_asunto among these optional parameters, besides the id and the base
    ' fields that follow.
    If Not (a_bol_active = m_bol_active) Then
      m_db.AddInParameter(lc_cmdComando, "@p_active", DbType.Boolean, a_bol_active)
    End If
    If Not (a_str_documento_requisicion = m_str_documento_requisicion) Then
      m_db.AddInParameter(lc_cmdComando, "@p_documento_requisicion", DbType.String, a_str_documento_requisicion)
    End If
    If Not (a_str_telefonoEntrega = m_str_telefonoEntrega) Then
      m_db.AddInParameter(lc_cmdComando, "@p_telefonoEntrega", DbType.String, a_str_telefonoEntrega)
    End If
    If Not (a_str_direccionEntrega = m_str_direccionEntrega) Then
      m_db.AddInParameter(lc_cmdComando, "@p_direccionEntrega", DbType.String, a_str_direccionEntrega)
    End If
    If Not (a_str_asunto = m_str_asunto) Then
      m_db.AddInParameter(lc_cmdComando, "@p_asunto", DbType.String, a_str_asunto)
    End If
    If Not (a_str_observaciones = m_str_observaciones) Then
      m_db.AddInParameter(lc_cmdComando, "@p_observaciones", DbType.String, a_str_observaciones)
    End If
    If Not (a_str_solicitante = m_str_solicitante) Then
      m_db.AddInParameter(lc_cmdComando, "@p_solicitante", DbType.String, a_str_solicitante)
    End If
    If Not (a_int_id_sucursal = m_int_id_sucursal) Then
      m_db.AddInParameter(lc_cmdComando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
    End If
    'Campos Obligatorios'
    'Identificador de usuario que modifica - El Activo Modificado
    'Campos Obligatorios del activo modificado
    m_db.AddInParameter(lc_cmdComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
    ' Unlike the requisition fields above, the base document fields are sent on every update
    ' whether or not they changed.
    m_db.AddInParameter(lc_cmdComando, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
    m_db.AddInParameter(lc_cmdComando, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
    m_db.AddInParameter(lc_cmdComando, "@p_prefijo", DbType.String, a_str_prefijo)
    m_db.AddInParameter(lc_cmdComando, "@p_subtotal", DbType.Double, a_dbl_subtotal)
    m_db.AddInParameter(lc_cmdComando, "@p_descuento", DbType.Double, a_dbl_descuento)
    m_db.AddInParameter(lc_cmdComando, "@p_iva", DbType.Double, a_dbl_iva)
    m_db.AddInParameter(lc_cmdComando, "@p_total", DbType.Double, a_dbl_total)
    m_db.AddInParameter(lc_cmdComando, "@p_costo", DbType.Double, a_dbl_costo)
    m_db.AddInParameter(lc_cmdComando, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
    m_db.AddInParameter(lc_cmdComando, "@p_trm", DbType.Double, a_dbl_trm)
    m_db.AddInParameter(lc_cmdComando, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
    m_db.AddInParameter(lc_cmdComando, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
    m_db.AddInParameter(lc_cmdComando, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
    m_db.AddInParameter(lc_cmdComando, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
    m_db.AddInParameter(lc_cmdComando, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
    m_db.AddInParameter(lc_cmdComando, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
    m_db.AddInParameter(lc_cmdComando, "@p_id_documento", DbType.Int32, a_int_id_documento)
    m_db.AddInParameter(lc_cmdComando, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
    m_db.AddInParameter(lc_cmdComando, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
    m_db.AddInParameter(lc_cmdComando, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
    m_db.AddInParameter(lc_cmdComando, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
    m_db.AddInParameter(lc_cmdComando, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
    m_db.AddInParameter(lc_cmdComando, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
    m_db.AddInParameter(lc_cmdComando, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
    m_db.AddInParameter(lc_cmdComando, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
    m_db.AddInParameter(lc_cmdComando, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
    m_db.AddInParameter(lc_cmdComando, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
    m_db.AddInParameter(lc_cmdComando, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
    m_db.AddInParameter(lc_cmdComando, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)
    'Ejecucion del procedimiento almacenado'
    Try
      ' With a transaction, the command runs on that transaction's connection, so commit or
      ' rollback stays with the caller.
      If p_trn IsNot Nothing Then
        lc_bolResultado = m_db.ExecuteNonQuery(lc_cmdComando, p_trn)
      Else
        lc_bolResultado = m_db.ExecuteNonQuery(lc_cmdComando)
      End If
    Catch ex As Exception
      ' Only the message is kept, so callers detect failure by checking for a non-empty return
      ' value.
      lc_strError = ex.Message
    End Try
    Return lc_strError
  End Function 'f_strActualizar
#End Region
#Region "Metodo Insertar (No Shared)"
  ''' <summary>
  ''' Inserts a new requisition with every requisition and base field. It first records the given
  ''' uid and eid on the instance, and uses the instance's user id as both creator and modifier.
  ''' </summary>
  Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    Dim lc_dtrReader As SqlClient.SqlDataReader = Nothing
    Dim lc_cmdComando As System.Data.Common.DbCommand = _
       m_db.GetSqlStringCommand("ins_doc_documento_requisicion")
    Dim lc_strError As String = ""
    ' Assigned before the parameters are built, so the instance keeps these identifiers even if
    ' the insert then fails.
    m_str_eid = p_str_eid
    m_str_uid = p_str_uid
    lc_cmdComando.CommandType = System.Data.CommandType.StoredProcedure
    m_db.AddInParameter(lc_cmdComando, "@p_uid", DbType.String, m_str_uid)
    m_db.AddInParameter(lc_cmdComando, "@p_eid", DbType.String, m_str_eid)
    m_db.AddInParameter(lc_cmdComando, "@p_documento_requisicion", DbType.String, a_str_documento_requisicion)
    m_db.AddInParameter(lc_cmdComando, "@p_telefonoEntrega", DbType.String, a_str_telefonoEntrega)
    m_db.AddInParameter(lc_cmdComando, "@p_direccionEntrega", DbType.String, a_str_direccionEntrega)
    m_db.AddInParameter(lc_cmdComando, "@p_asunto", DbType.String, a_str_asunto)
    m_db.AddInParameter(lc_cmdComando, "@p_observaciones", DbType.String, a_str_observaciones)
    m_db.AddInParameter(lc_cmdComando, "@p_solicitante", DbType.String, a_str_solicitante)
    m_db.AddInParameter(lc_cmdComando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
    'Campos Obligatorios
    m_db.AddInParameter(lc_cmdComando, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
    m_db.AddInParameter(lc_cmdComando, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
    m_db.AddInParameter(lc_cmdComando, "@p_prefijo", DbType.String, a_str_prefijo)
    m_db.AddInParameter(lc_cmdComando, "@p_subtotal", DbType.Double, a_dbl_subtotal)
    m_db.AddInParameter(lc_cmdComando, "@p_descuento", DbType.Double, a_dbl_descuento)
    m_db.AddInParameter(lc_cmdComando, "@p_iva", DbType.Double, a_dbl_iva)
    m_db.AddInParameter(lc_cmdComando, "@p_total", DbType.Double, a_dbl_total)
    m_db.AddInParameter(lc_cmdComando, "@p_costo", DbType.Double, a_dbl_costo)
    m_db.AddInParameter(lc_cmdComando, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
    m_db.AddInParameter(lc_cmdComando, "@p_trm", DbType.Double, a_dbl_trm)
    m_db.AddInParameter(lc_cmdComando, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
    m_db.AddInParameter(lc_cmdComando, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
    m_db.AddInParameter(lc_cmdComando, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
    m_db.AddInParameter(lc_cmdComando, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
    m_db.AddInParameter(lc_cmdComando, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
    m_db.AddInParameter(lc_cmdComando, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
    m_db.AddInParameter(lc_cmdComando, "@p_id_documento", DbType.Int32, a_int_id_documento)
    m_db.AddInParameter(lc_cmdComando, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
    m_db.AddInParameter(lc_cmdComando, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
    m_db.AddInParameter(lc_cmdComando, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
    m_db.AddInParameter(lc_cmdComando, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
    m_db.AddInParameter(lc_cmdComando, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
    m_db.AddInParameter(lc_cmdComando, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
    m_db.AddInParameter(lc_cmdComando, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
    m_db.AddInParameter(lc_cmdComando, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
    m_db.AddInParameter(lc_cmdComando, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
    m_db.AddInParameter(lc_cmdComando, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
    m_db.AddInParameter(lc_cmdComando, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
    m_db.AddInParameter(lc_cmdComando, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)
    m_db.AddInParameter(lc_cmdComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
    m_db.AddInParameter(lc_cmdComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
    ' Execution and the returned string are left to f_str_crearDocumento, which receives the
    ' prepared command and the optional transaction.
    Return f_str_crearDocumento(lc_cmdComando, p_trn)
  End Function
#End Region
#Region " Metodo Activar (No Shared)"
  ''' <summary>
  ''' Sets the active flag of document a_int_id to a_bol_active. The flag is always sent here,
  ''' unlike f_strActualizar, which sends it only when it changed. Returns an empty string, or a
  ''' message prefixed with the class and method name.
  ''' </summary>
  Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
    Dim lc_bolResultado As Integer
    Dim lc_strError As String = ""
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    'LLamado al procedimiento almacenado
    Dim lc_cmdComando As System.Data.Common.DbCommand = _
       m_db.GetSqlStringCommand("act_doc_documento_requisicion")
    lc_cmdComando.CommandType = System.Data.CommandType.StoredProcedure
    'Parametros'
    m_db.AddInParameter(lc_cmdComando, "@p_id", DbType.Int32, a_int_id)
    m_db.AddInParameter(lc_cmdComando, "@p_active", DbType.Boolean, a_bol_active)
    'Campos Obligatorios'
    'Identificador de usuario que modifica - El Activo Modificado
    m_db.AddInParameter(lc_cmdComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
    'Execucion del procedimiento almacenado'
    Try
      If p_trn IsNot Nothing Then
        lc_bolResultado = m_db.ExecuteNonQuery(lc_cmdComando, p_trn)
      Else
        lc_bolResultado = m_db.ExecuteNonQuery(lc_cmdComando)
      End If
    Catch ex As Exception
      lc_strError = Me.GetType.Name + " - f_strActivar : " + ex.Message
    End Try
    Return lc_strError
  End Function 'f_strActivar
#End Region
#Region " Metodo Activar (Shared)"
  ''' <summary>
  ''' Shared form of activation for callers that hold the id and flag as strings. It builds its own
  ''' Database on each call, and p_trn may be Nothing.
  ''' </summary>
  Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
    Dim lc_bolResultado As Integer
    Dim lc_strError As String = ""
    Dim lc_dtl_conexion As New conexion
    Dim lc_db As Database
    lc_db = conexion.CrearBaseDatos(lc_dtl_conexion.f_str_cadenaConexion)

    'LLamado al procedimiento almacenado
    Dim lc_cmdComando As System.Data.Common.DbCommand = _
       lc_db.GetSqlStringCommand("act_doc_documento_requisicion")
    lc_cmdComando.CommandType = System.Data.CommandType.StoredProcedure
    'Parametros'
    lc_db.AddInParameter(lc_cmdComando, "@p_id", DbType.Int32, CInt(p_int_id))
    ' Only the exact string "0" means inactive; any other value, including an empty string,
    ' activates. The CInt conversion of p_int_id runs before the Try, so a non-numeric id throws
    ' instead of being returned as a message.
    lc_db.AddInParameter(lc_cmdComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
    'Campos Obligatorios'
    'Identificador de usuario que modifica - El Activo Modificado
    lc_db.AddInParameter(lc_cmdComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
    'Execucion del procedimiento almacenado'
    Try
      If p_trn IsNot Nothing Then
        lc_bolResultado = lc_db.ExecuteNonQuery(lc_cmdComando, p_trn)
      Else
        lc_bolResultado = lc_db.ExecuteNonQuery(lc_cmdComando)
      End If
    Catch ex As Exception
      ' Unlike f_strActivar, this message has only the method prefix and no class name.
      lc_strError = " - f_strActivarXID : " + ex.Message
    End Try
    Return lc_strError
  End Function 'f_strActivarXID
#End Region
#Region "Metodo Tabla (Shared) 1"
  ''' <summary>
  ''' Returns requisitions from a select procedure. Filter, order and fields are added as parameters
  ''' only when non-empty, so otherwise the procedure's own defaults apply. Failures are rethrown
  ''' with a method-name prefix.
  ''' </summary>
  Public Shared Function f_dttdoc_documento_requisiciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
    Dim lc_dtlConexion As New conexion
    Dim lc_dtsDataset As New DataSet
    Dim lc_comando As Common.DbCommand
    Dim lc_db As Database
    lc_db = conexion.CrearBaseDatos(lc_dtlConexion.f_str_cadenaConexion)
    ' An empty eid selects the plain procedure; any other value switches to the _m variant and
    ' passes eid to it.
    If p_str_eid = "" Then
      lc_comando = lc_db.GetSqlStringCommand("sel_doc_documento_requisiciones")
    Else
      lc_comando = lc_db.GetSqlStringCommand("sel_doc_documento_requisiciones_m")
      lc_db.AddInParameter(lc_comando, "@p_eid", DbType.String, p_str_eid)
    End If
    lc_comando.CommandType = System.Data.CommandType.StoredProcedure
    If p_str_filtro <> "" Then
      lc_db.AddInParameter(lc_comando, "@p_filtro", DbType.String, p_str_filtro)
    End If
    If p_str_orden <> "" Then
      lc_db.AddInParameter(lc_comando, "@p_orden", DbType.String, p_str_orden)
    End If
    If p_str_campos <> "" Then
      lc_db.AddInParameter(lc_comando, "@p_campos", DbType.String, p_str_campos)
    End If
    Try
      lc_dtsDataset = lc_db.ExecuteDataSet(lc_comando)
      ' Only the first result table is returned, renamed to this fixed name.
      lc_dtsDataset.Tables(0).TableName = "doc_documento.requisicion"
      Return lc_dtsDataset.Tables(0)
    Catch ex As Exception
      Throw New Exception("f_dttdoc_documento.requisiciones : " + ex.Message)
    End Try
  End Function
#End Region
#Region "Metodo Tabla (Shared) 2"
  ''' <summary>
  ''' List counterpart of the table query, using the lis_ procedures and no filter, order or field
  ''' parameters. eid chooses between the plain and _m procedure in the same way.
  ''' </summary>
  Public Shared Function f_dttListadoc_documento_requisiciones(ByVal p_str_eid As String) As DataTable
    Dim lc_dtlConexion As New conexion
    Dim lc_dtsDataset As New DataSet
    Dim lc_comando As Common.DbCommand
    Dim lc_db As Database
    lc_db = conexion.CrearBaseDatos(lc_dtlConexion.f_str_cadenaConexion)
    If p_str_eid = "" Then
      lc_comando = lc_db.GetSqlStringCommand("lis_doc_documento_requisiciones")
    Else
      lc_comando = lc_db.GetSqlStringCommand("lis_doc_documento_requisiciones_m")
      lc_db.AddInParameter(lc_comando, "@p_eid", DbType.String, p_str_eid)
    End If
    lc_comando.CommandType = System.Data.CommandType.StoredProcedure
    Try
      lc_dtsDataset = lc_db.ExecuteDataSet(lc_comando)
      lc_dtsDataset.Tables(0).TableName = "doc_documento_requisicion"
      Return lc_dtsDataset.Tables(0)
    Catch ex As Exception
      Throw New Exception(" - f_dttListadoc_documento.requisiciones : " + ex.Message)
    End Try
  End Function
#End Region
#Region "Metodo Enlazar Auxiliares"
  ''' <summary>
  ''' Loads auxiliary display data for the current a_int_id, so the id has to be set first, for
  ''' example by the id constructor.
  ''' </summary>
  Public Sub f_str_enlazarAuxiliares()
    Dim lc_dtsDataset As New DataSet
    Dim lc_cmdComando As System.Data.Common.DbCommand
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    'LLamado al procedimiento almacenado
    lc_cmdComando = m_db.GetSqlStringCommand("reg_doc_documento_requisicion_aux")
    lc_cmdComando.CommandType = System.Data.CommandType.StoredProcedure
    'Parametro'
    m_db.AddInParameter(lc_cmdComando, "@p_id", DbType.Int32, a_int_id)
    Try
      ' ExecuteDataSet fills every result set, and any error is rethrown with the class and method
      ' name.
      lc_dtsDataset = m_db.ExecuteDataSet(lc_cmdComando)
      'Verificamos que el resultado de la consulta sea = 1
      If lc_dtsDataset.Tables.Count = 1 AndAlso lc_dtsDataset.Tables(0).Rows.Count = 1 Then
        ' Set only when the procedure returns exactly one table with exactly one row. On zero or
        ' several rows, a_str_sucursal_aux keeps its previous value. A NULL sucursal fails the
        ' conversion to String and is rethrown.
        a_str_sucursal_aux = lc_dtsDataset.Tables(0).Rows(0).Item("sucursal")
      End If
    Catch ex As Exception
      Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
    End Try
  End Sub
#End Region
#Region "Actualiza los auxiliares "
  ''' <summary>
  ''' Runs ins_doc_documento_requisicion_aux with the given uid, requisition text, and branch name
  ''' and code. It returns the v_count value on success or the exception message on failure, both as
  ''' strings.
  ''' </summary>
  Public Function f_strActualizar_doc_documento_requisicion_aux(ByVal p_str_uid As String, ByVal p_str_documento_requisicion As String, ByVal p_str_documento_requisicion_sucursal_sucursal As String, ByVal p_str_documento_requisicion_sucursal_sucursal_codigo As String) As String
    Dim lc_dts_cant As New DataSet
    Dim lc_str_cant As String = ""
    Dim lc_cmd_comando As System.Data.Common.DbCommand = _
       m_db.GetSqlStringCommand("ins_doc_documento_requisicion_aux")
    lc_cmd_comando.CommandType = System.Data.CommandType.StoredProcedure
    'Declarar los parametros de la tabla principal
    m_db.AddInParameter(lc_cmd_comando, "@p_uid", DbType.String, p_str_uid)
    m_db.AddInParameter(lc_cmd_comando, "@p_documento_requisicion", DbType.String, p_str_documento_requisicion)
    'Declaración de parametros para los auxiliares
    m_db.AddInParameter(lc_cmd_comando, "@p_documento_requisicion_sucursal_sucursal", DbType.String, p_str_documento_requisicion_sucursal_sucursal)
    m_db.AddInParameter(lc_cmd_comando, "@p_documento_requisicion_sucursal_sucursal_codigo", DbType.String, p_str_documento_requisicion_sucursal_sucursal_codigo)
    Try
      lc_dts_cant = m_db.ExecuteDataSet(lc_cmd_comando)
      ' v_count is read from the first row of the last result table, so any result sets before it
      ' are ignored. If the last table has no rows, the access throws and its message is returned.
      lc_str_cant = lc_dts_cant.Tables(lc_dts_cant.Tables.Count - 1).Rows(0).Item("v_count")
      lc_dts_cant.Dispose()
    Catch ex As Exception
      lc_str_cant = ex.Message
    End Try
    Return lc_str_cant
  End Function
  ''' <summary>
  ''' Uses the same procedure, parameters and result handling as
  ''' f_strActualizar_doc_documento_requisicion_aux.
  ''' </summary>
  Public Function f_strInsertar_doc_documento_requisicion_aux(ByVal p_str_uid As String, ByVal p_str_documento_requisicion As String, ByVal p_str_documento_requisicion_sucursal_sucursal As String, ByVal p_str_documento_requisicion_sucursal_sucursal_codigo As String) As String
    Dim lc_dts_cant As New DataSet
    Dim lc_str_cant As String = ""
    Dim lc_cmd_comando As System.Data.Common.DbCommand = _
       m_db.GetSqlStringCommand("ins_doc_documento_requisicion_aux")
    lc_cmd_comando.CommandType = System.Data.CommandType.StoredProcedure
    'Declarar los parametros de la tabla principal
    m_db.AddInParameter(lc_cmd_comando, "@p_uid", DbType.String, p_str_uid)
    m_db.AddInParameter(lc_cmd_comando, "@p_documento_requisicion", DbType.String, p_str_documento_requisicion)
    'Declaración de parametros para los auxiliares
    m_db.AddInParameter(lc_cmd_comando, "@p_documento_requisicion_sucursal_sucursal", DbType.String, p_str_documento_requisicion_sucursal_sucursal)
    m_db.AddInParameter(lc_cmd_comando, "@p_documento_requisicion_sucursal_sucursal_codigo", DbType.String, p_str_documento_requisicion_sucursal_sucursal_codigo)
    Try
      lc_dts_cant = m_db.ExecuteDataSet(lc_cmd_comando)
      lc_str_cant = lc_dts_cant.Tables(lc_dts_cant.Tables.Count - 1).Rows(0).Item("v_count")
      lc_dts_cant.Dispose()
    Catch ex As Exception
      lc_str_cant = ex.Message
    End Try
    Return lc_str_cant
  End Function
#End Region
End Class 'doc_documento_requisicion
End Namespace
