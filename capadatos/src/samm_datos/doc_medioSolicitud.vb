' Reads and writes rows of the medioSolicitud table through stored procedures called with the
' Enterprise Library Database object, one instance per row. Callers edit the public a_ fields. The
' constructor loads a row into both them and the private m_ copies, and f_strActualizar compares
' the two so it sends only changed columns. f_strInsertar fills a_int_id from the new row, and
' f_strActivar, f_str_enlazarAuxiliares and f_dtt_documento_solicitudes then use it as the key.
' Instance writes return an empty string on success and the error text on failure, while the
' loading constructor and the listing methods throw wrapped exceptions instead.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports capadatos

Namespace capadatos.samm_datos

    <Serializable()>
    Public Class doc_medioSolicitud

        ''' <summary>
        ''' Editable values sent to the database. a_int_id is the row key for every per-row
        ''' procedure and stays 0 until a load or an insert sets it.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_medioSolicitud As String = ""
        Public a_str_medioSolicitud_codigo As String = ""


        'encapsulamiento
        Private m_int_id As Integer = 0
        ''' <summary>
        ''' Last loaded or saved values, which f_strActualizar compares against the a_ fields. Only
        ''' the constructor and a successful update assign these three.
        ''' </summary>
        Private m_bol_active As Boolean = True
        Private m_str_medioSolicitud As String = ""
        Private m_str_medioSolicitud_codigo As String = ""
        ''' <summary>
        ''' uid and eid have no public copy. They come from the loaded row or from the arguments of
        ''' f_strInsertar and are read back through the getters.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Sent as the modifying user on every update and activation, and as both the creating and
        ''' the modifying user on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' After deserialization this is Nothing. f_strInsertar and f_strActualizar recreate
        ''' it before use.
        ''' </summary>
        <NonSerialized()> Private m_db As Database

        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function
        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        '-----------------------------------------------------------------------
        ' CONSTRUCTOR
        '-----------------------------------------------------------------------
        Sub New(ByVal p_int_idUsuarioModifico As Integer)


            ' This constructor only prepares the connection and the user, and all fields keep
            ' their declared defaults, so it is the starting point for f_strInsertar.
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico


        End Sub

        Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim rdr_registro As SqlDataReader = Nothing
            ' Loads one row by key. If the procedure returns no row, every field keeps its default
            ' and no error is raised, so a_int_id stays 0.
            Dim cmd_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_medioSolicitud")
            cmd_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, p_id)
            Try
                rdr_registro = m_db.ExecuteReader(cmd_comando)
                If rdr_registro.Read Then
                    ' Each column is copied only when it is not DBNull, checked by type name, so a
                    ' null column leaves the default; for example, a null medioSolicitud stays ""
                    ' in both copies. Setting a_ and m_ together makes a fresh load count as
                    ' unchanged for f_strActualizar.
                    If rdr_registro.Item("id").GetType().ToString <> "System.DBNull" Then
                        a_int_id = rdr_registro.Item("id")
                        m_int_id = a_int_id
                    End If
                    If rdr_registro.Item("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = rdr_registro.Item("uid")
                    If rdr_registro.Item("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = rdr_registro.Item("eid")
                    If rdr_registro.Item("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = rdr_registro.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If rdr_registro.Item("medioSolicitud").GetType().ToString <> "System.DBNull" Then
                        a_str_medioSolicitud = rdr_registro.Item("medioSolicitud")
                        m_str_medioSolicitud = a_str_medioSolicitud
                    End If

                    If rdr_registro.Item("medioSolicitud_codigo").GetType().ToString <> "System.DBNull" Then
                        a_str_medioSolicitud_codigo = rdr_registro.Item("medioSolicitud_codigo")
                        m_str_medioSolicitud_codigo = a_str_medioSolicitud_codigo
                    End If


                End If
            Catch ex As Exception
                ' The reader is closed before rethrowing, and the Finally block checks IsClosed so
                ' it does not close it a second time.
                If Not rdr_registro Is Nothing Then
                    If Not rdr_registro.IsClosed Then
                        rdr_registro.Close()
                    End If
                End If
                ' Only the message text is kept, prefixed with the class name; the original
                ' exception type and stack trace are not passed on.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If Not rdr_registro Is Nothing Then
                    If Not rdr_registro.IsClosed Then
                        rdr_registro.Close()
                    End If
                End If
            End Try
        End Sub


        '-----------------------------------------------------------------------
        ' METODO: ACTUALIZAR
        '-----------------------------------------------------------------------
        Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

            Dim cmd_comando As DbCommand
            Dim v_int_cant_rows_afected As Integer
            Dim v_str_resultado As String = ""

            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            cmd_comando = m_db.GetSqlStringCommand("upd_doc_medioSolicitud")
            cmd_comando.CommandType = CommandType.StoredProcedure
            ' The key and the user id are always sent. Example: after loading medioSolicitud "A"
            ' and setting a_str_medioSolicitud to "B", the call sends only @p_id,
            ' @p_medioSolicitud and @p_id_usuario_Modifico; with nothing changed it still runs
            ' with just the key and the user.
            m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)
            ' Only fields whose public value differs from the loaded copy are sent. The m_ copies
            ' are refreshed after a successful call, so later calls on the same object compare
            ' against the values last saved.
            If (a_bol_active <> m_bol_active) Then m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            If (Not a_str_medioSolicitud = m_str_medioSolicitud) Then m_db.AddInParameter(cmd_comando, "@p_medioSolicitud", DbType.String, a_str_medioSolicitud)
            If (Not a_str_medioSolicitud_codigo = m_str_medioSolicitud_codigo) Then m_db.AddInParameter(cmd_comando, "@p_medioSolicitud_codigo", DbType.String, a_str_medioSolicitud_codigo)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            'ejecutar comando
            Try
                If Not p_trn Is Nothing Then
                    v_int_cant_rows_afected = m_db.ExecuteNonQuery(cmd_comando, p_trn)
                Else
                    v_int_cant_rows_afected = m_db.ExecuteNonQuery(cmd_comando)
                End If
                ' Reached only when ExecuteNonQuery did not throw, and the affected row count is
                ' not checked, so zero rows also counts as success. On failure the m_ copies keep
                ' their old values, so a retry sends the same changed fields again.
                m_bol_active = a_bol_active
                m_str_medioSolicitud = a_str_medioSolicitud
                m_str_medioSolicitud_codigo = a_str_medioSolicitud_codigo
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try
            Return v_str_resultado
        End Function


        '-----------------------------------------------------------------------
        ' METODO: INSERTAR
        '-----------------------------------------------------------------------
        Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            Dim rdr As SqlDataReader = Nothing
            Dim cmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_medioSolicitud")
            Dim v_str_resultado As String = ""

            ' uid and eid are stored before the call runs, so they keep the new values even if the
            ' insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, m_str_eid)

            ' Both text fields are always sent, whether changed or not, and a_bol_active is not
            ' among the parameters.
            m_db.AddInParameter(cmd_comando, "@p_medioSolicitud", DbType.String, a_str_medioSolicitud)
            m_db.AddInParameter(cmd_comando, "@p_medioSolicitud_codigo", DbType.String, a_str_medioSolicitud_codigo)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            'ejecutar comando
            Try
                If Not p_trn Is Nothing Then
                    rdr = m_db.ExecuteReader(cmd_comando, p_trn)
                Else
                    rdr = m_db.ExecuteReader(cmd_comando)
                End If
                ' The new row's id column becomes a_int_id. If no row comes back, the method
                ' returns the fixed message instead of throwing. The m_ copies are not refreshed
                ' here, so a later f_strActualizar on this object compares against their
                ' constructor defaults.
                If rdr.Read Then
                    a_int_id = rdr("id")
                Else
                    v_str_resultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                v_str_resultado = ex.Message
            Finally
                If Not rdr Is Nothing Then
                    If Not rdr.IsClosed Then
                        rdr.Close()
                    End If
                End If
            End Try
            Return v_str_resultado

        End Function

        '-----------------------------------------------------------------------
        ' UTILITARIOS: ACTIVAR / DESACTIVAR A LA FILA ACTUAL
        '-----------------------------------------------------------------------
        Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim cmd_comando As DbCommand
            Dim v_int_cant_rows_afected As Integer
            Dim v_str_resultado As String = ""

            ' Uses m_db without recreating it, so on a deserialized object f_strInsertar or
            ' f_strActualizar must run first. Sends the current a_int_id and a_bol_active whether
            ' or not they changed, and does not update m_bol_active.
            cmd_comando = m_db.GetSqlStringCommand("act_doc_medioSolicitud")
            cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    v_int_cant_rows_afected = m_db.ExecuteNonQuery(cmd_comando, p_trn)
                Else
                    v_int_cant_rows_afected = m_db.ExecuteNonQuery(cmd_comando)
                End If
            Catch ex As Exception
                ' Failures are returned as text prefixed with the class and method name, and the
                ' affected row count is not checked.
                v_str_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return v_str_resultado
        End Function

        '-----------------------------------------------------------------------
        ' METODO SHARED PARA ACTIVAR / DESACTIVAR LA FILA INDICADA
        '-----------------------------------------------------------------------
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

            ' Works without an instance and opens its own Database on each call. p_trn may be
            ' Nothing to run outside a transaction.
            Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim cmd_comando As DbCommand = db.GetSqlStringCommand("act_doc_medioSolicitud")
            cmd_comando.CommandType = CommandType.StoredProcedure
            Dim v_int_cant_rows_afected As Integer

            Dim v_str_resultado As String = ""
            ' CInt runs before the Try, so a non-numeric id throws InvalidCastException instead of
            ' returning a message.
            db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive; any other value, such as "1", "false" or
            ' "", is sent as True.
            db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If Not p_trn Is Nothing Then
                    v_int_cant_rows_afected = db.ExecuteNonQuery(cmd_comando, p_trn)
                Else
                    v_int_cant_rows_afected = db.ExecuteNonQuery(cmd_comando)
                End If
            Catch ex As Exception
                v_str_resultado = " - f_strActivarXID : " + ex.Message
            End Try
            Return v_str_resultado
        End Function

        '-----------------------------------------------------------------------
        ' METODOS SHARED PARA LISTADO
        '-----------------------------------------------------------------------
        Shared Function f_dttdoc_medioSolicitudes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As System.Data.DataTable

            Dim dts_Datos As New DataSet
            Dim cmd_comando As DbCommand
            Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

            ' An empty eid selects the unscoped procedure; otherwise the _m variant is used and
            ' receives @p_eid.
            If (p_str_eid = "") Then
                cmd_comando = db.GetSqlStringCommand("sel_doc_medioSolicitudes")
            Else
                cmd_comando = db.GetSqlStringCommand("sel_doc_medioSolicitudes_m")
                db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            cmd_comando.CommandType = CommandType.StoredProcedure
            ' Optional arguments are passed only when non-empty, so an empty string leaves that
            ' parameter out of the call rather than sending "".
            If (p_str_filtro <> "") Then db.AddInParameter(cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
            If (p_str_orden <> "") Then db.AddInParameter(cmd_comando, "@p_orden", DbType.String, p_str_orden)
            If (p_str_campos <> "") Then db.AddInParameter(cmd_comando, "@p_campos", DbType.String, p_str_campos)

            Try
                dts_Datos = db.ExecuteDataSet(cmd_comando)
                ' Only the first result set is returned, renamed to doc_medioSolicitud. A call
                ' that returns no result set fails on Tables(0) and is rethrown with the method
                ' name.
                dts_Datos.Tables(0).TableName = "doc_medioSolicitud"
                Return dts_Datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttdoc_medioSolicitudes : " + ex.Message)
            End Try

        End Function

        Shared Function f_dttListadoc_medioSolicitudes(ByVal p_str_eid As String) As System.Data.DataTable

            Dim dts_Datos As New DataSet
            Dim cmd_comando As DbCommand
            Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

            ' Uses the same eid rule as f_dttdoc_medioSolicitudes, with no filter, order or field
            ' arguments.
            If (p_str_eid = "") Then
                cmd_comando = db.GetSqlStringCommand("lis_doc_medioSolicitudes")
            Else
                cmd_comando = db.GetSqlStringCommand("lis_doc_medioSolicitudes_m")
                db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            cmd_comando.CommandType = CommandType.StoredProcedure

            Try
                dts_Datos = db.ExecuteDataSet(cmd_comando)
                dts_Datos.Tables(0).TableName = "doc_medioSolicitud"
                Return dts_Datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_medioSolicitudes : " + ex.Message)
            End Try

        End Function

        Sub f_str_enlazarAuxiliares()
            Dim dts_Datos As DataSet = New DataSet

            ' Uses m_db and a_int_id as they stand, so it needs a constructed or loaded instance
            ' with the key set. It assigns no field from the result; only errors reach the caller,
            ' wrapped with the class and method name.
            Dim cmd_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_medioSolicitud_aux")
            cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)

            Try
                'invocar método
                dts_Datos = m_db.ExecuteDataSet(cmd_comando)

                If ((dts_Datos.Tables.Count = 1) AndAlso (dts_Datos.Tables(0).Rows.Count = 1)) Then
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub




        '---------------TABLAS PADRES-------------------------------

        Function f_dtt_documento_solicitudes(ByVal p_str_eid As String) As System.Data.DataTable

            Dim dts_Datos As New DataSet
            Dim cmd_comando As DbCommand

            ' Passes a_int_id as @p_id_medioSolicitud, so the key must be set by loading or
            ' inserting first. An empty eid picks the unscoped procedure, and the result table is
            ' also named doc_medioSolicitud.
            If (p_str_eid = "") Then
                cmd_comando = m_db.GetSqlStringCommand("sel_doc_documento.solicitudesXmedioSolicitud")
            Else
                cmd_comando = m_db.GetSqlStringCommand("sel_doc_documento.solicitudesXmedioSolicitud_m")
                m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_comando, "@p_id_medioSolicitud", DbType.Int32, a_int_id)

            Try
                dts_Datos = m_db.ExecuteDataSet(cmd_comando)
                dts_Datos.Tables(0).TableName = "doc_medioSolicitud"
                Return dts_Datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttdocumento.solicitud : " + ex.Message)
            End Try

        End Function

        '-----------------------------------------------------------------------
        ' METODOS PARA TABLAS AUXILIARES
        '-----------------------------------------------------------------------

        Function f_strActualizar_doc_medioSolicitud_aux(ByVal p_str_uid As String, ByVal p_str_medioSolicitud As String, ByVal p_str_medioSolicitud_codigo As String) As String
            Dim dts_Datos As DataSet = New DataSet
            Dim v_str_uid As String = ""

            ' Calls ins_doc_medioSolicitud_aux with the given arguments rather than the a_ fields.
            ' Returns the v_count column of the first row of the last result set, as text.
            Dim cmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_medioSolicitud_aux")
            cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd_comando, "@p_medioSolicitud", DbType.String, p_str_medioSolicitud)
            m_db.AddInParameter(cmd_comando, "@p_medioSolicitud_codigo", DbType.String, p_str_medioSolicitud_codigo)

            Try
                dts_Datos = m_db.ExecuteDataSet(cmd_comando)
                ' On any failure, including no result set or no row, the exception message is
                ' returned in the same string, so callers cannot tell a value from an error by
                ' type. The DataSet is disposed only on success.
                v_str_uid = dts_Datos.Tables(dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
                dts_Datos.Dispose()
            Catch ex As Exception
                v_str_uid = ex.Message
            End Try
            Return v_str_uid
        End Function

        Function f_strInsertar_doc_medioSolicitud_aux(ByVal p_str_uid As String, ByVal p_str_medioSolicitud As String, ByVal p_str_medioSolicitud_codigo As String) As String
            Dim dts_Datos As DataSet = New DataSet
            Dim v_str_uid As String = ""

            ' Uses the same procedure, parameters and return rule as
            ' f_strActualizar_doc_medioSolicitud_aux.
            Dim cmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_medioSolicitud_aux")
            cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd_comando, "@p_medioSolicitud", DbType.String, p_str_medioSolicitud)
            m_db.AddInParameter(cmd_comando, "@p_medioSolicitud_codigo", DbType.String, p_str_medioSolicitud_codigo)

            Try
                dts_Datos = m_db.ExecuteDataSet(cmd_comando)
                v_str_uid = dts_Datos.Tables(dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
                dts_Datos.Dispose()
            Catch ex As Exception
                v_str_uid = ex.Message
            End Try
            Return v_str_uid
        End Function


    End Class

End Namespace
