' Maps one file-type record (id, active flag, name and code) to stored procedures through an
' Enterprise Library Database. The loading constructor copies each column into a public a_ field
' and a private m_ snapshot. f_strActualizar compares the two sets so that only edited values are
' sent. f_strInsertar creates the row and takes back its new id, and f_strActivar sets the active
' flag. Shared functions open their own Database for each call and return a DataTable or an error
' string. The write methods accept an optional DbTransaction and return an empty string on success
' or the error text otherwise, while the readers and the loading constructor throw wrapped
' exceptions.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.HttpContext
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos


    ''' <summary>
    ''' Callers edit the public a_ fields. The private m_ fields keep the values as loaded, which
    ''' f_strActualizar needs to detect changes.
    ''' </summary>
    <Serializable()> _
    Public Class gen_tipoArchivo
        ''' <summary>
        ''' Editable values. When no row is read they keep these defaults: id 0, active True and
        ''' empty strings.
        ''' </summary>
        Public a_int_id As Int32 = 0
        Public a_bol_active As Boolean = True
        Public a_str_tipoArchivo As String = ""
        Public a_str_tipoArchivo_codigo As String = ""

        ''' <summary>
        ''' Snapshot of the loaded values. Only the loading constructor sets it, so on an instance
        ''' built with the one-argument constructor it stays at these defaults.
        ''' </summary>
        Private m_int_id As Int32 = 0
        Private m_bol_active As Boolean = True
        Private m_str_tipoArchivo As String = ""
        Private m_str_tipoArchivo_codigo As String = ""
        ''' <summary>
        ''' uid and eid come either from the loaded row or from the arguments of f_strInsertar,
        ''' which stores them before running the insert.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id passed to every write procedure. f_strInsertar sends it as both the creating and
        ''' the modifying user.
        ''' </summary>
        Private m_int_id_usuario_modifico As Int32 = 0
        ''' <summary>
        ''' This field is not serialized, so it is Nothing after deserialization. Only f_strInsertar
        ''' and f_strActualizar rebuild it; the other instance methods use it as they find it.
        ''' </summary>
        <NonSerialized()>
        Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function
        Public Function f_int_getIdUsuarioModifico() As Int32
            Return m_int_id_usuario_modifico
        End Function
        ''' <summary>
        ''' Builds an empty instance for a new record. Only the connection and the user id are set,
        ''' and no query is run.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
            'GENERAL
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            'PARTICULAR
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

        End Sub
        ''' <summary>
        ''' Loads one record by id with reg_gen_tipoArchivo. If no row comes back, every field keeps
        ''' its default and no error is raised.
        ''' </summary>
        Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Int32)
            'GENERAL
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            'PARTICULAR

            Dim dr As SqlClient.SqlDataReader = Nothing
            Dim db_cmd As Common.DbCommand
            ' The command text is the procedure name. Setting CommandType to StoredProcedure makes
            ' it run as a procedure call rather than as SQL text.
            db_cmd = m_db.GetSqlStringCommand("reg_gen_tipoArchivo")
            db_cmd.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(db_cmd, "@p_id", DbType.Int32, p_id)
            Try
                dr = m_db.ExecuteReader(db_cmd)
                If dr.Read Then
                    ' A NULL column arrives as DBNull and is detected by its type name. In that
                    ' case both the public field and the snapshot keep their defaults.
                    If dr.Item("id").GetType().ToString <> "System.DBNull" Then
                        a_int_id = dr.Item("id")
                        m_int_id = a_int_id
                    End If
                    If dr.Item("uid").GetType().ToString <> "System.DBNull" Then
                        m_str_uid = dr.Item("uid")

                    End If
                    If dr.Item("eid").GetType().ToString <> "System.DBNull" Then
                        m_str_eid = dr.Item("eid")

                    End If
                    If dr.Item("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = dr.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If dr.Item("tipoArchivo").GetType().ToString <> "System.DBNull" Then
                        a_str_tipoArchivo = dr.Item("tipoArchivo")
                        m_str_tipoArchivo = a_str_tipoArchivo
                    End If
                    If dr.Item("tipoArchivo_codigo").GetType().ToString <> "System.DBNull" Then
                        a_str_tipoArchivo_codigo = dr.Item("tipoArchivo_codigo")
                        m_str_tipoArchivo_codigo = a_str_tipoArchivo_codigo
                    End If
                End If
            Catch exp As Exception
                ' The reader is closed before the exception is wrapped. The Finally block checks
                ' IsClosed, so it does not close the reader a second time.
                If Not dr Is Nothing Then
                    If Not dr.IsClosed Then
                        dr.Close()
                    End If
                End If
                ' The original exception is replaced by a new one that carries only its message,
                ' prefixed with the runtime type name.
                Throw New System.Exception(Me.GetType.Name & "- New   : " & exp.Message)
            Finally
                If Not dr Is Nothing Then
                    If Not dr.IsClosed Then
                        dr.Close()
                    End If
                End If
            End Try

        End Sub


        Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim f_int_res As Int32
            Dim f_str_res As String = ""
            Dim db_cmd As Common.DbCommand
            db_cmd = m_db.GetSqlStringCommand("upd_gen_tipoArchivo")
            db_cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(db_cmd, "@p_id", DbType.Int32, a_int_id)
            ' Omitted parameters are left to the procedure's own handling of absent arguments.
            If Not a_bol_active = m_bol_active Then
                m_db.AddInParameter(db_cmd, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If Not a_str_tipoArchivo = m_str_tipoArchivo Then
                m_db.AddInParameter(db_cmd, "@p_tipoArchivo", DbType.String, a_str_tipoArchivo)
            End If
            If Not a_str_tipoArchivo_codigo = m_str_tipoArchivo_codigo Then
                m_db.AddInParameter(db_cmd, "@p_tipoArchivo_codigo", DbType.String, a_str_tipoArchivo_codigo)
            End If
            m_db.AddInParameter(db_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' With a transaction the command runs on that transaction's connection. Otherwise
                ' the Database opens and closes its own connection.
                If (Not p_trn Is Nothing) Then
                    f_int_res = m_db.ExecuteNonQuery(db_cmd, p_trn)
                Else
                    f_int_res = m_db.ExecuteNonQuery(db_cmd)
                End If

            Catch exp As Exception
                ' Any failure is reported through the return value, not thrown. The returned text
                ' is the bare exception message.
                f_str_res = exp.Message
            End Try
            Return f_str_res

        End Function

        ''' <summary>
        ''' Inserts a new record and reads the generated id from the first row returned. A
        ''' successful insert updates a_int_id but not the m_ snapshot. A later f_strActualizar on
        ''' the same instance therefore compares against empty strings and True, so it resends any
        ''' non-empty name or code.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dr As SqlClient.SqlDataReader = Nothing
            Dim db_cmd As Common.DbCommand
            db_cmd = m_db.GetSqlStringCommand("ins_gen_tipoArchivo")
            Dim f_str_result As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            db_cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(db_cmd, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(db_cmd, "@p_eid", DbType.String, m_str_eid)

            m_db.AddInParameter(db_cmd, "@p_tipoArchivo", DbType.String, a_str_tipoArchivo)
            m_db.AddInParameter(db_cmd, "@p_tipoArchivo_codigo", DbType.String, a_str_tipoArchivo_codigo)

            m_db.AddInParameter(db_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(db_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If (Not p_trn Is Nothing) Then
                    dr = m_db.ExecuteReader(db_cmd, p_trn)
                Else
                    dr = m_db.ExecuteReader(db_cmd)
                End If

                ' An empty result set is treated as a failed insert and reported with the fixed
                ' message, even though the procedure ran without error.
                If dr.Read Then
                    a_int_id = dr.Item("id")

                Else
                    f_str_result = "No se insertó el registro"
                End If
            Catch exp As Exception
                f_str_result = exp.Message
            Finally
                If Not dr Is Nothing Then
                    If Not dr.IsClosed Then
                        dr.Close()
                    End If
                End If
            End Try
            Return f_str_result
        End Function

        ''' <summary>
        ''' Unlike f_strActualizar, this sends a_bol_active unconditionally, together with the id
        ''' and the user. Errors come back prefixed with the type and method name.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim f_int_res As Int32
            Dim f_str_res As String = ""
            Dim db_cmd As Common.DbCommand
            db_cmd = m_db.GetSqlStringCommand("act_gen_tipoArchivo")
            db_cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(db_cmd, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(db_cmd, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(db_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If (Not p_trn Is Nothing) Then
                    f_int_res = m_db.ExecuteNonQuery(db_cmd, p_trn)
                Else
                    f_int_res = m_db.ExecuteNonQuery(db_cmd)
                End If

            Catch exp As Exception
                f_str_res = Me.GetType.Name & " - f_strActivar : " & exp.Message
            End Try
            Return f_str_res

        End Function

        ''' <summary>
        ''' Shared variant that takes id and flag as strings. CInt runs before the Try, so a
        ''' non-numeric id throws instead of returning a message. For the flag, "0" gives False and
        ''' any other text, including "", gives True.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
            Dim f_int_res As Int32
            Dim f_str_res As String = ""
            Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim db_cmd As Common.DbCommand
            db_cmd = m_db.GetSqlStringCommand("act_gen_tipoArchivo")
            db_cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(db_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
            m_db.AddInParameter(db_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            m_db.AddInParameter(db_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If (Not p_trn Is Nothing) Then
                    f_int_res = m_db.ExecuteNonQuery(db_cmd, p_trn)
                Else
                    f_int_res = m_db.ExecuteNonQuery(db_cmd)
                End If

            Catch exp As Exception
                f_str_res = " - f_strActivarXID : " & exp.Message
            End Try
            Return f_str_res

        End Function

        Public Shared Function f_dttgen_tipoArchivos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim dts As New DataSet
            Dim db_cmd As Common.DbCommand
            Dim f_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
            f_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                db_cmd = f_db.GetSqlStringCommand("sel_gen_tipoArchivos")
            Else
                db_cmd = f_db.GetSqlStringCommand("sel_gen_tipoArchivos_m")
                f_db.AddInParameter(db_cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            db_cmd.CommandType = CommandType.StoredProcedure

            If Not p_str_filtro = "" Then
                f_db.AddInParameter(db_cmd, "@p_filtro", DbType.String, p_str_filtro)
            End If

            If Not p_str_orden = "" Then
                f_db.AddInParameter(db_cmd, "@p_orden", DbType.String, p_str_orden)
            End If

            If Not p_str_campos = "" Then
                f_db.AddInParameter(db_cmd, "@p_campos", DbType.String, p_str_campos)
            End If

            Try
                dts = f_db.ExecuteDataSet(db_cmd)
                ' The first result table is renamed so that callers and serializers see a fixed
                ' name, whatever the procedure returned.
                dts.Tables(0).TableName = "gen_tipoArchivo"
                Return dts.Tables(0)
            Catch exp As Exception
                Throw New System.Exception("f_dttgen_tipoArchivos : " & exp.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same eid-based choice between the plain and _m procedures, with no filter, order or
        ''' field parameters. The first table is returned under the fixed name.
        ''' </summary>
        Public Shared Function f_dttListagen_tipoArchivos(ByVal p_str_eid As String) As DataTable
            Dim dts As New DataSet
            Dim db_cmd As Common.DbCommand
            Dim f_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
            f_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                db_cmd = f_db.GetSqlStringCommand("lis_gen_tipoArchivos")
            Else
                db_cmd = f_db.GetSqlStringCommand("lis_gen_tipoArchivos_m")
                f_db.AddInParameter(db_cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            db_cmd.CommandType = CommandType.StoredProcedure

            Try
                dts = f_db.ExecuteDataSet(db_cmd)
                dts.Tables(0).TableName = "gen_tipoArchivo"
                Return dts.Tables(0)
            Catch exp As Exception
                Throw New System.Exception(" - f_dttListagen_tipoArchivos : " & exp.Message)
            End Try
        End Function

        ''' <summary>
        ''' Runs reg_gen_tipoArchivo_aux for the current a_int_id. Errors are rethrown with the type
        ''' and method name prefixed.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim f_dts As New DataSet
            Dim db_cmd As Common.DbCommand
            db_cmd = m_db.GetSqlStringCommand("reg_gen_tipoArchivo_aux")
            db_cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(db_cmd, "@p_id", DbType.Int32, a_int_id)
            Try
                f_dts = m_db.ExecuteDataSet(db_cmd)
                If f_dts.Tables.Count = 1 AndAlso f_dts.Tables(0).Rows.Count = 1 Then


                End If
            Catch exp As Exception
                Throw New System.Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & exp.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Función que devuelve los archivos de un determinado tipo de archivo
        ''' </summary>
        ''' <returns>dtt_archivos</returns>
        ''' <remarks>gen_tipoArchivo.vb</remarks>
        Public Function f_dtt_archivos(ByVal p_str_eid As String) As DataTable
            Dim dts As New DataSet
            Dim db_cmd As Common.DbCommand
            ' The eid rule matches the shared list functions: an empty value selects the plain
            ' procedure, and anything else selects the _m one with @p_eid.
            If p_str_eid = "" Then
                db_cmd = m_db.GetSqlStringCommand("sel_gen_archivosXtipoArchivo")
            Else
                db_cmd = m_db.GetSqlStringCommand("sel_gen_archivosXtipoArchivo_m")
                m_db.AddInParameter(db_cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            db_cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(db_cmd, "@p_id_tipoArchivo", DbType.Int32, a_int_id)
            Try
                dts = m_db.ExecuteDataSet(db_cmd)
                ' The result table is given the same name as the file-type lists,
                ' "gen_tipoArchivo", even though its rows come from a file query.
                dts.Tables(0).TableName = "gen_tipoArchivo"
                Return dts.Tables(0)
            Catch exp As Exception
                Throw New System.Exception(Me.GetType.Name & " - f_dttarchivo : " & exp.Message)
            End Try
        End Function

    End Class

End Namespace
