' Maps one row of alq_historicoAlquiler to a serializable object. Callers edit the public a_
' fields, while private m_ fields keep the values as last loaded, so an update sends only the
' columns that changed. The loading constructor fills both sets from reg_alq_historicoAlquiler.
' f_strInsertar sends every field and stores the returned id in a_int_id, which update, activation
' and the auxiliary lookup then use as the key. Shared functions list rows, toggle the active flag
' by id, or run a procedure named by the caller, each on its own Database built from the conexion
' connection string. Instance writes and the shared write helpers return an error message string,
' while loading, listing and f_str_enlazarAuxiliares throw.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Data.Common
Imports System.Security.Cryptography

Namespace capadatos.samm_datos
    <Serializable>
    Public Class alq_historicoAlquiler
        Public a_int_id As Integer
        Public a_bol_active As Boolean = True

        Public a_str_historicoAlquiler As String = ""
        Public a_str_historicoAlquiler_codigo As String = ""


        ''' <summary>
        ''' The three foreign-key ids are compared against their m_ copies on update and are always
        ''' sent on insert.
        ''' </summary>
        Public a_int_id_equipo As Integer = 0
        ''' <summary>
        ''' Display text for the equipo foreign key. It, and the other two _aux fields, are filled
        ''' only by f_str_enlazarAuxiliares and are never sent to the database.
        ''' </summary>
        Public a_str_equipo_aux As String = ""
        Public a_int_id_estadoEquipo As Integer = 0
        Public a_str_estadoEquipo_aux As String = ""
        Public a_int_id_documento As Integer = 0
        Public a_str_documento_aux As String = ""

        ''' <summary>
        ''' On a new object this takes Now when initialized and m_dat_fechaEstado copies it. The loading
        ''' constructor overwrites both from fechaEstado when that column is not null.
        ''' </summary>
        Public a_dat_fechaEstado As Date = Now

        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True

        Private m_str_historicoAlquiler As String = ""
        Private m_str_historicoAlquiler_codigo As String = ""

        Private m_int_id_equipo As Integer = 0
        Private m_str_equipo_aux As String = ""
        Private m_int_id_estadoEquipo As Integer = 0
        Private m_str_estadoEquipo_aux As String = ""
        Private m_int_id_documento As Integer = 0
        Private m_str_documento_aux As String = ""

        Private m_dat_fechaEstado As Date = a_dat_fechaEstado

        ''' <summary>
        ''' uid and eid come from the loaded row or from the arguments of f_strInsertar and are
        ''' exposed through the getters below. Updates and activation never send them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Sent as the modifying user by every instance write, and as both creator and modifier on
        ''' insert. It is set only through the constructors.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' m_db is not serialized, so it is Nothing after deserialization. Only f_strInsertar and
        ''' f_strActualizar rebuild it when Nothing.
        ''' </summary>
        <NonSerialized()>
        Private m_db As Database

        ''' <summary>
        ''' Builds the connection only. The modifying user stays 0, so writes from an object built
        ''' this way send user 0.
        ''' </summary>
        Public Sub New()
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End Sub

        Public Shared Function f_str_ejecutarRegistroEstadoEquipo(p_int_idEquipo As Integer, p_int_idTrazabilidad As Integer, p_str_procedimiento As String, p_str_eid As String, p_int_idUsuario As Integer) As String
            Dim l_dts_dato As New DataSet
            Dim l_cmd_comando As DbCommand
            Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                l_cmd_comando = l_db_db.GetSqlStringCommand(p_str_procedimiento)
            Else
                l_cmd_comando = l_db_db.GetSqlStringCommand(p_str_procedimiento)
                l_db_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_cmd_comando.CommandType = CommandType.StoredProcedure

            ' Zero or negative ids leave the parameter out entirely rather than sending 0.
            If p_int_idEquipo > 0 Then l_db_db.AddInParameter(l_cmd_comando, "@p_id_equipo", DbType.Int32, p_int_idEquipo)
            If p_int_idTrazabilidad > 0 Then l_db_db.AddInParameter(l_cmd_comando, "@p_id_trazabilidad", DbType.Int32, p_int_idTrazabilidad)
            If p_int_idUsuario > 0 Then l_db_db.AddInParameter(l_cmd_comando, "@p_id_usuario", DbType.Int32, p_int_idUsuario)

            Try
                l_dts_dato = l_db_db.ExecuteDataSet(l_cmd_comando)

                ' Only the last result set is read, so a procedure that emits earlier result sets
                ' still works as long as its final one holds the value.
                l_dts_dato.Tables(l_dts_dato.Tables.Count - 1).TableName = "alq_historicoAlquiler"
                With l_dts_dato.Tables(l_dts_dato.Tables.Count - 1)
                    If .Rows.Count > 0 Then
                        ' Or evaluates both sides. One row with two columns, or two rows with one
                        ' column, both produce the error text instead of a value.
                        If .Columns.Count > 1 Or .Rows.Count > 1 Then
                            Return "No se devolvio un String, revisar el SP " + p_str_procedimiento
                        End If
                        Return .Rows(0).Item(0)
                    End If
                    Return ""
                End With
            Catch ex As Exception
                Return "f_str_ejecutarRegistroEstadoEquipo : " + ex.Message
            End Try
        End Function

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
        ''' For new rows about to be inserted: records the user who will appear as creator and
        ''' modifier, without reading the database.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads row p_id. Each column is copied only when it is not DBNull, into both the a_ and
        ''' the m_ field, so the object starts with no pending changes and null columns keep their
        ''' defaults. When no row comes back, every field keeps its default and a_int_id stays 0.
        ''' Errors are rethrown with the class name prefixed.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_drd_dato As SqlDataReader = Nothing
            Dim l_cmd_comando As DbCommand = m_db.GetSqlStringCommand("reg_alq_historicoAlquiler")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_id)

            Try
                l_drd_dato = m_db.ExecuteReader(l_cmd_comando)
                If l_drd_dato.Read Then
                    ' The runtime type name is compared with System.DBNull to detect null columns.
                    ' Only the first returned row is ever read.
                    If l_drd_dato.Item("id").GetType().ToString <> "System.DBNull" Then
                        a_int_id = l_drd_dato.Item("id")
                        m_int_id = a_int_id
                    End If

                    If l_drd_dato.Item("uid").GetType().ToString <> "System.DBNull" Then m_str_uid = l_drd_dato.Item("uid")
                    If l_drd_dato.Item("eid").GetType().ToString <> "System.DBNull" Then m_str_eid = l_drd_dato.Item("eid")


                    If l_drd_dato.Item("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = l_drd_dato.Item("active")
                        m_bol_active = a_bol_active
                    End If

                    If l_drd_dato.Item("historicoAlquiler").GetType().ToString <> "System.DBNull" Then
                        a_str_historicoAlquiler = l_drd_dato.Item("historicoAlquiler")
                        m_str_historicoAlquiler = a_str_historicoAlquiler
                    End If

                    If l_drd_dato.Item("historicoAlquiler_codigo").GetType().ToString <> "System.DBNull" Then
                        a_str_historicoAlquiler_codigo = l_drd_dato.Item("historicoAlquiler_codigo")
                        m_str_historicoAlquiler_codigo = a_str_historicoAlquiler_codigo
                    End If


                    If l_drd_dato.Item("id_equipo").GetType().ToString <> "System.DBNull" Then
                        a_int_id_equipo = l_drd_dato.Item("id_equipo")
                        m_int_id_equipo = a_int_id_equipo
                    End If

                    If l_drd_dato.Item("id_estadoEquipo").GetType().ToString <> "System.DBNull" Then
                        a_int_id_estadoEquipo = l_drd_dato.Item("id_estadoEquipo")
                        m_int_id_estadoEquipo = a_int_id_estadoEquipo
                    End If

                    If l_drd_dato.Item("id_documento").GetType().ToString <> "System.DBNull" Then
                        a_int_id_documento = l_drd_dato.Item("id_documento")
                        m_int_id_documento = a_int_id_documento
                    End If

                    If l_drd_dato.Item("fechaEstado").GetType().ToString <> "System.DBNull" Then
                        a_dat_fechaEstado = l_drd_dato.Item("fechaEstado")
                        m_dat_fechaEstado = a_dat_fechaEstado
                    End If

                End If
            Catch ex As Exception
                ' The reader is closed before rethrowing, and Finally checks IsClosed again so the
                ' second close is skipped.
                If Not l_drd_dato Is Nothing Then
                    If Not l_drd_dato.IsClosed Then l_drd_dato.Close()
                End If
                Throw (New Exception(Me.GetType.Name + "- New   : " + ex.Message))
            Finally
                If Not l_drd_dato Is Nothing Then
                    If Not l_drd_dato.IsClosed Then l_drd_dato.Close()
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim li_num_registros As Integer
            Dim ls_str_mensaje As String = ""
            If IsNothing(m_db) Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_cmd_comando As DbCommand = m_db.GetSqlStringCommand("upd_alq_historicoAlquiler")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
            If a_bol_active <> m_bol_active Then m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            If a_str_historicoAlquiler <> m_str_historicoAlquiler Then m_db.AddInParameter(l_cmd_comando, "@p_historicoAlquiler", DbType.String, a_str_historicoAlquiler)
            If a_str_historicoAlquiler_codigo <> m_str_historicoAlquiler_codigo Then m_db.AddInParameter(l_cmd_comando, "@p_historicoAlquiler_codigo", DbType.String, a_str_historicoAlquiler_codigo)

            If a_int_id_equipo <> m_int_id_equipo Then m_db.AddInParameter(l_cmd_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
            If a_int_id_estadoEquipo <> m_int_id_estadoEquipo Then m_db.AddInParameter(l_cmd_comando, "@p_id_estadoEquipo", DbType.Int32, a_int_id_estadoEquipo)
            If a_int_id_documento <> m_int_id_documento Then m_db.AddInParameter(l_cmd_comando, "@p_id_documento", DbType.Int32, a_int_id_documento)

            ' Dates compare exactly, so reassigning the same value sends nothing, while changing
            ' only the time of day does send the parameter.
            If a_dat_fechaEstado <> m_dat_fechaEstado Then m_db.AddInParameter(l_cmd_comando, "@p_fechaEstado", DbType.DateTime, a_dat_fechaEstado)

            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not (p_trn Is Nothing) Then
                    li_num_registros = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    li_num_registros = m_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                ls_str_mensaje = ex.Message
            End Try
            Return ls_str_mensaje
        End Function

        ''' <summary>
        ''' Inserts with every field sent regardless of the m_ snapshot, after storing p_str_uid and
        ''' p_str_eid on the object. The procedure's first returned row must carry an id column,
        ''' which becomes a_int_id. a_bol_active is not sent, and the m_ fields keep their previous
        ''' values.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If IsNothing(m_db) Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_drd_dato As SqlDataReader = Nothing
            Dim l_cmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_alq_historicoAlquiler")
            Dim ls_str_mensaje As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            l_cmd_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(l_cmd_comando, "@p_historicoAlquiler", DbType.String, a_str_historicoAlquiler)
            m_db.AddInParameter(l_cmd_comando, "@p_historicoAlquiler_codigo", DbType.String, a_str_historicoAlquiler_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
            m_db.AddInParameter(l_cmd_comando, "@p_id_estadoEquipo", DbType.Int32, a_int_id_estadoEquipo)
            m_db.AddInParameter(l_cmd_comando, "@p_id_documento", DbType.Int32, a_int_id_documento)
            m_db.AddInParameter(l_cmd_comando, "@p_fechaEstado", DbType.DateTime, a_dat_fechaEstado)
            ' The same user id is recorded as creator and as modifier.
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not (p_trn Is Nothing) Then
                    l_drd_dato = m_db.ExecuteReader(l_cmd_comando, p_trn)
                Else
                    l_drd_dato = m_db.ExecuteReader(l_cmd_comando)
                End If
                ' A call that raises no exception but returns no row is still reported as a failed
                ' insert.
                If l_drd_dato.Read Then
                    a_int_id = l_drd_dato.Item("id")
                Else
                    ls_str_mensaje = "No se insertó el registro"
                End If
            Catch ex As Exception
                ls_str_mensaje = ex.Message
            Finally
                If Not l_drd_dato Is Nothing Then
                    If Not l_drd_dato.IsClosed Then l_drd_dato.Close()
                End If
            End Try
            Return ls_str_mensaje
        End Function

        ''' <summary>
        ''' Writes a_bol_active for row a_int_id through act_alq_historicoAlquiler, unconditionally
        ''' rather than comparing it with m_bol_active. Errors come back prefixed with the class and
        ''' method name.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim li_num_registros As Integer
            Dim ls_str_mensaje As String = ""
            Dim l_cmd_comando As DbCommand = m_db.GetSqlStringCommand("act_alq_historicoAlquiler")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not (p_trn Is Nothing) Then
                    li_num_registros = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    li_num_registros = m_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                ls_str_mensaje = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
            Return ls_str_mensaje
        End Function

        ''' <summary>
        ''' Shared form of f_strActivar taking string inputs. p_int_id goes through CInt, and
        ''' p_bol_active means inactive only when it is exactly "0", so "1", "true" or an empty
        ''' string all activate. Example: ("12", "0", 3, Nothing) deactivates row 12 as user 3,
        ''' outside any transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
            Dim li_num_registros As Integer
            Dim ls_str_mensaje As String = ""
            Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_cmd_comando As DbCommand = l_db_db.GetSqlStringCommand("act_alq_historicoAlquiler")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            l_db_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            l_db_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            l_db_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not (p_trn Is Nothing) Then
                    li_num_registros = l_db_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    li_num_registros = l_db_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                ls_str_mensaje = " - f_strActivarXID : " + ex.Message
            End Try
            Return ls_str_mensaje
        End Function

        Public Shared Function f_dttalq_historicoAlquileres(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, p_str_eid As String) As DataTable
            Dim l_dts_Datos As New DataSet
            Dim l_cmd_comando As DbCommand
            Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                l_cmd_comando = l_db_db.GetSqlStringCommand("sel_alq_historicoAlquileres")
            Else
                l_cmd_comando = l_db_db.GetSqlStringCommand("sel_alq_historicoAlquileres_m")
                l_db_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_cmd_comando.CommandType = CommandType.StoredProcedure

            If p_str_filtro <> "" Then l_db_db.AddInParameter(l_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then l_db_db.AddInParameter(l_cmd_comando, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then l_db_db.AddInParameter(l_cmd_comando, "@p_campos", DbType.String, p_str_campos)

            Try
                l_dts_Datos = l_db_db.ExecuteDataSet(l_cmd_comando)
                l_dts_Datos.Tables(0).TableName = "alq_historicoAlquiler"
                Return l_dts_Datos.Tables(0)
            Catch ex As Exception
                Throw (New Exception("f_dttalq_historicoAlquileres : " + ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Same eid switch as f_dttalq_historicoAlquileres, but on the lis_ procedures and with no
        ''' other parameters.
        ''' </summary>
        Public Shared Function f_dttListaalq_historicoAlquileres(p_str_eid As String) As DataTable
            Dim l_dts_Datos As New DataSet
            Dim l_cmd_comando As DbCommand
            Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                l_cmd_comando = l_db_db.GetSqlStringCommand("lis_alq_historicoAlquileres")
            Else
                l_cmd_comando = l_db_db.GetSqlStringCommand("lis_alq_historicoAlquileres_m")
                l_db_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            Try
                l_dts_Datos = l_db_db.ExecuteDataSet(l_cmd_comando)
                l_dts_Datos.Tables(0).TableName = "alq_historicoAlquiler"
                Return l_dts_Datos.Tables(0)
            Catch ex As Exception
                Throw (New Exception(" - f_dttListaalq_historicoAlquileres : " + ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Fills the three _aux display strings for a_int_id from reg_alq_historicoAlquiler_aux.
        ''' They change only when exactly one table with exactly one row comes back; otherwise
        ''' earlier values stay.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim l_dts_Datos As New DataSet
            Dim l_cmd_comando As DbCommand = m_db.GetSqlStringCommand("reg_alq_historicoAlquiler_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
            Try
                l_dts_Datos = m_db.ExecuteDataSet(l_cmd_comando)
                If l_dts_Datos.Tables.Count = 1 Then
                    If l_dts_Datos.Tables(0).Rows.Count = 1 Then
                        a_str_equipo_aux = l_dts_Datos.Tables(0).Rows(0).Item("equipo")
                        a_str_estadoEquipo_aux = l_dts_Datos.Tables(0).Rows(0).Item("estadoEquipo")
                        a_str_documento_aux = l_dts_Datos.Tables(0).Rows(0).Item("documento")
                    End If
                End If
            Catch ex As Exception
                Throw (New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message))
            End Try
        End Sub

    End Class
End Namespace
