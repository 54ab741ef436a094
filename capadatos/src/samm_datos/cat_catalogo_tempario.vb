' Loads, inserts, updates and lists "tempario" catalog records through stored procedures,
' extending cat_catalogo with its own columns. The loading constructor reads one row into paired
' fields: a public a_ value the caller edits and a private m_ snapshot. f_strActualizar compares
' each pair and sends only the columns that changed, while f_strInsertar sends every column and
' then copies a_ into m_ under the returned id. Shared methods cover summaries, lists and
' activation by id; instance methods list related rows for the current a_int_id. Each query with a
' non-empty eid switches to the "_m" variant of the procedure and adds @p_eid. Write methods
' return an empty string on success or the error text, while read methods rethrow with the method
' name prefixed.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos

''' <summary>
''' Each tempario column is held twice: a public a_ field that callers edit and a private m_ field
''' with the value last loaded or inserted. f_strActualizar compares each pair to decide which
''' columns to send, so callers should write only the a_ side.
''' </summary>
<Serializable()> _
Public Class cat_catalogo_tempario
  Inherits cat_catalogo

  ''' <summary>
  ''' Editable values, starting at the defaults a new record is inserted with; the loading
  ''' constructor overwrites each one whose column is not NULL.
  ''' </summary>
  Public a_str_catalogo_tempario As String = ""
  Public a_dbl_duracionEstimada As Double = 0
  Public a_bol_enTaller As Boolean = True
  Public a_bol_esCiclico As Boolean = True
  Public a_bol_detieneEquipos As Boolean = True
  Public a_dbl_horasDetencion As Double = 0
  Public a_int_periodoHoras As Integer = 0
  Public a_bol_facturaTodo As Boolean = False
  Public a_int_periodoDias As Integer = 0
  Public a_dbl_porcGarantia As Double = 0
  Public a_dbl_porcTropicalizacion As Double = 0
  Public a_int_id_tipoServicio As Integer = 0
  ''' <summary>
  ''' Filled only by f_str_enlazarAuxiliares; neither insert nor update sends it.
  ''' </summary>
  Public a_str_tipoServicio_aux As String = ""
  Public a_bol_proyectar As Boolean = False
  Public a_bol_incluirMenores As Boolean = True
  Public a_int_modoAjuste As Integer = 0
  ''' <summary>
  ''' Snapshots of the stored values, set equal to the matching a_ field after a load or a
  ''' successful insert. Changing one of these apart from its a_ field makes f_strActualizar treat
  ''' that column as changed or unchanged regardless of the caller's edit.
  ''' </summary>
  Private m_str_catalogo_tempario As String = ""
  Private m_dbl_duracionEstimada As Double = 0
  Private m_bol_enTaller As Boolean = True
  Private m_bol_esCiclico As Boolean = True
  Private m_bol_detieneEquipos As Boolean = True
  Private m_dbl_horasDetencion As Double = 0
  Private m_int_periodoHoras As Integer = 0
  Private m_bol_facturaTodo As Boolean = False
  Private m_int_periodoDias As Integer = 0
  Private m_dbl_porcGarantia As Double = 0
  Private m_dbl_porcTropicalizacion As Double = 0
  Private m_int_id_tipoServicio As Integer = 0
  Private m_str_tipoServicio_aux As String = ""
  Private m_bol_proyectar As Boolean = False
  Private m_bol_incluirMenores As Boolean = True
  Private m_int_modoAjuste As Integer = 0
  ''' <summary>
  ''' Set from the loaded row or from the arguments of f_strInsertar; the instance methods send uid
  ''' and eid only on insert.
  ''' </summary>
  Private m_str_uid As String = ""
  Private m_str_eid As String = ""
  ''' <summary>
  ''' Recorded by both constructors and sent as the modifying user by f_strActualizar, f_strInsertar
  ''' and f_strActivar; on insert it also fills the creating user.
  ''' </summary>
  Private m_int_id_usuario_modifico As Integer = 0
  ''' <summary>
  ''' This field is excluded from serialization, so a deserialized instance holds Nothing here.
  ''' f_strInsertar, f_strActualizar, f_strActivar and the related-list methods rebuild the database
  ''' object before use; f_str_enlazarAuxiliares and the _aux methods call it directly.
  ''' </summary>
  <NonSerialized()> _
  Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

   ''' <summary>
   ''' Builds a summary for one catalog id and returns it as a single table, whatever number of
   ''' result sets the procedure produces.
   ''' </summary>
   Public Shared Function f_dtt_resumenTempario(ByVal p_int_idcatalogo As Integer, ByVal p_str_eid As String) As DataTable
    Dim ds As New DataSet
    Dim l_dbCommand As Common.DbCommand
    Dim l_db As Database
    l_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    ' An empty eid selects the plain procedure; any other value selects the "_m" variant and adds
    ' @p_eid before @p_id_catalogo.
    If p_str_eid = "" Then
      l_dbCommand = l_db.GetSqlStringCommand("a_sel_cat_resumenTempario")
    
      Else
      l_dbCommand = l_db.GetSqlStringCommand("a_sel_cat_resumenTempario_m")
    
          l_db.AddInParameter(l_dbCommand, "@p_eid", DbType.String, p_str_eid)
      
    End If
    l_dbCommand.CommandType = CommandType.StoredProcedure
    l_db.AddInParameter(l_dbCommand, "@p_id_catalogo", DbType.Int32, p_int_idcatalogo)
    Try
      ' Any failure, including one from the merge, is rethrown as a new exception whose message is
      ' the method name plus the original text.
      ds = l_db.ExecuteDataSet(l_dbCommand)
      Return f_dtt_combinarTablas(ds)
    Catch ex As Exception
      Throw New Exception("f_dtt_resumenTempario : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Folds every table of the set into one. Merge adds columns missing from the accumulator, so a
  ''' row from a table without a given column holds DBNull there. Example: one table with columns
  ''' A,B and 3 rows plus one with A,C and 2 rows, no primary keys, gives 5 rows over A,B,C. An
  ''' empty DataSet yields an empty table with no columns.
  ''' </summary>
  Private Shared Function f_dtt_combinarTablas(ByVal p_dts As DataSet) As DataTable
    Dim dttTemporal As New DataTable
    For Each l_dtt As DataTable In p_dts.Tables
      dttTemporal.Merge(l_dtt, True)
    Next
    Return dttTemporal
  End Function
  ''' <summary>
  ''' Read-only access to the identifiers and audit user; they can be changed only by loading or by
  ''' f_strInsertar.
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
  '''' -------------------------------------------------------------------
  ''''  Constuctor de la clase
  ''''  <param>p_int_idUsuario</param>
  '''' -------------------------------------------------------------------
  Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
    ' No row is read here, so every field keeps its initial value until the caller fills the a_
    ' fields before f_strInsertar.
    MyBase.New(p_int_idUsuarioModifico)
    m_int_id_usuario_modifico = p_int_idUsuarioModifico
  End Sub
  '''' -------------------------------------------------------------------
  ''''  Constuctor de la clase
  ''''  <param>p_int_idUsuario</param>
  '''' -------------------------------------------------------------------
  Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
    ' The m_db field initializer runs once MyBase.New returns and before the rest of this body, so
    ' the database object is ready for the load below.
    MyBase.New(p_id, p_int_idUsuarioModifico)
    Dim l_dtr_datos As SqlDataReader = Nothing
    ' Reads the row by id and copies each non-NULL column into both the a_ field and its m_
    ' snapshot, so a freshly loaded instance has no pending changes for f_strActualizar.
    Dim l_dbc_CatalogoTempario As DbCommand = m_db.GetSqlStringCommand("reg_cat_catalogo_tempario")
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_int_id_usuario_modifico = p_int_idUsuarioModifico
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id", DbType.Int32, p_id)
    Try
      l_dtr_datos = m_db.ExecuteReader(l_dbc_CatalogoTempario)
      ' If the procedure returns no row, nothing is assigned and no error is raised; the instance
      ' simply keeps its initial values.
      If l_dtr_datos.Read Then
        ' NULL columns are detected by comparing the runtime type name with "System.DBNull".
        ' Example: a NULL horasDetencion leaves both fields at 0, so f_strActualizar sends that
        ' column only once the caller sets a_dbl_horasDetencion to something other than 0.
        If l_dtr_datos.Item("id").GetType().ToString() <> "System.DBNull" Then
          a_int_id = l_dtr_datos.Item("id")
          m_int_id = a_int_id
        End If
        If l_dtr_datos.Item("uid").GetType().ToString() <> "System.DBNull" Then
          m_str_uid = l_dtr_datos.Item("uid")
        End If
        If l_dtr_datos.Item("eid").GetType().ToString() <> "System.DBNull" Then
          m_str_eid = l_dtr_datos.Item("eid")
        End If
        If l_dtr_datos.Item("active").GetType().ToString() <> "System.DBNull" Then
          a_bol_active = l_dtr_datos.Item("active")
          m_bol_active = a_bol_active
        End If
        ' The reader column name contains a dot and must be matched exactly as written.
        If l_dtr_datos.Item("catalogo.tempario").GetType().ToString() <> "System.DBNull" Then
          a_str_catalogo_tempario = l_dtr_datos.Item("catalogo.tempario")
          m_str_catalogo_tempario = a_str_catalogo_tempario
        End If
        If l_dtr_datos.Item("duracionEstimada").GetType().ToString() <> "System.DBNull" Then
          a_dbl_duracionEstimada = l_dtr_datos.Item("duracionEstimada")
          m_dbl_duracionEstimada = a_dbl_duracionEstimada
        End If
        If l_dtr_datos.Item("enTaller").GetType().ToString() <> "System.DBNull" Then
          a_bol_enTaller = l_dtr_datos.Item("enTaller")
          m_bol_enTaller = a_bol_enTaller
        End If
        If l_dtr_datos.Item("esCiclico").GetType().ToString() <> "System.DBNull" Then
          a_bol_esCiclico = l_dtr_datos.Item("esCiclico")
          m_bol_esCiclico = a_bol_esCiclico
        End If
        If l_dtr_datos.Item("detieneEquipos").GetType().ToString() <> "System.DBNull" Then
          a_bol_detieneEquipos = l_dtr_datos.Item("detieneEquipos")
          m_bol_detieneEquipos = a_bol_detieneEquipos
        End If
        If l_dtr_datos.Item("horasDetencion").GetType().ToString() <> "System.DBNull" Then
          a_dbl_horasDetencion = l_dtr_datos.Item("horasDetencion")
          m_dbl_horasDetencion = a_dbl_horasDetencion
        End If
        If l_dtr_datos.Item("periodoHoras").GetType().ToString() <> "System.DBNull" Then
          a_int_periodoHoras = l_dtr_datos.Item("periodoHoras")
          m_int_periodoHoras = a_int_periodoHoras
        End If
        If l_dtr_datos.Item("facturaTodo").GetType().ToString() <> "System.DBNull" Then
          a_bol_facturaTodo = l_dtr_datos.Item("facturaTodo")
          m_bol_facturaTodo = a_bol_facturaTodo
        End If
        If l_dtr_datos.Item("periodoDias").GetType().ToString() <> "System.DBNull" Then
          a_int_periodoDias = l_dtr_datos.Item("periodoDias")
          m_int_periodoDias = a_int_periodoDias
        End If
        If l_dtr_datos.Item("porcGarantia").GetType().ToString() <> "System.DBNull" Then
          a_dbl_porcGarantia = l_dtr_datos.Item("porcGarantia")
          m_dbl_porcGarantia = a_dbl_porcGarantia
        End If
        If l_dtr_datos.Item("porcTropicalizacion").GetType().ToString() <> "System.DBNull" Then
          a_dbl_porcTropicalizacion = l_dtr_datos.Item("porcTropicalizacion")
          m_dbl_porcTropicalizacion = a_dbl_porcTropicalizacion
        End If
        If l_dtr_datos.Item("id_tipoServicio").GetType().ToString() <> "System.DBNull" Then
          a_int_id_tipoServicio = l_dtr_datos.Item("id_tipoServicio")
          m_int_id_tipoServicio = a_int_id_tipoServicio
        End If
        If l_dtr_datos.Item("proyectar").GetType().ToString() <> "System.DBNull" Then
          a_bol_proyectar = l_dtr_datos.Item("proyectar")
          m_bol_proyectar = a_bol_proyectar
        End If
        If l_dtr_datos.Item("incluirMenores").GetType().ToString() <> "System.DBNull" Then
          a_bol_incluirMenores = l_dtr_datos.Item("incluirMenores")
          m_bol_incluirMenores = a_bol_incluirMenores
        End If
        If l_dtr_datos.Item("modoAjuste").GetType().ToString() <> "System.DBNull" Then
          a_int_modoAjuste = l_dtr_datos.Item("modoAjuste")
          m_int_modoAjuste = a_int_modoAjuste
        End If
      End If
    Catch exc As Exception
      ' The reader is closed here before rethrowing and checked again in Finally; the IsClosed
      ' test keeps the second close from running on an already closed reader.
      If l_dtr_datos IsNot Nothing Then
        If l_dtr_datos.IsClosed = False Then l_dtr_datos.Close()
      End If
      ' The new exception carries only the type name and the original message.
      Throw New Exception(Me.GetType.Name & "- New   : " & exc.Message)
    Finally
      If l_dtr_datos IsNot Nothing Then
        If l_dtr_datos.IsClosed = False Then l_dtr_datos.Close()
      End If
    End Try
  End Sub
  '''' -------------------------------------------------------------------
  ''''  Actualiza un registro en la base de datos
  '''' -------------------------------------------------------------------
  Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
    ' Returns an empty string when the procedure runs without error, otherwise the exception
    ' message; nothing is thrown to the caller.
    Dim l_int_retorno As Integer
    Dim l_str_mensaje As String = ""
    ' The database object is rebuilt when missing, as it is after deserialization.
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    Dim l_dbc_CatalogoTempario As DbCommand = m_db.GetSqlStringCommand("upd_cat_catalogo_tempario")
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id", DbType.Int32, a_int_id)
    ' Each tempario column is added only when its a_ value differs from the m_ snapshot, so an
    ' untouched column is left out of the call. Example: loaded duracionEstimada 2.5, caller sets
    ' 3, so @p_duracionEstimada = 3 is sent, while an unchanged enTaller adds no parameter.
    If (a_bol_active <> m_bol_active) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_active", DbType.Boolean, a_bol_active)
    End If
    If (a_str_catalogo_tempario <> m_str_catalogo_tempario) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_catalogo_tempario", DbType.String, a_str_catalogo_tempario)
    End If
    If (a_dbl_duracionEstimada <> m_dbl_duracionEstimada) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_duracionEstimada", DbType.Double, a_dbl_duracionEstimada)
    End If
    If (a_bol_enTaller <> m_bol_enTaller) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_enTaller", DbType.Boolean, a_bol_enTaller)
    End If
    If (a_bol_esCiclico <> m_bol_esCiclico) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_esCiclico", DbType.Boolean, a_bol_esCiclico)
    End If
    If (a_bol_detieneEquipos <> m_bol_detieneEquipos) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_detieneEquipos", DbType.Boolean, a_bol_detieneEquipos)
    End If
    If (a_dbl_horasDetencion <> m_dbl_horasDetencion) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_horasDetencion", DbType.Double, a_dbl_horasDetencion)
    End If
    If (a_int_periodoHoras <> m_int_periodoHoras) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_periodoHoras", DbType.Int32, a_int_periodoHoras)
    End If
    If (a_bol_facturaTodo <> m_bol_facturaTodo) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_facturaTodo", DbType.Boolean, a_bol_facturaTodo)
    End If
    If (a_int_periodoDias <> m_int_periodoDias) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_periodoDias", DbType.Int32, a_int_periodoDias)
    End If
    If (a_dbl_porcGarantia <> m_dbl_porcGarantia) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_porcGarantia", DbType.Double, a_dbl_porcGarantia)
    End If
    If (a_dbl_porcTropicalizacion <> m_dbl_porcTropicalizacion) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_porcTropicalizacion", DbType.Double, a_dbl_porcTropicalizacion)
    End If
    If (a_int_id_tipoServicio <> m_int_id_tipoServicio) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_tipoServicio", DbType.Int32, a_int_id_tipoServicio)
    End If
    If (a_bol_proyectar <> m_bol_proyectar) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_proyectar", DbType.Boolean, a_bol_proyectar)
    End If
    If (a_bol_incluirMenores <> m_bol_incluirMenores) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_incluirMenores", DbType.Boolean, a_bol_incluirMenores)
    End If
    If (a_int_modoAjuste <> m_int_modoAjuste) Then
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_modoAjuste", DbType.Int32, a_int_modoAjuste)
    End If
    ' From here on the audit user and all base-class columns are sent on every call, changed or
    ' not.
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_catalogo_codigo", DbType.String, a_str_catalogo_codigo)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_codigoInventario", DbType.String, a_str_codigoInventario)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_precioVenta", DbType.Double, a_dbl_precioVenta)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_tiempoConsecucion", DbType.Int32, a_int_tiempoConsecucion)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_esNacional", DbType.Boolean, a_bol_esNacional)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_familia", DbType.Int32, a_int_id_familia)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_subTipoCatalogo", DbType.Int32, a_int_id_subTipoCatalogo)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_unidad", DbType.Int32, a_int_id_unidad)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_impuesto", DbType.Int32, a_int_id_impuesto)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_descripcion", DbType.String, a_str_descripcion)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_bloquearCostear", DbType.Boolean, a_bol_bloquearCostear)
    Try
      ' With a transaction the command joins it and the caller decides on commit or rollback;
      ' without one the library runs it on its own connection.
      If p_trn IsNot Nothing Then
        l_int_retorno = m_db.ExecuteNonQuery(l_dbc_CatalogoTempario, p_trn)
      Else
        l_int_retorno = m_db.ExecuteNonQuery(l_dbc_CatalogoTempario)
      End If
    Catch exc As Exception
      l_str_mensaje = exc.Message
    End Try
    Return l_str_mensaje
  End Function
  ''' <summary>
  ''' Inserts a new record from the current a_ fields plus the given uid and eid, returning an empty
  ''' string on success or a message otherwise.
  ''' </summary>
  Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    Dim l_dtr_datos As SqlDataReader = Nothing
    Dim l_dbc_CatalogoTempario As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_tempario")
    Dim l_message As String = ""
    ' uid and eid are stored on the instance before the call, so they stay set even if the insert
    ' fails.
    m_str_eid = p_str_eid
    m_str_uid = p_str_uid
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    ' Unlike f_strActualizar, every column is sent whatever its snapshot, and the same user id
    ' fills both the creator and the modifier.
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_uid", DbType.String, m_str_uid)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_eid", DbType.String, m_str_eid)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_catalogo_tempario", DbType.String, a_str_catalogo_tempario)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_duracionEstimada", DbType.Double, a_dbl_duracionEstimada)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_enTaller", DbType.Boolean, a_bol_enTaller)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_esCiclico", DbType.Boolean, a_bol_esCiclico)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_detieneEquipos", DbType.Boolean, a_bol_detieneEquipos)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_horasDetencion", DbType.Double, a_dbl_horasDetencion)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_periodoHoras", DbType.Int32, a_int_periodoHoras)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_facturaTodo", DbType.Boolean, a_bol_facturaTodo)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_periodoDias", DbType.Int32, a_int_periodoDias)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_porcGarantia", DbType.Double, a_dbl_porcGarantia)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_porcTropicalizacion", DbType.Double, a_dbl_porcTropicalizacion)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_tipoServicio", DbType.Int32, a_int_id_tipoServicio)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_proyectar", DbType.Boolean, a_bol_proyectar)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_incluirMenores", DbType.Boolean, a_bol_incluirMenores)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_modoAjuste", DbType.Int32, a_int_modoAjuste)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_catalogo_codigo", DbType.String, a_str_catalogo_codigo)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_codigoInventario", DbType.String, a_str_codigoInventario)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_precioVenta", DbType.Double, a_dbl_precioVenta)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_tiempoConsecucion", DbType.Int32, a_int_tiempoConsecucion)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_esNacional", DbType.Boolean, a_bol_esNacional)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_familia", DbType.Int32, a_int_id_familia)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_subTipoCatalogo", DbType.Int32, a_int_id_subTipoCatalogo)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_unidad", DbType.Int32, a_int_id_unidad)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_impuesto", DbType.Int32, a_int_id_impuesto)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_descripcion", DbType.String, a_str_descripcion)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_bloquearCostear", DbType.Boolean, a_bol_bloquearCostear)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
    Try
      If Not p_trn Is Nothing Then
        l_dtr_datos = m_db.ExecuteReader(l_dbc_CatalogoTempario, p_trn)
      Else
        l_dtr_datos = m_db.ExecuteReader(l_dbc_CatalogoTempario)
      End If
      ' The procedure must return a row with an "id" column. That value becomes a_int_id, which
      ' the update, activate and related-list methods then use. The m_ twins are refreshed
      ' here.
      If l_dtr_datos.Read Then
        a_int_id = l_dtr_datos.Item("id")
        m_int_id = a_int_id
        m_str_catalogo_tempario = a_str_catalogo_tempario
        m_dbl_duracionEstimada = a_dbl_duracionEstimada
        m_bol_enTaller = a_bol_enTaller
        m_bol_esCiclico = a_bol_esCiclico
        m_bol_detieneEquipos = a_bol_detieneEquipos
        m_dbl_horasDetencion = a_dbl_horasDetencion
        m_int_periodoHoras = a_int_periodoHoras
        m_bol_facturaTodo = a_bol_facturaTodo
        m_int_periodoDias = a_int_periodoDias
        m_dbl_porcGarantia = a_dbl_porcGarantia
        m_dbl_porcTropicalizacion = a_dbl_porcTropicalizacion
        m_int_id_tipoServicio = a_int_id_tipoServicio
        m_bol_proyectar = a_bol_proyectar
        m_bol_incluirMenores = a_bol_incluirMenores
        m_int_modoAjuste = a_int_modoAjuste
      Else
        ' A call that returns no row is reported with this fixed message rather than an exception,
        ' and the id and snapshots keep their previous values.
        l_message = "No se insertó el registro"
      End If
    Catch exc As Exception
      ' Execution and read errors are returned as text; the Finally block still closes the reader.
      l_message = exc.Message
    Finally
      If l_dtr_datos IsNot Nothing Then
        If l_dtr_datos.IsClosed = False Then l_dtr_datos.Close()
      End If
    End Try
    Return l_message
  End Function
  '''' -------------------------------------------------------------------
  ''''  Actualiza el campo Active el registro de la base de datos
  '''' -------------------------------------------------------------------
  Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
    ' Sends the id, a_bol_active and the audit user, with a_bol_active sent whether or not it
    ' differs from its snapshot; failures come back as a message prefixed with the type name.
    Dim l_int_retorno As Integer
    Dim l_str_mensaje As String = ""
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    Dim l_dbc_CatalogoTempario As DbCommand = m_db.GetSqlStringCommand("act_cat_catalogo_tempario")
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id", DbType.Int32, a_int_id)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_active", DbType.Boolean, a_bol_active)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
    Try
      If p_trn IsNot Nothing Then
        l_int_retorno = m_db.ExecuteNonQuery(l_dbc_CatalogoTempario, p_trn)
      Else
        l_int_retorno = m_db.ExecuteNonQuery(l_dbc_CatalogoTempario)
      End If
    Catch exc As Exception
      l_str_mensaje = Me.GetType.Name & " - f_strActivar : " & exc.Message
    End Try
    Return l_str_mensaje
  End Function
  ''' <summary>
  ''' Shared version of f_strActivar that takes the id and the flag as strings and needs no loaded
  ''' instance; a Nothing transaction runs the command without one.
  ''' </summary>
  Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, _
    ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
    Dim l_db As Database
    Dim l_int_retorno As Integer
    Dim l_str_mensaje As String = ""
    l_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    Dim l_dbc_CatalogoTempario As DbCommand = l_db.GetSqlStringCommand("act_cat_catalogo_tempario")
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    ' CInt runs before the Try, so a non-numeric id raises an exception to the caller instead of
    ' returning a message.
    l_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id", DbType.Int32, CInt(p_int_id))
    ' Only the exact string "0" means inactive; "1", "", "false" or any other text become True.
    l_db.AddInParameter(l_dbc_CatalogoTempario, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
    l_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
    Try
      If p_trn IsNot Nothing Then
        l_int_retorno = l_db.ExecuteNonQuery(l_dbc_CatalogoTempario, p_trn)
      Else
        l_int_retorno = l_db.ExecuteNonQuery(l_dbc_CatalogoTempario)
      End If
    Catch exc As Exception
      l_str_mensaje = " - f_strActivarXID : " & exc.Message
    End Try
    Return l_str_mensaje
  End Function
  '''' -------------------------------------------------------------------
  ''''  Obtiene la informacion de en un datatable
  ''''  <param>p_str_filtro</param>
  ''''  <param>p_str_orden</param>
  '''' -------------------------------------------------------------------
  Public Shared Function f_dttcat_catalogo_temparios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
    ' Filter, order and field-list arguments are each added only when non-empty, so an empty one
    ' leaves that parameter out of the call. Their text goes to the procedure unchanged as string
    ' parameters.
    Dim ds As New DataSet
    Dim l_dbCommand As Common.DbCommand
    Dim l_db As Database
    l_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    If p_str_eid = "" Then
      l_dbCommand = l_db.GetSqlStringCommand("sel_cat_catalogo_temparios")
    Else
      l_dbCommand = l_db.GetSqlStringCommand("sel_cat_catalogo_temparios_m")
      l_db.AddInParameter(l_dbCommand, "@p_eid", DbType.String, p_str_eid)
    End If
    l_dbCommand.CommandType = CommandType.StoredProcedure
    If p_str_filtro <> "" Then l_db.AddInParameter(l_dbCommand, "@p_filtro", DbType.String, p_str_filtro)
    If p_str_orden <> "" Then l_db.AddInParameter(l_dbCommand, "@p_orden", DbType.String, p_str_orden)
    If p_str_campos <> "" Then l_db.AddInParameter(l_dbCommand, "@p_campos", DbType.String, p_str_campos)
    Try
      ds = l_db.ExecuteDataSet(l_dbCommand)
      ' Only the first result set is returned, renamed as shown. If the procedure returns no
      ' result set, Tables(0) fails and the error is rethrown with the prefix.
      ds.Tables(0).TableName = "cat_catalogo.tempario"
      Return ds.Tables(0)
    Catch ex As Exception
      Throw New Exception("f_dttcat_catalogo.temparios : " & ex.Message)
    End Try
  End Function
  '''' -------------------------------------------------------------------
  ''''  Obtiene la informacion de en un datatable
  '''' -------------------------------------------------------------------
  Public Shared Function f_dttListacat_catalogo_temparios(ByVal p_str_eid As String) As DataTable
    ' Same eid rule as the other queries, with no filter arguments; the returned table is named
    ' with an underscore, unlike the one from f_dttcat_catalogo_temparios.
    Dim ds As New DataSet
    Dim l_dbCommand As Common.DbCommand
    Dim l_db As Database
    l_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    If p_str_eid = "" Then
      l_dbCommand = l_db.GetSqlStringCommand("lis_cat_catalogo_temparios")
    Else
      l_dbCommand = l_db.GetSqlStringCommand("lis_cat_catalogo_temparios_m")
      l_db.AddInParameter(l_dbCommand, "@p_eid", DbType.String, p_str_eid)
    End If
    l_dbCommand.CommandType = CommandType.StoredProcedure
    Try
      ds = l_db.ExecuteDataSet(l_dbCommand)
      ds.Tables(0).TableName = "cat_catalogo_tempario"
      Return ds.Tables(0)
    Catch ex As Exception
      Throw New Exception(" - f_dttListacat_catalogo.temparios : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Looks up the auxiliary service-type text for the current a_int_id. The field is set only when
  ''' the call returns exactly one table with exactly one row; any other shape leaves it unchanged.
  ''' </summary>
  Public Sub f_str_enlazarAuxiliares()
    Dim ds As New DataSet
    Dim l_dbc_CatalogoTempario As DbCommand = m_db.GetSqlStringCommand("reg_cat_catalogo_tempario_aux")
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id", DbType.Int32, a_int_id)
    Try
      ds = m_db.ExecuteDataSet(l_dbc_CatalogoTempario)
      If ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count = 1 Then
        ' A NULL tipoServicio cannot convert to String, so it raises an error that is rethrown
        ' with the method name.
        a_str_tipoServicio_aux = ds.Tables(0).Rows(0).Item("tipoServicio")
      End If
    Catch ex As Exception
      Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Lists rows related to the record in a_int_id, so it belongs after the loading constructor or a
  ''' successful f_strInsertar. An empty eid picks the plain procedure, and the first result set is
  ''' returned under a fixed table name.
  ''' </summary>
  Public Function f_dtt_visitaFijas(ByVal p_str_eid As String) As DataTable
    Dim ds As New DataSet
    Dim l_dbc_CatalogoTempario As DbCommand
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    If p_str_eid = "" Then
      l_dbc_CatalogoTempario = m_db.GetSqlStringCommand("sel_cnt_visitaFijasXcatalogo_tempario")
    Else
      l_dbc_CatalogoTempario = m_db.GetSqlStringCommand("sel_cnt_visitaFijasXcatalogo_tempario_m")
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_eid", DbType.String, p_str_eid)
    End If
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_catalogo_tempario", DbType.Int32, a_int_id)
    Try
      ds = m_db.ExecuteDataSet(l_dbc_CatalogoTempario)
      ds.Tables(0).TableName = "cat_catalogo_tempario"
      Return ds.Tables(0)
    Catch ex As Exception
      Throw New Exception(Me.GetType.Name & " - f_dttvisitaFija : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Same steps as f_dtt_visitaFijas, using the campaign procedures.
  ''' </summary>
  Public Function f_dtt_campanas(ByVal p_str_eid As String) As DataTable
    Dim ds As New DataSet
    Dim l_dbc_CatalogoTempario As DbCommand
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    If p_str_eid = "" Then
      l_dbc_CatalogoTempario = m_db.GetSqlStringCommand("sel_equ_campanasXcatalogo_tempario")
    Else
      l_dbc_CatalogoTempario = m_db.GetSqlStringCommand("sel_equ_campanasXcatalogo_tempario_m")
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_eid", DbType.String, p_str_eid)
    End If
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_catalogo_tempario", DbType.Int32, a_int_id)
    Try
      ds = m_db.ExecuteDataSet(l_dbc_CatalogoTempario)
      ds.Tables(0).TableName = "cat_catalogo_tempario"
      Return ds.Tables(0)
    Catch ex As Exception
      Throw New Exception(Me.GetType.Name & " - f_dttcampana : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Same steps as f_dtt_visitaFijas, using the tempario-detail procedures.
  ''' </summary>
  Public Function f_dtt_detalleTemparios(ByVal p_str_eid As String) As DataTable
    Dim ds As New DataSet
    Dim l_dbc_CatalogoTempario As DbCommand
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    If p_str_eid = "" Then
      l_dbc_CatalogoTempario = m_db.GetSqlStringCommand("sel_cat_detalleTempariosXcatalogo_tempario")
    Else
      l_dbc_CatalogoTempario = m_db.GetSqlStringCommand("sel_cat_detalleTempariosXcatalogo_tempario_m")
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_eid", DbType.String, p_str_eid)
    End If
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_catalogo_tempario", DbType.Int32, a_int_id)
    Try
      ds = m_db.ExecuteDataSet(l_dbc_CatalogoTempario)
      ds.Tables(0).TableName = "cat_catalogo_tempario"
      Return ds.Tables(0)
    Catch ex As Exception
      Throw New Exception(Me.GetType.Name & " - f_dttdetalleTempario : " & ex.Message)
    End Try
  End Function
  Public Function f_dtt_catalogo_equipo_catalogo_temparios(ByVal p_str_eid As String) As DataTable
    Dim ds As New DataSet
    Dim l_dbc_CatalogoTempario As DbCommand
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    If p_str_eid = "" Then
      ' These procedure names contain dots, so square brackets make SQL Server read each one as a
      ' single name rather than as schema and object parts.
      l_dbc_CatalogoTempario = m_db.GetSqlStringCommand("[sel_cat_catalogo.equipo_catalogo.tempariosXcatalogo_tempario]")
    Else
      l_dbc_CatalogoTempario = m_db.GetSqlStringCommand("[sel_cat_catalogo.equipo_catalogo.tempariosXcatalogo_tempario_m]")
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_eid", DbType.String, p_str_eid)
    End If
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_catalogo_tempario", DbType.Int32, a_int_id)
    Try
      ds = m_db.ExecuteDataSet(l_dbc_CatalogoTempario)
      ds.Tables(0).TableName = "cat_catalogo_tempario"
      Return ds.Tables(0)
    Catch ex As Exception
      Throw New Exception(Me.GetType.Name & " - f_dttcatalogo.equipo_catalogo.tempario : " & ex.Message)
    End Try
  End Function
  Public Function f_dtt_documento_catalogo_temparios(ByVal p_str_eid As String) As DataTable
    Dim ds As New DataSet
    Dim l_dbc_CatalogoTempario As DbCommand
    If m_db Is Nothing Then
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End If
    If p_str_eid = "" Then
      ' Same bracketing as in the equipment list, because this procedure name also contains dots.
      l_dbc_CatalogoTempario = m_db.GetSqlStringCommand("[sel_doc_documento_catalogo.tempariosXcatalogo_tempario]")
    Else
      l_dbc_CatalogoTempario = m_db.GetSqlStringCommand("[sel_doc_documento_catalogo.tempariosXcatalogo_tempario_m]")
      m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_eid", DbType.String, p_str_eid)
    End If
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_id_catalogo_tempario", DbType.Int32, a_int_id)
    Try
      ds = m_db.ExecuteDataSet(l_dbc_CatalogoTempario)
      ds.Tables(0).TableName = "cat_catalogo_tempario"
      Return ds.Tables(0)
    Catch ex As Exception
      Throw New Exception(Me.GetType.Name & " - f_dttdocumento_catalogo.tempario : " & ex.Message)
    End Try
  End Function
  '''' -------------------------------------------------------------------
  ''''  Actualiza un registro en la base de datos
  '''' -------------------------------------------------------------------
  Public Function f_strActualizar_cat_catalogo_tempario_aux(ByVal p_str_uid As String, _
                                                              ByVal p_str_catalogo_tempario As String, _
                                                              ByVal p_str_catalogo_tempario_tipoServicio_tipoServicio As String, _
                                                              ByVal p_str_catalogo_tempario_tipoServicio_tipoServicio_codigo As String) As String
    ' Calls the auxiliary procedure with the four strings exactly as given; a_int_id and the a_
    ' fields play no part.
    Dim ds As New DataSet
    Dim l_str_mensaje As String = ""

    Dim l_dbc_CatalogoTempario As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_tempario_aux")
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_uid", DbType.String, p_str_uid)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_catalogo_tempario", DbType.String, p_str_catalogo_tempario)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_catalogo_tempario_tipoServicio_tipoServicio", DbType.String, p_str_catalogo_tempario_tipoServicio_tipoServicio)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_catalogo_tempario_tipoServicio_tipoServicio_codigo", DbType.String, p_str_catalogo_tempario_tipoServicio_tipoServicio_codigo)
    Try
      ds = m_db.ExecuteDataSet(l_dbc_CatalogoTempario)
      ' The result is the v_count value from the first row of the last result set, turned into
      ' text. Example: if the last set holds v_count 1, the method returns "1". With no rows the
      ' index fails and the exception text is returned instead, so callers tell a count from an
      ' error only by its content.
      l_str_mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
      ds.Dispose()
    Catch exc As Exception
      l_str_mensaje = exc.Message
    End Try

    Return l_str_mensaje
  End Function
  ''' <summary>
  ''' Runs the same procedure with the same parameters as f_strActualizar_cat_catalogo_tempario_aux
  ''' and returns v_count the same way.
  ''' </summary>
  Public Function f_strInsertar_cat_catalogo_tempario_aux(ByVal p_str_uid As String, _
                                              ByVal p_str_catalogo_tempario As String, _
                                              ByVal p_str_catalogo_tempario_tipoServicio_tipoServicio As String, _
                                              ByVal p_str_catalogo_tempario_tipoServicio_tipoServicio_codigo As String) As String
    Dim ds As New DataSet
    Dim l_str_mensaje As String = ""

    Dim l_dbc_CatalogoTempario As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_tempario_aux")
    l_dbc_CatalogoTempario.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_uid", DbType.String, p_str_uid)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_catalogo_tempario", DbType.String, p_str_catalogo_tempario)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_catalogo_tempario_tipoServicio_tipoServicio", DbType.String, p_str_catalogo_tempario_tipoServicio_tipoServicio)
    m_db.AddInParameter(l_dbc_CatalogoTempario, "@p_catalogo_tempario_tipoServicio_tipoServicio_codigo", DbType.String, p_str_catalogo_tempario_tipoServicio_tipoServicio_codigo)
    Try
      ds = m_db.ExecuteDataSet(l_dbc_CatalogoTempario)
      ' As in the update variant, the DataSet is disposed only when reading v_count succeeds.
      l_str_mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
      ds.Dispose()
    Catch exc As Exception
      l_str_mensaje = exc.Message
    End Try

    Return l_str_mensaje
  End Function
End Class

End Namespace
