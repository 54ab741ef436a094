' Reads and writes one contract-type row through stored procedures on an Enterprise Library
' Database, and offers shared queries that return lists of such rows as DataTables. The loading
' constructor fills both the editable a_ fields and the m_ snapshot. f_strInsertar and
' f_strActualizar push a_ values to the database and then copy them into the snapshot, so the two
' stay paired across calls. Update, insert and activation return an empty string on success or the
' exception text on failure, and can join a caller's DbTransaction. The constructor and the query
' methods throw instead, with a message naming the method.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Public a_ fields hold the values callers edit; private m_ fields keep the values as loaded
    ''' or last saved. f_strActualizar compares the two and sends only the fields that differ.
    ''' </summary>
    <Serializable()> _
    Public Class cnt_tipoContrato
        ' PUBLIC VARIABLES 
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_tipoContrato As String = ""
        Public a_str_tipoContrato_codigo As String = ""

        ' PRIVATE VARIABLES
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_tipoContrato As String = ""
        Private m_str_tipoContrato_codigo As String = ""
        ''' <summary>
        ''' Set only by the loading constructor or by f_strInsertar. No public setter exists, so
        ''' f_str_getUid returns an empty string for an instance made with the one-argument
        ''' constructor until it is inserted.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""

        ''' <summary>
        ''' Set once by either constructor. It is sent as the modifying user on update and
        ''' activation, and as both creator and modifier on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' Not serialized, so after deserialization m_db is Nothing. Every instance method
        ''' recreates it before use.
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

        ''' <summary>
        ''' Opens the database handle but loads nothing. a_int_id stays 0 until f_strInsertar
        ''' assigns the new id.
        ''' </summary>
        Public Sub New( _
                        ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        Public Sub New(ByVal p_id As Integer, _
                        ByVal p_int_idUsuarioModifico As Integer)
            ' Runs reg_cnt_tipoContrato for p_id and reads at most the first row. If no row comes
            ' back, every field keeps its default: id 0, active True and empty strings.
            m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            Dim dtr_results As System.Data.SqlClient.SqlDataReader = Nothing

            Dim db_comand As Common.DbCommand
            db_comand = m_db.GetSqlStringCommand("reg_cnt_tipoContrato")
            db_comand.CommandType = CommandType.StoredProcedure

            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(db_comand, "@p_id", DbType.Int32, p_id)

            Try
                dtr_results = m_db.ExecuteReader(db_comand)

                If (dtr_results.Read()) Then

                    ' The DBNull test compares the runtime type name. A NULL column therefore
                    ' leaves both the a_ and m_ values at their defaults instead of failing the
                    ' cast.
                    If (Not dtr_results("id").GetType().ToString() = "System.DBNull") Then
                        a_int_id = CType(dtr_results("id"), Integer)
                        m_int_id = a_int_id
                    End If
                    If (Not dtr_results("uid").GetType().ToString() = "System.DBNull") Then
                        m_str_uid = CType(dtr_results("uid"), String)
                    End If
                    If (Not dtr_results("eid").GetType().ToString() = "System.DBNull") Then
                        m_str_eid = CType(dtr_results("eid"), String)
                    End If
                    If (Not dtr_results("active").GetType().ToString() = "System.DBNull") Then
                        a_bol_active = CType(dtr_results("active"), Boolean)
                        m_bol_active = a_bol_active
                    End If
                    If (Not dtr_results("tipoContrato").GetType().ToString() = "System.DBNull") Then
                        a_str_tipoContrato = CType(dtr_results("tipoContrato"), String)
                        m_str_tipoContrato = a_str_tipoContrato
                    End If
                    If (Not dtr_results("tipoContrato_codigo").GetType().ToString() = "System.DBNull") Then
                        a_str_tipoContrato_codigo = CType(dtr_results("tipoContrato_codigo"), String)
                        m_str_tipoContrato_codigo = a_str_tipoContrato_codigo
                    End If
                End If
            Catch Excep As Exception
                ' se cierra el DataReader
                If (Not dtr_results Is Nothing) Then
                    ' The reader is closed here before rethrowing, and Finally also runs
                    ' afterwards. The IsClosed test keeps that second pass from closing it twice.
                    If (Not dtr_results.IsClosed) Then
                        dtr_results.Close()
                    End If
                End If
                ' Only the message text is carried over into the new exception. The original
                ' exception is not attached as its inner exception.
                Throw (New Exception(Me.GetType().Name + "- New   : " + Excep.Message))
            Finally
                ' se cierra el DataReader
                If (Not dtr_results Is Nothing) Then
                    If (Not dtr_results.IsClosed) Then
                        dtr_results.Close()
                    End If
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim li_resultado As Integer
            Dim ls_mensaje As String = ""

            Dim db_comand As Common.DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            End If
            db_comand = m_db.GetSqlStringCommand("upd_cnt_tipoContrato")
            db_comand.CommandType = CommandType.StoredProcedure

            ' @p_id and @p_id_usuario_Modifico are always sent, and the row is chosen by a_int_id,
            ' not m_int_id. For example, if a row loaded with active True, "A" and "X" has only
            ' a_str_tipoContrato changed to "B", the command carries just @p_id, @p_tipoContrato
            ' and the user id.
            m_db.AddInParameter(db_comand, "@p_id", DbType.Int32, a_int_id)
            ' Parameters for unchanged fields are left out so the procedure keeps the stored
            ' values. The m_ snapshot is refreshed after a successful call, so calling again
            ' sends only the fields changed since then.
            If (Not a_bol_active = m_bol_active) Then
                m_db.AddInParameter(db_comand, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If (Not a_str_tipoContrato = m_str_tipoContrato) Then
                m_db.AddInParameter(db_comand, "@p_tipoContrato", DbType.String, a_str_tipoContrato)
            End If
            If (Not a_str_tipoContrato_codigo = m_str_tipoContrato_codigo) Then
                m_db.AddInParameter(db_comand, "@p_tipoContrato_codigo", DbType.String, a_str_tipoContrato_codigo)
            End If

            m_db.AddInParameter(db_comand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' A supplied transaction makes the command run on that transaction's connection.
                ' Otherwise the Database object opens its own connection for this call.
                If (Not p_trn Is Nothing) Then
                    li_resultado = m_db.ExecuteNonQuery(db_comand, p_trn)
                Else
                    li_resultado = m_db.ExecuteNonQuery(db_comand)
                End If
                ' The snapshot is refreshed whenever ExecuteNonQuery does not throw. The
                ' affected-row count in li_resultado is not checked, so a call that matched no row
                ' still counts as saved.
                m_bol_active = a_bol_active
                m_str_tipoContrato = a_str_tipoContrato
                m_str_tipoContrato_codigo = a_str_tipoContrato_codigo
            Catch Excep As Exception
                ls_mensaje = Excep.Message
            End Try
            Return ls_mensaje
        End Function

        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            End If
            Dim dtr_results As System.Data.SqlClient.SqlDataReader = Nothing

            Dim db_comand As Common.DbCommand
            db_comand = m_db.GetSqlStringCommand("ins_cnt_tipoContrato")
            Dim ls_mensaje As String = ""

            ' uid and eid are stored before the call runs. They stay on the instance even if the
            ' insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            db_comand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(db_comand, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(db_comand, "@p_eid", DbType.String, m_str_eid)

            ' The active flag is not sent on insert. m_bol_active also keeps its earlier value, so
            ' a later f_strActualizar sends @p_active if a_bol_active differs from it.
            m_db.AddInParameter(db_comand, "@p_tipoContrato", DbType.String, a_str_tipoContrato)
            m_db.AddInParameter(db_comand, "@p_tipoContrato_codigo", DbType.String, a_str_tipoContrato_codigo)

            ' The same user id is sent as both creator and modifier.
            m_db.AddInParameter(db_comand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(db_comand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If (Not p_trn Is Nothing) Then
                    dtr_results = m_db.ExecuteReader(db_comand, p_trn)
                Else
                    dtr_results = m_db.ExecuteReader(db_comand)
                End If

                ' The procedure must return a row whose first "id" column holds the new key. With
                ' no row, a_int_id is left unchanged and the fixed message is returned. A NULL id
                ' fails the cast and its exception text is returned instead.
                If (dtr_results.Read()) Then
                    ' a_int_id receives the new id and the m_ snapshot takes the inserted values,
                    ' so a later f_strActualizar sends every a_ field that differs from them.
                    a_int_id = CType(dtr_results("id"), Integer)
                    m_int_id = a_int_id
                    m_str_tipoContrato = a_str_tipoContrato
                    m_str_tipoContrato_codigo = a_str_tipoContrato_codigo
                Else
                    ls_mensaje = "No se insertó el registro"
                End If
            Catch Excep As Exception
                ls_mensaje = Excep.Message
            Finally
                If (Not dtr_results Is Nothing) Then
                    If (Not dtr_results.IsClosed) Then
                        dtr_results.Close()
                    End If
                End If
            End Try
            Return ls_mensaje
        End Function

        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim li_resultado As Integer
            Dim ls_mensaje As String = ""

            Dim db_comand As Common.DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            End If
            db_comand = m_db.GetSqlStringCommand("act_cnt_tipoContrato")
            db_comand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(db_comand, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(db_comand, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(db_comand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If (Not p_trn Is Nothing) Then
                    li_resultado = m_db.ExecuteNonQuery(db_comand, p_trn)
                Else
                    li_resultado = m_db.ExecuteNonQuery(db_comand)
                End If
            Catch Excep As Exception
                ' Errors here are prefixed with the class name. The shared f_strActivarXID
                ' prefixes only its own method name.
                ls_mensaje = Me.GetType.Name + " - f_strActivar : " + Excep.Message
            End Try
            Return ls_mensaje
        End Function

        ''' <summary>
        ''' Works without an instance, taking the id and flag as strings, which suits values coming
        ''' straight from a grid or request.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim li_resultado As Integer
            Dim ls_mensaje As String = ""
            Dim db As Database = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())

            Dim db_comand As Common.DbCommand
            db_comand = db.GetSqlStringCommand("act_cnt_tipoContrato")
            db_comand.CommandType = CommandType.StoredProcedure

            ' CInt runs before the Try block. An id string it cannot convert, such as "abc",
            ' throws to the caller instead of being returned as a message.
            db.AddInParameter(db_comand, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive. "1", "" and "false" all map to True.
            db.AddInParameter(db_comand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(db_comand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If (Not p_trn Is Nothing) Then
                    li_resultado = db.ExecuteNonQuery(db_comand, p_trn)
                Else
                    li_resultado = db.ExecuteNonQuery(db_comand)
                End If
            Catch Excep As Exception
                ls_mensaje = " - f_strActivarXID : " + Excep.Message
            End Try
            Return ls_mensaje
        End Function

        Public Shared Function f_dttcnt_tipoContratos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As System.Data.DataTable
            Dim dts_datos As DataSet = New DataSet()
            Dim db_comand As Common.DbCommand
            Dim db As Database = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())

            If (p_str_eid = "") Then
                db_comand = db.GetSqlStringCommand("sel_cnt_tipoContratos")
            Else
                db_comand = db.GetSqlStringCommand("sel_cnt_tipoContratos_m")
                db.AddInParameter(db_comand, "@p_eid", DbType.String, p_str_eid)
            End If
            db_comand.CommandType = CommandType.StoredProcedure

            ' Filter, order and field list are added only when non-empty, so the procedure's own
            ' parameter defaults apply otherwise. Nothing is treated the same as an empty string
            ' here.
            If (p_str_filtro <> "") Then
                db.AddInParameter(db_comand, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If (p_str_orden <> "") Then
                db.AddInParameter(db_comand, "@p_orden", DbType.String, p_str_orden)
            End If
            If (p_str_campos <> "") Then
                db.AddInParameter(db_comand, "@p_campos", DbType.String, p_str_campos)
            End If

            Try
                dts_datos = db.ExecuteDataSet(db_comand)
                ' Only the first result table is returned, renamed cnt_tipoContrato. If the
                ' procedure returns no table, the index error is caught and rethrown with this
                ' method's name.
                dts_datos.Tables(0).TableName = "cnt_tipoContrato"
                Return dts_datos.Tables(0)
            Catch Excep As Exception
                Throw (New Exception("f_dttcnt_tipoContratos : " + Excep.Message))
            End Try
        End Function

        ''' <summary>
        ''' Uses the same empty-eid switch as f_dttcnt_tipoContratos but takes no filter, order or
        ''' field arguments.
        ''' </summary>
        Public Shared Function f_dttListacnt_tipoContratos(ByVal p_str_eid As String) As System.Data.DataTable
            Dim dts_datos As DataSet = New DataSet()
            Dim db_comand As Common.DbCommand
            Dim db As Database = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())

            If (p_str_eid = "") Then
                db_comand = db.GetSqlStringCommand("lis_cnt_tipoContratos")
            Else
                db_comand = db.GetSqlStringCommand("lis_cnt_tipoContratos_m")
                db.AddInParameter(db_comand, "@p_eid", DbType.String, p_str_eid)
            End If

            db_comand.CommandType = CommandType.StoredProcedure

            Try
                dts_datos = db.ExecuteDataSet(db_comand)
                dts_datos.Tables(0).TableName = "cnt_tipoContrato"
                Return dts_datos.Tables(0)
            Catch Excep As Exception
                Throw (New Exception(" - f_dttListacnt_tipoContratos : " + Excep.Message))
            End Try
        End Function

        ''' <summary>
        ''' Runs the auxiliary read for the current a_int_id. Any database error is rethrown with
        ''' the class and method name.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim dts_datos As DataSet = New DataSet()

            Dim db_comand As Common.DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            End If
            db_comand = m_db.GetSqlStringCommand("reg_cnt_tipoContrato_aux")
            db_comand.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(db_comand, "@p_id", DbType.Int32, a_int_id)
            Try
                dts_datos = m_db.ExecuteDataSet(db_comand)
                If ((dts_datos.Tables.Count = 1) _
                    AndAlso (dts_datos.Tables(0).Rows.Count = 1)) Then

                End If
            Catch Excep As Exception
                Throw (New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + Excep.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Lists the contract rows linked to this contract type through Me.a_int_id, so it needs a
        ''' loaded or inserted instance. An empty eid selects the unscoped procedure, as in the
        ''' shared list methods.
        ''' </summary>
        Public Function f_dtt_contratos(ByVal p_str_eid As String) As System.Data.DataTable
            Dim dts_datos As DataSet = New DataSet()
            Dim db_comand As Common.DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            End If
            If (p_str_eid = "") Then
                db_comand = m_db.GetSqlStringCommand("sel_cnt_contratosXtipoContrato")
            Else
                db_comand = m_db.GetSqlStringCommand("sel_cnt_contratosXtipoContrato_m")
                m_db.AddInParameter(db_comand, "@p_eid", DbType.String, p_str_eid)
            End If

            db_comand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(db_comand, "@p_id_tipoContrato", DbType.Int32, Me.a_int_id)

            Try
                dts_datos = m_db.ExecuteDataSet(db_comand)
                ' The result table is given the same name cnt_tipoContrato as the type lists, even
                ' though it holds contract rows.
                dts_datos.Tables(0).TableName = "cnt_tipoContrato"
                Return dts_datos.Tables(0)
            Catch Excep As Exception
                Throw (New Exception(Me.GetType.Name + " - f_dttcontrato : " + Excep.Message))
            End Try
        End Function

        ''' <summary>
        ''' Builds the same command as f_strInsertar_cnt_tipoContrato_aux, from explicit arguments
        ''' instead of the a_ fields, and sends no user id.
        ''' </summary>
        Public Function f_strActualizar_cnt_tipoContrato_aux( _
            ByVal p_str_uid As String, ByVal p_str_tipoContrato As String, ByVal p_str_tipoContrato_codigo As String _
        ) As String
            Dim dts_datos As DataSet = New DataSet()
            Dim ls_mensaje As String = ""
            Dim db_comand As Common.DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            End If
            db_comand = m_db.GetSqlStringCommand("ins_cnt_tipoContrato_aux")
            db_comand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(db_comand, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(db_comand, "@p_tipoContrato", DbType.String, p_str_tipoContrato)
            m_db.AddInParameter(db_comand, "@p_tipoContrato_codigo", DbType.String, p_str_tipoContrato_codigo)

            Try
                dts_datos = m_db.ExecuteDataSet(db_comand)
                ' The value comes from the last table the procedure returns, row 0, column
                ' v_count, converted to a string. If that table has no rows, the index error is
                ' caught and its message is returned. A caller cannot tell a count from an error
                ' by type alone.
                ls_mensaje = CStr(dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count"))
                dts_datos.Dispose()
            Catch Excep As Exception
                ls_mensaje = Excep.Message
            End Try
            Return ls_mensaje
        End Function

        ''' <summary>
        ''' Runs ins_cnt_tipoContrato_aux with the given uid, name and code, not the instance
        ''' fields, so a_ and m_ values are left untouched.
        ''' </summary>
        Public Function f_strInsertar_cnt_tipoContrato_aux( _
            ByVal p_str_uid As String, ByVal p_str_tipoContrato As String, ByVal p_str_tipoContrato_codigo As String _
        ) As String
            Dim dts_datos As DataSet = New DataSet()
            Dim ls_mensaje As String = ""
            Dim db_comand As Common.DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            End If
            db_comand = m_db.GetSqlStringCommand("ins_cnt_tipoContrato_aux")
            db_comand.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(db_comand, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(db_comand, "@p_tipoContrato", DbType.String, p_str_tipoContrato)
            m_db.AddInParameter(db_comand, "@p_tipoContrato_codigo", DbType.String, p_str_tipoContrato_codigo)

            Try
                dts_datos = m_db.ExecuteDataSet(db_comand)
                ' On success the result is v_count from the first row of the last result table.
                ' The DataSet is disposed only on that path, and on failure the exception message
                ' is returned in its place.
                ls_mensaje = CStr(dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count"))
                dts_datos.Dispose()
            Catch Excep As Exception
                ls_mensaje = Excep.Message
            End Try
            Return ls_mensaje
        End Function

    End Class
End Namespace
