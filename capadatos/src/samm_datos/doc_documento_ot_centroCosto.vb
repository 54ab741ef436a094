' Maps one row that links a work-order document to a cost center with a percentage, and reads,
' inserts, updates and switches that row on or off through stored procedures called via the
' Enterprise Library Database object. Public a_ fields hold the editable values, while private m_
' fields keep the values as loaded, so f_strActualizar can send only the columns that changed. The
' id-taking constructor loads a row, and the shared functions return lists as DataTables. The two
' f_str_actualizarX methods run one transaction that deactivates every link for one side, then
' reactivates or inserts one link per id in the given array.
Imports System.Data.SqlClient

Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos

<Serializable()>
Public Class doc_documento_ot_centroCosto

	''' <summary>
	''' Editable copy of the row; callers set these before calling the write methods, and the bulk
	''' methods overwrite a_int_id, a_bol_active and the two foreign keys as they loop.
	''' </summary>
	Public a_int_id As Integer = 0
Public a_bol_active As Boolean = true
Public a_str_documento_ot_centroCosto As String = ""
Public a_dbl_porcentaje As Double = 0
Public a_int_id_centroCosto As Integer = 0
Public a_str_centroCosto_aux As String = ""
Public a_int_id_documento_ot As Integer = 0
Public a_str_documento_ot_aux As String = ""
''' <summary>
''' Snapshot filled only by the loading constructor; nothing refreshes it after an update or insert,
''' so a second f_strActualizar call resends the same changed columns.
''' </summary>
Private m_int_id As Integer = 0
Private m_bol_active As Boolean = true
Private m_str_documento_ot_centroCosto As String = ""
Private m_dbl_porcentaje As Double = 0
Private m_int_id_centroCosto As Integer = 0
Private m_str_centroCosto_aux As String = ""
Private m_int_id_documento_ot As Integer = 0
Private m_str_documento_ot_aux As String = ""
''' <summary>
''' Filled from the loaded row or by f_strInsertar, and exposed only through the getters below.
''' </summary>
Private m_str_uid As String = ""
Private m_str_eid As String = ""
''' <summary>
''' Sent as the modifying user on every write, and also as the creating user on insert.
''' </summary>
Private m_int_id_usuario_modifico As Integer = 0
''' <summary>
''' After deserialization this is Nothing; only f_strInsertar rebuilds it, so the other instance
''' methods need an instance built by a constructor.
''' </summary>
<NonSerialized>
Private m_db As Database
Public Function f_str_getUid() As String
		f_str_getUid = m_str_uid
	End Function
Public Function f_str_getEid() As String
		f_str_getEid = m_str_eid
	End Function
Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
''' <summary>
''' For a new record: only the connection and user are set, and all fields keep their declared
''' defaults.
''' </summary>
Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
m_int_id_usuario_modifico = p_int_idUsuarioModifico
End Sub


	''' <summary>
	''' Loads one row through the reg_ procedure; if no row comes back, nothing is assigned and
	''' a_int_id stays 0. Any failure is rethrown with the class name prefixed.
	''' </summary>
	Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
		m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
Dim rdr As SqlDataReader = Nothing
			Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_ot_centroCosto")
			cmd.CommandType = CommandType.StoredProcedure

			m_int_id_usuario_modifico = p_int_idUsuarioModifico

			m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

			Try
				rdr = m_db.ExecuteReader(cmd)
				If (rdr.Read()) Then
				' A NULL column arrives as DBNull, and casting it would fail; skipping it leaves
				' both the a_ and m_ copies at their defaults, so they still compare equal.
				If rdr("id").GetType().ToString() <> "System.DBNull" Then
					a_int_id = CType(rdr("id"), Integer)
					m_int_id = a_int_id
				End If
				If rdr("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CType(rdr("uid"), String)
				If rdr("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CType(rdr("eid"), String)
				If rdr("active").GetType().ToString() <> "System.DBNull" Then
					a_bol_active = CType(rdr("active"), Boolean)
					m_bol_active = a_bol_active
				End If
				' The column names carry a dot and must be indexed exactly as the procedure
				' returns them.
				If rdr("documento.ot_centroCosto").GetType().ToString() <> "System.DBNull" Then
					a_str_documento_ot_centroCosto = CType(rdr("documento.ot_centroCosto"), String)
					m_str_documento_ot_centroCosto = a_str_documento_ot_centroCosto
				End If
				If rdr("porcentaje").GetType().ToString() <> "System.DBNull" Then
					a_dbl_porcentaje = CType(rdr("porcentaje"), Double)
					m_dbl_porcentaje = a_dbl_porcentaje
				End If
				If rdr("id_centroCosto").GetType().ToString() <> "System.DBNull" Then
					a_int_id_centroCosto = CType(rdr("id_centroCosto"), Integer)
					m_int_id_centroCosto = a_int_id_centroCosto
				End If
				If rdr("id_documento.ot").GetType().ToString() <> "System.DBNull" Then
					a_int_id_documento_ot = CType(rdr("id_documento.ot"), Integer)
					m_int_id_documento_ot = a_int_id_documento_ot
				End If
				End If
				
			Catch ex As Exception
		    ' The reader is closed in both Catch and Finally; the IsClosed test keeps the second
		    ' attempt from acting on an already-closed reader.
		    If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then
		        rdr.Close()
		    End If
		
			    Throw New Exception(Me.GetType().Name + "- New   : " & ex.Message)
			Finally
			    If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then
			        rdr.Close()
			    End If
			End Try
			
	End Sub
	Public Function f_strActualizar(Optional p_trn As System.Data.Common.DbTransaction=Nothing) As String
		Dim rowsAffected As Integer
		Dim resultado As String = ""
		Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_doc_documento_ot_centroCosto")
		cmd.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

		If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)

		If a_str_documento_ot_centroCosto <> m_str_documento_ot_centroCosto Then m_db.AddInParameter(cmd, "@p_documento_ot_centroCosto", DbType.String, a_str_documento_ot_centroCosto)

		If a_dbl_porcentaje <> m_dbl_porcentaje Then m_db.AddInParameter(cmd, "@p_porcentaje", DbType.Double, a_dbl_porcentaje)

		If a_int_id_centroCosto <> m_int_id_centroCosto Then m_db.AddInParameter(cmd, "@p_id_centroCosto", DbType.Int32, a_int_id_centroCosto)

		If a_int_id_documento_ot <> m_int_id_documento_ot Then m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
	
		m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
			' Passing the transaction makes the command run on that transaction's connection, so
			' the update commits or rolls back with the caller's other work.
			If p_trn IsNot Nothing Then
				rowsAffected = m_db.ExecuteNonQuery(cmd, p_trn)
			Else
				rowsAffected = m_db.ExecuteNonQuery(cmd)
			End If

		Catch ex As Exception
			resultado = ex.Message
		End Try

		Return resultado
	End Function
	
	''' <summary>
	''' Inserta un registro en la Base de Datos.
	''' </summary>
	''' <returns>
	''' Se retorna una cadena de caracteres que puede ser:
	''' Vacia: si la inserción fue realizada.
	''' Mensaje: si hubo un inconveniente y no pudo realizar la operación.
	''' </returns>
	Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String
		' Recreates the connection when missing, which covers deserialized instances.
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
		End If
		Dim rdr As SqlDataReader = Nothing
		Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_ot_centroCosto")
		Dim resultado As String = ""

		' Stored on the instance first so the getters report what was sent.
		m_str_eid = p_str_eid
		m_str_uid = p_str_uid
		cmd.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
		m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
	
		' No active flag is sent on insert, so its starting value is left to the procedure.
		m_db.AddInParameter(cmd, "@p_documento_ot_centroCosto", DbType.String, a_str_documento_ot_centroCosto)

		m_db.AddInParameter(cmd, "@p_porcentaje", DbType.Double, a_dbl_porcentaje)

		m_db.AddInParameter(cmd, "@p_id_centroCosto", DbType.Int32, a_int_id_centroCosto)

		m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)

		m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)

		m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
			If Not p_trn Is Nothing Then
				rdr = m_db.ExecuteReader(cmd, p_trn)
			Else
				rdr = m_db.ExecuteReader(cmd)
			End If
			' The procedure is expected to return the new id in its first row; only a_int_id
			' receives it, m_int_id stays unchanged. With no row, the Spanish message reports that
			' nothing was inserted.
			If rdr.Read Then
				a_int_id = rdr("id")
			Else
				resultado = "No se insertó el registro"
			End If
		Catch ex As Exception
			resultado = ex.Message
		Finally
			If Not rdr Is Nothing AndAlso Not rdr.IsClosed Then
				rdr.Close()
			End If
		End Try
		Return resultado
	End Function
	
	''' <summary>
	''' Unlike f_strActualizar, sends a_bol_active unconditionally, so false deactivates and true
	''' reactivates the row a_int_id points to. Errors come back prefixed with the class name.
	''' </summary>
	Public Function f_strActivar(Optional p_trn As System.Data.Common.DbTransaction=Nothing) As String
		Dim rowsAffected As Integer
		Dim resultado As String = ""
		Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_doc_documento_ot_centroCosto")
		cmd.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
		m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
		m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If p_trn IsNot Nothing Then
				rowsAffected = m_db.ExecuteNonQuery(cmd, p_trn)
			Else
				rowsAffected = m_db.ExecuteNonQuery(cmd)
			End If
		Catch ex As Exception
			resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
		End Try
		Return resultado
	End Function
	''' <summary>
	''' String-typed variant: "0" gives False and any other text, including "", gives True. CInt
	''' runs before the Try, so a non-numeric id throws instead of returning a message. The
	''' transaction parameter is required but Nothing is accepted.
	''' </summary>
	Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As System.Data.Common.DbTransaction) As String
			Dim rowsAffected As Integer
			Dim resultado As String = ""
			Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
			Dim cmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("act_doc_documento_ot_centroCosto")

			cmd.CommandType = CommandType.StoredProcedure
			db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
			db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
			db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
			
			Try
				If p_trn IsNot Nothing Then
					rowsAffected = db.ExecuteNonQuery(cmd, p_trn)
				Else
					rowsAffected = db.ExecuteNonQuery(cmd)
				End If
			Catch ex As Exception
				resultado =  " - f_strActivarXID : " + ex.Message
			End Try
			Return resultado

		End Function            

	''' <summary>
	''' An empty eid selects the plain procedure; otherwise the _m procedure receives the eid.
	''' Filter, order and field list are added only when non-empty and are passed as text fragments,
	''' for example "[id_documento.ot]=7" from the bulk methods. Errors are rethrown with the
	''' function name.
	''' </summary>
	Public Shared Function f_dttdoc_documento_ot_centroCostos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
		Dim ds As New DataSet
		Dim cmd As System.Data.Common.DbCommand
		Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
		If p_str_eid = "" Then
			cmd = db.GetSqlStringCommand("sel_doc_documento_ot_centroCostos")
		Else
			cmd = db.GetSqlStringCommand("sel_doc_documento_ot_centroCostos_m")
			db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
		End If

		cmd.CommandType = CommandType.StoredProcedure

		If p_str_filtro <> "" Then db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)

		If p_str_orden <> "" Then db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)

		If p_str_campos <> "" Then db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)

		Try
			ds = db.ExecuteDataSet(cmd)
			ds.Tables(0).TableName = "doc_documento.ot_centroCosto"
			Return ds.Tables(0)
		Catch ex As Exception
			Throw New Exception("f_dttdoc_documento.ot_centroCostos : " + ex.Message)
		End Try
	End Function

	''' <summary>
	''' Same eid rule as the filtered query, but with no filter, order or field parameters.
	''' </summary>
	Public Shared Function f_dttListadoc_documento_ot_centroCostos(ByVal p_str_eid As String) As DataTable
		Dim ds As New DataSet
		Dim cmd As System.Data.Common.DbCommand
		Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
		If p_str_eid = "" Then
			cmd = db.GetSqlStringCommand("lis_doc_documento_ot_centroCostos")
		Else
			cmd = db.GetSqlStringCommand("lis_doc_documento_ot_centroCostos_m")
			db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
		End If

		cmd.CommandType = CommandType.StoredProcedure

		Try
			ds = db.ExecuteDataSet(cmd)
			ds.Tables(0).TableName = "doc_documento_ot_centroCosto"
			Return ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(" - f_dttListadoc_documento.ot_centroCostos : " & ex.Message)
		End Try

	End Function
	
''' <summary>
''' Fills the two display fields only when the procedure returns exactly one table with exactly one
''' row; any other shape leaves them unchanged. Errors are rethrown with the class name.
''' </summary>
Public Sub f_str_enlazarAuxiliares()
	Dim ds As New DataSet
	Dim cmd As System.Data.Common.DbCommand =  m_db.GetSqlStringCommand("reg_doc_documento_ot_centroCosto_aux")
	cmd.CommandType = CommandType.StoredProcedure
	
	m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)


	Try
		ds = m_db.ExecuteDataSet(cmd)
		If ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count() = 1 Then
			a_str_centroCosto_aux = ds.Tables(0).Rows(0).Item("centroCosto")
			a_str_documento_ot_aux = ds.Tables(0).Rows(0).Item("documento_ot")
		End If

	Catch ex As Exception
		Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " & ex.Message)
	End Try
End Sub

''' <summary>
''' Calls the same ins_..._aux procedure with the same parameters as
''' f_strInsertar_doc_documento_ot_centroCosto_aux; the two bodies are separate, so a change to one
''' does not reach the other.
''' </summary>
Public Function f_strActualizar_doc_documento_ot_centroCosto_aux(ByVal p_str_uid As String, ByVal p_str_documento_ot_centroCosto_centroCosto_centroCosto As String, ByVal p_str_documento_ot_centroCosto_centroCosto_centroCosto_codigo As String, ByVal p_str_documento_ot_centroCosto_documento_ot_documento_ot As String) As String
	Dim ds As New DataSet
	Dim resultado As String = ""
	Dim cmd As System.Data.Common.DbCommand =  m_db.GetSqlStringCommand("ins_doc_documento_ot_centroCosto_aux")
	cmd.CommandType = CommandType.StoredProcedure
	m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
	m_db.AddInParameter(cmd, "@p_documento_ot_centroCosto_centroCosto_centroCosto", DbType.String, p_str_documento_ot_centroCosto_centroCosto_centroCosto)
	m_db.AddInParameter(cmd, "@p_documento_ot_centroCosto_centroCosto_centroCosto_codigo", DbType.String, p_str_documento_ot_centroCosto_centroCosto_centroCosto_codigo)
	m_db.AddInParameter(cmd, "@p_documento_ot_centroCosto_documento_ot_documento_ot", DbType.String, p_str_documento_ot_centroCosto_documento_ot_documento_ot)

	Try
		ds = m_db.ExecuteDataSet(cmd)
		' Reads v_count from the first row of the last result set; if that table is empty, Rows(0)
		' throws and the exception text is returned in place of the count.
		resultado = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
		ds.Dispose()
	Catch ex As Exception
		resultado = ex.Message
	End Try
	Return resultado
End Function
Public Function f_strInsertar_doc_documento_ot_centroCosto_aux(ByVal p_str_uid As String, ByVal p_str_documento_ot_centroCosto_centroCosto_centroCosto As String, ByVal p_str_documento_ot_centroCosto_centroCosto_centroCosto_codigo As String, ByVal p_str_documento_ot_centroCosto_documento_ot_documento_ot As String) As String
	Dim ds As New DataSet
	Dim resultado As String = ""
	Dim cmd As System.Data.Common.DbCommand =  m_db.GetSqlStringCommand("ins_doc_documento_ot_centroCosto_aux")
	cmd.CommandType = CommandType.StoredProcedure
	m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
	m_db.AddInParameter(cmd, "@p_documento_ot_centroCosto_centroCosto_centroCosto", DbType.String, p_str_documento_ot_centroCosto_centroCosto_centroCosto)
	m_db.AddInParameter(cmd, "@p_documento_ot_centroCosto_centroCosto_centroCosto_codigo", DbType.String, p_str_documento_ot_centroCosto_centroCosto_centroCosto_codigo)
	m_db.AddInParameter(cmd, "@p_documento_ot_centroCosto_documento_ot_documento_ot", DbType.String, p_str_documento_ot_centroCosto_documento_ot_documento_ot)

	Try
		ds = m_db.ExecuteDataSet(cmd)
		resultado = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
		ds.Dispose()
	Catch ex As Exception
		resultado = ex.Message
	End Try
	Return resultado
End Function
''' <summary>
''' Actualiza el documento_ot_centroCostos que está en enlace con el objeto documento_ot.
''' </summary>
''' <param name="centroCosto">Arreglo de identificadores de centroCostos.</param>
''' <param name="p_int_iddocumento_ot">Identificador del documento_ot.</param>
''' <param name="p_str_eid">Identificador de la empresa.</param>
''' <param name="p_str_uid">Identificador del usuario creador, se utilizará si se requiere insertar un nuevo registro en la tabla doc_documento_ot_centroCosto.</param>
Public Function f_str_actualizarXdocumento_ot(ByVal centroCosto() As Integer, ByVal p_int_iddocumento_ot As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
	' Example: document 7 has link 1 to cost center 3 and link 2 to center 5, and the array is {5,
	' 9}. Link 1 and link 2 are first deactivated; 5 matches link 2, which is reactivated; 9 has
	' no match, so a new row links 7 to 9. Messages from each call are appended to the result.
	Dim resultado As String = ""
	Dim cn As System.Data.Common.DbConnection = m_db.CreateConnection()
	Using cn
		cn.Open()
		Dim trn As System.Data.Common.DbTransaction = cn.BeginTransaction()
		Try
			' The list is read through a separate connection before any change in this
			' transaction, so the matching below works from the state as it was on entry.
			Dim dtt As DataTable = f_dttdoc_documento_ot_centroCostos("[id_documento.ot]=" & p_int_iddocumento_ot, "", "id,[id_centroCosto],active", p_str_eid)
			' With a_bol_active false, each f_strActivar call deactivates one existing link.
			a_bol_active = False
			For Each dr As DataRow In dtt.Rows
				a_int_id = dr("id")
				resultado += f_strActivar(trn)
			Next
			' a_bol_active doubles as the "found" flag for the current id: true after a match,
			' false when an insert is needed.
			For Each i As Integer In centroCosto
				a_bol_active = False
				For Each dr As DataRow In dtt.Rows
					If i = dr("id_centroCosto") Then
						a_bol_active = True
						a_int_id = dr("id")
						resultado += f_strActivar(trn)
						Exit For
					End If
				Next
				' The list is not reloaded after inserts, so an id repeated in the array and
				' absent from the table is inserted once per occurrence.
				If a_bol_active = False Then
						a_int_id_documento_ot = p_int_iddocumento_ot
						a_int_id_centroCosto = i
						resultado += f_strInsertar(p_str_uid, p_str_eid, trn)
				End If
			Next
			' Commits even when the result holds messages, because f_strActivar and f_strInsertar
			' catch their own errors; only exceptions raised here, such as from the list query,
			' reach the rollback.
			trn.Commit()
		Catch ex As Exception
			Try
				trn.Rollback()
				resultado += ex.Message
			Catch ex2 As Exception
				' A failed rollback is reported in the result instead of being thrown.
				resultado += String.Concat("Rollback Exception Type: ", ex2.GetType())
				resultado += " - Message: " & ex2.Message
			End Try
		Finally
			cn.Close()
		End Try
	End Using
	Return resultado
End Function
''' <summary>
''' Actualiza el documento_ot_centroCostos que está en enlace con el objeto centroCosto.
''' </summary>
''' <param name="documento_ot">Arreglo de identificadores de documento_ots.</param>
''' <param name="p_int_idcentroCosto">Identificador del centroCosto.</param>
''' <param name="p_str_eid">Identificador de la empresa.</param>
''' <param name="p_str_uid">Identificador del usuario creador, se utilizará si se requiere insertar un nuevo registro en la tabla doc_documento_ot_centroCosto.</param>
Public Function f_str_actualizarXcentroCosto(ByVal documento_ot() As Integer, ByVal p_int_idcentroCosto As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
	' Mirror of f_str_actualizarXdocumento_ot with the roles swapped: all links of this cost
	' center are deactivated, then each document id in the array is reactivated if found or
	' inserted.
	Dim resultado As String = ""
	Dim cn As System.Data.Common.DbConnection = m_db.CreateConnection()
	Using cn
		cn.Open()
		Dim trn As System.Data.Common.DbTransaction = cn.BeginTransaction()
		Try
			Dim dtt As DataTable = f_dttdoc_documento_ot_centroCostos("[id_centroCosto]=" & p_int_idcentroCosto, "", "id,[id_documento.ot],active", p_str_eid)
			a_bol_active = False
			For Each dr As DataRow In dtt.Rows
				a_int_id = dr("id")
				resultado += f_strActivar(trn)
			Next
			For Each i As Integer In documento_ot
				a_bol_active = False
				For Each dr As DataRow In dtt.Rows
					' Matching uses the dotted column name, as returned by the field list
					' requested above.
					If i = dr("id_documento.ot") Then
						a_bol_active = True
						a_int_id = dr("id")
						resultado += f_strActivar(trn)
						Exit For
					End If
				Next
				If a_bol_active = False Then
					a_int_id_centroCosto = p_int_idcentroCosto
					a_int_id_documento_ot = i
					resultado += f_strInsertar(p_str_uid, p_str_eid, trn)
				End If
			Next
			' Same commit rule as the document-side method: errors returned as text by the inner
			' calls do not cause a rollback.
			trn.Commit()
		Catch ex As Exception
			Try
				trn.Rollback()
				resultado += ex.Message
			Catch ex2 As Exception
				resultado += String.Concat("Rollback Exception Type: ", ex2.GetType())
				resultado += " - Message: " & ex2.Message
			End Try
		Finally
			cn.Close()
		End Try
	End Using
	Return resultado
End Function
End Class

End Namespace
