Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
    ''' <summary> Clase Objeto tax_objetoTax </summary>    
    <Serializable()> _
    Public Class tax_objetoTax
        ''' <summary>
        ''' Set only by the loading constructor or by f_strInsertar. Otherwise they stay empty.
        ''' </summary>
        Dim m_str_uid As String = ""
        Dim m_str_eid As String = ""

        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        ''' <summary>
        ''' Fixed at construction. It is sent as the modifying user on every write and also as the
        ''' creator on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Public editable values. Insert sends all of them, while update sends only those that
        ''' differ from the private copies below.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_objetoTax As String = ""
        Public a_str_objetoTax_codigo As String = ""
        Public a_str_tabla As String = ""
        Public a_int_idTablaTax As Integer = 0
        Public a_int_idObjTax As Integer = 0
        Public a_int_id_nivelTax As Integer = 0
        Public a_str_nivelTax_aux As String = ""
        Public a_int_orden As Integer = 0

        ''' <summary>
        ''' These copies keep the values as last read from the database. f_strActualizar compares
        ''' them with the public a_ fields to decide which parameters to send, so only the loading
        ''' constructor should assign them.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_objetoTax As String = ""
        Private m_str_objetoTax_codigo As String = ""
        Private m_str_tabla As String = ""
        Private m_int_idTablaTax As Integer = 0
        Private m_int_idObjTax As Integer = 0
        Private m_int_id_nivelTax As Integer = 0
        Private m_str_nivelTax_aux As String = ""
        Private m_int_orden As Integer = 0

        ''' <summary>
        ''' Not serialized, so after deserialization this is Nothing. Only f_strInsertar rebuilds
        ''' it. The other instance methods use it as is.
        ''' </summary>
        <NonSerialized()> Dim m_db As Database

        ''' <summary> Constructor de la clase tax_objetoTax </summary>        
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            'Se setean los parámetros del objeto de negocio y se intancia la clase. 
            m_db = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary> Constructor2 de la clase tax_objetoTax </summary>     
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            '''Base de datos relacionada al objeto de negocio
            m_db = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
            '''Se instancia al comando que ejecuta el query
            Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_tax_objetoTax")
            ' The text passed above is a stored procedure name, so the command type must be
            ' StoredProcedure or the name would run as plain SQL.
            cmd.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            '''Se agregan los parámetros del método
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
            Dim dr As SqlClient.SqlDataReader = Nothing
            Try
                ''' Se ejecuta el query
                dr = m_db.ExecuteReader(cmd)
                ''' Se recuperan los valores del query al objeto de negocio
                If dr.Read Then
                    ' A NULL column is skipped and the field keeps its default, so a NULL id
                    ' leaves a_int_id at 0. If no row comes back, no field is set and no error is
                    ' raised.
                    If dr.Item("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = CInt(dr.Item("id"))
                        m_int_id = a_int_id
                    End If
                    If dr.Item("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CStr(dr.Item("uid"))
                    If dr.Item("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CStr(dr.Item("eid"))
                    If dr.Item("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = CBool(dr.Item("active"))
                        m_bol_active = a_bol_active
                    End If
                    If dr.Item("objetoTax").GetType().ToString() <> "System.DBNull" Then
                        a_str_objetoTax = CStr(dr.Item("objetoTax"))
                        m_str_objetoTax = a_str_objetoTax
                    End If
                    If dr.Item("objetoTax_codigo").GetType().ToString() <> "System.DBNull" Then
                        a_str_objetoTax_codigo = CStr(dr.Item("objetoTax_codigo"))
                        m_str_objetoTax_codigo = a_str_objetoTax_codigo
                    End If
                    If dr.Item("tabla").GetType().ToString() <> "System.DBNull" Then
                        a_str_tabla = CStr(dr.Item("tabla"))
                        m_str_tabla = a_str_tabla
                    End If
                    If dr.Item("idTablaTax").GetType().ToString() <> "System.DBNull" Then
                        a_int_idTablaTax = CInt(dr.Item("idTablaTax"))
                        m_int_idTablaTax = a_int_idTablaTax
                    End If
                    If dr.Item("idObjTax").GetType().ToString() <> "System.DBNull" Then
                        a_int_idObjTax = CInt(dr.Item("idObjTax"))
                        m_int_idObjTax = a_int_idObjTax
                    End If
                    If dr.Item("id_nivelTax").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_nivelTax = CInt(dr.Item("id_nivelTax"))
                        m_int_id_nivelTax = a_int_id_nivelTax
                    End If
                    If dr.Item("orden").GetType().ToString() <> "System.DBNull" Then
                        a_int_orden = CInt(dr.Item("orden"))
                        m_int_orden = a_int_orden
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before rethrowing. The IsClosed check lets Finally run the
                ' same close again without closing twice. Only the message of the original
                ' exception is kept.
                If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
            End Try
        End Sub

        ''' <summary> Actualiza el registro del objeto tax_objetoTax </summary>     
        ''' <returns>String con el mensaje de error en caso de que no se haga la actualización de los datos</returns>
        Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim str_mensaje As String = ""
            '''Se instancia al comando que ejecuta el query
            Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_tax_objetoTax")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
            ' Only fields whose public value differs from the loaded copy are sent, so an
            ' unchanged field is left out of the call. After the constructor without an id the
            ' copies hold their defaults, so setting a_int_orden to 0 sends no @p_orden. The
            ' copies are not refreshed here, so a second call resends the same changes.
            If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
            If a_str_objetoTax <> m_str_objetoTax Then m_db.AddInParameter(cmd, "@p_objetoTax", DbType.String, a_str_objetoTax)
            If a_str_objetoTax_codigo <> m_str_objetoTax_codigo Then m_db.AddInParameter(cmd, "@p_objetoTax_codigo", DbType.String, a_str_objetoTax_codigo)
            If a_str_tabla <> m_str_tabla Then m_db.AddInParameter(cmd, "@p_tabla", DbType.String, a_str_tabla)
            If a_int_idTablaTax <> m_int_idTablaTax Then m_db.AddInParameter(cmd, "@p_idTablaTax", DbType.Int32, a_int_idTablaTax)
            If a_int_idObjTax <> m_int_idObjTax Then m_db.AddInParameter(cmd, "@p_idObjTax", DbType.Int32, a_int_idObjTax)
            If a_int_id_nivelTax <> m_int_id_nivelTax Then m_db.AddInParameter(cmd, "@p_id_nivelTax", DbType.Int32, a_int_id_nivelTax)
            If a_int_orden <> m_int_orden Then m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, a_int_orden)
            m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            '''Se ejecuta la transacción
            Dim int_resultado As Integer
            Try
                If Not p_trn Is Nothing Then
                    int_resultado = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    int_resultado = m_db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                ' An empty string means the call raised no error. Otherwise the exception text is
                ' returned and nothing is thrown.
                str_mensaje = ex.Message
            End Try
            Return str_mensaje
        End Function

        ''' <summary> Inserta el registro del objeto tax_objetoTax </summary>     
        ''' <returns>String con el mensaje de error en caso de que no se haga el 
        ''' la inserción de los datos o con el id del registro ingresado</returns>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            '''Base de datos relacionada al objeto de negocio
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
            '''Se instancia al comando que ejecuta el query
            Dim dr As SqlClient.SqlDataReader = Nothing
            Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_tax_objetoTax")
            Dim str_mensaje As String = ""
            ' uid and eid are kept on the object before the call, so they stay set even when the
            ' insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmd.CommandType = CommandType.StoredProcedure
            '''Se agregan los parámetros del método
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(cmd, "@p_objetoTax", DbType.String, a_str_objetoTax)
            m_db.AddInParameter(cmd, "@p_objetoTax_codigo", DbType.String, a_str_objetoTax_codigo)
            m_db.AddInParameter(cmd, "@p_tabla", DbType.String, a_str_tabla)
            m_db.AddInParameter(cmd, "@p_idTablaTax", DbType.Int32, a_int_idTablaTax)
            m_db.AddInParameter(cmd, "@p_idObjTax", DbType.Int32, a_int_idObjTax)
            m_db.AddInParameter(cmd, "@p_id_nivelTax", DbType.Int32, a_int_id_nivelTax)
            m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, a_int_orden)
            ' The same user id is recorded as both creator and last modifier.
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ''' Se ejecuta la transacción
                If Not p_trn Is Nothing Then
                    dr = m_db.ExecuteReader(cmd, p_trn)
                Else
                    dr = m_db.ExecuteReader(cmd)
                End If
                ' On success the new id comes back as the first row of the result and is stored in
                ' a_int_id. The private copies are not updated, so a later f_strActualizar
                ' compares against the values from construction. An empty string means success.
                ' Otherwise the string holds the error text.
                If dr.Read() Then
                    a_int_id = CInt(dr.Item("id"))
                Else
                    str_mensaje = "No se insertó el registro"
                End If
            Catch ex As Exception
                str_mensaje = ex.Message
            Finally
                If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
            End Try
            Return str_mensaje
        End Function

        ''' <summary> Activa el registro del objeto tax_objetoTax </summary>     
        ''' <returns>String con el mensaje de error en caso de que no se haga la activación de los datos</returns>
        Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim str_mensaje As String = ""
            '''Se instancia al comando que ejecuta el query
            Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_tax_objetoTax")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
            ' Unlike the update, active is always sent, whatever the loaded value was.
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            '''Se ejecuta el query
            Dim int_resultado As Integer

            Try
                If Not p_trn Is Nothing Then
                    int_resultado = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    int_resultado = m_db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                ' Errors are returned with the type name prefixed rather than thrown, so callers
                ' must check for an empty string.
                str_mensaje = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
            Return str_mensaje
        End Function

        ''' <summary> Activa el registro del objeto tax_objetoTax </summary>         
        ''' <returns>String con el mensaje de error en caso de que no se haga la activación de los datos</returns>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
            Dim str_mensaje As String = ""
            '''Base de datos relacionada al objeto de negocio
            Dim l_db As Database = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
            '''Se instancia al comando que ejecuta el query
            Dim cmd As System.Data.Common.DbCommand = l_db.GetSqlStringCommand("act_tax_objetoTax")
            cmd.CommandType = CommandType.StoredProcedure
            ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of
            ' coming back as a message.
            l_db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive. Any other value, including "", "false" or
            ' "1", activates the record.
            l_db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            l_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            ''' Se ejecuta el query
            Dim int_resultado As Integer
            Try
                ''' Se ejecuta la transacción
                If Not p_trn Is Nothing Then
                    int_resultado = l_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    int_resultado = l_db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                str_mensaje = " - f_strActivarXID : " + ex.Message
            End Try
            Return str_mensaje
        End Function

        ''' <summary> Lista de tax_objetoTax </summary>
        ''' <returns> DataTable de resultados </returns>
        Public Shared Function f_dtttax_objetoTaxes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            '''Se crea el dataset de resultados
            Dim ds_resultado As New DataSet
            '''Base de datos relacionada al objeto de negocio
            Dim l_db As Database = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
            '''Se instancia al comando que ejecuta el query
            Dim cmd As System.Data.Common.DbCommand

            ''' Extrayendo el registro de tax_objetoTax minitax
            If p_str_eid = "" Then
                cmd = l_db.GetSqlStringCommand("sel_tax_objetoTaxes")
            Else
                cmd = l_db.GetSqlStringCommand("sel_tax_objetoTaxes_m")
                l_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If

            cmd.CommandType = CommandType.StoredProcedure
            '''Se agregan los parámetros del método
            If p_str_filtro <> "" Then l_db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then l_db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then l_db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)

            '''Se ejecuta el query
            Try
                ds_resultado = l_db.ExecuteDataSet(cmd)
                ' Only the first result table is returned. It is renamed so callers can find it by
                ' this name.
                ds_resultado.Tables(0).TableName = "tax_objetoTax"
                Return ds_resultado.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dtttax_objetoTaxes : " + ex.Message)
            End Try
        End Function

 
        ''' <summary> Lista de tax_objetoTax </summary>
        ''' <returns> DataTable de resultados </returns>
        Public Shared Function f_dttListatax_objetoTaxes(ByVal p_str_eid As String) As DataTable
            '''Se crea el dataset de resultados
            Dim ds_resultado As New DataSet
            '''Base de datos relacionada al objeto de negocio
            Dim l_db As Database = capadatos.conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion)
            '''Se instancia al comando que ejecuta el query
            Dim cmd As System.Data.Common.DbCommand

            ''' Extrayendo el registro de tax_objetoTax minitax
            If p_str_eid = "" Then
                cmd = l_db.GetSqlStringCommand("lis_tax_objetoTaxes")
            Else
                cmd = l_db.GetSqlStringCommand("lis_tax_objetoTaxes_m")
                l_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If

            cmd.CommandType = CommandType.StoredProcedure

            '''Se ejecuta el query
            Try
                ds_resultado = l_db.ExecuteDataSet(cmd)
                ds_resultado.Tables(0).TableName = "tax_objetoTax"
                Return ds_resultado.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListatax_objetoTaxes : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Enlaza objetos auxiliares al tax_objetoTax: Cada tabla relacionada tiene un campo de texto derivado de sus elementos relacionados.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            '''Se crea el dataset de resultados
            Dim ds_resultado As New DataSet
            '''Se instancia al comando que ejecuta el query
            Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_tax_objetoTax_aux")
            cmd.CommandType = CommandType.StoredProcedure
            '''Se agregan los parámetros del método
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
            '''Se ejecuta el query
            Try
                ds_resultado = m_db.ExecuteDataSet(cmd)
                'Para cada tabla relacionada se enlaza el nombre derivado de sus elementos relacionados.
                If ds_resultado.Tables.Count = 1 AndAlso ds_resultado.Tables(0).Rows.Count = 1 Then
                    a_str_nivelTax_aux = CStr(ds_resultado.Tables(0).Rows(0).Item("nivelTax"))
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        ''' <summary> Actualiza el registro del objeto tax_objetoTax auxiliar</summary>     
        ''' <returns>String con el mensaje de error en caso de que no se haga la actualización de los datos </returns>
        Public Function f_strActualizar_tax_objetoTax_aux(ByVal p_str_uid As String,
                                             ByVal p_str_objetoTax As String,
                                             ByVal p_str_objetoTax_codigo As String,
                                             ByVal p_str_objetoTax_nivelTax_nivelTax As String,
                                             ByVal p_str_objetoTax_nivelTax_nivelTax_codigo As String) As String
            '''Se crea el dataset de resultados
            Dim ds_resultado As New DataSet
            Dim str_resultado As String = ""
            '''Se instancia al comando que ejecuta el query
            Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_tax_objetoTax_aux")
            cmd.CommandType = CommandType.StoredProcedure
            '''Se agregan los parámetros del método
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_objetoTax", DbType.String, p_str_objetoTax)
            m_db.AddInParameter(cmd, "@p_objetoTax_codigo", DbType.String, p_str_objetoTax_codigo)
            m_db.AddInParameter(cmd, "@p_objetoTax_nivelTax_nivelTax", DbType.String, p_str_objetoTax_nivelTax_nivelTax)
            m_db.AddInParameter(cmd, "@p_objetoTax_nivelTax_nivelTax_codigo", DbType.String, p_str_objetoTax_nivelTax_nivelTax_codigo)
            '''Se ejecuta la actualización del registro
            Try
                ''' Se obtuvo un resultado
                ds_resultado = m_db.ExecuteDataSet(cmd)
                ' v_count is read from the first row of the last result table. An empty result
                ' raises an error whose message is returned in the same string, so a count and an
                ' error share the return value.
                str_resultado = CStr(ds_resultado.Tables(ds_resultado.Tables.Count - 1).Rows(0).Item("v_count"))
                'Se elimina la tabla auxiliar
                ds_resultado.Dispose()
            Catch ex As Exception
                str_resultado = ex.Message
            End Try
            Return str_resultado
        End Function

        ''' <summary> Inserta un registro de objeto tax_objetoTax auxiliar</summary>     
        ''' <returns>String con el mensaje de error en caso de que no se haga la inserción de los datos </returns>
        Public Function f_strInsertar_tax_objetoTax_aux(ByVal p_str_uid As String,
                                             ByVal p_str_objetoTax As String,
                                             ByVal p_str_objetoTax_codigo As String,
                                             ByVal p_str_objetoTax_nivelTax_nivelTax As String,
                                             ByVal p_str_objetoTax_nivelTax_nivelTax_codigo As String) As String
            '''Se crea el dataset de resultados
            Dim ds_resultado As New DataSet
            Dim str_resultado As String = ""
            '''Se instancia al comando que ejecuta el query
            Dim cmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_tax_objetoTax_aux")
            cmd.CommandType = CommandType.StoredProcedure
            '''Se agregan los parámetros del método
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_objetoTax", DbType.String, p_str_objetoTax)
            m_db.AddInParameter(cmd, "@p_objetoTax_codigo", DbType.String, p_str_objetoTax_codigo)
            m_db.AddInParameter(cmd, "@p_objetoTax_nivelTax_nivelTax", DbType.String, p_str_objetoTax_nivelTax_nivelTax)
            m_db.AddInParameter(cmd, "@p_objetoTax_nivelTax_nivelTax_codigo", DbType.String, p_str_objetoTax_nivelTax_nivelTax_codigo)
            '''Se ejecuta la actualización del registro
            Try
                ''' Se obtuvo un resultado
                ds_resultado = m_db.ExecuteDataSet(cmd)
                ' v_count is read from the first row of the last result table. When there is no
                ' row, the exception text is returned instead, in the same string.
                str_resultado = CStr(ds_resultado.Tables(ds_resultado.Tables.Count - 1).Rows(0).Item("v_count"))
                'Se elimina la tabla auxiliar
                ds_resultado.Dispose()
            Catch ex As Exception
                str_resultado = ex.Message
            End Try
            Return str_resultado
        End Function
    End Class
End Namespace
