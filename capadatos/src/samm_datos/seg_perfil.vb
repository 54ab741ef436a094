' Maps one row of the seg_perfil table to an object and runs the stored procedures that read and
' write it and its linked rows. The constructor that takes an id loads a row and copies each
' column into both the public a_ fields and the private m_ backups. f_strActualizar later compares
' the two sets, sends only the changed columns, and then brings the backups back in line. Write
' methods return text and do not throw: an empty string or a count on success, the error message
' on failure. The table-returning reads and the loading constructor throw wrapped exceptions
' instead. In the read methods, a non-empty eid selects the procedure variant ending in _m and is
' passed as @p_eid.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Data.Odbc
Imports System.Data.Sql

Namespace capadatos.samm_datos
  ''' <summary>
  ''' Serializable, so an instance can be stored and restored as a whole; every field travels except
  ''' m_db, which is excluded further down.
  ''' </summary>
  <Serializable()>
  Public Class seg_perfil
    'Datos Principales de la tabla seg_perfil
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_perfil As String = ""
    Public a_str_perfil_codigo As String = ""
    Public a_str_descripcion As String = ""
    Public a_bol_mostrarBotones As Boolean = False
    Public a_bol_paraCliente As Boolean = False
    Public a_bol_paraProveedor As Boolean = False
    'Datos Backup de la tabla seg_perfil
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' Backup copies of the a_ fields as last loaded or saved. f_strActualizar sends a column only
    ''' when its a_ value differs from the copy here, and copies the a_ values back after a
    ''' successful update. m_int_id is filled only by the loading constructor.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_perfil As String = ""
    Private m_str_perfil_codigo As String = ""
    Private m_str_descripcion As String = ""
    Private m_bol_mostrarBotones As Boolean = False
    Private m_bol_paraCliente As Boolean = False
    Private m_bol_paraProveedor As Boolean = False
    ''' <summary>
    ''' m_str_uid and m_str_eid have no public a_ field. They are set by the loading constructor or
    ''' by f_strInsertar, and read through f_str_getUid and f_str_getEid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given to either constructor. The update and activate calls send it as the modifier,
    ''' and f_strInsertar sends it as both creator and modifier.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not serialized, so a deserialized instance comes back with m_db set to Nothing.
    ''' f_strInsertar, f_strActualizar, f_strActivar and the f_dtt_ list methods rebuild it; the
    ''' other instance methods use m_db as it is.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database

    ''' <summary>
    ''' Returns the uid as loaded or as last passed to f_strInsertar. On an instance built with only
    ''' the user id, it is an empty string.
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
    ''' Creates an instance for a new row. m_db is opened from the connection string, every a_ field
    ''' keeps its default, and a_int_id stays 0 until f_strInsertar reads back the new id.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with id p_id through reg_seg_perfil. When the procedure returns no row,
    ''' nothing is copied and no error is raised: the instance keeps its defaults and a_int_id stays
    ''' 0. Any database error is rethrown as a new Exception whose text starts with the class name.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
      m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      Dim dtr As SqlClient.SqlDataReader = Nothing
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("reg_seg_perfil")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
      m_db.AddInParameter(dbCommand1, "@p_id", DbType.Int32, p_id)
      Try
        ' DirectCast requires the reader to be the SqlClient type. A reader of another kind throws
        ' here, and the Catch wraps that like any other error.
        dtr = DirectCast(m_db.ExecuteReader(dbCommand1), SqlClient.SqlDataReader)
        ' Only the first row is read; any further rows are ignored.
        If dtr.Read() Then
          ' A column holding DBNull is detected by its type name and skipped, so the field keeps
          ' its default (0, True, False or an empty string). Each copied value goes to the a_
          ' field and its m_ backup together, so right after loading f_strActualizar sends only
          ' the id and the user id.
          If (dtr.Item("id").GetType().ToString() <> "System.DBNull") Then
            Me.a_int_id = dtr.Item("id") : m_int_id = a_int_id
          End If
          If (dtr.Item("uid").GetType().ToString() <> "System.DBNull") Then
            m_str_uid = dtr.Item("uid")
          End If
          If (dtr.Item("eid").GetType().ToString() <> "System.DBNull") Then
            m_str_eid = dtr.Item("eid")
          End If
          If (dtr.Item("active").GetType().ToString() <> "System.DBNull") Then
            Me.a_bol_active = dtr.Item("active") : m_bol_active = a_bol_active
          End If
          If (dtr.Item("perfil").GetType().ToString() <> "System.DBNull") Then
            Me.a_str_perfil = dtr.Item("perfil") : m_str_perfil = a_str_perfil
          End If
          If (dtr.Item("perfil_codigo").GetType().ToString() <> "System.DBNull") Then
            Me.a_str_perfil_codigo = dtr.Item("perfil_codigo") : m_str_perfil_codigo = a_str_perfil_codigo
          End If
          If (dtr.Item("descripcion").GetType().ToString() <> "System.DBNull") Then
            Me.a_str_descripcion = dtr.Item("descripcion") : m_str_descripcion = a_str_descripcion
          End If
          If (dtr.Item("mostrarBotones").GetType().ToString() <> "System.DBNull") Then
            Me.a_bol_mostrarBotones = dtr.Item("mostrarBotones") : m_bol_mostrarBotones = a_bol_mostrarBotones
          End If
          If (dtr.Item("paraCliente").GetType().ToString() <> "System.DBNull") Then
            Me.a_bol_paraCliente = dtr.Item("paraCliente") : m_bol_paraCliente = a_bol_paraCliente
          End If
          If (dtr.Item("paraProveedor").GetType().ToString() <> "System.DBNull") Then
            Me.a_bol_paraProveedor = dtr.Item("paraProveedor") : m_bol_paraProveedor = a_bol_paraProveedor
          End If
        End If

      Catch ex As Exception
        ' The reader is closed before rethrowing, and the Finally block checks IsClosed so it does
        ' not close it a second time. Only the message of the original exception is carried into
        ' the new one.
        If Not dtr Is Nothing AndAlso Not dtr.IsClosed Then dtr.Close()
        Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
      Finally
        If Not dtr Is Nothing AndAlso Not dtr.IsClosed Then dtr.Close()
      End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string on success and the exception message on failure. Errors are not
    ''' rethrown, so callers must test the result. The backups are refreshed after a successful
    ''' call, so calling again sends only fields changed since then.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
      If Me.m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      End If
      Dim v_int_resultado As Integer
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("upd_seg_perfil")
      dbCommand1.CommandType = CommandType.StoredProcedure
      ' @p_id is always sent, and @p_id_usuario_Modifico is always sent after the optional
      ' columns. With a_int_id still 0, the procedure is called for id 0.
      m_db.AddInParameter(dbCommand1, "@p_id", DbType.Int32, Me.a_int_id)
      ' Only fields that differ from their backup copy are sent, so unchanged columns are left out
      ' of the call. The backups are filled by the constructor that loads by id and after each
      ' successful update. On an
      ' instance built with just the user id they keep their defaults, so a value equal to the
      ' default (for example a_bol_active still True) is never sent.
      If Me.a_bol_active <> m_bol_active Then
        m_db.AddInParameter(dbCommand1, "@p_active", DbType.Boolean, Me.a_bol_active)
      End If
      If Me.a_str_perfil <> m_str_perfil Then
        m_db.AddInParameter(dbCommand1, "@p_perfil", DbType.String, Me.a_str_perfil)
      End If
      If Me.a_str_perfil_codigo <> m_str_perfil_codigo Then
        m_db.AddInParameter(dbCommand1, "@p_perfil_codigo", DbType.String, Me.a_str_perfil_codigo)
      End If
      If Me.a_str_descripcion <> m_str_descripcion Then
        m_db.AddInParameter(dbCommand1, "@p_descripcion", DbType.String, Me.a_str_descripcion)
      End If
      If Me.a_bol_mostrarBotones <> m_bol_mostrarBotones Then
        m_db.AddInParameter(dbCommand1, "@p_mostrarBotones", DbType.Boolean, Me.a_bol_mostrarBotones)
      End If
      If Me.a_bol_paraCliente <> m_bol_paraCliente Then
        m_db.AddInParameter(dbCommand1, "@p_paraCliente", DbType.Boolean, Me.a_bol_paraCliente)
      End If
      If Me.a_bol_paraProveedor <> m_bol_paraProveedor Then
        m_db.AddInParameter(dbCommand1, "@p_paraProveedor", DbType.Boolean, Me.a_bol_paraProveedor)
      End If

      m_db.AddInParameter(dbCommand1, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
      Try
        ' With a transaction, the command runs on that transaction's connection and becomes final
        ' only when the caller commits. Without one, it runs through m_db on its own.
        If p_trn IsNot Nothing Then
          ' The affected-row count is not checked. An id that matches no row still returns an
          ' empty string and still refreshes the backups.
          v_int_resultado = m_db.ExecuteNonQuery(dbCommand1, p_trn)
        Else
          v_int_resultado = m_db.ExecuteNonQuery(dbCommand1)
        End If
        ' Backups are refreshed only after ExecuteNonQuery returns. On an exception they keep
        ' their old values, so the same fields are sent again next time. Example: perfil is loaded
        ' as "A" and set to "B"; a failed call leaves the backup at "A", so the retry sends
        ' @p_perfil "B". After a success, the backup is "B" and another call sends no perfil. If
        ' the caller later rolls back p_trn, the backups still hold the new values.
        m_bol_active = a_bol_active : m_str_perfil = a_str_perfil : m_str_perfil_codigo = a_str_perfil_codigo
        m_str_descripcion = a_str_descripcion : m_bol_mostrarBotones = a_bol_mostrarBotones
        m_bol_paraCliente = a_bol_paraCliente : m_bol_paraProveedor = a_bol_paraProveedor
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Inserts a new row through ins_seg_perfil and stores the id returned in the first result row
    ''' into a_int_id. Every a_ field except a_int_id and a_bol_active is sent. Errors during
    ''' execution are returned as text, not thrown. When the procedure returns no row, a fixed
    ''' message is returned instead of an empty string.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
      If Me.m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      End If

      Dim dtr As SqlClient.SqlDataReader = Nothing
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil")
      Dim v_str_resultado As String = ""
      ' uid and eid are stored before the call, so they hold the passed values even when the
      ' insert fails.
      m_str_eid = p_str_eid
      m_str_uid = p_str_uid
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, m_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_eid", DbType.String, m_str_eid)
      m_db.AddInParameter(dbCommand1, "@p_perfil", DbType.String, Me.a_str_perfil)
      m_db.AddInParameter(dbCommand1, "@p_perfil_codigo", DbType.String, Me.a_str_perfil_codigo)
      m_db.AddInParameter(dbCommand1, "@p_descripcion", DbType.String, Me.a_str_descripcion)
      m_db.AddInParameter(dbCommand1, "@p_mostrarBotones", DbType.Boolean, Me.a_bol_mostrarBotones)
      m_db.AddInParameter(dbCommand1, "@p_paraCliente", DbType.Boolean, Me.a_bol_paraCliente)
      m_db.AddInParameter(dbCommand1, "@p_paraProveedor", DbType.Boolean, Me.a_bol_paraProveedor)
      ' The same user id is recorded as both creator and modifier.
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
      Try
        If p_trn IsNot Nothing Then
          ' A reader is used because the new id comes back as a result row, not through an output
          ' parameter.
          dtr = DirectCast(m_db.ExecuteReader(dbCommand1, p_trn), SqlClient.SqlDataReader)
        Else
          dtr = DirectCast(m_db.ExecuteReader(dbCommand1), SqlClient.SqlDataReader)
        End If
        If dtr.Read() Then
          ' Only a_int_id is set here; the m_ backups are not refreshed. Example: on an instance
          ' built with just the user id, a_str_perfil is set to "X" and inserted. A following
          ' f_strActualizar with no further change still sends @p_perfil "X", because its backup
          ' is still empty.
          Me.a_int_id = dtr.Item("id")
        Else
          v_str_resultado = "No se insertó el registro"
        End If

      Catch ex As Exception
        v_str_resultado = ex.Message
      Finally
        ' The reader is closed in every case. Left open, it would keep the transaction's
        ' connection busy for the caller's next command on it.
        If Not dtr Is Nothing AndAlso Not dtr.IsClosed Then dtr.Close()
      End Try
      Return v_str_resultado
    End Function



    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
      If Me.m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      End If
      Dim v_int_resultado As Integer
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("act_seg_perfil")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_id", DbType.Int32, Me.a_int_id)
      m_db.AddInParameter(dbCommand1, "@p_active", DbType.Boolean, Me.a_bol_active)
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
      Try
        If p_trn IsNot Nothing Then
          v_int_resultado = m_db.ExecuteNonQuery(dbCommand1, p_trn)
        Else
          v_int_resultado = m_db.ExecuteNonQuery(dbCommand1)
        End If
      Catch ex As Exception
        v_str_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar for callers that hold the id and flag as strings. It opens its
    ''' own Database for each call and needs no instance. p_trn may be Nothing, in which case the
    ''' command runs without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
      Dim v_int_resultado As Integer
      Dim v_str_resultado As String = ""
      Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      Dim dbCommand1 As Common.DbCommand = db.GetSqlStringCommand("act_seg_perfil")
      dbCommand1.CommandType = CommandType.StoredProcedure
      ' CInt runs before the Try, so a non-numeric id such as "abc" raises an exception to the
      ' caller instead of returning text. A decimal string is rounded: "12.6" becomes 13.
      db.AddInParameter(dbCommand1, "@p_id", DbType.Int32, CInt(p_int_id))
      ' Only the exact string "0" means inactive. "1", "false", " 0", an empty string and every
      ' other value send True.
      db.AddInParameter(dbCommand1, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
      db.AddInParameter(dbCommand1, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
      Try
        If p_trn IsNot Nothing Then
          v_int_resultado = db.ExecuteNonQuery(dbCommand1, p_trn)
        Else
          v_int_resultado = db.ExecuteNonQuery(dbCommand1)
        End If
      Catch ex As Exception
        v_str_resultado = " - f_strActivarXID : " + ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Returns the first result set of the list procedure as a DataTable named seg_perfil. Filter,
    ''' order and field list are passed as strings, each only when non-empty, so an empty argument
    ''' leaves that parameter out of the call. How their text is applied is up to the procedure.
    ''' Errors are rethrown with the method name in front of the message.
    ''' </summary>
    Public Shared Function f_dttseg_perfiles(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
      Dim dts As New DataSet
      Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      Dim dbCommand1 As Common.DbCommand
      ' Visual Basic treats Nothing as equal to "", so a null eid also calls sel_seg_perfiles
      ' without @p_eid.
      If p_str_eid = "" Then
        dbCommand1 = db.GetSqlStringCommand("sel_seg_perfiles")
      Else
        dbCommand1 = db.GetSqlStringCommand("sel_seg_perfiles_m")
        db.AddInParameter(dbCommand1, "@p_eid", DbType.String, p_str_eid)
      End If
      dbCommand1.CommandType = CommandType.StoredProcedure

      If p_str_filtro <> "" Then
        db.AddInParameter(dbCommand1, "@p_filtro", DbType.String, p_str_filtro)
      End If
      If p_str_orden <> "" Then
        db.AddInParameter(dbCommand1, "@p_orden", DbType.String, p_str_orden)
      End If
      If p_str_campos <> "" Then
        db.AddInParameter(dbCommand1, "@p_campos", DbType.String, p_str_campos)
      End If

      Try
        ' If the procedure returns no result set, Tables(0) throws inside the Try, and the caller
        ' gets the wrapped exception. This read takes no transaction argument.
        dts = db.ExecuteDataSet(dbCommand1)
        dts.Tables(0).TableName = "seg_perfil"
        Return dts.Tables(0)
      Catch ex As Exception
        Throw New Exception("f_dttseg_perfiles : " + ex.Message)
      End Try
    End Function


    ''' <summary>
    ''' Follows the same eid rule as f_dttseg_perfiles but sends no filter, order or field
    ''' parameters. It calls lis_seg_perfiles or lis_seg_perfiles_m, returns the first table renamed
    ''' seg_perfil, and rethrows errors wrapped.
    ''' </summary>
    Public Shared Function f_dttListaseg_perfiles(ByVal p_str_eid As String) As DataTable
      Dim dts As New DataSet
      Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      Dim dbCommand1 As Common.DbCommand
      If p_str_eid = "" Then
        dbCommand1 = db.GetSqlStringCommand("lis_seg_perfiles")
      Else
        dbCommand1 = db.GetSqlStringCommand("lis_seg_perfiles_m")
        db.AddInParameter(dbCommand1, "@p_eid", DbType.String, p_str_eid)
      End If
      dbCommand1.CommandType = CommandType.StoredProcedure

      Try
        dts = db.ExecuteDataSet(dbCommand1)
        dts.Tables(0).TableName = "seg_perfil"
        Return dts.Tables(0)
      Catch ex As Exception
        Throw New Exception(" - f_dttListaseg_perfiles : " + ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Runs reg_seg_perfil_aux for a_int_id on m_db, which is not rebuilt here. On a deserialized
    ''' instance, m_db is Nothing, so the call fails before the Try and the NullReferenceException
    ''' reaches the caller without the class-name prefix.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
      Dim dts As New DataSet
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("reg_seg_perfil_aux")
      dbCommand1.CommandType = CommandType.StoredProcedure

      m_db.AddInParameter(dbCommand1, "@p_id", DbType.Int32, Me.a_int_id)

      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        If dts.Tables.Count = 1 AndAlso dts.Tables(0).Rows.Count = 1 Then

        End If
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
      End Try
    End Sub

    Public Function f_dtt_estadoTipoDocumento_perfiles(ByVal p_str_eid As String) As DataTable
      If Me.m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      End If
      Dim dts As New DataSet
      Dim dbCommand1 As Common.DbCommand
      If p_str_eid = "" Then
        dbCommand1 = m_db.GetSqlStringCommand("sel_doc_estadoTipoDocumento_perfilesXperfil")
      Else
        dbCommand1 = m_db.GetSqlStringCommand("sel_doc_estadoTipoDocumento_perfilesXperfil_m")
        m_db.AddInParameter(dbCommand1, "@p_eid", DbType.String, p_str_eid)
      End If
      dbCommand1.CommandType = CommandType.StoredProcedure

      m_db.AddInParameter(dbCommand1, "@p_id_perfil", DbType.Int32, Me.a_int_id)

      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        dts.Tables(0).TableName = "seg_perfil"
        Return dts.Tables(0)
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_dttestadoTipoDocumento_perfil : " + ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Same pattern as f_dtt_estadoTipoDocumento_perfiles, using sel_seg_perfil_bloqueHomesXperfil
    ''' or its _m variant. It is keyed by a_int_id, and the returned table is named seg_perfil.
    ''' </summary>
    Public Function f_dtt_perfil_bloqueHomes(ByVal p_str_eid As String) As DataTable
      If Me.m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      End If
      Dim dts As New DataSet
      Dim dbCommand1 As Common.DbCommand
      If p_str_eid = "" Then
        dbCommand1 = m_db.GetSqlStringCommand("sel_seg_perfil_bloqueHomesXperfil")
      Else
        dbCommand1 = m_db.GetSqlStringCommand("sel_seg_perfil_bloqueHomesXperfil_m")
        m_db.AddInParameter(dbCommand1, "@p_eid", DbType.String, p_str_eid)
      End If
      dbCommand1.CommandType = CommandType.StoredProcedure

      m_db.AddInParameter(dbCommand1, "@p_id_perfil", DbType.Int32, Me.a_int_id)

      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        dts.Tables(0).TableName = "seg_perfil"
        Return dts.Tables(0)
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_dttperfil_bloqueHome : " + ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Same pattern as f_dtt_estadoTipoDocumento_perfiles, using
    ''' sel_seg_perfil_funcionalidadesXperfil or its _m variant. It is keyed by a_int_id.
    ''' </summary>
    Public Function f_dtt_perfil_funcionalidades(ByVal p_str_eid As String) As DataTable
      If Me.m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      End If
      Dim dts As New DataSet
      Dim dbCommand1 As Common.DbCommand
      If p_str_eid = "" Then
        dbCommand1 = m_db.GetSqlStringCommand("sel_seg_perfil_funcionalidadesXperfil")
      Else
        dbCommand1 = m_db.GetSqlStringCommand("sel_seg_perfil_funcionalidadesXperfil_m")
        m_db.AddInParameter(dbCommand1, "@p_eid", DbType.String, p_str_eid)
      End If
      dbCommand1.CommandType = CommandType.StoredProcedure

      m_db.AddInParameter(dbCommand1, "@p_id_perfil", DbType.Int32, Me.a_int_id)

      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        dts.Tables(0).TableName = "seg_perfil"
        Return dts.Tables(0)
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_dttperfil_funcionalidad : " + ex.Message)
      End Try
    End Function

    Public Function f_dtt_usuarios(ByVal p_str_eid As String) As DataTable
      If Me.m_db Is Nothing Then
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
      End If
      Dim dts As New DataSet
      Dim dbCommand1 As Common.DbCommand
      If p_str_eid = "" Then
        dbCommand1 = m_db.GetSqlStringCommand("sel_seg_usuariosXperfil")
      Else
        dbCommand1 = m_db.GetSqlStringCommand("sel_seg_usuariosXperfil_m")
        m_db.AddInParameter(dbCommand1, "@p_eid", DbType.String, p_str_eid)
      End If
      dbCommand1.CommandType = CommandType.StoredProcedure

      m_db.AddInParameter(dbCommand1, "@p_id_perfil", DbType.Int32, Me.a_int_id)

      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        dts.Tables(0).TableName = "seg_perfil"
        Return dts.Tables(0)
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_dttusuario : " + ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Runs ins_seg_perfil_aux with the three given strings. It returns the v_count column of the
    ''' first row of the last result set, converted to text. No instance field other than m_db is
    ''' used. f_strInsertar_seg_perfil_aux sends the same procedure with the same parameters.
    ''' </summary>
    Public Function f_strActualizar_seg_perfil_aux(ByVal p_str_uid As String, ByVal p_str_perfil As String, ByVal p_str_perfil_codigo As String) As String
      Dim dts As New DataSet
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_aux")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_perfil", DbType.String, p_str_perfil)
      m_db.AddInParameter(dbCommand1, "@p_perfil_codigo", DbType.String, p_str_perfil_codigo)
      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        ' Tables.Count - 1 picks the last result set, so any earlier sets are skipped. No result
        ' set, an empty last set, a missing column or a DBNull v_count each throw inside the Try,
        ' and that message is returned as the result. Callers must therefore tell a count from
        ' error text by its content.
        v_str_resultado = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
        dts.Dispose()
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Sends the same call as f_strActualizar_seg_perfil_aux and follows the same v_count rule for
    ''' its result.
    ''' </summary>
    Public Function f_strInsertar_seg_perfil_aux(ByVal p_str_uid As String, ByVal p_str_perfil As String, ByVal p_str_perfil_codigo As String) As String
      Dim dts As New DataSet
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_aux")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_perfil", DbType.String, p_str_perfil)
      m_db.AddInParameter(dbCommand1, "@p_perfil_codigo", DbType.String, p_str_perfil_codigo)
      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        v_str_resultado = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
        dts.Dispose()
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Passes all nine arguments unchanged to ins_seg_perfil_bloqueHome and returns v_count from
    ''' the last result set as text, or the exception message. The instance's own a_int_id is not
    ''' used, so p_int_id_perfil decides which profile the row belongs to. The creation date is sent
    ''' as a string in whatever format the caller built.
    ''' </summary>
    Public Function f_strActualizar_seg_perfil_bloqueHome(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_perfil_bloqueHome As String, ByVal p_int_id_perfil As Integer, ByVal p_int_id_bloqueHome As Integer) As String
      Dim dts As New DataSet
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_bloqueHome")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_id", DbType.Int32, p_int_id)
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_eid", DbType.String, p_str_eid)
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
      m_db.AddInParameter(dbCommand1, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
      m_db.AddInParameter(dbCommand1, "@p_perfil_bloqueHome", DbType.String, p_str_perfil_bloqueHome)
      m_db.AddInParameter(dbCommand1, "@p_id_perfil", DbType.Int32, p_int_id_perfil)
      m_db.AddInParameter(dbCommand1, "@p_id_bloqueHome", DbType.Int32, p_int_id_bloqueHome)
      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        v_str_resultado = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
        dts.Dispose()
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Identical to f_strActualizar_seg_perfil_bloqueHome: the same procedure receives the same
    ''' nine parameters and the result follows the same v_count rule.
    ''' </summary>
    Public Function f_strInsertar_seg_perfil_bloqueHome(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_perfil_bloqueHome As String, ByVal p_int_id_perfil As Integer, ByVal p_int_id_bloqueHome As Integer) As String
      Dim dts As New DataSet
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_bloqueHome")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_id", DbType.Int32, p_int_id)
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_eid", DbType.String, p_str_eid)
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
      m_db.AddInParameter(dbCommand1, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
      m_db.AddInParameter(dbCommand1, "@p_perfil_bloqueHome", DbType.String, p_str_perfil_bloqueHome)
      m_db.AddInParameter(dbCommand1, "@p_id_perfil", DbType.Int32, p_int_id_perfil)
      m_db.AddInParameter(dbCommand1, "@p_id_bloqueHome", DbType.Int32, p_int_id_bloqueHome)
      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        v_str_resultado = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
        dts.Dispose()
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Calls ins_seg_perfil_bloqueHome_aux with a uid and two name and code pairs, all as strings.
    ''' It returns v_count from the last result set, or the exception message, as in
    ''' f_strActualizar_seg_perfil_aux.
    ''' </summary>
    Public Function f_strActualizar_seg_perfil_bloqueHome_aux(ByVal p_str_uid As String, ByVal p_str_perfil_bloqueHome_perfil_perfil As String, ByVal p_str_perfil_bloqueHome_perfil_perfil_codigo As String, ByVal p_str_perfil_bloqueHome_bloqueHome_bloqueHome As String, ByVal p_str_perfil_bloqueHome_bloqueHome_bloqueHome_codigo As String) As String
      Dim dts As New DataSet
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_bloqueHome_aux")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_perfil_bloqueHome_perfil_perfil", DbType.String, p_str_perfil_bloqueHome_perfil_perfil)
      m_db.AddInParameter(dbCommand1, "@p_perfil_bloqueHome_perfil_perfil_codigo", DbType.String, p_str_perfil_bloqueHome_perfil_perfil_codigo)
      m_db.AddInParameter(dbCommand1, "@p_perfil_bloqueHome_bloqueHome_bloqueHome", DbType.String, p_str_perfil_bloqueHome_bloqueHome_bloqueHome)
      m_db.AddInParameter(dbCommand1, "@p_perfil_bloqueHome_bloqueHome_bloqueHome_codigo", DbType.String, p_str_perfil_bloqueHome_bloqueHome_bloqueHome_codigo)
      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        v_str_resultado = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
        dts.Dispose()
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Same procedure, parameters and result rule as f_strActualizar_seg_perfil_bloqueHome_aux.
    ''' </summary>
    Public Function f_strInsertar_seg_perfil_bloqueHome_aux(ByVal p_str_uid As String, ByVal p_str_perfil_bloqueHome_perfil_perfil As String, ByVal p_str_perfil_bloqueHome_perfil_perfil_codigo As String, ByVal p_str_perfil_bloqueHome_bloqueHome_bloqueHome As String, ByVal p_str_perfil_bloqueHome_bloqueHome_bloqueHome_codigo As String) As String
      Dim dts As New DataSet
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_bloqueHome_aux")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_perfil_bloqueHome_perfil_perfil", DbType.String, p_str_perfil_bloqueHome_perfil_perfil)
      m_db.AddInParameter(dbCommand1, "@p_perfil_bloqueHome_perfil_perfil_codigo", DbType.String, p_str_perfil_bloqueHome_perfil_perfil_codigo)
      m_db.AddInParameter(dbCommand1, "@p_perfil_bloqueHome_bloqueHome_bloqueHome", DbType.String, p_str_perfil_bloqueHome_bloqueHome_bloqueHome)
      m_db.AddInParameter(dbCommand1, "@p_perfil_bloqueHome_bloqueHome_bloqueHome_codigo", DbType.String, p_str_perfil_bloqueHome_bloqueHome_bloqueHome_codigo)
      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        v_str_resultado = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
        dts.Dispose()
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Passes its nine arguments unchanged to ins_seg_perfil_funcionalidad; p_int_id_perfil, not
    ''' a_int_id, selects the profile. The date travels as a string. The result is v_count from the
    ''' last result set, or the exception message, so a failure never throws from the execution
    ''' step.
    ''' </summary>
    Public Function f_strActualizar_seg_perfil_funcionalidad(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_perfil_funcionalidad As String, ByVal p_int_id_perfil As Integer, ByVal p_int_id_funcionalidad As Integer) As String
      Dim dts As New DataSet
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_funcionalidad")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_id", DbType.Int32, p_int_id)
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_eid", DbType.String, p_str_eid)
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
      m_db.AddInParameter(dbCommand1, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
      m_db.AddInParameter(dbCommand1, "@p_perfil_funcionalidad", DbType.String, p_str_perfil_funcionalidad)
      m_db.AddInParameter(dbCommand1, "@p_id_perfil", DbType.Int32, p_int_id_perfil)
      m_db.AddInParameter(dbCommand1, "@p_id_funcionalidad", DbType.Int32, p_int_id_funcionalidad)
      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        v_str_resultado = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
        dts.Dispose()
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Identical call to f_strActualizar_seg_perfil_funcionalidad, with the same procedure,
    ''' parameters and result rule.
    ''' </summary>
    Public Function f_strInsertar_seg_perfil_funcionalidad(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_perfil_funcionalidad As String, ByVal p_int_id_perfil As Integer, ByVal p_int_id_funcionalidad As Integer) As String
      Dim dts As New DataSet
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_funcionalidad")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_id", DbType.Int32, p_int_id)
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_eid", DbType.String, p_str_eid)
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
      m_db.AddInParameter(dbCommand1, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
      m_db.AddInParameter(dbCommand1, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
      m_db.AddInParameter(dbCommand1, "@p_perfil_funcionalidad", DbType.String, p_str_perfil_funcionalidad)
      m_db.AddInParameter(dbCommand1, "@p_id_perfil", DbType.Int32, p_int_id_perfil)
      m_db.AddInParameter(dbCommand1, "@p_id_funcionalidad", DbType.Int32, p_int_id_funcionalidad)
      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        v_str_resultado = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
        dts.Dispose()
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Calls ins_seg_perfil_funcionalidad_aux with a uid and two name and code pairs. It returns
    ''' v_count from the last result set as text, or the exception message when the call or the read
    ''' of that value fails.
    ''' </summary>
    Public Function f_strActualizar_seg_perfil_funcionalidad_aux(ByVal p_str_uid As String, ByVal p_str_perfil_funcionalidad_perfil_perfil As String, ByVal p_str_perfil_funcionalidad_perfil_perfil_codigo As String, ByVal p_str_perfil_funcionalidad_funcionalidad_funcionalidad As String, ByVal p_str_perfil_funcionalidad_funcionalidad_funcionalidad_codigo As String) As String
      Dim dts As New DataSet
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_funcionalidad_aux")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_perfil_funcionalidad_perfil_perfil", DbType.String, p_str_perfil_funcionalidad_perfil_perfil)
      m_db.AddInParameter(dbCommand1, "@p_perfil_funcionalidad_perfil_perfil_codigo", DbType.String, p_str_perfil_funcionalidad_perfil_perfil_codigo)
      m_db.AddInParameter(dbCommand1, "@p_perfil_funcionalidad_funcionalidad_funcionalidad", DbType.String, p_str_perfil_funcionalidad_funcionalidad_funcionalidad)
      m_db.AddInParameter(dbCommand1, "@p_perfil_funcionalidad_funcionalidad_funcionalidad_codigo", DbType.String, p_str_perfil_funcionalidad_funcionalidad_funcionalidad_codigo)
      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        v_str_resultado = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
        dts.Dispose()
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

    ''' <summary>
    ''' Same procedure, parameters and result rule as f_strActualizar_seg_perfil_funcionalidad_aux.
    ''' Like the other aux writes, it relies on m_db already being set.
    ''' </summary>
    Public Function f_strInsertar_seg_perfil_funcionalidad_aux(ByVal p_str_uid As String, ByVal p_str_perfil_funcionalidad_perfil_perfil As String, ByVal p_str_perfil_funcionalidad_perfil_perfil_codigo As String, ByVal p_str_perfil_funcionalidad_funcionalidad_funcionalidad As String, ByVal p_str_perfil_funcionalidad_funcionalidad_funcionalidad_codigo As String) As String
      Dim dts As New DataSet
      Dim v_str_resultado As String = ""
      Dim dbCommand1 As Common.DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_funcionalidad_aux")
      dbCommand1.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(dbCommand1, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(dbCommand1, "@p_perfil_funcionalidad_perfil_perfil", DbType.String, p_str_perfil_funcionalidad_perfil_perfil)
      m_db.AddInParameter(dbCommand1, "@p_perfil_funcionalidad_perfil_perfil_codigo", DbType.String, p_str_perfil_funcionalidad_perfil_perfil_codigo)
      m_db.AddInParameter(dbCommand1, "@p_perfil_funcionalidad_funcionalidad_funcionalidad", DbType.String, p_str_perfil_funcionalidad_funcionalidad_funcionalidad)
      m_db.AddInParameter(dbCommand1, "@p_perfil_funcionalidad_funcionalidad_funcionalidad_codigo", DbType.String, p_str_perfil_funcionalidad_funcionalidad_funcionalidad_codigo)
      Try
        dts = m_db.ExecuteDataSet(dbCommand1)
        v_str_resultado = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
        dts.Dispose()
      Catch ex As Exception
        v_str_resultado = ex.Message
      End Try
      Return v_str_resultado
    End Function

  End Class
End Namespace
