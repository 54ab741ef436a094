' Maps rows that link an obra to a catalogo between a database reached through Enterprise Library
' and in-memory fields, running a stored procedure for each operation. The loading constructor
' copies a stored row into the public a_ fields and a private m_ copy, so f_strActualizar can send
' only the fields whose a_ value has since changed. Insert, activate and update return an error
' message, or an empty string on success, and accept an optional transaction. The two bulk methods
' reuse one instance inside a single transaction: they switch a_int_id, a_bol_active and the
' foreign keys row by row and call f_strActivar and f_strInsertar for each link.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Marked Serializable, but m_db is NonSerialized, so a deserialized copy has no database
    ''' object until f_strInsertar rebuilds it; the other instance methods use m_db as they find it.
    ''' </summary>
    <Serializable()> Public Class dis_obra_catalogo
#Region "Atributos"
        ''' <summary>
        ''' Public working values that callers read and edit. f_strInsertar sends them all, while
        ''' f_strActualizar sends only those that differ from their m_ copy.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_obra_catalogo As String = ""
        Public a_dbl_cantidad As Double = 0
        Public a_dbl_valorUnitario As Double = 0
        Public a_dbl_total As Double = 0
        Public a_dbl_promedioDia As Double = 0
        Public a_int_id_obra As Integer = 0
        Public a_str_obra_aux As String = ""
        Public a_int_id_catalogo As Integer = 0
        Public a_str_catalogo_aux As String = ""
        Public a_dbl_valorMaximo As Double = 0
        Public a_dbl_valorMinimo As Double = 0
        ''' <summary>
        ''' Copies of the values as they were loaded; the code never sets them anywhere else. With
        ''' the constructor that does not load, they keep the same defaults as the a_ fields, so an
        ''' update sends only fields moved away from those defaults.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_obra_catalogo As String = ""
        Private m_dbl_cantidad As Double = 0
        Private m_dbl_valorUnitario As Double = 0
        Private m_dbl_total As Double = 0
        Private m_dbl_promedioDia As Double = 0
        Private m_int_id_obra As Integer = 0
        Private m_str_obra_aux As String = ""
        Private m_int_id_catalogo As Integer = 0
        Private m_str_catalogo_aux As String = ""
        Private m_dbl_valorMaximo As Double = 0
        Private m_dbl_valorMinimo As Double = 0
        ''' <summary>
        ''' uid and eid are set only by the loading constructor or by f_strInsertar; no method lets
        ''' a caller set them directly.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        Private m_int_id_usuario_modifico As Integer = 0
        <NonSerialized()> Private m_db As Database
#End Region

#Region "Funciones"
        ''' <summary>
        ''' Read-only accessors for the values the loading constructor or f_strInsertar stored; the
        ''' modifying user id comes from whichever constructor built the instance.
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
#End Region

#Region "SQL"
        ''' <summary>
        ''' Opens the database object and keeps the modifying user without reading any row; callers
        ''' fill the a_ fields before inserting or updating.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads one row by id through reg_dis_obra_catalogo and copies each non-null column into
        ''' both the a_ field and its m_ copy. When no row comes back, every field keeps its default
        ''' and a_int_id stays 0.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim lector As SqlClient.SqlDataReader = Nothing
            ' The command is built from text, and setting CommandType to StoredProcedure makes
            ' that text run as the procedure name; the same pattern is used throughout.
            Dim cmdConsulta As DbCommand = m_db.GetSqlStringCommand("reg_dis_obra_catalogo")
            cmdConsulta.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmdConsulta, "@p_id", DbType.Int32, p_id)
            Try
                lector = m_db.ExecuteReader(cmdConsulta)
                If lector.Read Then
                    ' Null columns are detected by the runtime type name, so a NULL leaves the
                    ' field at its default value. uid and eid have no a_ counterpart and go
                    ' straight into the private fields.
                    If lector("id").GetType().ToString <> "System.DBNull" Then
                        a_int_id = lector("id")
                        m_int_id = a_int_id
                    End If
                    If lector("uid").GetType().ToString <> "System.DBNull" Then
                        m_str_uid = lector("uid")
                    End If
                    If lector("eid").GetType().ToString <> "System.DBNull" Then
                        m_str_eid = lector("eid")
                    End If
                    If lector("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = lector("active")
                        m_bol_active = a_bol_active
                    End If
                    If lector("obra_catalogo").GetType().ToString <> "System.DBNull" Then
                        a_str_obra_catalogo = lector("obra_catalogo")
                        m_str_obra_catalogo = a_str_obra_catalogo
                    End If
                    If lector("cantidad").GetType().ToString <> "System.DBNull" Then
                        a_dbl_cantidad = lector("cantidad")
                        m_dbl_cantidad = a_dbl_cantidad
                    End If
                    If lector("valorUnitario").GetType().ToString <> "System.DBNull" Then
                        a_dbl_valorUnitario = lector("valorUnitario")
                        m_dbl_valorUnitario = a_dbl_valorUnitario
                    End If
                    If lector("total").GetType().ToString <> "System.DBNull" Then
                        a_dbl_total = lector("total")
                        m_dbl_total = a_dbl_total
                    End If
                    If lector("promedioDia").GetType().ToString <> "System.DBNull" Then
                        a_dbl_promedioDia = lector("promedioDia")
                        m_dbl_promedioDia = a_dbl_promedioDia
                    End If
                    If lector("id_obra").GetType().ToString <> "System.DBNull" Then
                        a_int_id_obra = lector("id_obra")
                        m_int_id_obra = a_int_id_obra
                    End If
                    If lector("id_catalogo").GetType().ToString <> "System.DBNull" Then
                        a_int_id_catalogo = lector("id_catalogo")
                        m_int_id_catalogo = a_int_id_catalogo
                    End If
                    If lector("valorMaximo").GetType().ToString <> "System.DBNull" Then
                        a_dbl_valorMaximo = lector("valorMaximo")
                        m_dbl_valorMaximo = a_dbl_valorMaximo
                    End If
                    If lector("valorMinimo").GetType().ToString <> "System.DBNull" Then
                        a_dbl_valorMinimo = lector("valorMinimo")
                        m_dbl_valorMinimo = a_dbl_valorMinimo
                    End If
                End If
            Catch oExcepcion As Exception
                ' The reader is closed here before the rethrow, and Finally checks IsClosed, so
                ' the second close is skipped. The new exception carries only the class name and
                ' the original message.
                If Not lector Is Nothing Then
                    If Not lector.IsClosed Then lector.Close()
                End If
                Throw New Exception(Me.GetType().Name & "- New   : " & oExcepcion.Message)
            Finally
                If Not lector Is Nothing Then
                    If Not lector.IsClosed Then lector.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Returns an empty string on success or the exception message on failure; the affected-row
        ''' count in l_int_retorno is not passed back to the caller.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim l_int_retorno As Integer
            f_strActualizar = ""
            Dim cmdActualizar As DbCommand = m_db.GetSqlStringCommand("upd_dis_obra_catalogo")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            ' The id is always sent and identifies the row to change.
            m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, a_int_id)
            ' Each optional parameter is added only when the a_ value differs from the loaded
            ' copy. Example: cantidad loaded as 4 and then set to 6 sends @p_cantidad = 6, and
            ' unchanged fields are left out. Because the m_ copies are not refreshed afterwards,
            ' calling this again sends the same changed fields again.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_obra_catalogo <> m_str_obra_catalogo Then
                m_db.AddInParameter(cmdActualizar, "@p_obra_catalogo", DbType.String, a_str_obra_catalogo)
            End If
            If a_dbl_cantidad <> m_dbl_cantidad Then
                m_db.AddInParameter(cmdActualizar, "@p_cantidad", DbType.Double, a_dbl_cantidad)
            End If
            If a_dbl_valorUnitario <> m_dbl_valorUnitario Then
                m_db.AddInParameter(cmdActualizar, "@p_valorUnitario", DbType.Double, a_dbl_valorUnitario)
            End If
            If a_dbl_total <> m_dbl_total Then
                m_db.AddInParameter(cmdActualizar, "@p_total", DbType.Double, a_dbl_total)
            End If
            If a_dbl_promedioDia <> m_dbl_promedioDia Then
                m_db.AddInParameter(cmdActualizar, "@p_promedioDia", DbType.Double, a_dbl_promedioDia)
            End If
            If a_int_id_obra <> m_int_id_obra Then
                m_db.AddInParameter(cmdActualizar, "@p_id_obra", DbType.Int32, a_int_id_obra)
            End If
            If a_int_id_catalogo <> m_int_id_catalogo Then
                m_db.AddInParameter(cmdActualizar, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
            End If
            If a_dbl_valorMaximo <> m_dbl_valorMaximo Then
                m_db.AddInParameter(cmdActualizar, "@p_valorMaximo", DbType.Double, a_dbl_valorMaximo)
            End If
            If a_dbl_valorMinimo <> m_dbl_valorMinimo Then
                m_db.AddInParameter(cmdActualizar, "@p_valorMinimo", DbType.Double, a_dbl_valorMinimo)
            End If
            ' The modifying user is sent on every update, whether or not any other field changed.
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' When a transaction is given, the command joins it; otherwise it runs on its own.
                If Not p_trn Is Nothing Then
                    l_int_retorno = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
                Else
                    l_int_retorno = m_db.ExecuteNonQuery(cmdActualizar)
                End If
            Catch oExcepcion As Exception
                f_strActualizar = oExcepcion.Message
            End Try
        End Function

        ''' <summary>
        ''' Inserts a new row from the current a_ values and stores the generated id in a_int_id.
        ''' Returns an empty string on success, a fixed message when the procedure returns no row,
        ''' or the exception message.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            ' Rebuilds the database object when it is missing, as happens after deserialization
            ' because m_db is NonSerialized.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim lector As SqlClient.SqlDataReader = Nothing
            Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_dis_obra_catalogo")
            f_strInsertar = ""
            ' The given uid and eid are stored on the instance before the insert runs, so they
            ' stay set even if the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmdInsertar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmdInsertar, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(cmdInsertar, "@p_obra_catalogo", DbType.String, a_str_obra_catalogo)
            m_db.AddInParameter(cmdInsertar, "@p_cantidad", DbType.Double, a_dbl_cantidad)
            m_db.AddInParameter(cmdInsertar, "@p_valorUnitario", DbType.Double, a_dbl_valorUnitario)
            m_db.AddInParameter(cmdInsertar, "@p_total", DbType.Double, a_dbl_total)
            m_db.AddInParameter(cmdInsertar, "@p_promedioDia", DbType.Double, a_dbl_promedioDia)
            m_db.AddInParameter(cmdInsertar, "@p_id_obra", DbType.Int32, a_int_id_obra)
            m_db.AddInParameter(cmdInsertar, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
            m_db.AddInParameter(cmdInsertar, "@p_valorMaximo", DbType.Double, a_dbl_valorMaximo)
            m_db.AddInParameter(cmdInsertar, "@p_valorMinimo", DbType.Double, a_dbl_valorMinimo)
            ' The user from the constructor is sent as both creator and modifier. No active value
            ' is sent, so the new row's initial state is decided by the procedure.
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    lector = m_db.ExecuteReader(cmdInsertar, p_trn)
                Else
                    lector = m_db.ExecuteReader(cmdInsertar)
                End If
                ' The procedure must return a result set whose first row has an id column; that
                ' value becomes a_int_id. The m_ copies are not updated, so a later
                ' f_strActualizar on this instance compares against the old values.
                If lector.Read() Then
                    a_int_id = lector("id")
                Else
                    f_strInsertar = "No se insertó el registro"
                End If
            Catch oExcepcion As Exception
                f_strInsertar = oExcepcion.Message
            Finally
                If Not lector Is Nothing Then
                    If Not lector.IsClosed Then lector.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Sends the current a_int_id and a_bol_active to act_dis_obra_catalogo every time,
        ''' ignoring the m_ copy. On failure it returns the class name, the method name and the
        ''' message; otherwise it returns an empty string. The bulk methods depend on it to switch
        ''' rows one at a time.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim l_int_retorno As Integer
            f_strActivar = ""
            Dim cmdActualizar As DbCommand = m_db.GetSqlStringCommand("act_dis_obra_catalogo")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, a_int_id)
            ' The active value is sent unconditionally, unlike f_strActualizar, so this works even
            ' when the flag equals the loaded value.
            m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    l_int_retorno = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
                Else
                    l_int_retorno = m_db.ExecuteNonQuery(cmdActualizar)
                End If
            Catch oExcepcion As Exception
                f_strActivar = Me.GetType().Name & " - f_strActivar : " & oExcepcion.Message
            End Try
        End Function

        ''' <summary>
        ''' Shared version of f_strActivar that needs no loaded instance and opens its own database
        ''' object. Pass Nothing as p_trn to run it outside a transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
            Dim l_int_retorno As Integer
            Dim l_str_msg As String = ""
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmdActivar As DbCommand = db.GetSqlStringCommand("act_dis_obra_catalogo")
            cmdActivar.CommandType = CommandType.StoredProcedure
            ' The string id is converted before the Try block, so a non-numeric value raises an
            ' exception to the caller instead of coming back as a message.
            db.AddInParameter(cmdActivar, "@p_id", DbType.Int32, CType(p_int_id, Integer))
            ' Only the exact string "0" deactivates; any other text, including an empty string or
            ' "false", activates.
            db.AddInParameter(cmdActivar, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmdActivar, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    l_int_retorno = db.ExecuteNonQuery(cmdActivar, p_trn)
                Else
                    l_int_retorno = db.ExecuteNonQuery(cmdActivar)
                End If
            Catch oExcepcion As Exception
                ' Returns an empty string on success or the method name and the message on
                ' failure, without the class name that f_strActivar adds.
                l_str_msg = " - f_strActivarXID : " & oExcepcion.Message
            End Try
            Return l_str_msg
        End Function

        ''' <summary>
        ''' Queries the links through sel_dis_obra_catalogos and returns the first table of the
        ''' result under the name "dis_obra_catalogo". Errors are rethrown with the method name as a
        ''' prefix.
        ''' </summary>
        Public Shared Function f_dttdis_obra_catalogos(ByVal p_str_filtro As String,
                                    ByVal p_str_orden As String, ByVal p_str_campos As String,
                                    ByVal p_str_eid As String) As DataTable
            Dim dts As New DataSet
            Dim cmdQuery As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            ' An empty eid picks the procedure without @p_eid; any other value picks the _m
            ' variant and passes the eid.
            If p_str_eid = "" Then
                cmdQuery = db.GetSqlStringCommand("sel_dis_obra_catalogos")
            Else
                cmdQuery = db.GetSqlStringCommand("sel_dis_obra_catalogos_m")
                db.AddInParameter(cmdQuery, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdQuery.CommandType = CommandType.StoredProcedure
            ' Filter, order and field list are each sent only when they are not empty; otherwise
            ' the procedure gets no value for that parameter. The bulk methods pass a filter such
            ' as [id_obra]=12 and the field list id,[id_catalogo],active.
            If p_str_filtro <> "" Then
                db.AddInParameter(cmdQuery, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(cmdQuery, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(cmdQuery, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                dts = db.ExecuteDataSet(cmdQuery)
                ' Assumes the procedure returns at least one table; if none comes back, the
                ' exception is rethrown with the method prefix.
                dts.Tables(0).TableName = "dis_obra_catalogo"
                Return dts.Tables(0)
            Catch oExcepcion As Exception
                Throw (New Exception("f_dttdis_obra_catalogos : " & oExcepcion.Message))
            End Try
        End Function

        Public Shared Function f_dttListadis_obra_catalogos(ByVal p_str_eid As String) As DataTable
            Dim dts As New DataSet
            Dim cmdQuery As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmdQuery = db.GetSqlStringCommand("lis_dis_obra_catalogos")
            Else
                cmdQuery = db.GetSqlStringCommand("lis_dis_obra_catalogos_m")
                db.AddInParameter(cmdQuery, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdQuery.CommandType = CommandType.StoredProcedure
            Try
                dts = db.ExecuteDataSet(cmdQuery)
                dts.Tables(0).TableName = "dis_obra_catalogo"
                Return dts.Tables(0)
            Catch oExcepcion As Exception
                Throw (New Exception(" - f_dttListadis_obra_catalogos : " & oExcepcion.Message))
            End Try
        End Function


        ''' <summary>
        ''' Fills the display strings a_str_obra_aux and a_str_catalogo_aux for the current
        ''' a_int_id. Neither field has an m_ copy, and neither insert nor update sends them.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim l_dts_datos As New DataSet
            Dim cmdQuery As DbCommand = m_db.GetSqlStringCommand("reg_dis_obra_catalogo_aux")
            cmdQuery.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdQuery, "@p_id", DbType.Int32, a_int_id)
            Try
                l_dts_datos = m_db.ExecuteDataSet(cmdQuery)
                ' The fields are set only when exactly one table with exactly one row comes back;
                ' otherwise they keep their previous values.
                If l_dts_datos.Tables.Count = 1 AndAlso l_dts_datos.Tables(0).Rows.Count = 1 Then
                    a_str_obra_aux = l_dts_datos.Tables(0).Rows(0).Item("obra")
                    a_str_catalogo_aux = l_dts_datos.Tables(0).Rows(0).Item("catalogo")
                End If
            Catch oExcepcion As Exception
                Throw (New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & oExcepcion.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Runs ins_dis_obra_catalogo_aux with the given uid and four strings, using the same
        ''' procedure and parameters as f_strInsertar_dis_obra_catalogo_aux.
        ''' </summary>
        Public Function f_strActualizar_dis_obra_catalogo_aux(ByVal p_str_uid As String,
                                ByVal p_str_obra_catalogo_obra_obra As String,
                                ByVal p_str_obra_catalogo_obra_obra_codigo As String,
                                ByVal p_str_obra_catalogo_catalogo_catalogo As String,
                                ByVal p_str_obra_catalogo_catalogo_catalogo_codigo As String) As String
            Dim dts As New DataSet
            Dim l_str_msg As String = ""
            Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_dis_obra_catalogo_aux")
            cmdInsertar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmdInsertar, "@p_obra_catalogo_obra_obra", DbType.String, p_str_obra_catalogo_obra_obra)
            m_db.AddInParameter(cmdInsertar, "@p_obra_catalogo_obra_obra_codigo", DbType.String, p_str_obra_catalogo_obra_obra_codigo)
            m_db.AddInParameter(cmdInsertar, "@p_obra_catalogo_catalogo_catalogo", DbType.String, p_str_obra_catalogo_catalogo_catalogo)
            m_db.AddInParameter(cmdInsertar, "@p_obra_catalogo_catalogo_catalogo_codigo", DbType.String, p_str_obra_catalogo_catalogo_catalogo_codigo)
            Try
                dts = m_db.ExecuteDataSet(cmdInsertar)
                ' The result is read from the v_count column of the first row of the last returned
                ' table and converted to a string. An exception, including an empty result,
                ' returns its message through the same string, so the caller cannot tell a count
                ' from an error by type.
                l_str_msg = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
                dts.Dispose()
            Catch oExcepcion As Exception
                l_str_msg = oExcepcion.Message
            End Try
            Return l_str_msg
        End Function

        ''' <summary>
        ''' Sends the uid and the obra and catalogo names and codes to ins_dis_obra_catalogo_aux and
        ''' returns v_count from the last table, or the exception message.
        ''' </summary>
        Public Function f_strInsertar_dis_obra_catalogo_aux(ByVal p_str_uid As String,
                                ByVal p_str_obra_catalogo_obra_obra As String,
                                ByVal p_str_obra_catalogo_obra_obra_codigo As String,
                                ByVal p_str_obra_catalogo_catalogo_catalogo As String,
                                ByVal p_str_obra_catalogo_catalogo_catalogo_codigo As String) As String
            Dim dts As New DataSet
            Dim l_str_msg As String = ""
            Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_dis_obra_catalogo_aux")
            cmdInsertar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmdInsertar, "@p_obra_catalogo_obra_obra", DbType.String, p_str_obra_catalogo_obra_obra)
            m_db.AddInParameter(cmdInsertar, "@p_obra_catalogo_obra_obra_codigo", DbType.String, p_str_obra_catalogo_obra_obra_codigo)
            m_db.AddInParameter(cmdInsertar, "@p_obra_catalogo_catalogo_catalogo", DbType.String, p_str_obra_catalogo_catalogo_catalogo)
            m_db.AddInParameter(cmdInsertar, "@p_obra_catalogo_catalogo_catalogo_codigo", DbType.String, p_str_obra_catalogo_catalogo_catalogo_codigo)
            Try
                dts = m_db.ExecuteDataSet(cmdInsertar)
                l_str_msg = dts.Tables(dts.Tables.Count - 1).Rows(0).Item("v_count")
                dts.Dispose()
            Catch oExcepcion As Exception
                l_str_msg = oExcepcion.Message
            End Try
            Return l_str_msg
        End Function

        ''' <summary>
        ''' Makes the active links of one obra match the catalogo ids given, inside one transaction
        ''' on a new connection. It first deactivates every existing link of the obra, then
        ''' reactivates each one whose catalog is in the array and inserts the missing ones.
        ''' Example: existing links id 10 to catalog 3 and id 11 to catalog 5, with catalogo {5, 7}:
        ''' ids 10 and 11 are deactivated, id 11 is reactivated, and a new link to catalog 7 is
        ''' inserted.
        ''' </summary>
        Public Function f_str_actualizarXobra(ByVal catalogo() As Integer, ByVal p_int_idobra As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim dttObras As DataTable
            Dim l_str_errores As String = ""
            ' The using block disposes the connection and the transaction's connection context
            ' even when the work fails.
            Using m_cnx_db As DbConnection = m_db.CreateConnection()
                m_cnx_db.Open()
                ' Llama a BeginTransaction sobre la conexión
                Dim l_trn_db As DbTransaction = m_cnx_db.BeginTransaction()
                Try
                    ' The query opens its own database object and is not given l_trn_db, so it
                    ' reads outside the transaction; rows inserted later in this method are not in
                    ' dttObras.
                    dttObras = f_dttdis_obra_catalogos("[id_obra]=" & p_int_idobra, "", "id,[id_catalogo],active", p_str_eid)
                    ' Clearing the flag before the loop makes each f_strActivar call below
                    ' deactivate the row whose id is placed in a_int_id.
                    a_bol_active = False
                    For Each row As DataRow In dttObras.Rows
                        a_int_id = row.Item("id")
                        l_str_errores = l_str_errores & f_strActivar(l_trn_db)
                    Next
                    ' Because dttObras is not refreshed, a catalog id that appears twice in the
                    ' array and had no existing link is inserted twice.
                    For Each l_cat_id As Integer In catalogo
                        'Active o desactiva dependiendo si se encuentra
                        a_bol_active = False
                        ' The first row with a matching catalog is reactivated and the search
                        ' stops; a_bol_active left True then skips the insert below.
                        For Each row As DataRow In dttObras.Rows
                            If l_cat_id = row.Item("id_catalogo") Then
                                a_bol_active = True
                                a_int_id = row.Item("id")
                                l_str_errores = l_str_errores & f_strActivar(l_trn_db)
                                Exit For
                            End If
                        Next
                        'Insertar las que no se encuentren
                        If Not a_bol_active Then
                            ' The insert uses whatever cantidad, values and totals the instance
                            ' currently holds, together with the two keys set here.
                            a_int_id_obra = p_int_idobra
                            a_int_id_catalogo = l_cat_id
                            l_str_errores = l_str_errores & f_strInsertar(p_str_uid, p_str_eid, l_trn_db)
                        End If
                    Next
                    ' f_strActivar and f_strInsertar catch their own exceptions and return the
                    ' message, so a failed step is only appended to l_str_errores and the
                    ' transaction still commits. Only exceptions raised outside those calls, such
                    ' as one from the query, reach the rollback.
                    l_trn_db.Commit()
                Catch oExcepcion As Exception
                    ' Rollback en caso de excepción
                    Try
                        ' If Rollback itself throws, the append on the next line is skipped, so
                        ' only the rollback exception's type and message are recorded.
                        l_trn_db.Rollback()
                        l_str_errores = l_str_errores & oExcepcion.Message
                    Catch ex2 As Exception
                        ' Manejar cualquier error que pudiera haberse producido al hacer Rollback
                        l_str_errores = l_str_errores & "Rollback Exception Type: " & ex2.GetType().ToString()
                        l_str_errores = l_str_errores & " - Message: " & ex2.Message
                    End Try
                Finally
                    m_cnx_db.Close()
                End Try
            End Using
            Return l_str_errores
        End Function

        ''' <summary>
        ''' Same algorithm as f_str_actualizarXobra with the roles swapped: it syncs the links of
        ''' one catalogo to the array of obra ids, deactivating all, reactivating matches and
        ''' inserting the rest in one transaction.
        ''' </summary>
        Public Function f_str_actualizarXcatalogo(ByVal obra() As Integer, ByVal p_int_idcatalogo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim dttCatalogos As DataTable
            Dim l_str_errores As String = ""
            Using m_cnx_db As DbConnection = m_db.CreateConnection()
                m_cnx_db.Open()
                ' Llama a BeginTransaction sobre la conexión
                Dim l_trn_db As DbTransaction = m_cnx_db.BeginTransaction()
                Try
                    ' Filters by [id_catalogo] and asks for the id_obra column, which the matching
                    ' loop below compares against.
                    dttCatalogos = f_dttdis_obra_catalogos("[id_catalogo]=" & p_int_idcatalogo, "", "id,[id_obra],active", p_str_eid)
                    a_bol_active = False
                    For Each row As DataRow In dttCatalogos.Rows
                        a_int_id = row.Item("id")
                        l_str_errores = l_str_errores & f_strActivar(l_trn_db)
                    Next
                    ' Here l_cat_id holds an obra id taken from the obra array, not a catalog id.
                    For Each l_cat_id As Integer In obra
                        'Active o desactiva dependiendo si se encuentra
                        a_bol_active = False
                        For Each row As DataRow In dttCatalogos.Rows
                            If l_cat_id = row.Item("id_obra") Then
                                a_bol_active = True
                                a_int_id = row.Item("id")
                                l_str_errores = l_str_errores & f_strActivar(l_trn_db)
                                Exit For
                            End If
                        Next
                        'Insertar las que no se encuentren
                        If Not a_bol_active Then
                            a_int_id_catalogo = p_int_idcatalogo
                            a_int_id_obra = l_cat_id
                            l_str_errores = l_str_errores & f_strInsertar(p_str_uid, p_str_eid, l_trn_db)
                        End If
                    Next
                    ' As in f_str_actualizarXobra, errors returned by f_strActivar and
                    ' f_strInsertar do not stop the commit; they are only added to the returned
                    ' text.
                    l_trn_db.Commit()
                Catch oExcepcion As Exception
                    ' Rollback en caso de excepción
                    Try
                        l_trn_db.Rollback()
                        l_str_errores = l_str_errores & oExcepcion.Message
                    Catch ex2 As Exception
                        ' Manejar cualquier error que pudiera haberse producido al hacer Rollback
                        l_str_errores = l_str_errores & "Rollback Exception Type: " & ex2.GetType().ToString()
                        l_str_errores = l_str_errores & " - Message: " & ex2.Message
                    End Try
                Finally
                    m_cnx_db.Close()
                End Try
            End Using
            Return l_str_errores
        End Function
#End Region
    End Class
End Namespace
