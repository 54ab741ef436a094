' Reads and writes one application record through stored procedures, using the Enterprise Library
' Database built from the connection string of conexion. The id constructor loads a row into both
' the public a_ fields and their private m_ copies. f_strActualizar later sends only the fields
' whose a_ value differs from its copy, then realigns the copies. f_strInsertar stores the given
' uid and eid and reads back the new id. The shared functions build their own Database and return
' lists as a DataTable, switching to the "_m" procedure whenever an eid is given.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Public a_ fields are the editable values; private m_ fields keep the values as loaded or last updated, which
''' f_strActualizar compares against.
''' </summary>
<Serializable()>
Public Class gui_aplicacion

	''' <summary>
	''' Stays 0 until the id constructor loads a row or f_strInsertar reads back the new id; update,
	''' activation, the auxiliary query and f_dtt_funcionalidades all send this value as the record
	''' id.
	''' </summary>
	Public a_int_id As Integer = 0
	Public a_bol_active As Boolean = True
	Public a_str_aplicacion As String = ""
	Public a_str_aplicacion_codigo As String = ""

	Private m_int_id As Integer = 0
	Private m_bol_active As Boolean = True
	Private m_str_aplicacion As String = ""
	Private m_str_aplicacion_codigo As String = ""
	''' <summary>
	''' Set only from the loaded row or from the arguments of f_strInsertar, and exposed read-only
	''' through f_str_getUid and f_str_getEid.
	''' </summary>
	Private m_str_uid As String = ""
	Private m_str_eid As String = ""
	''' <summary>
	''' Sent as the modifying user on update and activation, and as both the creating and the
	''' modifying user on insert.
	''' </summary>
	Private m_int_id_usuario_modifico As Integer = 0

	''' <summary>
	''' Not serialized, so a deserialized instance holds Nothing here until f_strInsertar,
	''' f_strActualizar, f_strActivar or f_dtt_funcionalidades creates a new one.
	''' </summary>
	<NonSerialized()>
	Dim m_db As Database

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
	''' Makes no database read, so every field keeps its default, with id 0, until values are
	''' assigned or f_strInsertar runs.
	''' </summary>
	Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
	End Sub

	''' <summary>
	''' If reg_gui_aplicacion returns no row, the instance keeps its defaults and no error is
	''' raised.
	''' </summary>
	Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		Dim dtrReader As Data.SqlClient.SqlDataReader = Nothing
		Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("reg_gui_aplicacion")
		dbcComando.CommandType = CommandType.StoredProcedure
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
		m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)
		Try
			dtrReader = m_db.ExecuteReader(dbcComando)
			If dtrReader.Read Then
				' A null column leaves both the a_ field and its m_ copy at the default, so the
				' two stay equal and f_strActualizar will not send that column unless the caller
				' changes it.
				If dtrReader("id").GetType().ToString() <> "System.DBNull" Then
					a_int_id = dtrReader("id")
					m_int_id = a_int_id
				End If
				If dtrReader("uid").GetType().ToString() <> "System.DBNull" Then
					m_str_uid = dtrReader("uid")
				End If
				If dtrReader("eid").GetType().ToString() <> "System.DBNull" Then
					m_str_eid = dtrReader("eid")
				End If
				If dtrReader("active").GetType().ToString() <> "System.DBNull" Then
					a_bol_active = dtrReader("active")
					m_bol_active = a_bol_active
				End If
				If dtrReader("aplicacion").GetType().ToString() <> "System.DBNull" Then
					a_str_aplicacion = dtrReader("aplicacion")
					m_str_aplicacion = a_str_aplicacion
				End If
				If dtrReader("aplicacion_codigo").GetType().ToString() <> "System.DBNull" Then
					a_str_aplicacion_codigo = dtrReader("aplicacion_codigo")
					m_str_aplicacion_codigo = a_str_aplicacion_codigo
				End If
			End If
		Catch ex As Exception
			' The reader is closed here and again in Finally; the IsClosed test keeps the second
			' close from acting on an already closed reader. The rethrown exception carries only
			' the message, prefixed with the class name.
			If dtrReader Is Nothing = False Then
				If dtrReader.IsClosed = False Then
					dtrReader.Close()
				End If
			End If
			Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
		Finally
			If dtrReader Is Nothing = False Then
				If dtrReader.IsClosed = False Then
					dtrReader.Close()
				End If
			End If
		End Try
	End Sub

	Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
		f_strActualizar = ""
		Dim intFilasAfectadas As Integer
		Dim dbcComando As DbCommand
		' m_db is not serialized, so it is rebuilt here after deserialization before any command
		' is created.
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		dbcComando = m_db.GetSqlStringCommand("upd_gui_aplicacion")
		dbcComando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
		' Only fields whose public value differs from the copy loaded by the constructor or last update are sent;
		' unchanged ones send no parameter at all.
		If a_bol_active <> m_bol_active Then
			m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
		End If
		If a_str_aplicacion <> m_str_aplicacion Then
			m_db.AddInParameter(dbcComando, "@p_aplicacion", DbType.String, a_str_aplicacion)
		End If
		If a_str_aplicacion_codigo <> m_str_aplicacion_codigo Then
			m_db.AddInParameter(dbcComando, "@p_aplicacion_codigo", DbType.String, a_str_aplicacion_codigo)
		End If
		m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			' When a transaction is passed, the command runs inside it, and committing or rolling
			' it back is left to the caller.
			If p_trn Is Nothing = False Then
				intFilasAfectadas = m_db.ExecuteNonQuery(dbcComando, p_trn)
			Else
				intFilasAfectadas = m_db.ExecuteNonQuery(dbcComando)
			End If
			' The copies are realigned only after the command succeeds, so a failed update sends
			' the same changes again on the next call, while a repeat call after success sends
			' only the id and the user.
			m_bol_active = a_bol_active
			m_str_aplicacion = a_str_aplicacion
			m_str_aplicacion_codigo = a_str_aplicacion_codigo
		Catch ex As Exception
			f_strActualizar = ex.Message
		End Try
	End Function

	''' <summary>
	''' Returns "" on success, the fixed message if the procedure returns no row, or the exception
	''' message. The uid and eid are stored before the call, so they stay set even when the insert
	''' fails. a_bol_active is not sent.
	''' </summary>
	Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		Dim dtrReader As Data.SqlClient.SqlDataReader = Nothing
		Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("ins_gui_aplicacion")
		Dim strMensaje As String = ""
		m_str_eid = p_str_eid
		m_str_uid = p_str_uid
		dbcComando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
		m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)
		m_db.AddInParameter(dbcComando, "@p_aplicacion", DbType.String, a_str_aplicacion)
		m_db.AddInParameter(dbcComando, "@p_aplicacion_codigo", DbType.String, a_str_aplicacion_codigo)
		m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
		m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If p_trn Is Nothing = False Then
				dtrReader = m_db.ExecuteReader(dbcComando, p_trn)
			Else
				dtrReader = m_db.ExecuteReader(dbcComando)
			End If
			If dtrReader.Read Then
				' Only a_int_id is updated; the m_ copies of aplicacion and codigo keep their
				' defaults. A following f_strActualizar therefore sends any non-empty aplicacion
				' or codigo as changed.
				a_int_id = dtrReader("id")
			Else
				strMensaje = "No se insertó el registro"
			End If
		Catch ex As Exception
			strMensaje = ex.Message
		Finally
			If dtrReader Is Nothing = False Then
				If dtrReader.IsClosed = False Then
					dtrReader.Close()
				End If
			End If
		End Try
		Return strMensaje
	End Function

	''' <summary>
	''' Sends a_bol_active whether or not it changed, and leaves m_bol_active as it was. Returns ""
	''' on success, or the message prefixed with the class name.
	''' </summary>
	Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
		f_strActivar = ""
		Dim intFilasAfectadas As Integer
		Dim dbcComando As DbCommand
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		dbcComando = m_db.GetSqlStringCommand("act_gui_aplicacion")
		dbcComando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
		m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
		m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If p_trn Is Nothing = False Then
				intFilasAfectadas = m_db.ExecuteNonQuery(dbcComando, p_trn)
			Else
				intFilasAfectadas = m_db.ExecuteNonQuery(dbcComando)
			End If
		Catch ex As Exception
			Return Me.GetType.Name & " - f_strActivar : " & ex.Message
		End Try

	End Function

	''' <summary>
	''' The id arrives as text and is converted with CInt before the Try, so text that is not a
	''' number throws to the caller instead of being returned. The active flag is False only for
	''' "0"; any other text, including "", gives True.
	''' </summary>
	Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
		f_strActivarXID = ""
		Dim intFilasAfectadas As Integer
		Dim dbcComando As DbCommand
		Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		dbcComando = m_db.GetSqlStringCommand("act_gui_aplicacion")
		dbcComando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
		m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
		m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
		Try
			If p_trn Is Nothing = False Then
				intFilasAfectadas = m_db.ExecuteNonQuery(dbcComando, p_trn)
			Else
				intFilasAfectadas = m_db.ExecuteNonQuery(dbcComando)
			End If
		Catch ex As Exception
			Return " - f_strActivarXID : " & ex.Message
		End Try
	End Function

	Public Shared Function f_dttgui_aplicaciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
		Dim dtsResultado As New DataSet
		Dim dbcComando As DbCommand
		Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		If p_str_eid = "" Then
			dbcComando = db.GetSqlStringCommand("sel_gui_aplicaciones")
		Else
			dbcComando = db.GetSqlStringCommand("sel_gui_aplicaciones_m")
			db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
		End If
		dbcComando.CommandType = CommandType.StoredProcedure
		If p_str_filtro <> "" Then
			db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
		End If
		If p_str_orden <> "" Then
			db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
		End If
		If p_str_campos <> "" Then
			db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
		End If
		Try
			dtsResultado = db.ExecuteDataSet(dbcComando)
			dtsResultado.Tables(0).TableName = "gui_aplicacion"
			Return dtsResultado.Tables(0)
		Catch ex As Exception
			Throw New Exception("f_dttgui_aplicaciones : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same choice as f_dttgui_aplicaciones between the plain and "_m" procedure, with no filter,
	''' order or field arguments. The first table is returned as "gui_aplicacion".
	''' </summary>
	Public Shared Function f_dttListagui_aplicaciones(ByVal p_str_eid As String) As DataTable
		Dim dtsResultado As New DataSet
		Dim dbcComando As DbCommand
		Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		If p_str_eid = "" Then
			dbcComando = db.GetSqlStringCommand("lis_gui_aplicaciones")
		Else
			dbcComando = db.GetSqlStringCommand("lis_gui_aplicaciones_m")
			db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
		End If
		dbcComando.CommandType = CommandType.StoredProcedure
		Try
			dtsResultado = db.ExecuteDataSet(dbcComando)
			dtsResultado.Tables(0).TableName = "gui_aplicacion"
			Return dtsResultado.Tables(0)
		Catch ex As Exception
			Throw New Exception(" - f_dttListagui_aplicaciones : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Runs reg_gui_aplicacion_aux for the current a_int_id on the instance's m_db, and rethrows
	''' any failure with the class name as a prefix.
	''' </summary>
	Public Sub f_str_enlazarAuxiliares()
		Dim dtsResultado As New DataSet
		Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("reg_gui_aplicacion_aux")
		dbcComando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
		Try
			dtsResultado = m_db.ExecuteDataSet(dbcComando)
			If dtsResultado.Tables.Count = 1 Then
				If dtsResultado.Tables(0).Rows.Count = 1 Then
				End If
			End If
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
		End Try
	End Sub
	Public Function f_dtt_funcionalidades(ByVal p_str_eid As String) As DataTable
		Dim dtsResultado As New DataSet
		Dim dbcComando As DbCommand
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
		End If
		If p_str_eid = "" Then
			dbcComando = m_db.GetSqlStringCommand("sel_gui_funcionalidadesXaplicacion")
		Else
			dbcComando = m_db.GetSqlStringCommand("sel_gui_funcionalidadesXaplicacion_m")
			m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
		End If
		dbcComando.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(dbcComando, "@p_id_aplicacion", DbType.Int32, a_int_id)
		Try
			dtsResultado = m_db.ExecuteDataSet(dbcComando)
			dtsResultado.Tables(0).TableName = "gui_aplicacion"
			Return dtsResultado.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttfuncionalidad : " & ex.Message)
		End Try
	End Function

End Class
End Namespace
