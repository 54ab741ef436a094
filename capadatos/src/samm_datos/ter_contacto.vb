' Loads, saves, activates and lists contact records through stored procedures, and fetches the
' contact's related document, branch and comment rows. Callers fill the public a_ fields. The key
' constructor also copies the loaded values into a private m_ snapshot, which f_strActualizar
' compares against so it sends only changed columns. f_strInsertar sends every field and stores
' the returned key back in a_int_id. The write methods report failure by returning the exception
' message, and an empty string means success. The listing and lookup methods throw a new exception
' whose message names the method.
Imports System.Data.Common
Namespace capadatos.samm_datos
	''' <summary>
	''' Callers set the public a_ fields directly. Every instance method that works on one record
	''' reads its key from a_int_id, so that field must hold the record key before f_strActualizar,
	''' f_strActivar, f_str_enlazarAuxiliares or the three per-contact listings are called.
	''' </summary>
	<Serializable()> _
	Public Class ter_contacto
		''' <summary>
		''' Stays 0 until the key constructor finds a row or f_strInsertar reads back the new key.
		''' With 0, updates and lookups are sent for key 0.
		''' </summary>
		Public a_int_id As Integer = 0 	'llave primaria
		''' <summary>
		''' f_strActualizar sends this only when it differs from the snapshot, and f_strActivar
		''' always sends it. f_strInsertar never passes it, so the procedure decides the initial
		''' state.
		''' </summary>
		Public a_bol_active As Boolean = True 	'requerido
		Public a_str_contacto As String = "" 	'requerido
		Public a_str_contacto_codigo As String = "" 	'requerido
		Public a_str_telefono As String = "" 	'requerido
		Public a_str_Fax As String = "" 	'requerido
		Public a_str_Email As String = "" 	'requerido
		Public a_str_Direccion As String = "" 	'requerido
		Public a_str_telefonoMovil As String = "" 	'requerido
		Public a_int_id_tercero As Integer = 0 	'requerido
		''' <summary>
		''' The three _aux text fields are not read by the key constructor and are never sent by
		''' insert or update; only f_str_enlazarAuxiliares fills them, from the key in a_int_id.
		''' </summary>
		Public a_str_tercero_aux As String = "" 	'requerido
		Public a_int_id_usuario As Integer = 0 	'requerido
		Public a_str_usuario_aux As String = "" 	'requerido
		Public a_str_cargo As String = "" 	'requerido
		Public a_str_codigoAcceso As String = ""
		Public a_int_id_cargoContacto As Integer = 0 	'requerido
		Public a_str_cargoContacto_aux As String = "" 	'requerido
		Public a_bol_accesoActivo As Boolean = True 	'requerido

		''' <summary>
		''' The m_ fields hold the values last read from the database. f_strActualizar compares each
		''' a_ field against its m_ twin to decide which parameters to send. A successful
		''' f_strActualizar copies the sent a_ fields into m_, so a later update compares against
		''' the values last written.
		''' </summary>
		Private m_int_id As Integer = 0 'identifica la ultima llave usada
		Private m_bol_active As Boolean = True
		Private m_str_contacto As String = ""
		Private m_str_contacto_codigo As String = ""
		Private m_str_telefono As String = ""
		Private m_str_Fax As String = ""
		Private m_str_Email As String = ""
		Private m_str_Direccion As String = ""
		Private m_str_telefonoMovil As String = ""
		Private m_int_id_tercero As Integer = 0
		Private m_str_tercero_aux As String = ""
		Private m_int_id_usuario As Integer = 0
		Private m_str_usuario_aux As String = ""
		Private m_str_cargo As String = ""
		Private m_str_codigoAcceso As String = ""
		Private m_int_id_cargoContacto As Integer = 0
		Private m_str_cargoContacto_aux As String = ""
		Private m_bol_accesoActivo As Boolean = True
		''' <summary>
		''' Set from the uid and eid columns by the key constructor, or from the arguments of
		''' f_strInsertar; otherwise they stay "".
		''' </summary>
		Private m_str_uid As String = ""
		Private m_str_eid As String = ""
		''' <summary>
		''' Given by either constructor. It is sent as the modifying user by f_strActualizar and
		''' f_strActivar, and as both creator and modifier by f_strInsertar.
		''' </summary>
		Private m_int_id_usuario_modifico As Integer = 0

		''' <summary>
		''' Not serialized, so an instance rebuilt from serialization has m_db set to Nothing. The
		''' instance methods recreate it before use.
		''' </summary>
		<NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database 'representa la base

		''' <summary>
		''' Returns the uid as loaded by the key constructor or as passed to the last f_strInsertar,
		''' else "".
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
		''' Builds an empty instance for a new record: every field keeps its default and the
		''' snapshot equals those defaults.
		''' </summary>
		Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
			m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
			m_int_id_usuario_modifico = p_int_idUsuarioModifico
		End Sub

		''' <summary>
		''' Obtener la tercero enviando la llave primaria.
		''' </summary>
		''' <param name="p_id">Llave primaria</param>
		Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
			' The database object is created before anything else because the reader below needs
			' it. This also covers instances that were never deserialized.
			m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

			Dim v_datoLeer As SqlClient.SqlDataReader = Nothing
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("reg_ter_contacto")
			v_db_comando.CommandType = CommandType.StoredProcedure
			m_int_id_usuario_modifico = p_int_idUsuarioModifico

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_id", DbType.Int32, p_id)

			Try
				v_datoLeer = m_db.ExecuteReader(v_db_comando)
				' Only the first row is read. If the procedure returns no row, no error is raised
				' and every field keeps its default, so a_int_id stays 0; callers can test that to
				' detect a missing record.
				If v_datoLeer.Read Then
					'los datos se pasan a los atributos (private y pubicos)
					If v_datoLeer.Item("id").GetType().ToString <> "System.DBNull" Then : a_int_id = v_datoLeer.Item("id") : m_int_id = a_int_id : End If
					' uid and eid go only into private fields; they can be read through the
					' getters but are never sent by f_strActualizar.
					If v_datoLeer.Item("uid").GetType().ToString <> "System.DBNull" Then : m_str_uid = v_datoLeer.Item("uid") : End If
					If v_datoLeer.Item("eid").GetType().ToString <> "System.DBNull" Then : m_str_eid = v_datoLeer.Item("eid") : End If
					If v_datoLeer.Item("active").GetType().ToString <> "System.DBNull" Then : a_bol_active = v_datoLeer.Item("active") : m_bol_active = a_bol_active : End If
					If v_datoLeer.Item("contacto").GetType().ToString <> "System.DBNull" Then : a_str_contacto = v_datoLeer.Item("contacto") : m_str_contacto = a_str_contacto : End If
					If v_datoLeer.Item("contacto_codigo").GetType().ToString <> "System.DBNull" Then : a_str_contacto_codigo = v_datoLeer.Item("contacto_codigo") : m_str_contacto_codigo = a_str_contacto_codigo : End If
					If v_datoLeer.Item("telefono").GetType().ToString <> "System.DBNull" Then : a_str_telefono = v_datoLeer.Item("telefono") : m_str_telefono = a_str_telefono : End If
					If v_datoLeer.Item("Fax").GetType().ToString <> "System.DBNull" Then : a_str_Fax = v_datoLeer.Item("Fax") : m_str_Fax = a_str_Fax : End If
					If v_datoLeer.Item("Email").GetType().ToString <> "System.DBNull" Then : a_str_Email = v_datoLeer.Item("Email") : m_str_Email = a_str_Email : End If
					If v_datoLeer.Item("Direccion").GetType().ToString <> "System.DBNull" Then : a_str_Direccion = v_datoLeer.Item("Direccion") : m_str_Direccion = a_str_Direccion : End If
					If v_datoLeer.Item("telefonoMovil").GetType().ToString <> "System.DBNull" Then : a_str_telefonoMovil = v_datoLeer.Item("telefonoMovil") : m_str_telefonoMovil = a_str_telefonoMovil : End If
					If v_datoLeer.Item("id_tercero").GetType().ToString <> "System.DBNull" Then : a_int_id_tercero = v_datoLeer.Item("id_tercero") : m_int_id_tercero = a_int_id_tercero : End If
					If v_datoLeer.Item("id_usuario").GetType().ToString <> "System.DBNull" Then : a_int_id_usuario = v_datoLeer.Item("id_usuario") : m_int_id_usuario = a_int_id_usuario : End If
					If v_datoLeer.Item("cargo").GetType().ToString <> "System.DBNull" Then : a_str_cargo = v_datoLeer.Item("cargo") : m_str_cargo = a_str_cargo : End If
					If v_datoLeer.Item("codigoAcceso").GetType().ToString <> "System.DBNull" Then : a_str_codigoAcceso = v_datoLeer.Item("codigoAcceso") : m_str_codigoAcceso = a_str_codigoAcceso : End If
					If v_datoLeer.Item("id_cargoContacto").GetType().ToString <> "System.DBNull" Then : a_int_id_cargoContacto = v_datoLeer.Item("id_cargoContacto") : m_int_id_cargoContacto = a_int_id_cargoContacto : End If
					If v_datoLeer.Item("accesoActivo").GetType().ToString <> "System.DBNull" Then : a_bol_accesoActivo = v_datoLeer.Item("accesoActivo") : m_bol_accesoActivo = a_bol_accesoActivo : End If


				End If
			Catch ex As Exception
				' The reader is closed here and again in Finally; the IsClosed test makes the
				' second close a no-op.
				If v_datoLeer IsNot Nothing Then
					If v_datoLeer.IsClosed = False Then v_datoLeer.Close()
				End If
				' Only the message text is kept, prefixed with the class name, and the original
				' exception is not attached as inner exception.
				Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
			Finally
				If v_datoLeer IsNot Nothing Then
					If v_datoLeer.IsClosed = False Then v_datoLeer.Close()
				End If
			End Try
		End Sub

		''' <summary>
		''' Returns "" when the procedure runs and the exception message otherwise. When p_trn is
		''' given, the command runs inside that transaction and the caller commits or rolls back.
		''' </summary>
		Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
			' Recreates the database object when it is Nothing, as after deserialization. The same
			' check opens every other instance method.
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If
			Dim v_int As Integer
			Dim v_str_return As String = ""
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("upd_ter_contacto")

			v_db_comando.CommandType = CommandType.StoredProcedure

			'Parámetros de búsqueda
			m_db.AddInParameter(v_db_comando, "@p_id", DbType.Int32, a_int_id)

			' Only fields whose current value differs from the snapshot (as loaded or last updated)
			' are sent. Omitted parameters are left to the procedure's defaults. On an
			' instance built with the user-only constructor the snapshot holds the field defaults,
			' so a field set back to "", 0 or True is not sent.
			If a_bol_active = m_bol_active Then
			Else
				m_db.AddInParameter(v_db_comando, "@p_active", DbType.Boolean, a_bol_active)
			End If

			' Example: loaded telefono "1", caller sets "2", nothing else changed; only @p_id,
			' @p_telefono and @p_id_usuario_Modifico are sent.
			If a_str_contacto <> m_str_contacto Then
				m_db.AddInParameter(v_db_comando, "@p_contacto", DbType.String, a_str_contacto)
			End If

			If a_str_contacto_codigo <> m_str_contacto_codigo Then
				m_db.AddInParameter(v_db_comando, "@p_contacto_codigo", DbType.String, a_str_contacto_codigo)
			End If

			If a_str_telefono <> m_str_telefono Then
				m_db.AddInParameter(v_db_comando, "@p_telefono", DbType.String, a_str_telefono)
			End If

			If a_str_Fax <> m_str_Fax Then
				m_db.AddInParameter(v_db_comando, "@p_Fax", DbType.String, a_str_Fax)
			End If

			If a_str_Email <> m_str_Email Then
				m_db.AddInParameter(v_db_comando, "@p_Email", DbType.String, a_str_Email)
			End If

			If a_str_Direccion <> m_str_Direccion Then
				m_db.AddInParameter(v_db_comando, "@p_Direccion", DbType.String, a_str_Direccion)
			End If

			If a_str_telefonoMovil <> m_str_telefonoMovil Then
				m_db.AddInParameter(v_db_comando, "@p_telefonoMovil", DbType.String, a_str_telefonoMovil)
			End If

			' Integers compare by value. A tercero loaded as 7 and set to 0 is sent as 0, while
			' one left at the loaded value is not sent at all.
			If a_int_id_tercero = m_int_id_tercero Then
			Else
				m_db.AddInParameter(v_db_comando, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
			End If

			If a_int_id_usuario = m_int_id_usuario Then
			Else
				m_db.AddInParameter(v_db_comando, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
			End If

			If a_str_cargo <> m_str_cargo Then
				m_db.AddInParameter(v_db_comando, "@p_cargo", DbType.String, a_str_cargo)
			End If

			If a_str_codigoAcceso <> m_str_codigoAcceso Then
				m_db.AddInParameter(v_db_comando, "@p_codigoAcceso", DbType.String, a_str_codigoAcceso)
			End If

			If a_int_id_cargoContacto = m_int_id_cargoContacto Then
			Else
				m_db.AddInParameter(v_db_comando, "@p_id_cargoContacto", DbType.Int32, a_int_id_cargoContacto)
			End If

			If a_bol_accesoActivo = m_bol_accesoActivo Then
			Else
				m_db.AddInParameter(v_db_comando, "@p_accesoActivo", DbType.Boolean, a_bol_accesoActivo)
			End If

			' The modifying user is always sent, even when no field changed, so a call with no
			' edits still runs the procedure with just the key and the user.
			m_db.AddInParameter(v_db_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
			Try
				If p_trn IsNot Nothing Then
					v_int = m_db.ExecuteNonQuery(v_db_comando, p_trn)
				Else
					v_int = m_db.ExecuteNonQuery(v_db_comando)
				End If
				' The snapshot is refreshed only after ExecuteNonQuery succeeds. If it throws, the
				' m_ fields keep their old values and a retry sends the same changed fields again.
				m_int_id = a_int_id
				m_bol_active = a_bol_active
				m_str_contacto = a_str_contacto
				m_str_contacto_codigo = a_str_contacto_codigo
				m_str_telefono = a_str_telefono
				m_str_Fax = a_str_Fax
				m_str_Email = a_str_Email
				m_str_Direccion = a_str_Direccion
				m_str_telefonoMovil = a_str_telefonoMovil
				m_int_id_tercero = a_int_id_tercero
				m_int_id_usuario = a_int_id_usuario
				m_str_cargo = a_str_cargo
				m_str_codigoAcceso = a_str_codigoAcceso
				m_int_id_cargoContacto = a_int_id_cargoContacto
				m_bol_accesoActivo = a_bol_accesoActivo
			Catch ex As Exception
				v_str_return = ex.Message
			End Try

			Return v_str_return
		End Function

		''' <summary>
		''' Returns "" when a row comes back, "No se insertó el registro" when the procedure returns
		''' no row, or the exception message on failure.
		''' </summary>
		Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If

			Dim v_datoLeer As SqlClient.SqlDataReader = Nothing
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("ins_ter_contacto")

			Dim v_str_return As String = ""
			' uid and eid are stored before the procedure runs, so they stay on the instance even
			' when the insert fails.
			m_str_eid = p_str_eid
			m_str_uid = p_str_uid

			v_db_comando.CommandType = CommandType.StoredProcedure

			m_db.AddInParameter(v_db_comando, "@p_uid", DbType.String, m_str_uid)
			m_db.AddInParameter(v_db_comando, "@p_eid", DbType.String, m_str_eid)

			' Every field is sent whatever the snapshot holds. The snapshot is not refreshed
			' afterwards, so a later f_strActualizar compares against the values from construction
			' and resends fields that differ from them, such as a telefono inserted as "2" against
			' a snapshot of "".
			m_db.AddInParameter(v_db_comando, "@p_contacto", DbType.String, a_str_contacto)
			m_db.AddInParameter(v_db_comando, "@p_contacto_codigo", DbType.String, a_str_contacto_codigo)
			m_db.AddInParameter(v_db_comando, "@p_telefono", DbType.String, a_str_telefono)
			m_db.AddInParameter(v_db_comando, "@p_Fax", DbType.String, a_str_Fax)
			m_db.AddInParameter(v_db_comando, "@p_Email", DbType.String, a_str_Email)
			m_db.AddInParameter(v_db_comando, "@p_Direccion", DbType.String, a_str_Direccion)
			m_db.AddInParameter(v_db_comando, "@p_telefonoMovil", DbType.String, a_str_telefonoMovil)
			m_db.AddInParameter(v_db_comando, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
			m_db.AddInParameter(v_db_comando, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
			m_db.AddInParameter(v_db_comando, "@p_cargo", DbType.String, a_str_cargo)
			m_db.AddInParameter(v_db_comando, "@p_codigoAcceso", DbType.String, a_str_codigoAcceso)
			m_db.AddInParameter(v_db_comando, "@p_id_cargoContacto", DbType.Int32, a_int_id_cargoContacto)
			m_db.AddInParameter(v_db_comando, "@p_accesoActivo", DbType.Boolean, a_bol_accesoActivo)

			' The same user id fills both the creator and the modifier.
			m_db.AddInParameter(v_db_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
			m_db.AddInParameter(v_db_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

			Try
				If p_trn IsNot Nothing Then
					v_datoLeer = m_db.ExecuteReader(v_db_comando, p_trn)
				Else
					v_datoLeer = m_db.ExecuteReader(v_db_comando)
				End If

				' The key read from the first row's id column goes into a_int_id only; m_int_id is
				' left as it was.
				If v_datoLeer.Read Then
					a_int_id = v_datoLeer.Item("id")
				Else
					v_str_return = "No se insertó el registro"
				End If

			Catch ex As Exception
				v_str_return = ex.Message

			Finally
				If v_datoLeer IsNot Nothing Then
					If v_datoLeer.IsClosed = False Then v_datoLeer.Close()
				End If
			End Try

			Return v_str_return

		End Function

		Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If
			Dim v_int As Integer
			Dim v_str_return As String = ""
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("act_ter_contacto")

			v_db_comando.CommandType = CommandType.StoredProcedure

			'Parámetros de búsqueda
			m_db.AddInParameter(v_db_comando, "@p_id", DbType.Int32, a_int_id)

			m_db.AddInParameter(v_db_comando, "@p_active", DbType.Boolean, a_bol_active)

			m_db.AddInParameter(v_db_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

			Try

				If p_trn IsNot Nothing Then
					v_int = m_db.ExecuteNonQuery(v_db_comando, p_trn)
				Else
					v_int = m_db.ExecuteNonQuery(v_db_comando)
				End If

			Catch ex As Exception
				' The error text carries the class name and method label; success returns "".
				v_str_return = (Me.GetType().Name + " - f_strActivar : " & ex.Message())

			End Try

			Return v_str_return
		End Function

		''' <summary>
		''' Works without an instance and opens its own database object. p_trn must be passed, but
		''' Nothing runs the command outside a transaction.
		''' </summary>
		Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
			Dim v_int As Integer
			Dim v_str_return As String = ""
			' The CInt conversion of p_int_id happens before the Try block, so a non-numeric id
			' throws to the caller instead of coming back as returned text.
			Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
			Dim v_db_comando As DbCommand = db.GetSqlStringCommand("act_ter_contacto")

			v_db_comando.CommandType = CommandType.StoredProcedure

			'Parámetros de búsqueda
			db.AddInParameter(v_db_comando, "@p_id", DbType.Int32, CInt(p_int_id))
			' Only the exact string "0" means inactive. "1", "", "false" and any other text all
			' send True.
			db.AddInParameter(v_db_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
			db.AddInParameter(v_db_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

			Try
				If p_trn IsNot Nothing Then
					v_int = db.ExecuteNonQuery(v_db_comando, p_trn)
				Else
					v_int = db.ExecuteNonQuery(v_db_comando)
				End If
			Catch ex As Exception
				' Failures return the message with a method label but no class name.
				v_str_return = " - f_strActivarXID : " & ex.Message()
			End Try

			Return v_str_return
		End Function


		''' <summary>
		''' Returns the first result table renamed "ter_contacto". Failures, including a result with
		''' no table, are rethrown with the method label.
		''' </summary>
		Public Shared Function f_dttter_contactos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

			Dim v_ds As New DataSet
			Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
			Dim v_db_comando As DbCommand
			' An empty eid selects the plain procedure. Any other value selects the _m variant and
			' passes eid to it.
			If p_str_eid = "" Then
				v_db_comando = db.GetSqlStringCommand("sel_ter_contactos")
			Else
				v_db_comando = db.GetSqlStringCommand("sel_ter_contactos_m")
				db.AddInParameter(v_db_comando, "@p_eid", DbType.String, p_str_eid)
			End If

			'Se define el Stored Procedure que se va a ejecutar
			v_db_comando.CommandType = CommandType.StoredProcedure

			' Each optional argument left as "" is not added at all, so the procedure applies its
			' own default for that parameter.
			If p_str_filtro <> "" Then
				db.AddInParameter(v_db_comando, "@p_filtro", DbType.String, p_str_filtro)
			End If

			If p_str_orden <> "" Then
				db.AddInParameter(v_db_comando, "@p_orden", DbType.String, p_str_orden)
			End If

			If p_str_campos <> "" Then
				db.AddInParameter(v_db_comando, "@p_campos", DbType.String, p_str_campos)
			End If

			Try

				v_ds = db.ExecuteDataSet(v_db_comando)

				v_ds.Tables(0).TableName = "ter_contacto"
				Return v_ds.Tables(0)
			Catch ex As Exception
				Throw New Exception("f_dttter_contactos : " & ex.Message())
			End Try

		End Function

		''' <summary>
		''' Same eid branching and error handling as f_dttter_contactos, without filter, order or
		''' column arguments.
		''' </summary>
		Public Shared Function f_dttListater_contactos(ByVal p_str_eid As String) As DataTable

			Dim v_ds As New DataSet
			Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
			Dim v_db_comando As DbCommand

			If p_str_eid = "" Then
				v_db_comando = db.GetSqlStringCommand("lis_ter_contactos")
			Else
				v_db_comando = db.GetSqlStringCommand("lis_ter_contactos_m")
				db.AddInParameter(v_db_comando, "@p_eid", DbType.String, p_str_eid)
			End If

			'Se define el Stored Procedure que se va a ejecutar
			v_db_comando.CommandType = CommandType.StoredProcedure

			Try

				v_ds = db.ExecuteDataSet(v_db_comando)
				v_ds.Tables(0).TableName = "ter_contacto"
				Return v_ds.Tables(0)
			Catch ex As Exception
				Throw New Exception(" - f_dttListater_contactos : " & ex.Message())
			End Try

		End Function
		''' <summary>
		''' Fills the three _aux text fields for the contact in a_int_id. Nothing is returned, and
		''' failures are rethrown with the class name.
		''' </summary>
		Public Sub f_str_enlazarAuxiliares()
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If
			Dim v_ds As New DataSet
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("reg_ter_contacto_aux")

			v_db_comando.CommandType = CommandType.StoredProcedure

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_id", DbType.Int32, a_int_id)

			Try
				v_ds = m_db.ExecuteDataSet(v_db_comando)

				' The fields change only when the procedure returns exactly one table with exactly
				' one row; zero or several rows leave them unchanged without error. A null in the
				' tercero, usuario or cargoContacto column fails the string conversion and ends in
				' the rethrow.
				If v_ds.Tables.Count = 1 Then
					If v_ds.Tables(0).Rows.Count = 1 Then
						'if exist,
						a_str_tercero_aux = (v_ds.Tables(0).Rows(0).Item("tercero"))
						a_str_usuario_aux = (v_ds.Tables(0).Rows(0).Item("usuario"))
						a_str_cargoContacto_aux = (v_ds.Tables(0).Rows(0).Item("cargoContacto"))

					End If
				End If

			Catch ex As Exception
				Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " & ex.Message())
			End Try
		End Sub

		''' <summary>
		''' Lists document rows for the contact in a_int_id, using the same eid branching as the
		''' shared listings. The returned table is named "ter_contacto" whatever the procedure
		''' returns.
		''' </summary>
		Public Function f_dtt_documento_contactos(ByVal p_str_eid As String) As DataTable
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If

			Dim v_ds As New DataSet
			Dim v_db_comando As DbCommand
			If p_str_eid = "" Then
				v_db_comando = m_db.GetSqlStringCommand("sel_doc_documento_contactosXcontacto")

			Else
				v_db_comando = m_db.GetSqlStringCommand("sel_doc_documento_contactosXcontacto_m")
				m_db.AddInParameter(v_db_comando, "@p_eid", DbType.String, p_str_eid)
			End If

			'Se define el Stored Procedure que se va a ejecutar
			v_db_comando.CommandType = CommandType.StoredProcedure

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_id_contacto", DbType.Int32, a_int_id)

			Try

				v_ds = m_db.ExecuteDataSet(v_db_comando)
				v_ds.Tables(0).TableName = "ter_contacto"
				Return v_ds.Tables(0)
			Catch ex As Exception
				Throw New Exception(Me.GetType().Name + " - f_dttdocumento_contacto : " & ex.Message())
			End Try

		End Function
		''' <summary>
		''' Lists branch rows for the contact in a_int_id, with eid choosing between the plain and
		''' _m procedures, and returns the first table named "ter_contacto".
		''' </summary>
		Public Function f_dtt_contacto_sucursales(ByVal p_str_eid As String) As DataTable
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If

			Dim v_ds As New DataSet
			Dim v_db_comando As DbCommand
			If p_str_eid = "" Then
				v_db_comando = m_db.GetSqlStringCommand("sel_ter_contacto_sucursalesXcontacto")

			Else
				v_db_comando = m_db.GetSqlStringCommand("sel_ter_contacto_sucursalesXcontacto_m")
				m_db.AddInParameter(v_db_comando, "@p_eid", DbType.String, p_str_eid)
			End If

			'Se define el Stored Procedure que se va a ejecutar
			v_db_comando.CommandType = CommandType.StoredProcedure

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_id_contacto", DbType.Int32, a_int_id)

			Try

				v_ds = m_db.ExecuteDataSet(v_db_comando)
				v_ds.Tables(0).TableName = "ter_contacto"
				Return v_ds.Tables(0)
			Catch ex As Exception
				Throw New Exception(Me.GetType().Name + " - f_dttcontacto_sucursal : " & ex.Message())
			End Try

		End Function
		''' <summary>
		''' Lists document comment rows for the contact in a_int_id, with the same eid branching and
		''' table naming as the two methods above.
		''' </summary>
		Public Function f_dtt_documentoComentarios(ByVal p_str_eid As String) As DataTable
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If

			Dim v_ds As New DataSet
			Dim v_db_comando As DbCommand
			If p_str_eid = "" Then
				v_db_comando = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXcontacto")

			Else
				v_db_comando = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXcontacto_m")
				m_db.AddInParameter(v_db_comando, "@p_eid", DbType.String, p_str_eid)
			End If

			'Se define el Stored Procedure que se va a ejecutar
			v_db_comando.CommandType = CommandType.StoredProcedure

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_id_contacto", DbType.Int32, a_int_id)

			Try

				v_ds = m_db.ExecuteDataSet(v_db_comando)
				v_ds.Tables(0).TableName = "ter_contacto"
				Return v_ds.Tables(0)
			Catch ex As Exception
				Throw New Exception(Me.GetType().Name + " - f_dttdocumentoComentario : " & ex.Message())
			End Try

		End Function
		''' <summary>
		''' Runs the same procedure with the same arguments as f_strInsertar_ter_contacto_aux. It
		''' uses no instance field except the database object.
		''' </summary>
		Public Function f_strActualizar_ter_contacto_aux(ByVal p_str_uid As String, ByVal p_str_contacto As String, ByVal p_str_contacto_codigo As String, ByVal p_str_contacto_tercero_tercero As String, ByVal p_str_contacto_tercero_tercero_codigo As String, ByVal p_str_contacto_tercero_tercero_nit As String, ByVal p_str_contacto_tercero_tercero_nombreCorto As String, ByVal p_str_contacto_usuario_usuario As String, ByVal p_str_contacto_usuario_usuario_codigo As String) As String
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If

			Dim v_ds As New DataSet
			Dim v_num_proxCodigo As String = ""
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("ins_ter_contacto_aux")

			v_db_comando.CommandType = CommandType.StoredProcedure

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_uid", DbType.String, p_str_uid)
			m_db.AddInParameter(v_db_comando, "@p_contacto", DbType.String, p_str_contacto)
			m_db.AddInParameter(v_db_comando, "@p_contacto_codigo", DbType.String, p_str_contacto_codigo)
			m_db.AddInParameter(v_db_comando, "@p_contacto_tercero_tercero", DbType.String, p_str_contacto_tercero_tercero)
			m_db.AddInParameter(v_db_comando, "@p_contacto_tercero_tercero_codigo", DbType.String, p_str_contacto_tercero_tercero_codigo)
			m_db.AddInParameter(v_db_comando, "@p_contacto_tercero_tercero_nit", DbType.String, p_str_contacto_tercero_tercero_nit)
			m_db.AddInParameter(v_db_comando, "@p_contacto_tercero_tercero_nombreCorto", DbType.String, p_str_contacto_tercero_tercero_nombreCorto)
			m_db.AddInParameter(v_db_comando, "@p_contacto_usuario_usuario", DbType.String, p_str_contacto_usuario_usuario)
			m_db.AddInParameter(v_db_comando, "@p_contacto_usuario_usuario_codigo", DbType.String, p_str_contacto_usuario_usuario_codigo)


			Try

				v_ds = m_db.ExecuteDataSet(v_db_comando)
				' The result is the v_count column of the first row of the last table returned. An
				' empty last table makes Rows(0) throw, and that message becomes the return value,
				' so success and failure both come back as plain text.
				v_num_proxCodigo = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0).Item("v_count")
				v_ds.Dispose()

			Catch ex As Exception
				v_num_proxCodigo = ex.Message()
			End Try

			Return v_num_proxCodigo


		End Function

		''' <summary>
		''' Identical to f_strActualizar_ter_contacto_aux: same procedure, parameters and return
		''' convention.
		''' </summary>
		Public Function f_strInsertar_ter_contacto_aux(ByVal p_str_uid As String, ByVal p_str_contacto As String, ByVal p_str_contacto_codigo As String, ByVal p_str_contacto_tercero_tercero As String, ByVal p_str_contacto_tercero_tercero_codigo As String, ByVal p_str_contacto_tercero_tercero_nit As String, ByVal p_str_contacto_tercero_tercero_nombreCorto As String, ByVal p_str_contacto_usuario_usuario As String, ByVal p_str_contacto_usuario_usuario_codigo As String) As String
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If

			Dim v_ds As New DataSet
			Dim v_num_proxCodigo As String = ""
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("ins_ter_contacto_aux")

			v_db_comando.CommandType = CommandType.StoredProcedure

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_uid", DbType.String, p_str_uid)
			m_db.AddInParameter(v_db_comando, "@p_contacto", DbType.String, p_str_contacto)
			m_db.AddInParameter(v_db_comando, "@p_contacto_codigo", DbType.String, p_str_contacto_codigo)
			m_db.AddInParameter(v_db_comando, "@p_contacto_tercero_tercero", DbType.String, p_str_contacto_tercero_tercero)
			m_db.AddInParameter(v_db_comando, "@p_contacto_tercero_tercero_codigo", DbType.String, p_str_contacto_tercero_tercero_codigo)
			m_db.AddInParameter(v_db_comando, "@p_contacto_tercero_tercero_nit", DbType.String, p_str_contacto_tercero_tercero_nit)
			m_db.AddInParameter(v_db_comando, "@p_contacto_tercero_tercero_nombreCorto", DbType.String, p_str_contacto_tercero_tercero_nombreCorto)
			m_db.AddInParameter(v_db_comando, "@p_contacto_usuario_usuario", DbType.String, p_str_contacto_usuario_usuario)
			m_db.AddInParameter(v_db_comando, "@p_contacto_usuario_usuario_codigo", DbType.String, p_str_contacto_usuario_usuario_codigo)


			Try

				v_ds = m_db.ExecuteDataSet(v_db_comando)
				v_num_proxCodigo = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0).Item("v_count")
				v_ds.Dispose()

			Catch ex As Exception
				v_num_proxCodigo = ex.Message()
			End Try

			Return v_num_proxCodigo


		End Function
		''' <summary>
		''' Every value, including key, uid, eid, users and creation date, comes from the arguments
		''' rather than the instance. It shares its procedure with
		''' f_strInsertar_ter_contacto_sucursal.
		''' </summary>
		Public Function f_strActualizar_ter_contacto_sucursal(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_contacto_sucursal As String, ByVal p_int_id_contacto As Integer, ByVal p_int_id_sucursal As Integer) As String
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If

			Dim v_ds As New DataSet
			Dim v_num_proxCodigo As String = ""
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("ins_ter_contacto_sucursal")

			v_db_comando.CommandType = CommandType.StoredProcedure

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_id", DbType.Int32, p_int_id)
			m_db.AddInParameter(v_db_comando, "@p_uid", DbType.String, p_str_uid)
			m_db.AddInParameter(v_db_comando, "@p_eid", DbType.String, p_str_eid)
			m_db.AddInParameter(v_db_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
			m_db.AddInParameter(v_db_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
			' The creation date travels as a string, so its format is whatever the caller builds
			' and the procedure accepts.
			m_db.AddInParameter(v_db_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
			m_db.AddInParameter(v_db_comando, "@p_contacto_sucursal", DbType.String, p_str_contacto_sucursal)
			m_db.AddInParameter(v_db_comando, "@p_id_contacto", DbType.Int32, p_int_id_contacto)
			m_db.AddInParameter(v_db_comando, "@p_id_sucursal", DbType.Int32, p_int_id_sucursal)


			Try

				v_ds = m_db.ExecuteDataSet(v_db_comando)
				' Returns v_count from the first row of the last table, or the exception message
				' when the call or the row lookup fails.
				v_num_proxCodigo = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0).Item("v_count")
				v_ds.Dispose()

			Catch ex As Exception
				v_num_proxCodigo = ex.Message()
			End Try

			Return v_num_proxCodigo


		End Function

		''' <summary>
		''' Same procedure, parameters and return convention as
		''' f_strActualizar_ter_contacto_sucursal.
		''' </summary>
		Public Function f_strInsertar_ter_contacto_sucursal(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_contacto_sucursal As String, ByVal p_int_id_contacto As Integer, ByVal p_int_id_sucursal As Integer) As String
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If

			Dim v_ds As New DataSet
			Dim v_num_proxCodigo As String = ""
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("ins_ter_contacto_sucursal")

			v_db_comando.CommandType = CommandType.StoredProcedure

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_id", DbType.Int32, p_int_id)
			m_db.AddInParameter(v_db_comando, "@p_uid", DbType.String, p_str_uid)
			m_db.AddInParameter(v_db_comando, "@p_eid", DbType.String, p_str_eid)
			m_db.AddInParameter(v_db_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
			m_db.AddInParameter(v_db_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
			m_db.AddInParameter(v_db_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
			m_db.AddInParameter(v_db_comando, "@p_contacto_sucursal", DbType.String, p_str_contacto_sucursal)
			m_db.AddInParameter(v_db_comando, "@p_id_contacto", DbType.Int32, p_int_id_contacto)
			m_db.AddInParameter(v_db_comando, "@p_id_sucursal", DbType.Int32, p_int_id_sucursal)


			Try

				v_ds = m_db.ExecuteDataSet(v_db_comando)
				v_num_proxCodigo = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0).Item("v_count")
				v_ds.Dispose()

			Catch ex As Exception
				v_num_proxCodigo = ex.Message()
			End Try

			Return v_num_proxCodigo


		End Function
		''' <summary>
		''' Sends only the arguments to the branch auxiliary procedure and returns v_count from the
		''' first row of the last table, or the exception message.
		''' </summary>
		Public Function f_strActualizar_ter_contacto_sucursal_aux(ByVal p_str_uid As String, ByVal p_str_contacto_sucursal_contacto_contacto As String, ByVal p_str_contacto_sucursal_contacto_contacto_codigo As String, ByVal p_str_contacto_sucursal_sucursal_sucursal As String, ByVal p_str_contacto_sucursal_sucursal_sucursal_codigo As String) As String
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If

			Dim v_ds As New DataSet
			Dim v_num_proxCodigo As String = ""
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("ins_ter_contacto_sucursal_aux")

			v_db_comando.CommandType = CommandType.StoredProcedure

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_uid", DbType.String, p_str_uid)
			m_db.AddInParameter(v_db_comando, "@p_contacto_sucursal_contacto_contacto", DbType.String, p_str_contacto_sucursal_contacto_contacto)
			m_db.AddInParameter(v_db_comando, "@p_contacto_sucursal_contacto_contacto_codigo", DbType.String, p_str_contacto_sucursal_contacto_contacto_codigo)
			m_db.AddInParameter(v_db_comando, "@p_contacto_sucursal_sucursal_sucursal", DbType.String, p_str_contacto_sucursal_sucursal_sucursal)
			m_db.AddInParameter(v_db_comando, "@p_contacto_sucursal_sucursal_sucursal_codigo", DbType.String, p_str_contacto_sucursal_sucursal_sucursal_codigo)


			Try

				v_ds = m_db.ExecuteDataSet(v_db_comando)
				v_num_proxCodigo = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0).Item("v_count")
				v_ds.Dispose()

			Catch ex As Exception
				v_num_proxCodigo = ex.Message()
			End Try

			Return v_num_proxCodigo


		End Function

		''' <summary>
		''' Same procedure, parameters and return convention as
		''' f_strActualizar_ter_contacto_sucursal_aux.
		''' </summary>
		Public Function f_strInsertar_ter_contacto_sucursal_aux(ByVal p_str_uid As String, ByVal p_str_contacto_sucursal_contacto_contacto As String, ByVal p_str_contacto_sucursal_contacto_contacto_codigo As String, ByVal p_str_contacto_sucursal_sucursal_sucursal As String, ByVal p_str_contacto_sucursal_sucursal_sucursal_codigo As String) As String
			If m_db Is Nothing Then : m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) : End If

			Dim v_ds As New DataSet
			Dim v_num_proxCodigo As String = ""
			Dim v_db_comando As DbCommand = m_db.GetSqlStringCommand("ins_ter_contacto_sucursal_aux")

			v_db_comando.CommandType = CommandType.StoredProcedure

			'se agregan los parametros del SP
			m_db.AddInParameter(v_db_comando, "@p_uid", DbType.String, p_str_uid)
			m_db.AddInParameter(v_db_comando, "@p_contacto_sucursal_contacto_contacto", DbType.String, p_str_contacto_sucursal_contacto_contacto)
			m_db.AddInParameter(v_db_comando, "@p_contacto_sucursal_contacto_contacto_codigo", DbType.String, p_str_contacto_sucursal_contacto_contacto_codigo)
			m_db.AddInParameter(v_db_comando, "@p_contacto_sucursal_sucursal_sucursal", DbType.String, p_str_contacto_sucursal_sucursal_sucursal)
			m_db.AddInParameter(v_db_comando, "@p_contacto_sucursal_sucursal_sucursal_codigo", DbType.String, p_str_contacto_sucursal_sucursal_sucursal_codigo)


			Try

				v_ds = m_db.ExecuteDataSet(v_db_comando)
				v_num_proxCodigo = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0).Item("v_count")
				v_ds.Dispose()

			Catch ex As Exception
				v_num_proxCodigo = ex.Message()
			End Try

			Return v_num_proxCodigo


		End Function
	End Class

End Namespace
