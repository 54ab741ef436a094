' Reads and writes the links between profiles and functionalities by running stored procedures on
' an Enterprise Library Database built from conexion. Shared methods run standalone queries, each
' creating its own Database, and throw a wrapped Exception on failure. An instance holds one link.
' Its public a_ fields are the editable values, and its private m_ fields keep the values as
' loaded, so f_strActualizar can send only the columns that changed. Instance write methods report
' failure by returning the error text, with an empty string meaning success. This lets
' f_str_actualizarXperfil and f_str_actualizarXfuncionalidad chain those calls inside one
' transaction and decide whether to commit.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Namespace capadatos.samm_datos
<Serializable()> _
Public Class seg_perfil_funcionalidad
	''' <summary>
	''' Returns the first column of the first row from _listarPermisosXAplicacion, converted to
	''' String. It returns an empty string when there are no rows or when that cell is DBNull. Any
	''' database error is rethrown with the method name in front of its message.
	''' </summary>
	Public Shared Function f_str_listarPermisosXAplicacion(ByVal p_int_idUsuario As Integer, ByVal p_int_idAplicacion As Integer, ByVal p_str_eid As String) As String
		Dim p_dts_Datos As New DataSet
		Dim p_dbc_Comando As DbCommand

		Dim p_db_BaseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		p_dbc_Comando = p_db_BaseDatos.GetSqlStringCommand("_listarPermisosXAplicacion")
		' Setting CommandType after GetSqlStringCommand makes the command text run as the name of
		' a stored procedure; every method in the class builds its command this way.
		p_dbc_Comando.CommandType = CommandType.StoredProcedure

		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_idAplicacion", DbType.Int32, p_int_idAplicacion)
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_eid", DbType.String, p_str_eid)

		Try
			p_dts_Datos = p_db_BaseDatos.ExecuteDataSet(p_dbc_Comando)
			If p_dts_Datos.Tables(0).Rows.Count > 0 Then
				' Comparing the runtime type name with System.DBNull is how the class detects a
				' database null throughout.
				If p_dts_Datos.Tables(0).Rows(0)(0).GetType.ToString <> "System.DBNull" Then
					Return p_dts_Datos.Tables(0).Rows(0)(0)
				Else
					Return String.Empty
				End If
			Else
				Return String.Empty
			End If
		Catch ex As Exception
			Throw New Exception("f_str_listarPermisosXAplicacion: " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Asks _tienePermisoVerArchivosRelacionados whether the profile may see related files for a
	''' control and URL. The first cell of the first row is converted with CBool, so any nonzero
	''' number gives True. No rows, or a DBNull cell, gives False.
	''' </summary>
	Public Shared Function f_bol_tienePermisoVerArchivosRelacionados(ByVal p_str_nombreControl As String, ByVal p_str_url As String, ByVal p_int_idPerfil As Integer, ByVal p_str_eid As String) As Boolean
		Dim p_dts_Datos As DataSet
		Dim p_dbc_Comando As DbCommand

		Dim p_db_BaseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		p_dbc_Comando = p_db_BaseDatos.GetSqlStringCommand("_tienePermisoVerArchivosRelacionados")
		p_dbc_Comando.CommandType = CommandType.StoredProcedure

		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@nombreControl", DbType.String, p_str_nombreControl)
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@url", DbType.String, p_str_url)
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@id_perfil", DbType.Int32, p_int_idPerfil)
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@eid", DbType.String, p_str_eid)

		Try
			p_dts_Datos = p_db_BaseDatos.ExecuteDataSet(p_dbc_Comando)
			If p_dts_Datos.Tables(0).Rows.Count > 0 Then
				If p_dts_Datos.Tables(0).Rows(0)(0).GetType.ToString <> "System.DBNull" Then
					Return CBool(p_dts_Datos.Tables(0).Rows(0)(0))
				Else
					Return False
				End If
			Else
				Return False
			End If
		Catch ex As Exception
			Throw New Exception("f_str_listarPermisosXAplicacion: " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Returns True whenever _obtenerPermisoXCodigoAplicacion yields a first row whose first cell
	''' is not DBNull. The cell's value is never read, so a returned 0 or False still counts as a
	''' permission found.
	''' </summary>
	Public Shared Function f_bol_obtenerPermisoXCodigoAplicacion(ByVal p_str_codigo As String, ByVal p_int_idUsuario As Integer, ByVal p_int_idAplicacion As Integer, ByVal p_str_eid As String) As Boolean
		Dim p_dbc_Comando As DbCommand

		Dim p_db_BaseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		p_dbc_Comando = p_db_BaseDatos.GetSqlStringCommand("_obtenerPermisoXCodigoAplicacion")
		p_dbc_Comando.CommandType = CommandType.StoredProcedure

		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_codigo", DbType.String, p_str_codigo)
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_idAplicacion", DbType.Int32, p_int_idAplicacion)
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_eid", DbType.String, p_str_eid)

		Try
			Dim dts As DataSet = p_db_BaseDatos.ExecuteDataSet(p_dbc_Comando)
			If dts.Tables(0).Rows.Count > 0 Then
				If dts.Tables(0).Rows(0)(0).GetType.ToString <> "System.DBNull" Then
					Return True
				Else
					Return False
				End If
			Else
				Return False
			End If
		Catch ex As Exception
			Throw New Exception(String.Format("{0}: {1}", "f_bol_obtenerPermisoXCodigoAplicacion", ex.Message))
		End Try


	End Function

	''' <summary>
	''' The a_ fields are the working values a caller edits. f_strInsertar and f_strActivar send
	''' them as they stand, while f_strActualizar compares them with the matching m_ fields.
	''' </summary>
	Public a_int_id As Integer = 0 'Define el valor por defecto que se le asignará al campo ID. Se utiliza particularmente cuando se inserta un nuevo registro
	Public a_bol_active As Boolean = True 'Define el valor por defecto que se le asignará al campo Activo. Se utiliza particularmente cuando se inserta un nuevo registro
	Public a_str_perfil_funcionalidad As String = "" 'Define el valor por defecto que se le asignará al campo Relación. Se utiliza particularmente cuando se inserta un nuevo registro
	Public a_int_id_perfil As Integer = 0 'Define el valor por defecto que se le asignará al campo Perfil. Se utiliza particularmente cuando se inserta un nuevo registro
	Public a_str_perfil_aux As String = "" 'Define el valor por defecto que se le asignará al atributo axiliar Perfil
	Public a_int_id_funcionalidad As Integer = 0 'Define el valor por defecto que se le asignará al campo Funcionalidad. Se utiliza particularmente cuando se inserta un nuevo registro
	Public a_str_funcionalidad_aux As String = "" 'Define el valor por defecto que se le asignará al atributo axiliar Funcionalidad

	''' <summary>
	''' The m_ fields hold the values read by the loading constructor, and no write method changes
	''' them. After a successful f_strActualizar they still hold the old row, so a later call
	''' compares against those same values again.
	''' </summary>
	Private m_int_id As Integer = 0 'Define el valor por defecto que se le asignará al campo ID. Se utiliza particularmente cuando se inserta un nuevo registro
	Private m_bol_active As Boolean = True 'Define el valor por defecto que se le asignará al campo Activo. Se utiliza particularmente cuando se inserta un nuevo registro
	Private m_str_perfil_funcionalidad As String = "" 'Define el valor por defecto que se le asignará al campo Relación. Se utiliza particularmente cuando se inserta un nuevo registro
	Private m_int_id_perfil As Integer = 0 'Define el valor por defecto que se le asignará al campo Perfil. Se utiliza particularmente cuando se inserta un nuevo registro
	Private m_str_perfil_aux As String = "" 'Define el valor por defecto que se le asignará al atributo axiliar Perfil
	Private m_int_id_funcionalidad As Integer = 0 'Define el valor por defecto que se le asignará al campo Funcionalidad. Se utiliza particularmente cuando se inserta un nuevo registro
	Private m_str_funcionalidad_aux As String = "" 'Define el valor por defecto que se le asignará al atributo axiliar Funcionalidad

	''' <summary>
	''' Unlike the other m_ fields, uid and eid have no public twin. They are filled by the loading
	''' constructor or overwritten by f_strInsertar, and are exposed only through the getters below.
	''' </summary>
	Private m_str_uid As String = "" 'Define el valor por defecto que se le asignará al campo campo único. Se utiliza particularmente cuando se inserta un nuevo registro
	Private m_str_eid As String = "" 'Define el valor por defecto que se le asignará al campo de la entidad única. Se utiliza particularmente cuando se inserta un nuevo registro


	''' <summary>
	''' Id of the acting user, fixed at construction. Every write sends it as the modifier, and
	''' f_strInsertar also sends it as the creator.
	''' </summary>
	Private m_int_id_usuario_modifico As Integer = 0
	Public Function f_str_getUid() As String
		f_str_getUid = m_str_uid
	End Function
	Public Function f_str_getEid() As String
		f_str_getEid = m_str_eid
	End Function
	Public Function f_int_getIdUsuarioModifico() As Integer
		f_int_getIdUsuarioModifico = m_int_id_usuario_modifico
	End Function
	''' <summary>
	''' Not serialized, so it is Nothing on a deserialized instance. The write methods re-create it
	''' when missing. f_str_enlazarAuxiliares and the two _aux methods use it directly, so they need
	''' an instance built by a constructor.
	''' </summary>
	<NonSerialized()> Private m_db As Database

	''' <summary>
	''' Creates an empty instance for inserting; the working values stay at their defaults until the
	''' caller sets them.
	''' </summary>
	Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		m_int_id_usuario_modifico = p_int_idUsuarioModifico
	End Sub

	''' <summary>
	''' Loads the link with id p_id from reg_seg_perfil_funcionalidad into both the a_ and m_
	''' fields, so later edits can be detected. Each column is copied only when it is not DBNull.
	''' Null columns, or a missing row, therefore leave the defaults in place: id 0, active True and
	''' empty strings. Read errors are rethrown with the class name in front.
	''' </summary>
	Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

		Dim p_drd_Datos As SqlDataReader = Nothing
		Dim p_dbc_Comando As DbCommand
		p_dbc_Comando = m_db.GetSqlStringCommand("reg_seg_perfil_funcionalidad")

		p_dbc_Comando.CommandType = CommandType.StoredProcedure

		m_int_id_usuario_modifico = p_int_idUsuarioModifico


		m_db.AddInParameter(p_dbc_Comando, "@p_id", DbType.Int32, p_id)
		Try
			p_drd_Datos = m_db.ExecuteReader(p_dbc_Comando)

			If p_drd_Datos.Read() Then
				If p_drd_Datos("id").GetType.ToString <> "System.DBNull" Then
					a_int_id = p_drd_Datos("id")
					m_int_id = a_int_id
				End If
				If p_drd_Datos("uid").GetType.ToString <> "System.DBNull" Then
					m_str_uid = p_drd_Datos("uid")
				End If
				If p_drd_Datos("eid").GetType.ToString <> "System.DBNull" Then
					m_str_eid = p_drd_Datos("eid")
				End If
				If p_drd_Datos("active").GetType.ToString <> "System.DBNull" Then
					a_bol_active = p_drd_Datos("active")
					m_bol_active = a_bol_active
				End If
				If p_drd_Datos("perfil_funcionalidad").GetType.ToString <> "System.DBNull" Then
					a_str_perfil_funcionalidad = p_drd_Datos("perfil_funcionalidad")
					m_str_perfil_funcionalidad = a_str_perfil_funcionalidad
				End If
				If p_drd_Datos("id_perfil").GetType.ToString <> "System.DBNull" Then
					a_int_id_perfil = p_drd_Datos("id_perfil")
					m_int_id_perfil = a_int_id_perfil
				End If
				If p_drd_Datos("id_funcionalidad").GetType.ToString <> "System.DBNull" Then
					a_int_id_funcionalidad = p_drd_Datos("id_funcionalidad")
					m_int_id_funcionalidad = a_int_id_funcionalidad
				End If
			End If
		Catch ex As Exception
			' The reader is closed before rethrowing so the connection it holds is released; the
			' Finally block checks IsClosed again and so does nothing more.
			If Not p_drd_Datos Is Nothing Then
				If Not p_drd_Datos.IsClosed Then
					p_drd_Datos.Close()
				End If
			End If
			Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
		Finally
			If Not p_drd_Datos Is Nothing Then
				If Not p_drd_Datos.IsClosed Then
					p_drd_Datos.Close()
				End If
			End If
		End Try
	End Sub

	Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
		Dim p_int_resultado As Integer
		Dim p_str_resultado As String = ""

		' Re-creates the database object when it is missing, as happens after deserialization
		' because m_db is not serialized.
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If

		Dim p_dbc_Comando As DbCommand
		p_dbc_Comando = m_db.GetSqlStringCommand("upd_seg_perfil_funcionalidad")

		p_dbc_Comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(p_dbc_Comando, "@p_id", DbType.Int32, a_int_id)
		If Not a_bol_active = m_bol_active Then
			m_db.AddInParameter(p_dbc_Comando, "@p_active", DbType.Boolean, a_bol_active)
		End If
		If Not a_str_perfil_funcionalidad = m_str_perfil_funcionalidad Then
			m_db.AddInParameter(p_dbc_Comando, "@p_perfil_funcionalidad", DbType.String, a_str_perfil_funcionalidad)
		End If
		If Not a_int_id_perfil = m_int_id_perfil Then
			m_db.AddInParameter(p_dbc_Comando, "@p_id_perfil", DbType.Int32, a_int_id_perfil)
		End If
		If Not a_int_id_funcionalidad = m_int_id_funcionalidad Then
			m_db.AddInParameter(p_dbc_Comando, "@p_id_funcionalidad", DbType.Int32, a_int_id_funcionalidad)
		End If

		m_db.AddInParameter(p_dbc_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			' With a transaction the command runs on that transaction's connection; without one,
			' the Database opens and closes its own connection.
			If p_trn IsNot Nothing Then
				p_int_resultado = m_db.ExecuteNonQuery(p_dbc_Comando, p_trn)
			Else
				p_int_resultado = m_db.ExecuteNonQuery(p_dbc_Comando)
			End If
		Catch ex As Exception
			p_str_resultado = ex.Message
		End Try
		f_strActualizar = p_str_resultado
	End Function

	''' <summary>
	''' Inserts a new link through ins_seg_perfil_funcionalidad, using the a_ values and the given
	''' uid and eid, which are also stored in m_str_uid and m_str_eid. The procedure must return a
	''' row with an id column. That id is written to a_int_id so the instance can be activated or
	''' updated next. If no row comes back, the result is the text "No se insertó el registro".
	''' Active is not sent, and errors are returned as text, with empty meaning success.
	''' </summary>
	Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If


		Dim p_drd_Datos As SqlDataReader = Nothing
		Dim p_dbc_Comando As DbCommand
		p_dbc_Comando = m_db.GetSqlStringCommand("ins_seg_perfil_funcionalidad")
		Dim p_str_resultado As String = ""

		m_str_eid = p_str_eid
		m_str_uid = p_str_uid

		p_dbc_Comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(p_dbc_Comando, "@p_uid", DbType.String, m_str_uid)
		m_db.AddInParameter(p_dbc_Comando, "@p_eid", DbType.String, m_str_eid)
		m_db.AddInParameter(p_dbc_Comando, "@p_perfil_funcionalidad", DbType.String, a_str_perfil_funcionalidad)
		m_db.AddInParameter(p_dbc_Comando, "@p_id_perfil", DbType.Int32, a_int_id_perfil)
		m_db.AddInParameter(p_dbc_Comando, "@p_id_funcionalidad", DbType.Int32, a_int_id_funcionalidad)
		m_db.AddInParameter(p_dbc_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
		m_db.AddInParameter(p_dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If p_trn IsNot Nothing Then
				p_drd_Datos = m_db.ExecuteReader(p_dbc_Comando, p_trn)
			Else
				p_drd_Datos = m_db.ExecuteReader(p_dbc_Comando)
			End If
			If p_drd_Datos.Read() Then
				a_int_id = p_drd_Datos("id")
			Else
				p_str_resultado = "No se insertó el registro"
			End If
		Catch ex As Exception
			p_str_resultado = ex.Message
		Finally
			' An open reader keeps the shared transaction connection busy, so it is closed here
			' before the caller's next command runs on that connection.
			If Not p_drd_Datos Is Nothing Then
				If Not p_drd_Datos.IsClosed Then
					p_drd_Datos.Close()
				End If
			End If
		End Try

		f_strInsertar = p_str_resultado
	End Function
	''' <summary>
	''' Sets only the active flag of row a_int_id to a_bol_active through
	''' act_seg_perfil_funcionalidad; the other a_ fields are ignored. The two bulk methods call it
	''' repeatedly, changing a_int_id and a_bol_active between calls. Errors come back as text
	''' prefixed with the class and method name.
	''' </summary>
	Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
		Dim p_int_resultado As Integer
		Dim p_str_resultado As String = ""

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If

		Dim p_dbc_Comando As DbCommand
		p_dbc_Comando = m_db.GetSqlStringCommand("act_seg_perfil_funcionalidad")

		p_dbc_Comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(p_dbc_Comando, "@p_id", DbType.Int32, a_int_id)
		m_db.AddInParameter(p_dbc_Comando, "@p_active", DbType.Boolean, a_bol_active)

		m_db.AddInParameter(p_dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
			If p_trn IsNot Nothing Then
				p_int_resultado = m_db.ExecuteNonQuery(p_dbc_Comando, p_trn)
			Else
				p_int_resultado = m_db.ExecuteNonQuery(p_dbc_Comando)
			End If
		Catch ex As Exception
			p_str_resultado = Me.GetType().Name & " - f_strActivar : " & ex.Message
		End Try
		f_strActivar = p_str_resultado
	End Function

	''' <summary>
	''' Shared form of f_strActivar that takes its values as strings. The id is converted with CInt
	''' before the Try, so a non-numeric id raises an exception instead of coming back as text. The
	''' flag is False only for exactly "0"; "1", "false" or an empty string all give True.
	''' </summary>
	Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
		Dim p_int_resultado As Integer
		Dim p_str_resultado As String = ""

		Dim p_db_BaseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		Dim p_dbc_Comando As DbCommand
		p_dbc_Comando = p_db_BaseDatos.GetSqlStringCommand("act_seg_perfil_funcionalidad")

		p_dbc_Comando.CommandType = CommandType.StoredProcedure
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_id", DbType.Int32, CInt(p_int_id))
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
		p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

		Try
			If p_trn IsNot Nothing Then
				p_int_resultado = p_db_BaseDatos.ExecuteNonQuery(p_dbc_Comando, p_trn)
			Else
				p_int_resultado = p_db_BaseDatos.ExecuteNonQuery(p_dbc_Comando)
			End If
		Catch ex As Exception
			p_str_resultado = " - f_strActivarXID : " & ex.Message
		End Try
		f_strActivarXID = p_str_resultado
	End Function

	Public Shared Function f_dttseg_perfil_funcionalidades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
		Dim p_dts_Datos As New DataSet
		Dim p_dbc_Comando As DbCommand

		Dim p_db_BaseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		If p_str_eid = "" Then
			p_dbc_Comando = p_db_BaseDatos.GetSqlStringCommand("sel_seg_perfil_funcionalidades")
		Else
			p_dbc_Comando = p_db_BaseDatos.GetSqlStringCommand("sel_seg_perfil_funcionalidades_m")
			p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_eid", DbType.String, p_str_eid)
		End If
		p_dbc_Comando.CommandType = CommandType.StoredProcedure

		If p_str_filtro <> "" Then
			p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_filtro", DbType.String, p_str_filtro)
		End If
		If p_str_orden <> "" Then
			p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_orden", DbType.String, p_str_orden)
		End If
		If p_str_campos <> "" Then
			p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_campos", DbType.String, p_str_campos)
		End If
		Try
			p_dts_Datos = p_db_BaseDatos.ExecuteDataSet(p_dbc_Comando)
			p_dts_Datos.Tables(0).TableName = "seg_perfil_funcionalidad"
			Return p_dts_Datos.Tables(0)
		Catch ex As Exception
			Throw New Exception("f_dttseg_perfil_funcionalidades : " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' Makes the same eid-based choice, between lis_seg_perfil_funcionalidades and its _m variant,
	''' with no filter, order or field list. It returns the first result table, renamed.
	''' </summary>
	Public Shared Function f_dttListaseg_perfil_funcionalidades(ByVal p_str_eid As String) As DataTable
		Dim p_dts_Datos As New DataSet
		Dim p_dbc_Comando As DbCommand

		Dim p_db_BaseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		If p_str_eid = "" Then
			p_dbc_Comando = p_db_BaseDatos.GetSqlStringCommand("lis_seg_perfil_funcionalidades")
		Else
			p_dbc_Comando = p_db_BaseDatos.GetSqlStringCommand("lis_seg_perfil_funcionalidades_m")
			p_db_BaseDatos.AddInParameter(p_dbc_Comando, "@p_eid", DbType.String, p_str_eid)
		End If
		p_dbc_Comando.CommandType = CommandType.StoredProcedure

		Try
			p_dts_Datos = p_db_BaseDatos.ExecuteDataSet(p_dbc_Comando)
			p_dts_Datos.Tables(0).TableName = "seg_perfil_funcionalidad"
			Return p_dts_Datos.Tables(0)
		Catch ex As Exception
			Throw New Exception(" - f_dttListaseg_perfil_funcionalidades : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Fills the display fields a_str_perfil_aux and a_str_funcionalidad_aux for row a_int_id from
	''' reg_seg_perfil_funcionalidad_aux. They change only when the result holds exactly one table
	''' with exactly one row; otherwise they keep their previous values. A DBNull in either column
	''' fails the string assignment, and that error is rethrown with the class name.
	''' </summary>
	Public Sub f_str_enlazarAuxiliares()

		Dim p_dts_datos As New DataSet
		Dim p_dbc_comando As DbCommand
		p_dbc_comando = m_db.GetSqlStringCommand("reg_seg_perfil_funcionalidad_aux")
		p_dbc_comando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(p_dbc_comando, "@p_id", DbType.Int32, a_int_id)

		Try
			p_dts_datos = m_db.ExecuteDataSet(p_dbc_comando)
			If p_dts_datos.Tables.Count = 1 AndAlso p_dts_datos.Tables(0).Rows.Count = 1 Then
				a_str_perfil_aux = p_dts_datos.Tables(0).Rows(0)("perfil")
				a_str_funcionalidad_aux = p_dts_datos.Tables(0).Rows(0)("funcionalidad")
			End If
		Catch ex As Exception
			Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
		End Try

	End Sub

	''' <summary>
	''' Runs ins_seg_perfil_funcionalidad_aux with the uid and the text and code of both the profile
	''' and the functionality. It returns, as text, the v_count column of the first row of the last
	''' result table. Any error, including a result with no rows, is returned as its message
	''' instead, so the caller receives either a count or an error text.
	''' </summary>
	Public Function f_strActualizar_seg_perfil_funcionalidad_aux(ByVal p_str_uid As String, ByVal p_str_perfil_funcionalidad_perfil_perfil As String, ByVal p_str_perfil_funcionalidad_perfil_perfil_codigo As String, ByVal p_str_perfil_funcionalidad_funcionalidad_funcionalidad As String, ByVal p_str_perfil_funcionalidad_funcionalidad_funcionalidad_codigo As String) As String

		Dim p_dts_datos As New DataSet
		Dim p_str_resultado As String = ""
		Dim p_dbc_comando As DbCommand

		p_dbc_comando = m_db.GetSqlStringCommand("ins_seg_perfil_funcionalidad_aux")
		p_dbc_comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(p_dbc_comando, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(p_dbc_comando, "@p_perfil_funcionalidad_perfil_perfil", DbType.String, p_str_perfil_funcionalidad_perfil_perfil)
		m_db.AddInParameter(p_dbc_comando, "@p_perfil_funcionalidad_perfil_perfil_codigo", DbType.String, p_str_perfil_funcionalidad_perfil_perfil_codigo)
		m_db.AddInParameter(p_dbc_comando, "@p_perfil_funcionalidad_funcionalidad_funcionalidad", DbType.String, p_str_perfil_funcionalidad_funcionalidad_funcionalidad)
		m_db.AddInParameter(p_dbc_comando, "@p_perfil_funcionalidad_funcionalidad_funcionalidad_codigo", DbType.String, p_str_perfil_funcionalidad_funcionalidad_funcionalidad_codigo)

		Try
			p_dts_datos = m_db.ExecuteDataSet(p_dbc_comando)
			' Tables.Count - 1 selects the final result set, whatever result sets come before it.
			p_str_resultado = p_dts_datos.Tables(p_dts_datos.Tables.Count - 1).Rows(0)("v_count")
			p_dts_datos.Dispose()
		Catch ex As Exception
			p_str_resultado = ex.Message
		End Try

		f_strActualizar_seg_perfil_funcionalidad_aux = p_str_resultado
	End Function
	''' <summary>
	''' Calls the same ins_seg_perfil_funcionalidad_aux procedure with the same parameters as
	''' f_strActualizar_seg_perfil_funcionalidad_aux, and returns v_count or the error message in
	''' the same way.
	''' </summary>
	Public Function f_strInsertar_seg_perfil_funcionalidad_aux(ByVal p_str_uid As String, ByVal p_str_perfil_funcionalidad_perfil_perfil As String, ByVal p_str_perfil_funcionalidad_perfil_perfil_codigo As String, ByVal p_str_perfil_funcionalidad_funcionalidad_funcionalidad As String, ByVal p_str_perfil_funcionalidad_funcionalidad_funcionalidad_codigo As String) As String

		Dim p_dts_datos As New DataSet
		Dim p_str_resultado As String = ""
		Dim p_dbc_comando As DbCommand

		p_dbc_comando = m_db.GetSqlStringCommand("ins_seg_perfil_funcionalidad_aux")
		p_dbc_comando.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(p_dbc_comando, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(p_dbc_comando, "@p_perfil_funcionalidad_perfil_perfil", DbType.String, p_str_perfil_funcionalidad_perfil_perfil)
		m_db.AddInParameter(p_dbc_comando, "@p_perfil_funcionalidad_perfil_perfil_codigo", DbType.String, p_str_perfil_funcionalidad_perfil_perfil_codigo)
		m_db.AddInParameter(p_dbc_comando, "@p_perfil_funcionalidad_funcionalidad_funcionalidad", DbType.String, p_str_perfil_funcionalidad_funcionalidad_funcionalidad)
		m_db.AddInParameter(p_dbc_comando, "@p_perfil_funcionalidad_funcionalidad_funcionalidad_codigo", DbType.String, p_str_perfil_funcionalidad_funcionalidad_funcionalidad_codigo)

		Try
			p_dts_datos = m_db.ExecuteDataSet(p_dbc_comando)
			p_str_resultado = p_dts_datos.Tables(p_dts_datos.Tables.Count - 1).Rows(0)("v_count")
			p_dts_datos.Dispose()
		Catch ex As Exception
			p_str_resultado = ex.Message
		End Try

		f_strInsertar_seg_perfil_funcionalidad_aux = p_str_resultado
	End Function

	''' <summary>
	''' Makes the set of active functionalities of profile p_int_idperfil equal the given array.
	''' Every existing link of the profile is first deactivated, and then each array item either
	''' reactivates its existing row or is inserted. Example: with links to functionalities 3 and 5
	''' and the array {5, 9}, rows 3 and 5 are set inactive, row 5 is set active again and a link to
	''' 9 is inserted. An empty array leaves every link inactive. The returned text joins every
	''' error message.
	''' </summary>
	Public Function f_str_actualizarXperfil(ByVal [funcionalidad] As Integer(), ByVal p_int_idperfil As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
		Dim p_str_resultado As String = ""

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If

		' One connection and one transaction cover every activation and insert. The transaction is
		' committed only if the whole loop ends without an exception or error text.
		Using p_cnx_conexion = m_db.CreateConnection()
			p_cnx_conexion.Open()
			Dim p_trn_transaccion As DbTransaction = p_cnx_conexion.BeginTransaction()
			Try
				' The existing links are read through a separate connection opened by the shared
				' query, outside the transaction. The read happens before any change, so dt holds
				' the rows as they stood before this call.
				Dim dt As DataTable = f_dttseg_perfil_funcionalidades("[id_perfil]=" & p_int_idperfil, "", "id,[id_funcionalidad],active", p_str_eid)
				' Setting a_bol_active to False before the loop makes every f_strActivar call in
				' it a deactivation.
				a_bol_active = False
				For Each dr As DataRow In dt.Rows
					a_int_id = dr("id")
					p_str_resultado &= Me.f_strActivar(p_trn_transaccion)
				Next

				For Each item In [funcionalidad]
					' a_bol_active doubles as the found flag. It is reset to False for each item
					' and set True when a matching row is reactivated; if it is still False
					' afterwards, an insert is needed.
					a_bol_active = False
					For Each dr As DataRow In dt.Rows
						If item = dr("id_funcionalidad") Then
							a_bol_active = True
							a_int_id = dr("id")
							p_str_resultado &= Me.f_strActivar(p_trn_transaccion)
							' Stops at the first matching row, so only one link per functionality
							' is reactivated even if the profile has several.
							Exit For
						End If
					Next
					If Not a_bol_active Then
						a_int_id_perfil = p_int_idperfil
						a_int_id_funcionalidad = item
						' f_strInsertar overwrites a_int_id with the new id. Because dt is not
						' refreshed, an item that appears twice in the array and has no existing
						' row is inserted once per occurrence.
						p_str_resultado &= Me.f_strInsertar(p_str_uid, p_str_eid, p_trn_transaccion)
					End If
				Next
				If p_str_resultado = "" Then
					p_trn_transaccion.Commit()
				Else
					p_trn_transaccion.Rollback()
				End If
			Catch ex As Exception
				' The original message is appended only after a successful rollback; if Rollback
				' itself throws, its exception type and message are appended instead.
				Try
					p_trn_transaccion.Rollback()
					p_str_resultado &= ex.Message
				Catch ex2 As Exception
					p_str_resultado &= "Rollback Exception Type: " & ex2.GetType().ToString() + " - Message: " + ex2.Message
				End Try
			Finally
				p_cnx_conexion.Close()
			End Try
		End Using

		f_str_actualizarXperfil = p_str_resultado
	End Function
	''' <summary>
	''' Mirrors f_str_actualizarXperfil with the roles swapped. It makes the set of active profiles
	''' linked to functionality p_int_idfuncionalidad equal the given array. It deactivates all the
	''' functionality's links, reactivates matching rows and inserts missing ones, all in one
	''' transaction that commits only when no error text was gathered.
	''' </summary>
	Public Function f_str_actualizarXfuncionalidad(ByVal [perfil] As Integer(), ByVal p_int_idfuncionalidad As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
		Dim p_str_resultado As String = ""

		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If

		Using p_cnx_conexion = m_db.CreateConnection()
			p_cnx_conexion.Open()
			Dim p_trn_transaccion As DbTransaction = p_cnx_conexion.BeginTransaction()
			Try
				' Filters by [id_funcionalidad] and reads id_perfil, so the loop below compares
				' array items with profile ids. For example, functionality 12 linked to profiles 1
				' and 2, with the array {2, 4}, ends with the links to 2 and 4 active and the link
				' to 1 inactive.
				Dim dt As DataTable = f_dttseg_perfil_funcionalidades("[id_funcionalidad]=" & p_int_idfuncionalidad, "", "id,[id_perfil],active", p_str_eid)
				a_bol_active = False
				For Each dr As DataRow In dt.Rows
					a_int_id = dr("id")
					p_str_resultado &= Me.f_strActivar(p_trn_transaccion)
				Next

				For Each item In [perfil]
					' As in the profile variant, a_bol_active is reset for each item and records
					' whether a matching row was reactivated.
					a_bol_active = False
					For Each dr As DataRow In dt.Rows
						If item = dr("id_perfil") Then
							a_bol_active = True
							a_int_id = dr("id")
							p_str_resultado &= Me.f_strActivar(p_trn_transaccion)
							Exit For
						End If
					Next
					If Not a_bol_active Then
						' Both ids are set before each insert. a_int_id_perfil changes per item,
						' while a_int_id_funcionalidad stays the same across items.
						a_int_id_funcionalidad = p_int_idfuncionalidad
						a_int_id_perfil = item
						p_str_resultado &= Me.f_strInsertar(p_str_uid, p_str_eid, p_trn_transaccion)
					End If
				Next
				If p_str_resultado = "" Then
					p_trn_transaccion.Commit()
				Else
					p_trn_transaccion.Rollback()
				End If
			Catch ex As Exception
				Try
					p_trn_transaccion.Rollback()
					p_str_resultado &= ex.Message
				Catch ex2 As Exception
					p_str_resultado &= "Rollback Exception Type: " & ex2.GetType().ToString() + " - Message: " + ex2.Message
				End Try
			Finally
				p_cnx_conexion.Close()
			End Try
		End Using

		f_str_actualizarXfuncionalidad = p_str_resultado
	End Function


End Class
End Namespace
