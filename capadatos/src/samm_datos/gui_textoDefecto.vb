' Maps one default-text record to public editable fields (prefix a_) and private snapshot fields
' (prefix m_), and moves it to and from SQL Server through stored procedures called with the
' Enterprise Library Database object. The loading constructor fills both sets of fields from one
' row. f_strActualizar then compares each editable field with its snapshot and sends only the
' values that differ. Insert, update and activate report failure by returning the exception
' message, with an empty string for success. The loading constructor, the listing functions and
' f_str_enlazarAuxiliares throw wrapped exceptions instead. The shared functions build their own
' Database and use no instance state.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
    <Serializable()>
    Public Class gui_textoDefecto
        ''' <summary>
        ''' Editable values that callers read and change; f_strInsertar, f_strActualizar and
        ''' f_strActivar take what they send from these fields.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_textoDefecto As String = ""
        Public a_str_textoDefecto_codigo As String = ""
        Public a_str_Texto As String = ""
        Public a_int_id_campoTexto As Integer = 0
        Public a_str_campoTexto_aux As String = ""
        ''' <summary>
        ''' Snapshot of the values as last read by the loading constructor. f_strActualizar compares
        ''' the editable fields against these, and no method here refreshes them after a write.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_textoDefecto As String = ""
        Private m_str_textoDefecto_codigo As String = ""
        Private m_str_Texto As String = ""
        Private m_int_id_campoTexto As Integer = 0
        Private m_str_campoTexto_aux As String = ""
        ''' <summary>
        ''' uid and eid are set only by the loading constructor or by f_strInsertar; the getters
        ''' below return empty strings otherwise.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id supplied to the constructor; every write sends it as the modifying user, and
        ''' f_strInsertar also sends it as the creating user.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' The database handle is not serialized, so after deserialization m_db is Nothing. The
        ''' instance methods re-create it when it is Nothing.
        ''' </summary>
        <NonSerialized()>
        Private m_db As Database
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
        ''' Builds an empty record with default field values and no database read, ready for the
        ''' caller to fill and pass to f_strInsertar.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads the record with id p_id through reg_gui_textoDefecto and copies each non-null
        ''' column into both the editable field and its snapshot.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dtr_Lector As SqlDataReader = Nothing
            Dim dbc_Comando As DbCommand = m_db.GetSqlStringCommand("reg_gui_textoDefecto")
            dbc_Comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(dbc_Comando, "@p_id", DbType.Int32, p_id)
            Try
                dtr_Lector = m_db.ExecuteReader(dbc_Comando)
                ' Only the first row is read. If no row comes back, every field keeps its default
                ' (id 0) and no error is raised.
                If dtr_Lector.Read Then
                    ' A NULL column arrives as DBNull, so the type-name test skips it and the
                    ' field keeps its default. Setting both copies means a freshly loaded record
                    ' shows no pending change.
                    If dtr_Lector("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = dtr_Lector("id")
                        m_int_id = a_int_id
                    End If
                    If dtr_Lector("uid").GetType().ToString() <> "System.DBNull" Then
                        m_str_uid = dtr_Lector("uid")
                    End If
                    If dtr_Lector("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = dtr_Lector("eid")
                    End If
                    If dtr_Lector("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = dtr_Lector("active")
                        m_bol_active = a_bol_active
                    End If
                    If dtr_Lector("textoDefecto").GetType().ToString() <> "System.DBNull" Then
                        a_str_textoDefecto = dtr_Lector("textoDefecto")
                        m_str_textoDefecto = a_str_textoDefecto
                    End If
                    If dtr_Lector("textoDefecto_codigo").GetType().ToString() <> "System.DBNull" Then
                        a_str_textoDefecto_codigo = dtr_Lector("textoDefecto_codigo")
                        m_str_textoDefecto_codigo = a_str_textoDefecto_codigo
                    End If
                    If dtr_Lector("Texto").GetType().ToString() <> "System.DBNull" Then
                        a_str_Texto = dtr_Lector("Texto")
                        m_str_Texto = a_str_Texto
                    End If
                    If dtr_Lector("id_campoTexto").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_campoTexto = dtr_Lector("id_campoTexto")
                        m_int_id_campoTexto = a_int_id_campoTexto
                    End If
                End If
            Catch Ex As Exception
                If Not dtr_Lector Is Nothing Then
                    If Not dtr_Lector.IsClosed Then dtr_Lector.Close()
                End If
                ' Only the message is kept, prefixed with the class name; the original exception
                ' is not attached.
                Throw New Exception(Me.GetType().Name + "- New   : " + Ex.Message)
            Finally
                If Not dtr_Lector Is Nothing Then
                    If Not dtr_Lector.IsClosed Then dtr_Lector.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Sends the id, the changed fields and the modifying user to upd_gui_textoDefecto. It
        ''' returns an empty string on success or the exception message.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim int_id As Integer
            Dim str_Resultado As String = ""
            Dim Dbc_Comando As DbCommand
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dbc_Comando = m_db.GetSqlStringCommand("upd_gui_textoDefecto")
            Dbc_Comando.CommandType = CommandType.StoredProcedure
            ' The id is sent on every call, whether or not the record was loaded; a record built
            ' with the one-argument constructor still has id 0 here.
            m_db.AddInParameter(Dbc_Comando, "@p_id", DbType.Int32, a_int_id)
            ' Example: a record loaded with Texto "A" and edited to a_str_Texto "B" sends only
            ' @p_id, @p_Texto and @p_id_usuario_Modifico. The snapshots are not updated
            ' afterwards, so calling again resends the same change. a_str_campoTexto_aux is never
            ' sent.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(Dbc_Comando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_textoDefecto <> m_str_textoDefecto Then
                m_db.AddInParameter(Dbc_Comando, "@p_textoDefecto", DbType.String, a_str_textoDefecto)
            End If
            If a_str_textoDefecto_codigo <> m_str_textoDefecto_codigo Then
                m_db.AddInParameter(Dbc_Comando, "@p_textoDefecto_codigo", DbType.String, a_str_textoDefecto_codigo)
            End If
            If a_str_Texto <> m_str_Texto Then
                m_db.AddInParameter(Dbc_Comando, "@p_Texto", DbType.String, a_str_Texto)
            End If
            If a_int_id_campoTexto <> m_int_id_campoTexto Then
                m_db.AddInParameter(Dbc_Comando, "@p_id_campoTexto", DbType.Int32, a_int_id_campoTexto)
            End If
            m_db.AddInParameter(Dbc_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' When a transaction is supplied, the command joins it and committing or rolling
                ' back is left to the caller.
                If p_trn IsNot Nothing Then
                    int_id = m_db.ExecuteNonQuery(Dbc_Comando, p_trn)
                Else
                    int_id = m_db.ExecuteNonQuery(Dbc_Comando)
                End If
            Catch Ex As Exception
                ' The error is returned rather than thrown, so callers must check for a non-empty
                ' result.
                str_Resultado = Ex.Message
            End Try
            Return str_Resultado
        End Function

        ''' <summary>
        ''' Inserts a new row from the current editable values through ins_gui_textoDefecto and
        ''' stores the returned id in a_int_id.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim dtr_Lector As SqlDataReader = Nothing
            Dim dbc_Comando As DbCommand = m_db.GetSqlStringCommand("ins_gui_textoDefecto")
            Dim str_Resultado As String = ""
            ' uid and eid are stored before the command runs, so they stay set on the object even
            ' if the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            dbc_Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbc_Comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbc_Comando, "@p_eid", DbType.String, m_str_eid)
            ' Every text and id field is sent whatever its snapshot holds, but a_bol_active is not
            ' part of the insert.
            m_db.AddInParameter(dbc_Comando, "@p_textoDefecto", DbType.String, a_str_textoDefecto)
            m_db.AddInParameter(dbc_Comando, "@p_textoDefecto_codigo", DbType.String, a_str_textoDefecto_codigo)
            m_db.AddInParameter(dbc_Comando, "@p_Texto", DbType.String, a_str_Texto)
            m_db.AddInParameter(dbc_Comando, "@p_id_campoTexto", DbType.Int32, a_int_id_campoTexto)
            m_db.AddInParameter(dbc_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            'Se ejecuta el comando sql
            Try
                If p_trn IsNot Nothing Then
                    dtr_Lector = m_db.ExecuteReader(dbc_Comando, p_trn)
                Else
                    dtr_Lector = m_db.ExecuteReader(dbc_Comando)
                End If
                ' The procedure is expected to return a row with an id column. An empty result
                ' yields the fixed message instead of an exception. Because the snapshots keep
                ' their defaults, a later f_strActualizar treats every non-default field as
                ' changed, for example Texto "X" against "".
                If dtr_Lector.Read Then
                    a_int_id = dtr_Lector("id")
                Else
                    str_Resultado = "No se insertó el registro"
                End If
            Catch Ex As Exception
                str_Resultado = Ex.Message
            Finally
                If Not dtr_Lector Is Nothing Then
                    If Not dtr_Lector.IsClosed Then dtr_Lector.Close()
                End If
            End Try
            Return str_Resultado
        End Function

        ''' <summary>
        ''' Sends the current a_bol_active to act_gui_textoDefecto on every call, without comparing
        ''' it to the snapshot.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim int_id As Integer
            Dim str_Resultado As String = ""
            Dim Dbc_Comando As DbCommand
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dbc_Comando = m_db.GetSqlStringCommand("act_gui_textoDefecto")
            Dbc_Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(Dbc_Comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(Dbc_Comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(Dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    int_id = m_db.ExecuteNonQuery(Dbc_Comando, p_trn)
                Else
                    int_id = m_db.ExecuteNonQuery(Dbc_Comando)
                End If
            Catch Ex As Exception
                ' The message is prefixed with the class name so the caller can tell which
                ' operation failed.
                str_Resultado = Me.GetType().Name + " - f_strActivar : " + Ex.Message
            End Try
            Return str_Resultado
        End Function

        ''' <summary>
        ''' Shared form of f_strActivar for callers that only hold string values. CInt runs outside
        ''' the Try, so a non-numeric id throws instead of returning a message. A flag of "0" means
        ''' inactive; any other text, including "", means active. p_trn may be Nothing, which runs
        ''' the command without a transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As DbTransaction) As String
            Dim int_id As Integer
            Dim str_Resultado As String = ""
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim Dbc_Comando As DbCommand
            Dbc_Comando = db.GetSqlStringCommand("act_gui_textoDefecto")
            Dbc_Comando.CommandType = CommandType.StoredProcedure
            db.AddInParameter(Dbc_Comando, "@p_id", DbType.Int32, CInt(p_int_id))
            db.AddInParameter(Dbc_Comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(Dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If p_trn IsNot Nothing Then
                    int_id = db.ExecuteNonQuery(Dbc_Comando, p_trn)
                Else
                    int_id = db.ExecuteNonQuery(Dbc_Comando)
                End If
            Catch Ex As Exception
                str_Resultado = " - f_strActivarXID : " + Ex.Message
            End Try
            Return str_Resultado
        End Function

        Public Shared Function f_dttgui_textoDefectos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim dts_Datos As New DataSet
            Dim dbc_Comando As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                dbc_Comando = db.GetSqlStringCommand("sel_gui_textoDefectos")
            Else
                dbc_Comando = db.GetSqlStringCommand("sel_gui_textoDefectos_m")
                db.AddInParameter(dbc_Comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_Comando.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then
                db.AddInParameter(dbc_Comando, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(dbc_Comando, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(dbc_Comando, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                dts_Datos = db.ExecuteDataSet(dbc_Comando)
                ' The first result set is renamed so that consumers binding by table name see a
                ' stable name. If the procedure returns no result set, the index fails and is
                ' rethrown with the function name.
                dts_Datos.Tables(0).TableName = "gui_textoDefecto"
                Return dts_Datos.Tables(0)
            Catch Ex As Exception
                Throw New Exception("f_dttgui_textoDefectos : " + Ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same eid-based choice of procedure as f_dttgui_textoDefectos, but with no filter, order
        ''' or field parameters, for simple lists.
        ''' </summary>
        Public Shared Function f_dttListagui_textoDefectos(ByVal p_str_eid As String) As DataTable
            Dim dts_Datos As New DataSet
            Dim dbc_Comando As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                dbc_Comando = db.GetSqlStringCommand("lis_gui_textoDefectos")
            Else
                dbc_Comando = db.GetSqlStringCommand("lis_gui_textoDefectos_m")
                db.AddInParameter(dbc_Comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbc_Comando.CommandType = CommandType.StoredProcedure
            Try
                dts_Datos = db.ExecuteDataSet(dbc_Comando)
                dts_Datos.Tables(0).TableName = "gui_textoDefecto"
                Return dts_Datos.Tables(0)
            Catch Ex As Exception
                Throw New Exception(" - f_dttListagui_textoDefectos : " + Ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Fills a_str_campoTexto_aux for the current a_int_id from reg_gui_textoDefecto_aux. It
        ''' assumes a_int_id is already set by loading or inserting.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim dts_datos As New DataSet
            Dim dbc_Comando As DbCommand = m_db.GetSqlStringCommand("reg_gui_textoDefecto_aux")
            dbc_Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbc_Comando, "@p_id", DbType.Int32, a_int_id)
            Try
                dts_datos = m_db.ExecuteDataSet(dbc_Comando)
                ' The value is taken only when exactly one table with exactly one row comes back.
                ' Otherwise a_str_campoTexto_aux keeps its previous value.
                If dts_datos.Tables.Count = 1 AndAlso dts_datos.Tables(0).Rows.Count = 1 Then
                    a_str_campoTexto_aux = dts_datos.Tables(0).Rows(0).Item("campoTexto")
                End If
            Catch Ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + Ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Runs ins_gui_textoDefecto_aux with the caller's uid and text values and returns the
        ''' v_count column. On failure it returns the exception message through the same string, so
        ''' callers must tell a count from an error by content.
        ''' </summary>
        Public Function f_strActualizar_gui_textoDefecto_aux(p_str_uid As String, p_str_textoDefecto As String, p_str_textoDefecto_codigo As String, p_str_textoDefecto_campoTexto_campoTexto As String, p_str_textoDefecto_campoTexto_campoTexto_codigo As String) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim dts_Datos As New DataSet
            Dim v_count As String = ""
            Dim dbc_Comando As DbCommand = m_db.GetSqlStringCommand("ins_gui_textoDefecto_aux")
            dbc_Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbc_Comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbc_Comando, "@p_textoDefecto", DbType.String, p_str_textoDefecto)
            m_db.AddInParameter(dbc_Comando, "@p_textoDefecto_codigo", DbType.String, p_str_textoDefecto_codigo)
            m_db.AddInParameter(dbc_Comando, "@p_textoDefecto_campoTexto_campoTexto", DbType.String, p_str_textoDefecto_campoTexto_campoTexto)
            m_db.AddInParameter(dbc_Comando, "@p_textoDefecto_campoTexto_campoTexto_codigo", DbType.String, p_str_textoDefecto_campoTexto_campoTexto_codigo)
            Try
                dts_Datos = m_db.ExecuteDataSet(dbc_Comando)
                ' Reads the first row of the last result set, so any earlier result sets from the
                ' procedure are ignored. A last table with no rows raises an exception here, and
                ' its message becomes the return value.
                v_count = dts_Datos.Tables.Item(dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
                dts_Datos.Dispose()
            Catch Ex As Exception
                v_count = Ex.Message
            End Try
            Return v_count
        End Function
        ''' <summary>
        ''' Performs the same steps as f_strActualizar_gui_textoDefecto_aux: it uses the same
        ''' procedure and parameters and reads v_count from the last result set, returning the
        ''' exception message on failure.
        ''' </summary>
        Public Function f_strInsertar_gui_textoDefecto_aux(p_str_uid As String, p_str_textoDefecto As String, p_str_textoDefecto_codigo As String, p_str_textoDefecto_campoTexto_campoTexto As String, p_str_textoDefecto_campoTexto_campoTexto_codigo As String) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim dts_Datos As New DataSet
            Dim v_count As String = ""
            Dim dbc_Comando As DbCommand = m_db.GetSqlStringCommand("ins_gui_textoDefecto_aux")
            dbc_Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbc_Comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbc_Comando, "@p_textoDefecto", DbType.String, p_str_textoDefecto)
            m_db.AddInParameter(dbc_Comando, "@p_textoDefecto_codigo", DbType.String, p_str_textoDefecto_codigo)
            m_db.AddInParameter(dbc_Comando, "@p_textoDefecto_campoTexto_campoTexto", DbType.String, p_str_textoDefecto_campoTexto_campoTexto)
            m_db.AddInParameter(dbc_Comando, "@p_textoDefecto_campoTexto_campoTexto_codigo", DbType.String, p_str_textoDefecto_campoTexto_campoTexto_codigo)
            Try
                dts_Datos = m_db.ExecuteDataSet(dbc_Comando)
                v_count = dts_Datos.Tables.Item(dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
                dts_Datos.Dispose()
            Catch Ex As Exception
                v_count = Ex.Message
            End Try
            Return v_count
        End Function
    End Class
End Namespace
