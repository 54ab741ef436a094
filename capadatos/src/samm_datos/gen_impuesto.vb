' Maps one tax record to an object and wraps the stored procedures that load, insert, update,
' activate and list such records. The public a_ fields hold the values callers edit. The private
' m_ fields keep a snapshot of what the database last held, and f_strActualizar compares the two
' so that it sends only changed columns. Instance write methods return an empty string on success
' and the exception message on failure, while the loading constructor and the list methods throw a
' wrapped exception instead. Shared methods build their own Database each call and never touch
' instance state.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Namespace capadatos.samm_datos

    <Serializable()>
    Public Class gen_impuesto

        ''' <summary>
        ''' Key passed to the update, activate, catalog and auxiliary procedures; it stays 0 until a
        ''' row is loaded or f_strInsertar reads back the new id.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_impuesto As String = ""
        Public a_str_impuesto_codigo As String = ""
        Public a_dbl_valor As Double = 0

        ''' <summary>
        ''' Snapshot fields are set by the loading constructor and refreshed after a successful
        ''' update. Nothing in this class refreshes them after an insert.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_impuesto As String = ""
        Private m_str_impuesto_codigo As String = ""
        Private m_dbl_valor As Double = 0

        ''' <summary>
        ''' uid and eid are set only by the loading constructor (when the column is not DBNull) or
        ''' by f_strInsertar, and are read through the getters below.
        ''' </summary>
        Dim m_str_uid As String = ""
        Dim m_str_eid As String = ""
        ''' <summary>
        ''' User id given to the constructors; it is sent as the modifier on every write, and also
        ''' as the creator on insert.
        ''' </summary>
        Dim m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' This is not serialized, so it is Nothing after deserialization. Of the instance methods,
        ''' f_strInsertar, f_strActualizar and f_strActivar recreate it.
        ''' </summary>
        <NonSerialized()> Dim m_db As Database

        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Leaves every field at its default, so the object starts as a blank record ready for
        ''' f_strInsertar.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' If reg_gen_impuesto returns no row, no error is raised and all fields keep their
        ''' defaults, so a_int_id stays 0. Each column is copied into both the public field and its
        ''' snapshot, so a freshly loaded object shows no differences to f_strActualizar.
        ''' </summary>
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim l_drd_temp As SqlClient.SqlDataReader = Nothing
            Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_gen_impuesto")
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_id)
            Try
                l_drd_temp = m_db.ExecuteReader(l_dbc_comando)
                If l_drd_temp.Read Then
                    ' Comparing the runtime type name with "System.DBNull" acts as a null check; a
                    ' NULL column leaves the default in place and the snapshot matching it.
                    If l_drd_temp.Item("id").GetType.ToString <> "System.DBNull" Then
                        a_int_id = l_drd_temp.Item("id")
                        m_int_id = a_int_id
                    End If
                    If l_drd_temp.Item("uid").GetType.ToString <> "System.DBNull" Then
                        m_str_uid = l_drd_temp.Item("uid")
                    End If
                    If l_drd_temp.Item("eid").GetType.ToString <> "System.DBNull" Then
                        m_str_eid = l_drd_temp.Item("eid")
                    End If
                    If l_drd_temp.Item("active").GetType.ToString <> "System.DBNull" Then
                        a_bol_active = l_drd_temp.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If l_drd_temp.Item("impuesto").GetType.ToString <> "System.DBNull" Then
                        a_str_impuesto = l_drd_temp.Item("impuesto")
                        m_str_impuesto = a_str_impuesto
                    End If
                    If l_drd_temp.Item("impuesto_codigo").GetType.ToString <> "System.DBNull" Then
                        a_str_impuesto_codigo = l_drd_temp.Item("impuesto_codigo")
                        m_str_impuesto_codigo = a_str_impuesto_codigo
                    End If
                    If l_drd_temp.Item("valor").GetType.ToString <> "System.DBNull" Then
                        a_dbl_valor = l_drd_temp.Item("valor")
                        m_dbl_valor = a_dbl_valor
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed here before rethrowing; the Finally block checks IsClosed
                ' again, so it does not close the reader a second time.
                If Not l_drd_temp Is Nothing Then
                    If Not l_drd_temp.IsClosed Then
                        l_drd_temp.Close()
                    End If
                End If
                ' Callers get only the message text prefixed with the class name; no inner
                ' exception is attached.
                Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
            Finally
                If Not l_drd_temp Is Nothing Then
                    If Not l_drd_temp.IsClosed Then
                        l_drd_temp.Close()
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Uses the caller's transaction when one is given, otherwise runs on its own. Returns ""
        ''' on success or the exception message.
        ''' </summary>
        Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim l_int_rowaffected As Integer
            Dim l_str_result As String = ""
            Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("upd_gen_impuesto")
            l_dbc_comando.CommandType = CommandType.StoredProcedure

            ' The id is always sent, because it identifies the row to change.
            m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id) 'lo envia para actualizar

            ' Only fields that differ from the snapshot become parameters. For example, if only
            ' a_dbl_valor changed from 10 to 12, the command carries just @p_id, @p_valor and
            ' @p_id_usuario_Modifico.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            ' VB string <> treats Nothing and "" as equal, so setting a_str_impuesto to Nothing
            ' while the snapshot is "" adds no parameter.
            If a_str_impuesto <> m_str_impuesto Then
                m_db.AddInParameter(l_dbc_comando, "@p_impuesto", DbType.String, a_str_impuesto)
            End If
            If a_str_impuesto_codigo <> m_str_impuesto_codigo Then
                m_db.AddInParameter(l_dbc_comando, "@p_impuesto_codigo", DbType.String, a_str_impuesto_codigo)
            End If
            If a_dbl_valor <> m_dbl_valor Then
                m_db.AddInParameter(l_dbc_comando, "@p_valor", DbType.Double, a_dbl_valor)
            End If
            ' The modifier is always sent, even when no field changed, so a call with no
            ' differences still runs the procedure.
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    ' The affected-row count is stored but never inspected, so an update that
                    ' touches zero rows still returns "".
                    l_int_rowaffected = m_db.ExecuteNonQuery(l_dbc_comando, p_trn) 'lo envia para actualizar
                Else
                    l_int_rowaffected = m_db.ExecuteNonQuery(l_dbc_comando) 'lo envia para actualizar
                End If
                ' The snapshot is refreshed only when execution did not throw. After a failure the
                ' differences remain, so a retry sends the same parameters.
                m_bol_active = a_bol_active
                m_str_impuesto = a_str_impuesto
                m_str_impuesto_codigo = a_str_impuesto_codigo
                m_dbl_valor = a_dbl_valor
            Catch ex As Exception
                l_str_result = ex.Message
            End Try
            Return l_str_result
        End Function

        ''' <summary>
        ''' uid and eid are stored on the instance before the procedure runs, so they stay set even
        ''' if the insert fails. a_bol_active is not sent here and has no effect on the inserted
        ''' row.
        ''' </summary>
        Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

            Dim l_drd_temp As SqlClient.SqlDataReader = Nothing
            Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_impuesto")
            Dim l_str_result As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(l_dbc_comando, "@p_impuesto", DbType.String, a_str_impuesto)
            m_db.AddInParameter(l_dbc_comando, "@p_impuesto_codigo", DbType.String, a_str_impuesto_codigo)
            m_db.AddInParameter(l_dbc_comando, "@p_valor", DbType.Double, a_dbl_valor)

            ' The same user id fills both the creator and the modifier parameters.
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try

                If Not p_trn Is Nothing Then
                    l_drd_temp = m_db.ExecuteReader(l_dbc_comando, p_trn)
                Else
                    l_drd_temp = m_db.ExecuteReader(l_dbc_comando)
                End If

                ' The procedure must return a row with an "id" column; that value becomes
                ' a_int_id. No row yields the Spanish "not inserted" message. m_int_id is left
                ' unchanged in either case.
                If l_drd_temp.Read() Then
                    a_int_id = l_drd_temp.Item("id")
                Else
                    l_str_result = "No se insertó el registro"
                End If
            Catch ex As Exception
                l_str_result = ex.Message
            Finally
                If Not l_drd_temp Is Nothing Then
                    If Not l_drd_temp.IsClosed Then
                        l_drd_temp.Close()
                    End If
                End If
            End Try
            Return l_str_result
        End Function

        Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)


            Dim l_int_rowaffected As Integer
            Dim l_str_result As String = ""
            Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("act_gen_impuesto")

            l_dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    l_int_rowaffected = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
                Else
                    l_int_rowaffected = m_db.ExecuteNonQuery(l_dbc_comando)
                End If
            Catch ex As Exception
                ' Unlike f_strActualizar, the returned message is prefixed with the class and
                ' method name.
                l_str_result = Me.GetType.Name & " - f_strActivar : " & ex.Message
            End Try
            Return l_str_result
        End Function

        ''' <summary>
        ''' The id and the flag arrive as strings. CInt runs outside the Try, so a non-numeric id
        ''' throws to the caller instead of being returned as a message. The flag "0" becomes False;
        ''' any other string, including "" or "false", becomes True.
        ''' </summary>
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String


            Dim l_int_rowaffected As Integer
            Dim l_str_result As String = ""
            ' Each call builds a fresh Database from the connection string, so this method works
            ' without any instance.
            Dim m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("act_gen_impuesto")

            l_dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    l_int_rowaffected = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
                Else
                    l_int_rowaffected = m_db.ExecuteNonQuery(l_dbc_comando)
                End If
            Catch ex As Exception
                l_str_result = " - f_strActivarXID : " & ex.Message
            End Try
            Return l_str_result
        End Function
        Public Shared Function f_dttgen_impuestos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
            Dim l_dts_datos As New DataSet
            Dim l_dbc_comando As DbCommand
            Dim m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            ' Under VB string comparison Nothing also counts as "", so a Nothing eid takes the
            ' unfiltered procedure.
            If p_str_eid = "" Then
                l_dbc_comando = m_db.GetSqlStringCommand("sel_gen_impuestos")
            Else
                l_dbc_comando = m_db.GetSqlStringCommand("sel_gen_impuestos_m")
                m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)


            End If

            l_dbc_comando.CommandType = CommandType.StoredProcedure

            If p_str_filtro <> "" Then
                m_db.AddInParameter(l_dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
            End If

            If p_str_orden <> "" Then
                m_db.AddInParameter(l_dbc_comando, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                m_db.AddInParameter(l_dbc_comando, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
                ' If the procedure returns no result set, Tables(0) throws and the error is
                ' rethrown with the method prefix.
                l_dts_datos.Tables(0).TableName = "gen_impuesto"

                Return l_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttgen_impuestos : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Follows the same eid-based choice as f_dttgen_impuestos, but sends no filter, order or
        ''' field parameters.
        ''' </summary>
        Public Shared Function f_dttListagen_impuestos(p_str_eid As String) As DataTable
            Dim l_dts_datos As New DataSet
            Dim l_dbc_comando As DbCommand
            Dim m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            If p_str_eid = "" Then
                l_dbc_comando = m_db.GetSqlStringCommand("lis_gen_impuestos")
            Else
                l_dbc_comando = m_db.GetSqlStringCommand("lis_gen_impuestos_m")
                m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            l_dbc_comando.CommandType = CommandType.StoredProcedure

            Try
                l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
                l_dts_datos.Tables(0).TableName = "gen_impuesto"

                Return l_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListagen_impuestos : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Uses m_db without the Nothing check that the write methods perform. It needs a
        ''' constructor to have run, or a write method to have recreated m_db after deserialization.
        ''' Only errors reach the caller; the loaded data is not copied into any field.
        ''' </summary>
        Sub f_str_enlazarAuxiliares()
            Dim l_dts_datos As New DataSet
            Dim l_dbc_comando As DbCommand
            l_dbc_comando = m_db.GetSqlStringCommand("reg_gen_impuesto_aux")
            l_dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id)

            Try
                l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
                If l_dts_datos.Tables.Count = 1 Then
                    If l_dts_datos.Tables(0).Rows.Count = 1 Then

                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub

        Function f_dtt_catalogos(p_str_eid As String) As DataTable
            Dim l_dts_datos As New DataSet
            Dim l_dbc_comando As DbCommand
            If p_str_eid = "" Then
                l_dbc_comando = m_db.GetSqlStringCommand("sel_cat_catalogosXimpuesto")
            Else
                l_dbc_comando = m_db.GetSqlStringCommand("sel_cat_catalogosXimpuesto_m")
                m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            l_dbc_comando.CommandType = CommandType.StoredProcedure
            ' The tax id is added in both branches, after the optional eid parameter.
            m_db.AddInParameter(l_dbc_comando, "@p_id_impuesto", DbType.Int32, a_int_id)
            Try
                l_dts_datos = m_db.ExecuteDataSet(l_dbc_comando)
                ' The returned table is also named "gen_impuesto", the same name the list methods
                ' use.
                l_dts_datos.Tables(0).TableName = "gen_impuesto"

                Return l_dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_dttcatalogo : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Runs the same ins_gen_impuesto_aux procedure with the same parameters as
        ''' f_strInsertar_gen_impuesto_aux. It ignores a_int_id and the snapshot and works only from
        ''' its arguments.
        ''' </summary>
        Public Function f_strActualizar_gen_impuesto_aux(p_str_uid As String, p_str_impuesto As String, p_str_impuesto_codigo As String) As String
            Dim l_dts_datos As New DataSet
            Dim result As String = ""
            Dim lims_dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_impuesto_aux")
            lims_dbc_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(lims_dbc_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(lims_dbc_comando, "@p_impuesto", DbType.String, p_str_impuesto)
            m_db.AddInParameter(lims_dbc_comando, "@p_impuesto_codigo", DbType.String, p_str_impuesto_codigo)
            Try
                l_dts_datos = m_db.ExecuteDataSet(lims_dbc_comando)
                ' Reads v_count from the first row of the last result set and returns it as a
                ' string. No result set or no row throws, and that message is returned in the same
                ' string, so a count and an error come back in the same form.
                result = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts_datos.Dispose()
            Catch ex As Exception
                result = ex.Message
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Same body as f_strActualizar_gen_impuesto_aux: it returns v_count from the last result
        ''' set on success, or the exception message on failure.
        ''' </summary>
        Public Function f_strInsertar_gen_impuesto_aux(p_str_uid As String, p_str_impuesto As String, p_str_impuesto_codigo As String) As String
            Dim l_dts_datos As New DataSet
            Dim result As String = ""
            Dim lims_dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_impuesto_aux")
            lims_dbc_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(lims_dbc_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(lims_dbc_comando, "@p_impuesto", DbType.String, p_str_impuesto)
            m_db.AddInParameter(lims_dbc_comando, "@p_impuesto_codigo", DbType.String, p_str_impuesto_codigo)
            Try
                l_dts_datos = m_db.ExecuteDataSet(lims_dbc_comando)
                result = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts_datos.Dispose()
            Catch ex As Exception
                result = ex.Message
            End Try
            Return result
        End Function
    End Class
End Namespace
