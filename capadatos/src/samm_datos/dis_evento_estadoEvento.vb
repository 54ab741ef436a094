' Maps one row of the dis_evento_estadoEvento table, which links an event id to an event-state id,
' to an object, and runs every read and write through stored procedures on a Database obtained
' from conexion.CrearBaseDatos. Public a_ fields hold the working values, and private m_ fields
' keep the values last read by the loading constructor, so f_strActualizar can send only the
' fields that differ. Shared f_dtt functions return query results as DataTables and pick the
' procedure variant with the _m suffix when an eid is given. f_str_actualizarXevento and
' f_str_actualizarXestadoEvento rebuild the links for one side inside a single transaction. Write
' methods report failure as returned text, where an empty string means no error, while the query
' functions and the loading constructor throw.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports capadatos.transversal_datos

Namespace capadatos.samm_datos

  <Serializable()> _
  Public Class dis_evento_estadoEvento

    ''' <summary>
    ''' Public working values that callers read and edit; each has a private m_ twin below that
    ''' f_strActualizar compares against to decide which parameters to send.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_evento_estadoEvento As String = ""
    Public a_int_id_evento As Integer = 0
    ''' <summary>
    ''' The _aux strings are display texts filled only by f_str_enlazarAuxiliares; no write
    ''' procedure in this class sends them.
    ''' </summary>
    Public a_str_evento_aux As String = ""
    Public a_int_id_estadoEvento As Integer = 0
    Public a_str_estadoEvento_aux As String = ""
    ''' <summary>
    ''' 1900/01/01 is the default when no registration date has been loaded or set, and it is passed
    ''' unchanged to the insert procedure if the caller never assigns one.
    ''' </summary>
    Public a_dat_fechaHoraRegistro_fh As DateTime = CDate("1900/01/01")
    Public a_bol_afectaCliente As Boolean = False
    Public a_int_id_sistema As Integer = 0
    Public a_str_sistema_aux As String = ""

    ''' <summary>
    ''' Snapshot of the values read by the loading constructor, and otherwise the same defaults as
    ''' the a_ fields. No method here refreshes them after an update, insert or activation, so later
    ''' comparisons are always against the loaded or default values.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_evento_estadoEvento As String = ""
    Private m_int_id_evento As Integer = 0
    Private m_str_evento_aux As String = ""
    Private m_int_id_estadoEvento As Integer = 0
    Private m_str_estadoEvento_aux As String = ""
    Private m_dat_fechaHoraRegistro_fh As DateTime = CDate("1900/01/01")
    Private m_bol_afectaCliente As Boolean = False
    Private m_int_id_sistema As Integer = 0
    Private m_str_sistema_aux As String = ""
    Private m_str_uid As String = "" 'Este es un Guid
    Private m_str_eid As String = "" 'Este es un Guid
    ''' <summary>
    ''' Sent as the modifying user on updates and activations, and as both the creating and the
    ''' modifying user on inserts.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0


    ''' <summary>
    ''' Excluded from serialization, so a deserialized instance has m_db set to Nothing;
    ''' f_strInsertar is the only instance method here that recreates it before use.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

    ''' <summary>
    ''' Método que consulta objetos de la base de datos
    ''' </summary>
    ''' <param name="p_str_filtro">Son las condiciones que deben cumplir los elementos que se van a consultar</param>
    ''' <param name="p_str_orden">Es el criterio por el cual se deben ordenar los elementos</param>
    ''' <param name="p_str_campos">Son los campos que se deben retornar en el DataTable resultante</param>
    '''<CreationDate>06-4-2009</CreationDate>
    Public Shared Function f_dttdis_evento_estadoEvento(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
      ' Optional filter, order and field list are added as parameters only when non-empty, so an
      ' empty string leaves the stored procedure's own handling of an omitted parameter in effect.
      Dim l_dts_Datos As New DataSet
      Dim l_dbc_comando As DbCommand
      Dim l_db_baseDatos As Database
      Dim l_cnx_conexion As New conexion
      l_db_baseDatos = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
      ' An empty eid selects the procedure without the _m suffix; any other value selects the _m
      ' variant and passes the eid as @p_eid.
      If p_str_eid = "" Then
        l_dbc_comando = l_db_baseDatos.GetSqlStringCommand("a_sel_dis_evento_estadoEventos")
      Else
        l_dbc_comando = l_db_baseDatos.GetSqlStringCommand("a_sel_dis_evento_estadoEventos_m")
        l_db_baseDatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
      End If
      l_dbc_comando.CommandType = CommandType.StoredProcedure
      If p_str_filtro <> "" Then
        l_db_baseDatos.AddInParameter(l_dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
      End If
      If p_str_orden <> "" Then
        l_db_baseDatos.AddInParameter(l_dbc_comando, "@p_orden", DbType.String, p_str_orden)
      End If
      If p_str_campos <> "" Then
        l_db_baseDatos.AddInParameter(l_dbc_comando, "@p_campos", DbType.String, p_str_campos)
      End If
      Try
        ' Only the first result table is returned, renamed to dis_evento_estadoEvento; any failure
        ' is rethrown as a new Exception that keeps only the original message.
        l_dts_Datos = l_db_baseDatos.ExecuteDataSet(l_dbc_comando)
        l_dts_Datos.Tables(0).TableName = "dis_evento_estadoEvento"
        Return l_dts_Datos.Tables(0)
      Catch ex As Exception
        Throw New Exception("f_dttdis_evento_estadoEventos : " + ex.Message())
      End Try
    End Function
    ''' <summary>
    ''' Returns the uid read by the loading constructor or set by f_strInsertar, and an empty string
    ''' otherwise.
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
    '''<summary>
    ''' Constructor que recibe el usuario que modifica, crea un objeto sin inicializar sus propiedades
    ''' </summary>
    '''<CreationDate>06-4-2009</CreationDate>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
      ' Leaves every field at its default, including a_int_id = 0, so this instance is meant to be
      ' filled in by the caller and then passed to f_strInsertar.
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    '''<summary>
    ''' Constructor que crea un objeto y lo inicializa con los valores de un registro
    ''' existente en la base
    ''' </summary>
    ''' <param name="p_id">Identificador unico del dis_evento_estadoEvento en la base de datos</param>
    '''<CreationDate>06-4-2009</CreationDate>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
      'Creando el objeto que accesa la capa de datos
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
      'Definiendo una instancia reader para sacar la informacion de la base
      Dim l_drd_reader As SqlDataReader = Nothing
      ' The Database is created before reading so later instance methods can reuse it through
      ' m_db.
      Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_dis_evento_estadoEvento")
      l_dbc_comando.CommandType = CommandType.StoredProcedure
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
      ' If no row matches p_id, Read returns False and every field keeps its default. No error is
      ' raised, and a_int_id stays 0.
      m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_id)
      Try
        'Asignando el valor leido de la base al reader
        l_drd_reader = m_db.ExecuteReader(l_dbc_comando)
        'Si existe el registro lo carga en el objeto
        If l_drd_reader.Read Then
          ' A DBNull column is detected by its runtime type name and skipped, so a null column
          ' leaves the default in both the a_ and the m_ field. A non-null value is converted
          ' implicitly to the field's type.
          If l_drd_reader.Item("id").GetType().ToString() <> "System.DBNull" Then
            Me.a_int_id = l_drd_reader.Item("id")
            ' Copying into the m_ twin marks the loaded value as unchanged for f_strActualizar.
            Me.m_int_id = Me.a_int_id
          End If
          If l_drd_reader.Item("uid").GetType().ToString() <> "System.DBNull" Then
            ' uid and eid have no public a_ counterpart; they are reachable only through
            ' f_str_getUid and f_str_getEid.
            Me.m_str_uid = l_drd_reader.Item("uid")
          End If
          If l_drd_reader.Item("eid").GetType().ToString() <> "System.DBNull" Then
            Me.m_str_eid = l_drd_reader.Item("eid")
          End If
          If l_drd_reader.Item("active").GetType().ToString() <> "System.DBNull" Then
            Me.a_bol_active = l_drd_reader.Item("active")
            Me.m_bol_active = Me.a_bol_active
          End If
          If l_drd_reader.Item("evento_estadoEvento").GetType().ToString() <> "System.DBNull" Then
            Me.a_str_evento_estadoEvento = l_drd_reader.Item("evento_estadoEvento")
            Me.m_str_evento_estadoEvento = Me.a_str_evento_estadoEvento
          End If
          If l_drd_reader.Item("id_evento").GetType().ToString() <> "System.DBNull" Then
            Me.a_int_id_evento = l_drd_reader.Item("id_evento")
            Me.m_int_id_evento = Me.a_int_id_evento
          End If
          If l_drd_reader.Item("id_estadoEvento").GetType().ToString() <> "System.DBNull" Then
            Me.a_int_id_estadoEvento = l_drd_reader.Item("id_estadoEvento")
            Me.m_int_id_estadoEvento = Me.a_int_id_estadoEvento
          End If
          If l_drd_reader.Item("fechaHoraRegistro_fh").GetType().ToString() <> "System.DBNull" Then
            Me.a_dat_fechaHoraRegistro_fh = l_drd_reader.Item("fechaHoraRegistro_fh")
            Me.m_dat_fechaHoraRegistro_fh = Me.a_dat_fechaHoraRegistro_fh
          End If
          If l_drd_reader.Item("afectaCliente").GetType().ToString() <> "System.DBNull" Then
            Me.a_bol_afectaCliente = l_drd_reader.Item("afectaCliente")
            Me.m_bol_afectaCliente = Me.a_bol_afectaCliente
          End If
          If l_drd_reader.Item("id_sistema").GetType().ToString() <> "System.DBNull" Then
            Me.a_int_id_sistema = l_drd_reader.Item("id_sistema")
            Me.m_int_id_sistema = Me.a_int_id_sistema
          End If
        End If
      Catch ex As Exception
        'Cerrando el reader
        If l_drd_reader IsNot Nothing Then
          ' The reader is closed before rethrowing; the IsClosed check also keeps the Finally
          ' block from closing it a second time.
          If Not l_drd_reader.IsClosed Then
            l_drd_reader.Close()
          End If
        End If
        ' The new exception carries the class name and the original message but not the inner
        ' exception.
        Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message())
      Finally
        'Cerrando el reader
        If l_drd_reader IsNot Nothing Then
          If Not l_drd_reader.IsClosed Then
            l_drd_reader.Close()
          End If
        End If
      End Try

    End Sub

    '''<summary>
    ''' Actualizar
    ''' </summary>
    '''<CreationDate>06-4-2009</CreationDate>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
      Dim l_int_numeroFilas As Integer
      Dim l_str_mensaje As String = ""
      ' Builds a partial update in which @p_id and the modifying user are always sent, and any
      ' other column is sent only when its a_ value differs from the m_ snapshot. For example,
      ' loading active = True and then setting a_bol_active = False adds @p_active, while an
      ' untouched a_int_id_evento is omitted.
      Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("upd_dis_evento_estadoEvento")
      l_dbc_comando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)
      If Me.a_bol_active <> Me.m_bol_active Then
        m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
      End If
      If Me.a_str_evento_estadoEvento <> Me.m_str_evento_estadoEvento Then
        m_db.AddInParameter(l_dbc_comando, "@p_evento_estadoEvento", DbType.String, Me.a_str_evento_estadoEvento)
      End If
      If Me.a_int_id_evento <> Me.m_int_id_evento Then
        m_db.AddInParameter(l_dbc_comando, "@p_id_evento", DbType.Int32, Me.a_int_id_evento)
      End If
      If Me.a_int_id_estadoEvento <> Me.m_int_id_estadoEvento Then
        m_db.AddInParameter(l_dbc_comando, "@p_id_estadoEvento", DbType.Int32, Me.a_int_id_estadoEvento)
      End If
      ' DateTime values are compared by value, so resetting the field to the loaded moment counts
      ' as unchanged and is not sent.
      If Me.a_dat_fechaHoraRegistro_fh <> Me.m_dat_fechaHoraRegistro_fh Then
        m_db.AddInParameter(l_dbc_comando, "@p_fechaHoraRegistro_fh", DbType.DateTime, Me.a_dat_fechaHoraRegistro_fh)
      End If
      If Me.a_bol_afectaCliente <> Me.m_bol_afectaCliente Then
        m_db.AddInParameter(l_dbc_comando, "@p_afectaCliente", DbType.Boolean, Me.a_bol_afectaCliente)
      End If
      If Me.a_int_id_sistema <> Me.m_int_id_sistema Then
        m_db.AddInParameter(l_dbc_comando, "@p_id_sistema", DbType.Int32, Me.a_int_id_sistema)
      End If
      m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
      'Ejecutando el query
      Try
        ' With a transaction the command runs on that transaction's connection; without one the
        ' Database opens and closes its own connection.
        If p_trn IsNot Nothing Then
          l_int_numeroFilas = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
        Else
          l_int_numeroFilas = m_db.ExecuteNonQuery(l_dbc_comando)
        End If
      Catch ex As Exception
        ' Errors come back as text instead of being thrown. The affected-row count is not checked,
        ' so an update that touches zero rows also returns an empty string.
        l_str_mensaje = ex.Message()
      End Try
      Return l_str_mensaje
    End Function

    '''<summary>
    ''' Método que inserta una nueva instancia en la base de datos
    ''' </summary>
    '''<CreationDate>06-4-2009</CreationDate>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
      ' Restores the Database after deserialization, when the NonSerialized m_db is Nothing.
      If m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
      End If
      Dim l_str_mensaje As String = ""
      Dim l_drd_reader As SqlDataReader = Nothing
      Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_dis_evento_estadoEvento")
      ' uid and eid are stored on the object before the procedure runs, so they keep the new
      ' values even if the insert fails.
      Me.m_str_eid = p_str_eid
      Me.m_str_uid = p_str_uid
      l_dbc_comando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, Me.m_str_uid)
      m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, Me.m_str_eid)
      ' Active is not passed on insert, so its value for the new row is left to the stored
      ' procedure. User ids go in as both creator and modifier.
      m_db.AddInParameter(l_dbc_comando, "@p_evento_estadoEvento", DbType.String, Me.a_str_evento_estadoEvento)
      m_db.AddInParameter(l_dbc_comando, "@p_id_evento", DbType.Int32, Me.a_int_id_evento)
      m_db.AddInParameter(l_dbc_comando, "@p_id_estadoEvento", DbType.Int32, Me.a_int_id_estadoEvento)
      m_db.AddInParameter(l_dbc_comando, "@p_fechaHoraRegistro_fh", DbType.DateTime, Me.a_dat_fechaHoraRegistro_fh)
      m_db.AddInParameter(l_dbc_comando, "@p_afectaCliente", DbType.Boolean, Me.a_bol_afectaCliente)
      m_db.AddInParameter(l_dbc_comando, "@p_id_sistema", DbType.Int32, Me.a_int_id_sistema)
      m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
      m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
      Try
        If p_trn IsNot Nothing Then
          l_drd_reader = m_db.ExecuteReader(l_dbc_comando, p_trn)
        Else
          l_drd_reader = m_db.ExecuteReader(l_dbc_comando)
        End If
        ' The procedure is expected to return the new row with an id column; that id becomes
        ' a_int_id. The m_ snapshot is not updated, so a later f_strActualizar on this object
        ' sends every a_ field that differs from its default, for example a_int_id_evento 5
        ' against m_int_id_evento 0.
        If l_drd_reader.Read() Then
          Me.a_int_id = l_drd_reader.Item("id")
        Else
          l_str_mensaje = "No se insertó el registro"
        End If
      Catch ex As Exception
        l_str_mensaje = ex.Message()
      Finally
        ' The reader is closed here on every path. When a shared transaction is in use, this frees
        ' its connection for the next command in the loops below.
        If l_drd_reader IsNot Nothing Then
          If Not l_drd_reader.IsClosed Then
            l_drd_reader.Close()
          End If
        End If
      End Try
      Return l_str_mensaje
    End Function

    '''<summary>
    ''' Metodo Activar
    ''' </summary>
    '''<CreationDate>06-4-2009</CreationDate>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
      Dim l_int_numeroFilas As Integer
      Dim l_str_mensaje As String = ""
      ' Writes a_bol_active for row a_int_id unconditionally, without comparing it to
      ' m_bol_active. The transactional sync methods use this to switch rows on and off one at a
      ' time.
      Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("act_dis_evento_estadoEvento")
      l_dbc_comando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)
      m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
      m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
      'Ejecutando el query
      Try
        If p_trn IsNot Nothing Then
          l_int_numeroFilas = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
        Else
          l_int_numeroFilas = m_db.ExecuteNonQuery(l_dbc_comando)
        End If

      Catch ex As Exception
        ' The message is prefixed with the class and method names, so a caller that concatenates
        ' several results can tell which call failed.
        l_str_mensaje = Me.GetType().Name + " - f_strActivar : " & ex.Message()
      End Try
      Return l_str_mensaje
    End Function

    '''<summary>
    ''' Metodo Activar
    ''' </summary>
    ''' <CreationDate>06-4-2009</CreationDate>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
      Dim l_int_numeroFilas As Integer
      Dim l_str_mensaje As String = ""
      ' Uses its own Database object; when p_trn is passed, the command runs on the transaction's
      ' connection instead.
      Dim l_dataBase As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

      Dim l_dbc_comando As DbCommand = l_dataBase.GetSqlStringCommand("act_dis_evento_estadoEvento")
      l_dbc_comando.CommandType = CommandType.StoredProcedure
      ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of being
      ' returned as text.
      l_dataBase.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
      ' Only the exact string "0" means inactive. Any other text, for example "1", "" or "false",
      ' sends True.
      l_dataBase.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
      l_dataBase.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
      Try
        If p_trn IsNot Nothing Then
          l_int_numeroFilas = l_dataBase.ExecuteNonQuery(l_dbc_comando, p_trn)
        Else
          l_int_numeroFilas = l_dataBase.ExecuteNonQuery(l_dbc_comando)
        End If
      Catch ex As Exception
        l_str_mensaje = " - f_strActivarXID : " & ex.Message()
      End Try
      Return l_str_mensaje
    End Function

    ''' <summary>
    ''' f_dttdis_evento_estadoEventos
    ''' </summary>
    ''' <CreationDate>06-4-2009</CreationDate>
    Public Shared Function f_dttdis_evento_estadoEventos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
      Dim l_dts_Datos As New DataSet
      Dim l_dbc_comando As DbCommand
      Dim l_db_baseDatos As Database
      Dim l_cnx_conexion As New conexion
      l_db_baseDatos = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
      If p_str_eid = "" Then
        l_dbc_comando = l_db_baseDatos.GetSqlStringCommand("sel_dis_evento_estadoEventos")
      Else
        l_dbc_comando = l_db_baseDatos.GetSqlStringCommand("sel_dis_evento_estadoEventos_m")
        l_db_baseDatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
      End If
      l_dbc_comando.CommandType = CommandType.StoredProcedure
      If p_str_filtro <> "" Then
        l_db_baseDatos.AddInParameter(l_dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
      End If
      If p_str_orden <> "" Then
        l_db_baseDatos.AddInParameter(l_dbc_comando, "@p_orden", DbType.String, p_str_orden)
      End If
      If p_str_campos <> "" Then
        l_db_baseDatos.AddInParameter(l_dbc_comando, "@p_campos", DbType.String, p_str_campos)
      End If
      Try
        l_dts_Datos = l_db_baseDatos.ExecuteDataSet(l_dbc_comando)
        l_dts_Datos.Tables(0).TableName = "dis_evento_estadoEvento"
        Return l_dts_Datos.Tables(0)
      Catch ex As Exception
        Throw New Exception("f_dttdis_evento_estadoEventos : " + ex.Message())
      End Try
    End Function

    ''' <summary>
    ''' f_dttListadis_evento_estadoEventos
    ''' </summary>
    ''' <CreationDate>06-4-2009</CreationDate>
    Public Shared Function f_dttListadis_evento_estadoEventos(ByVal p_str_eid As String) As DataTable
      Dim l_dts_Datos As New DataSet
      Dim l_dbc_comando As DbCommand
      Dim l_db_baseDatos As Database
      Dim l_cnx_conexion As New conexion
      l_db_baseDatos = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
      If p_str_eid = "" Then
        l_dbc_comando = l_db_baseDatos.GetSqlStringCommand("lis_dis_evento_estadoEventos")
      Else
        l_dbc_comando = l_db_baseDatos.GetSqlStringCommand("lis_dis_evento_estadoEventos_m")
        l_db_baseDatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
      End If
      l_dbc_comando.CommandType = CommandType.StoredProcedure
      Try
        l_dts_Datos = l_db_baseDatos.ExecuteDataSet(l_dbc_comando)
        l_dts_Datos.Tables(0).TableName = "dis_evento_estadoEvento"
        Return l_dts_Datos.Tables(0)
      Catch ex As Exception
        Throw New Exception(" - f_dttListadis_evento_estadoEventos : " + ex.Message())
      End Try
    End Function

    ''' <summary>
    ''' Fills the three _aux display strings for row a_int_id only when the procedure returns
    ''' exactly one table with exactly one row; in any other case they keep their previous values.
    ''' Errors are rethrown with the class and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
      Dim l_dts_Datos As New DataSet
      Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_dis_evento_estadoEvento_aux")
      l_dbc_comando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)
      Try
        l_dts_Datos = m_db.ExecuteDataSet(l_dbc_comando)
        If l_dts_Datos.Tables.Count = 1 Then
          If l_dts_Datos.Tables(0).Rows.Count = 1 Then
            Me.a_str_evento_aux = l_dts_Datos.Tables(0).Rows(0)("evento")
            Me.a_str_estadoEvento_aux = l_dts_Datos.Tables(0).Rows(0)("estadoEvento")
            Me.a_str_sistema_aux = l_dts_Datos.Tables(0).Rows(0)("sistema")
          End If
        End If
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " & ex.Message())
      End Try
    End Sub
    ''' <summary>
    ''' Runs the same ins_ auxiliary procedure as f_strInsertar_dis_evento_estadoEvento_aux with the
    ''' same parameters.
    ''' </summary>
    Public Function f_strActualizar_dis_evento_estadoEvento_aux(ByVal p_str_uid As String, _
                            ByVal p_str_evento_estadoEvento_evento_evento As String, _
                            ByVal p_str_evento_estadoEvento_evento_evento_codigo As String, _
                            ByVal p_str_evento_estadoEvento_estadoEvento_estadoEvento As String, _
                            ByVal p_str_evento_estadoEvento_estadoEvento_estadoEvento_codigo As String) As String

      Dim l_dts_Datos As New DataSet
      Dim l_str_result As String = ""
      Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_dis_evento_estadoEvento_aux")

      l_dbc_comando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(l_dbc_comando, "@p_evento_estadoEvento_evento_evento", DbType.String, p_str_evento_estadoEvento_evento_evento)
      m_db.AddInParameter(l_dbc_comando, "@p_evento_estadoEvento_evento_evento_codigo", DbType.String, p_str_evento_estadoEvento_evento_evento_codigo)
      m_db.AddInParameter(l_dbc_comando, "@p_evento_estadoEvento_estadoEvento_estadoEvento", DbType.String, p_str_evento_estadoEvento_estadoEvento_estadoEvento)
      m_db.AddInParameter(l_dbc_comando, "@p_evento_estadoEvento_estadoEvento_estadoEvento_codigo", DbType.String, p_str_evento_estadoEvento_estadoEvento_estadoEvento_codigo)


      Try
        l_dts_Datos = m_db.ExecuteDataSet(l_dbc_comando)
        ' The result is the v_count column of the first row in the last returned table, converted
        ' to text. If that table has no rows or the call fails, the exception message is returned
        ' instead, so callers can tell success from failure only by the content of the string.
        l_str_result = l_dts_Datos.Tables(l_dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
        ' The DataSet is disposed only on the success path.
        l_dts_Datos.Dispose()
      Catch ex As Exception
        l_str_result = ex.Message()
      End Try
      Return l_str_result
    End Function
    Public Function f_strInsertar_dis_evento_estadoEvento_aux(ByVal p_str_uid As String, _
                                        ByVal p_str_evento_estadoEvento_evento_evento As String, _
                                        ByVal p_str_evento_estadoEvento_evento_evento_codigo As String, _
                                        ByVal p_str_evento_estadoEvento_estadoEvento_estadoEvento As String, _
                                        ByVal p_str_evento_estadoEvento_estadoEvento_estadoEvento_codigo As String) As String

      Dim l_dts_Datos As New DataSet
      Dim l_str_result As String = ""
      Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_dis_evento_estadoEvento_aux")

      l_dbc_comando.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(l_dbc_comando, "@p_evento_estadoEvento_evento_evento", DbType.String, p_str_evento_estadoEvento_evento_evento)
      m_db.AddInParameter(l_dbc_comando, "@p_evento_estadoEvento_evento_evento_codigo", DbType.String, p_str_evento_estadoEvento_evento_evento_codigo)
      m_db.AddInParameter(l_dbc_comando, "@p_evento_estadoEvento_estadoEvento_estadoEvento", DbType.String, p_str_evento_estadoEvento_estadoEvento_estadoEvento)
      m_db.AddInParameter(l_dbc_comando, "@p_evento_estadoEvento_estadoEvento_estadoEvento_codigo", DbType.String, p_str_evento_estadoEvento_estadoEvento_estadoEvento_codigo)

      Try
        l_dts_Datos = m_db.ExecuteDataSet(l_dbc_comando)
        l_str_result = l_dts_Datos.Tables(l_dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
        l_dts_Datos.Dispose()
      Catch ex As Exception
        l_str_result = ex.Message()
      End Try
      Return l_str_result
    End Function
    ''' <summary>
    ''' Makes the set of state links for event p_int_idevento match the estadoEvento array, using
    ''' one connection and one transaction for every write. For example, with existing rows for
    ''' states 1 and 2 and a request for 2 and 3: rows 1 and 2 are set inactive, row 2 is set active
    ''' again, a row for 3 is inserted, and row 1 stays inactive.
    ''' </summary>
    Public Function f_str_actualizarXevento(estadoEvento As Integer(), p_int_idevento As Integer, p_str_eid As String, p_str_uid As String) As String
      Dim l_trn_transacion As DbTransaction
      Dim l_str_mensaje As String = ""
      Dim l_cnn_conexion As DbConnection = Me.m_db.CreateConnection
      Dim l_dtt_dis_evento_estadoEvento As DataTable
      Using l_cnn_conexion
        l_cnn_conexion.Open()
        l_trn_transacion = l_cnn_conexion.BeginTransaction
        Try
          ' The filter is built by concatenating the integer id. This query runs through its own
          ' Database object, outside the transaction, and its result is not reloaded during the
          ' loops.
          l_dtt_dis_evento_estadoEvento = f_dttdis_evento_estadoEventos("[id_evento]=" & p_int_idevento, "", "id,[id_estadoEvento],active", p_str_eid)
          ' The first pass deactivates every existing link of the event, so states not named in
          ' the array end up inactive.
          Me.a_bol_active = False

          For Each dr As DataRow In l_dtt_dis_evento_estadoEvento.Rows
            Me.a_int_id = dr("id")
            l_str_mensaje &= Me.f_strActivar(l_trn_transacion)
          Next
          ' a_bol_active doubles as a found flag: it is reset for each requested state and set
          ' True only when an existing row matches.
          For Each g As Integer In estadoEvento
            Me.a_bol_active = False
            For Each dr As DataRow In l_dtt_dis_evento_estadoEvento.Rows
              ' Stops at the first existing row with that state. A state repeated in the array is
              ' reactivated again if it exists, and inserted once per occurrence if it does not,
              ' because the loaded table never sees the new rows.
              If g = dr("id_estadoEvento") Then
                Me.a_bol_active = True
                Me.a_int_id = dr("id")
                l_str_mensaje &= Me.f_strActivar(l_trn_transacion)
                Exit For
              End If
            Next
            If Me.a_bol_active = False Then
              ' The pair is set on this object before inserting, and f_strInsertar overwrites
              ' a_int_id with the new id. After the call the object therefore holds the last row
              ' touched, not the values it had before.
              Me.a_int_id_evento = p_int_idevento
              Me.a_int_id_estadoEvento = g
              l_str_mensaje &= f_strInsertar(p_str_uid, p_str_eid, l_trn_transacion)
            End If
          Next
          ' Failures that f_strActivar and f_strInsertar return as text are appended to the
          ' message; any such failure rolls the transaction back instead of committing it.
          If l_str_mensaje = "" Then
            l_trn_transacion.Commit()
          Else
            l_trn_transacion.Rollback()
          End If
        Catch ex As Exception
          Try
            ' If Rollback itself throws, only the rollback failure's type and message are
            ' appended, not the original exception's message.
            l_trn_transacion.Rollback()
            l_str_mensaje &= (ex.Message)
          Catch ex2 As Exception
            l_str_mensaje += "Rollback Exception Type: " & ex2.GetType().ToString()
            l_str_mensaje += " - Message: " & ex2.Message()
          End Try
        Finally     'Esto es para cerrar la conexión
          ' Closes the connection explicitly before Using disposes it, whether the transaction was
          ' committed, rolled back or left after a failed rollback.
          l_cnn_conexion.Close()
        End Try
      End Using
      Return l_str_mensaje
    End Function
    ''' <summary>
    ''' Mirror of f_str_actualizarXevento with the roles swapped: it makes the events linked to
    ''' state p_int_idestadoEvento match the evento array. Existing links are deactivated, requested
    ''' ones that exist are reactivated, and missing ones are inserted, all in one transaction.
    ''' </summary>
    Public Function f_str_actualizarXestadoEvento(evento As Integer(), p_int_idestadoEvento As Integer, p_str_eid As String, p_str_uid As String) As String
      Dim l_trn_transacion As DbTransaction
      Dim l_str_mensaje As String = ""
      Dim l_cnn_conexion As DbConnection = Me.m_db.CreateConnection
      Dim l_dtt_dis_evento_estadoEvento As DataTable
      Using l_cnn_conexion
        l_cnn_conexion.Open()
        l_trn_transacion = l_cnn_conexion.BeginTransaction
        Try
          ' Loads the current links for the state outside the transaction; the same table is
          ' reused for every requested event.
          l_dtt_dis_evento_estadoEvento = f_dttdis_evento_estadoEventos("[id_estadoEvento]=" & p_int_idestadoEvento, "", "id,[id_evento],active", p_str_eid)
          Me.a_bol_active = False

          For Each dr As DataRow In l_dtt_dis_evento_estadoEvento.Rows
            Me.a_int_id = dr("id")
            l_str_mensaje &= Me.f_strActivar(l_trn_transacion)
          Next

          ' For each requested event id, an existing row is reactivated if found, otherwise a new
          ' link is inserted with this state. Duplicate ids in the array behave as in
          ' f_str_actualizarXevento.
          For Each g As Integer In evento
            Me.a_bol_active = False
            For Each dr As DataRow In l_dtt_dis_evento_estadoEvento.Rows
              If g = dr("id_evento") Then
                Me.a_bol_active = True
                Me.a_int_id = dr("id")
                l_str_mensaje &= Me.f_strActivar(l_trn_transacion)
                Exit For
              End If
            Next
            If Me.a_bol_active = False Then
              Me.a_int_id_estadoEvento = p_int_idestadoEvento
              Me.a_int_id_evento = g
              l_str_mensaje &= f_strInsertar(p_str_uid, p_str_eid, l_trn_transacion)
            End If
          Next
          ' Failures returned as text by f_strActivar and f_strInsertar stop the commit and
          ' roll the transaction back, as a thrown exception does.
          If l_str_mensaje = "" Then
            l_trn_transacion.Commit()
          Else
            l_trn_transacion.Rollback()
          End If
        Catch ex As Exception
          Try
            ' On an exception the transaction is rolled back and the message is appended to
            ' whatever text failures were already collected.
            l_trn_transacion.Rollback()
            l_str_mensaje &= (ex.Message)
          Catch ex2 As Exception
            l_str_mensaje += "Rollback Exception Type: " & ex2.GetType().ToString()
            l_str_mensaje += " - Message: " & ex2.Message()
          End Try
        Finally     'Esto es para cerrar la conexión
          l_cnn_conexion.Close()
        End Try
      End Using
      Return l_str_mensaje
    End Function
  End Class

End Namespace
