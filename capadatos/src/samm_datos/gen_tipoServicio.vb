' Maps one row of a service-type table to a serializable object and runs the stored procedures
' that read, insert, update, activate and list it. Every call goes through an Enterprise Library
' Database built from the connection string that conexion supplies. Public a_ fields hold the
' values callers edit, while private m_ fields keep the values last loaded, so the update sends
' only the columns that differ. The instance methods that read related tables or aux data use
' a_int_id, so an id must be loaded or inserted first; the shared methods build their own Database
' and need no instance. Write methods return error text, with an empty string meaning success,
' while read methods rethrow wrapped exceptions.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data.Common

Namespace capadatos.samm_datos
<Serializable()> _
Public Class gen_tipoServicio

	''' <summary>
	''' Editable values. Callers change these, and the load constructor also copies each loaded
	''' column into the matching m_ field.
	''' </summary>
	Public a_int_id As Int32 = 0
	Public a_bol_active As Boolean = True
	Public a_str_tipoServicio As String = ""
	Public a_str_tipoServicio_codigo As String = ""
	Public a_bol_tieneGarantia As Boolean = False
	Public a_int_diasGarantia As Int32 = 0

	''' <summary>
	''' Snapshot of the values as loaded, which f_strActualizar compares against the a_ fields. Only
	''' the load constructor writes these, so after an insert or an update they keep their previous
	''' values.
	''' </summary>
	Private m_int_id As Int32 = 0
	Private m_bol_active As Boolean = True
	Private m_str_tipoServicio As String = ""
	Private m_str_tipoServicio_codigo As String = ""
	Private m_bol_tieneGarantia As Boolean = False
	Private m_int_diasGarantia As Int32 = 0
	''' <summary>
	''' uid and eid come either from the loaded row or from the arguments to f_strInsertar, and are
	''' readable only through the getters below.
	''' </summary>
	Private m_str_uid As String = ""
	Private m_str_eid As String = ""
	''' <summary>
	''' User id given to each constructor, sent as the modifying user and, on insert, also as the
	''' creating user.
	''' </summary>
	Private m_int_id_usuario_modifico As Int32 = 0

	''' <summary>
	''' Marked NonSerialized, so a binary-deserialized copy has this field as Nothing, because
	''' neither the constructor nor the field initializer runs then; f_strInsertar is the one method
	''' that rebuilds it.
	''' </summary>
	<NonSerialized()> _
	Private m_db As Database = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)

	Public Function f_str_getUid() As String
		Return m_str_uid
	End Function
	Public Function f_str_getEid() As String
		Return m_str_eid
	End Function
	Public Function f_int_getIdUsuarioModifico() As Integer
		Return m_int_id_usuario_modifico
	End Function

	'Contructor para nuevo registro
	Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
		' All other fields keep their declared defaults, so a_int_id stays 0 until f_strInsertar
		' fills it.
		m_int_id_usuario_modifico = p_int_idUsuarioModifico
	End Sub

	''' <summary>
	''' Loads the row with id p_id through reg_gen_tipoServicio and reads only the first row. If no
	''' row comes back, every field keeps its default and no error is raised, so a_int_id = 0 after
	''' construction means nothing was found.
	''' </summary>
	Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Int32)

		Dim lc_cmd As DbCommand
		Dim lc_rdr As SqlDataReader = Nothing

		lc_cmd = m_db.GetSqlStringCommand("reg_gen_tipoServicio")
		lc_cmd.CommandType = CommandType.StoredProcedure

		m_int_id_usuario_modifico = p_int_idUsuarioModifico
		m_db.AddInParameter(lc_cmd, "@p_id", DbType.Int32, p_id)

		Try

			lc_rdr = m_db.ExecuteReader(lc_cmd)
			If lc_rdr.Read Then
				' A column is copied only when it is not DBNull, which is checked by the runtime
				' type name. A null column leaves the default in both the a_ and the m_ field, so
				' the two still match and the update will not send that column.
				If lc_rdr.Item("id").GetType().ToString <> "System.DBNull" Then
					a_int_id = lc_rdr.Item("id")
					m_int_id = a_int_id
				End If
				If lc_rdr.Item("uid").GetType().ToString <> "System.DBNull" Then
					m_str_uid = lc_rdr.Item("uid")
				End If
				If lc_rdr.Item("eid").GetType().ToString <> "System.DBNull" Then
					m_str_eid = lc_rdr.Item("eid")
				End If
					If lc_rdr.Item("active").GetType().ToString <> "System.DBNull" Then
						a_bol_active = lc_rdr.Item("active")
						m_bol_active = a_bol_active
					End If
					If lc_rdr.Item("tipoServicio").GetType().ToString <> "System.DBNull" Then
						a_str_tipoServicio = lc_rdr.Item("tipoServicio")
						m_str_tipoServicio = a_str_tipoServicio
					End If
					If lc_rdr.Item("tipoServicio_codigo").GetType().ToString <> "System.DBNull" Then
						a_str_tipoServicio_codigo = lc_rdr.Item("tipoServicio_codigo")
						m_str_tipoServicio_codigo = a_str_tipoServicio_codigo
					End If
					If lc_rdr.Item("tieneGarantia").GetType().ToString <> "System.DBNull" Then
						a_bol_tieneGarantia = lc_rdr.Item("tieneGarantia")
						m_bol_tieneGarantia = a_bol_tieneGarantia
					End If
					If lc_rdr.Item("diasGarantia").GetType().ToString <> "System.DBNull" Then
						a_int_diasGarantia = lc_rdr.Item("diasGarantia")
						m_int_diasGarantia = a_int_diasGarantia
					End If
			End If
		Catch ex As Exception
			' Closes the reader before rethrowing with the class name prefixed. The Finally block
			' runs the same check, and IsClosed keeps it from closing twice.
			If lc_rdr IsNot Nothing Then
				If Not lc_rdr.IsClosed Then
					lc_rdr.Close()
				End If
			End If
			Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
		Finally
			If lc_rdr IsNot Nothing Then
				If Not lc_rdr.IsClosed Then
					lc_rdr.Close()
				End If
			End If
		End Try
	End Sub

	'gupd
	Public Function f_strActualizar(Optional ByVal p_trn as DbTransaction = nothing)As String
		'Modelo de MX
		Dim lc_cmd As DbCommand

		Dim li_res As Integer
		Dim ls_res As String = ""

		lc_cmd = m_db.GetSqlStringCommand("upd_gen_tipoServicio")
		lc_cmd.CommandType = CommandType.StoredProcedure

		' Id and modifying user are always sent; every other column is added only when its a_
		' value differs from the loaded m_ value. For example, if only a_str_tipoServicio changed
		' from "A" to "B", the procedure receives just @p_id, @p_tipoServicio and
		' @p_id_usuario_Modifico. Because the m_ snapshot is not refreshed afterwards, a second
		' call sends the same columns again.
		m_db.AddInParameter(lc_cmd, "@p_id", DbType.Int32, a_int_id)
			If (a_bol_active <> m_bol_active) Then
			 m_db.AddInParameter(lc_cmd, "@p_active", DbType.Boolean, a_bol_active)
			End If
			If (a_str_tipoServicio <> m_str_tipoServicio) Then
			 m_db.AddInParameter(lc_cmd, "@p_tipoServicio", DbType.String, a_str_tipoServicio)
			End If
			If (a_str_tipoServicio_codigo <> m_str_tipoServicio_codigo) Then
			 m_db.AddInParameter(lc_cmd, "@p_tipoServicio_codigo", DbType.String, a_str_tipoServicio_codigo)
			End If
			If (a_bol_tieneGarantia <> m_bol_tieneGarantia) Then
			 m_db.AddInParameter(lc_cmd, "@p_tieneGarantia", DbType.Boolean, a_bol_tieneGarantia)
			End If
			If (a_int_diasGarantia <> m_int_diasGarantia) Then
			 m_db.AddInParameter(lc_cmd, "@p_diasGarantia", DbType.Int32, a_int_diasGarantia)
			End If
		m_db.AddInParameter(lc_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
	'Modelo de MX
			If p_trn IsNot Nothing Then
				li_res = m_db.ExecuteNonQuery(lc_cmd, p_trn)
			Else
				li_res = m_db.ExecuteNonQuery(lc_cmd)
			End If
		Catch ex As Exception
			' Errors are returned as text instead of thrown; an empty string means the command ran
			' without an exception.
			ls_res = ex.Message
		End Try
		Return ls_res
	End Function

  'gins
	Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

		' Rebuilds the Database handle when it is missing, as on a deserialized instance.
		If m_db Is Nothing Then
			m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
		End If

		'Modelo de mx
		Dim lc_cmd As DbCommand

		Dim lc_rdr As SqlDataReader = Nothing
		Dim ls_res As String = ""

		lc_cmd = m_db.GetSqlStringCommand("ins_gen_tipoServicio")
		' uid and eid are stored on the instance before the call, so the getters return them even
		' when the insert fails.
		m_str_eid = p_str_eid
		m_str_uid = p_str_uid

		lc_cmd.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(lc_cmd, "@p_uid", DbType.String, m_str_uid)
		m_db.AddInParameter(lc_cmd, "@p_eid", DbType.String, m_str_eid)
		' a_bol_active is not passed here; f_strActivar is the call that sends it.
		m_db.AddInParameter(lc_cmd, "@p_tipoServicio", DbType.String, a_str_tipoServicio)
		m_db.AddInParameter(lc_cmd, "@p_tipoServicio_codigo", DbType.String, a_str_tipoServicio_codigo)
		m_db.AddInParameter(lc_cmd, "@p_tieneGarantia", DbType.Boolean, a_bol_tieneGarantia)
		m_db.AddInParameter(lc_cmd, "@p_diasGarantia", DbType.Int32, a_int_diasGarantia)
		m_db.AddInParameter(lc_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
		m_db.AddInParameter(lc_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
	'Modelo de MX
			If p_trn IsNot Nothing Then
				lc_rdr = m_db.ExecuteReader(lc_cmd, p_trn)
			Else
				lc_rdr = m_db.ExecuteReader(lc_cmd)
			End If

			' The new id is read from the id column of the first returned row into a_int_id, which
			' the activate and related-table methods then use. If no row comes back, a fixed
			' message is returned instead and a_int_id keeps its old value.
			If lc_rdr.Read Then
				a_int_id = lc_rdr.Item("id")
			Else
				ls_res = "No se insertó el registro"
			End If

		Catch ex As Exception
			ls_res = ex.Message
		Finally
			If lc_rdr IsNot Nothing Then
				If Not lc_rdr.IsClosed Then
					lc_rdr.Close()
				End If
			End If
		End Try
		Return ls_res
	End Function

	'gact
	Public Function f_strActivar( Optional ByVal p_trn As DbTransaction = Nothing ) As String
	'Modelo de mx
		Dim lc_cmd As DbCommand

		Dim li_res As Integer
		Dim ls_res As String = ""

		' Sends the current a_bol_active whatever the m_ snapshot holds, so set that field before
		' calling. Error text carries the class and method names.
		lc_cmd = m_db.GetSqlStringCommand("act_gen_tipoServicio")
		lc_cmd.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(lc_cmd, "@p_id", DbType.Int32, a_int_id)
		m_db.AddInParameter(lc_cmd, "@p_active", DbType.Boolean, a_bol_active)

		m_db.AddInParameter(lc_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

		Try
	'Modelo de MX
			If p_trn IsNot Nothing Then
				li_res = m_db.ExecuteNonQuery(lc_cmd, p_trn)
			Else
				li_res = m_db.ExecuteNonQuery(lc_cmd)
			End If
		Catch ex As Exception
			ls_res = Me.GetType.Name & " - f_strActivar : " & ex.Message
		End Try

		Return ls_res
	End Function

	'gact - xID
	Public Shared Function f_strActivarXID( ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction ) As String
	'Modelo de mx
		Dim lc_cmd As DbCommand

		Dim li_res As Integer
		Dim ls_res As String = ""
		Dim m_db As Database
		' Shared variant for callers that only hold the id and flag as strings, and it builds a
		' fresh Database on every call. The active flag is False only for the exact string "0", so
		' "1", "true" or "" all give True.
		m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)

		lc_cmd = m_db.GetSqlStringCommand("act_gen_tipoServicio")
		lc_cmd.CommandType = CommandType.StoredProcedure

		' CInt runs before the Try, so a non-numeric id throws instead of returning text.
		m_db.AddInParameter(lc_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
		m_db.AddInParameter(lc_cmd, "@p_active",  DbType.Boolean, IIf(p_bol_active="0", False, True))
		m_db.AddInParameter(lc_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

		Try
	'Modelo de MX
			If p_trn IsNot Nothing Then
				li_res = m_db.ExecuteNonQuery(lc_cmd, p_trn)
			Else
				li_res = m_db.ExecuteNonQuery(lc_cmd)
			End If
		Catch ex As Exception
			ls_res = " - f_strActivarXID : " & ex.Message
		End Try

		Return ls_res
	End Function

	'gsel  list
	Public Shared Function f_dttgen_tipoServicios( ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid as string) As DataTable

		Dim lc_ds As New DataSet
		Dim lc_cmd As Common.DbCommand
		Dim m_db As Database
		' Uses sel_gen_tipoServicios when p_str_eid is empty, and otherwise the _m variant with
		' @p_eid. Filter, order and field list are passed as strings, and each one is added only
		' when it is not empty.
		m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)

		If p_str_eid = "" Then
			lc_cmd = m_db.GetSqlStringCommand("sel_gen_tipoServicios")
		Else
			lc_cmd = m_db.GetSqlStringCommand("sel_gen_tipoServicios_m")
			m_db.AddInParameter(lc_cmd, "@p_eid", DbType.String, p_str_eid)
		End If
		lc_cmd.CommandType = CommandType.StoredProcedure

		If p_str_filtro <> "" Then
			m_db.AddInParameter(lc_cmd, "@p_filtro", DbType.String, p_str_filtro)
		End If
	
		If p_str_orden <> "" Then
			m_db.AddInParameter(lc_cmd, "@p_orden", DbType.String, p_str_orden)
		End If
	
		If p_str_campos <> "" Then
			m_db.AddInParameter(lc_cmd, "@p_campos", DbType.String, p_str_campos)
		End If

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
			' Only the first result table is renamed and returned; any later tables are dropped.
			' Errors are rethrown with the method name prefixed.
			lc_ds.Tables(0).TableName = "gen_tipoServicio"
			Return lc_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception("f_dttgen_tipoServicios : " & ex.Message)
		End Try
	End Function

	'gsel  list
  Public Shared Function f_dttListagen_tipoServicios(ByVal p_str_eid as string) As DataTable

		Dim lc_ds As New DataSet
    Dim lc_cmd As Common.DbCommand
		Dim m_db As Database
		m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
    
		' Uses the same empty-eid switch as the list above, but sends no filter, order or field
		' parameters.
		If p_str_eid = "" Then
			lc_cmd = m_db.GetSqlStringCommand("lis_gen_tipoServicios")
		Else
			lc_cmd = m_db.GetSqlStringCommand("lis_gen_tipoServicios_m")
			m_db.AddInParameter(lc_cmd, "@p_eid", DbType.String, p_str_eid)
		End If

		lc_cmd.CommandType = CommandType.StoredProcedure

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
			lc_ds.Tables(0).TableName = "gen_tipoServicio"
			Return lc_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(" - f_dttListagen_tipoServicios : " & ex.Message)
		End Try
	End Function

  Public Sub f_str_enlazarAuxiliares()

		Dim lc_ds As New DataSet
		Dim lc_cmd As Common.DbCommand

		' Needs a_int_id set by the load constructor or an insert. Errors are rethrown with the
		' class and method names.
		lc_cmd = m_db.GetSqlStringCommand("reg_gen_tipoServicio_aux")
		lc_cmd.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(lc_cmd, "@p_id", DbType.Int32, a_int_id)

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
			If lc_ds.Tables.Count = 1 AndAlso lc_ds.Tables(0).Rows.Count = 1 Then
			End If

		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
		End Try
	End Sub

#Region "dttdocumento.ot"
  Public Function f_dtt_documento_otes(ByVal p_str_eid as string) As DataTable

		Dim lc_ds As New DataSet
    Dim lc_cmd As Common.DbCommand
		    
		If p_str_eid = "" Then
			lc_cmd = m_db.GetSqlStringCommand("sel_doc_documento.otesXtipoServicio")
		Else
			lc_cmd = m_db.GetSqlStringCommand("sel_doc_documento.otesXtipoServicio_m")
			m_db.AddInParameter(lc_cmd, "@p_eid", DbType.String, p_str_eid)
		End If

		lc_cmd.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(lc_cmd, "@p_id_tipoServicio", DbType.Int32, a_int_id)

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
			' Every related table is returned under the name gen_tipoServicio, not a name of its
			' own, so callers that look tables up by name must use that one.
			lc_ds.Tables(0).TableName = "gen_tipoServicio"
			Return lc_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttdocumento.ot : " & ex.Message)
		End Try
	End Function
#End Region

#Region "dttusuario_catalogo.equipo"
  ''' <summary>
  ''' Same pattern as above, using the usuario_catalogo.equipos procedures keyed by service type.
  ''' </summary>
  Public Function f_dtt_usuario_catalogo_equipos(ByVal p_str_eid as string) As DataTable

		Dim lc_ds As New DataSet
    Dim lc_cmd As Common.DbCommand
		    
		If p_str_eid = "" Then
			lc_cmd = m_db.GetSqlStringCommand("sel_seg_usuario_catalogo.equiposXtipoServicio")
		Else
			lc_cmd = m_db.GetSqlStringCommand("sel_seg_usuario_catalogo.equiposXtipoServicio_m")
			m_db.AddInParameter(lc_cmd, "@p_eid", DbType.String, p_str_eid)
		End If

		lc_cmd.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(lc_cmd, "@p_id_tipoServicio", DbType.Int32, a_int_id)

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
			lc_ds.Tables(0).TableName = "gen_tipoServicio"
			Return lc_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttusuario_catalogo.equipo : " & ex.Message)
		End Try
	End Function
#End Region

#Region "dtttarifa"
  ''' <summary>
  ''' Same pattern, using the tarifas procedures for the current service type.
  ''' </summary>
  Public Function f_dtt_tarifas(ByVal p_str_eid as string) As DataTable

		Dim lc_ds As New DataSet
    Dim lc_cmd As Common.DbCommand
		    
		If p_str_eid = "" Then
			lc_cmd = m_db.GetSqlStringCommand("sel_cat_tarifasXtipoServicio")
		Else
			lc_cmd = m_db.GetSqlStringCommand("sel_cat_tarifasXtipoServicio_m")
			m_db.AddInParameter(lc_cmd, "@p_eid", DbType.String, p_str_eid)
		End If

		lc_cmd.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(lc_cmd, "@p_id_tipoServicio", DbType.Int32, a_int_id)

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
      lc_ds.Tables(0).TableName = "gen_tipoServicio"
			Return lc_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dtttarifa : " & ex.Message)
		End Try
	End Function
#End Region

#Region "dttcatalogo.tempario"
  ''' <summary>
  ''' Same pattern, using the catalogo.temparios procedures.
  ''' </summary>
  Public Function f_dtt_catalogo_temparios(ByVal p_str_eid as string) As DataTable

		Dim lc_ds As New DataSet
    Dim lc_cmd As Common.DbCommand
		    
		If p_str_eid = "" Then
			lc_cmd = m_db.GetSqlStringCommand("sel_cat_catalogo.tempariosXtipoServicio")
		Else
			lc_cmd = m_db.GetSqlStringCommand("sel_cat_catalogo.tempariosXtipoServicio_m")
			m_db.AddInParameter(lc_cmd, "@p_eid", DbType.String, p_str_eid)
		End If

		lc_cmd.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(lc_cmd, "@p_id_tipoServicio", DbType.Int32, a_int_id)

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
      lc_ds.Tables(0).TableName = "gen_tipoServicio"
			Return lc_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttcatalogo.tempario : " & ex.Message)
		End Try
	End Function
#End Region

#Region "dttcontrato"
  ''' <summary>
  ''' Same pattern, using the contratos procedures for the current service type.
  ''' </summary>
  Public Function f_dtt_contratos(ByVal p_str_eid as string) As DataTable

		Dim lc_ds As New DataSet
    Dim lc_cmd As Common.DbCommand
		    
		If p_str_eid = "" Then
			lc_cmd = m_db.GetSqlStringCommand("sel_cnt_contratosXtipoServicio")
		Else
			lc_cmd = m_db.GetSqlStringCommand("sel_cnt_contratosXtipoServicio_m")
			m_db.AddInParameter(lc_cmd, "@p_eid", DbType.String, p_str_eid)
		End If

		lc_cmd.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(lc_cmd, "@p_id_tipoServicio", DbType.Int32, a_int_id)

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
      lc_ds.Tables(0).TableName = "gen_tipoServicio"
			Return lc_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttcontrato : " & ex.Message)
		End Try
	End Function
#End Region

#Region "dttcontrato_tipoServicio"
  ''' <summary>
  ''' Same pattern, using the procedures for contrato_tipoServicio link rows.
  ''' </summary>
  Public Function f_dtt_contrato_tipoServicios(ByVal p_str_eid as string) As DataTable

		Dim lc_ds As New DataSet
    Dim lc_cmd As Common.DbCommand
		    
		If p_str_eid = "" Then
			lc_cmd = m_db.GetSqlStringCommand("sel_cnt_contrato_tipoServiciosXtipoServicio")
		Else
			lc_cmd = m_db.GetSqlStringCommand("sel_cnt_contrato_tipoServiciosXtipoServicio_m")
			m_db.AddInParameter(lc_cmd, "@p_eid", DbType.String, p_str_eid)
		End If

		lc_cmd.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(lc_cmd, "@p_id_tipoServicio", DbType.Int32, a_int_id)

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
      lc_ds.Tables(0).TableName = "gen_tipoServicio"
			Return lc_ds.Tables(0)
		Catch ex As Exception
			Throw New Exception(Me.GetType.Name & " - f_dttcontrato_tipoServicio : " & ex.Message)
		End Try
	End Function
#End Region

#Region "gen_tipoServicio catalogos auxiliares"
  ''' <summary>
  ''' Calls ins_gen_tipoServicio_aux with uid, name and code, and returns the v_count column of the
  ''' first row of the last result table, converted to text. If no table or row comes back, indexing
  ''' throws, and the Catch returns the exception message in its place.
  ''' </summary>
  Public Function f_strActualizar_gen_tipoServicio_aux(ByVal p_str_uid as string, ByVal p_str_tipoServicio As String, ByVal p_str_tipoServicio_codigo as string) As String
		Dim lc_ds As New DataSet
		Dim lc_cmd As DbCommand
		Dim ls_res As String = ""

		lc_cmd = m_db.GetSqlStringCommand("ins_gen_tipoServicio_aux")
		lc_cmd.CommandType = CommandType.StoredProcedure

    m_db.AddInParameter(lc_cmd, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(lc_cmd, "@p_tipoServicio", DbType.String, p_str_tipoServicio)
		m_db.AddInParameter(lc_cmd, "@p_tipoServicio_codigo", DbType.String, p_str_tipoServicio_codigo)

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
			ls_res = lc_ds.Tables(lc_ds.Tables.Count - 1).Rows(0).Item("v_count")
			' Disposed only on the success path; when an exception occurs the DataSet is left for
			' the garbage collector.
			lc_ds.Dispose()
		Catch ex As Exception
			ls_res = ex.Message
		End Try

		Return ls_res
	End Function

	''' <summary>
	''' Calls the same procedure with the same parameters as f_strActualizar_gen_tipoServicio_aux,
	''' so both return the same result for the same arguments.
	''' </summary>
	Public Function f_strInsertar_gen_tipoServicio_aux(ByVal p_str_uid as string, ByVal p_str_tipoServicio As String, ByVal p_str_tipoServicio_codigo as string) As String
		Dim lc_ds As New DataSet
		Dim lc_cmd As DbCommand
		Dim ls_res As String = ""

		lc_cmd = m_db.GetSqlStringCommand("ins_gen_tipoServicio_aux")
		lc_cmd.CommandType = CommandType.StoredProcedure

    m_db.AddInParameter(lc_cmd, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(lc_cmd, "@p_tipoServicio", DbType.String, p_str_tipoServicio)
		m_db.AddInParameter(lc_cmd, "@p_tipoServicio_codigo", DbType.String, p_str_tipoServicio_codigo)

		Try
			lc_ds = m_db.ExecuteDataSet(lc_cmd)
			ls_res = lc_ds.Tables(lc_ds.Tables.Count - 1).Rows(0).Item("v_count")
			lc_ds.Dispose()
		Catch ex As Exception
			ls_res = ex.Message
		End Try

		Return ls_res
	End Function
#End Region

End Class
End Namespace
