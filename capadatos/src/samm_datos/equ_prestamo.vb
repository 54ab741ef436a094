' Maps one loan row to a serializable object and runs stored procedures through an Enterprise
' Library Database to load, insert, update and activate it, list loans, and write rows to the
' related equipment and auxiliary tables. Each public a_ field has a private m_ twin. The id
' constructor fills both from reg_equ_prestamo, and f_strActualizar later sends only the fields
' whose a_ value differs from its m_ twin. Instance methods share m_db and the modifying-user id
' given to the constructor, while the Shared methods create their own Database on each call.
' Errors raised while a write command executes come back as a message string, whereas the list and
' load methods throw an Exception that wraps the original message.
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
<System.Serializable()> Public Class equ_prestamo

#Region "Campos de la tabla"
	''' <summary>
	''' Editable loan values that callers set before f_strInsertar or f_strActualizar. Each write
	''' method reads them directly, so whatever they hold at call time is what gets sent.
	''' </summary>
	Public a_int_id As Integer = 0
	Public a_bol_active As Boolean = True
	Public a_str_prestamo As String = ""
	Public a_str_prestamo_codigo As String = ""
	''' <summary>
	''' 1/1/1900 is the value a date keeps when it was never loaded or set. The id constructor
	''' replaces it only when the column is not NULL, and f_strInsertar sends it as is otherwise.
	''' </summary>
	Public a_dat_fechaPrestamo_ff As Date = #1/1/1900#
	Public a_dat_fechaCompromiso_ff As Date = #1/1/1900#
	Public a_str_notas As String = ""
	Public a_int_id_estadoPrestamo As Integer = 0
	''' <summary>
	''' Filled only by f_str_enlazarAuxiliares, together with a_str_usuario_entrego_aux. No write
	''' method sends these display strings.
	''' </summary>
	Public a_str_estadoPrestamo_aux As String = ""
	Public a_int_id_usuario_entrego As Integer = 0
	Public a_str_usuario_entrego_aux As String = ""

	''' <summary>
	''' Snapshot of the values as loaded by the id constructor. f_strActualizar compares each a_
	''' field with its m_ twin to decide which parameters to send. Nothing in this class rewrites
	''' the snapshot after an insert or update, so it keeps the loaded or default values for the
	''' life of the instance.
	''' </summary>
	Private m_int_id As Integer = 0
	Private m_bol_active As Boolean = True
	Private m_str_prestamo As String = ""
	Private m_str_prestamo_codigo As String = ""
	Private m_dat_fechaPrestamo_ff As Date = #1/1/1900#
	Private m_dat_fechaCompromiso_ff As Date = #1/1/1900#
	Private m_str_notas As String = ""
	Private m_int_id_estadoPrestamo As Integer = 0
	Private m_str_estadoPrestamo_aux As String = ""
	Private m_int_id_usuario_entrego As Integer = 0
	Private m_str_usuario_entrego_aux As String = ""
	''' <summary>
	''' Set from the loaded row or from the arguments of f_strInsertar. They have no public field
	''' and are read back only through f_str_getUid and f_str_getEid.
	''' </summary>
	Private m_str_uid As String = ""
	Private m_str_eid As String = ""
	''' <summary>
	''' Given to each constructor and sent as the modifying user on every instance write. On insert
	''' it is also sent as the creating user.
	''' </summary>
	Private m_int_id_usuario_modifico As Integer = 0
	''' <summary>
	''' Read-only access to the values that have no public a_ field: uid, eid and the user id passed
	''' to the constructor.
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
	''' Not serialized, so a deserialized instance has m_db = Nothing. f_strInsertar, f_strActualizar
	''' and f_strActivar recreate it; the other instance methods use it as it is.
	''' </summary>
	<NonSerialized()> Dim m_db As Database
#End Region

#Region "Creador"
	' *******************************************************************************************
	' Creador de instancia. Crea la conexion y deja la instancia cargada con un valor inicial.
	' *******************************************************************************************
	Sub New(ByVal p_int_idUsuarioModifico As Integer)
		' Creates the Database from the shared connection string without reading any row. Every a_
		' field therefore equals its m_ twin at the defaults, and a later f_strActualizar sends
		' only the fields the caller has changed from those defaults.
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
	End Sub

	' *******************************************************************************************
	' Constructor de la clase. Inicializa las variables de la clase con el registro indicado
	' *******************************************************************************************
	Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		Dim v_drr_resultados As SqlClient.SqlDataReader = Nothing
		' reg_equ_prestamo is expected to return the loan's columns by name, and only its first
		' row is read.
		Dim v_cmm_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_prestamo")
		v_cmm_comando.CommandType = CommandType.StoredProcedure
		m_int_id_usuario_modifico = p_int_idUsuarioModifico

		m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, p_id)

		Try
			v_drr_resultados = m_db.ExecuteReader(v_cmm_comando)
			' When no row matches, Read returns False and the instance stays at its defaults with
			' a_int_id = 0, and no error is raised.
			If v_drr_resultados.Read() Then

				' Each column is copied only when its runtime type name is not System.DBNull. A
				' NULL column leaves both the a_ field and its m_ twin at the default; for
				' example, a NULL notas keeps both as an empty string. Setting a_ and m_ together
				' makes a freshly loaded instance count as unchanged for f_strActualizar.
				If v_drr_resultados("id").GetType().ToString() <> "System.DBNull" Then a_int_id = v_drr_resultados("id") : m_int_id = a_int_id
				' uid and eid go only to the private m_ fields, since the public surface has no a_
				' field for them.
				If v_drr_resultados("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = v_drr_resultados("uid")
				If v_drr_resultados("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = v_drr_resultados("eid")
				If v_drr_resultados("active").GetType().ToString() <> "System.DBNull" Then a_bol_active = v_drr_resultados("active") : m_bol_active = a_bol_active
				If v_drr_resultados("prestamo").GetType().ToString() <> "System.DBNull" Then a_str_prestamo = v_drr_resultados("prestamo") : m_str_prestamo = a_str_prestamo
				If v_drr_resultados("prestamo_codigo").GetType().ToString() <> "System.DBNull" Then a_str_prestamo_codigo = v_drr_resultados("prestamo_codigo") : m_str_prestamo_codigo = a_str_prestamo_codigo
				If v_drr_resultados("fechaPrestamo_ff").GetType().ToString() <> "System.DBNull" Then a_dat_fechaPrestamo_ff = v_drr_resultados("fechaPrestamo_ff") : m_dat_fechaPrestamo_ff = a_dat_fechaPrestamo_ff
				If v_drr_resultados("fechaCompromiso_ff").GetType().ToString() <> "System.DBNull" Then a_dat_fechaCompromiso_ff = v_drr_resultados("fechaCompromiso_ff") : m_dat_fechaCompromiso_ff = a_dat_fechaCompromiso_ff
				If v_drr_resultados("notas").GetType().ToString() <> "System.DBNull" Then a_str_notas = v_drr_resultados("notas") : m_str_notas = a_str_notas
				If v_drr_resultados("id_estadoPrestamo").GetType().ToString() <> "System.DBNull" Then a_int_id_estadoPrestamo = v_drr_resultados("id_estadoPrestamo") : m_int_id_estadoPrestamo = a_int_id_estadoPrestamo
				If v_drr_resultados("id_usuario_entrego").GetType().ToString() <> "System.DBNull" Then a_int_id_usuario_entrego = v_drr_resultados("id_usuario_entrego") : m_int_id_usuario_entrego = a_int_id_usuario_entrego
			End If
		Catch ex As Exception
			' The reader is closed here and again in Finally, and the IsClosed check turns the
			' second close into a no-op. The new Exception carries only the class name and the
			' original message text.
			If Not (v_drr_resultados Is Nothing) Then If Not v_drr_resultados.IsClosed Then v_drr_resultados.Close()
			Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
		Finally
			If Not (v_drr_resultados Is Nothing) Then If Not v_drr_resultados.IsClosed Then v_drr_resultados.Close()
		End Try
	End Sub
#End Region

#Region "Modificadores"

	' *******************************************************************************************
	' Función que actualiza un registro en la base de datos
	' Params: Transaccion
	' -----------------------------
	' Retorno: Retorna una cadena vacía si se actualizó
	' En caso de error retorna el error            Error Implicito de base de datos...
	' *******************************************************************************************
	Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
		' Builds an update that always carries @p_id and the modifying user, plus one parameter
		' for each field whose a_ value differs from its m_ twin. Example: the row loads with
		' notas "A", the caller sets a_str_notas = "B" and changes nothing else, so the command
		' holds @p_id, @p_notas = "B" and @p_id_usuario_Modifico. Returns an empty string when
		' execution raises no exception, otherwise the exception message.
		Dim v_int_registrosActualizados As Integer
		Dim v_str_resultado As String = ""
		' m_db is Nothing after deserialization, so it is recreated before the command is built.
		If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		Dim v_cmm_comando As Common.DbCommand = m_db.GetSqlStringCommand("upd_equ_prestamo")

		v_cmm_comando.CommandType = CommandType.StoredProcedure

		' a_int_id selects the row, so it must hold the loaded or inserted id. On an instance
		' built with the user-only constructor it is 0.
		m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, a_int_id)
		' Because the m_ snapshot is not refreshed after a successful call, calling this method
		' again sends the same changed fields again.
		If a_bol_active <> m_bol_active Then m_db.AddInParameter(v_cmm_comando, "@p_active", DbType.Boolean, a_bol_active)
		If a_str_prestamo <> m_str_prestamo Then m_db.AddInParameter(v_cmm_comando, "@p_prestamo", DbType.String, a_str_prestamo)
		If a_str_prestamo_codigo <> m_str_prestamo_codigo Then m_db.AddInParameter(v_cmm_comando, "@p_prestamo_codigo", DbType.String, a_str_prestamo_codigo)
		If a_dat_fechaPrestamo_ff <> m_dat_fechaPrestamo_ff Then m_db.AddInParameter(v_cmm_comando, "@p_fechaPrestamo_ff", DbType.DateTime, a_dat_fechaPrestamo_ff)
		If a_dat_fechaCompromiso_ff <> m_dat_fechaCompromiso_ff Then m_db.AddInParameter(v_cmm_comando, "@p_fechaCompromiso_ff", DbType.DateTime, a_dat_fechaCompromiso_ff)
		If a_str_notas <> m_str_notas Then m_db.AddInParameter(v_cmm_comando, "@p_notas", DbType.String, a_str_notas)
		If a_int_id_estadoPrestamo <> m_int_id_estadoPrestamo Then m_db.AddInParameter(v_cmm_comando, "@p_id_estadoPrestamo", DbType.Int32, a_int_id_estadoPrestamo)
		If a_int_id_usuario_entrego <> m_int_id_usuario_entrego Then m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_entrego", DbType.Int32, a_int_id_usuario_entrego)
		' The modifying user is always added, so even when no field has changed the procedure
		' still receives the id and the user.
		m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
			' With a transaction, the command runs on that transaction's connection and the caller
			' decides whether to commit or roll back. Without one, it runs on its own connection.
			If p_trn Is Nothing Then
				v_int_registrosActualizados = m_db.ExecuteNonQuery(v_cmm_comando)
			Else
				v_int_registrosActualizados = m_db.ExecuteNonQuery(v_cmm_comando, p_trn)
			End If
		Catch ex As Exception

			v_str_resultado = ex.Message
		End Try
		Return v_str_resultado
	End Function

	' *******************************************************************************************
	' Función que inserta un registro en la base de datos
	' Params: Transaccion
	' -----------------------------
	' Retorno: Retorna una cadena vacía si se insertó
	' Si no se insertó, retorna un mensaje         No se insertó el registro
	' En caso de error retorna el error            Error Implicito de base de datos...
	' *******************************************************************************************
	Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
		' Sends every editable field except active, plus uid, eid and the constructor's user as
		' both creator and modifier. The procedure is expected to return the new id in its first
		' row. Returns an empty string on success, a fixed message when no row comes back, or the
		' exception message.
		If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		Dim v_drr_resultados As SqlClient.SqlDataReader = Nothing
		Dim v_cmm_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_prestamo")
		Dim v_str_resultado As String = ""
		' uid and eid are stored before execution, so they stay set on the instance even when the
		' insert fails.
		m_str_eid = p_str_eid
		m_str_uid = p_str_uid
		v_cmm_comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_cmm_comando, "@p_uid", DbType.String, m_str_uid)
		m_db.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, m_str_eid)
		' No active parameter is sent, so the procedure decides the initial active state.
		m_db.AddInParameter(v_cmm_comando, "@p_prestamo", DbType.String, a_str_prestamo)
		m_db.AddInParameter(v_cmm_comando, "@p_prestamo_codigo", DbType.String, a_str_prestamo_codigo)
		m_db.AddInParameter(v_cmm_comando, "@p_fechaPrestamo_ff", DbType.DateTime, a_dat_fechaPrestamo_ff)
		m_db.AddInParameter(v_cmm_comando, "@p_fechaCompromiso_ff", DbType.DateTime, a_dat_fechaCompromiso_ff)
		m_db.AddInParameter(v_cmm_comando, "@p_notas", DbType.String, a_str_notas)
		m_db.AddInParameter(v_cmm_comando, "@p_id_estadoPrestamo", DbType.Int32, a_int_id_estadoPrestamo)
		m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_entrego", DbType.Int32, a_int_id_usuario_entrego)
		m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
		m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
			If p_trn Is Nothing Then
				v_drr_resultados = m_db.ExecuteReader(v_cmm_comando)
			Else
				v_drr_resultados = m_db.ExecuteReader(v_cmm_comando, p_trn)
			End If
			' Only a_int_id receives the new id, while m_int_id and the rest of the snapshot keep
			' their earlier values. Example: on a fresh instance whose insert returns id 42,
			' a_int_id becomes 42 and m_int_id stays 0.
			If v_drr_resultados.Read() Then
				a_int_id = v_drr_resultados("id")
			Else
				v_str_resultado = "No se insertó el registro"
			End If
		Catch ex As Exception
			v_str_resultado = ex.Message
		Finally
			' The reader is closed whether the insert succeeded, returned no row or failed.
			If Not v_drr_resultados Is Nothing Then If Not v_drr_resultados.IsClosed Then v_drr_resultados.Close()
		End Try
		Return v_str_resultado
	End Function

	' *******************************************************************************************
	' Función que activa o inactiva un registro en la base de datos
	' Params: Transaccion
	' ------------------------------
	' Retorno: Retorna una cadena vacía si se actualizó
	' En caso de error retorna el error            Error Implicito de base de datos...
	' *******************************************************************************************
	Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
		' Sends a_int_id, a_bol_active and the current user unconditionally, ignoring the m_
		' snapshot. The same call therefore activates or deactivates depending on a_bol_active.
		' Errors come back as a message prefixed with the class and method names.
		Dim v_int_registrosActualizados As Integer
		Dim v_str_resultado As String = ""
		If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		Dim v_cmm_comando As Common.DbCommand = m_db.GetSqlStringCommand("act_equ_prestamo")

		v_cmm_comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, a_int_id)
		m_db.AddInParameter(v_cmm_comando, "@p_active", DbType.Boolean, a_bol_active)
		m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
			If p_trn Is Nothing Then
				v_int_registrosActualizados = m_db.ExecuteNonQuery(v_cmm_comando)
			Else
				v_int_registrosActualizados = m_db.ExecuteNonQuery(v_cmm_comando, p_trn)
			End If
		Catch ex As Exception
			v_str_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
		End Try
		Return v_str_resultado
	End Function

	' *******************************************************************************************
	' Función que Activa o desactiva un registro en la base de datos
	' -----------------------------------------------------------------------------------------------------------------------------------
	' Parametros
	'   p_int_id            = Identificador del préstamo
	'   p_bol_active        = Si el parámetro es 0, marca el registro como 0 - Inactivo, En caso contrario, 1 - Activo
	'   p_int_idUsuario     = Identificador del usuario que activa o inactiva el registro
	'   p_trn               = Transacción
	' -----------------------------------------------------------------------------------------------------------------------------------
	' Retorno
	'   Retorna una cadena vacía si se activó o inactivó.
	'   En caso de error retorna el error
	' -----------------------------------------------------------------------------------------------------------------------------------
	Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
		' Shared counterpart of f_strActivar for callers that hold only an id. It takes the id and
		' flag as strings and needs no loaded instance.
		Dim v_int_registrosActualizados As Integer
		Dim v_str_resultado As String = ""
		' A new Database is created on each call, because a Shared method has no instance m_db.
		Dim v_db_baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		Dim v_cmm_comando As Common.DbCommand = v_db_baseDatos.GetSqlStringCommand("act_equ_prestamo")
		v_cmm_comando.CommandType = CommandType.StoredProcedure

		' CInt runs before the Try, so a non-numeric id raises an exception to the caller instead
		' of returning a message. For example, "15" becomes 15.
		v_db_baseDatos.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, CInt(p_int_id))
		' Only the exact string "0" gives False. Any other value, including "1", "false" or an
		' empty string, gives True.
		v_db_baseDatos.AddInParameter(v_cmm_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
		v_db_baseDatos.AddInParameter(v_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

		Try
			If p_trn Is Nothing Then
				v_int_registrosActualizados = v_db_baseDatos.ExecuteNonQuery(v_cmm_comando)
			Else
				v_int_registrosActualizados = v_db_baseDatos.ExecuteNonQuery(v_cmm_comando, p_trn)
			End If
		Catch ex As Exception
			' The message carries only the method name and, unlike f_strActivar, no class name.
			v_str_resultado = " - f_strActivarXID : " + ex.Message
		End Try
		Return v_str_resultado
	End Function

#End Region
#Region "Listas"

	' *******************************************************************************************
	' Función que obtiene la informacion de la tabla equ_prestamo
	' Retorna un datatable con los registros que cumplen el filtro
	' Filtro, orden y campos opcionales, se pueden mandar vacíos para traer todos los registros
	' En caso de error retorna el error
	' *******************************************************************************************
	Shared Function f_dttequ_prestamos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As Data.DataTable
		' Returns the first result table renamed to equ_prestamo. An empty eid selects
		' sel_equ_prestamos; any other value selects the _m variant and passes eid to it.
		Dim v_dtt_datos As New Data.DataSet
		Dim v_cmm_comando As Common.DbCommand
		Dim v_db_baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		If p_str_eid = "" Then
			v_cmm_comando = v_db_baseDatos.GetSqlStringCommand("sel_equ_prestamos")
		Else
			v_cmm_comando = v_db_baseDatos.GetSqlStringCommand("sel_equ_prestamos_m")
			v_db_baseDatos.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		v_cmm_comando.CommandType = CommandType.StoredProcedure

		' An empty filter, order or field list is left out of the command, so the procedure's own
		' default applies. The strings are passed only as parameter values, and how they are used
		' is up to the procedure.
		If p_str_filtro <> "" Then v_db_baseDatos.AddInParameter(v_cmm_comando, "@p_filtro", DbType.String, p_str_filtro)
		If p_str_orden <> "" Then v_db_baseDatos.AddInParameter(v_cmm_comando, "@p_orden", DbType.String, p_str_orden)
		If p_str_campos <> "" Then v_db_baseDatos.AddInParameter(v_cmm_comando, "@p_campos", DbType.String, p_str_campos)

		Try
			v_dtt_datos = v_db_baseDatos.ExecuteDataSet(v_cmm_comando)
			v_dtt_datos.Tables(0).TableName = "equ_prestamo"
			Return v_dtt_datos.Tables(0)
		Catch ex As Exception
			' Failures are thrown rather than returned, with the method name prefixed to the
			' message.
			Throw New Exception("f_dttequ_prestamos : " + ex.Message)
		End Try
	End Function
	' *******************************************************************************************
	' Función que obtiene la información de la tabla equ_prestamo
	' Retorna todos los registros de la tabla equ_prestamo
	' En caso de error retorna el error
	' *******************************************************************************************
	Shared Function f_dttListaequ_prestamos(ByVal p_str_eid As String) As Data.DataTable
		' Makes the same eid choice as f_dttequ_prestamos but sends no filter, order or field
		' parameters.
		Dim v_dtt_datos As New Data.DataSet
		Dim v_cmm_comando As Common.DbCommand
		Dim v_db_baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		If p_str_eid = "" Then
			v_cmm_comando = v_db_baseDatos.GetSqlStringCommand("lis_equ_prestamos")
		Else
			v_cmm_comando = v_db_baseDatos.GetSqlStringCommand("lis_equ_prestamos_m")
			v_db_baseDatos.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
		End If

		v_cmm_comando.CommandType = CommandType.StoredProcedure

		Try
			v_dtt_datos = v_db_baseDatos.ExecuteDataSet(v_cmm_comando)
			v_dtt_datos.Tables(0).TableName = "equ_prestamo"
			Return v_dtt_datos.Tables(0)
		Catch ex As Exception
			Throw New Exception(" - f_dttListaequ_prestamos : " + ex.Message)
		End Try
	End Function

	' *******************************************************************************************
	' Función que obtiene los elementos enlazados a otras tablas de los equ_prestamos
	' *******************************************************************************************
	Sub f_str_enlazarAuxiliares()
		' Fills the two _aux display strings for the loan in a_int_id, so it must run after that
		' id is loaded or inserted.
		Dim v_dst_auxiliar As New DataSet
		Dim v_cmm_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_prestamo_aux")

		v_cmm_comando.CommandType = CommandType.StoredProcedure


		m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, a_int_id)

		Try
			v_dst_auxiliar = m_db.ExecuteDataSet(v_cmm_comando)
			' Values are copied only when the procedure returns exactly one table with exactly one
			' row. Any other result shape leaves both strings unchanged and raises no error.
			If v_dst_auxiliar.Tables.Count = 1 Then
				If v_dst_auxiliar.Tables(0).Rows.Count = 1 Then
					a_str_estadoPrestamo_aux = v_dst_auxiliar.Tables(0).Rows(0)("estadoPrestamo")
					a_str_usuario_entrego_aux = v_dst_auxiliar.Tables(0).Rows(0)("usuario_entrego")
				End If
			End If
		Catch ex As Exception
			Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
		End Try
	End Sub

	' *******************************************************************************************
	' Función que obtiene los equipos del préstamo
	' Retorna un datatable con los equipos del préstamo actual
	' En caso de error retorna el error
	' *******************************************************************************************
	Function f_dtt_prestamo_equipos(ByVal p_str_eid As String) As System.Data.DataTable
		' Returns the equipment rows for the loan in a_int_id, choosing the procedure by eid as
		' f_dttequ_prestamos does. The table is renamed equ_prestamo, like the other lists.
		Dim v_dtt_datos As New DataSet
		Dim v_cmm_comando As Common.DbCommand
		If p_str_eid = "" Then
			v_cmm_comando = m_db.GetSqlStringCommand("sel_equ_prestamo_equiposXprestamo")
		Else
			v_cmm_comando = m_db.GetSqlStringCommand("sel_equ_prestamo_equiposXprestamo_m")
			m_db.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		v_cmm_comando.CommandType = CommandType.StoredProcedure
		' @p_id_prestamo comes from a_int_id, so an instance whose id is still 0 queries loan 0.
		m_db.AddInParameter(v_cmm_comando, "@p_id_prestamo", DbType.Int32, a_int_id)
		Try
			v_dtt_datos = m_db.ExecuteDataSet(v_cmm_comando)
			v_dtt_datos.Tables(0).TableName = "equ_prestamo"
			Return v_dtt_datos.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType().Name + " - f_dttprestamo_equipo : " + ex.Message)
		End Try
	End Function

	' *******************************************************************************************
	' Función que obtiene las trazabilidades del préstamo
	' Retorna un datatable con las trazabilidades del préstamo actual
	' En caso de error retorna el error
	' *******************************************************************************************
	Function f_dtt_trazabilidades(ByVal p_str_eid As String) As System.Data.DataTable
		' Follows the same pattern as f_dtt_prestamo_equipos, calling the traceability procedures
		' for the loan in a_int_id.
		Dim v_dtt_datos As New DataSet
		Dim v_cmm_comando As Common.DbCommand
		If p_str_eid = "" Then
			v_cmm_comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXprestamo")
		Else
			v_cmm_comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXprestamo_m")
			m_db.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
		End If
		v_cmm_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(v_cmm_comando, "@p_id_prestamo", DbType.Int32, a_int_id)
		Try
			v_dtt_datos = m_db.ExecuteDataSet(v_cmm_comando)
			v_dtt_datos.Tables(0).TableName = "equ_prestamo"
			Return v_dtt_datos.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType().Name + " - f_dtttrazabilidad : " + ex.Message)
		End Try
	End Function


#End Region

#Region "equ_prestamo_aux"
	' *******************************************************************************************
	' Función que actualiza un registro en la tabla equ_prestamo_aux
	' En caso de error retorna el error
	'
	' p_str_uid - Uid
	' p_str_prestamo - Préstamo
	' p_str_prestamo_codigo - Código
	' p_str_prestamo_estadoPrestamo_estadoPrestamo - Estado Préstamo
	' p_str_prestamo_estadoPrestamo_estadoPrestamo_codigo - Código
	' p_str_prestamo_usuario_entrego_usuario - Usuario
	' p_str_prestamo_usuario_entrego_usuario_codigo - Código
	' *******************************************************************************************
	Function f_strActualizar_equ_prestamo_aux(ByVal p_str_uid As String, ByVal p_str_prestamo As String, ByVal p_str_prestamo_codigo As String, ByVal p_str_prestamo_estadoPrestamo_estadoPrestamo As String, ByVal p_str_prestamo_estadoPrestamo_estadoPrestamo_codigo As String, ByVal p_str_prestamo_usuario_entrego_usuario As String, ByVal p_str_prestamo_usuario_entrego_usuario_codigo As String) As String
		' Sends the seven strings to ins_equ_prestamo_aux and returns either the v_count value of
		' the first row of the last result table, converted to String, or the exception message.
		' Both outcomes are plain strings, so callers can tell them apart only by content.
		Dim v_dts_datos As New DataSet
		Dim v_dblNumRegistros As String = ""
		Dim v_cmm_sqlComand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_prestamo_aux")

		v_cmm_sqlComand.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_cmm_sqlComand, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo", DbType.String, p_str_prestamo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_codigo", DbType.String, p_str_prestamo_codigo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_estadoPrestamo_estadoPrestamo", DbType.String, p_str_prestamo_estadoPrestamo_estadoPrestamo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_estadoPrestamo_estadoPrestamo_codigo", DbType.String, p_str_prestamo_estadoPrestamo_estadoPrestamo_codigo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_usuario_entrego_usuario", DbType.String, p_str_prestamo_usuario_entrego_usuario)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_usuario_entrego_usuario_codigo", DbType.String, p_str_prestamo_usuario_entrego_usuario_codigo)

		Try
			v_dts_datos = m_db.ExecuteDataSet(v_cmm_sqlComand)
			' Tables.Count - 1 picks the last table, so any result sets returned before it are
			' ignored. If no table or no row comes back, the indexing throws and the exception
			' message is returned instead.
			v_dblNumRegistros = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0)("v_count")
			v_dts_datos.Dispose()
		Catch ex As Exception
			v_dblNumRegistros = ex.Message
		End Try
		Return v_dblNumRegistros
	End Function

	' *******************************************************************************************
	' Función que inserta un registro en la tabla equ_prestamo_aux
	' En caso de error retorna el error
	'
	' p_str_uid - Uid
	' p_str_prestamo - Préstamo
	' p_str_prestamo_codigo - Código
	' p_str_prestamo_estadoPrestamo_estadoPrestamo - Estado Préstamo
	' p_str_prestamo_estadoPrestamo_estadoPrestamo_codigo - Código
	' p_str_prestamo_usuario_entrego_usuario - Usuario
	' p_str_prestamo_usuario_entrego_usuario_codigo - Código
	' *******************************************************************************************
	Function f_strInsertar_equ_prestamo_aux(ByVal p_str_uid As String, ByVal p_str_prestamo As String, ByVal p_str_prestamo_codigo As String, ByVal p_str_prestamo_estadoPrestamo_estadoPrestamo As String, ByVal p_str_prestamo_estadoPrestamo_estadoPrestamo_codigo As String, ByVal p_str_prestamo_usuario_entrego_usuario As String, ByVal p_str_prestamo_usuario_entrego_usuario_codigo As String) As String
		' Builds the same command as f_strActualizar_equ_prestamo_aux and returns v_count or the
		' error message in the same way.
		Dim v_dts_datos As New DataSet
		Dim v_dblNumRegistros As String = ""
		Dim v_cmm_sqlComand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_prestamo_aux")

		v_cmm_sqlComand.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_cmm_sqlComand, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo", DbType.String, p_str_prestamo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_codigo", DbType.String, p_str_prestamo_codigo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_estadoPrestamo_estadoPrestamo", DbType.String, p_str_prestamo_estadoPrestamo_estadoPrestamo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_estadoPrestamo_estadoPrestamo_codigo", DbType.String, p_str_prestamo_estadoPrestamo_estadoPrestamo_codigo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_usuario_entrego_usuario", DbType.String, p_str_prestamo_usuario_entrego_usuario)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_usuario_entrego_usuario_codigo", DbType.String, p_str_prestamo_usuario_entrego_usuario_codigo)

		Try
			v_dts_datos = m_db.ExecuteDataSet(v_cmm_sqlComand)
			v_dblNumRegistros = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0)("v_count")
			v_dts_datos.Dispose()
		Catch ex As Exception
			v_dblNumRegistros = ex.Message
		End Try
		Return v_dblNumRegistros
	End Function


#End Region

#Region "equ_prestamo_equipo"


	' *******************************************************************************************
	' Función que actualiza un registro en la tabla equ_prestamo_equipo
	' En caso de error retorna el error
	' *******************************************************************************************
	Function f_strActualizar_equ_prestamo_equipo(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_prestamo_equipo As String, ByVal p_str_fechaDevolucion_ff As String, ByVal p_int_id_prestamo As Integer, ByVal p_int_id_equipo As Integer) As String
		' Sends one loan-equipment row to ins_equ_prestamo_equipo, taking ids and users from the
		' arguments rather than from this instance's fields. The creation and return dates go as
		' strings, so their format is whatever the caller passes. Returns v_count from the last
		' result table as a string, or the exception message.
		Dim v_dts_datos As New DataSet
		Dim v_dblNumRegistros As String = ""
		Dim v_cmm_sqlComand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_prestamo_equipo")

		v_cmm_sqlComand.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_cmm_sqlComand, "@p_id", DbType.Int32, p_int_id)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_eid", DbType.String, p_str_eid)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo", DbType.String, p_str_prestamo_equipo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_fechaDevolucion_ff", DbType.String, p_str_fechaDevolucion_ff)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_id_prestamo", DbType.Int32, p_int_id_prestamo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_id_equipo", DbType.Int32, p_int_id_equipo)

		Try
			v_dts_datos = m_db.ExecuteDataSet(v_cmm_sqlComand)
			v_dblNumRegistros = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0)("v_count")
			v_dts_datos.Dispose()
		Catch ex As Exception
			v_dblNumRegistros = ex.Message
		End Try
		Return v_dblNumRegistros
	End Function

	' *******************************************************************************************
	' Función que inserta un registro en la tabla equ_prestamo_equipo
	' En caso de error retorna el error
	' *******************************************************************************************
	Function f_strInsertar_equ_prestamo_equipo(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_prestamo_equipo As String, ByVal p_str_fechaDevolucion_ff As String, ByVal p_int_id_prestamo As Integer, ByVal p_int_id_equipo As Integer) As String
		' Uses the same command and the same result handling as
		' f_strActualizar_equ_prestamo_equipo.
		Dim v_dts_datos As New DataSet
		Dim v_dblNumRegistros As String = ""
		Dim v_cmm_sqlComand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_prestamo_equipo")

		v_cmm_sqlComand.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_cmm_sqlComand, "@p_id", DbType.Int32, p_int_id)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_eid", DbType.String, p_str_eid)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo", DbType.String, p_str_prestamo_equipo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_fechaDevolucion_ff", DbType.String, p_str_fechaDevolucion_ff)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_id_prestamo", DbType.Int32, p_int_id_prestamo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_id_equipo", DbType.Int32, p_int_id_equipo)

		Try
			v_dts_datos = m_db.ExecuteDataSet(v_cmm_sqlComand)
			v_dblNumRegistros = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0)("v_count")
			v_dts_datos.Dispose()
		Catch ex As Exception
			v_dblNumRegistros = ex.Message
		End Try
		Return v_dblNumRegistros
	End Function


#End Region
#Region "equ_prestamo_equipo_aux"
	' *******************************************************************************************
	' Función que actualiza un registro en la tabla equ_prestamo_equipo_aux
	' En caso de error retorna el error
	'
	' p_str_uid - Uid
	' p_str_prestamo_equipo_prestamo_prestamo - Préstamo
	' p_str_prestamo_equipo_prestamo_prestamo_codigo - Código
	' p_str_prestamo_equipo_equipo_equipo - Equipo
	' p_str_prestamo_equipo_equipo_equipo_codigo - Código
	' p_str_prestamo_equipo_equipo_equipo_serial - Serial
	' *******************************************************************************************
	Function f_strActualizar_equ_prestamo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_prestamo_equipo_prestamo_prestamo As String, ByVal p_str_prestamo_equipo_prestamo_prestamo_codigo As String, ByVal p_str_prestamo_equipo_equipo_equipo As String, ByVal p_str_prestamo_equipo_equipo_equipo_codigo As String, ByVal p_str_prestamo_equipo_equipo_equipo_serial As String) As String
		' Sends six display strings, keyed by uid, to ins_equ_prestamo_equipo_aux. Returns v_count
		' from the first row of the last result table, or the exception message.
		Dim v_dts_datos As New DataSet
		Dim v_dblNumRegistros As String = ""
		Dim v_cmm_sqlComand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_prestamo_equipo_aux")

		v_cmm_sqlComand.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_cmm_sqlComand, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo_prestamo_prestamo", DbType.String, p_str_prestamo_equipo_prestamo_prestamo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo_prestamo_prestamo_codigo", DbType.String, p_str_prestamo_equipo_prestamo_prestamo_codigo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo_equipo_equipo", DbType.String, p_str_prestamo_equipo_equipo_equipo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo_equipo_equipo_codigo", DbType.String, p_str_prestamo_equipo_equipo_equipo_codigo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo_equipo_equipo_serial", DbType.String, p_str_prestamo_equipo_equipo_equipo_serial)

		Try
			v_dts_datos = m_db.ExecuteDataSet(v_cmm_sqlComand)
			v_dblNumRegistros = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0)("v_count")
			v_dts_datos.Dispose()
		Catch ex As Exception
			v_dblNumRegistros = ex.Message
		End Try
		Return v_dblNumRegistros
	End Function

	' *******************************************************************************************
	' Función que inserta un registro en la tabla equ_prestamo_equipo_aux
	' En caso de error retorna el error
	'
	' p_str_uid - Uid
	' p_str_prestamo_equipo_prestamo_prestamo - Préstamo
	' p_str_prestamo_equipo_prestamo_prestamo_codigo - Código
	' p_str_prestamo_equipo_equipo_equipo - Equipo
	' p_str_prestamo_equipo_equipo_equipo_codigo - Código
	' p_str_prestamo_equipo_equipo_equipo_serial - Serial
	' *******************************************************************************************
	Function f_strInsertar_equ_prestamo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_prestamo_equipo_prestamo_prestamo As String, ByVal p_str_prestamo_equipo_prestamo_prestamo_codigo As String, ByVal p_str_prestamo_equipo_equipo_equipo As String, ByVal p_str_prestamo_equipo_equipo_equipo_codigo As String, ByVal p_str_prestamo_equipo_equipo_equipo_serial As String) As String
		' Uses the same command and the same result handling as
		' f_strActualizar_equ_prestamo_equipo_aux.
		Dim v_dts_datos As New DataSet
		Dim v_dblNumRegistros As String = ""
		Dim v_cmm_sqlComand As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_prestamo_equipo_aux")

		v_cmm_sqlComand.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(v_cmm_sqlComand, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo_prestamo_prestamo", DbType.String, p_str_prestamo_equipo_prestamo_prestamo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo_prestamo_prestamo_codigo", DbType.String, p_str_prestamo_equipo_prestamo_prestamo_codigo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo_equipo_equipo", DbType.String, p_str_prestamo_equipo_equipo_equipo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo_equipo_equipo_codigo", DbType.String, p_str_prestamo_equipo_equipo_equipo_codigo)
		m_db.AddInParameter(v_cmm_sqlComand, "@p_prestamo_equipo_equipo_equipo_serial", DbType.String, p_str_prestamo_equipo_equipo_equipo_serial)

		Try
			v_dts_datos = m_db.ExecuteDataSet(v_cmm_sqlComand)
			v_dblNumRegistros = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0)("v_count")
			v_dts_datos.Dispose()
		Catch ex As Exception
			v_dblNumRegistros = ex.Message
		End Try
		Return v_dblNumRegistros
	End Function

#End Region

End Class
End Namespace
