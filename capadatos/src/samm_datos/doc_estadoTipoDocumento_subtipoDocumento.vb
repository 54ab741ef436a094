' Reads and writes rows that link a document state, a document subtype and a destination state,
' all through stored procedures on the Enterprise Library Database object. An instance holds one
' row: the public a_ fields are the working values, and the private m_ fields keep what the id
' constructor loaded, so f_strActualizar sends only the columns that changed. Shared methods run
' caller-named procedures and return the first cell of the first result table, or return whole
' tables. The bulk assignment methods open one connection and transaction, deactivate existing
' rows, then reactivate matches or insert new rows by reusing the instance fields between calls,
' and roll back when any step reports a message. Write methods report failure as a non-empty
' returned string, while read methods rethrow with the method name prefixed.
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
	''' <summary>
	''' Instances can be serialized, but m_db is marked NonSerialized, so it is Nothing on a
	''' deserialized copy because field initializers do not run then. Only f_strInsertar recreates
	''' it when it is Nothing; the other instance methods use m_db as it is.
	''' </summary>
	<Serializable()> _
	Public Class doc_estadoTipoDocumento_subtipoDocumento

		''' <summary>
		''' Working values that callers set before f_strInsertar or f_strActualizar; the bulk
		''' methods also overwrite them as scratch space between procedure calls.
		''' </summary>
		Public a_int_id As Integer = 0
		Public a_bol_active As Boolean = True
		Public a_str_estadoTipoDocumento_subtipoDocumento As String = ""
		Public a_int_id_estadoTipoDocumento As Integer = 0
		''' <summary>
		''' Display names filled only by f_str_enlazarAuxiliares; no write procedure sends them.
		''' </summary>
		Public a_str_estadoTipoDocumento_aux As String = ""
		Public a_int_id_subtipoDocumento As Integer = 0
		Public a_str_subtipoDocumento_aux As String = ""
		Public a_int_id_estadoTipoDocumento_destino As Integer = 0
		Public a_str_estadoTipoDocumento_destino_aux As String = ""
		Public a_str_sp_ejecucionfinal As String = ""
		Public a_dbl_tiempoDeEjecucion As Double = 0

		''' <summary>
		''' Snapshot of the row as loaded. Only the id constructor fills these, and f_strActualizar
		''' compares each a_ field against its m_ twin to decide which parameters to send.
		''' </summary>
		Private m_int_id As Integer = 0
		Private m_bol_active As Boolean = True
		Private m_str_estadoTipoDocumento_subtipoDocumento As String = ""
		Private m_int_id_estadoTipoDocumento As Integer = 0
		Private m_str_estadoTipoDocumento_aux As String = ""
		Private m_int_id_subtipoDocumento As Integer = 0
		Private m_str_subtipoDocumento_aux As String = ""
		Private m_int_id_estadoTipoDocumento_destino As Integer = 0
		Private m_str_estadoTipoDocumento_destino_aux As String = ""
		Private m_str_sp_ejecucionfinal As String = ""
		Private m_dbl_tiempoDeEjecucion As Double = 0

		''' <summary>
		''' Set by the id constructor from the row, or by f_strInsertar from its arguments; they
		''' stay empty otherwise.
		''' </summary>
		Private m_str_uid As String = ""
		Private m_str_eid As String = ""
		''' <summary>
		''' Sent as the modifying user on updates and activations, and as both creator and modifier
		''' on inserts; it stays 0 when the parameterless constructor is used.
		''' </summary>
		Private m_int_id_usuario_modifico As Integer = 0
		<NonSerialized()> _
		Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Makes the given transitions the only active ones for a subtype. Each element of
		''' p_intV_asignacion is cast to DictionaryEntry, with Key as the origin state id and Value
		''' as the destination state id, so an element of another type fails the cast and ends in
		''' the rollback path. The method returns "" on commit, otherwise the error text.
		''' </summary>
		Public Function f_str_guardarAsignacion(ByVal p_int_idsubtipodocumento As Integer, ByVal p_intV_asignacion As ArrayList, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
			' The existing rows are read before the transaction opens, on a separate connection
			' through the shared method. The in-memory table is never changed afterwards, so the
			' DataView lookups below still see every row, including those just deactivated in the
			' database.
			Dim v_dtt_doc_estadoTipoDocumento_subtipoDocumentos As DataTable = f_dttdoc_estadoTipoDocumento_subtipoDocumentos("id_subtipodocumento=" & p_int_idsubtipodocumento, "", "", p_str_eid)
			Dim v_view_doc_estadoTipoDocumento_subtipoDocumentos As DataView
			' A local Database builds the connection. f_strActivar and f_strInsertar still use
			' m_db, but passing v_trn makes them run on this connection inside the transaction.
			Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
			Dim v_cnx As DbConnection
			Dim v_trn As DbTransaction
            Dim v_str_resultado As String = ""
			v_cnx = v_db.CreateConnection
			Using v_cnx
				v_cnx.Open()
				v_trn = v_cnx.BeginTransaction()
				Try
					' Active is set to False once before the loop, so every existing row for the
					' subtype is deactivated first. Any pair that is missing from the list
					' therefore ends up inactive.
					a_bol_active = False
					For Each dtr As DataRow In v_dtt_doc_estadoTipoDocumento_subtipoDocumentos.Rows
						Me.a_int_id = dtr("id")
						' Each call returns "" on success, so the concatenation stays empty unless
						' some step failed.
						v_str_resultado = v_str_resultado & f_strActivar(v_trn)
					Next
					For Each estadoTipoDocumento As DictionaryEntry In p_intV_asignacion
						' The row filter is built by concatenation. For example, Key 3 and Value 5
						' give "id_estadotipodocumento=3 and id_estadotipodocumento_destino=5",
						' matched against the snapshot taken before the transaction.
						v_view_doc_estadoTipoDocumento_subtipoDocumentos = New DataView(v_dtt_doc_estadoTipoDocumento_subtipoDocumentos, "id_estadotipodocumento=" & estadoTipoDocumento.Key & " and id_estadotipodocumento_destino=" & estadoTipoDocumento.Value, "", DataViewRowState.CurrentRows)
						If v_view_doc_estadoTipoDocumento_subtipoDocumentos.Count > 0 Then
							a_bol_active = True
							' Only the first matching row is reactivated; any duplicate rows for
							' the same pair stay inactive.
							Me.a_int_id = v_view_doc_estadoTipoDocumento_subtipoDocumentos.Item(0).Item("id")
							v_str_resultado = v_str_resultado & f_strActivar(v_trn)
						Else
							' Only the subtype and the two state ids are set here. The name, final
							' procedure and execution time sent by f_strInsertar are whatever the
							' instance already holds, and a_int_id is then overwritten with the
							' new row's id.
							Me.a_int_id_subtipoDocumento = p_int_idsubtipodocumento
							Me.a_int_id_estadoTipoDocumento = estadoTipoDocumento.Key
							Me.a_int_id_estadoTipoDocumento_destino = estadoTipoDocumento.Value
							v_str_resultado = v_str_resultado & f_strInsertar(p_str_uid, p_str_eid, v_trn)
						End If
					Next
					' Throwing sends control to the Catch block, which rolls back and returns
					' ex.Message, and that message is the accumulated text itself.
					If v_str_resultado <> "" Then
						Throw New Exception(v_str_resultado)
					End If
					v_trn.Commit()
				Catch ex As Exception
					Try
						' If the rollback also fails, the returned text describes only the
						' rollback error, and the original message is replaced.
						v_trn.Rollback()
                        v_str_resultado = ex.Message
					Catch exRollback As Exception
                        v_str_resultado = "Rollback Exception Type: " & exRollback.GetType().ToString()
                        v_str_resultado = v_str_resultado & " - Message: " & exRollback.Message
					End Try
				Finally
					v_cnx.Close()
				End Try
			End Using
			Return v_str_resultado
		End Function

		''' <summary>
		''' Passes the sentinel date, so the closing-date parameter is never added through this
		''' overload.
		''' </summary>
		Public Shared Function f_str_ejecutarValidacion(ByVal p_int_idDocumento As Integer, ByVal p_str_procedimiento As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
			Return f_str_ejecutarValidacion(p_int_idDocumento, p_str_procedimiento, p_str_eid, p_int_idUsuario, #1/1/1900#)
		End Function


		''' <summary>
		''' Runs the stored procedure named in p_str_procedimiento and returns the first column of
		''' the first row of its first result set, or "" when that set has no rows. Errors are
		''' rethrown with the method name prefixed.
		''' </summary>
		Public Shared Function f_str_ejecutarValidacion(ByVal p_int_idDocumento As Integer, ByVal p_str_procedimiento As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer, ByVal p_dat_fechaCierre As Date) As String
            Dim v_dtss_doc_estadoTipoDocumento_subtipoDocumento As New DataSet
            Dim v_cmm_comando As DbCommand
            Dim v_db_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' Both branches build the same command; a non-empty eid only adds @p_eid.
            If p_str_eid = "" Then
                v_cmm_comando = v_db_base.GetSqlStringCommand(p_str_procedimiento)
            Else
                v_cmm_comando = v_db_base.GetSqlStringCommand(p_str_procedimiento)
                v_db_base.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            v_cmm_comando.CommandType = CommandType.StoredProcedure
            ' A zero or negative document id or user id is not sent at all, so the procedure
            ' receives no such parameter.
            If p_int_idDocumento > 0 Then
                v_db_base.AddInParameter(v_cmm_comando, "@p_id_documento", DbType.Int32, p_int_idDocumento)
            End If

            If p_int_idUsuario > 0 Then
                v_db_base.AddInParameter(v_cmm_comando, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
            End If

			' The sentinel date #1/1/1900# means no closing date. @p_fechaCierre is added only for
			' a later date and only when Quavavan.f_bln_existeParametroSP returns True for this
			' procedure. Because And evaluates both operands, that check runs on every call, even
			' with the sentinel date.
			If p_dat_fechaCierre > #1/1/1900# And Quavavan.f_bln_existeParametroSP(p_str_procedimiento, "@p_fechaCierre") Then
				v_db_base.AddInParameter(v_cmm_comando, "@p_fechaCierre", DbType.DateTime, p_dat_fechaCierre)
			End If

			Try
				v_dtss_doc_estadoTipoDocumento_subtipoDocumento = v_db_base.ExecuteDataSet(v_cmm_comando)
                v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(0).TableName = "doc_estadoTipoDocumento_subtipoDocumento"

                Dim v_dtt_doc_estadoTipoDocumento_subtipoDocumento As DataTable = v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(0)
                If v_dtt_doc_estadoTipoDocumento_subtipoDocumento.Rows.Count > 0 Then
                    ' The Object cell is converted implicitly to the String return type; for
                    ' example, an integer result of 1 comes back as "1".
                    Return v_dtt_doc_estadoTipoDocumento_subtipoDocumento.Rows(0).Item(0)
                Else
                    Return ""
                End If

            Catch ex As Exception
                Throw New Exception("f_str_ejecutarValidacion : " & ex.Message)
            End Try
        End Function

		''' <summary>
		''' Passes a timeout of 0, which leaves the command's default timeout in place.
		''' </summary>
		Public Shared Function f_str_ejecutarSPFinal(ByVal p_str_procedimiento As String, ByVal p_int_idDocumento As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String
			Return f_str_ejecutarSPFinal(p_str_procedimiento, p_int_idDocumento, p_str_eid, p_int_idUsuario, 0)
		End Function

		''' <summary>
		''' Same result shape as f_str_ejecutarValidacion, with an optional command timeout in
		''' seconds and optional enlistment in a caller's transaction.
		''' </summary>
		Public Shared Function f_str_ejecutarSPFinal(ByVal p_str_procedimiento As String, ByVal p_int_idDocumento As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer, ByVal p_int_tiempoEjecucion As Integer, Optional ByVal p_trn As DbTransaction = Nothing) As String
			Dim v_dtss_doc_estadoTipoDocumento_subtipoDocumento As New DataSet
			Dim v_cmm_comando As DbCommand
			Dim v_db_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
			If p_str_eid = "" Then
                v_cmm_comando = v_db_base.GetSqlStringCommand(p_str_procedimiento)
            Else
                v_cmm_comando = v_db_base.GetSqlStringCommand(p_str_procedimiento)
				v_db_base.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
			End If
            ' Only a positive value overrides CommandTimeout; 0 or a negative value keeps the
            ' default.
            If p_int_tiempoEjecucion > 0 Then
                v_cmm_comando.CommandTimeout = p_int_tiempoEjecucion
            End If
            v_cmm_comando.CommandType = CommandType.StoredProcedure
			If p_int_idDocumento > 0 Then
				v_db_base.AddInParameter(v_cmm_comando, "@p_id_documento", DbType.Int32, p_int_idDocumento)
			End If

			If p_int_idUsuario > 0 Then
				v_db_base.AddInParameter(v_cmm_comando, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
			End If

			Try
				' With p_trn the procedure runs on its connection and inside it.
				If p_trn Is Nothing Then
					v_dtss_doc_estadoTipoDocumento_subtipoDocumento = v_db_base.ExecuteDataSet(v_cmm_comando)
				Else
					v_dtss_doc_estadoTipoDocumento_subtipoDocumento = v_db_base.ExecuteDataSet(v_cmm_comando, p_trn)
				End If
                v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(0).TableName = "doc_estadoTipoDocumento_subtipoDocumento"

                Dim v_dtt_doc_estadoTipoDocumento_subtipoDocumento As DataTable = v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(0)
                If v_dtt_doc_estadoTipoDocumento_subtipoDocumento.Rows.Count > 0 Then
                    Return v_dtt_doc_estadoTipoDocumento_subtipoDocumento.Rows(0).Item(0)
                Else
                    Return ""
                End If

            Catch ex As Exception
                Throw New Exception("f_str_ejecutarSPFinal : " & ex.Message)
            End Try
        End Function

		Public Shared Function f_dtt_obtenerEstadoTipoDocumentoSubtipoDocumento(ByVal p_int_idTipoDocumento As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As DataTable
			Dim v_dtss_doc_estadoTipoDocumento_subtipoDocumento As New DataSet
			Dim v_cmm_comando As DbCommand
			Dim v_db_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim v_dtt_doc_estadoTipoDocumento_subtipoDocumento As New DataTable
            v_cmm_comando = v_db_base.GetSqlStringCommand("_obtenerEstadoTipoDocumentoSubtipoDocumento")
			If p_str_eid <> "" Then
				v_db_base.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
			End If
            v_cmm_comando.CommandType = CommandType.StoredProcedure
            ' A type id of 0 or below is omitted, in the same way as the user id below.
            If p_int_idTipoDocumento > 0 Then
                v_db_base.AddInParameter(v_cmm_comando, "@p_id_tipoDocumento", DbType.Int32, p_int_idTipoDocumento)
            End If

            If p_int_idUsuario > 0 Then
                v_db_base.AddInParameter(v_cmm_comando, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
            End If

            Try
				v_dtss_doc_estadoTipoDocumento_subtipoDocumento = v_db_base.ExecuteDataSet(v_cmm_comando)
                v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(0).TableName = "doc_estadoTipoDocumento_subtipoDocumento"
                v_dtt_doc_estadoTipoDocumento_subtipoDocumento = v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(0)
                Return v_dtt_doc_estadoTipoDocumento_subtipoDocumento

			Catch ex As Exception
                Throw New Exception("f_dtt_obtenerEstadoTipoDocumentoSubtipoDocumento : " & ex.Message)
			End Try
		End Function

		''' <summary>
		''' Returns "" unless the id constructor or f_strInsertar has set it.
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
		''' Used for rows that are about to be inserted: the a_ and m_ fields keep their defaults
		''' and only the modifying user is recorded.
		''' </summary>
		Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
			MyBase.New()
			m_int_id_usuario_modifico = p_int_idUsuarioModifico
		End Sub
		''' <summary>
		''' Loads one row by id through the reg_ procedure and copies each non-null column into both
		''' the a_ field and its m_ twin, so a following f_strActualizar finds no differences. If no
		''' row comes back, every field keeps its default and no error is raised.
		''' </summary>
		Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
			Dim dr As SqlClient.SqlDataReader = Nothing
			Dim v_cmm_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_estadoTipoDocumento_subtipoDocumento")
			v_cmm_comando.CommandType = CommandType.StoredProcedure
			m_int_id_usuario_modifico = p_int_idUsuarioModifico
			Me.m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, p_id)
			Try
				dr = m_db.ExecuteReader(v_cmm_comando)
				If dr.Read Then
					' A NULL column is detected by comparing the runtime type name with
					' "System.DBNull". The field then keeps its initial value; for example, a NULL
					' sp_ejecucionfinal leaves "".
					If dr.Item("id").GetType.ToString <> "System.DBNull" Then
						Me.a_int_id = dr.Item("id")
						m_int_id = Me.a_int_id
					End If
					If dr.Item("uid").GetType.ToString <> "System.DBNull" Then
						m_str_uid = dr.Item("uid")
					End If
					If dr.Item("eid").GetType.ToString <> "System.DBNull" Then
						m_str_eid = dr.Item("eid")
					End If
					If dr.Item("active").GetType.ToString <> "System.DBNull" Then
						Me.a_bol_active = dr.Item("active")
						m_bol_active = Me.a_bol_active
					End If
					If dr.Item("estadoTipoDocumento_subtipoDocumento").GetType.ToString <> "System.DBNull" Then
						Me.a_str_estadoTipoDocumento_subtipoDocumento = dr.Item("estadoTipoDocumento_subtipoDocumento")
						m_str_estadoTipoDocumento_subtipoDocumento = Me.a_str_estadoTipoDocumento_subtipoDocumento
					End If
					If dr.Item("id_estadoTipoDocumento").GetType.ToString <> "System.DBNull" Then
						Me.a_int_id_estadoTipoDocumento = dr.Item("id_estadoTipoDocumento")
						m_int_id_estadoTipoDocumento = Me.a_int_id_estadoTipoDocumento
					End If
					If dr.Item("id_subtipoDocumento").GetType.ToString <> "System.DBNull" Then
						Me.a_int_id_subtipoDocumento = dr.Item("id_subtipoDocumento")
						m_int_id_subtipoDocumento = Me.a_int_id_subtipoDocumento
					End If
					If dr.Item("id_estadoTipoDocumento_destino").GetType.ToString <> "System.DBNull" Then
						Me.a_int_id_estadoTipoDocumento_destino = dr.Item("id_estadoTipoDocumento_destino")
						m_int_id_estadoTipoDocumento_destino = Me.a_int_id_estadoTipoDocumento_destino
					End If
					If dr.Item("sp_ejecucionfinal").GetType.ToString <> "System.DBNull" Then
						Me.a_str_sp_ejecucionfinal = dr.Item("sp_ejecucionfinal")
						m_str_sp_ejecucionfinal = Me.a_str_sp_ejecucionfinal
					End If
					If dr.Item("tiempoDeEjecucion").GetType.ToString <> "System.DBNull" Then
						Me.a_dbl_tiempoDeEjecucion = dr.Item("tiempoDeEjecucion")
						m_dbl_tiempoDeEjecucion = Me.a_dbl_tiempoDeEjecucion
					End If
				End If
			Catch ex As Exception
				' The reader is closed before the exception is rethrown. The Finally block repeats
				' the check, and IsClosed prevents a second Close.
				If Not dr Is Nothing Then
					If Not dr.IsClosed Then
						dr.Close()
					End If
				End If

				Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
			Finally
				If Not dr Is Nothing Then
					If Not dr.IsClosed Then
						dr.Close()
					End If
				End If
			End Try
		End Sub

		''' <summary>
		''' Always sends the id and the modifying user. Each other column is sent only when its a_
		''' value differs from the loaded snapshot: if tiempoDeEjecucion was loaded as 30 and set to
		''' 45, that is the only optional parameter sent. On an instance made with a parameterless
		''' constructor the snapshot holds defaults, so any non-default value is sent. Returns "" or
		''' the exception message.
		''' </summary>
		Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

			Dim v_int_resultado As Integer
			Dim v_str_resultado As String = ""
			Dim v_cmm_comando As DbCommand = m_db.GetSqlStringCommand("upd_doc_estadoTipoDocumento_subtipoDocumento")
			v_cmm_comando.CommandType = CommandType.StoredProcedure

			m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, a_int_id)
			If a_bol_active <> m_bol_active Then
				m_db.AddInParameter(v_cmm_comando, "@p_active", DbType.Boolean, a_bol_active)
			End If

			If a_str_estadoTipoDocumento_subtipoDocumento <> m_str_estadoTipoDocumento_subtipoDocumento Then
				m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento", DbType.String, a_str_estadoTipoDocumento_subtipoDocumento)
			End If

			If a_int_id_estadoTipoDocumento <> m_int_id_estadoTipoDocumento Then
				m_db.AddInParameter(v_cmm_comando, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
			End If

			If a_int_id_subtipoDocumento <> m_int_id_subtipoDocumento Then
				m_db.AddInParameter(v_cmm_comando, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
			End If

			If a_int_id_estadoTipoDocumento_destino <> m_int_id_estadoTipoDocumento_destino Then
				m_db.AddInParameter(v_cmm_comando, "@p_id_estadoTipoDocumento_destino", DbType.Int32, a_int_id_estadoTipoDocumento_destino)
			End If

			If a_str_sp_ejecucionfinal <> m_str_sp_ejecucionfinal Then
				m_db.AddInParameter(v_cmm_comando, "@p_sp_ejecucionfinal", DbType.String, a_str_sp_ejecucionfinal)
			End If

			If a_dbl_tiempoDeEjecucion <> m_dbl_tiempoDeEjecucion Then
				m_db.AddInParameter(v_cmm_comando, "@p_tiempoDeEjecucion", DbType.Double, a_dbl_tiempoDeEjecucion)
			End If

			m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

			Try
				' With a transaction, the command runs on that transaction's connection; without
				' one, the library opens its own connection.
				If Not p_trn Is Nothing Then
					v_int_resultado = m_db.ExecuteNonQuery(v_cmm_comando, p_trn)
				Else
					v_int_resultado = m_db.ExecuteNonQuery(v_cmm_comando)
				End If

			Catch ex As Exception
				v_str_resultado = ex.Message
			End Try
			Return v_str_resultado

		End Function
		''' <summary>
		''' Sends every column, including uid and eid, which are also stored on the instance. The
		''' new id is read from the "id" column of the first returned row into a_int_id. If no row
		''' comes back, the Spanish message meaning "the record was not inserted" is returned;
		''' errors return their message. Active is not sent, and the m_ snapshot is not updated.
		''' </summary>
		Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Recreates the connection factory that is dropped when the instance is serialized.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim dr As SqlClient.SqlDataReader = Nothing
            Dim v_cmm_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_subtipoDocumento")
            Dim v_str_resultado As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            v_cmm_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(v_cmm_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento", DbType.String, a_str_estadoTipoDocumento_subtipoDocumento)
            m_db.AddInParameter(v_cmm_comando, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
            m_db.AddInParameter(v_cmm_comando, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            m_db.AddInParameter(v_cmm_comando, "@p_id_estadoTipoDocumento_destino", DbType.Int32, a_int_id_estadoTipoDocumento_destino)
            m_db.AddInParameter(v_cmm_comando, "@p_sp_ejecucionfinal", DbType.String, a_str_sp_ejecucionfinal)
            m_db.AddInParameter(v_cmm_comando, "@p_tiempoDeEjecucion", DbType.Double, a_dbl_tiempoDeEjecucion)
            ' The same stored user id is recorded as both creator and modifier.
            m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    dr = m_db.ExecuteReader(v_cmm_comando, p_trn)
                Else
                    dr = m_db.ExecuteReader(v_cmm_comando)
                End If
                If dr.Read Then
                    Me.a_int_id = dr.Item("id")
                Else
                    v_str_resultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                v_str_resultado = ex.Message
            Finally
                ' The reader is closed in every outcome; with a transaction this frees the shared
                ' connection for the next command in the loop.
                If Not dr Is Nothing Then
                    If Not dr.IsClosed Then
                        dr.Close()
                    End If
                End If
            End Try
            Return v_str_resultado

        End Function

		''' <summary>
		''' Sets the active flag of row a_int_id to a_bol_active. The bulk methods change those two
		''' fields before each call. Errors return a message prefixed with the type and method name.
		''' </summary>
		Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

			Dim v_int_resultado As Integer
			Dim v_str_resultado As String = ""
			Dim v_cmm_comando As DbCommand = m_db.GetSqlStringCommand("act_doc_estadoTipoDocumento_subtipoDocumento")
			v_cmm_comando.CommandType = CommandType.StoredProcedure

			m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, a_int_id)
			m_db.AddInParameter(v_cmm_comando, "@p_active", DbType.Boolean, a_bol_active)
			m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

			Try
				If Not p_trn Is Nothing Then
					v_int_resultado = m_db.ExecuteNonQuery(v_cmm_comando, p_trn)
				Else
					v_int_resultado = m_db.ExecuteNonQuery(v_cmm_comando)
				End If

			Catch ex As Exception
				v_str_resultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
			End Try
			Return v_str_resultado

		End Function

		''' <summary>
		''' Shared variant that takes the id and flag as strings. CInt runs before the Try, so a
		''' non-numeric id throws to the caller instead of being returned as text. The flag is False
		''' only for exactly "0"; any other string, including "" or "false", activates the row.
		''' </summary>
		Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
			Dim v_db_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
			Dim v_cmm_comando As DbCommand = v_db_base.GetSqlStringCommand("act_doc_estadoTipoDocumento_subtipoDocumento")
			Dim v_int_resultado As Integer
			Dim v_str_resultado As String = ""

			v_cmm_comando.CommandType = CommandType.StoredProcedure
			v_db_base.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, CInt(p_int_id))
			v_db_base.AddInParameter(v_cmm_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
			v_db_base.AddInParameter(v_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

			Try
				If Not p_trn Is Nothing Then
					v_int_resultado = v_db_base.ExecuteNonQuery(v_cmm_comando, p_trn)
				Else
					v_int_resultado = v_db_base.ExecuteNonQuery(v_cmm_comando)
				End If
			Catch ex As Exception
				v_str_resultado = " - f_strActivarXID : " + ex.Message
			End Try
			Return v_str_resultado

		End Function

		Public Shared Function f_dttdoc_estadoTipoDocumento_subtipoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
			Dim v_dtss_doc_estadoTipoDocumento_subtipoDocumentos As New DataSet
			Dim v_cmm_comando As DbCommand
			Dim v_db_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
			If p_str_eid = "" Then
                v_cmm_comando = v_db_base.GetSqlStringCommand("sel_doc_estadoTipoDocumento_subtipoDocumentos")
            Else
                v_cmm_comando = v_db_base.GetSqlStringCommand("sel_doc_estadoTipoDocumento_subtipoDocumentos_m")
				v_db_base.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
			End If
			v_cmm_comando.CommandType = CommandType.StoredProcedure
			If p_str_filtro <> "" Then
				v_db_base.AddInParameter(v_cmm_comando, "@p_filtro", DbType.String, p_str_filtro)
			End If
			If p_str_orden <> "" Then
				v_db_base.AddInParameter(v_cmm_comando, "@p_orden", DbType.String, p_str_orden)
			End If
			If p_str_campos <> "" Then
				v_db_base.AddInParameter(v_cmm_comando, "@p_campos", DbType.String, p_str_campos)
			End If
			Try
				v_dtss_doc_estadoTipoDocumento_subtipoDocumentos = v_db_base.ExecuteDataSet(v_cmm_comando)
				v_dtss_doc_estadoTipoDocumento_subtipoDocumentos.Tables(0).TableName = "doc_estadoTipoDocumento_subtipoDocumento"
				Return v_dtss_doc_estadoTipoDocumento_subtipoDocumentos.Tables(0)
			Catch ex As Exception
                Throw New Exception("f_dttdoc_estadoTipoDocumento_subtipoDocumentos : " + ex.Message)
			End Try
		End Function

		''' <summary>
		''' Lists rows without filters; a non-empty eid selects the _m procedure, in the same way as
		''' the selection method above.
		''' </summary>
		Public Shared Function f_dttListadoc_estadoTipoDocumento_subtipoDocumentos(ByVal p_str_eid As String) As DataTable
			Dim v_dtss_doc_estadoTipoDocumento_subtipoDocumentos As New DataSet
			Dim v_cmm_comando As DbCommand
			Dim v_db_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
			If p_str_eid = "" Then
                v_cmm_comando = v_db_base.GetSqlStringCommand("lis_doc_estadoTipoDocumento_subtipoDocumentos")
            Else
                v_cmm_comando = v_db_base.GetSqlStringCommand("lis_doc_estadoTipoDocumento_subtipoDocumentos_m")
				v_db_base.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
			End If
			v_cmm_comando.CommandType = CommandType.StoredProcedure
			Try
				v_dtss_doc_estadoTipoDocumento_subtipoDocumentos = v_db_base.ExecuteDataSet(v_cmm_comando)
				v_dtss_doc_estadoTipoDocumento_subtipoDocumentos.Tables(0).TableName = "doc_estadoTipoDocumento_subtipoDocumento"
				Return v_dtss_doc_estadoTipoDocumento_subtipoDocumentos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_estadoTipoDocumento_subtipoDocumentos : " + ex.Message)
			End Try
		End Function

		''' <summary>
		''' Fills the three display-name fields for row a_int_id. They are assigned only when the
		''' procedure returns exactly one table with exactly one row, and are otherwise left
		''' unchanged.
		''' </summary>
		Public Sub f_str_enlazarAuxiliares()
			Dim v_dtss_doc_estadoTipoDocumento_subtipoDocumento As New DataSet
			Dim v_cmm_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_estadoTipoDocumento_subtipoDocumento_aux")
			v_cmm_comando.CommandType = CommandType.StoredProcedure
			Me.m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, a_int_id)

			Try
				v_dtss_doc_estadoTipoDocumento_subtipoDocumento = Me.m_db.ExecuteDataSet(v_cmm_comando)

				If v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables.Count = 1 Then
					If v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(0).Rows.Count = 1 Then
						a_str_estadoTipoDocumento_aux = v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(0).Rows(0).Item("estadoTipoDocumento")
						a_str_subtipoDocumento_aux = v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(0).Rows(0).Item("subtipoDocumento")
						a_str_estadoTipoDocumento_destino_aux = v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(0).Rows(0).Item("estadoTipoDocumento_destino")
					End If
				End If

			Catch ex As Exception
				Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
			End Try

		End Sub

		''' <summary>
		''' Calls the same ins_..._aux procedure with the same seven parameters as
		''' f_strInsertar_doc_estadoTipoDocumento_subtipoDocumento_aux. Returns the v_count value
		''' from the first row of the last result table as a string, or the exception message, so
		''' callers tell the two outcomes apart only by content.
		''' </summary>
		Public Function f_strActualizar_doc_estadoTipoDocumento_subtipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo As String) As String
			Dim v_dtss_doc_estadoTipoDocumento_subtipoDocumento As New DataSet
			Dim v_str_resultado As String = ""
			Dim v_cmm_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_subtipoDocumento_aux")
			v_cmm_comando.CommandType = CommandType.StoredProcedure

			m_db.AddInParameter(v_cmm_comando, "@p_uid", DbType.String, p_str_uid)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo)

			Try
				v_dtss_doc_estadoTipoDocumento_subtipoDocumento = m_db.ExecuteDataSet(v_cmm_comando)

				' When the last table has no rows, Rows(0) throws and the catch returns that
				' exception's message instead of a count.
				v_str_resultado = v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables.Count - 1).Rows(0).Item("v_count")
				v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Dispose()
			Catch ex As Exception
				v_str_resultado = ex.Message
			End Try
			Return v_str_resultado

		End Function

		''' <summary>
		''' Reads v_count from the first row of the last result table; when that table is empty, the
		''' exception message is returned instead.
		''' </summary>
		Public Function f_strInsertar_doc_estadoTipoDocumento_subtipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo As String) As String
			Dim v_dtss_doc_estadoTipoDocumento_subtipoDocumento As New DataSet
			Dim v_str_resultado As String = ""
			Dim v_cmm_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_subtipoDocumento_aux")
			v_cmm_comando.CommandType = CommandType.StoredProcedure

			m_db.AddInParameter(v_cmm_comando, "@p_uid", DbType.String, p_str_uid)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento)
			m_db.AddInParameter(v_cmm_comando, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo)

			Try
				v_dtss_doc_estadoTipoDocumento_subtipoDocumento = m_db.ExecuteDataSet(v_cmm_comando)

				v_str_resultado = v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables(v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Tables.Count - 1).Rows(0).Item("v_count")
				v_dtss_doc_estadoTipoDocumento_subtipoDocumento.Dispose()
			Catch ex As Exception
				v_str_resultado = ex.Message
			End Try
			Return v_str_resultado

		End Function

		''' <summary>
		''' For one state, leaves exactly the listed subtypes active. For example, existing rows for
		''' subtypes 1 (id 10) and 2 (id 11) with the array {2,3} deactivate ids 10 and 11,
		''' reactivate 11 and insert a row for subtype 3. Errors accumulate and cause a rollback
		''' instead of being thrown.
		''' </summary>
		Public Function f_str_actualizarXestadoTipoDocumento(ByVal subtipoDocumento() As Integer, ByVal p_int_idestadoTipoDocumento As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim v_cnx As DbConnection
            Dim v_trn As DbTransaction
            Dim v_str_resultado As String = ""
            v_cnx = m_db.CreateConnection
            Using v_cnx
                v_cnx.Open()
                v_trn = v_cnx.BeginTransaction()
                Try
                    ' The selection runs on its own connection, outside v_trn, before any write,
                    ' and the filter text uses bracketed column names.
                    Dim v_dtt_doc_estadoTipoDocumento_subtipoDocumentos As DataTable = f_dttdoc_estadoTipoDocumento_subtipoDocumentos("[id_estadoTipoDocumento]=" & p_int_idestadoTipoDocumento, "", "id,[id_subtipoDocumento],active", p_str_eid)
                    a_bol_active = False
                    For Each dtr As DataRow In v_dtt_doc_estadoTipoDocumento_subtipoDocumentos.Rows
                        Me.a_int_id = dtr("id")
                        v_str_resultado = v_str_resultado & f_strActivar(v_trn)
                    Next
                    For Each v_int_subtipoDocumento As Integer In subtipoDocumento
                        ' a_bol_active also serves as a found flag: it is reset for each subtype,
                        ' set by a match, and tested after the inner loop to decide whether to
                        ' insert.
                        a_bol_active = False
                        For Each dtr As DataRow In v_dtt_doc_estadoTipoDocumento_subtipoDocumentos.Rows
                            ' Matching runs against the in-memory snapshot, so a subtype that
                            ' appears twice in the array and is absent from the table is inserted
                            ' twice.
                            If v_int_subtipoDocumento = dtr("id_subtipoDocumento") Then
                                a_bol_active = True
                                Me.a_int_id = dtr("id")
                                v_str_resultado = v_str_resultado & f_strActivar(v_trn)
                                Exit For
                            End If
                        Next
                        If Not a_bol_active Then
                            ' The destination state, name, final procedure and time sent by the
                            ' insert are left over from earlier use of the instance.
                            Me.a_int_id_estadoTipoDocumento = p_int_idestadoTipoDocumento
                            Me.a_int_id_subtipoDocumento = v_int_subtipoDocumento
                            v_str_resultado = v_str_resultado & f_strInsertar(p_str_uid, p_str_eid, v_trn)
                        End If
                    Next
                    ' Any accumulated message rolls back the whole batch; only a fully clean pass
                    ' commits.
                    If v_str_resultado <> "" Then
                        v_trn.Rollback()
                    Else
                        v_trn.Commit()
                    End If
                Catch ex As Exception
                    Try
                        v_trn.Rollback()
                        ' The exception text is appended to the messages already gathered, unlike
                        ' f_str_guardarAsignacion, which returns only the exception text.
                        v_str_resultado = v_str_resultado & ex.Message
                    Catch exRollback As Exception
                        v_str_resultado = v_str_resultado & "Rollback Exception Type: " & exRollback.GetType().ToString()
                        v_str_resultado = v_str_resultado & " - Message: " & exRollback.Message
                    End Try
                Finally
                    v_cnx.Close()
                End Try
            End Using
            Return v_str_resultado
        End Function

		''' <summary>
		''' Mirror of f_str_actualizarXestadoTipoDocumento with the subtype fixed and the states
		''' varying: it deactivates all rows for the subtype, reactivates the first row for each
		''' listed state and inserts the rest, with the destination state left as the instance holds
		''' it.
		''' </summary>
		Public Function f_str_actualizarXsubtipoDocumento(ByVal estadoTipoDocumento() As Integer, ByVal p_int_idsubtipoDocumento As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim v_cnx As DbConnection
            Dim v_trn As DbTransaction
            Dim v_str_resultado As String = ""
            v_cnx = m_db.CreateConnection
            Using v_cnx
                v_cnx.Open()
                v_trn = v_cnx.BeginTransaction()
                Try
                    Dim v_dtt_doc_estadoTipoDocumento_subtipoDocumentos As DataTable = f_dttdoc_estadoTipoDocumento_subtipoDocumentos("[id_subtipoDocumento]=" & p_int_idsubtipoDocumento, "", "id,[id_estadoTipoDocumento],active", p_str_eid)
                    a_bol_active = False
                    For Each dtr As DataRow In v_dtt_doc_estadoTipoDocumento_subtipoDocumentos.Rows
                        Me.a_int_id = dtr("id")
                        v_str_resultado = v_str_resultado & f_strActivar(v_trn)
                    Next
                    For Each v_int_estadoTipoDocumento As Integer In estadoTipoDocumento
                        a_bol_active = False
                        For Each dtr As DataRow In v_dtt_doc_estadoTipoDocumento_subtipoDocumentos.Rows
                            ' A listed state can match an existing row regardless of its
                            ' destination state, because the snapshot holds only id, state and
                            ' active.
                            If v_int_estadoTipoDocumento = dtr("id_estadoTipoDocumento") Then
                                a_bol_active = True
                                Me.a_int_id = dtr("id")
                                v_str_resultado = v_str_resultado & f_strActivar(v_trn)
                                Exit For
                            End If
                        Next
                        If Not a_bol_active Then
                            Me.a_int_id_subtipoDocumento = p_int_idsubtipoDocumento
                            Me.a_int_id_estadoTipoDocumento = v_int_estadoTipoDocumento
                            v_str_resultado = v_str_resultado & f_strInsertar(p_str_uid, p_str_eid, v_trn)
                        End If
                    Next
                    ' Rolls back when any activation or insert returned text, and commits
                    ' otherwise.
                    If v_str_resultado <> "" Then
                        v_trn.Rollback()
                    Else
                        v_trn.Commit()
                    End If
                Catch ex As Exception
                    Try
                        v_trn.Rollback()
                        ' The exception text is appended to the messages gathered so far, after
                        ' the rollback.
                        v_str_resultado = v_str_resultado & ex.Message
                    Catch exRollback As Exception
                        v_str_resultado = v_str_resultado & "Rollback Exception Type: " & exRollback.GetType().ToString()
                        v_str_resultado = v_str_resultado & " - Message: " & exRollback.Message
                    End Try
                Finally
                    v_cnx.Close()
                End Try
            End Using
            Return v_str_resultado
        End Function

	End Class

End Namespace
