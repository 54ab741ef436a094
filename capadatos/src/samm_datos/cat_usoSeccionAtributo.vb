Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Namespace capadatos.samm_datos

    ''' <summary>
    ''' Public a_ fields hold the values callers edit, and the private m_ fields hold the values as
    ''' last loaded. f_strActualizar compares the two sets to decide which columns to send.
    ''' </summary>
    <Serializable()> _
    Public Class cat_usoSeccionAtributo
        'Atributos de la clase 
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_usoSeccionAtributo As String = ""
        Public a_str_usoSeccionAtributo_codigo As String = ""

        'Atributos de solo lectura
        Private m_int_id As Integer = 0
        ''' <summary>
        ''' Snapshot of the loaded row. It is set only by the loading constructor, so after
        ''' New(p_int_idUsuarioModifico) it keeps these defaults: active True and empty strings.
        ''' </summary>
        Private m_bol_active As Boolean = True
        Private m_str_usoSeccionAtributo As String = ""
        Private m_str_usoSeccionAtributo_codigo As String = ""
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        Private m_int_id_usuario_modifico As Integer = 0

        'Metodo para poder acceder al valor de m_str_uid
        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        'Metodo para poder acceder al valor de m_str_eid
        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        'Metodo para poder acceder al valor de m_int_id_usuario_modifico
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        'Define un objeto de conexion a la BD
        <NonSerialized()> Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        'Constructor de la clase
        Public Sub New(p_int_idUsuarioModifico As Integer)
            ' This constructor reads nothing from the database. It only records which user will be
            ' written as creator or modifier.
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        'Constructor Nuevo
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            Dim drd_temporal As SqlDataReader = Nothing
            Dim dbcm_temporal As Common.DbCommand

            'Define el SP a ejecutar con la conexion a la BD
            dbcm_temporal = m_db.GetSqlStringCommand("reg_cat_usoSeccionAtributo")
            dbcm_temporal.CommandType = CommandType.StoredProcedure

            'Asignamos los atributos los valores recibidos en la funcion
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            'Añade a la sentencia los parametros necesario para realizar la consulta
            m_db.AddInParameter(dbcm_temporal, "@p_id", DbType.Int32, p_id)

            'Ejecuta la sentencia SQL e introduce los datos que retorne en al atributo de solo lectura
            Try
                drd_temporal = m_db.ExecuteReader(dbcm_temporal)

                ' When no row matches p_id, nothing is assigned and no error is raised, so
                ' a_int_id stays 0.
                If drd_temporal.Read Then
                    ' NULL columns are skipped, so the field keeps its default value (0, True or
                    ' "").
                    If drd_temporal("id").GetType.ToString <> "System.DBNull" Then
                        a_int_id = drd_temporal("id")
                        ' The value is mirrored into the snapshot so a later update sends only
                        ' what the caller changes afterwards.
                        m_int_id = a_int_id
                    End If
                    If drd_temporal("uid").GetType.ToString <> "System.DBNull" Then
                        m_str_uid = drd_temporal("uid")
                    End If
                    If drd_temporal("eid").GetType.ToString <> "System.DBNull" Then
                        m_str_eid = drd_temporal("eid")
                    End If
                    If drd_temporal("active").GetType.ToString <> "System.DBNull" Then
                        a_bol_active = drd_temporal("active")
                        m_bol_active = a_bol_active
                    End If
                    If drd_temporal("usoSeccionAtributo").GetType.ToString <> "System.DBNull" Then
                        a_str_usoSeccionAtributo = drd_temporal("usoSeccionAtributo")
                        m_str_usoSeccionAtributo = a_str_usoSeccionAtributo
                    End If
                    If drd_temporal("usoSeccionAtributo_codigo").GetType.ToString <> "System.DBNull" Then
                        a_str_usoSeccionAtributo_codigo = drd_temporal("usoSeccionAtributo_codigo")
                        m_str_usoSeccionAtributo_codigo = a_str_usoSeccionAtributo_codigo
                    End If
                End If
            Catch expc_excepcion As Exception
                ' The reader is closed before the exception is wrapped. The IsClosed check keeps
                ' the Finally block from closing it a second time.
                If drd_temporal IsNot Nothing Then If Not drd_temporal.IsClosed Then drd_temporal.Close()
                ' Callers receive a plain Exception whose message starts with the class name,
                ' followed by the original message.
                Throw New Exception(Me.GetType().Name + "- New   : " + expc_excepcion.Message)
            Finally
                If drd_temporal IsNot Nothing Then If Not drd_temporal.IsClosed Then drd_temporal.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Updates the entry identified by a_int_id. It runs inside p_trn when one is given and
        ''' otherwise on its own connection.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
            Dim int_registrosAfectados As Integer
            Dim str_resultado As String = ""
            Dim dbcm_comando As Common.DbCommand

            'Define el SP a ejecutar con la conexion a la BD
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            dbcm_comando = m_db.GetSqlStringCommand("upd_cat_usoSeccionAtributo")
            dbcm_comando.CommandType = CommandType.StoredProcedure

            'Agrega los parametro que tienen informacion y los que no definen cual es la condicion para actualizar el registro
            m_db.AddInParameter(dbcm_comando, "@p_id", DbType.Int32, a_int_id)
            ' Only fields that differ from the snapshot are sent. On an object that was never
            ' loaded, setting active to True or a text to "" matches the default and is not sent.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(dbcm_comando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_usoSeccionAtributo <> m_str_usoSeccionAtributo Then
                m_db.AddInParameter(dbcm_comando, "@p_usoSeccionAtributo", DbType.String, a_str_usoSeccionAtributo)
            End If
            If a_str_usoSeccionAtributo_codigo <> m_str_usoSeccionAtributo_codigo Then
                m_db.AddInParameter(dbcm_comando, "@p_usoSeccionAtributo_codigo", DbType.String, a_str_usoSeccionAtributo_codigo)
            End If
            ' The modifying user is sent on every update, even when no other field changed.
            m_db.AddInParameter(dbcm_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            'Ejecuta el SP
            Try
                If p_trn IsNot Nothing Then
                    int_registrosAfectados = m_db.ExecuteNonQuery(dbcm_comando, p_trn)
                Else
                    int_registrosAfectados = m_db.ExecuteNonQuery(dbcm_comando)
                End If
            Catch expc_net As Exception
                ' Failures come back as the exception message, and an empty string means no
                ' exception was raised. The affected row count is not part of the result.
                str_resultado = expc_net.Message
            End Try

            Return str_resultado
        End Function

        ''' <summary>
        ''' Returns "" on success, otherwise a message. On success the new id is left in a_int_id,
        ''' so f_strActualizar and f_strActivar can target that row.
        ''' </summary>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
            Dim drd_temporal As SqlDataReader = Nothing
            Dim dbcm_comando As Common.DbCommand
            Dim str_resultado As String = ""

            ' m_db is marked NonSerialized, so it is Nothing after the object is deserialized.
            ' Here it is rebuilt before use.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            'Define el SP a ejecutar con la conexion a la BD
            dbcm_comando = m_db.GetSqlStringCommand("ins_cat_usoSeccionAtributo")
            ' uid and eid are stored on the object before the procedure runs, so f_str_getUid and
            ' f_str_getEid return them even if the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            dbcm_comando.CommandType = CommandType.StoredProcedure

            'Añade a la sentencia los parametros necesario para insertar el registro
            m_db.AddInParameter(dbcm_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbcm_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(dbcm_comando, "@p_usoSeccionAtributo", DbType.String, a_str_usoSeccionAtributo)
            m_db.AddInParameter(dbcm_comando, "@p_usoSeccionAtributo_codigo", DbType.String, a_str_usoSeccionAtributo_codigo)
            ' On insert, the same user is recorded as both creator and modifier.
            m_db.AddInParameter(dbcm_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbcm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            'Ejecuta la sentencia SQL
            Try
                If p_trn IsNot Nothing Then
                    drd_temporal = m_db.ExecuteReader(dbcm_comando, p_trn)
                Else
                    drd_temporal = m_db.ExecuteReader(dbcm_comando)
                End If
                ' The procedure is expected to return the new id in its first row. If it returns
                ' no row, the method gives a fixed message and a_int_id keeps its previous value.
                If drd_temporal.Read Then
                    a_int_id = drd_temporal("id")
                Else
                    'No get id when insert
                    str_resultado = "No se insertó el registro"
                End If
            Catch expc_net As Exception
                str_resultado = expc_net.Message
            Finally
                If drd_temporal IsNot Nothing Then If Not drd_temporal.IsClosed Then drd_temporal.Close()
            End Try

            Return str_resultado
        End Function

        Public Function f_strActivar(Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
            Dim int_registrosAfectados As Integer
            Dim str_resultado As String = ""
            Dim dbcm_comando As Common.DbCommand

            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            'Define el SP a ejecutar con la conexion a la BD
            dbcm_comando = m_db.GetSqlStringCommand("act_cat_usoSeccionAtributo")
            dbcm_comando.CommandType = CommandType.StoredProcedure

            'Agrega los parametro que tienen informacion y los que no definen cual es la condicion para actualizar el registro
            m_db.AddInParameter(dbcm_comando, "@p_id", DbType.Int32, a_int_id)
            ' Unlike f_strActualizar, a_bol_active is always sent here, whether or not it changed.
            m_db.AddInParameter(dbcm_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(dbcm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            'Ejecuta el SP
            Try
                If p_trn IsNot Nothing Then
                    int_registrosAfectados = m_db.ExecuteNonQuery(dbcm_comando, p_trn)
                Else
                    int_registrosAfectados = m_db.ExecuteNonQuery(dbcm_comando)
                End If
            Catch expc_Error As Exception
                str_resultado = Me.GetType().Name + " - f_strActivar : " + expc_Error.Message
            End Try

            Return str_resultado
        End Function

        ''' <summary>
        ''' Shared version of f_strActivar that takes the id and state as text. It opens its own
        ''' Database because no instance exists.
        ''' </summary>
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As System.Data.Common.DbTransaction) As String
            Dim int_registrosAfectados As Integer
            Dim str_resultado As String = ""
            Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbcm_comando As Common.DbCommand

            'Define el SP a ejecutar con la conexion a la BD
            dbcm_comando = m_db.GetSqlStringCommand("act_cat_usoSeccionAtributo")
            dbcm_comando.CommandType = CommandType.StoredProcedure

            'Agrega los parametro que tienen informacion y los que no definen cual es la condicion para actualizar el registro
            m_db.AddInParameter(dbcm_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only "0" means inactive. "1", "true" and "" all map to True.
            m_db.AddInParameter(dbcm_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            m_db.AddInParameter(dbcm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            'Ejecuta el SP
            Try
                If p_trn IsNot Nothing Then
                    int_registrosAfectados = m_db.ExecuteNonQuery(dbcm_comando, p_trn)
                Else
                    int_registrosAfectados = m_db.ExecuteNonQuery(dbcm_comando)
                End If
            Catch expc_Error As Exception
                str_resultado = " - f_strActivarXID : " + expc_Error.Message
            End Try

            Return str_resultado
        End Function

        Public Shared Function f_dttcat_usoSeccionAtributos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
            Dim dbcm_comando As Common.DbCommand = Nothing
            Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dts_temporal As New DataSet

            'Define el SP a ejecutar con la conexion a la BD
            If p_str_eid = "" Then
                ' An empty eid selects the general procedure without @p_eid. Any other value
                ' selects the _m variant and passes the eid.
                dbcm_comando = m_db.GetSqlStringCommand("sel_cat_usoSeccionAtributos")
            Else
                dbcm_comando = m_db.GetSqlStringCommand("sel_cat_usoSeccionAtributos_m")
                m_db.AddInParameter(dbcm_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbcm_comando.CommandType = CommandType.StoredProcedure

            'Si se filtra por algun campo
            If p_str_filtro <> "" Then
                ' Filter, order and field list are each added only when non-empty, so an empty
                ' argument leaves that parameter out of the call.
                m_db.AddInParameter(dbcm_comando, "@p_filtro", DbType.String, p_str_filtro)
            End If
            'Si se ordena por algun campo
            If p_str_orden <> "" Then
                m_db.AddInParameter(dbcm_comando, "@p_orden", DbType.String, p_str_orden)
            End If
            'Si se utiliza click derecho y quitar columna
            If p_str_campos <> "" Then
                m_db.AddInParameter(dbcm_comando, "@p_campos", DbType.String, p_str_campos)
            End If

            'Ejecuta el SP
            Try
                ' There is no transaction overload here, so the read runs on its own connection.
                ' Errors are rethrown with the method name prefixed.
                dts_temporal = m_db.ExecuteDataSet(dbcm_comando)
                ' Only the first result set is returned, renamed so callers see a fixed table
                ' name.
                dts_temporal.Tables(0).TableName = "cat_usoSeccionAtributo"
                Return dts_temporal.Tables(0)
            Catch expc_net As Exception
                Throw New Exception("f_dttcat_usoSeccionAtributos : " + expc_net.Message)
            End Try
        End Function

        Public Shared Function f_dttListacat_usoSeccionAtributos(p_str_eid As String) As DataTable
            Dim dbcm_comando As Common.DbCommand = Nothing
            Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dts_temporal As New DataSet

            'Define el SP a ejecutar con la conexion a la BD
            If p_str_eid = "" Then
                ' Same eid rule as f_dttcat_usoSeccionAtributos: "" selects the general list,
                ' anything else selects the _m list with @p_eid.
                dbcm_comando = m_db.GetSqlStringCommand("lis_cat_usoSeccionAtributos")
            Else
                dbcm_comando = m_db.GetSqlStringCommand("lis_cat_usoSeccionAtributos_m")
                m_db.AddInParameter(dbcm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            dbcm_comando.CommandType = CommandType.StoredProcedure

            'Ejecuta el SP
            Try
                dts_temporal = m_db.ExecuteDataSet(dbcm_comando)
                dts_temporal.Tables(0).TableName = "cat_usoSeccionAtributo"
                Return dts_temporal.Tables(0)
            Catch expc_net As Exception
                Throw New Exception(" - f_dttListacat_usoSeccionAtributos : " + expc_net.Message)
            End Try
        End Function

        Public Sub f_str_enlazarAuxiliares()
            Dim dst_temporal As New DataSet
            Dim dbcm_comando As Common.DbCommand

            'Define el SP a ejecutar con la conexion a la BD
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            dbcm_comando = m_db.GetSqlStringCommand("reg_cat_usoSeccionAtributo_aux")
            dbcm_comando.CommandType = CommandType.StoredProcedure

            'Añade a la sentencia los parametros necesario para realizar la consulta
            m_db.AddInParameter(dbcm_comando, "@p_id", DbType.Int32, a_int_id)

            'Ejecuta el SP
            Try
                dst_temporal = m_db.ExecuteDataSet(dbcm_comando)

                If dst_temporal.Tables.Count = 1 Then
                    If dst_temporal.Tables(0).Rows.Count = 1 Then
                    End If
                End If
            Catch expc_net As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + expc_net.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the section attributes linked to a_int_id, so the entry must be loaded or
        ''' inserted first. With a_int_id at 0 the procedure receives 0.
        ''' </summary>
        Public Function f_dtt_seccionAtributos(p_str_eid As String) As DataTable
            Dim dst_temporal As New DataSet
            Dim dbcm_comando As Common.DbCommand

            'Define el SP a ejecutar con la conexion a la BD
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            If p_str_eid = "" Then
                dbcm_comando = m_db.GetSqlStringCommand("sel_cat_seccionAtributosXusoSeccionAtributo")
            Else
                dbcm_comando = m_db.GetSqlStringCommand("sel_cat_seccionAtributosXusoSeccionAtributo_m")
                m_db.AddInParameter(dbcm_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbcm_comando.CommandType = CommandType.StoredProcedure

            'Añade a la sentencia los parametros necesario para realizar la consulta
            m_db.AddInParameter(dbcm_comando, "@p_id_usoSeccionAtributo", DbType.Int32, a_int_id)

            'Ejecuta el SP
            Try
                dst_temporal = m_db.ExecuteDataSet(dbcm_comando)
                ' The table gets the same name as the catalogue listings even though its rows are
                ' section attributes.
                dst_temporal.Tables(0).TableName = "cat_usoSeccionAtributo"

                Return dst_temporal.Tables(0)
            Catch expc_net As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttseccionAtributo : " + expc_net.Message)
            End Try
        End Function

        ''' <summary>
        ''' Calls the same procedure, with the same parameters, as
        ''' f_strInsertar_cat_usoSeccionAtributo_aux.
        ''' </summary>
        Public Function f_strActualizar_cat_usoSeccionAtributo_aux(p_str_uid As String, p_str_usoSeccionAtributo As String, p_str_usoSeccionAtributo_codigo As String) As String
            Dim dst_temporal As New DataSet
            Dim str_return As String = ""
            Dim dbcm_comando As Common.DbCommand

            'Define el SP a ejecutar con la conexion a la BD
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            dbcm_comando = m_db.GetSqlStringCommand("ins_cat_usoSeccionAtributo_aux")
            dbcm_comando.CommandType = CommandType.StoredProcedure

            'Agrega los parametros de la tabla principal como condicion para actualizar su informacion
            m_db.AddInParameter(dbcm_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbcm_comando, "@p_usoSeccionAtributo", DbType.String, p_str_usoSeccionAtributo)
            m_db.AddInParameter(dbcm_comando, "@p_usoSeccionAtributo_codigo", DbType.String, p_str_usoSeccionAtributo_codigo)

            'Ejecuta el SP
            Try
                dst_temporal = m_db.ExecuteDataSet(dbcm_comando)
                ' v_count is read from the first row of the last result set. For example, with
                ' three result sets it comes from Tables(2). If there is no result set or no row,
                ' the exception message is returned in place of the count.
                str_return = dst_temporal.Tables(dst_temporal.Tables.Count - 1).Rows(0).Item("v_count")
                dst_temporal.Dispose()
            Catch expc_net As Exception
                str_return = expc_net.Message
            End Try

            Return str_return
        End Function

        Public Function f_strInsertar_cat_usoSeccionAtributo_aux(p_str_uid As String, p_str_usoSeccionAtributo As String, p_str_usoSeccionAtributo_codigo As String) As String
            Dim dst_temporal As New DataSet
            Dim str_return As String = ""
            Dim dbcm_comando As Common.DbCommand

            'Define el SP a ejecutar con la conexion a la BD
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            dbcm_comando = m_db.GetSqlStringCommand("ins_cat_usoSeccionAtributo_aux")
            dbcm_comando.CommandType = CommandType.StoredProcedure

            'Agrega los parametros de la tabla principal como condicion para la consulta
            m_db.AddInParameter(dbcm_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbcm_comando, "@p_usoSeccionAtributo", DbType.String, p_str_usoSeccionAtributo)
            m_db.AddInParameter(dbcm_comando, "@p_usoSeccionAtributo_codigo", DbType.String, p_str_usoSeccionAtributo_codigo)

            'Ejecuta el SP
            Try
                dst_temporal = m_db.ExecuteDataSet(dbcm_comando)
                ' As in the update variant, the count comes back as text. A caller must tell a
                ' number from an error message by its content.
                str_return = dst_temporal.Tables(dst_temporal.Tables.Count - 1).Rows(0).Item("v_count")
                dst_temporal.Dispose()
            Catch expc_net As Exception
                str_return = expc_net.Message
            End Try

            Return str_return
        End Function


    End Class
End Namespace
