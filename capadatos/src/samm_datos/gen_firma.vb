' Reads and writes one row through stored procedures, keeping each column twice: public a_ fields
' that callers edit and private m_ fields holding the values last loaded. The id constructor fills
' both copies, and f_strActualizar then sends only the columns whose a_ value differs from its m_
' copy, so a record should be loaded before it is updated. f_strInsertar sends every field and
' takes the new id from the result. Shared methods return filtered or listed rows as DataTables
' and toggle the active flag by id. Write methods return an error string that is empty on success,
' while loading and listing throw wrapped exceptions.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Imports System.Linq
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos


<Serializable()> Public Class gen_firma
	''' <summary>
	''' Public a_ fields are the editable values; their defaults match the m_ defaults, so a record
	''' that was never loaded counts as unchanged until a field is assigned.
	''' </summary>
	Public a_int_id As Int32 = 0
	Public a_bol_active As Boolean = True
	Public a_str_firma As String = ""
	Public a_str_firma_codigo As String = ""
	Public a_str_tabla As String = ""
	Public a_int_idobjeto As Int32 = 0
	Public a_str_archivobinario As Byte()
	''' <summary>
	''' Fixed default date; Date.Compare in f_strActualizar sees it as unchanged unless a loaded
	''' value or a new assignment differs from it.
	''' </summary>
	Public a_dat_fecha_fh As DateTime = New Date(1900, 1, 1, 0, 0, 0)
	''' <summary>
	''' Snapshot of the loaded values, written only by the id constructor; the write methods never
	''' refresh it, so after an update the same differences are still pending.
	''' </summary>
	Private m_int_id As Int32 = 0
	Private m_bol_active As Boolean = True
	Private m_str_firma As String = ""
	Private m_str_firma_codigo As String = ""
	Private m_str_tabla As String = ""
	Private m_int_idobjeto As Int32 = 0
	Private m_str_archivobinario As Byte()
	Private m_dat_fecha_fh As DateTime = New Date(1900, 1, 1, 0, 0, 0)
	''' <summary>
	''' uid and eid have getters only; the id constructor or f_strInsertar sets them.
	''' </summary>
	Private m_str_uid As String = ""
	Private m_str_eid As String = ""
	''' <summary>
	''' Sent as the modifying user to every write procedure, and also as the creating user on
	''' insert.
	''' </summary>
	Private m_int_id_usuario_modifico As Int32 = 0
	''' <summary>
	''' Not serialized, so after deserialization this is Nothing; f_strInsertar, f_strActualizar,
	''' f_strActivar and the _aux methods rebuild it before use.
	''' </summary>
	<NonSerialized()>
	Private m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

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
	''' Builds an empty record without querying, for later use with f_strInsertar; m_db is still
	''' created by its field initializer.
	''' </summary>
	Public Sub New(p_int_idUsuarioModifico As Int32)
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
	End Sub

	''' <summary>
	''' Runs reg_gen_firma for p_id and copies the first row into both field sets. If no row comes
	''' back, every field keeps its default and no error is raised. Any failure is rethrown as a
	''' plain Exception prefixed with the type name, so the original exception type is lost.
	''' </summary>
	Public Sub New(p_id As Int32, p_int_idUsuarioModifico As Int32)
		Dim dr As SqlDataReader = Nothing
		Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_gen_firma")
		cmd.CommandType = Data.CommandType.StoredProcedure
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
		m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
		Try
			dr = m_db.ExecuteReader(cmd)
			If dr.Read Then
				' A column holding DBNull is detected by its type name and skipped, leaving that
				' field at its default rather than failing the cast.
				If dr.Item("id").GetType.ToString <> "System.DBNull" Then
					a_int_id = dr("id")
					m_int_id = a_int_id
				End If
				If dr.Item("uid").GetType.ToString <> "System.DBNull" Then
					m_str_uid = dr("uid")
				End If
				If dr.Item("eid").GetType.ToString <> "System.DBNull" Then
					m_str_eid = dr("eid")
				End If
				If dr.Item("active").GetType.ToString <> "System.DBNull" Then
					a_bol_active = dr("active")
					m_bol_active = a_bol_active
				End If
				If dr.Item("firma").GetType.ToString <> "System.DBNull" Then
					a_str_firma = dr("firma")
					m_str_firma = a_str_firma
				End If
				If dr.Item("firma_codigo").GetType.ToString <> "System.DBNull" Then
					a_str_firma_codigo = dr("firma_codigo")
					m_str_firma_codigo = a_str_firma_codigo
				End If
				If dr.Item("tabla").GetType.ToString <> "System.DBNull" Then
					a_str_tabla = dr("tabla")
					m_str_tabla = a_str_tabla
				End If
				If dr.Item("idobjeto").GetType.ToString <> "System.DBNull" Then
					a_int_idobjeto = dr("idobjeto")
					m_int_idobjeto = a_int_idobjeto
				End If
				If dr.Item("archivobinario").GetType.ToString <> "System.DBNull" Then
					a_str_archivobinario = dr("archivoBinario")
					m_str_archivobinario = a_str_archivobinario
				End If
				If dr.Item("fecha_fh").GetType.ToString <> "System.DBNull" Then
					a_dat_fecha_fh = dr("fecha_fh")
					m_dat_fecha_fh = a_dat_fecha_fh
				End If
			End If
		Catch ex As Exception
			' The reader is closed before rethrowing; the Finally block checks IsClosed, so it
			' does not close the reader twice.
			If dr IsNot Nothing Then
				If dr.IsClosed = False Then
					dr.Close()
				End If
			End If
			Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
		Finally
			If dr IsNot Nothing Then
				If dr.IsClosed = False Then
					dr.Close()
				End If
			End If
		End Try
	End Sub
	Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
		Dim v_int_affected_rows As Int32
		Dim v_str_Error As String = ""
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		End If
		Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_gen_firma")
		cmd.CommandType = Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
		If Not a_bol_active = m_bol_active Then
			m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
		End If
		If Not a_str_firma = m_str_firma Then
			m_db.AddInParameter(cmd, "@p_firma", DbType.String, a_str_firma)
		End If
		If Not a_str_firma_codigo = m_str_firma_codigo Then
			m_db.AddInParameter(cmd, "@p_firma_codigo", DbType.String, a_str_firma_codigo)
		End If
		If Not a_str_tabla = m_str_tabla Then
			m_db.AddInParameter(cmd, "@p_tabla", DbType.String, a_str_tabla)
		End If
		If Not a_int_idobjeto = m_int_idobjeto Then
			m_db.AddInParameter(cmd, "@p_idobjeto", DbType.Int32, a_int_idobjeto)
		End If
		' Arrays are equal when they are the same reference or both non-null with identical bytes.
		' A new array {1,2} against a loaded {1,2} sends nothing, while setting a loaded array to
		' Nothing counts as a change and sends Nothing.
		If Not (a_str_archivobinario Is m_str_archivobinario OrElse (a_str_archivobinario IsNot Nothing AndAlso m_str_archivobinario IsNot Nothing AndAlso a_str_archivobinario.SequenceEqual(m_str_archivobinario))) Then
			m_db.AddInParameter(cmd, "@p_archivobinario", DbType.Binary, a_str_archivobinario)
		End If
		' Compares exact ticks, so even a one-tick difference sends @p_fecha_fh.
		If Not Date.Compare(a_dat_fecha_fh, m_dat_fecha_fh) = 0 Then
			m_db.AddInParameter(cmd, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
		End If
		m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If p_trn IsNot Nothing Then
				v_int_affected_rows = m_db.ExecuteNonQuery(cmd, p_trn)
			Else
				v_int_affected_rows = m_db.ExecuteNonQuery(cmd)
			End If
		Catch ex As Exception
			v_str_Error = ex.Message
		End Try
		Return v_str_Error
	End Function
	''' <summary>
	''' Stores the given uid and eid on the instance before the call, even when the insert later
	''' fails. Every column is sent whatever its value, and the same user fills both the creating
	''' and modifying parameters.
	''' </summary>
	Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String,
	 Optional ByVal p_trn As DbTransaction = Nothing) As String
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		End If
		Dim dr As SqlDataReader = Nothing
		Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_gen_firma")
		Dim v_str_Error As String = ""
		m_str_eid = p_str_eid
		m_str_uid = p_str_uid
		cmd.CommandType = Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
		m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
		m_db.AddInParameter(cmd, "@p_firma", DbType.String, a_str_firma)
		m_db.AddInParameter(cmd, "@p_firma_codigo", DbType.String, a_str_firma_codigo)
		m_db.AddInParameter(cmd, "@p_tabla", DbType.String, a_str_tabla)
		m_db.AddInParameter(cmd, "@p_idobjeto", DbType.Int32, a_int_idobjeto)
		m_db.AddInParameter(cmd, "@p_archivobinario", DbType.Binary, a_str_archivobinario)
		m_db.AddInParameter(cmd, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
		m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
		m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If p_trn IsNot Nothing Then
				dr = m_db.ExecuteReader(cmd, p_trn)
			Else
				dr = m_db.ExecuteReader(cmd)
			End If
			' The procedure is expected to return the new id in its first row; only a_int_id is
			' set, and the m_ snapshot keeps its defaults.
			If dr.Read = True Then
				a_int_id = dr("id")
			Else
				v_str_Error = "No se insertó el registro"
			End If
		Catch ex As Exception
			v_str_Error = ex.Message
		Finally
			If dr IsNot Nothing Then
				If dr.IsClosed = False Then
					dr.Close()
				End If
			End If
		End Try
		Return v_str_Error
	End Function
	''' <summary>
	''' Sends a_bol_active whether or not it changed; the error text is prefixed with the type name
	''' and the method name.
	''' </summary>
	Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
		Dim v_int_affected_rows As Int32
		Dim v_str_Error As String = ""
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		End If
		Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_gen_firma")
		cmd.CommandType = Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
		m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
		m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
		Try
			If p_trn IsNot Nothing Then
				v_int_affected_rows = m_db.ExecuteNonQuery(cmd, p_trn)
			Else
				v_int_affected_rows = m_db.ExecuteNonQuery(cmd)
			End If
		Catch ex As Exception
			v_str_Error = Me.GetType().Name + " - f_strActivar : " + ex.Message
		End Try
		Return v_str_Error
	End Function
	''' <summary>
	''' Static counterpart of f_strActivar that takes id and flag as strings and opens its own
	''' Database each call. p_trn is required but may be Nothing.
	''' </summary>
	Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer,
	ByVal p_trn As DbTransaction) As String
		Dim v_int_affected_rows As Int32
		Dim v_str_Error As String = ""
		Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		Dim cmd As DbCommand = db.GetSqlStringCommand("act_gen_firma")
		cmd.CommandType = Data.CommandType.StoredProcedure
		' CInt runs before the Try, so a non-numeric id throws to the caller instead of coming
		' back as an error string.
		db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
		' Only "0" means inactive; any other text, including "", activates the row.
		db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
		db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
		Try
			If p_trn IsNot Nothing Then
				v_int_affected_rows = db.ExecuteNonQuery(cmd, p_trn)
			Else
				v_int_affected_rows = db.ExecuteNonQuery(cmd)
			End If
		Catch ex As Exception
			v_str_Error = " - f_strActivarXID : " + ex.Message
		End Try
		Return v_str_Error
	End Function
	Public Shared Function f_dttgen_firmas(ByVal p_str_filtro As String, ByVal p_str_orden As String,
	ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
		Dim dts As New DataSet
		Dim cmd As DbCommand
		Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		If p_str_eid = "" Then
			cmd = db.GetSqlStringCommand("sel_gen_firmas")
		Else
			cmd = db.GetSqlStringCommand("sel_gen_firmas_m")
			db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
		End If
		cmd.CommandType = Data.CommandType.StoredProcedure
		If Not p_str_filtro = "" Then
			db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
		End If
		If Not p_str_orden = "" Then
			db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
		End If
		If Not p_str_campos = "" Then
			db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
		End If
		Try
			dts = db.ExecuteDataSet(cmd)
			dts.Tables(0).TableName = "gen_firma"
			Return dts.Tables(0)
		Catch ex As Exception
			Throw New Exception("f_dttgen_firmas : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Same eid-based choice as f_dttgen_firmas, without filter, order or field parameters; errors
	''' are rethrown with the method name.
	''' </summary>
	Public Shared Function f_dttListagen_firmas(ByVal p_str_eid As String) As DataTable
		Dim dts As New DataSet
		Dim cmd As DbCommand
		Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		If p_str_eid = "" Then
			cmd = db.GetSqlStringCommand("lis_gen_firmas")
		Else
			cmd = db.GetSqlStringCommand("lis_gen_firmas_m")
			db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
		End If
		cmd.CommandType = Data.CommandType.StoredProcedure
		Try
			dts = db.ExecuteDataSet(cmd)
			dts.Tables(0).TableName = "gen_firma"
			Return dts.Tables(0)
		Catch ex As Exception
			Throw New Exception(" - f_dttListagen_firmas : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Runs reg_gen_firma_aux for a_int_id and rethrows any failure prefixed with the type name;
	''' the instance fields are not changed.
	''' </summary>
	Public Sub f_str_enlazarAuxiliares()
		Dim ds As New DataSet
		Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_gen_firma_aux")
		cmd.CommandType = Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

		Try
			ds = m_db.ExecuteDataSet(cmd)
			If ds.Tables.Count = 1 Then
				If ds.Tables(0).Rows.Count = 1 Then
				End If
			End If
		Catch ex As Exception
			Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
		End Try
	End Sub
	''' <summary>
	''' Uses only its arguments, not the instance fields. It returns the v_count column of the first
	''' row of the last result table as text, for example "1". A failure, including an empty last
	''' table, returns the exception message, so callers must tell a count from an error by its
	''' content.
	''' </summary>
	Public Function f_strActualizar_gen_firma_aux(p_str_uid As String, p_str_firma As String, p_str_firma_codigo As String) As String
		Dim ds As New DataSet
		Dim p_str_Error As String = ""
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		End If
		Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_gen_firma_aux")
		cmd.CommandType = Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(cmd, "@p_firma", DbType.String, p_str_firma)
		m_db.AddInParameter(cmd, "@p_firma_codigo", DbType.String, p_str_firma_codigo)

		Try
			ds = m_db.ExecuteDataSet(cmd)
			p_str_Error = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
			' Dispose runs only on success; on failure the DataSet is left to the garbage
			' collector.
			ds.Dispose()
		Catch ex As Exception
			p_str_Error = ex.Message
		End Try
		Return p_str_Error
	End Function
	''' <summary>
	''' Runs the same procedure with the same three parameters as f_strActualizar_gen_firma_aux and
	''' reads v_count the same way, so the two methods return identical results for identical
	''' arguments.
	''' </summary>
	Public Function f_strInsertar_gen_firma_aux(p_str_uid As String, p_str_firma As String, p_str_firma_codigo As String) As String
		Dim ds As New DataSet
		Dim p_str_Error As String = ""
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
		End If
		Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_gen_firma_aux")
		cmd.CommandType = Data.CommandType.StoredProcedure
		m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(cmd, "@p_firma", DbType.String, p_str_firma)
		m_db.AddInParameter(cmd, "@p_firma_codigo", DbType.String, p_str_firma_codigo)

		Try
			ds = m_db.ExecuteDataSet(cmd)
			p_str_Error = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
			ds.Dispose()
		Catch ex As Exception
			p_str_Error = ex.Message
		End Try
		Return p_str_Error
	End Function
End Class
End Namespace
