' Maps one corrimientoVisitaFija record to an object and runs its stored procedures through an
' Enterprise Library Database. A constructor either starts empty or loads a row by id, filling
' each public a_ field and a private m_ twin. Callers then edit the a_ fields, and f_strActualizar
' sends only the fields that differ from their twin. Insert, update and activate return an error
' message, where an empty string means success, and can join a caller's transaction. Shared
' methods read list tables or switch activation without an instance, and the _aux methods post
' uid-keyed data to a separate procedure.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data

Namespace capadatos.samm_datos
<Serializable()>
Public Class cnt_corrimientoVisitaFija

	''' <summary>
	''' Public working values that callers read and edit. Each one except a_str_visitaFija_aux has
	''' an m_ twin below that holds the value as loaded.
	''' </summary>
	Public a_int_id As Integer = 0
	Public a_bol_active As Boolean = True
	Public a_str_corrimientoVisitaFija As String = ""
	Public a_str_corrimientoVisitaFija_codigo As String = ""
	Public a_dat_fechaOriginal_ff As Date = #1/1/1900#
	Public a_int_id_visitaFija As Integer = 0
	Public a_str_visitaFija_aux As String = ""

	''' <summary>
	''' Values as the constructor loaded them. f_strActualizar compares each a_ field with its twin
	''' here to decide which parameters to send. Nothing outside the loading constructor writes
	''' these fields.
	''' </summary>
	Private m_int_id As Integer = 0
	Private m_bol_active As Boolean = True
	Private m_str_corrimientoVisitaFija As String = ""
	Private m_str_corrimientoVisitaFija_codigo As String = ""
	Private m_dat_fechaOriginal_ff As Date = #1/1/1900#
	Private m_int_id_visitaFija As Integer = 0
	Private m_str_visitaFija_aux As String = ""

	''' <summary>
	''' Set by the loading constructor from the row, or by f_strInsertar from its arguments. They
	''' are exposed only through the getters.
	''' </summary>
	Private m_str_uid As String = ""
	Private m_str_eid As String = ""
	''' <summary>
	''' Sent as the modifying user by every write, and also as the creating user on insert.
	''' </summary>
	Private m_int_id_usuario_modifico As Integer = 0

	''' <summary>
	''' Not serialized, so after deserialization this is Nothing. f_strInsertar, f_strActualizar,
	''' f_strActivar and the two _aux methods recreate it before use when it is Nothing.
	''' </summary>
	<NonSerialized()>
	Private m_db As Database

	Function f_str_getUid() As String
		Return m_str_uid
	End Function

	Function f_str_getEid() As String
		Return m_str_eid
	End Function

	Function f_int_getIdUsuarioModifico() As Integer
		Return m_int_id_usuario_modifico
	End Function

	''' <summary>
	''' Builds an empty record, so each field keeps its default, such as id 0 and the date 1/1/1900.
	''' Use this before f_strInsertar.
	''' </summary>
	Sub New(ByVal p_int_idUsuarioModifico As Integer)
		m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
	End Sub

	''' <summary>
	''' Loads one row by id. If no row comes back, every field keeps its default and no error is
	''' raised, so callers should check a_int_id.
	''' </summary>
	Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

		m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		Dim dtrDatos As SqlDataReader = Nothing
		Dim cmdEstado As DbCommand = m_db.GetSqlStringCommand("reg_cnt_corrimientoVisitaFija")
		cmdEstado.CommandType = System.Data.CommandType.StoredProcedure
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
		m_db.AddInParameter(cmdEstado, "@p_id", DbType.Int32, p_id)
		Try
			dtrDatos = m_db.ExecuteReader(cmdEstado)

			If dtrDatos.Read Then
				' Checks for a DB null by runtime type name. A null column leaves both the a_
				' field and its m_ twin at their defaults.
				If dtrDatos("id").GetType().ToString <> "System.DBNull" Then
					a_int_id = dtrDatos("id")
					m_int_id = a_int_id
				End If
				If dtrDatos("uid").GetType().ToString <> "System.DBNull" Then
					m_str_uid = dtrDatos("uid")
				End If
				If dtrDatos("eid").GetType().ToString <> "System.DBNull" Then
					m_str_eid = dtrDatos("eid")
				End If
				If dtrDatos("active").GetType().ToString <> "System.DBNull" Then
					a_bol_active = dtrDatos("active")
					m_bol_active = a_bol_active
				End If
				If dtrDatos("corrimientoVisitaFija").GetType().ToString <> "System.DBNull" Then
					a_str_corrimientoVisitaFija = dtrDatos("corrimientoVisitaFija")
					m_str_corrimientoVisitaFija = a_str_corrimientoVisitaFija
				End If
				If dtrDatos("corrimientoVisitaFija_codigo").GetType().ToString <> "System.DBNull" Then
					a_str_corrimientoVisitaFija_codigo = dtrDatos("corrimientoVisitaFija_codigo")
					m_str_corrimientoVisitaFija_codigo = a_str_corrimientoVisitaFija_codigo
				End If
				If dtrDatos("fechaOriginal_ff").GetType().ToString <> "System.DBNull" Then
					a_dat_fechaOriginal_ff = dtrDatos("fechaOriginal_ff")
					m_dat_fechaOriginal_ff = a_dat_fechaOriginal_ff
				End If
				If dtrDatos("id_visitaFija").GetType().ToString <> "System.DBNull" Then
					a_int_id_visitaFija = dtrDatos("id_visitaFija")
					m_int_id_visitaFija = a_int_id_visitaFija
				End If

			End If
		Catch ex As Exception
			' Closes the reader before wrapping the error, so the message carries the class name
			' while the original exception type is lost.
			If Not dtrDatos Is Nothing Then
				If Not dtrDatos.IsClosed Then
					dtrDatos.Close()
				End If
			End If
			Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
		Finally
			' Runs after Catch as well, and the IsClosed guard stops a second Close.
			If Not dtrDatos Is Nothing Then
				If Not dtrDatos.IsClosed Then
					dtrDatos.Close()
				End If
			End If
		End Try
	End Sub

	''' <summary>
	''' Returns an empty string on success or the exception message on failure. It never throws for
	''' database errors. The affected row count is read but not checked, so an id that matches
	''' nothing still returns an empty string.
	''' </summary>
	Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
		Dim strError As String = ""

		If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		Dim cmdEstado As DbCommand = m_db.GetSqlStringCommand("upd_cnt_corrimientoVisitaFija")
		cmdEstado.CommandType = System.Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmdEstado, "@p_id", DbType.Int32, a_int_id)
		' Optional parameters are added only for changed fields. For example, after loading a row
		' with active True and setting a_bol_active to False, only @p_id, @p_active and
		' @p_id_usuario_Modifico are sent. With no changes, just the id and user go out.
		If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmdEstado, "@p_active", DbType.Boolean, a_bol_active)
		If a_str_corrimientoVisitaFija <> m_str_corrimientoVisitaFija Then m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija", DbType.String, a_str_corrimientoVisitaFija)
		If a_str_corrimientoVisitaFija_codigo <> m_str_corrimientoVisitaFija_codigo Then m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija_codigo", DbType.String, a_str_corrimientoVisitaFija_codigo)
		If a_dat_fechaOriginal_ff <> m_dat_fechaOriginal_ff Then m_db.AddInParameter(cmdEstado, "@p_fechaOriginal_ff", DbType.DateTime, a_dat_fechaOriginal_ff)
		If a_int_id_visitaFija <> m_int_id_visitaFija Then m_db.AddInParameter(cmdEstado, "@p_id_visitaFija", DbType.Int32, a_int_id_visitaFija)

		m_db.AddInParameter(cmdEstado, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

		Dim intNumReg As Integer
		Try
			' When a transaction is passed, the command runs on it, so commit or rollback stays
			' with the caller.
			If Not p_trn Is Nothing Then
				intNumReg = m_db.ExecuteNonQuery(cmdEstado, p_trn)
			Else
				intNumReg = m_db.ExecuteNonQuery(cmdEstado)
			End If

		Catch ex As Exception
			strError = ex.Message
		End Try
		Return strError

	End Function ' Fin: Function f_strActualizar

	''' <summary>
	''' Stores uid and eid on the object, then sends every a_ field except a_bol_active. Only
	''' a_int_id is filled from the result. The m_ snapshot stays at its defaults, so a later
	''' f_strActualizar on this object treats any field that differs from those defaults as changed.
	''' </summary>
	Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

		If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

		Dim dtrDatos As SqlDataReader = Nothing
		Dim cmdEstado As DbCommand = m_db.GetSqlStringCommand("ins_cnt_corrimientoVisitaFija")
		Dim strError As String = ""
		m_str_eid = p_str_eid
		m_str_uid = p_str_uid
		cmdEstado.CommandType = System.Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmdEstado, "@p_uid", DbType.String, m_str_uid)
		m_db.AddInParameter(cmdEstado, "@p_eid", DbType.String, m_str_eid)
		m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija", DbType.String, a_str_corrimientoVisitaFija)
		m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija_codigo", DbType.String, a_str_corrimientoVisitaFija_codigo)
		m_db.AddInParameter(cmdEstado, "@p_fechaOriginal_ff", DbType.DateTime, a_dat_fechaOriginal_ff)
		m_db.AddInParameter(cmdEstado, "@p_id_visitaFija", DbType.Int32, a_int_id_visitaFija)
		' Both the creating and the modifying user come from the value given to the constructor.
		m_db.AddInParameter(cmdEstado, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
		m_db.AddInParameter(cmdEstado, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
			If Not p_trn Is Nothing Then
				dtrDatos = m_db.ExecuteReader(cmdEstado, p_trn)
			Else
				dtrDatos = m_db.ExecuteReader(cmdEstado)
			End If
			' The procedure must return a row with an id column. An empty result becomes the fixed
			' message below, not an exception.
			If dtrDatos.Read Then
				a_int_id = dtrDatos("id")
			Else
				strError = "No se insertó el registro"
			End If
		Catch ex As Exception
			strError = ex.Message
		Finally
			If Not dtrDatos Is Nothing Then
				If Not dtrDatos.IsClosed Then
					dtrDatos.Close()
				End If
			End If
		End Try
		Return strError

	End Function 'f_strInsertar

	''' <summary>
	''' Always sends a_bol_active, whether or not it differs from the loaded value, and reuses
	''' a_int_id as the key. Errors come back prefixed with the class and method name.
	''' </summary>
	Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
		If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		Dim intNumReg As Integer
		Dim strError As String = ""

		Dim cmdEstado As DbCommand = m_db.GetSqlStringCommand("act_cnt_corrimientoVisitaFija")
		cmdEstado.CommandType = System.Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmdEstado, "@p_id", DbType.Int32, a_int_id)
		m_db.AddInParameter(cmdEstado, "@p_active", DbType.Boolean, a_bol_active)
		m_db.AddInParameter(cmdEstado, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
			If Not p_trn Is Nothing Then
				intNumReg = m_db.ExecuteNonQuery(cmdEstado, p_trn)
			Else
				intNumReg = m_db.ExecuteNonQuery(cmdEstado)
			End If
		Catch ex As Exception
			strError = Me.GetType().Name & " - f_strActivar : " & ex.Message
		End Try
		Return strError

	End Function

	''' <summary>
	''' Shared form of f_strActivar that opens its own Database and takes its values as strings.
	''' </summary>
	Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
		Dim intNumReg As Integer
		Dim strError As String = ""
		Dim m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

		Dim cmdEstado As DbCommand = m_db.GetSqlStringCommand("act_cnt_corrimientoVisitaFija")
		cmdEstado.CommandType = System.Data.CommandType.StoredProcedure
		' CInt runs before the Try, so a non-numeric id throws to the caller instead of returning
		' a message.
		m_db.AddInParameter(cmdEstado, "@p_id", DbType.Int32, CInt(p_int_id))
		' Only the exact string "0" means inactive. Any other text, including "" or "false",
		' activates the record.
		m_db.AddInParameter(cmdEstado, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
		m_db.AddInParameter(cmdEstado, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

		Try
			If Not p_trn Is Nothing Then
				intNumReg = m_db.ExecuteNonQuery(cmdEstado, p_trn)
			Else
				intNumReg = m_db.ExecuteNonQuery(cmdEstado)
			End If
		Catch ex As Exception
			strError = " - f_strActivarXID : " & ex.Message
		End Try
		Return strError

	End Function

	''' <summary>
	''' Returns the first result table, renamed. Database errors are rethrown with the method name
	''' instead of being returned as text.
	''' </summary>
	Shared Function f_dttcnt_corrimientoVisitaFijas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
		Dim dts As New DataSet
		Dim m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		Dim cmdEstado As DbCommand

		' An empty eid selects the procedure without the _m suffix. Any other value selects the _m
		' procedure and passes the eid as a parameter.
		If p_str_eid = "" Then
			cmdEstado = m_db.GetSqlStringCommand("sel_cnt_corrimientoVisitaFijas")
		Else
			cmdEstado = m_db.GetSqlStringCommand("sel_cnt_corrimientoVisitaFijas_m")
			m_db.AddInParameter(cmdEstado, "@p_eid", DbType.String, p_str_eid)
		End If

		cmdEstado.CommandType = System.Data.CommandType.StoredProcedure
		' Empty filter, order or field strings are left out entirely, so the procedure's own
		' defaults apply.
		If p_str_filtro <> "" Then m_db.AddInParameter(cmdEstado, "@p_filtro", DbType.String, p_str_filtro)
		If p_str_orden <> "" Then m_db.AddInParameter(cmdEstado, "@p_orden", DbType.String, p_str_orden)
		If p_str_campos <> "" Then m_db.AddInParameter(cmdEstado, "@p_campos", DbType.String, p_str_campos)

		Try
			dts = m_db.ExecuteDataSet(cmdEstado)
			dts.Tables(0).TableName = "cnt_corrimientoVisitaFija"
			Return (dts.Tables(0))
		Catch ex As Exception
			Throw New Exception("f_dttcnt_corrimientoVisitaFijas : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same eid-based choice of procedure as f_dttcnt_corrimientoVisitaFijas, but with no filter,
	''' order or field arguments.
	''' </summary>
	Shared Function f_dttListacnt_corrimientoVisitaFijas(ByVal p_str_eid As String) As DataTable

		Dim dts As New DataSet
		Dim m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		Dim cmdEstado As DbCommand

		If p_str_eid = "" Then
			cmdEstado = m_db.GetSqlStringCommand("lis_cnt_corrimientoVisitaFijas")
		Else
			cmdEstado = m_db.GetSqlStringCommand("lis_cnt_corrimientoVisitaFijas_m")
			m_db.AddInParameter(cmdEstado, "@p_eid", DbType.String, p_str_eid)
		End If

		cmdEstado.CommandType = System.Data.CommandType.StoredProcedure

		Try
			dts = m_db.ExecuteDataSet(cmdEstado)
			dts.Tables(0).TableName = "cnt_corrimientoVisitaFija"
			Return (dts.Tables(0))
		Catch ex As Exception
			Throw New Exception(" - f_dttListacnt_corrimientoVisitaFijas : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Fills a_str_visitaFija_aux for the current a_int_id from the visitaFija column of the
	''' auxiliary procedure. It uses m_db as it stands and does not recreate it.
	''' </summary>
	Sub f_str_enlazarAuxiliares()


		Dim dtsDatos As New DataSet

		Dim cmdEstado As DbCommand = m_db.GetSqlStringCommand("reg_cnt_corrimientoVisitaFija_aux")
		cmdEstado.CommandType = System.Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmdEstado, "@p_id", DbType.Int32, a_int_id)

		Try
			dtsDatos = m_db.ExecuteDataSet(cmdEstado)

			' Copies the value only when exactly one table with exactly one row comes back. Any
			' other shape leaves a_str_visitaFija_aux unchanged.
			If dtsDatos.Tables.Count = 1 AndAlso dtsDatos.Tables(0).Rows.Count = 1 Then
				a_str_visitaFija_aux = CStr(dtsDatos.Tables(0).Rows(0)("visitaFija"))

			End If
		Catch ex As Exception
			Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
		End Try

	End Sub

	''' <summary>
	''' Sends the same five arguments to the same ins_ procedure as
	''' f_strInsertar_cnt_corrimientoVisitaFija_aux, so the two methods behave the same way.
	''' </summary>
	Function f_strActualizar_cnt_corrimientoVisitaFija_aux(ByVal p_str_uid As String, ByVal p_str_corrimientoVisitaFija As String, ByVal p_str_corrimientoVisitaFija_codigo As String, ByVal p_str_corrimientoVisitaFija_visitaFija_visitaFija As String, ByVal p_str_corrimientoVisitaFija_visitaFija_visitaFija_codigo As String) As String
		If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		Dim dtsDatos As New DataSet
		Dim strError As String = ""

		Dim cmdEstado As DbCommand = m_db.GetSqlStringCommand("ins_cnt_corrimientoVisitaFija_aux")
		cmdEstado.CommandType = System.Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmdEstado, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija", DbType.String, p_str_corrimientoVisitaFija)
		m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija_codigo", DbType.String, p_str_corrimientoVisitaFija_codigo)
		m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija_visitaFija_visitaFija", DbType.String, p_str_corrimientoVisitaFija_visitaFija_visitaFija)
		m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija_visitaFija_visitaFija_codigo", DbType.String, p_str_corrimientoVisitaFija_visitaFija_visitaFija_codigo)

		Try
			dtsDatos = m_db.ExecuteDataSet(cmdEstado)
			' Reads v_count from the first row of the last result set and returns it as a string.
			' On an exception, the method returns the exception message through the same string.
			' Callers must tell the two cases apart by content. An empty last table raises an
			' exception here, and that message is what gets returned.
			strError = CStr(dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0)("v_count"))
			dtsDatos.Dispose()
		Catch ex As Exception
			strError = ex.Message
		End Try
		Return strError

	End Function

	''' <summary>
	''' Posts the uid-keyed auxiliary values without using any field of this object. Only m_db is
	''' used, and it is created if it is missing.
	''' </summary>
	Function f_strInsertar_cnt_corrimientoVisitaFija_aux(ByVal p_str_uid As String, ByVal p_str_corrimientoVisitaFija As String, ByVal p_str_corrimientoVisitaFija_codigo As String, ByVal p_str_corrimientoVisitaFija_visitaFija_visitaFija As String, ByVal p_str_corrimientoVisitaFija_visitaFija_visitaFija_codigo As String) As String
		If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		Dim dtsDatos As New DataSet
		Dim strError As String = ""

		Dim cmdEstado As DbCommand = m_db.GetSqlStringCommand("ins_cnt_corrimientoVisitaFija_aux")
		cmdEstado.CommandType = System.Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmdEstado, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija", DbType.String, p_str_corrimientoVisitaFija)
		m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija_codigo", DbType.String, p_str_corrimientoVisitaFija_codigo)
		m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija_visitaFija_visitaFija", DbType.String, p_str_corrimientoVisitaFija_visitaFija_visitaFija)
		m_db.AddInParameter(cmdEstado, "@p_corrimientoVisitaFija_visitaFija_visitaFija_codigo", DbType.String, p_str_corrimientoVisitaFija_visitaFija_visitaFija_codigo)

		Try
			dtsDatos = m_db.ExecuteDataSet(cmdEstado)
			' The count text is the normal result. Dispose runs only on this success path.
			strError = CStr(dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0)("v_count"))
			dtsDatos.Dispose()
		Catch ex As Exception
			strError = ex.Message
		End Try
		Return strError

	End Function

End Class
End Namespace
