' Loads, inserts and updates one user record through stored procedures, and runs lookups that
' return DataTables either for one user or for all users. Each record column is held twice: a
' public a_ copy that callers edit, and a private m_ copy holding the value as read by the id
' constructor. f_strActualizar sends only the columns whose two copies differ. Instance methods
' run through the Database kept in m_db, which the constructors create; the shared methods and the
' menu query build their own Database on each call. Writes return an empty string on success and a
' message on failure, while reads rethrow a new exception that names the method.
Option Strict Off
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
''' <summary>
''' Marked Serializable so an instance can be stored or copied whole. Every field is carried except
''' m_db, so a deserialized instance has no Database. Among the instance methods, only f_strInsertar
''' creates one again when it is missing.
''' </summary>
<Serializable()> _
Public Class seg_usuario
	''' <summary>
	''' Public working copies of the user's columns, which callers read and set directly.
	''' f_strInsertar sends all of them except a_bol_active and the _aux texts. f_strActualizar
	''' compares each one with its m_ twin. The defaults (0, "", False or True, and 1/1/1900 for
	''' dates) are exactly what an insert sends for anything the caller leaves unset.
	''' </summary>
	Public a_int_id As Integer = 0
	Public a_bol_active As Boolean = True
	Public a_str_usuario As String = ""
	Public a_str_usuario_codigo As String = ""
	Public a_int_intentosFallidos As Integer = 0
	Public a_int_numeroIngresos As Integer = 0
	Public a_dat_fechaUltimoIngreso_fh As DateTime = #1/1/1900#
	Public a_dat_fechaIntentoFallido_fh As DateTime = #1/1/1900#
	Public a_str_clave As String = ""
	Public a_str_nombre As String = ""
	Public a_str_profesion As String = ""
	Public a_str_email As String = ""
	Public a_str_direccion As String = ""
	Public a_str_telefono As String = ""
	Public a_dbl_costoHora As Double = 0
	Public a_dbl_porcentajeComision As Double = 0
	Public a_bol_accesoActivo As Boolean = False
	Public a_bol_cambiarClave As Boolean = True
	Public a_dat_fechaUltimoCambioClave_fh As DateTime = #1/1/1900#
	Public a_bol_aplicaRecargo As Boolean = False
	Public a_bol_sexo As Boolean = False
	Public a_int_id_perfil As Integer = 0
	''' <summary>
	''' The _aux texts are display values filled only by f_str_enlazarAuxiliares. No insert or
	''' update in this class sends them.
	''' </summary>
	Public a_str_perfil_aux As String = ""
	Public a_int_id_cargo As Integer = 0
	Public a_str_cargo_aux As String = ""
	Public a_int_id_grupo As Integer = 0
	Public a_str_grupo_aux As String = ""
	Public a_int_id_zona As Integer = 0
	Public a_str_zona_aux As String = ""
	Public a_str_identificacion As String = ""
	Public a_int_id_usuario As Integer = 0
	Public a_str_usuario_aux As String = ""
	''' <summary>
	''' Encoding.Default.GetBytes("") yields a zero-length array rather than Nothing. This gives the
	''' Base64 comparison in f_strActualizar and the insert parameter a real array to work with.
	''' </summary>
	Public a_str_preferencias() As Byte = System.Text.Encoding.Default.GetBytes("")
	Public a_bol_habilitado As Boolean = True
	Public a_str_idDispositivo As String = ""



	Private m_int_id As Integer = 0
	Private m_bol_active As Boolean = True
	Private m_str_usuario As String = ""
	Private m_str_usuario_codigo As String = ""
	Private m_int_intentosFallidos As Integer = 0
	Private m_int_numeroIngresos As Integer = 0
	Private m_dat_fechaUltimoIngreso_fh As DateTime = #1/1/1900#
	Private m_dat_fechaIntentoFallido_fh As DateTime = #1/1/1900#
	Private m_str_clave As String = ""
	Private m_str_nombre As String = ""
	Private m_str_profesion As String = ""
	Private m_str_email As String = ""
	Private m_str_direccion As String = ""
	Private m_str_telefono As String = ""
	Private m_dbl_costoHora As Double = 0
	Private m_dbl_porcentajeComision As Double = 0
	Private m_bol_accesoActivo As Boolean = False
	Private m_bol_cambiarClave As Boolean = True
	Private m_dat_fechaUltimoCambioClave_fh As DateTime = #1/1/1900#
	Private m_bol_aplicaRecargo As Boolean = False
	Private m_bol_sexo As Boolean = False
	Private m_int_id_perfil As Integer = 0
	Private m_str_perfil_aux As String = ""
	Private m_int_id_cargo As Integer = 0
	Private m_str_cargo_aux As String = ""
	Private m_int_id_grupo As Integer = 0
	Private m_str_grupo_aux As String = ""
	Private m_int_id_zona As Integer = 0
	Private m_str_zona_aux As String = ""
	Private m_str_identificacion As String = ""
	Private m_int_id_usuario As Integer = 0
	Private m_str_usuario_aux As String = ""
	Private m_str_preferencias() As Byte = System.Text.Encoding.Default.GetBytes("")
	Private m_bol_habilitado As Boolean = True
	Private m_str_idDispositivo As String = ""

	''' <summary>
	''' uid and eid have no public field. They are set by the id constructor from the uid and eid
	''' columns, or by f_strInsertar from its arguments, and are read through the getters below.
	''' f_str_actualizarEID does not change m_str_eid.
	''' </summary>
	Private m_str_uid As String = ""
	Private m_str_eid As String = ""
	''' <summary>
	''' Id of the user performing the change. Update, activate and EID update send it as the
	''' modifier, and f_strInsertar sends it as both creator and modifier.
	''' </summary>
	Private m_int_id_usuario_modifico As Integer = 0

	''' <summary>
	''' Excluded from serialization because a Database object holds connection state. Instance
	''' methods other than f_strInsertar use it without checking for Nothing, so they need an
	''' instance built by a constructor.
	''' </summary>
	<NonSerialized()> Private m_db As Database

	''' <summary>
	''' Shared lookup that passes a user id and eid to _obtenerAnalistasConsultores and returns the
	''' first result table as-is. Every call builds a fresh Database from the connection string, so
	''' no instance is needed.
	''' </summary>
	Public Shared Function f_dtt_obtenerAnalistasConsultores(ByVal p_int_idUsuario As Integer, p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand
		Dim l_bda_bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		l_dba_comando = l_bda_bd.GetSqlStringCommand("_obtenerAnalistasConsultores")
		l_dba_comando.CommandType = CommandType.StoredProcedure

		l_bda_bd.AddInParameter(l_dba_comando, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
		l_bda_bd.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)

		Try
			' If the procedure returns no result set, Tables(0) fails inside the Try. That error,
			' like any execution error, is rethrown with the method name prefixed to the message.
			l_dts_datos = l_bda_bd.ExecuteDataSet(l_dba_comando)
			Return (l_dts_datos.Tables(0))
		Catch ex As System.Exception
			Throw New System.Exception("f_dtt_obtenerAnalistasConsultores : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Writes a new eid for the row whose id is in a_int_id, so the object must already hold a
	''' loaded or inserted id. Runs inside p_trn when one is given, otherwise on its own connection.
	''' </summary>
	Public Function f_str_actualizarEID(ByVal p_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
		Dim l_int_cantidadRegistros As Integer
		Dim l_str_respuesta As String = ""
		Dim l_dba_comando As DbCommand
		l_dba_comando = m_db.GetSqlStringCommand("a_upd_seg_usuarioXEID")
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id", DbType.Int32, a_int_id)
		m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_eid)
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If Not p_trn Is Nothing Then
				l_int_cantidadRegistros = m_db.ExecuteNonQuery(l_dba_comando, p_trn)
			Else
				l_int_cantidadRegistros = m_db.ExecuteNonQuery(l_dba_comando)
			End If
			' Exactly one affected row counts as success and returns "". Any other count becomes a
			' message, for example 0 rows gives "Registros actualizados: 0". An exception returns
			' its message instead.
			If l_int_cantidadRegistros <> 1 Then
				l_str_respuesta = "Registros actualizados: " & l_int_cantidadRegistros
			End If
		Catch ex As System.Exception
			l_str_respuesta = ex.Message
		End Try
		Return l_str_respuesta
	End Function

	''' <summary>
	''' Despite its prefix, this returns a DataTable of menus for the given user. It builds its own
	''' Database instead of using m_db, so it works even on an instance whose m_db is Nothing.
	''' </summary>
	Public Function f_str_obtenerMenusMVC(p_int_idUsuario As Integer) As DataTable
		Dim l_dst_dataSet As DataSet
		Dim l_dba_comando As DbCommand
		Dim l_bda_bd As Database
		l_bda_bd = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		l_dba_comando = l_bda_bd.GetSqlStringCommand("a_sel_consultarMenusMvc")
		l_bda_bd.AddInParameter(l_dba_comando, "@id_usuario", DbType.Int32, p_int_idUsuario)
		l_dba_comando.CommandType = CommandType.StoredProcedure
		Try
			l_dst_dataSet = l_bda_bd.ExecuteDataSet(l_dba_comando)
			' The result is returned by assigning to the function name. On an exception the
			' assignment never runs, and a new exception carrying the procedure name is thrown
			' instead.
			f_str_obtenerMenusMVC = l_dst_dataSet.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception("a_sel_consultarMenusMvc : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Read-only access to the private uid, eid and modifier id. These hold "" or 0 until the id
	''' constructor or f_strInsertar fills them.
	''' </summary>
	Public Function f_str_getUid() As String
		Return (m_str_uid)
	End Function

	Public Function f_str_getEid() As String
		Return (m_str_eid)
	End Function

	Public Function f_int_getIdUsuarioModifico() As Integer
		Return (m_int_id_usuario_modifico)
	End Function

	''' <summary>
	''' Creates an empty object for inserting a new user. Both copies of every column keep their
	''' defaults, and only the Database and the modifier id are set.
	''' </summary>
	Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
	End Sub

	''' <summary>
	''' Loads one user by id through reg_seg_usuario and fills both the a_ and m_ copies. After
	''' loading the two copies match, so an immediate f_strActualizar would send only the id and the
	''' modifier.
	''' </summary>
	Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
		Dim l_rdr_registro As SqlDataReader = Nothing
		Dim l_dba_comando As DbCommand
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		l_dba_comando = m_db.GetSqlStringCommand("reg_seg_usuario")
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
		m_db.AddInParameter(l_dba_comando, "@p_id", DbType.Int32, p_id)
		Try
			l_rdr_registro = m_db.ExecuteReader(l_dba_comando)
			' Only the first row is read. If the procedure returns no row, every field keeps its
			' default, so a_int_id stays 0 and no error is raised.
			If l_rdr_registro.Read() Then
				' A NULL column arrives as DBNull. Comparing the type name skips it and leaves the
				' default in place. Otherwise Option Strict Off converts the Object value to the
				' field's type on assignment, and a column whose value can't be converted raises
				' an exception, which is caught below.
				If l_rdr_registro("id").GetType.ToString <> "System.DBNull" Then
					a_int_id = l_rdr_registro("id")
					m_int_id = a_int_id
				End If
				' uid and eid go only into their private fields, because no public copy exists for
				' them.
				If l_rdr_registro("uid").GetType.ToString <> "System.DBNull" Then
					m_str_uid = l_rdr_registro("uid")
				End If
				If l_rdr_registro("eid").GetType.ToString <> "System.DBNull" Then
					m_str_eid = l_rdr_registro("eid")
				End If
				If l_rdr_registro("active").GetType.ToString <> "System.DBNull" Then
					a_bol_active = l_rdr_registro("active")
					m_bol_active = a_bol_active
				End If
				If l_rdr_registro("usuario").GetType.ToString <> "System.DBNull" Then
					a_str_usuario = l_rdr_registro("usuario")
					m_str_usuario = a_str_usuario
				End If
				If l_rdr_registro("usuario_codigo").GetType.ToString <> "System.DBNull" Then
					a_str_usuario_codigo = l_rdr_registro("usuario_codigo")
					m_str_usuario_codigo = a_str_usuario_codigo
				End If
				If l_rdr_registro("intentosFallidos").GetType.ToString <> "System.DBNull" Then
					a_int_intentosFallidos = l_rdr_registro("intentosFallidos")
					m_int_intentosFallidos = a_int_intentosFallidos
				End If
				If l_rdr_registro("numeroIngresos").GetType.ToString <> "System.DBNull" Then
					a_int_numeroIngresos = l_rdr_registro("numeroIngresos")
					m_int_numeroIngresos = a_int_numeroIngresos
				End If
				If l_rdr_registro("fechaUltimoIngreso_fh").GetType.ToString <> "System.DBNull" Then
					a_dat_fechaUltimoIngreso_fh = l_rdr_registro("fechaUltimoIngreso_fh")
					m_dat_fechaUltimoIngreso_fh = a_dat_fechaUltimoIngreso_fh
				End If
				If l_rdr_registro("fechaIntentoFallido_fh").GetType.ToString <> "System.DBNull" Then
					a_dat_fechaIntentoFallido_fh = l_rdr_registro("fechaIntentoFallido_fh")
					m_dat_fechaIntentoFallido_fh = a_dat_fechaIntentoFallido_fh
				End If
				If l_rdr_registro("clave").GetType.ToString <> "System.DBNull" Then
					a_str_clave = l_rdr_registro("clave")
					m_str_clave = a_str_clave
				End If
				If l_rdr_registro("nombre").GetType.ToString <> "System.DBNull" Then
					a_str_nombre = l_rdr_registro("nombre")
					m_str_nombre = a_str_nombre
				End If
				If l_rdr_registro("profesion").GetType.ToString <> "System.DBNull" Then
					a_str_profesion = l_rdr_registro("profesion")
					m_str_profesion = a_str_profesion
				End If
				If l_rdr_registro("email").GetType.ToString <> "System.DBNull" Then
					a_str_email = l_rdr_registro("email")
					m_str_email = a_str_email
				End If
				If l_rdr_registro("direccion").GetType.ToString <> "System.DBNull" Then
					a_str_direccion = l_rdr_registro("direccion")
					m_str_direccion = a_str_direccion
				End If
				If l_rdr_registro("telefono").GetType.ToString <> "System.DBNull" Then
					a_str_telefono = l_rdr_registro("telefono")
					m_str_telefono = a_str_telefono
				End If
				If l_rdr_registro("costoHora").GetType.ToString <> "System.DBNull" Then
					a_dbl_costoHora = l_rdr_registro("costoHora")
					m_dbl_costoHora = a_dbl_costoHora
				End If
				If l_rdr_registro("porcentajeComision").GetType.ToString <> "System.DBNull" Then
					a_dbl_porcentajeComision = l_rdr_registro("porcentajeComision")
					m_dbl_porcentajeComision = a_dbl_porcentajeComision
				End If
				If l_rdr_registro("accesoActivo").GetType.ToString <> "System.DBNull" Then
					a_bol_accesoActivo = l_rdr_registro("accesoActivo")
					m_bol_accesoActivo = a_bol_accesoActivo
				End If
				If l_rdr_registro("cambiarClave").GetType.ToString <> "System.DBNull" Then
					a_bol_cambiarClave = l_rdr_registro("cambiarClave")
					m_bol_cambiarClave = a_bol_cambiarClave
				End If
				If l_rdr_registro("fechaUltimoCambioClave_fh").GetType.ToString <> "System.DBNull" Then
					a_dat_fechaUltimoCambioClave_fh = l_rdr_registro("fechaUltimoCambioClave_fh")
					m_dat_fechaUltimoCambioClave_fh = a_dat_fechaUltimoCambioClave_fh
				End If
				If l_rdr_registro("aplicaRecargo").GetType.ToString <> "System.DBNull" Then
					a_bol_aplicaRecargo = l_rdr_registro("aplicaRecargo")
					m_bol_aplicaRecargo = a_bol_aplicaRecargo
				End If
				If l_rdr_registro("sexo").GetType.ToString <> "System.DBNull" Then
					a_bol_sexo = l_rdr_registro("sexo")
					m_bol_sexo = a_bol_sexo
				End If
				If l_rdr_registro("id_perfil").GetType.ToString <> "System.DBNull" Then
					a_int_id_perfil = l_rdr_registro("id_perfil")
					m_int_id_perfil = a_int_id_perfil
				End If
				If l_rdr_registro("id_cargo").GetType.ToString <> "System.DBNull" Then
					a_int_id_cargo = l_rdr_registro("id_cargo")
					m_int_id_cargo = a_int_id_cargo
				End If
				If l_rdr_registro("id_grupo").GetType.ToString <> "System.DBNull" Then
					a_int_id_grupo = l_rdr_registro("id_grupo")
					m_int_id_grupo = a_int_id_grupo
				End If
				If l_rdr_registro("id_zona").GetType.ToString <> "System.DBNull" Then
					a_int_id_zona = l_rdr_registro("id_zona")
					m_int_id_zona = a_int_id_zona
				End If
				If l_rdr_registro("identificacion").GetType.ToString <> "System.DBNull" Then
					a_str_identificacion = l_rdr_registro("identificacion")
					m_str_identificacion = a_str_identificacion
				End If
				If l_rdr_registro("id_usuario").GetType.ToString <> "System.DBNull" Then
					a_int_id_usuario = l_rdr_registro("id_usuario")
					m_int_id_usuario = a_int_id_usuario
				End If
				If l_rdr_registro("preferencias").GetType.ToString <> "System.DBNull" Then
					' The column must hold binary data for this cast to succeed. Both fields then
					' point to the same array, so changing bytes inside a_str_preferencias in
					' place also changes the snapshot, and f_strActualizar finds no difference. To
					' have new preferences sent, assign a new array instead.
					a_str_preferencias = CType(l_rdr_registro("preferencias"), Byte())
					m_str_preferencias = a_str_preferencias
				End If
				If l_rdr_registro("habilitado").GetType.ToString <> "System.DBNull" Then
					a_bol_habilitado = l_rdr_registro("habilitado")
					m_bol_habilitado = a_bol_habilitado
				End If
				If l_rdr_registro("idDispositivo").GetType.ToString <> "System.DBNull" Then
					a_str_idDispositivo = l_rdr_registro("idDispositivo")
					m_str_idDispositivo = a_str_idDispositivo
				End If
			End If
		Catch ex As System.Exception
			' The reader is closed before rethrowing so its connection is released. Finally runs
			' as well, and its IsClosed check keeps the second Close from running.
			If Not (l_rdr_registro Is Nothing) Then
				If Not (l_rdr_registro.IsClosed) Then
					l_rdr_registro.Close()
				End If
			End If
			' Produces messages such as "seg_usuario- New   : " followed by the original message.
			' The original exception is not attached.
			Throw New System.Exception(Me.GetType().Name & "- New   : " & ex.Message)
		Finally
			If Not (l_rdr_registro Is Nothing) Then
				If Not (l_rdr_registro.IsClosed) Then
					l_rdr_registro.Close()
				End If
			End If
		End Try
	End Sub

	''' <summary>
	''' Sends a partial update built from the differences between the a_ and m_ copies, so it relies
	''' on the id constructor having filled the snapshot. It returns "" when execution succeeds, or
	''' the exception message when it fails.
	''' </summary>
	Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
		Dim l_int_cantidadRegistros As Integer
		Dim l_str_respuesta As String = ""
		Dim l_dba_comando As DbCommand
		l_dba_comando = m_db.GetSqlStringCommand("upd_seg_usuario")
		l_dba_comando.CommandType = CommandType.StoredProcedure
		' The id and, at the end, the modifier are always sent. Every other parameter appears only
		' when its column changed. For example, if email was loaded as "a" and set to "b", the
		' command carries @p_id, @p_email and @p_id_usuario_Modifico only.
		m_db.AddInParameter(l_dba_comando, "@p_id", DbType.Int32, a_int_id)
		If a_bol_active <> m_bol_active Then
			m_db.AddInParameter(l_dba_comando, "@p_active", DbType.Boolean, a_bol_active)
		End If
		' VB string comparison treats Nothing and "" as equal. Setting a string field to Nothing
		' when the snapshot is "" therefore sends no parameter.
		If a_str_usuario <> m_str_usuario Then
			m_db.AddInParameter(l_dba_comando, "@p_usuario", DbType.String, a_str_usuario)
		End If
		If a_str_usuario_codigo <> m_str_usuario_codigo Then
			m_db.AddInParameter(l_dba_comando, "@p_usuario_codigo", DbType.String, a_str_usuario_codigo)
		End If
		If a_int_intentosFallidos <> m_int_intentosFallidos Then
			m_db.AddInParameter(l_dba_comando, "@p_intentosFallidos", DbType.Int32, a_int_intentosFallidos)
		End If
		If a_int_numeroIngresos <> m_int_numeroIngresos Then
			m_db.AddInParameter(l_dba_comando, "@p_numeroIngresos", DbType.Int32, a_int_numeroIngresos)
		End If
		' DateTime values compare to the tick, so even a one-millisecond difference from the
		' loaded value causes the date to be sent.
		If a_dat_fechaUltimoIngreso_fh <> m_dat_fechaUltimoIngreso_fh Then
			m_db.AddInParameter(l_dba_comando, "@p_fechaUltimoIngreso_fh", DbType.DateTime, a_dat_fechaUltimoIngreso_fh)
		End If
		If a_dat_fechaIntentoFallido_fh <> m_dat_fechaIntentoFallido_fh Then
			m_db.AddInParameter(l_dba_comando, "@p_fechaIntentoFallido_fh", DbType.DateTime, a_dat_fechaIntentoFallido_fh)
		End If
		If a_str_clave <> m_str_clave Then
			m_db.AddInParameter(l_dba_comando, "@p_clave", DbType.String, a_str_clave)
		End If
		If a_str_nombre <> m_str_nombre Then
			m_db.AddInParameter(l_dba_comando, "@p_nombre", DbType.String, a_str_nombre)
		End If
		If a_str_profesion <> m_str_profesion Then
			m_db.AddInParameter(l_dba_comando, "@p_profesion", DbType.String, a_str_profesion)
		End If
		If a_str_email <> m_str_email Then
			m_db.AddInParameter(l_dba_comando, "@p_email", DbType.String, a_str_email)
		End If
		If a_str_direccion <> m_str_direccion Then
			m_db.AddInParameter(l_dba_comando, "@p_direccion", DbType.String, a_str_direccion)
		End If
		If a_str_telefono <> m_str_telefono Then
			m_db.AddInParameter(l_dba_comando, "@p_telefono", DbType.String, a_str_telefono)
		End If
		' Doubles compare exactly, so a value that was recomputed and differs only in its last
		' bits still counts as changed.
		If a_dbl_costoHora <> m_dbl_costoHora Then
			m_db.AddInParameter(l_dba_comando, "@p_costoHora", DbType.Double, a_dbl_costoHora)
		End If
		If a_dbl_porcentajeComision <> m_dbl_porcentajeComision Then
			m_db.AddInParameter(l_dba_comando, "@p_porcentajeComision", DbType.Double, a_dbl_porcentajeComision)
		End If
		If a_bol_accesoActivo <> m_bol_accesoActivo Then
			m_db.AddInParameter(l_dba_comando, "@p_accesoActivo", DbType.Boolean, a_bol_accesoActivo)
		End If
		If a_bol_cambiarClave <> m_bol_cambiarClave Then
			m_db.AddInParameter(l_dba_comando, "@p_cambiarClave", DbType.Boolean, a_bol_cambiarClave)
		End If
		If a_dat_fechaUltimoCambioClave_fh <> m_dat_fechaUltimoCambioClave_fh Then
			m_db.AddInParameter(l_dba_comando, "@p_fechaUltimoCambioClave_fh", DbType.DateTime, a_dat_fechaUltimoCambioClave_fh)
		End If
		If a_bol_aplicaRecargo <> m_bol_aplicaRecargo Then
			m_db.AddInParameter(l_dba_comando, "@p_aplicaRecargo", DbType.Boolean, a_bol_aplicaRecargo)
		End If
		If a_bol_sexo <> m_bol_sexo Then
			m_db.AddInParameter(l_dba_comando, "@p_sexo", DbType.Boolean, a_bol_sexo)
		End If
		If a_int_id_perfil <> m_int_id_perfil Then
			m_db.AddInParameter(l_dba_comando, "@p_id_perfil", DbType.Int32, a_int_id_perfil)
		End If
		If a_int_id_cargo <> m_int_id_cargo Then
			m_db.AddInParameter(l_dba_comando, "@p_id_cargo", DbType.Int32, a_int_id_cargo)
		End If
		If a_int_id_grupo <> m_int_id_grupo Then
			m_db.AddInParameter(l_dba_comando, "@p_id_grupo", DbType.Int32, a_int_id_grupo)
		End If
		If a_int_id_zona <> m_int_id_zona Then
			m_db.AddInParameter(l_dba_comando, "@p_id_zona", DbType.Int32, a_int_id_zona)
		End If
		If a_str_identificacion <> m_str_identificacion Then
			m_db.AddInParameter(l_dba_comando, "@p_identificacion", DbType.String, a_str_identificacion)
		End If
		If a_int_id_usuario <> m_int_id_usuario Then
			m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
		End If
		' Byte arrays compare by reference, so both sides are converted to Base64 and the texts
		' compared instead. The parameter is sent only when the bytes differ.
		If System.Convert.ToBase64String(a_str_preferencias) <> System.Convert.ToBase64String(m_str_preferencias) Then
			m_db.AddInParameter(l_dba_comando, "@p_preferencias", DbType.Binary, a_str_preferencias)
		End If
		If a_bol_habilitado <> m_bol_habilitado Then
			m_db.AddInParameter(l_dba_comando, "@p_habilitado", DbType.Boolean, a_bol_habilitado)
		End If
		If a_str_idDispositivo <> m_str_idDispositivo Then
			m_db.AddInParameter(l_dba_comando, "@p_idDispositivo", DbType.String, a_str_idDispositivo)
		End If
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
		' The affected-row count is stored but not examined. A call that updates no row still
		' returns "", and only an exception produces a message.
		Try
			If Not p_trn Is Nothing Then
				l_int_cantidadRegistros = m_db.ExecuteNonQuery(l_dba_comando, p_trn)
			Else
				l_int_cantidadRegistros = m_db.ExecuteNonQuery(l_dba_comando)
			End If
		Catch ex As System.Exception
			l_str_respuesta = ex.Message
		End Try
		Return l_str_respuesta
	End Function

	''' <summary>
	''' Inserts a new user row from the a_ fields and stores the new id in a_int_id. It returns ""
	''' on success, a fixed text when no id comes back, or the exception message.
	''' </summary>
	Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
		' This is the one place that rebuilds m_db, so it also works on an instance that was
		' deserialized.
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		Dim l_str_respuesta As String
		Dim l_rdr_registros As SqlDataReader = Nothing
		Dim l_dba_comando As DbCommand
		l_dba_comando = m_db.GetSqlStringCommand("ins_seg_usuario")

		l_str_respuesta = ""
		' uid and eid are kept in the object before execution, so the getters return them even if
		' the insert then fails.
		m_str_eid = p_str_eid
		m_str_uid = p_str_uid

		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_uid", DbType.String, m_str_uid)
		m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, m_str_eid)
		' There is no @p_active parameter, so the active flag of a new row is set by the
		' procedure, not by a_bol_active.
		m_db.AddInParameter(l_dba_comando, "@p_usuario", DbType.String, a_str_usuario)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_codigo", DbType.String, a_str_usuario_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_intentosFallidos", DbType.Int32, a_int_intentosFallidos)
		m_db.AddInParameter(l_dba_comando, "@p_numeroIngresos", DbType.Int32, a_int_numeroIngresos)
		m_db.AddInParameter(l_dba_comando, "@p_fechaUltimoIngreso_fh", DbType.DateTime, a_dat_fechaUltimoIngreso_fh)
		m_db.AddInParameter(l_dba_comando, "@p_fechaIntentoFallido_fh", DbType.DateTime, a_dat_fechaIntentoFallido_fh)
		m_db.AddInParameter(l_dba_comando, "@p_clave", DbType.String, a_str_clave)
		m_db.AddInParameter(l_dba_comando, "@p_nombre", DbType.String, a_str_nombre)
		m_db.AddInParameter(l_dba_comando, "@p_profesion", DbType.String, a_str_profesion)
		m_db.AddInParameter(l_dba_comando, "@p_email", DbType.String, a_str_email)
		m_db.AddInParameter(l_dba_comando, "@p_direccion", DbType.String, a_str_direccion)
		m_db.AddInParameter(l_dba_comando, "@p_telefono", DbType.String, a_str_telefono)
		m_db.AddInParameter(l_dba_comando, "@p_costoHora", DbType.Double, a_dbl_costoHora)
		m_db.AddInParameter(l_dba_comando, "@p_porcentajeComision", DbType.Double, a_dbl_porcentajeComision)
		m_db.AddInParameter(l_dba_comando, "@p_accesoActivo", DbType.Boolean, a_bol_accesoActivo)
		m_db.AddInParameter(l_dba_comando, "@p_cambiarClave", DbType.Boolean, a_bol_cambiarClave)
		m_db.AddInParameter(l_dba_comando, "@p_fechaUltimoCambioClave_fh", DbType.DateTime, a_dat_fechaUltimoCambioClave_fh)
		m_db.AddInParameter(l_dba_comando, "@p_aplicaRecargo", DbType.Boolean, a_bol_aplicaRecargo)
		m_db.AddInParameter(l_dba_comando, "@p_sexo", DbType.Boolean, a_bol_sexo)
		m_db.AddInParameter(l_dba_comando, "@p_id_perfil", DbType.Int32, a_int_id_perfil)
		m_db.AddInParameter(l_dba_comando, "@p_id_cargo", DbType.Int32, a_int_id_cargo)
		m_db.AddInParameter(l_dba_comando, "@p_id_grupo", DbType.Int32, a_int_id_grupo)
		m_db.AddInParameter(l_dba_comando, "@p_id_zona", DbType.Int32, a_int_id_zona)
		m_db.AddInParameter(l_dba_comando, "@p_identificacion", DbType.String, a_str_identificacion)
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
		m_db.AddInParameter(l_dba_comando, "@p_preferencias", DbType.Binary, a_str_preferencias)
		m_db.AddInParameter(l_dba_comando, "@p_habilitado", DbType.Boolean, a_bol_habilitado)
		m_db.AddInParameter(l_dba_comando, "@p_idDispositivo", DbType.String, a_str_idDispositivo)
		' The same user id goes in as both creator and modifier of the new row.
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
			If Not p_trn Is Nothing Then
				l_rdr_registros = m_db.ExecuteReader(l_dba_comando, p_trn)
			Else
				l_rdr_registros = m_db.ExecuteReader(l_dba_comando)
			End If
			' The new id is read from column "id" of the first returned row. Only a_int_id
			' receives it, while m_int_id stays 0.
			If l_rdr_registros.Read Then
				a_int_id = l_rdr_registros("id")
			Else
				' If the procedure returns no row, this fixed Spanish text is what the caller
				' receives.
				l_str_respuesta = "No se insertó el registro"
			End If
		Catch ex As System.Exception
			l_str_respuesta = ex.Message
		Finally
			' Closing here releases the reader's connection on every path. Because the reader is
			' opened inside p_trn when one is given, it must be closed before that transaction is
			' used again.
			If Not (l_rdr_registros Is Nothing) Then
				If Not (l_rdr_registros.IsClosed) Then
					l_rdr_registros.Close()
				End If
			End If
		End Try
		Return l_str_respuesta
	End Function

	''' <summary>
	''' Sets the active flag of the row in a_int_id to the current a_bol_active, whether or not that
	''' value changed since loading. The m_ snapshot is not touched.
	''' </summary>
	Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
		Dim l_int_cantidadRegistros As Integer
		Dim l_str_respuesta As String = ""
		Dim l_dba_comando As DbCommand
		l_dba_comando = m_db.GetSqlStringCommand("act_seg_usuario")
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id", DbType.Int32, a_int_id)
		m_db.AddInParameter(l_dba_comando, "@p_active", DbType.Boolean, a_bol_active)
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If Not p_trn Is Nothing Then
				l_int_cantidadRegistros = m_db.ExecuteNonQuery(l_dba_comando, p_trn)
			Else
				l_int_cantidadRegistros = m_db.ExecuteNonQuery(l_dba_comando)
			End If
		Catch ex As System.Exception
			' Failure messages are prefixed with the class name and method name. Success returns
			' "" regardless of how many rows were affected.
			l_str_respuesta = Me.GetType().Name & " - f_strActivar : " & ex.Message
		End Try
		Return l_str_respuesta
	End Function

	''' <summary>
	''' Shared form of f_strActivar that takes the id and flag as text, for callers holding raw
	''' values. A Nothing transaction runs the command on its own connection.
	''' </summary>
	Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
		Dim l_int_cantidadRegistros As Integer
		Dim l_str_respuesta As String = ""
		Dim l_bda_bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		Dim l_dba_comando As DbCommand

		l_dba_comando = l_bda_bd.GetSqlStringCommand("act_seg_usuario")
		l_dba_comando.CommandType = CommandType.StoredProcedure
		' CInt runs before the Try. A non-numeric id such as "abc" therefore throws to the caller
		' instead of coming back as a message.
		l_bda_bd.AddInParameter(l_dba_comando, "@p_id", DbType.Int32, CInt(p_int_id))
		' Only "0" means inactive. Any other text, including "" or "1", sends True.
		l_bda_bd.AddInParameter(l_dba_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
		l_bda_bd.AddInParameter(l_dba_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
		Try
			If Not p_trn Is Nothing Then
				l_int_cantidadRegistros = l_bda_bd.ExecuteNonQuery(l_dba_comando, p_trn)
			Else
				l_int_cantidadRegistros = l_bda_bd.ExecuteNonQuery(l_dba_comando)
			End If
		Catch ex As System.Exception
			l_str_respuesta = " - f_strActivarXID : " & ex.Message
		End Try
		Return l_str_respuesta
	End Function

	''' <summary>
	''' Returns the user list for the given filter, order and column list. An empty eid selects
	''' sel_seg_usuarios. A non-empty eid selects the _m variant and passes the eid to it.
	''' </summary>
	Public Shared Function f_dttseg_usuarios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand
		Dim l_bda_bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		If p_str_eid = "" Then
			l_dba_comando = l_bda_bd.GetSqlStringCommand("sel_seg_usuarios")
		Else
			l_dba_comando = l_bda_bd.GetSqlStringCommand("sel_seg_usuarios_m")
			l_bda_bd.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		' Filter, order and columns are sent only when non-empty, so a "" argument leaves that
		' parameter out of the call entirely.
		If p_str_filtro <> "" Then
			l_bda_bd.AddInParameter(l_dba_comando, "@p_filtro", DbType.String, p_str_filtro)
		End If
		If p_str_orden <> "" Then
			l_bda_bd.AddInParameter(l_dba_comando, "@p_orden", DbType.String, p_str_orden)
		End If
		If p_str_campos <> "" Then
			l_bda_bd.AddInParameter(l_dba_comando, "@p_campos", DbType.String, p_str_campos)
		End If

		Try
			l_dts_datos = l_bda_bd.ExecuteDataSet(l_dba_comando)
			' Naming the table "seg_usuario" lets callers that look the table up by name find it.
			' The same name is set by every list method below.
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return (l_dts_datos.Tables(0))
		Catch ex As System.Exception
			Throw New System.Exception("f_dttseg_usuarios : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same eid choice as f_dttseg_usuarios, but for the lis_ procedures and with no filter or
	''' ordering. It returns the first table renamed to "seg_usuario".
	''' </summary>
	Public Shared Function f_dttListaseg_usuarios(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand
		Dim l_bda_bd As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		If p_str_eid = "" Then
			l_dba_comando = l_bda_bd.GetSqlStringCommand("lis_seg_usuarios")
		Else
			l_dba_comando = l_bda_bd.GetSqlStringCommand("lis_seg_usuarios_m")
			l_bda_bd.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		Try
			l_dts_datos = l_bda_bd.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return (l_dts_datos.Tables(0))
		Catch ex As System.Exception
			Throw New System.Exception(" - f_dttListaseg_usuarios : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Fills the _aux display texts (profile, post, group, zone and user) for the row in a_int_id.
	''' Despite its prefix it returns nothing, and it changes no a_ or m_ column value.
	''' </summary>
	Public Sub f_str_enlazarAuxiliares()
		Dim l_dts_dataSet As New DataSet
		Dim l_dba_comando As DbCommand

		l_dba_comando = m_db.GetSqlStringCommand("reg_seg_usuario_aux")
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id", DbType.Int32, a_int_id)
		Try
			l_dts_dataSet = m_db.ExecuteDataSet(l_dba_comando)
			' The fields are set only when exactly one table with exactly one row comes back. Any
			' other shape leaves the previous texts unchanged without raising an error.
			If l_dts_dataSet.Tables.Count = 1 Then
				If l_dts_dataSet.Tables(0).Rows.Count = 1 Then
					' A NULL in any of these columns can't be converted to String, so it raises an
					' exception. That exception is rethrown with the class and method name.
					a_str_perfil_aux = l_dts_dataSet.Tables(0).Rows(0)("perfil")
					a_str_cargo_aux = l_dts_dataSet.Tables(0).Rows(0)("cargo")
					a_str_grupo_aux = l_dts_dataSet.Tables(0).Rows(0)("grupo")
					a_str_zona_aux = l_dts_dataSet.Tables(0).Rows(0)("zona")
					a_str_usuario_aux = l_dts_dataSet.Tables(0).Rows(0)("usuario")
				End If
			End If
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
		End Try
	End Sub


	Public Function f_dtt_bodega_usuarios(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_gen_bodega_usuariosXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_gen_bodega_usuariosXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		' @p_id_usuario is always the object's own a_int_id. The object must therefore hold a
		' loaded or inserted id, and all such lookups on an unloaded object send 0.
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			' The table is renamed "seg_usuario" here and in every lookup below, even though its
			' rows come from other entities.
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttbodega_usuario : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns users related to the user in a_int_id, using the same eid choice and table naming as
	''' f_dtt_bodega_usuarios.
	''' </summary>
	Public Function f_dtt_usuarios(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_seg_usuariosXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_seg_usuariosXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttusuario : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns supporting item documents tied to the user in a_int_id. An empty eid selects the
	''' plain procedure, otherwise the _m variant.
	''' </summary>
	Public Function f_dtt_soporteItemDocumentos(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_doc_soporteItemDocumentosXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_doc_soporteItemDocumentosXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttsoporteItemDocumento : " & ex.Message)
		End Try
	End Function


	''' <summary>
	''' Returns equipment catalog links for the user in a_int_id, following the same eid and naming
	''' pattern.
	''' </summary>
	Public Function f_dtt_usuario_catalogo_equipos(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			' The name is bracketed so SQL Server reads the dot as part of the procedure name
			' rather than as a schema separator.
			l_dba_comando = m_db.GetSqlStringCommand("[sel_seg_usuario_catalogo.equiposXusuario]")
		Else
			' The _m name is bracketed for the same reason as the plain one above.
			l_dba_comando = m_db.GetSqlStringCommand("[sel_seg_usuario_catalogo.equiposXusuario_m]")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttusuario_catalogo.equipo : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns contacts tied to the user in a_int_id. An error is rethrown with the class name and
	''' a short label.
	''' </summary>
	Public Function f_dtt_contactos(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_ter_contactosXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_ter_contactosXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttcontacto : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns events tied to the user in a_int_id. An empty eid selects the plain procedure,
	''' otherwise the _m variant.
	''' </summary>
	Public Function f_dtt_eventos(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_dis_eventosXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_dis_eventosXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttevento : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns document comments tied to the user in a_int_id, using the same eid choice and table
	''' naming as the other lookups.
	''' </summary>
	Public Function f_dtt_documentoComentarios(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttdocumentoComentario : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns the request log entries for the user in a_int_id, following the same pattern.
	''' </summary>
	Public Function f_dtt_registroPeticiones(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_seg_registroPeticionesXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_seg_registroPeticionesXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttregistroPeticion : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns branch links for the user in a_int_id. An empty eid selects the plain procedure,
	''' otherwise the _m variant.
	''' </summary>
	Public Function f_dtt_sucursal_usuarios(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_ter_sucursal_usuariosXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_ter_sucursal_usuariosXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttsucursal_usuario : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns schedules tied to the user in a_int_id, following the same pattern.
	''' </summary>
	Public Function f_dtt_programaciones(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_ort_programacionesXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_ort_programacionesXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttprogramacion : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns executor records tied to the user in a_int_id, using the same eid and naming
	''' pattern.
	''' </summary>
	Public Function f_dtt_ejecutoreses(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_pro_ejecutoresesXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_pro_ejecutoresesXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dttejecutores : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns third-party links for the user in a_int_id. An empty eid selects the plain
	''' procedure, otherwise the _m variant.
	''' </summary>
	Public Function f_dtt_tercero_usuarios(p_str_eid As String) As DataTable
		Dim l_dts_datos As New DataSet
		Dim l_dba_comando As DbCommand

		If p_str_eid = "" Then
			l_dba_comando = m_db.GetSqlStringCommand("sel_ter_tercero_usuariosXusuario")
		Else
			l_dba_comando = m_db.GetSqlStringCommand("sel_ter_tercero_usuariosXusuario_m")

			m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		l_dba_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, a_int_id)
		Try
			l_dts_datos = m_db.ExecuteDataSet(l_dba_comando)
			l_dts_datos.Tables(0).TableName = "seg_usuario"
			Return l_dts_datos.Tables(0)
		Catch ex As System.Exception
			Throw New System.Exception(Me.GetType().Name & " - f_dtttercero_usuario : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sends user data keyed by uid, with profile, post, group and zone given as name and code
	''' pairs, to ins_seg_usuario_aux. The caller receives the procedure's v_count as text, or the
	''' exception message.
	''' </summary>
	Public Function f_strActualizar_seg_usuario_aux(ByVal p_str_uid As String, ByVal p_str_usuario As String, ByVal p_str_usuario_codigo As String, ByVal p_str_usuario_perfil_perfil As String, ByVal p_str_usuario_perfil_perfil_codigo As String, ByVal p_str_usuario_cargo_cargo As String, ByVal p_str_usuario_cargo_cargo_codigo As String, ByVal p_str_usuario_grupo_grupo As String, ByVal p_str_usuario_grupo_grupo_codigo As String, ByVal p_str_usuario_zona_zona As String, ByVal p_str_usuario_zona_zona_codigo As String) As String
		Dim l_dts_dataSet As New DataSet

		Dim l_str_respuesta As String = ""
		Dim l_dba_comando As DbCommand
		' The same procedure runs here and in f_strInsertar_seg_usuario_aux, with identical
		' parameters.
		l_dba_comando = m_db.GetSqlStringCommand("ins_seg_usuario_aux")
		l_dba_comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(l_dba_comando, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(l_dba_comando, "@p_usuario", DbType.String, p_str_usuario)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_codigo", DbType.String, p_str_usuario_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_perfil_perfil", DbType.String, p_str_usuario_perfil_perfil)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_perfil_perfil_codigo", DbType.String, p_str_usuario_perfil_perfil_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_cargo_cargo", DbType.String, p_str_usuario_cargo_cargo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_cargo_cargo_codigo", DbType.String, p_str_usuario_cargo_cargo_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_grupo_grupo", DbType.String, p_str_usuario_grupo_grupo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_grupo_grupo_codigo", DbType.String, p_str_usuario_grupo_grupo_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_zona_zona", DbType.String, p_str_usuario_zona_zona)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_zona_zona_codigo", DbType.String, p_str_usuario_zona_zona_codigo)

		Try
			l_dts_dataSet = m_db.ExecuteDataSet(l_dba_comando)
			' The answer comes from column v_count in the first row of the last result table. For
			' example, if three tables come back, Tables(2).Rows(0) is read. A last table with no
			' rows raises an exception, and its message becomes the return value.
			l_str_respuesta = l_dts_dataSet.Tables(l_dts_dataSet.Tables.Count() - 1).Rows(0).Item("v_count")
			l_dts_dataSet.Dispose()
		Catch ex As System.Exception
			l_str_respuesta = ex.Message
		End Try
		Return l_str_respuesta
	End Function

	''' <summary>
	''' Same call as f_strActualizar_seg_usuario_aux: it sends the given names and codes to
	''' ins_seg_usuario_aux and returns v_count or the error message.
	''' </summary>
	Public Function f_strInsertar_seg_usuario_aux(ByVal p_str_uid As String, ByVal p_str_usuario As String, ByVal p_str_usuario_codigo As String, ByVal p_str_usuario_perfil_perfil As String, ByVal p_str_usuario_perfil_perfil_codigo As String, ByVal p_str_usuario_cargo_cargo As String, ByVal p_str_usuario_cargo_cargo_codigo As String, ByVal p_str_usuario_grupo_grupo As String, ByVal p_str_usuario_grupo_grupo_codigo As String, ByVal p_str_usuario_zona_zona As String, ByVal p_str_usuario_zona_zona_codigo As String) As String
		Dim l_dts_dataSet As New DataSet

		Dim l_str_respuesta As String = ""
		Dim l_dba_comando As DbCommand
		l_dba_comando = m_db.GetSqlStringCommand("ins_seg_usuario_aux")
		l_dba_comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(l_dba_comando, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(l_dba_comando, "@p_usuario", DbType.String, p_str_usuario)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_codigo", DbType.String, p_str_usuario_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_perfil_perfil", DbType.String, p_str_usuario_perfil_perfil)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_perfil_perfil_codigo", DbType.String, p_str_usuario_perfil_perfil_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_cargo_cargo", DbType.String, p_str_usuario_cargo_cargo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_cargo_cargo_codigo", DbType.String, p_str_usuario_cargo_cargo_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_grupo_grupo", DbType.String, p_str_usuario_grupo_grupo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_grupo_grupo_codigo", DbType.String, p_str_usuario_grupo_grupo_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_zona_zona", DbType.String, p_str_usuario_zona_zona)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_zona_zona_codigo", DbType.String, p_str_usuario_zona_zona_codigo)

		Try
			l_dts_dataSet = m_db.ExecuteDataSet(l_dba_comando)
			' As in the update variant, the caller can't tell a v_count value from an error
			' message by type alone, since both arrive as strings.
			l_str_respuesta = l_dts_dataSet.Tables(l_dts_dataSet.Tables.Count() - 1).Rows(0).Item("v_count")
			l_dts_dataSet.Dispose()
		Catch ex As System.Exception
			l_str_respuesta = ex.Message
		End Try
		Return l_str_respuesta
	End Function

	''' <summary>
	''' Sends one user-to-equipment-catalog link, including id, uid, eid, creator, modifier and
	''' creation date, to ins_seg_usuario_catalogo_equipo. It returns the last table's v_count as
	''' text, or the exception message.
	''' </summary>
	Public Function f_strActualizar_seg_usuario_catalogo_equipo(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_usuario_catalogo_equipo As String, ByVal p_int_id_usuario As Integer, ByVal p_int_id_tipoServicio As Integer, ByVal p_int_id_catalogo_equipo As Integer) As String
		Dim l_dts_dataSet As New DataSet

		Dim l_str_respuesta As String = ""
		Dim l_dba_comando As DbCommand
		l_dba_comando = m_db.GetSqlStringCommand("ins_seg_usuario_catalogo_equipo")
		l_dba_comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(l_dba_comando, "@p_id", DbType.Int32, p_int_id)
		m_db.AddInParameter(l_dba_comando, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
		' The creation date travels as a string, so its format is whatever the caller passes in.
		m_db.AddInParameter(l_dba_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo", DbType.String, p_str_usuario_catalogo_equipo)
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, p_int_id_usuario)
		m_db.AddInParameter(l_dba_comando, "@p_id_tipoServicio", DbType.Int32, p_int_id_tipoServicio)
		m_db.AddInParameter(l_dba_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)

		Try
			l_dts_dataSet = m_db.ExecuteDataSet(l_dba_comando)
			' The v_count in the first row of the last table becomes the reply. An empty last
			' table makes the exception message the reply instead.
			l_str_respuesta = l_dts_dataSet.Tables(l_dts_dataSet.Tables.Count() - 1).Rows(0).Item("v_count")
			l_dts_dataSet.Dispose()
		Catch ex As System.Exception
			l_str_respuesta = ex.Message
		End Try
		Return l_str_respuesta
	End Function

	''' <summary>
	''' Same call as f_strActualizar_seg_usuario_catalogo_equipo: it uses the same procedure and
	''' parameters and returns v_count or the error message.
	''' </summary>
	Public Function f_strInsertar_seg_usuario_catalogo_equipo(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_usuario_catalogo_equipo As String, ByVal p_int_id_usuario As Integer, ByVal p_int_id_tipoServicio As Integer, ByVal p_int_id_catalogo_equipo As Integer) As String
		Dim l_dts_dataSet As New DataSet

		Dim l_str_respuesta As String = ""
		Dim l_dba_comando As DbCommand
		l_dba_comando = m_db.GetSqlStringCommand("ins_seg_usuario_catalogo_equipo")
		l_dba_comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(l_dba_comando, "@p_id", DbType.Int32, p_int_id)
		m_db.AddInParameter(l_dba_comando, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(l_dba_comando, "@p_eid", DbType.String, p_str_eid)
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
		m_db.AddInParameter(l_dba_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo", DbType.String, p_str_usuario_catalogo_equipo)
		m_db.AddInParameter(l_dba_comando, "@p_id_usuario", DbType.Int32, p_int_id_usuario)
		m_db.AddInParameter(l_dba_comando, "@p_id_tipoServicio", DbType.Int32, p_int_id_tipoServicio)
		m_db.AddInParameter(l_dba_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)

		Try
			l_dts_dataSet = m_db.ExecuteDataSet(l_dba_comando)
			l_str_respuesta = l_dts_dataSet.Tables(l_dts_dataSet.Tables.Count() - 1).Rows(0).Item("v_count")
			l_dts_dataSet.Dispose()
		Catch ex As System.Exception
			l_str_respuesta = ex.Message
		End Try
		Return l_str_respuesta
	End Function

	''' <summary>
	''' Sends equipment catalog link data keyed by uid, with user, service type and catalog entry
	''' given as names and codes, to ins_seg_usuario_catalogo_equipo_aux.
	''' </summary>
	Public Function f_strActualizar_seg_usuario_catalogo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_usuario_catalogo_equipo_usuario_usuario As String, ByVal p_str_usuario_catalogo_equipo_usuario_usuario_codigo As String, ByVal p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio As String, ByVal p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo As String, ByVal p_str_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo As String) As String
		Dim l_dts_dataSet As New DataSet

		Dim l_str_respuesta As String = ""
		Dim l_dba_comando As DbCommand
		l_dba_comando = m_db.GetSqlStringCommand("ins_seg_usuario_catalogo_equipo_aux")
		l_dba_comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(l_dba_comando, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo_usuario_usuario", DbType.String, p_str_usuario_catalogo_equipo_usuario_usuario)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo_usuario_usuario_codigo", DbType.String, p_str_usuario_catalogo_equipo_usuario_usuario_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo_tipoServicio_tipoServicio", DbType.String, p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo", DbType.String, p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo)

		Try
			l_dts_dataSet = m_db.ExecuteDataSet(l_dba_comando)
			' The reply is v_count from the first row of the last result table, or the exception
			' message when execution or that lookup fails.
			l_str_respuesta = l_dts_dataSet.Tables(l_dts_dataSet.Tables.Count() - 1).Rows(0).Item("v_count")
			l_dts_dataSet.Dispose()
		Catch ex As System.Exception
			l_str_respuesta = ex.Message
		End Try
		Return l_str_respuesta
	End Function

	''' <summary>
	''' Same call as f_strActualizar_seg_usuario_catalogo_equipo_aux, with identical procedure,
	''' parameters and reply handling.
	''' </summary>
	Public Function f_strInsertar_seg_usuario_catalogo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_usuario_catalogo_equipo_usuario_usuario As String, ByVal p_str_usuario_catalogo_equipo_usuario_usuario_codigo As String, ByVal p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio As String, ByVal p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo As String, ByVal p_str_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo As String) As String
		Dim l_dts_dataSet As New DataSet

		Dim l_str_respuesta As String = ""
		Dim l_dba_comando As DbCommand
		l_dba_comando = m_db.GetSqlStringCommand("ins_seg_usuario_catalogo_equipo_aux")
		l_dba_comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(l_dba_comando, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo_usuario_usuario", DbType.String, p_str_usuario_catalogo_equipo_usuario_usuario)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo_usuario_usuario_codigo", DbType.String, p_str_usuario_catalogo_equipo_usuario_usuario_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo_tipoServicio_tipoServicio", DbType.String, p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo", DbType.String, p_str_usuario_catalogo_equipo_tipoServicio_tipoServicio_codigo)
		m_db.AddInParameter(l_dba_comando, "@p_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_usuario_catalogo_equipo_catalogo_equipo_catalogo_equipo)

		Try
			l_dts_dataSet = m_db.ExecuteDataSet(l_dba_comando)
			' The dataset is disposed only when this line is reached. On an exception it is left
			' for collection and the message is returned.
			l_str_respuesta = l_dts_dataSet.Tables(l_dts_dataSet.Tables.Count() - 1).Rows(0).Item("v_count")
			l_dts_dataSet.Dispose()
		Catch ex As System.Exception
			l_str_respuesta = ex.Message
		End Try
		Return l_str_respuesta
	End Function


End Class
End Namespace
