' Reads and writes one cat_tarifa record and its listings through stored procedures on an
' Enterprise Library Database, which is built from the connection string that capadatos.conexion
' supplies. Callers edit the public a_ fields. The private m_ fields keep the values as first
' loaded, so f_strActualizar can send only the columns that changed. An instance gets its Database
' in a constructor and reuses it. The Shared listing and activation functions each build their
' own. Write methods report failure by returning the exception message, with an empty string
' meaning success, while the loading and listing methods throw a new Exception that carries only
' the original message.
#Region "Imports"
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

#End Region
#Region "capadatos"
Namespace capadatos.samm_datos
''' <summary>
''' The object can be serialized, but m_db is NonSerialized and so is Nothing after deserialization.
''' Only f_strInsertar rebuilds it; every other instance method needs m_db set by a constructor.
''' </summary>
<Serializable()> _
Public Class cat_tarifa
#Region "Declaraciones"
    ''' <summary>
    ''' Working values that callers read and edit. a_int_id is the key that the update, activation,
    ''' auxiliary and range methods send, and it is set either by the loading constructor or by a
    ''' successful f_strInsertar.
    ''' </summary>
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Defaults to True. f_strInsertar never sends it, f_strActualizar sends it only when it
    ''' differs from m_bol_active, and f_strActivar always sends it.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_tarifa As String = ""
    Public a_str_tarifa_codigo As String = ""
    Public a_bol_incluyeRepuestos As Boolean = False
    Public a_bol_externo As Boolean = False
    Public a_bol_taller As Boolean = False
    ''' <summary>
    ''' Precio and minimo are Doubles, and f_strActualizar compares them with exact inequality
    ''' against their loaded copies.
    ''' </summary>
    Public a_dbl_precio As Double = 0
    Public a_bol_valorPorUnidad As Boolean = False
    Public a_dbl_minimo As Double = 0
    Public a_int_estrategia As Integer = 0
    Public a_int_prioridad As Integer = 0
    Public a_int_id_marca As Integer = 0
    ''' <summary>
    ''' The _aux strings are filled only by f_str_enlazarAuxiliares and are never sent by insert or
    ''' update.
    ''' </summary>
    Public a_str_marca_aux As String = ""
    Public a_int_id_cargo As Integer = 0
    Public a_str_cargo_aux As String = ""
    Public a_int_id_tipoServicio As Integer = 0
    Public a_str_tipoServicio_aux As String = ""
    Public a_int_id_familia As Integer = 0
    Public a_str_familia_aux As String = ""
    Public a_int_id_atributo As Integer = 0
    Public a_str_atributo_aux As String = ""
    Public a_int_id_zona As Integer = 0
    Public a_str_zona_aux As String = ""
    Public a_int_id_catalogo_equipo As Integer = 0
    Public a_str_catalogo_equipo_aux As String = ""

    ''' <summary>
    ''' Snapshot of the values as loaded by the id constructor, which assigns each one together with
    ''' its a_ twin. Nothing else writes these, so after a successful f_strActualizar or
    ''' f_strInsertar they still hold the old values, and a later update sends the same differences
    ''' again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_tarifa As String = ""
    Private m_str_tarifa_codigo As String = ""
    Private m_bol_incluyeRepuestos As Boolean = False
    Private m_bol_externo As Boolean = False
    Private m_bol_taller As Boolean = False
    Private m_dbl_precio As Double = 0
    Private m_bol_valorPorUnidad As Boolean = False
    Private m_dbl_minimo As Double = 0
    Private m_int_estrategia As Integer = 0
    Private m_int_prioridad As Integer = 0
    Private m_int_id_marca As Integer = 0
    Private m_str_marca_aux As String = ""
    Private m_int_id_cargo As Integer = 0
    Private m_str_cargo_aux As String = ""
    Private m_int_id_tipoServicio As Integer = 0
    Private m_str_tipoServicio_aux As String = ""
    Private m_int_id_familia As Integer = 0
    Private m_str_familia_aux As String = ""
    Private m_int_id_atributo As Integer = 0
    Private m_str_atributo_aux As String = ""
    Private m_int_id_zona As Integer = 0
    Private m_str_zona_aux As String = ""
    Private m_int_id_catalogo_equipo As Integer = 0
    Private m_str_catalogo_equipo_aux As String = ""
    ''' <summary>
    ''' uid and eid come from the loaded row or from the arguments of f_strInsertar. They are
    ''' readable only through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Passed on every write as the modifying user, and by f_strInsertar also as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Database shared by all instance methods.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
#End Region
#Region "Propiedades"
    ''' <summary>
    ''' Read-only access to the private identifiers and the user id, which have no public fields.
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

#Region "Métodos"
    ''' <summary>
    ''' Builds an empty record for a new insert. No row is read, so every field keeps its default
    ''' until the caller sets the a_ fields and calls f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        Dim objConexion As capadatos.conexion = New capadatos.conexion
        m_db = objConexion.CrearBaseDatos(objConexion.f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the record with id p_id through reg_cat_tarifa. When no row comes back, nothing is
    ''' raised and every field keeps its default, including a_int_id = 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        Dim objConexion As capadatos.conexion = New capadatos.conexion
        m_db = objConexion.CrearBaseDatos(objConexion.f_str_cadenaConexion)
        Dim objDataReader As SqlClient.SqlDataReader = Nothing 'DataReader que guarda la condición del proceso
        ' GetSqlStringCommand takes the procedure name as text, and the CommandType set next makes
        ' it run as a stored procedure.
        Dim objCommand As Common.DbCommand = m_db.GetSqlStringCommand("reg_cat_tarifa")
        objCommand.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(objCommand, "@p_id", DbType.Int32, p_id)
        Try
            objDataReader = m_db.ExecuteReader(objCommand)
            ' Only the first row is read; any further rows are ignored.
            If objDataReader.Read() Then
                ' Each column is checked against DBNull by its type name. A null column leaves
                ' both the a_ and m_ fields at their defaults, so the two stay equal and
                ' f_strActualizar will not send that column unless the caller changes it.
                If objDataReader("id").GetType().ToString() <> "System.DBNull" Then a_int_id = CType(objDataReader("id"), Integer) : Me.m_int_id = a_int_id
                ' uid and eid have no a_ twin and are stored only privately.
                If objDataReader("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CType(objDataReader("uid"), String)
                If objDataReader("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CType(objDataReader("eid"), String)
                If objDataReader("active").GetType().ToString() <> "System.DBNull" Then a_bol_active = CType(objDataReader("active"), Boolean) : Me.m_bol_active = a_bol_active
                If objDataReader("tarifa").GetType().ToString() <> "System.DBNull" Then a_str_tarifa = CType(objDataReader("tarifa"), String) : Me.m_str_tarifa = a_str_tarifa
                If objDataReader("tarifa_codigo").GetType().ToString() <> "System.DBNull" Then a_str_tarifa_codigo = CType(objDataReader("tarifa_codigo"), String) : Me.m_str_tarifa_codigo = a_str_tarifa_codigo
                If objDataReader("incluyeRepuestos").GetType().ToString() <> "System.DBNull" Then a_bol_incluyeRepuestos = CType(objDataReader("incluyeRepuestos"), Boolean) : Me.m_bol_incluyeRepuestos = a_bol_incluyeRepuestos
                If objDataReader("externo").GetType().ToString() <> "System.DBNull" Then a_bol_externo = CType(objDataReader("externo"), Boolean) : Me.m_bol_externo = a_bol_externo
                If objDataReader("taller").GetType().ToString() <> "System.DBNull" Then a_bol_taller = CType(objDataReader("taller"), Boolean) : Me.m_bol_taller = a_bol_taller
                If objDataReader("precio").GetType().ToString() <> "System.DBNull" Then a_dbl_precio = CType(objDataReader("precio"), Double) : Me.m_dbl_precio = a_dbl_precio
                If objDataReader("valorPorUnidad").GetType().ToString() <> "System.DBNull" Then a_bol_valorPorUnidad = CType(objDataReader("valorPorUnidad"), Boolean) : Me.m_bol_valorPorUnidad = a_bol_valorPorUnidad
                If objDataReader("minimo").GetType().ToString() <> "System.DBNull" Then a_dbl_minimo = CType(objDataReader("minimo"), Double) : Me.m_dbl_minimo = a_dbl_minimo
                If objDataReader("estrategia").GetType().ToString() <> "System.DBNull" Then a_int_estrategia = CType(objDataReader("estrategia"), Integer) : Me.m_int_estrategia = a_int_estrategia
                If objDataReader("prioridad").GetType().ToString() <> "System.DBNull" Then a_int_prioridad = CType(objDataReader("prioridad"), Integer) : Me.m_int_prioridad = a_int_prioridad
                If objDataReader("id_marca").GetType().ToString() <> "System.DBNull" Then a_int_id_marca = CType(objDataReader("id_marca"), Integer) : Me.m_int_id_marca = a_int_id_marca
                If objDataReader("id_cargo").GetType().ToString() <> "System.DBNull" Then a_int_id_cargo = CType(objDataReader("id_cargo"), Integer) : Me.m_int_id_cargo = a_int_id_cargo
                If objDataReader("id_tipoServicio").GetType().ToString() <> "System.DBNull" Then a_int_id_tipoServicio = CType(objDataReader("id_tipoServicio"), Integer) : Me.m_int_id_tipoServicio = a_int_id_tipoServicio
                If objDataReader("id_familia").GetType().ToString() <> "System.DBNull" Then a_int_id_familia = CType(objDataReader("id_familia"), Integer) : Me.m_int_id_familia = a_int_id_familia
                If objDataReader("id_atributo").GetType().ToString() <> "System.DBNull" Then a_int_id_atributo = CType(objDataReader("id_atributo"), Integer) : Me.m_int_id_atributo = a_int_id_atributo
                If objDataReader("id_zona").GetType().ToString() <> "System.DBNull" Then a_int_id_zona = CType(objDataReader("id_zona"), Integer) : Me.m_int_id_zona = a_int_id_zona
                ' This column is read under the name id_catalogo.equipo, dot included. The name
                ' must match the result set exactly, or the lookup throws and the load fails.
                If objDataReader("id_catalogo.equipo").GetType().ToString() <> "System.DBNull" Then a_int_id_catalogo_equipo = CType(objDataReader("id_catalogo.equipo"), Integer) : Me.m_int_id_catalogo_equipo = a_int_id_catalogo_equipo
            End If

        Catch excepcion As Exception
            ' The reader is closed here before rethrowing, and the Finally block closes it again
            ' only if it is still open, so a failed load never leaves the connection held by the
            ' reader.
            If Not objDataReader Is Nothing Then
                If Not objDataReader.IsClosed Then objDataReader.Close()
            End If
            ' The original exception is replaced, keeping only its message. A failed load of this
            ' class surfaces as "cat_tarifa- New   : " followed by that message.
            Throw New Exception(Me.GetType.Name + "- New   : " + excepcion.Message)
        Finally
            If Not objDataReader Is Nothing Then
                If Not objDataReader.IsClosed Then objDataReader.Close()
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim objCommand As Common.DbCommand
        Dim int_resultado As Integer
        Dim str_resultado As String = ""
        objCommand = m_db.GetSqlStringCommand("upd_cat_tarifa")
        objCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(objCommand, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(objCommand, "@p_active", DbType.Boolean, a_bol_active)
        If Not a_str_tarifa = m_str_tarifa Then m_db.AddInParameter(objCommand, "@p_tarifa", DbType.String, a_str_tarifa)
        If Not a_str_tarifa_codigo = m_str_tarifa_codigo Then m_db.AddInParameter(objCommand, "@p_tarifa_codigo", DbType.String, a_str_tarifa_codigo)
        If a_bol_incluyeRepuestos <> m_bol_incluyeRepuestos Then m_db.AddInParameter(objCommand, "@p_incluyeRepuestos", DbType.Boolean, a_bol_incluyeRepuestos)
        If a_bol_externo <> m_bol_externo Then m_db.AddInParameter(objCommand, "@p_externo", DbType.Boolean, a_bol_externo)
        If a_bol_taller <> m_bol_taller Then m_db.AddInParameter(objCommand, "@p_taller", DbType.Boolean, a_bol_taller)
        If a_dbl_precio <> m_dbl_precio Then m_db.AddInParameter(objCommand, "@p_precio", DbType.Double, a_dbl_precio)
        If a_bol_valorPorUnidad <> m_bol_valorPorUnidad Then m_db.AddInParameter(objCommand, "@p_valorPorUnidad", DbType.Boolean, a_bol_valorPorUnidad)
        If a_dbl_minimo <> m_dbl_minimo Then m_db.AddInParameter(objCommand, "@p_minimo", DbType.Double, a_dbl_minimo)
        If a_int_estrategia <> m_int_estrategia Then m_db.AddInParameter(objCommand, "@p_estrategia", DbType.Int32, a_int_estrategia)
        If a_int_prioridad <> m_int_prioridad Then m_db.AddInParameter(objCommand, "@p_prioridad", DbType.Int32, a_int_prioridad)
        If a_int_id_marca <> m_int_id_marca Then m_db.AddInParameter(objCommand, "@p_id_marca", DbType.Int32, a_int_id_marca)
        If a_int_id_cargo <> m_int_id_cargo Then m_db.AddInParameter(objCommand, "@p_id_cargo", DbType.Int32, a_int_id_cargo)
        If a_int_id_tipoServicio <> m_int_id_tipoServicio Then m_db.AddInParameter(objCommand, "@p_id_tipoServicio", DbType.Int32, a_int_id_tipoServicio)
        If a_int_id_familia <> m_int_id_familia Then m_db.AddInParameter(objCommand, "@p_id_familia", DbType.Int32, a_int_id_familia)
        If a_int_id_atributo <> m_int_id_atributo Then m_db.AddInParameter(objCommand, "@p_id_atributo", DbType.Int32, a_int_id_atributo)
        If a_int_id_zona <> m_int_id_zona Then m_db.AddInParameter(objCommand, "@p_id_zona", DbType.Int32, a_int_id_zona)
        If a_int_id_catalogo_equipo <> m_int_id_catalogo_equipo Then m_db.AddInParameter(objCommand, "@p_id_catalogo_equipo", DbType.Int32, a_int_id_catalogo_equipo)
        m_db.AddInParameter(objCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction, the command runs inside the caller's transaction and the caller
            ' decides whether to commit or roll back. Without one, it runs on its own connection.
            If Not p_trn Is Nothing Then
                int_resultado = m_db.ExecuteNonQuery(objCommand, p_trn)
            Else
                int_resultado = m_db.ExecuteNonQuery(objCommand)
            End If
        Catch excepcion As Exception
            ' Only the bare exception message is returned, with no method prefix. Any non-empty
            ' result means the update failed.
            str_resultado = excepcion.Message
        End Try

        f_strActualizar = str_resultado

    End Function
    ''' <summary>
    ''' Creates a new record through ins_cat_tarifa, sending every a_ value regardless of the m_
    ''' snapshot, except active, and returns the new id in a_int_id. The result is an empty string
    ''' on success, "No se insertó el registro" when the procedure returns no row, or the exception
    ''' message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        ' Rebuilds the Database when the object arrived by deserialization without one.
        If m_db Is Nothing Then
            Dim objConexion As capadatos.conexion = New capadatos.conexion
            m_db = objConexion.CrearBaseDatos(objConexion.f_str_cadenaConexion)
        End If
        Dim objDataReader As SqlClient.SqlDataReader = Nothing 'DataReader que guarda la condición del proceso
        Dim objCommand As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_tarifa")
        Dim str_resultado As String = ""
        ' uid and eid are kept on the object before the call, so they stay set even if the insert
        ' fails.
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid
        objCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(objCommand, "@p_uid", DbType.String, Me.m_str_uid)
        m_db.AddInParameter(objCommand, "@p_eid", DbType.String, Me.m_str_eid)
        m_db.AddInParameter(objCommand, "@p_tarifa", DbType.String, a_str_tarifa)
        m_db.AddInParameter(objCommand, "@p_tarifa_codigo", DbType.String, a_str_tarifa_codigo)
        m_db.AddInParameter(objCommand, "@p_incluyeRepuestos", DbType.Boolean, a_bol_incluyeRepuestos)
        m_db.AddInParameter(objCommand, "@p_externo", DbType.Boolean, a_bol_externo)
        m_db.AddInParameter(objCommand, "@p_taller", DbType.Boolean, a_bol_taller)
        m_db.AddInParameter(objCommand, "@p_precio", DbType.Double, a_dbl_precio)
        m_db.AddInParameter(objCommand, "@p_valorPorUnidad", DbType.Boolean, a_bol_valorPorUnidad)
        m_db.AddInParameter(objCommand, "@p_minimo", DbType.Double, a_dbl_minimo)
        m_db.AddInParameter(objCommand, "@p_estrategia", DbType.Int32, a_int_estrategia)
        m_db.AddInParameter(objCommand, "@p_prioridad", DbType.Int32, a_int_prioridad)
        m_db.AddInParameter(objCommand, "@p_id_marca", DbType.Int32, a_int_id_marca)
        m_db.AddInParameter(objCommand, "@p_id_cargo", DbType.Int32, a_int_id_cargo)
        m_db.AddInParameter(objCommand, "@p_id_tipoServicio", DbType.Int32, a_int_id_tipoServicio)
        m_db.AddInParameter(objCommand, "@p_id_familia", DbType.Int32, a_int_id_familia)
        m_db.AddInParameter(objCommand, "@p_id_atributo", DbType.Int32, a_int_id_atributo)
        m_db.AddInParameter(objCommand, "@p_id_zona", DbType.Int32, a_int_id_zona)
        m_db.AddInParameter(objCommand, "@p_id_catalogo_equipo", DbType.Int32, a_int_id_catalogo_equipo)
        ' The same stored user id is sent as both creator and modifier.
        m_db.AddInParameter(objCommand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(objCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                objDataReader = m_db.ExecuteReader(objCommand, p_trn)
            Else
                objDataReader = m_db.ExecuteReader(objCommand)
            End If
            ' The new id is read from column id of the first returned row. A DBNull id fails the
            ' implicit Integer conversion and is returned as an exception message.
            If objDataReader.Read Then
                a_int_id = objDataReader("id")
            Else
                str_resultado = "No se insertó el registro"
            End If
        Catch excepcion As Exception
            str_resultado = excepcion.Message
        Finally
            ' The reader is closed whether the insert succeeded or not. Nothing else here closes
            ' it.
            If Not objDataReader Is Nothing Then
                If Not objDataReader.IsClosed Then objDataReader.Close()
            End If
        End Try
        f_strInsertar = str_resultado
    End Function
    ''' <summary>
    ''' Sends the current a_bol_active for a_int_id to act_cat_tarifa, so the caller sets
    ''' a_bol_active first. Errors come back prefixed with the class name and f_strActivar.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim objCommand As Common.DbCommand
        Dim int_resultado As Integer
        Dim str_resultado As String = ""
        objCommand = m_db.GetSqlStringCommand("act_cat_tarifa")
        objCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(objCommand, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(objCommand, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(objCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                int_resultado = m_db.ExecuteNonQuery(objCommand, p_trn)
            Else
                int_resultado = m_db.ExecuteNonQuery(objCommand)
            End If

        Catch excepcion As Exception
            str_resultado = Me.GetType.Name + " - f_strActivar : " + excepcion.Message
        End Try

        f_strActivar = str_resultado
    End Function
    ''' <summary>
    ''' Shared form of activation for callers holding only an id and a flag as strings. It builds
    ''' its own Database, and p_trn may be Nothing to run without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, _
                                           ByVal p_bol_active As String, _
                                           ByVal p_int_idUsuario As Integer, _
                                           ByVal p_trn As Common.DbTransaction) As String

        Dim objCommand As Common.DbCommand
        Dim int_resultado As Integer
        Dim str_resultado As String = ""
        Dim m_db As Database
        Dim objConexion As capadatos.conexion = New capadatos.conexion
        m_db = objConexion.CrearBaseDatos(objConexion.f_str_cadenaConexion)
        objCommand = m_db.GetSqlStringCommand("act_cat_tarifa")
        objCommand.CommandType = CommandType.StoredProcedure
        ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of being
        ' returned as a message.
        m_db.AddInParameter(objCommand, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" deactivates. Any other value, such as "1", "false" or an empty
        ' string, sends True.
        m_db.AddInParameter(objCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(objCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                int_resultado = m_db.ExecuteNonQuery(objCommand, p_trn)
            Else
                int_resultado = m_db.ExecuteNonQuery(objCommand)
            End If
        Catch excepcion As Exception
            ' The message carries the method name but not the class name, unlike the instance
            ' f_strActivar.
            str_resultado = " - f_strActivarXID : " + excepcion.Message
        End Try

        f_strActivarXID = str_resultado
    End Function
    Public Shared Function f_dttcat_tarifas(ByVal p_str_filtro As String, _
                                            ByVal p_str_orden As String, _
                                            ByVal p_str_campos As String, _
                                            ByVal p_str_eid As String) As DataTable

        Dim objDataSet As DataSet = New DataSet
        Dim objCommand As Common.DbCommand
        Dim objConexion As capadatos.conexion = New capadatos.conexion
        Dim m_db As Database
        m_db = objConexion.CrearBaseDatos(objConexion.f_str_cadenaConexion)
        If p_str_eid = "" Then
            objCommand = m_db.GetSqlStringCommand("sel_cat_tarifas")
        Else
            objCommand = m_db.GetSqlStringCommand("sel_cat_tarifas_m")
            m_db.AddInParameter(objCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        objCommand.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then m_db.AddInParameter(objCommand, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(objCommand, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(objCommand, "@p_campos", DbType.String, p_str_campos)
        Try
            objDataSet = m_db.ExecuteDataSet(objCommand)
            ' If the procedure returns no result set, Tables(0) throws, and the caller gets the
            ' rethrown exception below.
            objDataSet.Tables(0).TableName = "cat_tarifa"
            f_dttcat_tarifas = objDataSet.Tables(0)
        Catch excepcion As Exception
            Throw New Exception("f_dttcat_tarifas : " + excepcion.Message)
        End Try

    End Function
    ''' <summary>
    ''' Unfiltered list for the chosen eid. The same rule picks lis_cat_tarifas or its _m variant,
    ''' and the result table is named cat_tarifa.
    ''' </summary>
    Public Shared Function f_dttListacat_tarifas(ByVal p_str_eid As String) As DataTable

        Dim objDataSet As DataSet = New DataSet
        Dim objCommand As Common.DbCommand
        Dim objConexion As capadatos.conexion = New capadatos.conexion
        Dim m_db As Database
        m_db = objConexion.CrearBaseDatos(objConexion.f_str_cadenaConexion)
        If p_str_eid = "" Then
            objCommand = m_db.GetSqlStringCommand("lis_cat_tarifas")
        Else
            objCommand = m_db.GetSqlStringCommand("lis_cat_tarifas_m")
            m_db.AddInParameter(objCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        objCommand.CommandType = CommandType.StoredProcedure
        Try
            objDataSet = m_db.ExecuteDataSet(objCommand)
            objDataSet.Tables(0).TableName = "cat_tarifa"
            f_dttListacat_tarifas = objDataSet.Tables(0)
        Catch excepcion As Exception
            Throw New Exception(" - f_dttListacat_tarifas : " + excepcion.Message)
        End Try

    End Function
    ''' <summary>
    ''' Fills the _aux display strings for a_int_id from reg_cat_tarifa_aux. They change only when
    ''' the result is exactly one table with exactly one row; otherwise they keep their previous
    ''' values and no error is raised. A DBNull in any column fails the implicit String conversion
    ''' and throws, leaving the strings assigned before it already changed.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim objDataSet As DataSet = New DataSet
        Dim objCommand As Common.DbCommand
        objCommand = m_db.GetSqlStringCommand("reg_cat_tarifa_aux")
        objCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(objCommand, "@p_id", DbType.Int32, a_int_id)
        Try
            objDataSet = m_db.ExecuteDataSet(objCommand)
            If objDataSet.Tables.Count = 1 AndAlso objDataSet.Tables(0).Rows.Count = 1 Then
                a_str_marca_aux = objDataSet.Tables(0).Rows(0)("marca")
                a_str_cargo_aux = objDataSet.Tables(0).Rows(0)("cargo")
                a_str_tipoServicio_aux = objDataSet.Tables(0).Rows(0)("tipoServicio")
                a_str_familia_aux = objDataSet.Tables(0).Rows(0)("familia")
                a_str_atributo_aux = objDataSet.Tables(0).Rows(0)("atributo")
                a_str_zona_aux = objDataSet.Tables(0).Rows(0)("zona")
                a_str_catalogo_equipo_aux = objDataSet.Tables(0).Rows(0)("catalogo_equipo")
            End If
        Catch excepcion As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + excepcion.Message)
        End Try
    End Sub
    Public Function f_dtt_tarifaRangos(ByVal p_str_eid As String) As DataTable

        Dim objDataSet As DataSet = New DataSet
        Dim objCommand As Common.DbCommand
        If p_str_eid = "" Then
            objCommand = m_db.GetSqlStringCommand("sel_cat_tarifaRangosXtarifa")
        Else
            objCommand = m_db.GetSqlStringCommand("sel_cat_tarifaRangosXtarifa_m")
            m_db.AddInParameter(objCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        objCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(objCommand, "@p_id_tarifa", DbType.Int32, a_int_id)
        Try
            objDataSet = m_db.ExecuteDataSet(objCommand)
            ' The result table is also named cat_tarifa, the same name the listing functions use.
            objDataSet.Tables(0).TableName = "cat_tarifa"
            f_dtt_tarifaRangos = objDataSet.Tables(0)
        Catch excepcion As Exception
            Throw New Exception(Me.GetType.Name + " - f_dtttarifaRango : " + excepcion.Message)
        End Try

    End Function

#Region "Carga de Tarifas"
    ''' <summary>
    ''' Bulk-load entry that sends a uid, the record's name and code, and name/code pairs for each
    ''' related item to ins_cat_tarifa_aux. It uses no a_ fields and no user id, only m_db. The
    ''' returned string is either the v_count value or an exception message, so callers must tell
    ''' them apart by content.
    ''' </summary>
    Public Function f_strActualizar_cat_tarifa_aux(ByVal p_str_uid As String, _
                                                    ByVal p_str_tarifa As String, _
                                                    ByVal p_str_tarifa_codigo As String, _
                                                    ByVal p_str_tarifa_marca_marca As String, _
                                                    ByVal p_str_tarifa_marca_marca_codigo As String, _
                                                    ByVal p_str_tarifa_cargo_cargo As String, _
                                                    ByVal p_str_tarifa_cargo_cargo_codigo As String, _
                                                    ByVal p_str_tarifa_tipoServicio_tipoServicio As String, _
                                                    ByVal p_str_tarifa_tipoServicio_tipoServicio_codigo As String, _
                                                    ByVal p_str_tarifa_familia_familia As String, _
                                                    ByVal p_str_tarifa_familia_familia_codigo As String, _
                                                    ByVal p_str_tarifa_atributo_atributo As String, _
                                                    ByVal p_str_tarifa_atributo_atributo_codigo As String, _
                                                    ByVal p_str_tarifa_zona_zona As String, _
                                                    ByVal p_str_tarifa_zona_zona_codigo As String, _
                                                    ByVal p_str_tarifa_catalogo_equipo_catalogo_equipo As String) As String
        Dim objDataSet As DataSet = New DataSet
        Dim objCommand As Common.DbCommand
        Dim str_retorno As String = ""
        objCommand = m_db.GetSqlStringCommand("ins_cat_tarifa_aux")
        objCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(objCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(objCommand, "@p_tarifa", DbType.String, p_str_tarifa)
        m_db.AddInParameter(objCommand, "@p_tarifa_codigo", DbType.String, p_str_tarifa_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_marca_marca", DbType.String, p_str_tarifa_marca_marca)
        m_db.AddInParameter(objCommand, "@p_tarifa_marca_marca_codigo", DbType.String, p_str_tarifa_marca_marca_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_cargo_cargo", DbType.String, p_str_tarifa_cargo_cargo)
        m_db.AddInParameter(objCommand, "@p_tarifa_cargo_cargo_codigo", DbType.String, p_str_tarifa_cargo_cargo_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_tipoServicio_tipoServicio", DbType.String, p_str_tarifa_tipoServicio_tipoServicio)
        m_db.AddInParameter(objCommand, "@p_tarifa_tipoServicio_tipoServicio_codigo", DbType.String, p_str_tarifa_tipoServicio_tipoServicio_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_familia_familia", DbType.String, p_str_tarifa_familia_familia)
        m_db.AddInParameter(objCommand, "@p_tarifa_familia_familia_codigo", DbType.String, p_str_tarifa_familia_familia_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_atributo_atributo", DbType.String, p_str_tarifa_atributo_atributo)
        m_db.AddInParameter(objCommand, "@p_tarifa_atributo_atributo_codigo", DbType.String, p_str_tarifa_atributo_atributo_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_zona_zona", DbType.String, p_str_tarifa_zona_zona)
        m_db.AddInParameter(objCommand, "@p_tarifa_zona_zona_codigo", DbType.String, p_str_tarifa_zona_zona_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_catalogo_equipo_catalogo_equipo", DbType.String, p_str_tarifa_catalogo_equipo_catalogo_equipo)
        Try
            objDataSet = m_db.ExecuteDataSet(objCommand)
            ' The count is taken from the first row of the last result set, so any earlier result
            ' sets are ignored. If that table has no rows, Rows(0) throws and the message is
            ' returned instead.
            str_retorno = objDataSet.Tables(objDataSet.Tables.Count - 1).Rows(0)("v_count")
            ' The DataSet is disposed only on the success path.
            objDataSet.Dispose()
        Catch excepcion As Exception
            str_retorno = excepcion.Message
        End Try
        Return str_retorno
    End Function
    ''' <summary>
    ''' Calls the same ins_cat_tarifa_aux with exactly the same parameters and result handling as
    ''' f_strActualizar_cat_tarifa_aux, so a change to the procedure's parameters must be made in
    ''' both methods.
    ''' </summary>
    Public Function f_strInsertar_cat_tarifa_aux(ByVal p_str_uid As String, _
                                                ByVal p_str_tarifa As String, _
                                                ByVal p_str_tarifa_codigo As String, _
                                                ByVal p_str_tarifa_marca_marca As String, _
                                                ByVal p_str_tarifa_marca_marca_codigo As String, _
                                                ByVal p_str_tarifa_cargo_cargo As String, _
                                                ByVal p_str_tarifa_cargo_cargo_codigo As String, _
                                                ByVal p_str_tarifa_tipoServicio_tipoServicio As String, _
                                                ByVal p_str_tarifa_tipoServicio_tipoServicio_codigo As String, _
                                                ByVal p_str_tarifa_familia_familia As String, _
                                                ByVal p_str_tarifa_familia_familia_codigo As String, _
                                                ByVal p_str_tarifa_atributo_atributo As String, _
                                                ByVal p_str_tarifa_atributo_atributo_codigo As String, _
                                                ByVal p_str_tarifa_zona_zona As String, _
                                                ByVal p_str_tarifa_zona_zona_codigo As String, _
                                                ByVal p_str_tarifa_catalogo_equipo_catalogo_equipo As String) As String
        Dim objDataSet As DataSet = New DataSet
        Dim objCommand As Common.DbCommand
        Dim str_retorno As String = ""
        objCommand = m_db.GetSqlStringCommand("ins_cat_tarifa_aux")
        objCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(objCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(objCommand, "@p_tarifa", DbType.String, p_str_tarifa)
        m_db.AddInParameter(objCommand, "@p_tarifa_codigo", DbType.String, p_str_tarifa_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_marca_marca", DbType.String, p_str_tarifa_marca_marca)
        m_db.AddInParameter(objCommand, "@p_tarifa_marca_marca_codigo", DbType.String, p_str_tarifa_marca_marca_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_cargo_cargo", DbType.String, p_str_tarifa_cargo_cargo)
        m_db.AddInParameter(objCommand, "@p_tarifa_cargo_cargo_codigo", DbType.String, p_str_tarifa_cargo_cargo_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_tipoServicio_tipoServicio", DbType.String, p_str_tarifa_tipoServicio_tipoServicio)
        m_db.AddInParameter(objCommand, "@p_tarifa_tipoServicio_tipoServicio_codigo", DbType.String, p_str_tarifa_tipoServicio_tipoServicio_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_familia_familia", DbType.String, p_str_tarifa_familia_familia)
        m_db.AddInParameter(objCommand, "@p_tarifa_familia_familia_codigo", DbType.String, p_str_tarifa_familia_familia_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_atributo_atributo", DbType.String, p_str_tarifa_atributo_atributo)
        m_db.AddInParameter(objCommand, "@p_tarifa_atributo_atributo_codigo", DbType.String, p_str_tarifa_atributo_atributo_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_zona_zona", DbType.String, p_str_tarifa_zona_zona)
        m_db.AddInParameter(objCommand, "@p_tarifa_zona_zona_codigo", DbType.String, p_str_tarifa_zona_zona_codigo)
        m_db.AddInParameter(objCommand, "@p_tarifa_catalogo_equipo_catalogo_equipo", DbType.String, p_str_tarifa_catalogo_equipo_catalogo_equipo)
        Try
            objDataSet = m_db.ExecuteDataSet(objCommand)
            ' As in the other bulk-load method, v_count comes from the first row of the last
            ' result table, and an empty table turns into a returned exception message.
            str_retorno = objDataSet.Tables(objDataSet.Tables.Count - 1).Rows(0)("v_count")
            objDataSet.Dispose()
        Catch excepcion As Exception
            str_retorno = excepcion.Message
        End Try
        Return str_retorno
    End Function
#End Region


#End Region
End Class
End Namespace
#End Region
