' Data-access class for one ort_canalAtencion record and for lists of them, calling stored
' procedures through the Enterprise Library Database object that conexion builds from its
' connection string. An instance is created empty for insertion or loaded by id. Public a_ fields
' carry the editable values, and private m_ fields keep the values as loaded, so f_strActualizar
' can send only the columns that differ. The insert, update and activation methods catch failures
' of the database call and return the message, or an empty string on success, while the loading
' constructor, the list functions and f_str_enlazarAuxiliares throw wrapped exceptions. Shared
' functions build their own Database and need no instance.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Serializable, but m_db is NonSerialized, so a deserialized instance has no connection.
    ''' f_strInsertar, f_strActualizar and f_strActivar rebuild it; the other instance methods need
    ''' it already set.
    ''' </summary>
    <Serializable()>
    Public Class ort_canalAtencion
        ''' <summary>
        ''' Record key used by update, activation and auxiliary lookups; filled by the loading
        ''' constructor or by the id row that f_strInsertar reads back, and 0 otherwise.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_canalAtencion As String = ""
        Public a_str_canalAtencion_codigo As String = ""
        ''' <summary>
        ''' Snapshot of the loaded values; f_strActualizar compares each a_ field against its m_
        ''' partner, and nothing here refreshes them after an update or insert, so a field once
        ''' changed keeps being sent on later calls.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_canalAtencion As String = ""

        Private m_str_canalAtencion_codigo As String = ""


        ''' <summary>
        ''' Set from the loaded row or from the f_strInsertar arguments; only f_strInsertar sends
        ''' them to the database, and the update and activation procedures never receive them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id passed to every write procedure, as both creator and modifier on insert and as
        ''' modifier on update and activation.
        ''' </summary>
        Private m_int_id_usuario_modifico As Int32 = 0

        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function
        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        <NonSerialized()>
        Dim m_db As Database

        ''' <summary>
        ''' Builds an empty instance for a new record; a_ and m_ fields start equal at their
        ''' defaults ("" and True), so f_strActualizar on it would send only fields the caller
        ''' changed away from those defaults.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads the record through reg_ort_canalAtencion. When no row comes back, every field
        ''' keeps its default and no error is raised, so a caller can only detect a missing record
        ''' by a_int_id still being 0.
        ''' </summary>
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            Dim v_drw_datos As SqlDataReader = Nothing
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim v_cmm_comando As System.Data.Common.DbCommand
            v_cmm_comando = m_db.GetSqlStringCommand("reg_ort_canalAtencion")
            v_cmm_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, p_id)
            Try
                v_drw_datos = m_db.ExecuteReader(v_cmm_comando)
                If v_drw_datos.Read Then

                    'CONSULTAMOS SI COMPONENTE ID ESTA VACIO
                    If v_drw_datos.Item("id").GetType().ToString() <> "System.DBNull" Then
                        ' Each column is copied into both its a_ and m_ field, which makes them
                        ' equal, so f_strActualizar sees nothing changed until the caller edits an
                        ' a_ field; a DBNull column leaves both at their defaults.
                        a_int_id = CInt(v_drw_datos.Item("id"))
                        m_int_id = a_int_id
                    End If
                    'CONSULTAMOS SI COMPONENTE UID ESTA VACIO
                    If v_drw_datos.Item("uid").GetType().ToString() <> "System.DBNull" Then
                        m_str_uid = CStr(v_drw_datos.Item("uid"))
                    End If
                    'CONSULTAMOS SI COMPONENTE EID ESTA VACIO
                    If v_drw_datos.Item("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = CStr(v_drw_datos.Item("eid"))
                    End If
                    'CONSULTAMOS SI COMPONENTE ACTIVE ESTA VACIO
                    If v_drw_datos.Item("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = CBool(v_drw_datos.Item("active"))
                        m_bol_active = a_bol_active
                    End If
                    'CONSULTAMOS SI COMPONENTE CANALATENCION ESTA VACIO
                    If v_drw_datos.Item("canalAtencion").GetType().ToString() <> "System.DBNull" Then
                        a_str_canalAtencion = CStr(v_drw_datos.Item("canalAtencion"))
                        m_str_canalAtencion = a_str_canalAtencion
                    End If
                    'CONSULTAMOS SI COMPONENTE CANALATENCION_CODIGO ESTA VACIO
                    If v_drw_datos.Item("canalAtencion_codigo").GetType().ToString() <> "System.DBNull" Then
                        a_str_canalAtencion_codigo = CStr(v_drw_datos.Item("canalAtencion_codigo"))
                        m_str_canalAtencion_codigo = a_str_canalAtencion_codigo
                    End If

                End If
            Catch ex As Exception
                ' Closing here before the rethrow is harmless when Finally runs next, because the
                ' IsClosed test stops a second Close.
                If v_drw_datos IsNot Nothing Then
                    If Not v_drw_datos.IsClosed Then v_drw_datos.Close()
                End If
                ' The wrapped message reads like "ort_canalAtencion- New   : <original message>",
                ' and the original exception is not kept as the inner exception.
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If v_drw_datos IsNot Nothing Then
                    If Not v_drw_datos.IsClosed Then v_drw_datos.Close()
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                ' CREAMOS ACCESO A LOS DATOS DE LA BASE
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim v_int_valor As Integer
            Dim v_str_ErrMSG As String = ""
            Dim v_cmm_comando As System.Data.Common.DbCommand
            v_cmm_comando = m_db.GetSqlStringCommand("upd_ort_canalAtencion")
            v_cmm_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, a_int_id)
            If a_bol_active <> m_bol_active Then m_db.AddInParameter(v_cmm_comando, "@p_active", DbType.Boolean, a_bol_active)
            If a_str_canalAtencion <> m_str_canalAtencion Then m_db.AddInParameter(v_cmm_comando, "@p_canalAtencion", DbType.String, a_str_canalAtencion)
            If a_str_canalAtencion_codigo <> m_str_canalAtencion_codigo Then m_db.AddInParameter(v_cmm_comando, "@p_canalAtencion_codigo", DbType.String, a_str_canalAtencion_codigo)
            m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' A supplied transaction runs the command on that transaction's connection, so the
                ' update commits or rolls back with the caller's other work.
                If p_trn IsNot Nothing Then
                    v_int_valor = m_db.ExecuteNonQuery(v_cmm_comando, p_trn)
                Else
                    v_int_valor = m_db.ExecuteNonQuery(v_cmm_comando)
                End If
            Catch ex As Exception
                v_str_ErrMSG = ex.Message
            End Try
            Return v_str_ErrMSG
        End Function
        ''' <summary>
        ''' Inserts using uid, eid, both text fields and the current user as creator and modifier;
        ''' a_bol_active is not sent. The procedure must return a row with an "id" column, which
        ''' becomes a_int_id. Returns "" on success, "No se insertó el registro" when no row comes
        ''' back, or the exception message.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            ' Like f_strActualizar and f_strActivar, this method recreates the connection, which
            ' covers instances that were deserialized.
            If m_db Is Nothing Then
                ' CREAMOS ACCESO A LOS DATOS DE LA BASE
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If

            Dim v_drw_datos As SqlDataReader = Nothing
            Dim v_cmm_comando As System.Data.Common.DbCommand
            v_cmm_comando = m_db.GetSqlStringCommand("ins_ort_canalAtencion")
            Dim v_str_error As String = ""
            ' uid and eid are stored before the call runs, so they stay on the instance even when
            ' the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            v_cmm_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmm_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(v_cmm_comando, "@p_canalAtencion", DbType.String, a_str_canalAtencion)
            m_db.AddInParameter(v_cmm_comando, "@p_canalAtencion_codigo", DbType.String, a_str_canalAtencion_codigo)
            m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    v_drw_datos = m_db.ExecuteReader(v_cmm_comando, p_trn)
                Else
                    v_drw_datos = m_db.ExecuteReader(v_cmm_comando)
                End If
                If v_drw_datos.Read Then
                    ' A DBNull id makes CInt throw, which the Catch turns into the returned
                    ' message while a_int_id keeps its old value.
                    a_int_id = CInt(v_drw_datos.Item("id"))
                Else
                    v_str_error = "No se insertó el registro"
                End If

            Catch ex As Exception
                v_str_error = ex.Message
            Finally
                If v_drw_datos IsNot Nothing Then
                    If Not v_drw_datos.IsClosed Then v_drw_datos.Close()
                End If
            End Try
            Return v_str_error
        End Function
        ''' <summary>
        ''' Unlike f_strActualizar, this always sends a_bol_active, whether or not it changed, for
        ''' the record a_int_id; errors come back prefixed with the class name and " - f_strActivar
        ''' : ".
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                ' CREAMOS ACCESO A LOS DATOS DE LA BASE
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim v_int_valor As Integer
            Dim v_str_ErrMSG As String = ""
            Dim v_cmm_comando As System.Data.Common.DbCommand
            v_cmm_comando = m_db.GetSqlStringCommand("act_ort_canalAtencion")
            v_cmm_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(v_cmm_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(v_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    v_int_valor = m_db.ExecuteNonQuery(v_cmm_comando, p_trn)
                Else
                    v_int_valor = m_db.ExecuteNonQuery(v_cmm_comando)
                End If
            Catch ex As Exception
                v_str_ErrMSG = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
            Return v_str_ErrMSG
        End Function
        ''' <summary>
        ''' Shared form of activation for callers holding only string values, such as grid or
        ''' request data. p_trn is required but may be Nothing, in which case the command runs on
        ''' its own connection.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, _
                                               ByVal p_bol_active As String, _
                                               ByVal p_int_idUsuario As Integer, _
                                               ByVal p_trn As System.Data.Common.DbTransaction) As String
            Dim v_int_valor As Integer
            Dim v_str_ErrMSG As String = ""
            Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim v_cmm_comando As System.Data.Common.DbCommand
            v_cmm_comando = v_db.GetSqlStringCommand("act_ort_canalAtencion")
            v_cmm_comando.CommandType = CommandType.StoredProcedure
            ' The string-to-Integer conversion happens before the Try, so a non-numeric id throws
            ' to the caller instead of being returned as a message.
            v_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
            ' Only the exact string "0" means inactive; "1", "", "false" or any other text all
            ' become True.
            v_db.AddInParameter(v_cmm_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            v_db.AddInParameter(v_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    v_int_valor = v_db.ExecuteNonQuery(v_cmm_comando, p_trn)
                Else
                    v_int_valor = v_db.ExecuteNonQuery(v_cmm_comando)
                End If
            Catch ex As Exception
                v_str_ErrMSG = " - f_strActivarXID : " + ex.Message
            End Try
            Return v_str_ErrMSG
        End Function
        Public Shared Function f_dttort_canalAtenciones(ByVal p_str_filtro As String, _
                                                        ByVal p_str_orden As String, _
                                                        ByVal p_str_campos As String, _
                                                        ByVal p_str_eid As String) As DataTable
            Dim v_dts_datos As DataSet = New DataSet()
            Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim v_cmm_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                v_cmm_comando = v_db.GetSqlStringCommand("sel_ort_canalAtenciones")
            Else
                v_cmm_comando = v_db.GetSqlStringCommand("sel_ort_canalAtenciones_m")
                v_db.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            v_cmm_comando.CommandType = CommandType.StoredProcedure
            ' Empty strings are left out as parameters rather than sent as "", so the procedure's
            ' own defaults apply for filter, order and column list.
            If p_str_filtro <> "" Then v_db.AddInParameter(v_cmm_comando, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then v_db.AddInParameter(v_cmm_comando, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then v_db.AddInParameter(v_cmm_comando, "@p_campos", DbType.String, p_str_campos)
            Try
                v_dts_datos = v_db.ExecuteDataSet(v_cmm_comando)
                ' Only the first result table is returned, renamed so callers and bindings can
                ' refer to it as ort_canalAtencion; a result with no tables would throw here and
                ' be wrapped below.
                v_dts_datos.Tables(0).TableName = "ort_canalAtencion"
                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttort_canalAtenciones : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same eid routing as f_dttort_canalAtenciones but with the lis_ procedures and no filter,
        ''' order or column parameters.
        ''' </summary>
        Public Shared Function f_dttListaort_canalAtenciones(ByVal p_str_eid As String) As DataTable
            Dim v_dts_datos As DataSet = New DataSet()
            Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim v_cmm_comando As System.Data.Common.DbCommand
            If p_str_eid = "" Then
                v_cmm_comando = v_db.GetSqlStringCommand("lis_ort_canalAtenciones")
            Else
                v_cmm_comando = v_db.GetSqlStringCommand("lis_ort_canalAtenciones_m")
                v_db.AddInParameter(v_cmm_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            v_cmm_comando.CommandType = CommandType.StoredProcedure
            Try
                v_dts_datos = v_db.ExecuteDataSet(v_cmm_comando)
                v_dts_datos.Tables(0).TableName = "ort_canalAtencion"
                Return v_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListaort_canalAtenciones : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Runs reg_ort_canalAtencion_aux for a_int_id and checks for exactly one table with one
        ''' row; any database error is rethrown with the class and method name.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim v_dts_datos As DataSet = New DataSet
            Dim v_cmm_comando As System.Data.Common.DbCommand
            v_cmm_comando = m_db.GetSqlStringCommand("reg_ort_canalAtencion_aux")
            v_cmm_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmm_comando, "@p_id", DbType.Int32, a_int_id)
            Try
                v_dts_datos = m_db.ExecuteDataSet(v_cmm_comando)
                If v_dts_datos.Tables.Count = 1 AndAlso v_dts_datos.Tables(0).Rows.Count = 1 Then
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub
    End Class
End Namespace
