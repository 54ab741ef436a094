' Maps rows of the ter_contacto_sucursal link between a contacto and a sucursal onto a
' serializable object, and runs every database command as a stored procedure through Enterprise
' Library's Database. Shared functions return filtered or listed rows as a DataTable renamed
' ter_contacto_sucursal. An instance is either created empty for insertion or loaded by id;
' callers then edit its public a_ fields, which are compared with private m_ copies so that an
' update sends only the changed columns. Insert, update and activate report failure as returned
' message text rather than exceptions, with an empty string meaning success, and can join a
' caller's DbTransaction. The two actualizarX methods combine a query, activation and insertion in
' one transaction so that the active links of one contacto or one sucursal match a given id list.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common


Namespace capadatos.samm_datos
    ''' <summary>
    ''' The Database handle is marked NonSerialized, so a deserialized instance has no connection
    ''' until a write method rebuilds it.
    ''' </summary>
    <Serializable()> _
    Public Class ter_contacto_sucursal

        'atributos de la clase
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_contacto_sucursal As String = ""
        Public a_int_id_contacto As Integer = 0
        ''' <summary>
        ''' The two _aux strings are filled only by f_str_enlazarAuxiliares and are never sent by
        ''' any write method.
        ''' </summary>
        Public a_str_contacto_aux As String = ""
        Public a_int_id_sucursal As Integer = 0
        Public a_str_sucursal_aux As String = ""
        ''' <summary>
        ''' The m_ copies are the snapshot taken by the loading constructor. f_strActualizar
        ''' compares the a_ fields against them. No write method refreshes them, so later
        ''' comparisons are still made against the loaded values.
        ''' </summary>
        Dim m_int_id As Integer = 0
        Dim m_bol_active As Boolean = True
        Dim m_str_contacto_sucursal As String = ""
        Dim m_int_id_contacto As Integer = 0
        Dim m_str_contacto_aux As String = ""
        Dim m_int_id_sucursal As Integer = 0
        Dim m_str_sucursal_aux As String = ""
        ''' <summary>
        ''' uid and eid come either from the loaded row or from the arguments of f_strInsertar, and
        ''' are exposed read-only through the getters below.
        ''' </summary>
        Dim m_str_uid As String = ""
        Dim m_str_eid As String = ""
        ''' <summary>
        ''' The user id is fixed at construction. It is sent as the modifier on every instance write
        ''' and as both creator and modifier on insert.
        ''' </summary>
        Dim m_int_id_usuario_modifico As Integer = 0

        ' variable para la conexión a la base de datos
        <NonSerialized()> Dim m_db As Database

        ''' <summary>
        ''' Always calls the _m procedure, unlike f_dttter_contacto_sucursales, which switches
        ''' procedures on eid. It returns the first result table renamed ter_contacto_sucursal.
        ''' </summary>
        Public Shared Function f_dttter_contacto_sucursal(ByVal p_str_filtro As String, _
                                ByVal p_str_orden As String, _
                                ByVal p_str_eid As String) As DataTable
            Dim lds_dataset As New DataSet
            Dim ldb_command As Common.DbCommand

            ' crea una instancia a la base de datos
            Dim ldb_database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            ldb_command = ldb_database.GetSqlStringCommand("sel_ter_contacto_sucursal_m")
            ' @p_eid is added only for a non-empty eid. Otherwise the procedure is called without
            ' it, and its own default for that parameter applies.
            If p_str_eid <> "" Then
                ldb_database.AddInParameter(ldb_command, "@p_eid", DbType.String, p_str_eid)
            End If

            ldb_command.CommandType = CommandType.StoredProcedure
            ' Empty filter or order strings are not sent at all, so the procedure falls back to
            ' its own defaults instead of receiving an empty value.
            If p_str_filtro <> "" Then
                ldb_database.AddInParameter(ldb_command, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                ldb_database.AddInParameter(ldb_command, "@p_orden", DbType.String, p_str_orden)
            End If
            Try
                'ejecuto el comando, lo lleno en el ds
                lds_dataset = ldb_database.ExecuteDataSet(ldb_command)
                lds_dataset.Tables(0).TableName = "ter_contacto_sucursal"
                'retorno la tabla
                Return lds_dataset.Tables(0)

            Catch ex As Exception
                ' Only the message text of the failure is carried into the new exception. The
                ' original exception is not attached as InnerException.
                Throw New Exception("f_dttter_contacto_sucursales : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' These getters give read-only access to values that have no public a_ field.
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
        ''' Creates an unloaded instance for insertion. Because its m_ snapshot holds the defaults,
        ''' f_strActualizar on it would send every a_ field that differs from those defaults.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads one row by id through reg_ter_contacto_sucursal. Each non-null column is copied
        ''' into both its a_ field and its m_ copy, so the object starts with no pending changes.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            'Se carga la conexión
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            'se crea data reader
            Dim ldtr_reader As Data.SqlClient.SqlDataReader = Nothing
            'variable de comando
            Dim ldb_comando As Common.DbCommand
            ldb_comando = m_db.GetSqlStringCommand("reg_ter_contacto_sucursal")
            ldb_comando.CommandType = CommandType.StoredProcedure
            'inicializar
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(ldb_comando, "@p_id", DbType.Int32, p_id)
            Try
                ldtr_reader = m_db.ExecuteReader(ldb_comando)
                ' Only the first row is read. If the id matches nothing, every field keeps its
                ' default and a_int_id stays 0, and no error is raised.
                If ldtr_reader.Read() Then
                    ' A null column is detected by the runtime type name of the value. The field
                    ' then keeps its default, and the a_ and m_ values stay equal.
                    If ldtr_reader("id").GetType.ToString <> "System.DBNull" Then
                        a_int_id = ldtr_reader("id")
                        m_int_id = a_int_id
                    End If
                    If ldtr_reader("uid").GetType.ToString <> "System.DBNull" Then
                        m_str_uid = ldtr_reader("uid")
                    End If
                    If ldtr_reader("eid").GetType.ToString <> "System.DBNull" Then
                        m_str_eid = ldtr_reader("eid")
                    End If
                    If ldtr_reader("active").GetType.ToString <> "System.DBNull" Then
                        a_bol_active = ldtr_reader("active")
                        m_bol_active = a_bol_active
                    End If
                    If ldtr_reader("contacto_sucursal").GetType.ToString <> "System.DBNull" Then
                        a_str_contacto_sucursal = ldtr_reader("contacto_sucursal")
                        m_str_contacto_sucursal = a_str_contacto_sucursal
                    End If
                    If ldtr_reader("id_contacto").GetType.ToString <> "System.DBNull" Then
                        a_int_id_contacto = ldtr_reader("id_contacto")
                        m_int_id_contacto = a_int_id_contacto
                    End If
                    If ldtr_reader("id_sucursal").GetType.ToString <> "System.DBNull" Then
                        a_int_id_sucursal = ldtr_reader("id_sucursal")
                        m_int_id_sucursal = a_int_id_sucursal
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before the wrapped exception is thrown. The IsClosed check
                ' in Finally keeps it from being closed a second time.
                If Not ldtr_reader Is Nothing Then
                    If Not ldtr_reader.IsClosed Then ldtr_reader.Close()
                End If
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If Not ldtr_reader Is Nothing Then
                    If Not ldtr_reader.IsClosed Then ldtr_reader.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Sends an update of the row keyed by a_int_id with only the changed columns. It returns
        ''' an empty string on success or the exception message on failure, and runs inside p_trn
        ''' when one is given.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim li_resultado As Integer
            Dim lstr_resultado As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim ldb_comando As Common.DbCommand = m_db.GetSqlStringCommand("upd_ter_contacto_sucursal")
            ldb_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(ldb_comando, "@p_id", DbType.Int32, a_int_id)
            ' A column is sent only when its a_ value differs from the loaded m_ value. Example:
            ' the row was loaded with active True, and the caller sets a_bol_active to False. The
            ' command then carries only @p_id, @p_active and @p_id_usuario_Modifico, and the
            ' procedure's defaults cover the rest.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(ldb_comando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_contacto_sucursal <> m_str_contacto_sucursal Then
                m_db.AddInParameter(ldb_comando, "@p_contacto_sucursal", DbType.String, a_str_contacto_sucursal)
            End If
            If a_int_id_contacto <> m_int_id_contacto Then
                m_db.AddInParameter(ldb_comando, "@p_id_contacto", DbType.Int32, a_int_id_contacto)
            End If
            If a_int_id_sucursal <> m_int_id_sucursal Then
                m_db.AddInParameter(ldb_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
            End If
            ' The modifying user is always sent, even when no column changed.
            m_db.AddInParameter(ldb_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    li_resultado = m_db.ExecuteNonQuery(ldb_comando, p_trn)
                Else
                    li_resultado = m_db.ExecuteNonQuery(ldb_comando)
                End If
            Catch ex As Exception
                ' The failure is returned as text rather than thrown. The transactional callers
                ' rely on this when they concatenate results and roll back if the total is
                ' non-empty.
                lstr_resultado = ex.Message
            End Try
            Return lstr_resultado
        End Function

        ''' <summary>
        ''' Inserts a new link from the current a_ values and stores the generated key in a_int_id.
        ''' It returns an empty string on success, a fixed message if no row comes back, or the
        ''' exception message.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, _
                       ByVal p_str_eid As String, _
           Optional ByVal p_trn As DbTransaction = Nothing) As String

            ' m_db is not serialized, so after deserialization it is Nothing. This method,
            ' f_strActualizar and f_strActivar rebuild it.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            'se crea data reader
            Dim ldtr_reader As Data.SqlClient.SqlDataReader = Nothing
            'variable de comando
            Dim ldb_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_ter_contacto_sucursal")
            Dim lstr_resultado As String = ""
            ' The uid and eid passed in are kept on the instance, so later f_str_getUid and
            ' f_str_getEid calls return the values used for this insert.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            ldb_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(ldb_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(ldb_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(ldb_comando, "@p_contacto_sucursal", DbType.String, a_str_contacto_sucursal)
            m_db.AddInParameter(ldb_comando, "@p_id_contacto", DbType.Int32, a_int_id_contacto)
            m_db.AddInParameter(ldb_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
            ' The same user id fills both the creator and the modifier columns of the new row.
            m_db.AddInParameter(ldb_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(ldb_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    ldtr_reader = m_db.ExecuteReader(ldb_comando, p_trn)
                Else
                    ldtr_reader = m_db.ExecuteReader(ldb_comando)
                End If
                ' The procedure is expected to return the new key in an id column of its first
                ' row. m_int_id is not updated, so only a_int_id reflects the insert.
                If ldtr_reader.Read Then
                    a_int_id = ldtr_reader("id")
                Else
                    ' No returned row is treated as a failed insert, even though no exception
                    ' occurred.
                    lstr_resultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                lstr_resultado = ex.Message
            Finally
                If Not ldtr_reader Is Nothing Then
                    If Not ldtr_reader.IsClosed Then ldtr_reader.Close()
                End If
            End Try
            Return lstr_resultado
        End Function

        ''' <summary>
        ''' Sets the active flag of the row keyed by a_int_id. It always sends a_bol_active without
        ''' comparing it to the snapshot. The actualizarX methods toggle a_bol_active and a_int_id
        ''' before each call.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim li_resultado As Integer
            Dim lstr_resultado As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim ldb_comando As Common.DbCommand = m_db.GetSqlStringCommand("act_ter_contacto_sucursal")
            ldb_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(ldb_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(ldb_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(ldb_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    li_resultado = m_db.ExecuteNonQuery(ldb_comando, p_trn)
                Else
                    li_resultado = m_db.ExecuteNonQuery(ldb_comando)
                End If
            Catch ex As Exception
                ' The message is prefixed with the class name, so errors from a batch of calls can
                ' still be told apart once concatenated.
                lstr_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return lstr_resultado
        End Function

        ''' <summary>
        ''' A shared variant of f_strActivar that takes the id and the flag as strings and needs no
        ''' loaded instance. A flag of "0" becomes False, and any other text, for example "1" or
        ''' "false", becomes True.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim li_resultado As Integer
            Dim lstr_resultado As String = ""
            Dim ldb_database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim ldb_comando As Common.DbCommand = ldb_database.GetSqlStringCommand("act_ter_contacto_sucursal")
            ldb_comando.CommandType = CommandType.StoredProcedure
            ' CInt runs before the Try block, so a non-numeric id raises an exception to the
            ' caller instead of being returned as text.
            ldb_database.AddInParameter(ldb_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ldb_database.AddInParameter(ldb_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            ldb_database.AddInParameter(ldb_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    li_resultado = ldb_database.ExecuteNonQuery(ldb_comando, p_trn)
                Else
                    li_resultado = ldb_database.ExecuteNonQuery(ldb_comando)
                End If
            Catch ex As Exception
                lstr_resultado = " - f_strActivarXID : " + ex.Message
            End Try
            Return lstr_resultado
        End Function

        ''' <summary>
        ''' Returns matching rows as a DataTable. The optional filter, order and column-list strings
        ''' are passed to the procedure, and each is omitted when empty.
        ''' </summary>
        Public Shared Function f_dttter_contacto_sucursales(ByVal p_str_filtro As String, _
                                ByVal p_str_orden As String, _
                                ByVal p_str_campos As String, _
                                ByVal p_str_eid As String _
                                ) As DataTable
            Dim lds_dataset As New DataSet
            Dim ldb_command As Common.DbCommand

            ' crea una instancia a la base de datos
            Dim ldb_database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            ' An empty eid selects sel_ter_contacto_sucursales without @p_eid. Any other value
            ' selects the _m procedure and passes the eid.
            If p_str_eid = "" Then
                ldb_command = ldb_database.GetSqlStringCommand("sel_ter_contacto_sucursales")
            Else
                ldb_command = ldb_database.GetSqlStringCommand("sel_ter_contacto_sucursales_m")
                ldb_database.AddInParameter(ldb_command, "@p_eid", DbType.String, p_str_eid)
            End If

            ldb_command.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then
                ldb_database.AddInParameter(ldb_command, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                ldb_database.AddInParameter(ldb_command, "@p_orden", DbType.String, p_str_orden)
            End If
            ' p_str_campos is a column list handed to the procedure. The actualizarX methods pass
            ' one, for example "id,[id_sucursal],active", so that the columns they read come back.
            If p_str_campos <> "" Then
                ldb_database.AddInParameter(ldb_command, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                'ejecuto el comando, lo lleno en el ds
                lds_dataset = ldb_database.ExecuteDataSet(ldb_command)
                lds_dataset.Tables(0).TableName = "ter_contacto_sucursal"
                'retorno la tabla
                Return lds_dataset.Tables(0)

            Catch ex As Exception
                Throw New Exception("f_dttter_contacto_sucursales : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the list rows for an eid, or from the non-_m procedure when eid is empty. It
        ''' takes no filter or order arguments.
        ''' </summary>
        Public Shared Function f_dttListater_contacto_sucursales(ByVal p_str_eid As String) As DataTable
            Dim lds_dataset As New DataSet
            Dim ldb_command As Common.DbCommand
            ' crea una instancia a la base de datos
            Dim ldb_database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                ldb_command = ldb_database.GetSqlStringCommand("lis_ter_contacto_sucursales")
            Else
                ldb_command = ldb_database.GetSqlStringCommand("lis_ter_contacto_sucursales_m")
                ldb_database.AddInParameter(ldb_command, "@p_eid", DbType.String, p_str_eid)
            End If
            ldb_command.CommandType = CommandType.StoredProcedure
            Try
                'ejecuto el comando, lo lleno en el ds
                lds_dataset = ldb_database.ExecuteDataSet(ldb_command)
                lds_dataset.Tables(0).TableName = "ter_contacto_sucursal"
                'retorno la tabla
                Return lds_dataset.Tables(0)

            Catch ex As Exception
                Throw New Exception(" - f_dttListater_contacto_sucursales : " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Fills the two _aux display strings from reg_ter_contacto_sucursal_aux for a_int_id. It
        ''' relies on m_db already being set, because unlike the write methods it does not rebuild
        ''' the handle.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim lds_dataset As New DataSet
            Dim ldb_command As Common.DbCommand = m_db.GetSqlStringCommand("reg_ter_contacto_sucursal_aux")
            ldb_command.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(ldb_command, "@p_id", DbType.Int32, a_int_id)

            Try
                'ejecuto el comando, lo lleno en el ds
                lds_dataset = m_db.ExecuteDataSet(ldb_command)
                ' The names are copied only when exactly one table with exactly one row comes
                ' back. In any other case the _aux fields keep their previous values and no error
                ' is raised.
                If lds_dataset.Tables.Count = 1 Then
                    If lds_dataset.Tables(0).Rows.Count = 1 Then
                        a_str_contacto_aux = lds_dataset.Tables(0).Rows(0)("contacto")
                        a_str_sucursal_aux = lds_dataset.Tables(0).Rows(0)("sucursal")
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Runs ins_ter_contacto_sucursal_aux with the uid and the contacto and sucursal names and
        ''' codes, and returns the v_count value as text. It uses m_db without rebuilding it, so it
        ''' needs a constructed instance.
        ''' </summary>
        Public Function f_strActualizar_ter_contacto_sucursal_aux( _
                                    ByVal p_str_uid As String, _
                                    ByVal p_str_contacto_sucursal_contacto_contacto As String, _
                                    ByVal p_str_contacto_sucursal_contacto_contacto_codigo As String, _
                                    ByVal p_str_contacto_sucursal_sucursal_sucursal As String, _
                                    ByVal p_str_contacto_sucursal_sucursal_sucursal_codigo As String) As String
            Dim lds_dataset As New DataSet
            Dim p_str_resultado As String = ""
            Dim ldb_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_ter_contacto_sucursal_aux")
            ldb_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(ldb_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(ldb_comando, "@p_contacto_sucursal_contacto_contacto", DbType.String, p_str_contacto_sucursal_contacto_contacto)
            m_db.AddInParameter(ldb_comando, "@p_contacto_sucursal_contacto_contacto_codigo", DbType.String, p_str_contacto_sucursal_contacto_contacto_codigo)
            m_db.AddInParameter(ldb_comando, "@p_contacto_sucursal_sucursal_sucursal", DbType.String, p_str_contacto_sucursal_sucursal_sucursal)
            m_db.AddInParameter(ldb_comando, "@p_contacto_sucursal_sucursal_sucursal_codigo", DbType.String, p_str_contacto_sucursal_sucursal_sucursal_codigo)
            Try
                lds_dataset = m_db.ExecuteDataSet(ldb_comando)
                ' v_count is read from the first row of the last result table, so earlier result
                ' sets from the procedure are skipped. If no table or row comes back, the indexing
                ' throws and the message is returned instead, so the caller gets either a count or
                ' error text.
                p_str_resultado = lds_dataset.Tables(lds_dataset.Tables.Count - 1).Rows(0)("v_count")
                lds_dataset.Dispose()
            Catch ex As Exception
                p_str_resultado = ex.Message
            End Try
            Return p_str_resultado
        End Function

        ''' <summary>
        ''' Performs the same procedure call and result handling as
        ''' f_strActualizar_ter_contacto_sucursal_aux, with identical parameters and the same
        ''' v_count or error-text return.
        ''' </summary>
        Public Function f_strInsertar_ter_contacto_sucursal_aux( _
                                    ByVal p_str_uid As String, _
                                    ByVal p_str_contacto_sucursal_contacto_contacto As String, _
                                    ByVal p_str_contacto_sucursal_contacto_contacto_codigo As String, _
                                    ByVal p_str_contacto_sucursal_sucursal_sucursal As String, _
                                    ByVal p_str_contacto_sucursal_sucursal_sucursal_codigo As String) As String
            Dim lds_dataset As New DataSet
            Dim p_str_resultado As String = ""
            Dim ldb_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_ter_contacto_sucursal_aux")
            ldb_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(ldb_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(ldb_comando, "@p_contacto_sucursal_contacto_contacto", DbType.String, p_str_contacto_sucursal_contacto_contacto)
            m_db.AddInParameter(ldb_comando, "@p_contacto_sucursal_contacto_contacto_codigo", DbType.String, p_str_contacto_sucursal_contacto_contacto_codigo)
            m_db.AddInParameter(ldb_comando, "@p_contacto_sucursal_sucursal_sucursal", DbType.String, p_str_contacto_sucursal_sucursal_sucursal)
            m_db.AddInParameter(ldb_comando, "@p_contacto_sucursal_sucursal_sucursal_codigo", DbType.String, p_str_contacto_sucursal_sucursal_sucursal_codigo)
            Try
                lds_dataset = m_db.ExecuteDataSet(ldb_comando)
                p_str_resultado = lds_dataset.Tables(lds_dataset.Tables.Count - 1).Rows(0)("v_count")
                lds_dataset.Dispose()
            Catch ex As Exception
                p_str_resultado = ex.Message
            End Try
            Return p_str_resultado
        End Function
        ''' <summary>
        ''' Makes the active links of one contacto match the sucursal ids in the array, inside one
        ''' transaction on a new connection. It returns an empty string on success, or the
        ''' concatenated error text after a rollback.
        ''' </summary>
        Public Function f_str_actualizarXcontacto(ByVal sucursal() As Integer, ByVal p_int_idcontacto As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim ldb_transfer As DbTransaction
            Dim lstr_resultado As String = ""
            Dim ldb_connection As System.Data.Common.DbConnection = m_db.CreateConnection()
            Using ldb_connection
                ldb_connection.Open()
                ldb_transfer = ldb_connection.BeginTransaction
                Try
                    ' The current rows are read through the shared query on its own connection,
                    ' outside the transaction. For contacto 5 the filter text is [id_contacto]=5.
                    Dim ldt_data As DataTable = f_dttter_contacto_sucursales("[id_contacto]=" & p_int_idcontacto, _
                                                     "", "id,[id_sucursal],active", p_str_eid)
                    ' First pass: every existing link of the contacto is deactivated. The second
                    ' pass then reactivates only the requested ones, so an empty array leaves all
                    ' of them inactive.
                    a_bol_active = False
                    For Each row As DataRow In ldt_data.Rows
                        a_int_id = row("id")
                        lstr_resultado += f_strActivar(ldb_transfer)
                    Next
                    ' a_bol_active doubles as the found flag. Example: existing rows with sucursal
                    ' 3 (id 10) and 7 (id 11), and a request for {3, 9}. Both rows are
                    ' deactivated, row 10 is reactivated, no row is found for 9 so it is inserted,
                    ' and row 11 stays inactive.
                    For Each int_idsucursal As Integer In sucursal
                        a_bol_active = False
                        For Each row As DataRow In ldt_data.Rows
                            If int_idsucursal = row("id_sucursal") Then
                                a_bol_active = True
                                a_int_id = row("id")
                                lstr_resultado += f_strActivar(ldb_transfer)
                                Exit For
                            End If
                        Next
                        ' When no existing row matched, a new link is inserted. ldt_data is not
                        ' reloaded afterwards, so an id that appears twice in the array and had no
                        ' row is inserted twice.
                        If Not a_bol_active Then
                            a_int_id_contacto = p_int_idcontacto
                            a_int_id_sucursal = int_idsucursal
                            lstr_resultado += f_strInsertar(p_str_uid, p_str_eid, ldb_transfer)
                        End If
                    Next
                    ' f_strActivar and f_strInsertar return errors as text instead of throwing.
                    ' Any returned error text rolls the transaction back instead of committing it.
                    If lstr_resultado <> "" Then
                        ldb_transfer.Rollback()
                    Else
                        ldb_transfer.Commit()
                    End If
                Catch ex As Exception
                    ' If the rollback itself fails, its exception type and message are appended in
                    ' place of the original exception's message.
                    Try
                        ldb_transfer.Rollback()
                        lstr_resultado += ex.Message
                    Catch ex2 As Exception
                        lstr_resultado += "Rollback Exception Type: " & ex2.GetType().ToString()
                        lstr_resultado += " - Message: " + ex2.Message
                    End Try
                Finally
                    ' The connection is closed here and disposed again by Using. The instance's a_
                    ' fields keep the values from the last row processed.
                    ldb_connection.Close()
                End Try
            End Using
            Return lstr_resultado

        End Function
        ''' <summary>
        ''' Mirrors f_str_actualizarXcontacto with the roles swapped. It makes the active links of
        ''' one sucursal match the contacto ids in the array, in one transaction, with the same
        ''' return convention.
        ''' </summary>
        Public Function f_str_actualizarXsucursal(ByVal contacto() As Integer, ByVal p_int_idsucursal As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim ldb_transfer As DbTransaction
            Dim lstr_resultado As String = ""
            Dim ldb_connection As System.Data.Common.DbConnection = m_db.CreateConnection()
            Using ldb_connection
                ldb_connection.Open()
                ldb_transfer = ldb_connection.BeginTransaction
                Try
                    ' Existing rows for the sucursal are read outside the transaction, with
                    ' id_contacto in the column list so that the matching loop below can compare
                    ' it.
                    Dim ldt_data As DataTable = f_dttter_contacto_sucursales("[id_sucursal]=" & p_int_idsucursal, _
                                                     "", "id,[id_contacto],active", p_str_eid)
                    a_bol_active = False
                    For Each row As DataRow In ldt_data.Rows
                        a_int_id = row("id")
                        lstr_resultado += f_strActivar(ldb_transfer)
                    Next
                    ' As in the contacto variant, a_bol_active marks whether an existing row for
                    ' this contacto was found and reactivated. If not, a new link is inserted, and
                    ' a repeated id with no prior row is inserted once per occurrence.
                    For Each int_idcontacto As Integer In contacto
                        a_bol_active = False
                        For Each row As DataRow In ldt_data.Rows
                            If int_idcontacto = row("id_contacto") Then
                                a_bol_active = True
                                a_int_id = row("id")
                                lstr_resultado += f_strActivar(ldb_transfer)
                                Exit For
                            End If
                        Next
                        If Not a_bol_active Then
                            a_int_id_sucursal = p_int_idsucursal
                            a_int_id_contacto = int_idcontacto
                            lstr_resultado += f_strInsertar(p_str_uid, p_str_eid, ldb_transfer)
                        End If
                    Next
                    ' Any error text returned by f_strActivar or f_strInsertar rolls back the
                    ' whole batch, including the deactivations, so no partial state is committed.
                    If lstr_resultado <> "" Then
                        ldb_transfer.Rollback()
                    Else
                        ldb_transfer.Commit()
                    End If
                Catch ex As Exception
                    ' The original message is appended only when the rollback succeeds. Otherwise
                    ' the rollback's exception type and message are reported instead.
                    Try
                        ldb_transfer.Rollback()
                        lstr_resultado += ex.Message
                    Catch ex2 As Exception
                        lstr_resultado += "Rollback Exception Type: " & ex2.GetType().ToString()
                        lstr_resultado += " - Message: " + ex2.Message
                    End Try
                Finally
                    ldb_connection.Close()
                End Try
            End Using
            Return lstr_resultado

        End Function

    End Class
End Namespace
