' Reads and writes one "bloqueHome" row through stored procedures, using the Enterprise Library
' Database object built from the connection string in capadatos.conexion. Callers edit the public
' a_ fields, and the private m_ fields keep the values as they were loaded, so f_strActualizar
' sends only the columns whose pair differs. Build with the id constructor to load an existing
' row, or with the user-only constructor and then f_strInsertar to create one; f_strInsertar
' writes the new id back into a_int_id. Shared functions return DataTables without needing an
' instance. Writes return an error string that is empty on success, while loads and queries throw
' an exception whose message carries a method-name prefix.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports capadatos.conexion
Imports capadatos.utilitarios

Namespace capadatos.samm_datos
  <Serializable()> Public Class gui_bloqueHome
     
    ''' <summary>
    ''' Editable values. On a fresh instance these defaults (0, True, "", False) are what
    ''' f_strInsertar sends for any field the caller never sets.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_bloqueHome As String = ""
    Public a_str_bloqueHome_codigo As String = ""
    Public a_str_nombreControl As String = ""
    Public a_str_urlBusqueda As String = ""
    Public a_str_urlNuevo As String = ""
    Public a_int_orden As Integer = 0
    Public a_str_colorModulo As String = ""
    Public a_bol_esGenerico As Boolean = True
    Public a_str_filtro As String = ""
    Public a_bol_actualizacion As Boolean = False
    ''' <summary>
    ''' Baseline copies of the a_ fields, filled only by the loading constructor. Their defaults
    ''' match the a_ defaults, so an a_ field left at its default is never seen as changed by
    ''' f_strActualizar.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_bloqueHome As String = ""
    Private m_str_bloqueHome_codigo As String = ""
    Private m_str_nombreControl As String = ""
    Private m_str_urlBusqueda As String = ""
    Private m_str_urlNuevo As String = ""
    Private m_int_orden As Integer = 0
    Private m_str_colorModulo As String = ""
    Private m_bol_esGenerico As Boolean = True
    Private m_str_filtro As String = ""
    Private m_bol_actualizacion As Boolean = False
    ''' <summary>
    ''' Set only by the loading constructor or by f_strInsertar, and read back through the two
    ''' getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given at construction. It is sent as the modifying user by update, insert and
    ''' activate, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Because this field is NonSerialized, it comes back as Nothing after deserialization. Only
    ''' f_strInsertar rebuilds it when it is Nothing; the other instance methods use it as it
    ''' stands.
    ''' </summary>
    <NonSerialized()> Dim m_db As Database = Nothing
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
    ''' Builds an empty record that reads nothing from the database, ready to fill and pass to
    ''' f_strInsertar.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
      m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row for p_id with reg_gui_bloqueHome and copies each column into both the a_ and
    ''' the m_ field, so the object starts with no pending changes. If no row comes back, every
    ''' field keeps its default and a_int_id stays 0, with no error raised.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
      m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
      Dim oDataReader As SqlClient.SqlDataReader = Nothing
      Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_gui_bloqueHome")
      cmd.CommandType = CommandType.StoredProcedure
      m_int_id_usuario_modifico = p_int_idUsuarioModifico
      m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
      Try
        oDataReader = m_db.ExecuteReader(cmd)
        If oDataReader.Read Then
          ' Each column is copied only when its value is not DBNull. For example, a NULL
          ' colorModulo leaves "" in both a_str_colorModulo and m_str_colorModulo.
          If oDataReader("id").GetType.ToString <> "System.DBNull" Then
            a_int_id = oDataReader("id")
            m_int_id = a_int_id
          End If
          If oDataReader("uid").GetType.ToString <> "System.DBNull" Then
            m_str_uid = oDataReader("uid")
          End If
          If oDataReader("eid").GetType.ToString <> "System.DBNull" Then
            m_str_eid = oDataReader("eid")
          End If
          If oDataReader("active").GetType.ToString <> "System.DBNull" Then
            a_bol_active = oDataReader("active")
            m_bol_active = a_bol_active
          End If
          If oDataReader("bloqueHome").GetType.ToString <> "System.DBNull" Then
            a_str_bloqueHome = oDataReader("bloqueHome")
            m_str_bloqueHome = a_str_bloqueHome
          End If
          If oDataReader("bloqueHome_codigo").GetType.ToString <> "System.DBNull" Then
            a_str_bloqueHome_codigo = oDataReader("bloqueHome_codigo")
            m_str_bloqueHome_codigo = a_str_bloqueHome_codigo
          End If
          If oDataReader("nombreControl").GetType.ToString <> "System.DBNull" Then
            a_str_nombreControl = oDataReader("nombreControl")
            m_str_nombreControl = a_str_nombreControl
          End If
          If oDataReader("urlBusqueda").GetType.ToString <> "System.DBNull" Then
            a_str_urlBusqueda = oDataReader("urlBusqueda")
            m_str_urlBusqueda = a_str_urlBusqueda
          End If
          If oDataReader("urlNuevo").GetType.ToString <> "System.DBNull" Then
            a_str_urlNuevo = oDataReader("urlNuevo")
            m_str_urlNuevo = a_str_urlNuevo
          End If
          If oDataReader("orden").GetType.ToString <> "System.DBNull" Then
            a_int_orden = oDataReader("orden")
            m_int_orden = a_int_orden
          End If
          If oDataReader("colorModulo").GetType.ToString <> "System.DBNull" Then
            a_str_colorModulo = oDataReader("colorModulo")
            m_str_colorModulo = a_str_colorModulo
          End If
          If oDataReader("esGenerico").GetType.ToString <> "System.DBNull" Then
            a_bol_esGenerico = oDataReader("esGenerico")
            m_bol_esGenerico = a_bol_esGenerico
          End If
          If oDataReader("filtro").GetType.ToString <> "System.DBNull" Then
            a_str_filtro = oDataReader("filtro")
            m_str_filtro = a_str_filtro
          End If
          If oDataReader("actualizacion").GetType.ToString <> "System.DBNull" Then
            a_bol_actualizacion = oDataReader("actualizacion")
            m_bol_actualizacion = a_bol_actualizacion
          End If
        End If

      Catch ex As Exception
        ' The reader is closed here before the rethrow and again in Finally. The IsClosed check
        ' keeps the second close from repeating. The new exception carries only the original
        ' message, with the class name and "New" in front.
        If Not (oDataReader Is Nothing) Then
          If Not oDataReader.IsClosed Then
            oDataReader.Close()
          End If
        End If
        Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
      Finally
        If Not (oDataReader Is Nothing) Then
          If Not oDataReader.IsClosed Then
            oDataReader.Close()
          End If
        End If
      End Try
    End Sub
        
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
      Dim rowsAffected As Integer
      Dim lstr_Err As String = ""
      Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("upd_gui_bloqueHome")
      cmd.CommandType = CommandType.StoredProcedure

      m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
      If a_bol_active <> m_bol_active Then
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
      End If
      If a_str_bloqueHome <> m_str_bloqueHome Then
        m_db.AddInParameter(cmd, "@p_bloqueHome", DbType.String, a_str_bloqueHome)
      End If
      If a_str_bloqueHome_codigo <> m_str_bloqueHome_codigo Then
        m_db.AddInParameter(cmd, "@p_bloqueHome_codigo", DbType.String, a_str_bloqueHome_codigo)
      End If
      If a_str_nombreControl <> m_str_nombreControl Then
        m_db.AddInParameter(cmd, "@p_nombreControl", DbType.String, a_str_nombreControl)
      End If
      If a_str_urlBusqueda <> m_str_urlBusqueda Then
        m_db.AddInParameter(cmd, "@p_urlBusqueda", DbType.String, a_str_urlBusqueda)
      End If
      If a_str_urlNuevo <> m_str_urlNuevo Then
        m_db.AddInParameter(cmd, "@p_urlNuevo", DbType.String, a_str_urlNuevo)
      End If
      If a_int_orden <> m_int_orden Then
        m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, a_int_orden)
      End If
      If a_str_colorModulo <> m_str_colorModulo Then
        m_db.AddInParameter(cmd, "@p_colorModulo", DbType.String, a_str_colorModulo)
      End If
      If a_bol_esGenerico <> m_bol_esGenerico Then
        m_db.AddInParameter(cmd, "@p_esGenerico", DbType.Boolean, a_bol_esGenerico)
      End If
      If a_str_filtro <> m_str_filtro Then
        m_db.AddInParameter(cmd, "@p_filtro", DbType.String, a_str_filtro)
      End If
      If a_bol_actualizacion <> m_bol_actualizacion Then
        m_db.AddInParameter(cmd, "@p_actualizacion", DbType.Boolean, a_bol_actualizacion)
      End If

      m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

      Try
        ' With a transaction, the command runs on that transaction's connection, and the caller
        ' commits or rolls it back.
        If Not (p_trn Is Nothing) Then
          rowsAffected = m_db.ExecuteNonQuery(cmd, p_trn)
        Else
          rowsAffected = m_db.ExecuteNonQuery(cmd)
        End If
      Catch ex As Exception
        ' rowsAffected is not checked, so an id that matches no row still returns "" here.
        lstr_Err = ex.Message
      End Try
      Return lstr_Err
    End Function
    
    ''' <summary>
    ''' Sends every a_ value, whether or not it differs from its m_ value, together with uid, eid
    ''' and the same user as both creator and modifier. It reads the new key from column "id" of the
    ''' first row. If no row comes back, it returns a Spanish "not inserted" message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
      If m_db Is Nothing Then
        m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
      End If

      Dim oDataReader As SqlClient.SqlDataReader = Nothing
      Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_gui_bloqueHome")
      Dim lstr_Err As String = ""
      ' These are stored before the Try, so uid and eid stay on the object even when the insert
      ' fails.
      m_str_eid = p_str_eid
      m_str_uid = p_str_uid

      cmd.CommandType = CommandType.StoredProcedure

      m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
      m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
      m_db.AddInParameter(cmd, "@p_bloqueHome", DbType.String, a_str_bloqueHome)
      m_db.AddInParameter(cmd, "@p_bloqueHome_codigo", DbType.String, a_str_bloqueHome_codigo)
      m_db.AddInParameter(cmd, "@p_nombreControl", DbType.String, a_str_nombreControl)
      m_db.AddInParameter(cmd, "@p_urlBusqueda", DbType.String, a_str_urlBusqueda)
      m_db.AddInParameter(cmd, "@p_urlNuevo", DbType.String, a_str_urlNuevo)
      m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, a_int_orden)
      m_db.AddInParameter(cmd, "@p_colorModulo", DbType.String, a_str_colorModulo)
      m_db.AddInParameter(cmd, "@p_esGenerico", DbType.Boolean, a_bol_esGenerico)
      m_db.AddInParameter(cmd, "@p_filtro", DbType.String, a_str_filtro)
      m_db.AddInParameter(cmd, "@p_actualizacion", DbType.Boolean, a_bol_actualizacion)
      m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
      m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

      Try
        If Not (p_trn Is Nothing) Then
          oDataReader = m_db.ExecuteReader(cmd, p_trn)
        Else
          oDataReader = m_db.ExecuteReader(cmd)
        End If
        If oDataReader.Read Then
          ' Only a_int_id takes the new key; m_int_id and the other m_ fields keep their defaults.
          ' A later f_strActualizar would therefore resend every field that differs from its
          ' default.
          a_int_id = oDataReader("id")
        Else
          lstr_Err = "No se insertó el registro"
        End If
      Catch ex As Exception
        lstr_Err = ex.Message
      Finally
        If Not (oDataReader Is Nothing) Then
          If Not oDataReader.IsClosed Then
            oDataReader.Close()
          End If
        End If
      End Try
      Return lstr_Err
    End Function

    ''' <summary>
    ''' Sends the current a_bol_active no matter what m_bol_active holds, so the update procedure's
    ''' change check is bypassed for this flag. Errors are returned with the class and method name
    ''' in front.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
      Dim rowsAffected As Integer
      Dim lstr_Err As String = ""
      Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("act_gui_bloqueHome")
      cmd.CommandType = CommandType.StoredProcedure

      m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
      m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
      m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

      Try
        If Not (p_trn Is Nothing) Then
          rowsAffected = m_db.ExecuteNonQuery(cmd, p_trn)
        Else
          rowsAffected = m_db.ExecuteNonQuery(cmd)
        End If
      Catch ex As Exception
        lstr_Err = Me.GetType().Name + " - f_strActivar : " + ex.Message
      End Try
      Return lstr_Err
    End Function

    ''' <summary>
    ''' Works without an instance, taking id and flag as text. CInt runs before the Try, so a
    ''' non-numeric id throws instead of coming back as a string. Only "0" maps to False; any other
    ''' text, such as "1" or "", maps to True.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
      Dim rowsAffected As Integer
      Dim lstr_Err As String = ""
      Dim db As Database = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
      Dim cmd As Common.DbCommand = db.GetSqlStringCommand("act_gui_bloqueHome")
      cmd.CommandType = CommandType.StoredProcedure

      db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
      db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
      db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

      Try
        If Not (p_trn Is Nothing) Then
          rowsAffected = db.ExecuteNonQuery(cmd, p_trn)
        Else
          rowsAffected = db.ExecuteNonQuery(cmd)
        End If
      Catch ex As Exception
        lstr_Err = " - f_strActivarXID : " + ex.Message
      End Try
      Return lstr_Err
    End Function

    Public Shared Function f_dttgui_bloqueHomes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
      Dim ds As New DataSet
      Dim cmd As Common.DbCommand
      Dim db As Database = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
      If p_str_eid = "" Then
        cmd = db.GetSqlStringCommand("sel_gui_bloqueHomes")
      Else
        cmd = db.GetSqlStringCommand("sel_gui_bloqueHomes_m")
        db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
      End If
      cmd.CommandType = CommandType.StoredProcedure
      If p_str_filtro <> "" Then
        db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
      End If
      If p_str_orden <> "" Then
        db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
      End If
      If p_str_campos <> "" Then
        db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
      End If

      Try
        ds = db.ExecuteDataSet(cmd)
        ds.Tables(0).TableName = "gui_bloqueHome"
        Return ds.Tables(0)
      Catch ex As Exception
        Throw New Exception("f_dttgui_bloqueHomes : " + ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Same eid-based choice of procedure as f_dttgui_bloqueHomes, with no filter, order or field
    ''' parameters.
    ''' </summary>
    Public Shared Function f_dttListagui_bloqueHomes(ByVal p_str_eid As String) As DataTable
      Dim ds As New DataSet
      Dim cmd As Common.DbCommand
      Dim db As Database = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
      If p_str_eid = "" Then
        cmd = db.GetSqlStringCommand("lis_gui_bloqueHomes")
      Else
        cmd = db.GetSqlStringCommand("lis_gui_bloqueHomes_m")
        db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
      End If
      cmd.CommandType = CommandType.StoredProcedure
      Try
        ds = db.ExecuteDataSet(cmd)
        ds.Tables(0).TableName = "gui_bloqueHome"
        Return ds.Tables(0)
      Catch ex As Exception
        Throw New Exception(" - f_dttListagui_bloqueHomes : " + ex.Message)
      End Try
    End Function

    ''' <summary>
    ''' Runs reg_gui_bloqueHome_aux for the current a_int_id. A failure is rethrown with the class
    ''' and method name in front.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
      Dim ods_reader As New DataSet
      Dim cmd As Common.DbCommand
      cmd = m_db.GetSqlStringCommand("reg_gui_bloqueHome_aux")
      cmd.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

      Try
        ods_reader = m_db.ExecuteDataSet(cmd)
        If ods_reader.Tables.Count = 1 Then
          If ods_reader.Tables(0).Rows.Count = 1 Then
          End If
        End If
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
      End Try
    End Sub

    ''' <summary>
    ''' Lists profile links for this record by a_int_id, so call it after loading or after a
    ''' successful insert; on a fresh object it queries id 0. The eid selects the plain or the _m
    ''' procedure, as in the shared queries.
    ''' </summary>
    Public Function f_dtt_perfil_bloqueHomes(ByVal p_str_eid As String) As DataTable
      Dim ods_reader As New DataSet
      Dim cmd As Common.DbCommand
      If p_str_eid = "" Then
        cmd = m_db.GetSqlStringCommand("sel_seg_perfil_bloqueHomesXbloqueHome")
      Else
        cmd = m_db.GetSqlStringCommand("sel_seg_perfil_bloqueHomesXbloqueHome_m")
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
      End If

      cmd.CommandType = CommandType.StoredProcedure

      m_db.AddInParameter(cmd, "@p_id_bloqueHome", DbType.Int32, Me.a_int_id)

      Try
        ods_reader = m_db.ExecuteDataSet(cmd)
        ods_reader.Tables(0).TableName = "gui_bloqueHome"
        Return ods_reader.Tables(0)
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_dttperfil_bloqueHome : " + ex.Message)
      End Try
    End Function
    ''' <summary>
    ''' Same pattern as f_dtt_perfil_bloqueHomes, for detail rows tied to a_int_id.
    ''' </summary>
    Public Function f_dtt_detalleBloqueHomes(ByVal p_str_eid As String) As DataTable
      Dim ods_reader As New DataSet
      Dim cmd As Common.DbCommand
      If p_str_eid = "" Then
        cmd = m_db.GetSqlStringCommand("sel_gui_detalleBloqueHomesXbloqueHome")
      Else
        cmd = m_db.GetSqlStringCommand("sel_gui_detalleBloqueHomesXbloqueHome_m")
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
      End If

      cmd.CommandType = CommandType.StoredProcedure

      m_db.AddInParameter(cmd, "@p_id_bloqueHome", DbType.Int32, Me.a_int_id)

      Try
        ods_reader = m_db.ExecuteDataSet(cmd)
        ods_reader.Tables(0).TableName = "gui_bloqueHome"
        Return ods_reader.Tables(0)
      Catch ex As Exception
        Throw New Exception(Me.GetType().Name + " - f_dttdetalleBloqueHome : " + ex.Message)
      End Try
    End Function
    ''' <summary>
    ''' Uses only its arguments, not the object's fields, and runs ins_gui_bloqueHome_aux. It
    ''' returns column v_count from the first row of the last result table, converted to text. On
    ''' failure the exception message is returned in its place, so the caller gets either that count
    ''' or an error text in the same string.
    ''' </summary>
    Public Function f_strActualizar_gui_bloqueHome_aux(ByVal p_str_uid As String, ByVal p_str_bloqueHome As String, ByVal p_str_bloqueHome_codigo As String) As String
      Dim ods_reader As New DataSet
      Dim lstr_Err As String = ""

      Dim cmd As Common.DbCommand
      cmd = m_db.GetSqlStringCommand("ins_gui_bloqueHome_aux")
      cmd.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(cmd, "@p_bloqueHome", DbType.String, p_str_bloqueHome)
      m_db.AddInParameter(cmd, "@p_bloqueHome_codigo", DbType.String, p_str_bloqueHome_codigo)

      Try
        ods_reader = m_db.ExecuteDataSet(cmd)
        ' Taking the last table skips any earlier result sets the procedure returns. If that table
        ' has no rows, Rows(0) throws and the message is returned instead; Dispose runs only when
        ' the read succeeds.
        lstr_Err = ods_reader.Tables(ods_reader.Tables.Count - 1).Rows(0).Item("v_count")
        ods_reader.Dispose()
      Catch ex As Exception
        lstr_Err = ex.Message
      End Try
      Return lstr_Err
    End Function
    ''' <summary>
    ''' Runs the same procedure with the same parameters and result handling as
    ''' f_strActualizar_gui_bloqueHome_aux.
    ''' </summary>
    Public Function f_strInsertar_gui_bloqueHome_aux(ByVal p_str_uid As String, ByVal p_str_bloqueHome As String, ByVal p_str_bloqueHome_codigo As String) As String
      Dim ods_reader As New DataSet
      Dim lstr_Err As String = ""

      Dim cmd As Common.DbCommand
      cmd = m_db.GetSqlStringCommand("ins_gui_bloqueHome_aux")
      cmd.CommandType = CommandType.StoredProcedure
      m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
      m_db.AddInParameter(cmd, "@p_bloqueHome", DbType.String, p_str_bloqueHome)
      m_db.AddInParameter(cmd, "@p_bloqueHome_codigo", DbType.String, p_str_bloqueHome_codigo)

      Try
        ods_reader = m_db.ExecuteDataSet(cmd)
        lstr_Err = ods_reader.Tables(ods_reader.Tables.Count - 1).Rows(0).Item("v_count")
        ods_reader.Dispose()
      Catch ex As Exception
        lstr_Err = ex.Message
      End Try
      Return lstr_Err
    End Function

  End Class
End Namespace
