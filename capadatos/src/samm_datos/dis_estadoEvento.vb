' Maps one row of the dis_estadoEvento table to an object and reads and writes it through stored
' procedures, using the Enterprise Library Database abstraction. The public a_ fields hold the
' values a caller edits, while the private m_ fields keep the values last loaded from the
' database, and the update compares the two so that only changed columns are sent. A typical flow
' is to load by id with the two-argument constructor, edit the a_ fields and call f_strActualizar,
' or to build with the one-argument constructor, set the fields and call f_strInsertar. The
' insert, update and activate methods report failure as a returned message string, while loading
' and listing throw. Shared functions activate rows by id and return listings without needing an
' instance.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
	<Serializable()>
	Public Class dis_estadoEvento

		'Tabla:   dis_estadoEvento

		Public a_int_id As Integer = 0
		''' <summary>
		''' Editable values that callers set before inserting, updating or activating; a_int_id also
		''' selects the row for update, activation and the auxiliary queries.
		''' </summary>
		Public a_bol_active As Boolean = True
		Public a_str_estadoEvento As String = ""
		Public a_str_estadoEvento_codigo As String = ""

		''' <summary>
		''' Snapshot of the values read by the loading constructor; f_strActualizar sends a column
		''' only when its a_ field differs from this snapshot. After f_strInsertar the snapshot
		''' still holds the defaults, so a following update sends each field that differs from "" or
		''' True.
		''' </summary>
		Private m_int_id As Integer = 0
		Private m_bol_active As Boolean = True
		Private m_str_estadoEvento As String = ""
		Private m_str_estadoEvento_codigo As String = ""
		''' <summary>
		''' Filled only by the loading constructor or by f_strInsertar, and read back only through
		''' the getters below.
		''' </summary>
		Private m_str_uid As String = ""
		Private m_str_eid As String = ""

		''' <summary>
		''' User id given to the constructors; sent as the modifying user on update and activate,
		''' and as both creating and modifying user on insert.
		''' </summary>
		Private m_int_id_usuario_modifico As Integer = 0
		''' <summary>
		''' Not serialized, so it is Nothing after deserialization. Only f_strInsertar and
		''' f_strActualizar recreate it; the other instance methods use it as is.
		''' </summary>
		<NonSerialized()> Private m_db As Database

#Region "Funciones de los campos GUID e EID"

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

#Region "Constructor"

		''' <summary>
		''' Prepares a new, unsaved record: the database handle is opened but nothing is loaded, so
		''' a_int_id stays 0 until f_strInsertar sets it.
		''' </summary>
		Public Sub New(p_int_idUsuarioModifico As Integer)

			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
			m_int_id_usuario_modifico = p_int_idUsuarioModifico

		End Sub

		''' <summary>
		''' Loads one record through reg_dis_estadoEvento. If the procedure returns no row, every
		''' field keeps its default and no error is raised, so callers must check a_int_id to tell a
		''' miss from a hit.
		''' </summary>
		Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)

			m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

			Dim dtrReader As SqlDataReader = Nothing
			Dim dbcComando As Common.DbCommand
			dbcComando = m_db.GetSqlStringCommand("reg_dis_estadoEvento")
			dbcComando.CommandType = CommandType.StoredProcedure
			m_int_id_usuario_modifico = p_int_idUsuarioModifico
			m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)

			Try

				dtrReader = m_db.ExecuteReader(dbcComando)

				If dtrReader.Read Then

					' Each column is checked for DBNull by type name before assignment; a null
					' column leaves both the a_ and the m_ copy at their defaults, so they still
					' compare equal on update.
					If Not dtrReader("id").GetType().ToString() = "System.DBNull" Then

						a_int_id = CInt(dtrReader("id"))
						m_int_id = a_int_id
					End If

					' uid and eid have no a_ copy, so they cannot be changed through
					' f_strActualizar.
					If Not dtrReader("uid").GetType().ToString() = "System.DBNull" Then m_str_uid = dtrReader("uid")
					If Not dtrReader("eid").GetType().ToString() = "System.DBNull" Then m_str_eid = dtrReader("eid")

					If Not dtrReader("active").GetType().ToString() = "System.DBNull" Then

						a_bol_active = CBool(dtrReader("active"))
						m_bol_active = a_bol_active
					End If

					If Not dtrReader("estadoEvento").GetType().ToString() = "System.DBNull" Then

						a_str_estadoEvento = dtrReader("estadoEvento")
						m_str_estadoEvento = a_str_estadoEvento
					End If

					If Not dtrReader("estadoEvento_codigo").GetType().ToString() = "System.DBNull" Then

						a_str_estadoEvento_codigo = dtrReader("estadoEvento_codigo")
						m_str_estadoEvento_codigo = a_str_estadoEvento_codigo
					End If

				End If

			Catch ex As Exception
				' The reader is closed here and again in Finally; the IsClosed test makes the
				' second close a no-op.
				If dtrReader IsNot Nothing Then
					If Not dtrReader.IsClosed Then dtrReader.Close()
				End If
				' Only the message text is carried over, with the class name prefixed; the new
				' exception has no inner exception.
				Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
			Finally
				If dtrReader IsNot Nothing Then
					If Not dtrReader.IsClosed Then dtrReader.Close()
				End If
			End Try

		End Sub

#End Region

#Region "Metodo Actualizar"

		Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

			Dim lint_filasAfectadas As Integer
			f_strActualizar = ""
			Dim dbcComando As Common.DbCommand
			' Rebuilds the handle when the object was deserialized and m_db is Nothing.
			If Me.m_db Is Nothing Then Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
			dbcComando = Me.m_db.GetSqlStringCommand("upd_dis_estadoEvento")
			dbcComando.CommandType = CommandType.StoredProcedure
			m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)

			If Not a_bol_active = m_bol_active Then m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
			If Not a_str_estadoEvento = m_str_estadoEvento Then m_db.AddInParameter(dbcComando, "@p_estadoEvento", DbType.String, a_str_estadoEvento)
			If Not a_str_estadoEvento_codigo = m_str_estadoEvento_codigo Then m_db.AddInParameter(dbcComando, "@p_estadoEvento_codigo", DbType.String, a_str_estadoEvento_codigo)

			m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

			Try
				' With a transaction the command joins it and the caller decides on commit or
				' rollback.
				If p_trn IsNot Nothing Then
					lint_filasAfectadas = m_db.ExecuteNonQuery(dbcComando, p_trn)
				Else
					lint_filasAfectadas = m_db.ExecuteNonQuery(dbcComando)
				End If
			Catch ex As Exception
				Return ex.Message
			End Try

		End Function

#End Region

#Region "Método Insertar"

		''' <summary>
		''' Stores uid and eid in the m_ fields before executing, so the getters return them even
		''' when the insert fails. a_bol_active is not sent, so the new row's active state is left
		''' to the procedure.
		''' </summary>
		Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

			Dim dtrReader As SqlDataReader = Nothing
			If Me.m_db Is Nothing Then Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

			Dim dbcComando As Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_dis_estadoEvento")
			Dim l_str_error As String = ""
			m_str_eid = p_str_eid
			m_str_uid = p_str_uid
			dbcComando.CommandType = CommandType.StoredProcedure

			m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
			m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)
			m_db.AddInParameter(dbcComando, "@p_estadoEvento", DbType.String, a_str_estadoEvento)
			m_db.AddInParameter(dbcComando, "@p_estadoEvento_codigo", DbType.String, a_str_estadoEvento_codigo)

			m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
			m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

			Try

				If p_trn IsNot Nothing Then
					dtrReader = m_db.ExecuteReader(dbcComando, p_trn)
				Else
					dtrReader = m_db.ExecuteReader(dbcComando)
				End If

				' The procedure returns the new id as a result row; no row yields the fixed error
				' text instead of an exception.
				If dtrReader.Read Then
					a_int_id = CInt(dtrReader("id"))
				Else
					l_str_error = "No se insertó el registro"
				End If

			Catch ex As Exception
				l_str_error = ex.Message
			Finally
				If dtrReader IsNot Nothing Then
					If Not dtrReader.IsClosed Then dtrReader.Close()
				End If
			End Try

			Return l_str_error

		End Function

#End Region

#Region "Métodos del campo active para cambiar los estados"

		''' <summary>
		''' Sends the current a_bol_active, so set it before calling. Returns "" on success or the
		''' class name and message on failure.
		''' </summary>
		Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

			Dim lint_filasAfectadas As Integer
			f_strActivar = ""
			Dim dbcComando As Common.DbCommand
			dbcComando = Me.m_db.GetSqlStringCommand("act_dis_estadoEvento")
			dbcComando.CommandType = CommandType.StoredProcedure

			m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
			m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
			m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

			Try
				If p_trn IsNot Nothing Then
					lint_filasAfectadas = m_db.ExecuteNonQuery(dbcComando, p_trn)
				Else
					lint_filasAfectadas = m_db.ExecuteNonQuery(dbcComando)
				End If
			Catch ex As Exception
				Return Me.GetType().Name + " - f_strActivar : " + ex.Message
			End Try

		End Function

		''' <summary>
		''' Id and active flag arrive as strings. CInt runs before the Try, so a non-numeric id
		''' throws instead of returning a message. Active "0" gives False and any other string, ""
		''' included, gives True.
		''' </summary>
		Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String

			Dim lint_filasAfectadas As Integer
			f_strActivarXID = ""
			Dim dbcComando As Common.DbCommand
			' Each call opens its own Database from the connection string, independent of any
			' instance.
			Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
			dbcComando = db.GetSqlStringCommand("act_dis_estadoEvento")
			dbcComando.CommandType = CommandType.StoredProcedure

			db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
			db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
			db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

			Try
				If p_trn IsNot Nothing Then
					lint_filasAfectadas = db.ExecuteNonQuery(dbcComando, p_trn)
				Else
					lint_filasAfectadas = db.ExecuteNonQuery(dbcComando)
				End If
			Catch ex As Exception
				Return " - f_strActivarXID : " + ex.Message
			End Try

		End Function

#End Region

#Region "Función de listados"

		Public Shared Function f_dttdis_estadoEventos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

			Dim ldts_Datos As New DataSet
			Dim dbcComando As Common.DbCommand
			Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

			If p_str_eid = "" Then
				dbcComando = db.GetSqlStringCommand("sel_dis_estadoEventos")
			Else
				dbcComando = db.GetSqlStringCommand("sel_dis_estadoEventos_m")
				db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
			End If

			dbcComando.CommandType = CommandType.StoredProcedure
			If p_str_filtro <> "" Then db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
			If p_str_orden <> "" Then db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
			If p_str_campos <> "" Then db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)

			Try

				ldts_Datos = db.ExecuteDataSet(dbcComando)
				ldts_Datos.Tables.Item(0).TableName = "dis_estadoEvento"
				Return ldts_Datos.Tables.Item(0)

			Catch ex As Exception
				Throw New Exception("f_dttdis_estadoEventos : " + ex.Message)
			End Try

		End Function

		''' <summary>
		''' Same eid-based choice of procedure as the filtered listing, but with no filter, order or
		''' field parameters.
		''' </summary>
		Public Shared Function f_dttListadis_estadoEventos(ByVal p_str_eid As String) As DataTable

			Dim ldts_Datos As New DataSet
			Dim dbcComando As Common.DbCommand
			Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

			If p_str_eid = "" Then
				dbcComando = db.GetSqlStringCommand("lis_dis_estadoEventos")
			Else
				dbcComando = db.GetSqlStringCommand("lis_dis_estadoEventos_m")
				db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
			End If

			dbcComando.CommandType = CommandType.StoredProcedure

			Try

				ldts_Datos = db.ExecuteDataSet(dbcComando)
				ldts_Datos.Tables.Item(0).TableName = "dis_estadoEvento"
				Return ldts_Datos.Tables.Item(0)

			Catch ex As Exception
				Throw New Exception(" - f_dttListadis_estadoEventos : " + ex.Message)
			End Try

		End Function

#End Region

#Region "Métodos de Enlaces Auxiliares"

		''' <summary>
		''' Runs reg_dis_estadoEvento_aux for a_int_id; errors are rethrown with the class and
		''' method name prefixed.
		''' </summary>
		Public Sub f_str_enlazarAuxiliares()

			Dim ldts_Datos As New DataSet
			Dim dbcComando As Common.DbCommand
			dbcComando = m_db.GetSqlStringCommand("reg_dis_estadoEvento_aux")
			dbcComando.CommandType = CommandType.StoredProcedure
			m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)

			Try

				ldts_Datos = m_db.ExecuteDataSet(dbcComando)


				If ldts_Datos.Tables.Count = 1 AndAlso ldts_Datos.Tables(0).Rows.Count = 1 Then

				End If

			Catch ex As Exception
				Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
			End Try

		End Sub

		''' <summary>
		''' Lists the events linked to this state through a_int_id, so call it after loading or
		''' inserting; an empty eid selects the procedure without the _m suffix.
		''' </summary>
		Public Function f_dtt_evento_estadoEventos(ByVal p_str_eid As String) As DataTable

			Dim ldts_Datos As New DataSet
			Dim dbcComando As Common.DbCommand

			If p_str_eid = "" Then
				dbcComando = m_db.GetSqlStringCommand("sel_dis_evento_estadoEventosXestadoEvento")
			Else
				dbcComando = m_db.GetSqlStringCommand("sel_dis_evento_estadoEventosXestadoEvento_m")
				m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
			End If

			dbcComando.CommandType = CommandType.StoredProcedure
			m_db.AddInParameter(dbcComando, "@p_id_estadoEvento", DbType.Int32, a_int_id)

			Try

				ldts_Datos = m_db.ExecuteDataSet(dbcComando)
				ldts_Datos.Tables.Item(0).TableName = "dis_estadoEvento"
				Return ldts_Datos.Tables.Item(0)

			Catch ex As Exception
				Throw New Exception(Me.GetType().Name + " - f_dttevento_estadoEvento : " + ex.Message)
			End Try

		End Function

		''' <summary>
		''' Returns the v_count value from the first row of the last result table, converted to a
		''' string; any exception, including an empty last table, is returned as its message
		''' instead, so the caller gets text either way.
		''' </summary>
		Public Function f_strActualizar_dis_estadoEvento_aux(ByVal p_str_uid As String, ByVal p_str_estadoEvento As String, ByVal p_str_estadoEvento_codigo As String) As String

			Dim ldts_Datos As New DataSet
			Dim l_str_error As String = ""
			Dim dbcComando As Common.DbCommand
			dbcComando = m_db.GetSqlStringCommand("ins_dis_estadoEvento_aux")
			dbcComando.CommandType = CommandType.StoredProcedure

			m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
			m_db.AddInParameter(dbcComando, "@p_estadoEvento", DbType.String, p_str_estadoEvento)
			m_db.AddInParameter(dbcComando, "@p_estadoEvento_codigo", DbType.String, p_str_estadoEvento_codigo)

			Try

				ldts_Datos = m_db.ExecuteDataSet(dbcComando)
				l_str_error = ldts_Datos.Tables(ldts_Datos.Tables.Count - 1).Rows(0)("v_count")
				' The DataSet is disposed only when reading v_count succeeds.
				ldts_Datos.Dispose()

			Catch ex As Exception
				l_str_error = ex.Message
			End Try

			Return l_str_error

		End Function

		''' <summary>
		''' Same call pattern as the method above: ins_dis_estadoEvento_aux with uid, state and
		''' code, returning v_count as text or the exception message.
		''' </summary>
		Public Function f_strInsertar_dis_estadoEvento_aux(ByVal p_str_uid As String, ByVal p_str_estadoEvento As String, ByVal p_str_estadoEvento_codigo As String) As String

			Dim ldts_Datos As New DataSet
			Dim l_str_error As String = ""
			Dim dbcComando As Common.DbCommand
			dbcComando = m_db.GetSqlStringCommand("ins_dis_estadoEvento_aux")
			dbcComando.CommandType = CommandType.StoredProcedure

			m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
			m_db.AddInParameter(dbcComando, "@p_estadoEvento", DbType.String, p_str_estadoEvento)
			m_db.AddInParameter(dbcComando, "@p_estadoEvento_codigo", DbType.String, p_str_estadoEvento_codigo)

			Try

				ldts_Datos = m_db.ExecuteDataSet(dbcComando)
				l_str_error = ldts_Datos.Tables(ldts_Datos.Tables.Count - 1).Rows(0)("v_count")
				ldts_Datos.Dispose()

			Catch ex As Exception
				l_str_error = ex.Message
			End Try

			Return l_str_error

		End Function

#End Region

	End Class
End Namespace
