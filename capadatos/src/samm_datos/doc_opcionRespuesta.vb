' Loads, inserts and updates a single answer-option row, and switches its active flag, all through
' stored procedures; shared queries return lists as DataTables. A caller builds an instance either
' empty, for insertion, or by id, which reads the row and copies each non-null column into both
' the public a_ field and its private m_ twin. The caller then edits the a_ fields and calls
' f_strInsertar or f_strActualizar, and these refresh the m_ snapshot only when the command
' succeeds. Every constructor, instance method and shared method gets its Database from conexion,
' and the instance methods recreate m_db when it is Nothing. The write methods return an empty
' string on success and a message on failure, while the read methods throw wrapped exceptions.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Data-access object for one answer option. Public a_ fields are the editable values, and the
    ''' private m_ fields snapshot what was last loaded or saved.
    ''' </summary>
    <System.SerializableAttribute()> Public Class doc_opcionRespuesta

        ''' <summary>
        ''' Row key. It stays 0 until the loading constructor or f_strInsertar sets it, and update,
        ''' activate and both lookup methods send it as their id parameter.
        ''' </summary>
        Public a_int_id As Integer = 0

        ''' <summary>
        ''' Sent unconditionally by f_strActivar and only when changed by f_strActualizar;
        ''' f_strInsertar does not send it, so a new row gets whatever the stored procedure assigns.
        ''' </summary>
        Public a_bol_active As Boolean = True

        Public a_str_opcionRespuesta As String = ""

        Public a_str_opcionRespuesta_codigo As String = ""

        Public a_int_orden As Integer = 0

        ''' <summary>
        ''' A separate column from a_bol_active. f_strInsertar sends it, and f_strActualizar sends
        ''' it when changed, but neither activation method touches it.
        ''' </summary>
        Public a_bol_activa As Boolean = True

        ''' <summary>
        ''' The default of 1 matches m_int_valor, so an object that was never loaded does not count
        ''' this field as changed in f_strActualizar.
        ''' </summary>
        Public a_int_valor As Integer = 1

        Public a_int_id_pregunta As Integer = 0

        ''' <summary>
        ''' Only f_str_enlazarAuxiliares fills this field; no method here writes it back, and
        ''' f_strActualizar does not compare it.
        ''' </summary>
        Public a_str_pregunta_aux As String = ""

        ''' <summary>
        ''' The m_ fields hold the values as last loaded from or saved to the database. f_strActualizar compares each
        ''' a_ field against its m_ twin to decide which parameters to send.
        ''' </summary>
        Private m_int_id As Integer = 0

        Private m_bol_active As Boolean = True

        Private m_str_opcionRespuesta As String = ""

        Private m_str_opcionRespuesta_codigo As String = ""

        Private m_int_orden As Integer = 0

        Private m_bol_activa As Boolean = True

        Private m_int_valor As Integer = 1

        Private m_int_id_pregunta As Integer = 0

        Private m_str_pregunta_aux As String = ""

        ''' <summary>
        ''' Set from the loaded row or by f_strInsertar, and exposed read-only through f_str_getUid.
        ''' f_strInsertar assigns it before executing, so it keeps the passed value even when the
        ''' insert fails.
        ''' </summary>
        Private m_str_uid As String = ""

        ''' <summary>
        ''' Follows the same rules as m_str_uid and is read through f_str_getEid.
        ''' </summary>
        Private m_str_eid As String = ""

        ''' <summary>
        ''' Supplied by both constructors and never changed afterwards. It is sent as the modifying
        ''' user on update and activate, and as both the creating and the modifying user on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        Function f_str_getUid() As String
            f_str_getUid = m_str_uid
        End Function

        Function f_str_getEid() As String
            f_str_getEid = m_str_eid
        End Function

        Function f_int_getIdUsuarioModifico() As Integer
            f_int_getIdUsuarioModifico = m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' The database object is not serialized, so after deserialization m_db is Nothing. The
        ''' instance methods recreate it when it is Nothing.
        ''' </summary>
        <NonSerialized()>
        Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

        ''' <summary>
        ''' Builds an object without reading the database, so every field keeps its default; this is
        ''' the starting point for f_strInsertar.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads the row with the given id. If the procedure returns no row, no exception is raised
        ''' and every field keeps its default, including a_int_id = 0, so the caller must check
        ''' a_int_id to detect a missing record.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            Dim dtr_doc_opcionRespuesta As SqlClient.SqlDataReader = Nothing
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            Dim cmd_doc_opcionRespuesta As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_opcionRespuesta")
            cmd_doc_opcionRespuesta.CommandType = CommandType.StoredProcedure

            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            ' The user id is stored before the query runs, so it is kept even if loading fails and
            ' the exception propagates.
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id", DbType.Int32, p_id)
            Try
                dtr_doc_opcionRespuesta = m_db.ExecuteReader(cmd_doc_opcionRespuesta)

                ' Only the first row is read. Each column is checked for DBNull separately, so a
                ' null column leaves both its a_ field and its m_ twin at their declared defaults.
                If (dtr_doc_opcionRespuesta.Read()) Then
                    If dtr_doc_opcionRespuesta("id").GetType().ToString() <> "System.DBNull" Then
                        ' Option Strict Off lets the Object returned by the reader convert
                        ' implicitly to Integer, Boolean or String. A column whose type cannot
                        ' convert throws here and reaches the Catch below.
                        Me.a_int_id = dtr_doc_opcionRespuesta("id")
                        m_int_id = Me.a_int_id
                    End If
                    If dtr_doc_opcionRespuesta("uid").GetType().ToString() <> "System.DBNull" Then
                        m_str_uid = dtr_doc_opcionRespuesta("uid")
                    End If
                    If dtr_doc_opcionRespuesta("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = dtr_doc_opcionRespuesta("eid")
                    End If
                    If dtr_doc_opcionRespuesta("active").GetType().ToString() <> "System.DBNull" Then
                        Me.a_bol_active = dtr_doc_opcionRespuesta("active")
                        m_bol_active = Me.a_bol_active
                    End If
                    If dtr_doc_opcionRespuesta("opcionRespuesta").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_opcionRespuesta = dtr_doc_opcionRespuesta("opcionRespuesta")
                        m_str_opcionRespuesta = Me.a_str_opcionRespuesta
                    End If
                    If dtr_doc_opcionRespuesta("opcionRespuesta_codigo").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_opcionRespuesta_codigo = dtr_doc_opcionRespuesta("opcionRespuesta_codigo")
                        m_str_opcionRespuesta_codigo = Me.a_str_opcionRespuesta_codigo
                    End If
                    If dtr_doc_opcionRespuesta("orden").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_orden = dtr_doc_opcionRespuesta("orden")
                        m_int_orden = Me.a_int_orden
                    End If
                    If dtr_doc_opcionRespuesta("activa").GetType().ToString() <> "System.DBNull" Then
                        Me.a_bol_activa = dtr_doc_opcionRespuesta("activa")
                        m_bol_activa = Me.a_bol_activa
                    End If
                    If dtr_doc_opcionRespuesta("valor").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_valor = dtr_doc_opcionRespuesta("valor")
                        m_int_valor = Me.a_int_valor
                    End If
                    If dtr_doc_opcionRespuesta("id_pregunta").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id_pregunta = dtr_doc_opcionRespuesta("id_pregunta")
                        m_int_id_pregunta = Me.a_int_id_pregunta
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before rethrowing; the IsClosed guard in Finally then skips
                ' a second Close.
                If (Not dtr_doc_opcionRespuesta Is Nothing AndAlso Not dtr_doc_opcionRespuesta.IsClosed) Then
                    dtr_doc_opcionRespuesta.Close()
                End If
                ' Only the original message text is carried into the new exception, prefixed with
                ' the class name.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If (Not dtr_doc_opcionRespuesta Is Nothing AndAlso Not dtr_doc_opcionRespuesta.IsClosed) Then
                    dtr_doc_opcionRespuesta.Close()
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""

            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim cmd_doc_opcionRespuesta As Common.DbCommand = m_db.GetSqlStringCommand("upd_doc_opcionRespuesta")
            cmd_doc_opcionRespuesta.CommandType = CommandType.StoredProcedure
            ' The id and the user id are always sent, even when no field has changed.
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id", DbType.Int32, a_int_id)

            ' Only fields whose public value differs from the snapshot taken at load or last save are
            ' sent, so after loading, a caller edits only the a_ fields. Unsent parameters are left to the
            ' stored procedure.
            If (Me.a_bol_active <> m_bol_active) Then
                m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            If (Me.a_str_opcionRespuesta <> m_str_opcionRespuesta) Then
                m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta", DbType.String, Me.a_str_opcionRespuesta)
            End If
            If (Me.a_str_opcionRespuesta_codigo <> m_str_opcionRespuesta_codigo) Then
                m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta_codigo", DbType.String, Me.a_str_opcionRespuesta_codigo)
            End If
            If (Me.a_int_orden <> m_int_orden) Then
                m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_orden", DbType.Int32, Me.a_int_orden)
            End If
            If (Me.a_bol_activa <> m_bol_activa) Then
                m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_activa", DbType.Boolean, Me.a_bol_activa)
            End If
            If (Me.a_int_valor <> m_int_valor) Then
                m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_valor", DbType.Int32, Me.a_int_valor)
            End If
            If (Me.a_int_id_pregunta <> m_int_id_pregunta) Then
                m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id_pregunta", DbType.Int32, Me.a_int_id_pregunta)
            End If
            ' The user id is added after the conditional fields; the procedure receives parameters
            ' by name, so this order does not matter.
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' With a transaction, the command joins it and the caller owns the commit or
                ' rollback; without one, the command runs on its own connection.
                If (Not p_trn Is Nothing) Then
                    v_int_resultado = m_db.ExecuteNonQuery(cmd_doc_opcionRespuesta, p_trn)
                Else
                    v_int_resultado = m_db.ExecuteNonQuery(cmd_doc_opcionRespuesta)
                End If
                ' The snapshot is refreshed only after ExecuteNonQuery returns, so a failed call
                ' leaves the m_ fields as they were and a retry sends the same parameters again.
                m_bol_active = Me.a_bol_active
                m_str_opcionRespuesta = Me.a_str_opcionRespuesta
                m_str_opcionRespuesta_codigo = Me.a_str_opcionRespuesta_codigo
                m_int_orden = Me.a_int_orden
                m_bol_activa = Me.a_bol_activa
                m_int_valor = Me.a_int_valor
                m_int_id_pregunta = Me.a_int_id_pregunta
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Inserts a new row with every editable field except a_bol_active, then reads the
        ''' generated id from the first row returned. Returns "" on success, "No se insertó el
        ''' registro" when the procedure returns no row, or the exception message.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim v_dtr_resultado As SqlClient.SqlDataReader = Nothing
            Dim cmd_doc_opcionRespuesta As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_opcionRespuesta")
            Dim v_str_resultado As String = ""

            ' The uid and eid are stored on the object before the command is built, so they stay
            ' set whatever the outcome.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            cmd_doc_opcionRespuesta.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta", DbType.String, Me.a_str_opcionRespuesta)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta_codigo", DbType.String, Me.a_str_opcionRespuesta_codigo)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_orden", DbType.Int32, Me.a_int_orden)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_activa", DbType.Boolean, Me.a_bol_activa)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_valor", DbType.Int32, Me.a_int_valor)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id_pregunta", DbType.Int32, Me.a_int_id_pregunta)
            ' The same user id fills both the creating and the modifying user.
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If (Not p_trn Is Nothing) Then
                    v_dtr_resultado = m_db.ExecuteReader(cmd_doc_opcionRespuesta, p_trn)
                Else
                    v_dtr_resultado = m_db.ExecuteReader(cmd_doc_opcionRespuesta)
                End If
                ' The snapshot is updated only when a row comes back. m_bol_active is not
                ' refreshed here, so a_bol_active and m_bol_active keep their initial values.
                If v_dtr_resultado.Read() Then
                    ' The returned "id" column is converted implicitly to Integer; a missing or
                    ' null value throws, and the Catch turns it into the returned message.
                    Me.a_int_id = v_dtr_resultado("id")
                    m_int_id = Me.a_int_id
                    m_str_opcionRespuesta = Me.a_str_opcionRespuesta
                    m_str_opcionRespuesta_codigo = Me.a_str_opcionRespuesta_codigo
                    m_int_orden = Me.a_int_orden
                    m_bol_activa = Me.a_bol_activa
                    m_int_valor = Me.a_int_valor
                    m_int_id_pregunta = Me.a_int_id_pregunta
                Else
                    v_str_resultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                v_str_resultado = ex.Message
            Finally
                If (Not v_dtr_resultado Is Nothing AndAlso Not v_dtr_resultado.IsClosed) Then
                    v_dtr_resultado.Close()
                End If
            End Try

            Return v_str_resultado
        End Function

        Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""

            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim cmd_doc_opcionRespuesta As Common.DbCommand = m_db.GetSqlStringCommand("act_doc_opcionRespuesta")
            cmd_doc_opcionRespuesta.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    v_int_resultado = m_db.ExecuteNonQuery(cmd_doc_opcionRespuesta, p_trn)
                Else
                    v_int_resultado = m_db.ExecuteNonQuery(cmd_doc_opcionRespuesta)
                End If
            Catch ex As Exception
                v_str_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Shared form of f_strActivar that takes its inputs as strings and creates its own
        ''' Database. It returns "" or a prefixed error message; conversion errors raised before the
        ''' Try are thrown, not returned.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String,
                                               ByVal p_bol_active As String,
                                               ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""
            Dim l_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim cmd_doc_opcionRespuesta As Common.DbCommand = l_db.GetSqlStringCommand("act_doc_opcionRespuesta")
            cmd_doc_opcionRespuesta.CommandType = CommandType.StoredProcedure
            ' CInt throws on a non-numeric id. This happens before the Try, so the exception
            ' reaches the caller instead of being returned as a string.
            l_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" gives False; any other value, including "" or "false",
            ' gives True.
            l_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_active", DbType.Boolean,
                                IIf(p_bol_active = "0", False, True))
            l_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    v_int_resultado = l_db.ExecuteNonQuery(cmd_doc_opcionRespuesta, p_trn)
                Else
                    v_int_resultado = l_db.ExecuteNonQuery(cmd_doc_opcionRespuesta)
                End If

            Catch ex As Exception
                v_str_resultado = " - f_strActivarXID : " + ex.Message
            End Try
            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Each empty filter, order or field-list argument is left off the command, so the stored
        ''' procedure's own default applies. For example, ("", "", "", "") calls
        ''' sel_doc_opcionRespuestas with no parameters.
        ''' </summary>
        Public Shared Function f_dttdoc_opcionRespuestas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, p_str_eid As String) As DataTable
            Dim l_dts_doc_opcionRespuestas As New DataSet
            Dim cmd_doc_opcionRespuestas As DbCommand
            Dim l_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' A non-empty eid switches to the _m procedure and passes the eid; an empty eid uses
            ' the plain procedure with no eid parameter.
            If (p_str_eid = "") Then
                cmd_doc_opcionRespuestas = l_db.GetSqlStringCommand("sel_doc_opcionRespuestas")
            Else
                cmd_doc_opcionRespuestas = l_db.GetSqlStringCommand("sel_doc_opcionRespuestas_m")
                l_db.AddInParameter(cmd_doc_opcionRespuestas, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd_doc_opcionRespuestas.CommandType = CommandType.StoredProcedure
            If (p_str_filtro <> "") Then
                l_db.AddInParameter(cmd_doc_opcionRespuestas, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If (p_str_orden <> "") Then
                l_db.AddInParameter(cmd_doc_opcionRespuestas, "@p_orden", DbType.String, p_str_orden)
            End If
            If (p_str_campos <> "") Then
                l_db.AddInParameter(cmd_doc_opcionRespuestas, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                l_dts_doc_opcionRespuestas = l_db.ExecuteDataSet(cmd_doc_opcionRespuestas)
                ' The first result table is renamed so that callers get the same table name from
                ' every list method here; any other result tables are ignored.
                l_dts_doc_opcionRespuestas.Tables(0).TableName = "doc_opcionRespuesta"
                Return l_dts_doc_opcionRespuestas.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttdoc_opcionRespuestas : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the list with no filter, order or field arguments, using the same eid rule and
        ''' table name as f_dttdoc_opcionRespuestas.
        ''' </summary>
        Public Shared Function f_dttListadoc_opcionRespuestas(ByVal p_str_eid As String) As DataTable
            Dim l_dts_doc_opcionRespuestas As New DataSet
            Dim cmd_doc_opcionRespuestas As DbCommand
            Dim l_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            If (p_str_eid = "") Then
                cmd_doc_opcionRespuestas = l_db.GetSqlStringCommand("lis_doc_opcionRespuestas")
            Else
                cmd_doc_opcionRespuestas = l_db.GetSqlStringCommand("lis_doc_opcionRespuestas_m")
                l_db.AddInParameter(cmd_doc_opcionRespuestas, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd_doc_opcionRespuestas.CommandType = CommandType.StoredProcedure
            Try
                l_dts_doc_opcionRespuestas = l_db.ExecuteDataSet(cmd_doc_opcionRespuestas)
                l_dts_doc_opcionRespuestas.Tables(0).TableName = "doc_opcionRespuesta"
                Return l_dts_doc_opcionRespuestas.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_opcionRespuestas : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Fills a_str_pregunta_aux for the current a_int_id, so a_int_id must already be set by
        ''' loading or inserting. Errors are thrown, not returned.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim l_dts_doc_opcionRespuesta As New DataSet

            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim cmd_doc_opcionRespuesta As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_opcionRespuesta_aux")
            cmd_doc_opcionRespuesta.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_id", DbType.Int32, Me.a_int_id)
            Try
                l_dts_doc_opcionRespuesta = m_db.ExecuteDataSet(cmd_doc_opcionRespuesta)
                ' The value is copied only when there is exactly one table with exactly one row.
                ' Zero or several rows leave a_str_pregunta_aux unchanged, and a null "pregunta"
                ' value throws during the implicit String conversion.
                If l_dts_doc_opcionRespuesta.Tables.Count = 1 Then
                    If l_dts_doc_opcionRespuesta.Tables(0).Rows.Count = 1 Then
                        Me.a_str_pregunta_aux = l_dts_doc_opcionRespuesta.Tables(0).Rows(0)("pregunta")
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the related rows for this option's a_int_id, using the same eid rule as the
        ''' shared list methods. The result table is renamed "doc_opcionRespuesta" even though the
        ''' procedure differs.
        ''' </summary>
        Public Function f_dtt_documento_opcionRespuestas(ByVal p_str_eid As String) As DataTable
            Dim l_dts_documento_opcionRespuestasXopcionRespuesta As New DataSet

            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim cmd_documento_opcionRespuestasXopcionRespuesta As DbCommand
            If (p_str_eid = "") Then
                cmd_documento_opcionRespuestasXopcionRespuesta = m_db.GetSqlStringCommand("sel_doc_documento_opcionRespuestasXopcionRespuesta")
            Else
                cmd_documento_opcionRespuestasXopcionRespuesta = m_db.GetSqlStringCommand("sel_doc_documento_opcionRespuestasXopcionRespuesta_m")
                m_db.AddInParameter(cmd_documento_opcionRespuestasXopcionRespuesta, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd_documento_opcionRespuestasXopcionRespuesta.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_documento_opcionRespuestasXopcionRespuesta, "@p_id_opcionRespuesta", DbType.Int32, Me.a_int_id)
            Try
                l_dts_documento_opcionRespuestasXopcionRespuesta = m_db.ExecuteDataSet(cmd_documento_opcionRespuestasXopcionRespuesta)
                l_dts_documento_opcionRespuestasXopcionRespuesta.Tables(0).TableName = "doc_opcionRespuesta"
                Return l_dts_documento_opcionRespuestasXopcionRespuesta.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttdocumento_opcionRespuesta : " + ex.Message)
            End Try
        End Function

#Region "Auxiliares"

        ''' <summary>
        ''' Takes its values from the arguments rather than from the object's fields, and leaves the
        ''' object's fields unchanged. Returns the "v_count" value as a string, or the exception
        ''' message, so the caller has to tell a count from an error by its content.
        ''' </summary>
        Public Function f_strActualizar_doc_opcionRespuesta_aux(ByVal p_str_uid As String, ByVal p_str_opcionRespuesta As String, ByVal p_str_opcionRespuesta_codigo As String, ByVal p_str_opcionRespuesta_pregunta_pregunta As String, ByVal p_str_opcionRespuesta_pregunta_pregunta_codigo As String) As String
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim dts_doc_opcionRespuesta As New DataSet
            Dim l_str_result As String = ""

            Dim cmd_doc_opcionRespuesta As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_opcionRespuesta_aux")
            cmd_doc_opcionRespuesta.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta", DbType.String, p_str_opcionRespuesta)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta_codigo", DbType.String, p_str_opcionRespuesta_codigo)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta_pregunta_pregunta", DbType.String, p_str_opcionRespuesta_pregunta_pregunta)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta_pregunta_pregunta_codigo", DbType.String, p_str_opcionRespuesta_pregunta_pregunta_codigo)
            Try
                dts_doc_opcionRespuesta = m_db.ExecuteDataSet(cmd_doc_opcionRespuesta)
                ' Reads the first row of the last result set. If that table is empty, Rows(0)
                ' throws and the message is returned instead, and the DataSet is then not
                ' disposed.
                l_str_result = dts_doc_opcionRespuesta.Tables(dts_doc_opcionRespuesta.Tables.Count() - 1).Rows(0)("v_count")
                dts_doc_opcionRespuesta.Dispose()
            Catch ex As Exception
                l_str_result = ex.Message
            End Try

            Return l_str_result
        End Function

        ''' <summary>
        ''' Builds the same command as f_strActualizar_doc_opcionRespuesta_aux with the same
        ''' parameters, and reads its result the same way: "v_count" from the first row of the last
        ''' table, or the exception message.
        ''' </summary>
        Public Function f_strInsertar_doc_opcionRespuesta_aux(ByVal p_str_uid As String, ByVal p_str_opcionRespuesta As String, ByVal p_str_opcionRespuesta_codigo As String, ByVal p_str_opcionRespuesta_pregunta_pregunta As String, ByVal p_str_opcionRespuesta_pregunta_pregunta_codigo As String) As String
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim dts_doc_opcionRespuesta As New DataSet
            Dim l_str_result As String = ""

            Dim cmd_doc_opcionRespuesta As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_opcionRespuesta_aux")
            cmd_doc_opcionRespuesta.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta", DbType.String, p_str_opcionRespuesta)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta_codigo", DbType.String, p_str_opcionRespuesta_codigo)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta_pregunta_pregunta", DbType.String, p_str_opcionRespuesta_pregunta_pregunta)
            m_db.AddInParameter(cmd_doc_opcionRespuesta, "@p_opcionRespuesta_pregunta_pregunta_codigo", DbType.String, p_str_opcionRespuesta_pregunta_pregunta_codigo)
            Try
                dts_doc_opcionRespuesta = m_db.ExecuteDataSet(cmd_doc_opcionRespuesta)
                l_str_result = dts_doc_opcionRespuesta.Tables(dts_doc_opcionRespuesta.Tables.Count() - 1).Rows(0)("v_count")
                dts_doc_opcionRespuesta.Dispose()
            Catch ex As Exception
                l_str_result = ex.Message
            End Try

            Return l_str_result
        End Function

#End Region

    End Class
End Namespace
