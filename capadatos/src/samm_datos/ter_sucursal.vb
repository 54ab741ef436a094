Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
<Serializable()> Public Class ter_sucursal

    ''' <summary>
    ''' Editable values that callers read and change directly. Insert sends all of them. Update
    ''' sends only those that differ from their m_ counterparts.
    ''' </summary>
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Starts as True on a new object. f_strInsertar does not pass this flag, so it reaches the
    ''' database only through f_strActualizar, when it differs from m_bol_active, or through
    ''' f_strActivar, which sends it without any comparison.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_sucursal As String = ""
    Public a_str_sucursal_codigo As String = ""
    Public a_str_contacto As String = ""
    Public a_str_telefono As String = ""
    Public a_str_Fax As String = ""
    Public a_str_Email As String = ""
    Public a_str_Direccion As String = ""
    ''' <summary>
    ''' The three para flags are independent Booleans. Each is sent on every insert, but on update
    ''' only when it differs from its own m_ twin, so toggling one flag leaves the other two out of
    ''' the update call.
    ''' </summary>
    Public a_bol_paraVenta As Boolean = False
    Public a_bol_paraSoporte As Boolean = False
    Public a_bol_paraAlquiler As Boolean = False
    ''' <summary>
    ''' Linked ids default to 0. On insert a 0 is sent as a real value, not as a missing parameter,
    ''' so whatever the procedure does with 0 applies to every link the caller did not set.
    ''' </summary>
    Public a_int_id_tercero As Integer = 0
    ''' <summary>
    ''' The _aux strings are display texts. The loading constructor, f_strInsertar and
    ''' f_strActualizar neither read nor write them, and they are filled only from
    ''' reg_ter_sucursal_aux by f_str_enlazarAuxiliares.
    ''' </summary>
    Public a_str_tercero_aux As String = ""
    Public a_int_id_zona As Integer = 0
    Public a_str_zona_aux As String = ""
    Public a_int_id_usuario_asesor As Integer = 0
    Public a_str_usuario_asesor_aux As String = ""
    Public a_int_id_usuario_tecnico As Integer = 0
    Public a_str_usuario_tecnico_aux As String = ""
    Public a_int_id_sucursal As Integer = 0
    Public a_str_sucursal_aux As String = ""
    Public a_int_id_estadoTercero As Integer = 0
    Public a_str_estadoTercero_aux As String = ""
    ''' <summary>
    ''' Sent as a plain string on insert and compared as a string on update. Nothing in this class
    ''' derives or validates its content.
    ''' </summary>
    Public a_str_codigorecursiva As String = ""
    Public a_str_cargo As String = ""

    ''' <summary>
    ''' Snapshot of the values as they were read from the database. f_strActualizar compares each a_
    ''' field with its m_ twin to decide what to send. Only the loading constructor fills these;
    ''' insert and update leave them unchanged.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_sucursal As String = ""
    Private m_str_sucursal_codigo As String = ""
    Private m_str_contacto As String = ""
    Private m_str_telefono As String = ""
    Private m_str_Fax As String = ""
    Private m_str_Email As String = ""
    Private m_str_Direccion As String = ""
    Private m_bol_paraVenta As Boolean = False
    Private m_bol_paraSoporte As Boolean = False
    Private m_bol_paraAlquiler As Boolean = False
    Private m_int_id_tercero As Integer = 0
    Private m_str_tercero_aux As String = ""
    Private m_int_id_zona As Integer = 0
    Private m_str_zona_aux As String = ""
    Private m_int_id_usuario_asesor As Integer = 0
    Private m_str_usuario_asesor_aux As String = ""
    Private m_int_id_usuario_tecnico As Integer = 0
    Private m_str_usuario_tecnico_aux As String = ""
    Private m_int_id_sucursal As Integer = 0
    Private m_str_sucursal_aux As String = ""
    Private m_int_id_estadoTercero As Integer = 0
    Private m_str_estadoTercero_aux As String = ""
    Private m_str_codigorecursiva As String = ""
    Private m_str_cargo As String = ""
    ''' <summary>
    ''' Filled from the uid column by the loading constructor or from p_str_uid by f_strInsertar. It
    ''' has no a_ twin, so f_strActualizar never sends it.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' User id passed to every write as the modifier, and to inserts as the creator too.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Serialization leaves this handle Nothing. f_strInsertar rebuilds it when it is missing. The
    ''' other instance methods use it as set by a constructor.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
    Public Shared Function f_dtt_sucursaleshijas(ByVal p_int_idSucursal As Integer, p_str_campos As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        ' A new Database is built from the connection string on each call. ExecuteDataSet then
        ' opens a connection for the call and closes it afterwards, so nothing is left to release
        ' here.
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' There is no eid branch here, unlike the instance listings. One procedure serves every
        ' caller and receives only the branch id and the column list.
        l_dtb_Comando = l_db.GetSqlStringCommand("a_sel_ter_sucursaleshijas")
        ' GetSqlStringCommand creates a text command. It is switched to StoredProcedure so the
        ' name runs as a procedure with its parameters bound by name.
        l_dtb_Comando.CommandType = CommandType.StoredProcedure
        ' p_int_idSucursal is not checked, so 0 or an unknown id goes to the procedure as given.
        l_db.AddInParameter(l_dtb_Comando, "@p_id", DbType.Int32, p_int_idSucursal)
        l_db.AddInParameter(l_dtb_Comando, "@campos", DbType.String, p_str_campos)

        Try
            l_dts_datos = l_db.ExecuteDataSet(l_dtb_Comando)
            ' The table is renamed to ter_sucursal whatever the procedure returns. A call that
            ' yields no result set fails on Tables(0) and ends in the Catch below.
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            ' Only the message survives, prefixed with the method name. A timeout, for example,
            ' becomes "f_dtt_sucursaleshijas : " followed by the provider's text, and the original
            ' exception is not attached as inner exception.
            Throw New Exception("f_dtt_sucursaleshijas : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' uid and eid are set only by the loading constructor or by f_strInsertar. No public field
    ''' exposes them.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    ''' <summary>
    ''' Returns the user id given to the constructor. No member of the class changes it after
    ''' construction.
    ''' </summary>
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
    ''' <summary>
    ''' Empty branch for a new insert. No row is read, and only the user who will be recorded as
    ''' creator and modifier is set.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Each instance creates its own Database from the connection string. f_strInsertar
        ' rebuilds the handle if it is missing; the other instance methods rely on the one set
        ' here.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' Used as modifier by f_strActualizar and f_strActivar, and as both creator and modifier
        ' by f_strInsertar. It must therefore be the acting user at the time the object is built.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the branch with id p_id through reg_ter_sucursal. Any read error is rethrown with the
    ''' class name.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' Declared outside the Try so that both the Catch and the Finally can close it. It stays
        ' Nothing if ExecuteReader itself throws, which is why both blocks check for Nothing.
        Dim reader As SqlDataReader = Nothing
        Dim l_dtb_Comando As DbCommand

        ' Read is called once below, so if reg_ter_sucursal returned several rows only the first
        ' would be loaded.
        l_dtb_Comando = m_db.GetSqlStringCommand("reg_ter_sucursal")
        l_dtb_Comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(l_dtb_Comando, "@p_id", DbType.Int32, p_id)
        Try
            ' Without a transaction the reader keeps its connection open until the reader is
            ' closed. That is why both the Catch and the Finally close it.
            reader = m_db.ExecuteReader(l_dtb_Comando)
            ' When no row matches p_id, nothing is read and every field keeps its declared
            ' default, so a_int_id stays 0.
            If reader.Read Then
                ' A null column leaves the default in place. The a_ and m_ fields are set
                ' together, so a freshly loaded record has no pending changes for f_strActualizar.
                If reader.Item("id").GetType().ToString <> "System.DBNull" Then a_int_id = reader.Item("id") : m_int_id = a_int_id
                ' uid and eid go only into m_ fields. After loading they can be read through
                ' f_str_getUid and f_str_getEid, but no field lets a caller change them.
                If reader.Item("uid").GetType().ToString <> "System.DBNull" Then m_str_uid = reader.Item("uid")
                If reader.Item("eid").GetType().ToString <> "System.DBNull" Then m_str_eid = reader.Item("eid")
                If reader.Item("active").GetType().ToString <> "System.DBNull" Then a_bol_active = reader.Item("active") : m_bol_active = a_bol_active
                If reader.Item("sucursal").GetType().ToString <> "System.DBNull" Then a_str_sucursal = reader.Item("sucursal") : m_str_sucursal = a_str_sucursal
                If reader.Item("sucursal_codigo").GetType().ToString <> "System.DBNull" Then a_str_sucursal_codigo = reader.Item("sucursal_codigo") : m_str_sucursal_codigo = a_str_sucursal_codigo
                If reader.Item("contacto").GetType().ToString <> "System.DBNull" Then a_str_contacto = reader.Item("contacto") : m_str_contacto = a_str_contacto
                If reader.Item("telefono").GetType().ToString <> "System.DBNull" Then a_str_telefono = reader.Item("telefono") : m_str_telefono = a_str_telefono
                If reader.Item("Fax").GetType().ToString <> "System.DBNull" Then a_str_Fax = reader.Item("Fax") : m_str_Fax = a_str_Fax
                If reader.Item("Email").GetType().ToString <> "System.DBNull" Then a_str_Email = reader.Item("Email") : m_str_Email = a_str_Email
                If reader.Item("Direccion").GetType().ToString <> "System.DBNull" Then a_str_Direccion = reader.Item("Direccion") : m_str_Direccion = a_str_Direccion
                If reader.Item("paraVenta").GetType().ToString <> "System.DBNull" Then a_bol_paraVenta = reader.Item("paraVenta") : m_bol_paraVenta = a_bol_paraVenta
                If reader.Item("paraSoporte").GetType().ToString <> "System.DBNull" Then a_bol_paraSoporte = reader.Item("paraSoporte") : m_bol_paraSoporte = a_bol_paraSoporte
                If reader.Item("paraAlquiler").GetType().ToString <> "System.DBNull" Then a_bol_paraAlquiler = reader.Item("paraAlquiler") : m_bol_paraAlquiler = a_bol_paraAlquiler
                ' Integer columns are converted implicitly from the reader value. A value that
                ' cannot become an Integer throws, and the load fails through the wrapped
                ' exception at the end of this constructor.
                If reader.Item("id_tercero").GetType().ToString <> "System.DBNull" Then a_int_id_tercero = reader.Item("id_tercero") : m_int_id_tercero = a_int_id_tercero
                If reader.Item("id_zona").GetType().ToString <> "System.DBNull" Then a_int_id_zona = reader.Item("id_zona") : m_int_id_zona = a_int_id_zona
                If reader.Item("id_usuario_asesor").GetType().ToString <> "System.DBNull" Then a_int_id_usuario_asesor = reader.Item("id_usuario_asesor") : m_int_id_usuario_asesor = a_int_id_usuario_asesor
                If reader.Item("id_usuario_tecnico").GetType().ToString <> "System.DBNull" Then a_int_id_usuario_tecnico = reader.Item("id_usuario_tecnico") : m_int_id_usuario_tecnico = a_int_id_usuario_tecnico
                If reader.Item("id_sucursal").GetType().ToString <> "System.DBNull" Then a_int_id_sucursal = reader.Item("id_sucursal") : m_int_id_sucursal = a_int_id_sucursal
                If reader.Item("id_estadoTercero").GetType().ToString <> "System.DBNull" Then a_int_id_estadoTercero = reader.Item("id_estadoTercero") : m_int_id_estadoTercero = a_int_id_estadoTercero
                If reader.Item("codigorecursiva").GetType().ToString <> "System.DBNull" Then a_str_codigorecursiva = reader.Item("codigorecursiva") : m_str_codigorecursiva = a_str_codigorecursiva
                ' Every column named in this block must exist in the result of reg_ter_sucursal. A
                ' missing column makes reader.Item throw, and the whole load fails with the class
                ' name and that message rather than skipping the column.
                If reader.Item("cargo").GetType().ToString <> "System.DBNull" Then a_str_cargo = reader.Item("cargo") : m_str_cargo = a_str_cargo

            End If
        Catch ex As Exception
            ' The reader is closed before the new exception is thrown. The Finally block then
            ' finds it closed, and the IsClosed check keeps it from closing it a second time.
            If Not reader Is Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
            End If
            ' Only the message is carried over. The original exception type and stack trace are
            ' not attached to the new exception.
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            ' Runs after success and after failure, releasing the connection held by the reader.
            If Not reader Is Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the changed fields of the branch identified by a_int_id. Pass p_trn to run inside the
    ''' caller's transaction; otherwise the command runs on its own connection.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim l_int_filasAfectadas As Integer
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("upd_ter_sucursal")

        l_dbc_comando.CommandType = CommandType.StoredProcedure

        ' The id and the modifying user are always sent. Everything in between is sent only when
        ' it has changed.
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id)
		' Each field is sent only when its editable value differs from the value captured at load.
		' For example, loading a branch with telefono "555" and changing a_str_telefono to "556"
		' sends just @p_id, @p_telefono and @p_id_usuario_Modifico. Any parameter left out must
		' have a default in upd_ter_sucursal, or SQL Server rejects the call.
		if ( a_bol_active <> m_bol_active ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_active", dbType.Boolean,a_bol_active) 
		' String fields are compared with the Visual Basic <> operator, which treats Nothing and
		' "" as equal. Setting a field that was loaded empty to Nothing therefore counts as no
		' change and is not sent.
		if ( a_str_sucursal <> m_str_sucursal ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_sucursal", dbType.String,a_str_sucursal) 
		if ( a_str_sucursal_codigo <> m_str_sucursal_codigo ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_sucursal_codigo", dbType.String,a_str_sucursal_codigo) 
		if ( a_str_contacto <> m_str_contacto ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_contacto", dbType.String,a_str_contacto) 
		if ( a_str_telefono <> m_str_telefono ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_telefono", dbType.String,a_str_telefono) 
		if ( a_str_Fax <> m_str_Fax ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_Fax", dbType.String,a_str_Fax) 
		if ( a_str_Email <> m_str_Email ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_Email", dbType.String,a_str_Email) 
		if ( a_str_Direccion <> m_str_Direccion ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_Direccion", dbType.String,a_str_Direccion) 
		' Booleans are compared by value. A flag set to True and back to False before saving
		' counts as unchanged and is left out.
		if ( a_bol_paraVenta <> m_bol_paraVenta ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_paraVenta", dbType.Boolean,a_bol_paraVenta) 
		if ( a_bol_paraSoporte <> m_bol_paraSoporte ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_paraSoporte", dbType.Boolean,a_bol_paraSoporte) 
		if ( a_bol_paraAlquiler <> m_bol_paraAlquiler ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_paraAlquiler", dbType.Boolean,a_bol_paraAlquiler) 
		' Integer links are compared by value. Clearing a link by setting it to 0 counts as a
		' change, so the procedure receives 0 for that column rather than a missing parameter.
		if ( a_int_id_tercero <> m_int_id_tercero ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", dbType.Int32,a_int_id_tercero) 
		if ( a_int_id_zona <> m_int_id_zona ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_id_zona", dbType.Int32,a_int_id_zona) 
		if ( a_int_id_usuario_asesor <> m_int_id_usuario_asesor ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_asesor", dbType.Int32,a_int_id_usuario_asesor) 
		if ( a_int_id_usuario_tecnico <> m_int_id_usuario_tecnico ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_tecnico", dbType.Int32,a_int_id_usuario_tecnico) 
		if ( a_int_id_sucursal <> m_int_id_sucursal ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_id_sucursal", dbType.Int32,a_int_id_sucursal) 
		if ( a_int_id_estadoTercero <> m_int_id_estadoTercero ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_id_estadoTercero", dbType.Int32,a_int_id_estadoTercero) 
		if ( a_str_codigorecursiva <> m_str_codigorecursiva ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_codigorecursiva", dbType.String,a_str_codigorecursiva) 
		if ( a_str_cargo <> m_str_cargo ) then  _
            m_db.AddInParameter(l_dbc_comando, "@p_cargo", dbType.String,a_str_cargo) 
        ' Added after the optional parameters. SqlClient passes stored-procedure parameters by
        ' name, so the order of the AddInParameter calls does not matter to the procedure.
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command runs on that transaction's connection. Without one
            ' the library opens and closes its own.
            If Not p_trn Is Nothing Then
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc_comando)
            End If
        Catch ex As Exception
            ' Errors are returned as text and never thrown. An empty string means the call did not
            ' fail. The affected-row count is not checked, so an id that matches no row also
            ' returns an empty string.
            l_str_resultado = ex.Message
        End Try

        ' The m_ snapshot is not refreshed after a successful write, so each call compares against
        ' the values loaded at construction. Load telefono "555", set "556" and call twice:
        ' @p_telefono is sent both times. Setting it back to "555" afterwards sends nothing for
        ' it.
        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Creates the branch from all a_ fields and stores the new id in a_int_id. It returns an empty
    ''' string on success, "No se insertó el registro" when no row comes back, or the error message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Rebuilds the handle that serialization drops, so an object that was serialized and
        ' deserialized can still be inserted.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' Kept outside the Try so the Finally block can reach it. It remains Nothing if
        ' ExecuteReader throws before returning.
        Dim reader As SqlDataReader = Nothing
        Dim l_dtb_Comando As DbCommand

        ' The procedure must hand back the new id as a row, so it runs with ExecuteReader further
        ' down rather than ExecuteNonQuery.
        l_dtb_Comando = m_db.GetSqlStringCommand("ins_ter_sucursal")
        Dim l_str_resultado As String = ""
        ' uid and eid are kept on the instance before the call, so they remain set even if the
        ' insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, m_str_eid)
        ' Every a_ value from here on is sent regardless of the snapshot, including empty strings
        ' and zero ids. a_bol_active and the _aux display texts are not part of the insert.
        m_db.AddInParameter(l_dtb_Comando, "@p_sucursal", DbType.String, a_str_sucursal)
        m_db.AddInParameter(l_dtb_Comando, "@p_sucursal_codigo", DbType.String, a_str_sucursal_codigo)
        m_db.AddInParameter(l_dtb_Comando, "@p_contacto", DbType.String, a_str_contacto)
        m_db.AddInParameter(l_dtb_Comando, "@p_telefono", DbType.String, a_str_telefono)
        m_db.AddInParameter(l_dtb_Comando, "@p_Fax", DbType.String, a_str_Fax)
        m_db.AddInParameter(l_dtb_Comando, "@p_Email", DbType.String, a_str_Email)
        m_db.AddInParameter(l_dtb_Comando, "@p_Direccion", DbType.String, a_str_Direccion)
        m_db.AddInParameter(l_dtb_Comando, "@p_paraVenta", DbType.Boolean, a_bol_paraVenta)
        m_db.AddInParameter(l_dtb_Comando, "@p_paraSoporte", DbType.Boolean, a_bol_paraSoporte)
        m_db.AddInParameter(l_dtb_Comando, "@p_paraAlquiler", DbType.Boolean, a_bol_paraAlquiler)
        m_db.AddInParameter(l_dtb_Comando, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
        m_db.AddInParameter(l_dtb_Comando, "@p_id_zona", DbType.Int32, a_int_id_zona)
        m_db.AddInParameter(l_dtb_Comando, "@p_id_usuario_asesor", DbType.Int32, a_int_id_usuario_asesor)
        m_db.AddInParameter(l_dtb_Comando, "@p_id_usuario_tecnico", DbType.Int32, a_int_id_usuario_tecnico)
        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        m_db.AddInParameter(l_dtb_Comando, "@p_id_estadoTercero", DbType.Int32, a_int_id_estadoTercero)
        m_db.AddInParameter(l_dtb_Comando, "@p_codigorecursiva", DbType.String, a_str_codigorecursiva)
        m_db.AddInParameter(l_dtb_Comando, "@p_cargo", DbType.String, a_str_cargo)
        ' The constructing user is recorded as both creator and last modifier.
        m_db.AddInParameter(l_dtb_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        ' A loaded object reused for an insert records its constructing user in the same way as a
        ' new one.
        m_db.AddInParameter(l_dtb_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                ' Inside a transaction the reader runs on the transaction's connection. Closing it
                ' in the Finally block leaves that connection open for the caller's other
                ' commands.
                reader = m_db.ExecuteReader(l_dtb_Comando, p_trn)
            Else
                ' Without a transaction the reader holds a connection of its own, which the
                ' Finally block releases by closing the reader.
                reader = m_db.ExecuteReader(l_dtb_Comando)
            End If
            ' The procedure must return a row with an id column. Only a_int_id is set here and the
            ' m_ snapshot keeps its defaults. A later f_strActualizar on this object therefore
            ' sends every field that differs from its initial default, not just the fields edited
            ' since the insert.
            If reader.Read Then a_int_id = reader.Item("id") Else l_str_resultado = "No se insertó el registro"
        Catch ex As Exception
            ' On failure a_int_id keeps its previous value, which is 0 for a new object. An id
            ' column that is DBNull fails the Integer conversion and also ends up here, returning
            ' the conversion message.
            l_str_resultado = ex.Message
        Finally
            ' The reader is closed whether the insert succeeded or not. Otherwise the connection
            ' it holds would stay open until collection.
            If Not reader Is Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
            End If
        End Try

        ' Callers detect success by an empty string. Any non-empty text, whether the fixed message
        ' or an exception message, means this call did not set a_int_id.
        Return l_str_resultado
    End Function

    ''' <summary>
    ''' Sets the active flag of the branch in a_int_id, recording m_int_id_usuario_modifico as the
    ''' modifier. It returns an empty string on success, or the class name, method name and error
    ''' message on failure.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim l_int_filasAfectadas As Integer
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        ' act_ter_sucursal receives only the id, the flag and the modifier, so no other field is
        ' written even if it has changed.
        l_dbc_comando = m_db.GetSqlStringCommand("act_ter_sucursal")

        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' Whatever the object holds now is sent: the loaded id, the id set by f_strInsertar, or 0
        ' on an object that was neither loaded nor inserted.
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id)
        ' Active is sent every time, without comparing it to m_bol_active. The snapshot is not
        ' updated afterwards.
        m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command joins it. Otherwise it runs on its own connection.
            If Not p_trn Is Nothing Then
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc_comando)
            End If
        Catch ex As Exception
            ' The message is prefixed with the class and method name. No exception reaches the
            ' caller.
            l_str_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        ' As with f_strActualizar, an empty string means success. A failure text here starts with
        ' the class and method name, so it differs in shape from the plain messages
        ' f_strActualizar returns.
        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Static form of f_strActivar for callers that only hold string values. p_trn is required but
    ''' may be Nothing, in which case the command runs on its own connection.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim l_int_filasAfectadas As Integer
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        ' A fresh Database is created on each call because the method is Shared and has no
        ' instance handle.
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        l_dbc_comando = l_db.GetSqlStringCommand("act_ter_sucursal")

        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try block. A non-numeric or empty p_int_id raises a cast exception
        ' to the caller instead of returning a message.
        l_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" deactivates. "1", "", "false" and any other text all activate.
        l_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        ' The modifier comes from the argument, so no object has to be built for the acting user.
        l_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                ' With p_trn, the Database built above only supplies the command, and the call
                ' runs on the transaction's connection.
                l_int_filasAfectadas = l_db.ExecuteNonQuery(l_dbc_comando, p_trn)

            Else
                l_int_filasAfectadas = l_db.ExecuteNonQuery(l_dbc_comando)

            End If
        Catch ex As Exception
            ' Returned as text like the other writes. Only the conversion at the top of the method
            ' can throw.
            l_str_resultado = " - f_strActivarXID : " + ex.Message
        End Try

        ' Success returns "". A failure returns the method name and message with no class name,
        ' since a Shared method has no instance to ask for it.
        Return l_str_resultado
    End Function

    ''' <summary>
    ''' Static search. Empty filter, order or column strings are left out of the call, so the
    ''' procedure's own defaults apply.
    ''' </summary>
    Public Shared Function f_dttter_sucursales(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand

        ' Built on every call, so each search gets its connection through the library
        ' independently of any instance.
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' An empty eid selects sel_ter_sucursales with no @p_eid. Any other value selects
        ' sel_ter_sucursales_m with the eid.
        If p_str_eid = "" Then
            ' The plain procedure receives no eid at all, and what it returns without one is
            ' decided by the procedure.
            l_dtb_Comando = l_db.GetSqlStringCommand("sel_ter_sucursales")
        Else
            l_dtb_Comando = l_db.GetSqlStringCommand("sel_ter_sucursales_m")
            l_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        ' Filter and order are passed through as text, and the procedure interprets them. A
        ' Nothing filter is omitted like "", because Visual Basic compares Nothing equal to "".
        If p_str_filtro <> "" Then l_db.AddInParameter(l_dtb_Comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then l_db.AddInParameter(l_dtb_Comando, "@p_orden", DbType.String, p_str_orden)

        ' The column list follows the same omit-when-empty rule, unlike f_dtt_sucursaleshijas,
        ' which sends @campos even when it is empty.
        If p_str_campos <> "" Then l_db.AddInParameter(l_dtb_Comando, "@p_campos", DbType.String, p_str_campos)

        Try

            l_dts_datos = l_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            ' Only the first result set is returned, named ter_sucursal like every other listing
            ' in this class.
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            ' The library's exception is replaced by a plain Exception that carries only the
            ' method name and the message.
            Throw New Exception("f_dttter_sucursales : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Static list of branches. An empty eid calls lis_ter_sucursales; otherwise
    ''' lis_ter_sucursales_m is called with the eid.
    ''' </summary>
    Public Shared Function f_dttListater_sucursales(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand

        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' A Nothing eid compares equal to "" here, so it also selects lis_ter_sucursales.
        If p_str_eid = "" Then
            l_dtb_Comando = l_db.GetSqlStringCommand("lis_ter_sucursales")
        Else
            l_dtb_Comando = l_db.GetSqlStringCommand("lis_ter_sucursales_m")
            l_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        Try
            ' No filter, order or column parameters exist for this list, so its rows and columns
            ' are set entirely by the procedure.
            l_dts_datos = l_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            ' The prefix starts with " - " and has no class name, because the method is Shared.
            Throw New Exception(" - f_dttListater_sucursales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the _aux display fields for the linked ids of the branch in a_int_id. It reads them
    ''' from reg_ter_sucursal_aux without changing any id fields.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dts_datos As New DataSet
        Dim l_dtb_comando As DbCommand

        ' Reads by a_int_id, so the object needs the id of a saved branch. On a new object the
        ' procedure is called with 0.
        l_dtb_comando = m_db.GetSqlStringCommand("reg_ter_sucursal_aux")
        l_dtb_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dtb_comando, "@p_id", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_comando)
            ' The display names are filled only when exactly one table with exactly one row comes
            ' back. Otherwise the _aux fields keep their previous values.
            If l_dts_datos.Tables.Count = 1 AndAlso l_dts_datos.Tables(0).Rows.Count = 1 Then
                ' Assigning a DBNull column to a String field throws. A null in any of these
                ' columns therefore ends up in the wrapped exception below.
                a_str_tercero_aux = l_dts_datos.Tables(0).Rows(0).Item("tercero")
                a_str_zona_aux = l_dts_datos.Tables(0).Rows(0).Item("zona")
                a_str_usuario_asesor_aux = l_dts_datos.Tables(0).Rows(0).Item("usuario_asesor")
                a_str_usuario_tecnico_aux = l_dts_datos.Tables(0).Rows(0).Item("usuario_tecnico")
                ' a_str_sucursal_aux receives the sucursal column of this result. a_str_sucursal,
                ' the branch's own name, is not touched.
                a_str_sucursal_aux = l_dts_datos.Tables(0).Rows(0).Item("sucursal")
                a_str_estadoTercero_aux = l_dts_datos.Tables(0).Rows(0).Item("estadoTercero")
            End If
        Catch ex As Exception
            ' The wrapped message carries the class and method names. _aux fields assigned before
            ' the failing column keep their new values, so a failure can leave a partial fill.
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Lists records linked to this branch by a_int_id. The same procedure, sel_esXsucursal, also
    ''' backs f_dtt_eacion_OPORes, f_dtt__correo_creaciones, f_dtt_OR_correo_creaciones,
    ''' f_dtt_cumentoSucursales and f_dtt_rreo_solicitudes. A change to that procedure or its _m
    ''' variant affects all six methods.
    ''' </summary>
    Public Function f_dtt_cumentosPadreAsociares(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        ' An empty eid selects the plain procedure with no @p_eid. Any other value selects the _m
        ' variant and passes the eid. The same rule holds in every listing method below.
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        ' Uses the current a_int_id, so on an object that has not been loaded or inserted this is
        ' 0.
        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            ' ExecuteDataSet opens a connection for the call and closes it afterwards, so, unlike
            ' the reader-based methods, nothing needs closing here.
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            ' Every listing renames its table to ter_sucursal, whatever records it holds. If the
            ' procedure returns no result set, Tables(0) fails and the error is rethrown with this
            ' method's name.
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttcumentosPadreAsociar : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_doc_documento.otesXsucursal, or of its _m variant when an eid is given,
    ''' for the branch in a_int_id. Failures are rethrown with "f_dttdocumento.ot" after the class
    ''' name.
    ''' </summary>
    Public Function f_dtt_documento_otes(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.otesXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.otesXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        ' a_int_id is read at call time, so after f_strInsertar sets a new id the same object
        ' lists that branch.
        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.ot : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_doc_documento.requisicionesXsucursal or its _m variant for this branch.
    ''' The error prefix is f_dttdocumento.requisicion.
    ''' </summary>
    Public Function f_dtt_documento_requisiciones(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        ' A Nothing eid compares equal to "" in Visual Basic, so it also selects the plain
        ' procedure.
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.requisicionesXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.requisicionesXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.requisicion : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_doc_documento.proyecto_sucursalesXsucursal for this branch. Errors carry
    ''' the f_dttdocumento.proyecto_sucursal prefix after the class name.
    ''' </summary>
    Public Function f_dtt_documento_proyecto_sucursales(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.proyecto_sucursalesXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.proyecto_sucursalesXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        ' The branch id is the only value taken from the object. No other a_ field affects the
        ' result.
        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.proyecto_sucursal : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_doc_documento.salidasXsucursal or its _m variant for the branch in
    ''' a_int_id, rethrowing failures with f_dttdocumento.salida.
    ''' </summary>
    Public Function f_dtt_documento_salidas(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.salidasXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.salidasXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            ' Only the first table of the DataSet is returned. Any further result sets the
            ' procedure produces are dropped.
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.salida : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_doc_documento.solicitudesXsucursal for this branch. The error prefix is
    ''' f_dttdocumento.solicitud.
    ''' </summary>
    Public Function f_dtt_documento_solicitudes(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.solicitudesXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.solicitudesXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.solicitud : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_ter_sucursal_listapreciosXsucursal for this branch. The helpers that write
    ''' through ins_ter_sucursal_listaprecio are further down and take the branch id as an argument
    ''' rather than reading a_int_id.
    ''' </summary>
    Public Function f_dtt_sucursal_listaprecios(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_ter_sucursal_listapreciosXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_ter_sucursal_listapreciosXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttsucursal_listaprecio : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_equ_trazabilidadesXsucursal or its _m variant for this branch, with
    ''' f_dtttrazabilidad in the error text.
    ''' </summary>
    Public Function f_dtt_trazabilidades(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dtttrazabilidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_ter_contacto_sucursalesXsucursal for this branch. Failures carry
    ''' f_dttcontacto_sucursal.
    ''' </summary>
    Public Function f_dtt_contacto_sucursales(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_ter_contacto_sucursalesXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_ter_contacto_sucursalesXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttcontacto_sucursal : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_equ_alquileresXsucursal for this branch. f_dtt_detalleAlquileres further
    ''' down uses a different procedure, sel_equ_detalleAlquileresXsucursal.
    ''' </summary>
    Public Function f_dtt_alquileres(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_equ_alquileresXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_equ_alquileresXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttalquiler : " + ex.Message)
        End Try
    End Function
    Public Function f_dtt_eacion_OPORes(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dtteacion_OPOR : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same sel_esXsucursal call again. Only the error text tells it apart, with
    ''' f_dtt_correo_creacion after the class name.
    ''' </summary>
    Public Function f_dtt__correo_creaciones(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dtt_correo_creacion : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same sel_esXsucursal call, with f_dttOR_correo_creacion in the error text.
    ''' </summary>
    Public Function f_dtt_OR_correo_creaciones(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttOR_correo_creacion : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_dis_obrasXsucursal or its _m variant for this branch. The error prefix is
    ''' f_dttobra.
    ''' </summary>
    Public Function f_dtt_obras(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_dis_obrasXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_dis_obrasXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttobra : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same sel_esXsucursal call as the other four methods built on that procedure. Failures name
    ''' f_dttcumentoSucursal.
    ''' </summary>
    Public Function f_dtt_cumentoSucursales(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttcumentoSucursal : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_ter_sucursalesXsucursal for the branch in a_int_id. The Shared
    ''' f_dtt_sucursaleshijas is a separate path that takes the id as an argument and calls
    ''' a_sel_ter_sucursaleshijas.
    ''' </summary>
    Public Function f_dtt_sucursales(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_ter_sucursalesXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_ter_sucursalesXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttsucursal : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_equ_detalleAlquileresXsucursal for this branch. The error prefix is
    ''' f_dttdetalleAlquiler.
    ''' </summary>
    Public Function f_dtt_detalleAlquileres(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_equ_detalleAlquileresXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_equ_detalleAlquileresXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdetalleAlquiler : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_ter_sucursal_usuariosXsucursal for this branch. The
    ''' ins_ter_sucursal_usuario helpers at the end of the class take a branch id and a user id
    ''' explicitly.
    ''' </summary>
    Public Function f_dtt_sucursal_usuarios(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_ter_sucursal_usuariosXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_ter_sucursal_usuariosXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttsucursal_usuario : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The last method built on sel_esXsucursal. Its error text names f_dttrreo_solicitud.
    ''' </summary>
    Public Function f_dtt_rreo_solicitudes(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_esXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttrreo_solicitud : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_gen_bodegasXsucursal or its _m variant for this branch, with f_dttbodega
    ''' in the error text.
    ''' </summary>
    Public Function f_dtt_bodegas(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_gen_bodegasXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_gen_bodegasXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttbodega : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_equ_equiposXsucursal for this branch. Failures carry f_dttequipo.
    ''' </summary>
    Public Function f_dtt_equipos(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_equ_equiposXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_equ_equiposXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttequipo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_cnt_contrato_sucursalesXsucursal for this branch. The error prefix is
    ''' f_dttcontrato_sucursal.
    ''' </summary>
    Public Function f_dtt_contrato_sucursales(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_cnt_contrato_sucursalesXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_cnt_contrato_sucursalesXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttcontrato_sucursal : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_pro_reporteActividadesXsucursal or its _m variant for this branch,
    ''' rethrowing with f_dttreporteActividad.
    ''' </summary>
    Public Function f_dtt_reporteActividades(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_pro_reporteActividadesXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_pro_reporteActividadesXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttreporteActividad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists rows of sel_doc_documento.cotizacionesXsucursal for this branch. The error prefix is
    ''' f_dttdocumento.cotizacion.
    ''' </summary>
    Public Function f_dtt_documento_cotizaciones(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.cotizacionesXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.cotizacionesXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.cotizacion : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_doc_documento.entradasXsucursal or its _m variant, with
    ''' f_dttdocumento.entrada in the error text.
    ''' </summary>
    Public Function f_dtt_documento_entradas(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.entradasXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.entradasXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.entrada : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows of sel_doc_documento.ordenComprasXsucursal for this branch. Failures carry
    ''' f_dttdocumento.ordenCompra.
    ''' </summary>
    Public Function f_dtt_documento_ordenCompras(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dtb_Comando As DbCommand
        If p_str_eid = "" Then
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.ordenComprasXsucursal")
        Else
            l_dtb_Comando = m_db.GetSqlStringCommand("sel_doc_documento.ordenComprasXsucursal_m")
            m_db.AddInParameter(l_dtb_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dtb_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dtb_Comando, "@p_id_sucursal", DbType.Int32, a_int_id)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dtb_Comando)
            l_dts_datos.Tables(0).TableName = "ter_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.ordenCompra : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same procedure and parameters as f_strInsertar_ter_sucursal_aux, so the two behave
    ''' identically.
    ''' </summary>
    Public Function f_strActualizar_ter_sucursal_aux(ByVal p_str_uid As String, ByVal p_str_sucursal As String, ByVal p_str_sucursal_codigo As String, ByVal p_str_sucursal_tercero_tercero As String, ByVal p_str_sucursal_tercero_tercero_codigo As String, ByVal p_str_sucursal_tercero_tercero_nit As String, ByVal p_str_sucursal_tercero_tercero_nombreCorto As String, ByVal p_str_sucursal_zona_zona As String, ByVal p_str_sucursal_zona_zona_codigo As String, ByVal p_str_sucursal_usuario_asesor_usuario As String, ByVal p_str_sucursal_usuario_asesor_usuario_codigo As String, ByVal p_str_sucursal_usuario_tecnico_usuario As String, ByVal p_str_sucursal_usuario_tecnico_usuario_codigo As String, ByVal p_str_sucursal_listaPrecio_listaPrecio As String, ByVal p_str_sucursal_listaPrecio_listaPrecio_codigo As String, ByVal p_str_sucursal_estadoTercero_estadoTercero As String, ByVal p_str_sucursal_estadoTercero_estadoTercero_codigo As String) As String
        Dim l_dts_datos As New DataSet
        Dim l_str_results As String = ""
        Dim l_dbc_comando As DbCommand

        ' Both this method and f_strInsertar_ter_sucursal_aux call ins_ter_sucursal_aux with
        ' p_str_uid as the first parameter. Any difference between inserting and updating is
        ' decided by the procedure.
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_sucursal_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        ' None of the aux or link helpers take a transaction. Each runs on a connection of its own
        ' through m_db, so its write is not part of a transaction the caller holds for
        ' f_strInsertar or f_strActualizar.
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal", DbType.String, p_str_sucursal)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_codigo", DbType.String, p_str_sucursal_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_tercero_tercero", DbType.String, p_str_sucursal_tercero_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_tercero_tercero_codigo", DbType.String, p_str_sucursal_tercero_tercero_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_tercero_tercero_nit", DbType.String, p_str_sucursal_tercero_tercero_nit)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_tercero_tercero_nombreCorto", DbType.String, p_str_sucursal_tercero_tercero_nombreCorto)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_zona_zona", DbType.String, p_str_sucursal_zona_zona)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_zona_zona_codigo", DbType.String, p_str_sucursal_zona_zona_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_asesor_usuario", DbType.String, p_str_sucursal_usuario_asesor_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_asesor_usuario_codigo", DbType.String, p_str_sucursal_usuario_asesor_usuario_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_tecnico_usuario", DbType.String, p_str_sucursal_usuario_tecnico_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_tecnico_usuario_codigo", DbType.String, p_str_sucursal_usuario_tecnico_usuario_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_listaPrecio_listaPrecio", DbType.String, p_str_sucursal_listaPrecio_listaPrecio)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_listaPrecio_listaPrecio_codigo", DbType.String, p_str_sucursal_listaPrecio_listaPrecio_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_estadoTercero_estadoTercero", DbType.String, p_str_sucursal_estadoTercero_estadoTercero)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_estadoTercero_estadoTercero_codigo", DbType.String, p_str_sucursal_estadoTercero_estadoTercero_codigo)

        Try
            ' ExecuteDataSet collects every result set the procedure returns, which is what lets
            ' the next line pick the last one.
            l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
            ' The result is v_count from the first row of the last result set, converted to
            ' String. On any failure, including a last table with no rows, the exception message
            ' is returned instead. Callers tell the two apart only by content.
            l_str_results = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dts_datos.Dispose()
        Catch ex As Exception
            ' A procedure that returns no result set makes Tables.Count - 1 equal -1. That index
            ' throws, so the caller receives the exception text instead of a count.
            l_str_results = ex.Message
        End Try

        Return l_str_results
    End Function
    ''' <summary>
    ''' Sends the display texts of a branch row identified by p_str_uid to ins_ter_sucursal_aux.
    ''' Empty strings are sent as values, not omitted.
    ''' </summary>
    Public Function f_strInsertar_ter_sucursal_aux(ByVal p_str_uid As String, ByVal p_str_sucursal As String, ByVal p_str_sucursal_codigo As String, ByVal p_str_sucursal_tercero_tercero As String, ByVal p_str_sucursal_tercero_tercero_codigo As String, ByVal p_str_sucursal_tercero_tercero_nit As String, ByVal p_str_sucursal_tercero_tercero_nombreCorto As String, ByVal p_str_sucursal_zona_zona As String, ByVal p_str_sucursal_zona_zona_codigo As String, ByVal p_str_sucursal_usuario_asesor_usuario As String, ByVal p_str_sucursal_usuario_asesor_usuario_codigo As String, ByVal p_str_sucursal_usuario_tecnico_usuario As String, ByVal p_str_sucursal_usuario_tecnico_usuario_codigo As String, ByVal p_str_sucursal_listaPrecio_listaPrecio As String, ByVal p_str_sucursal_listaPrecio_listaPrecio_codigo As String, ByVal p_str_sucursal_estadoTercero_estadoTercero As String, ByVal p_str_sucursal_estadoTercero_estadoTercero_codigo As String) As String
        Dim l_dts_datos As New DataSet
        Dim l_str_results As String = ""
        Dim l_dbc_comando As DbCommand

        ' Seventeen text parameters follow, all typed DbType.String, each taken straight from the
        ' argument of the same name.
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_sucursal_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal", DbType.String, p_str_sucursal)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_codigo", DbType.String, p_str_sucursal_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_tercero_tercero", DbType.String, p_str_sucursal_tercero_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_tercero_tercero_codigo", DbType.String, p_str_sucursal_tercero_tercero_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_tercero_tercero_nit", DbType.String, p_str_sucursal_tercero_tercero_nit)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_tercero_tercero_nombreCorto", DbType.String, p_str_sucursal_tercero_tercero_nombreCorto)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_zona_zona", DbType.String, p_str_sucursal_zona_zona)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_zona_zona_codigo", DbType.String, p_str_sucursal_zona_zona_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_asesor_usuario", DbType.String, p_str_sucursal_usuario_asesor_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_asesor_usuario_codigo", DbType.String, p_str_sucursal_usuario_asesor_usuario_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_tecnico_usuario", DbType.String, p_str_sucursal_usuario_tecnico_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_tecnico_usuario_codigo", DbType.String, p_str_sucursal_usuario_tecnico_usuario_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_listaPrecio_listaPrecio", DbType.String, p_str_sucursal_listaPrecio_listaPrecio)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_listaPrecio_listaPrecio_codigo", DbType.String, p_str_sucursal_listaPrecio_listaPrecio_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_estadoTercero_estadoTercero", DbType.String, p_str_sucursal_estadoTercero_estadoTercero)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_estadoTercero_estadoTercero_codigo", DbType.String, p_str_sucursal_estadoTercero_estadoTercero_codigo)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
            ' Example: with two result sets whose last holds one row with v_count 1, the index is
            ' 2 - 1 = 1 and the method returns "1".
            l_str_results = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dts_datos.Dispose()
        Catch ex As Exception
            ' A DBNull v_count cannot become a String, so it also ends here and returns the
            ' conversion message.
            l_str_results = ex.Message
        End Try

        Return l_str_results
    End Function
    ''' <summary>
    ''' Despite the name, this calls ins_ter_sucursal_listaprecio with the same parameters as
    ''' f_strInsertar_ter_sucursal_listaprecio, so the two behave identically.
    ''' </summary>
    Public Function f_strActualizar_ter_sucursal_listaprecio(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_sucursal_listaprecio As String, ByVal p_int_id_sucursal As Integer, ByVal p_int_id_listaprecio As Integer) As String
        Dim l_dts_datos As New DataSet
        Dim l_str_results As String = ""
        Dim l_dbc_comando As DbCommand

        ' The nine parameters map one to one onto the arguments. Neither a_int_id nor
        ' m_int_id_usuario_modifico is used, so the caller supplies the branch id and both user
        ' ids.
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_sucursal_listaprecio")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        ' Modifier and creator are independent arguments here, unlike f_strInsertar, which records
        ' the constructing user for both.
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_dbc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_listaprecio", DbType.String, p_str_sucursal_listaprecio)
        m_db.AddInParameter(l_dbc_comando, "@p_id_sucursal", DbType.Int32, p_int_id_sucursal)
        m_db.AddInParameter(l_dbc_comando, "@p_id_listaprecio", DbType.Int32, p_int_id_listaprecio)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
            ' Only the first row of the last table is read. Any further rows in it are ignored.
            l_str_results = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dts_datos.Dispose()
        Catch ex As Exception
            l_str_results = ex.Message
        End Try

        Return l_str_results
    End Function
    ''' <summary>
    ''' Every argument is passed through as given, including the creation date as text. Any
    ''' conversion of that date is left to the procedure.
    ''' </summary>
    Public Function f_strInsertar_ter_sucursal_listaprecio(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_sucursal_listaprecio As String, ByVal p_int_id_sucursal As Integer, ByVal p_int_id_listaprecio As Integer) As String
        Dim l_dts_datos As New DataSet
        Dim l_str_results As String = ""
        Dim l_dbc_comando As DbCommand

        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_sucursal_listaprecio")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        ' p_int_id is passed to the procedure as given, even though the procedure is the ins_ one.
        ' Its meaning is decided on the database side.
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_dbc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_listaprecio", DbType.String, p_str_sucursal_listaprecio)
        m_db.AddInParameter(l_dbc_comando, "@p_id_sucursal", DbType.Int32, p_int_id_sucursal)
        m_db.AddInParameter(l_dbc_comando, "@p_id_listaprecio", DbType.Int32, p_int_id_listaprecio)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
            ' Returns v_count as text, or the exception message on failure, so callers tell the
            ' two apart by content.
            l_str_results = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dts_datos.Dispose()
        Catch ex As Exception
            l_str_results = ex.Message
        End Try

        Return l_str_results
    End Function
    ''' <summary>
    ''' Calls ins_ter_sucursal_usuario exactly as f_strInsertar_ter_sucursal_usuario does, so the
    ''' two behave identically.
    ''' </summary>
    Public Function f_strActualizar_ter_sucursal_usuario(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_sucursal_usuario As String, ByVal p_int_id_sucursal As Integer, ByVal p_int_id_usuario As Integer) As String
        Dim l_dts_datos As New DataSet
        Dim l_str_results As String = ""
        Dim l_dbc_comando As DbCommand

        ' Same shape as the list-price pair, with @p_sucursal_usuario and @p_id_usuario in place
        ' of the list-price name and id.
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_sucursal_usuario")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_dbc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario", DbType.String, p_str_sucursal_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_id_sucursal", DbType.Int32, p_int_id_sucursal)
        ' @p_id_usuario is the linked user. It is separate from @p_id_usuario_modifico and
        ' @p_id_usuario_creo, which are passed alongside it.
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario", DbType.Int32, p_int_id_usuario)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
            ' The result is read from the last result set, as in the other helpers. A procedure
            ' that ends with an empty table makes Rows(0) throw, and the message is returned.
            l_str_results = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dts_datos.Dispose()
        Catch ex As Exception
            l_str_results = ex.Message
        End Try

        Return l_str_results
    End Function
    ''' <summary>
    ''' Links a user to a branch through ins_ter_sucursal_usuario. The result follows the v_count or
    ''' error-message rule used by the other helpers.
    ''' </summary>
    Public Function f_strInsertar_ter_sucursal_usuario(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_sucursal_usuario As String, ByVal p_int_id_sucursal As Integer, ByVal p_int_id_usuario As Integer) As String
        Dim l_dts_datos As New DataSet
        Dim l_str_results As String = ""
        Dim l_dbc_comando As DbCommand

        ' Uses the instance handle m_db even though no instance field is read, so a constructed
        ' object is still needed to call it.
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_sucursal_usuario")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_dbc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario", DbType.String, p_str_sucursal_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_id_sucursal", DbType.Int32, p_int_id_sucursal)
        ' The branch id comes from p_int_id_sucursal, not from a_int_id, so one object can link
        ' users to any branch.
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario", DbType.Int32, p_int_id_usuario)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
            ' Disposes the DataSet only after v_count has been read into the result string.
            l_str_results = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dts_datos.Dispose()
        Catch ex As Exception
            l_str_results = ex.Message
        End Try

        Return l_str_results
    End Function
    ''' <summary>
    ''' Calls ins_ter_sucursal_usuario_aux exactly as f_strInsertar_ter_sucursal_usuario_aux does,
    ''' so the two behave identically.
    ''' </summary>
    Public Function f_strActualizar_ter_sucursal_usuario_aux(ByVal p_str_uid As String, ByVal p_str_sucursal_usuario_sucursal_sucursal As String, ByVal p_str_sucursal_usuario_sucursal_sucursal_codigo As String, ByVal p_str_sucursal_usuario_usuario_usuario As String, ByVal p_str_sucursal_usuario_usuario_usuario_codigo As String) As String
        Dim l_dts_datos As New DataSet
        Dim l_str_results As String = ""
        Dim l_dbc_comando As DbCommand

        ' Five text parameters: the uid, plus a name and a code for the branch and for the user.
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_sucursal_usuario_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_sucursal_sucursal", DbType.String, p_str_sucursal_usuario_sucursal_sucursal)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_sucursal_sucursal_codigo", DbType.String, p_str_sucursal_usuario_sucursal_sucursal_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_usuario_usuario", DbType.String, p_str_sucursal_usuario_usuario_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_usuario_usuario_codigo", DbType.String, p_str_sucursal_usuario_usuario_usuario_codigo)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
            ' Same last-table, first-row read of v_count as the other helpers.
            l_str_results = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dts_datos.Dispose()
        Catch ex As Exception
            l_str_results = ex.Message
        End Try

        Return l_str_results
    End Function
    ''' <summary>
    ''' Sends branch and user display texts for the row identified by p_str_uid. The result follows
    ''' the same v_count or error-message rule.
    ''' </summary>
    Public Function f_strInsertar_ter_sucursal_usuario_aux(ByVal p_str_uid As String, ByVal p_str_sucursal_usuario_sucursal_sucursal As String, ByVal p_str_sucursal_usuario_sucursal_sucursal_codigo As String, ByVal p_str_sucursal_usuario_usuario_usuario As String, ByVal p_str_sucursal_usuario_usuario_usuario_codigo As String) As String
        Dim l_dts_datos As New DataSet
        Dim l_str_results As String = ""
        Dim l_dbc_comando As DbCommand

        ' This call and f_strActualizar_ter_sucursal_usuario_aux send identical parameters to
        ' ins_ter_sucursal_usuario_aux.
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_sucursal_usuario_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        ' p_str_uid is sent as given, with no check against the uid of this object.
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_sucursal_sucursal", DbType.String, p_str_sucursal_usuario_sucursal_sucursal)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_sucursal_sucursal_codigo", DbType.String, p_str_sucursal_usuario_sucursal_sucursal_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_usuario_usuario", DbType.String, p_str_sucursal_usuario_usuario_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_sucursal_usuario_usuario_usuario_codigo", DbType.String, p_str_sucursal_usuario_usuario_usuario_codigo)

        Try
            l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
            ' The text returned is whatever v_count converts to. A numeric 0 becomes "0", which
            ' callers must not mistake for the empty success string used by f_strInsertar.
            l_str_results = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dts_datos.Dispose()
        Catch ex As Exception
            l_str_results = ex.Message
        End Try

        ' Returns either the v_count text or an exception message. No exception leaves this
        ' method.
        Return l_str_results
    End Function
End Class
End Namespace
