' Reads and writes one bodega row through stored procedures, using the Enterprise Library Database
' object built from the connection string that conexion supplies. The public a_ fields hold the
' values a caller edits, and the private m_ fields keep a snapshot of what the id constructor
' loaded; f_strActualizar compares the two so that only changed columns go to upd_gen_bodega.
' Instance lookups and writes key on a_int_id and use m_db, which a constructor sets, while the
' shared methods open their own Database per call. Write methods return an empty string on success
' or an error message, whereas read methods throw a wrapped exception.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.SqlClient
Imports System.Data.Common

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Serializable, but m_db is excluded. After deserialization only f_strActualizar and
    ''' f_strInsertar rebuild it; every other instance method uses m_db as it stands, so it must
    ''' have been set by a constructor in the running process.
    ''' </summary>
    <Serializable()>
    Public Class gen_bodega

        'Atributos publicos
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_bodega As String = ""
        Public a_str_bodega_codigo As String = ""
        Public a_bol_salidasEnRojo As Boolean = True
        Public a_bol_usaLocalizacion As Boolean = False
        Public a_int_id_sucursal As Integer = 0

        ''' <summary>
        ''' Filled only by f_str_enlazarAuxiliares and never sent by insert or update.
        ''' </summary>
        Public a_str_sucursal_aux As String = ""

        'Vaibles de sistema
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_bodega As String = ""
        Private m_str_bodega_codigo As String = ""
        Private m_bol_salidasEnRojo As Boolean = True
        Private m_bol_usaLocalizacion As Boolean = False
        Private m_int_id_sucursal As Integer = 0
        Private m_str_sucursal_aux As String = ""
        ''' <summary>
        ''' Set from the loaded row or from the f_strInsertar arguments, and exposed only through
        ''' the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' The user id fixed at construction, sent as the modifier on every instance write and also
        ''' as the creator on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Excluded from serialization, so it is Nothing in a deserialized copy.
        ''' </summary>
        <NonSerialized()> Dim m_db As Database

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
        ''' Use this for a new record. It only opens the Database, and the fields keep their
        ''' defaults: id 0, active True, salidasEnRojo True, usaLocalizacion False and empty
        ''' strings.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads the row with reg_gen_bodega. If the procedure returns no row, no error is raised
        ''' and the object keeps its defaults with a_int_id 0, so callers must check the id to tell
        ''' a miss from a hit.
        ''' </summary>
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            Dim l_cmd_comando As DbCommand
            Dim l_drw_datos As SqlDataReader = Nothing
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            l_cmd_comando = m_db.GetSqlStringCommand("reg_gen_bodega")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_id)

            Try
                l_drw_datos = m_db.ExecuteReader(l_cmd_comando)
                ' Only the first row is read; any further rows are ignored.
                If l_drw_datos.Read Then
                    ' Each column is tested for DBNull through its runtime type name. A null
                    ' column leaves both the a_ and the m_ value at their default, so the pair
                    ' stays equal and f_strActualizar will not send that column unless the caller
                    ' changes it.
                    If l_drw_datos.Item("id").GetType().ToString <> "System.DBNull" Then
                        ' Both copies are set to the same value, so a freshly loaded object has no
                        ' pending changes.
                        a_int_id = l_drw_datos.Item("id")
                        m_int_id = a_int_id
                    End If
                    ' uid and eid go only to the private fields, because there are no public
                    ' fields for them.
                    If l_drw_datos.Item("uid").GetType().ToString <> "System.DBNull" Then m_str_uid = l_drw_datos.Item("uid")
                    If l_drw_datos.Item("eid").GetType().ToString <> "System.DBNull" Then m_str_eid = l_drw_datos.Item("eid")
                    If l_drw_datos.Item("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = l_drw_datos.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If l_drw_datos.Item("bodega").GetType().ToString <> "System.DBNull" Then
                        a_str_bodega = l_drw_datos.Item("bodega")
                        m_str_bodega = a_str_bodega
                    End If
                    If l_drw_datos.Item("bodega_codigo").GetType().ToString <> "System.DBNull" Then
                        a_str_bodega_codigo = l_drw_datos.Item("bodega_codigo")
                        m_str_bodega_codigo = a_str_bodega_codigo
                    End If
                    If l_drw_datos.Item("salidasEnRojo").GetType().ToString <> "System.DBNull" Then
                        a_bol_salidasEnRojo = l_drw_datos.Item("salidasEnRojo")
                        m_bol_salidasEnRojo = a_bol_salidasEnRojo
                    End If
                    If l_drw_datos.Item("usaLocalizacion").GetType().ToString <> "System.DBNull" Then
                        a_bol_usaLocalizacion = l_drw_datos.Item("usaLocalizacion")
                        m_bol_usaLocalizacion = a_bol_usaLocalizacion
                    End If
                    If l_drw_datos.Item("id_sucursal").GetType().ToString <> "System.DBNull" Then
                        a_int_id_sucursal = l_drw_datos.Item("id_sucursal")
                        m_int_id_sucursal = a_int_id_sucursal
                    End If

                End If
            Catch ex As Exception
                ' Closes the reader before rethrowing; the IsClosed test in Finally keeps it from
                ' being closed twice. The new exception carries only the type name and message,
                ' not the original as inner exception.
                If Not l_drw_datos Is Nothing Then If Not l_drw_datos.IsClosed Then l_drw_datos.Close()
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If Not l_drw_datos Is Nothing Then If Not l_drw_datos.IsClosed Then l_drw_datos.Close()
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim l_int_filasAfectadas As Integer
            Dim l_str_salida = ""
            Dim l_cmd_comando As DbCommand
            ' Rebuilds the Database when it is Nothing, as it is after deserialization.
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            l_cmd_comando = m_db.GetSqlStringCommand("upd_gen_bodega")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
            ' Comparison is by value, so setting a field back to its loaded value drops it from
            ' the command.
            If a_bol_active <> m_bol_active Then m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            If a_str_bodega <> m_str_bodega Then m_db.AddInParameter(l_cmd_comando, "@p_bodega", DbType.String, a_str_bodega)
            If a_str_bodega_codigo <> m_str_bodega_codigo Then m_db.AddInParameter(l_cmd_comando, "@p_bodega_codigo", DbType.String, a_str_bodega_codigo)
            If a_bol_salidasEnRojo <> m_bol_salidasEnRojo Then m_db.AddInParameter(l_cmd_comando, "@p_salidasEnRojo", DbType.Boolean, a_bol_salidasEnRojo)
            If a_bol_usaLocalizacion <> m_bol_usaLocalizacion Then m_db.AddInParameter(l_cmd_comando, "@p_usaLocalizacion", DbType.Boolean, a_bol_usaLocalizacion)
            If a_int_id_sucursal <> m_int_id_sucursal Then m_db.AddInParameter(l_cmd_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)

            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' With a transaction, the command runs on that transaction's connection, and
                ' commit or rollback stays with the caller.
                If p_trn IsNot Nothing Then
                    l_int_filasAfectadas = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    l_int_filasAfectadas = m_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                l_str_salida = ex.Message
            End Try
            Return l_str_salida
        End Function

        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

            Dim l_drw_datos As SqlDataReader = Nothing
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_cmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_bodega")
            Dim l_str_salida = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, m_str_eid)
            ' a_bol_active is not sent, so the active flag of a new row is whatever the procedure
            ' gives it; f_strActivar sets it afterwards.
            m_db.AddInParameter(l_cmd_comando, "@p_bodega", DbType.String, a_str_bodega)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_codigo", DbType.String, a_str_bodega_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_salidasEnRojo", DbType.Boolean, a_bol_salidasEnRojo)
            m_db.AddInParameter(l_cmd_comando, "@p_usaLocalizacion", DbType.Boolean, a_bol_usaLocalizacion)
            m_db.AddInParameter(l_cmd_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)

            ' The same construction-time user is recorded as both creator and modifier.
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    l_drw_datos = m_db.ExecuteReader(l_cmd_comando, p_trn)
                Else
                    l_drw_datos = m_db.ExecuteReader(l_cmd_comando)
                End If

                ' When there is no result row, this fixed message is returned. A DBNull id fails
                ' the conversion, and that error is caught and returned as the message.
                If l_drw_datos.Read Then
                    a_int_id = l_drw_datos.Item("id")
                Else
                    l_str_salida = "No se insertó el registro"
                End If
            Catch ex As Exception
                l_str_salida = ex.Message
            Finally
                ' The reader is closed in every path, including failure, before the message is
                ' returned.
                If Not l_drw_datos Is Nothing Then If Not l_drw_datos.IsClosed Then l_drw_datos.Close()
            End Try
            Return l_str_salida
        End Function

        ''' <summary>
        ''' Sets the active flag of the row with id a_int_id to a_bol_active, with no comparison
        ''' against the snapshot. The returned error is prefixed with the type name; success returns
        ''' "".
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim l_int_filasAfectadas As Integer
            Dim l_str_salida = ""
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("act_gen_bodega")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    l_int_filasAfectadas = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    l_int_filasAfectadas = m_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                l_str_salida = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return l_str_salida
        End Function

        ''' <summary>
        ''' Shared form that takes the id and the flag as strings, so a caller without an instance
        ''' can toggle a row. The transaction parameter is required but may be Nothing, in which
        ''' case the command runs on its own connection.
        ''' </summary>
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
            Dim l_int_filasAfectadas As Integer
            Dim l_str_salida = ""
            ' Each call builds its own Database, so this method never depends on an instance's
            ' m_db.
            Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = l_db_db.GetSqlStringCommand("act_gen_bodega")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            ' CInt runs before the Try, so a non-numeric id throws to the caller instead of being
            ' returned as a message.
            l_db_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only "0" gives False; any other text, such as "1", "" or "false", gives True.
            l_db_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            l_db_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    l_int_filasAfectadas = l_db_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    l_int_filasAfectadas = l_db_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                l_str_salida = " - f_strActivarXID : " + ex.Message
            End Try
            Return l_str_salida
        End Function

        Public Shared Function f_dttgen_bodegas(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
            Dim l_dtt_resultados As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                l_cmd_comando = l_db_db.GetSqlStringCommand("sel_gen_bodegas")
            Else
                l_cmd_comando = l_db_db.GetSqlStringCommand("sel_gen_bodegas_m")
                l_db_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            ' The three strings are passed through unchanged as parameters; their format is
            ' whatever the procedure accepts.
            If Not p_str_filtro = "" Then l_db_db.AddInParameter(l_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
            If Not p_str_orden = "" Then l_db_db.AddInParameter(l_cmd_comando, "@p_orden", DbType.String, p_str_orden)
            If Not p_str_campos = "" Then l_db_db.AddInParameter(l_cmd_comando, "@p_campos", DbType.String, p_str_campos)
            Try
                l_dtt_resultados = l_db_db.ExecuteDataSet(l_cmd_comando)
                ' The first table is renamed so that consumers can find it by this name.
                l_dtt_resultados.Tables(0).TableName = "gen_bodega"
                Return l_dtt_resultados.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttgen_bodegas : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same as f_dttgen_bodegas but with no filter, order or field list, using the lis_
        ''' procedures instead.
        ''' </summary>
        Public Shared Function f_dttListagen_bodegas(p_str_eid As String) As DataTable
            Dim l_dtt_resultados As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                l_cmd_comando = l_db_db.GetSqlStringCommand("lis_gen_bodegas")
            Else
                l_cmd_comando = l_db_db.GetSqlStringCommand("lis_gen_bodegas_m")
                l_db_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            Try
                l_dtt_resultados = l_db_db.ExecuteDataSet(l_cmd_comando)
                l_dtt_resultados.Tables(0).TableName = "gen_bodega"
                Return l_dtt_resultados.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListagen_bodegas : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Fills a_str_sucursal_aux from the "sucursal" column of the row for a_int_id. It assigns
        ''' only when exactly one table with exactly one row comes back; otherwise the field keeps
        ''' its earlier value. A DBNull in that column fails the String conversion, and the error is
        ''' rethrown wrapped.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim l_dtt_resultado As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            l_cmd_comando = m_db.GetSqlStringCommand("reg_gen_bodega_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)


            Try
                l_dtt_resultado = m_db.ExecuteDataSet(l_cmd_comando)
                If l_dtt_resultado.Tables.Count = 1 Then
                    If l_dtt_resultado.Tables(0).Rows.Count = 1 Then
                        a_str_sucursal_aux = l_dtt_resultado.Tables(0).Rows(0)("sucursal")
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Lists the users linked to this bodega by a_int_id, so it needs a loaded or inserted id.
        ''' The eid chooses the _m procedure as in the shared lists.
        ''' </summary>
        Public Function f_dtt_bodega_usuarios(p_str_eid As String) As DataTable
            Dim l_dtt_resultado As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            If p_str_eid = "" Then
                l_cmd_comando = m_db.GetSqlStringCommand("sel_gen_bodega_usuariosXbodega")
            Else
                l_cmd_comando = m_db.GetSqlStringCommand("sel_gen_bodega_usuariosXbodega_m")
                m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id_bodega", DbType.Int32, a_int_id)
            Try

                l_dtt_resultado = m_db.ExecuteDataSet(l_cmd_comando)
                ' The table is named "gen_bodega" here as well, even though its rows come from a
                ' different procedure.
                l_dtt_resultado.Tables(0).TableName = "gen_bodega"
                Return l_dtt_resultado.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttbodega_usuario : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as f_dtt_bodega_usuarios, returning the catalog rows that the procedure
        ''' links to this bodega id.
        ''' </summary>
        Public Function f_dtt_catalogo_bodegas(p_str_eid As String) As DataTable
            Dim l_dtt_resultado As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            If p_str_eid = "" Then
                l_cmd_comando = m_db.GetSqlStringCommand("sel_cat_catalogo_bodegasXbodega")
            Else
                l_cmd_comando = m_db.GetSqlStringCommand("sel_cat_catalogo_bodegasXbodega_m")
                m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id_bodega", DbType.Int32, a_int_id)
            Try

                l_dtt_resultado = m_db.ExecuteDataSet(l_cmd_comando)
                l_dtt_resultado.Tables(0).TableName = "gen_bodega"
                Return l_dtt_resultado.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttcatalogo_bodega : " + ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Same pattern again, returning the document items that the procedure links to this bodega
        ''' id.
        ''' </summary>
        Public Function f_dtt_itemDocumentos(p_str_eid As String) As DataTable
            Dim l_dtt_resultado As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            If p_str_eid = "" Then
                l_cmd_comando = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXbodega")
            Else
                l_cmd_comando = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXbodega_m")
                m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id_bodega", DbType.Int32, a_int_id)
            Try

                l_dtt_resultado = m_db.ExecuteDataSet(l_cmd_comando)
                l_dtt_resultado.Tables(0).TableName = "gen_bodega"
                Return l_dtt_resultado.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttitemDocumento : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Runs ins_gen_bodega_aux with the three given strings and none of the instance fields
        ''' except m_db. It returns the "v_count" value as text on success or the exception message
        ''' on failure, so the caller has to tell the two apart by content.
        ''' f_strInsertar_gen_bodega_aux sends the same procedure with the same parameters.
        ''' </summary>
        Public Function f_strActualizar_gen_bodega_aux(p_str_uid As String, p_str_bodega As String, p_str_bodega_codigo As String) As String
            Dim l_str_salida = ""
            Dim l_dtt_resultado As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            l_cmd_comando = m_db.GetSqlStringCommand("ins_gen_bodega_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega", DbType.String, p_str_bodega)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_codigo", DbType.String, p_str_bodega_codigo)


            Try
                l_dtt_resultado = m_db.ExecuteDataSet(l_cmd_comando)
                ' Reads the last result set, so any earlier result sets the procedure emits are
                ' skipped. An empty last table makes Rows(0) throw, and that error is returned as
                ' the message.
                l_str_salida = l_dtt_resultado.Tables(l_dtt_resultado.Tables.Count - 1).Rows(0)("v_count")
                ' Disposed only on success; on failure the DataSet is left to the garbage
                ' collector.
                l_dtt_resultado.Dispose()
            Catch ex As Exception
                l_str_salida = ex.Message
            End Try

            Return l_str_salida
        End Function

        ''' <summary>
        ''' Identical in command and parameters to f_strActualizar_gen_bodega_aux, and it returns
        ''' v_count or the error text in the same way.
        ''' </summary>
        Public Function f_strInsertar_gen_bodega_aux(p_str_uid As String, p_str_bodega As String, p_str_bodega_codigo As String) As String
            Dim l_str_salida = ""
            Dim l_dtt_resultado As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            l_cmd_comando = m_db.GetSqlStringCommand("ins_gen_bodega_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega", DbType.String, p_str_bodega)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_codigo", DbType.String, p_str_bodega_codigo)


            Try
                l_dtt_resultado = m_db.ExecuteDataSet(l_cmd_comando)
                l_str_salida = l_dtt_resultado.Tables(l_dtt_resultado.Tables.Count - 1).Rows(0)("v_count")
                l_dtt_resultado.Dispose()
            Catch ex As Exception
                l_str_salida = ex.Message
            End Try

            Return l_str_salida
        End Function

        ''' <summary>
        ''' Sends all ten arguments to ins_gen_bodega_usuario unchanged; no instance field except
        ''' m_db is read, so a_int_id plays no part and the bodega comes from p_int_id_bodega. The
        ''' creation date travels as a string, so its format must be one the procedure accepts.
        ''' </summary>
        Public Function f_strActualizar_gen_bodega_usuario(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_bodega_usuario As String, p_int_id_usuario As Integer, p_int_id_bodega As Integer, p_bol_sugerir As Boolean) As String
            Dim l_str_salida = ""
            Dim l_dtt_resultado As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            l_cmd_comando = m_db.GetSqlStringCommand("ins_gen_bodega_usuario")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_cmd_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_usuario", DbType.String, p_str_bodega_usuario)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario", DbType.Int32, p_int_id_usuario)
            m_db.AddInParameter(l_cmd_comando, "@p_id_bodega", DbType.Int32, p_int_id_bodega)
            m_db.AddInParameter(l_cmd_comando, "@p_sugerir", DbType.Boolean, p_bol_sugerir)

            Try
                l_dtt_resultado = m_db.ExecuteDataSet(l_cmd_comando)
                ' As with the aux calls, the result is v_count from the first row of the last
                ' table, or the exception text.
                l_str_salida = l_dtt_resultado.Tables(l_dtt_resultado.Tables.Count - 1).Rows(0)("v_count")
                l_dtt_resultado.Dispose()
            Catch ex As Exception
                l_str_salida = ex.Message
            End Try

            Return l_str_salida
        End Function

        ''' <summary>
        ''' Same procedure and parameters as f_strActualizar_gen_bodega_usuario; the two differ only
        ''' in name.
        ''' </summary>
        Public Function f_strInsertar_gen_bodega_usuario(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_bodega_usuario As String, p_int_id_usuario As Integer, p_int_id_bodega As Integer, p_bol_sugerir As Boolean) As String
            Dim l_str_salida = ""
            Dim l_dtt_resultado As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            l_cmd_comando = m_db.GetSqlStringCommand("ins_gen_bodega_usuario")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_cmd_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_usuario", DbType.String, p_str_bodega_usuario)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario", DbType.Int32, p_int_id_usuario)
            m_db.AddInParameter(l_cmd_comando, "@p_id_bodega", DbType.Int32, p_int_id_bodega)
            m_db.AddInParameter(l_cmd_comando, "@p_sugerir", DbType.Boolean, p_bol_sugerir)

            Try
                l_dtt_resultado = m_db.ExecuteDataSet(l_cmd_comando)
                l_str_salida = l_dtt_resultado.Tables(l_dtt_resultado.Tables.Count - 1).Rows(0)("v_count")
                l_dtt_resultado.Dispose()
            Catch ex As Exception
                l_str_salida = ex.Message
            End Try

            Return l_str_salida
        End Function

        ''' <summary>
        ''' Sends the four descriptive strings and the uid to ins_gen_bodega_usuario_aux and returns
        ''' v_count or the error text. It reads no instance field except m_db.
        ''' </summary>
        Public Function f_strActualizar_gen_bodega_usuario_aux(p_str_uid As String, p_str_bodega_usuario_usuario_usuario As String, p_str_bodega_usuario_usuario_usuario_codigo As String, p_str_bodega_usuario_bodega_bodega As String, p_str_bodega_usuario_bodega_bodega_codigo As String) As String
            Dim l_str_salida = ""
            Dim l_dtt_resultado As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            l_cmd_comando = m_db.GetSqlStringCommand("ins_gen_bodega_usuario_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_usuario_usuario_usuario", DbType.String, p_str_bodega_usuario_usuario_usuario)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_usuario_usuario_usuario_codigo", DbType.String, p_str_bodega_usuario_usuario_usuario_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_usuario_bodega_bodega", DbType.String, p_str_bodega_usuario_bodega_bodega)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_usuario_bodega_bodega_codigo", DbType.String, p_str_bodega_usuario_bodega_bodega_codigo)


            Try
                l_dtt_resultado = m_db.ExecuteDataSet(l_cmd_comando)
                ' An empty or missing last table ends in the Catch, and the caller gets that
                ' exception's message.
                l_str_salida = l_dtt_resultado.Tables(l_dtt_resultado.Tables.Count - 1).Rows(0)("v_count")
                l_dtt_resultado.Dispose()
            Catch ex As Exception
                l_str_salida = ex.Message
            End Try

            Return l_str_salida
        End Function

        ''' <summary>
        ''' Same procedure, parameters and result as f_strActualizar_gen_bodega_usuario_aux.
        ''' </summary>
        Public Function f_strInsertar_gen_bodega_usuario_aux(p_str_uid As String, p_str_bodega_usuario_usuario_usuario As String, p_str_bodega_usuario_usuario_usuario_codigo As String, p_str_bodega_usuario_bodega_bodega As String, p_str_bodega_usuario_bodega_bodega_codigo As String) As String
            Dim l_str_salida = ""
            Dim l_dtt_resultado As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand

            l_cmd_comando = m_db.GetSqlStringCommand("ins_gen_bodega_usuario_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_usuario_usuario_usuario", DbType.String, p_str_bodega_usuario_usuario_usuario)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_usuario_usuario_usuario_codigo", DbType.String, p_str_bodega_usuario_usuario_usuario_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_usuario_bodega_bodega", DbType.String, p_str_bodega_usuario_bodega_bodega)
            m_db.AddInParameter(l_cmd_comando, "@p_bodega_usuario_bodega_bodega_codigo", DbType.String, p_str_bodega_usuario_bodega_bodega_codigo)


            Try
                l_dtt_resultado = m_db.ExecuteDataSet(l_cmd_comando)
                ' v_count is returned as text, so a caller that wants a number must convert it and
                ' handle the error-message case first.
                l_str_salida = l_dtt_resultado.Tables(l_dtt_resultado.Tables.Count - 1).Rows(0)("v_count")
                l_dtt_resultado.Dispose()
            Catch ex As Exception
                l_str_salida = ex.Message
            End Try

            Return l_str_salida
        End Function


    End Class
End Namespace
