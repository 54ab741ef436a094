' Maps one row of a table that links a catalogue to a parameter onto an object, and runs the
' stored procedures that read, insert, update, activate and list those rows. Each instance keeps
' two copies of its data: public a_ fields that callers edit, and private m_ fields that hold what
' was loaded, so f_strActualizar can send only the fields whose copies differ. Instance methods go
' through the Database built in the constructor, and each instance write sends the user id given
' there. f_str_actualizarXcatalogo and f_str_actualizarXparametro open one transaction and drive
' f_strActivar and f_strInsertar repeatedly through the instance's own fields to synchronise a
' whole set of links. Most write methods return error text, with an empty string meaning success,
' while the reads wrap and rethrow exceptions.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
''' <summary>
''' Serialisation skips m_db, so a deserialised copy has no Database; of the instance methods, only
''' f_strInsertar rebuilds it.
''' </summary>
<Serializable()> _
Public Class lic_catalogo_parametro
    ''' <summary>
    ''' The a_ fields are the editable values that the write methods send; each has an m_ twin
    ''' below, except the two _aux names.
    ''' </summary>
    Public a_int_id As Int32 = 0
    Public a_bol_active As Boolean = True
    Public a_str_catalogo_parametro As String = ""
    Public a_int_id_catalogo As Int32 = 0
    ''' <summary>
    ''' a_str_catalogo_aux and a_str_parametro_aux are filled only by f_str_enlazarAuxiliares and
    ''' are never sent by any write.
    ''' </summary>
    Public a_str_catalogo_aux As String = ""
    Public a_int_id_parametro As Int32 = 0
    Public a_str_parametro_aux As String = ""
    Public a_str_valorXdefecto As String = ""
    'para ver si hay que actualizar
    Private m_int_id As Int32 = 0
    Private m_bol_active As Boolean = True
    Private m_str_catalogo_parametro As String = ""
    Private m_int_id_catalogo As Int32 = 0
    Private m_str_catalogo_aux As String = ""
    Private m_int_id_parametro As Int32 = 0
    Private m_str_parametro_aux As String = ""
    Private m_str_valorXdefecto As String = ""
    ''' <summary>
    ''' Set only by the reading constructor or by f_strInsertar; no public field mirrors them, so
    ''' callers read them through f_str_getUid and f_str_getEid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id fixed at construction; every instance write sends it as the modifier, and
    ''' f_strInsertar also sends it as the creator.
    ''' </summary>
    Private m_int_id_usuario_modifico As Int32 = 0
    <NonSerialized()> Private m_db As Database

    Public Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Int32
        Return Me.m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Builds an empty record for insertion: every a_ field equals its m_ twin at its default, so
    ''' nothing counts as changed yet.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
        Dim v_conex As New conexion
        Me.m_db = conexion.CrearBaseDatos(v_conex.f_str_cadenaConexion())
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row whose id is p_id through reg_lic_catalogo_parametro, copying each non-null
    ''' column into both the a_ field and its m_ snapshot so later edits can be detected.
    ''' </summary>
    Public Sub New(ByVal p_id As Int32, p_int_idUsuarioModifico As Int32)
        Dim v_comando As DbCommand
        Dim v_dtrResult As SqlClient.SqlDataReader = Nothing
        Dim v_conex As New conexion
        Me.m_db = conexion.CrearBaseDatos(v_conex.f_str_cadenaConexion())

        v_comando = Me.m_db.GetSqlStringCommand("reg_lic_catalogo_parametro")
        v_comando.CommandType = CommandType.StoredProcedure
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        Me.m_db.AddInParameter(v_comando, "@p_id", DbType.Int32, p_id)

        Try
            v_dtrResult = CType(Me.m_db.ExecuteReader(v_comando), SqlClient.SqlDataReader)
            ' Only the first row is read. If the procedure returns none, the object keeps its
            ' defaults (a_int_id stays 0) and no error is raised.
            If v_dtrResult.Read Then
                ' Nulls are detected by the value's type name. A null column leaves both copies at
                ' their default, so it never counts as a change in f_strActualizar.
                If v_dtrResult.Item("id").GetType.ToString <> "System.DBNull" Then
                    Me.a_int_id = CType(v_dtrResult.Item("id"), Int32)
                    Me.m_int_id = Me.a_int_id
                End If

                ' uid and eid are kept only in private fields, since callers cannot edit them.
                If v_dtrResult.Item("uid").GetType.ToString <> "System.DBNull" Then
                    Me.m_str_uid = CType(v_dtrResult.Item("uid"), String)
                End If

                If v_dtrResult.Item("eid").GetType.ToString <> "System.DBNull" Then
                    Me.m_str_eid = CType(v_dtrResult.Item("eid"), String)
                End If
                If v_dtrResult.Item("active").GetType.ToString <> "System.DBNull" Then
                    Me.a_bol_active = CType(v_dtrResult.Item("active"), Boolean)
                    Me.m_bol_active = Me.a_bol_active
                End If
                If v_dtrResult.Item("catalogo_parametro").GetType.ToString <> "System.DBNull" Then
                    Me.a_str_catalogo_parametro = CType(v_dtrResult.Item("catalogo_parametro"), String)
                    Me.m_str_catalogo_parametro = Me.a_str_catalogo_parametro
                End If
                If v_dtrResult.Item("id_catalogo").GetType.ToString <> "System.DBNull" Then
                    Me.a_int_id_catalogo = CType(v_dtrResult.Item("id_catalogo"), Int32)
                    Me.m_int_id_catalogo = Me.a_int_id_catalogo
                End If
                If v_dtrResult.Item("id_parametro").GetType.ToString <> "System.DBNull" Then
                    Me.a_int_id_parametro = CType(v_dtrResult.Item("id_parametro"), Int32)
                    Me.m_int_id_parametro = Me.a_int_id_parametro
                End If
                If v_dtrResult.Item("valorXdefecto").GetType.ToString <> "System.DBNull" Then
                    Me.a_str_valorXdefecto = CType(v_dtrResult.Item("valorXdefecto"), String)
                    Me.m_str_valorXdefecto = Me.a_str_valorXdefecto
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before the exception is rethrown with the class name as a
            ' prefix; the Finally block checks IsClosed, so the reader is not closed twice.
            If Not v_dtrResult Is Nothing Then
                If Not v_dtrResult.IsClosed Then
                    v_dtrResult.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not v_dtrResult Is Nothing Then
                If Not v_dtrResult.IsClosed Then
                    v_dtrResult.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends an update for a_int_id carrying only the fields that differ from the values loaded by
    ''' the reading constructor, and returns the exception message or an empty string.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim v_comando As DbCommand
        Dim v_int_result As Integer

        Dim v_str_result As String = ""


        v_comando = Me.m_db.GetSqlStringCommand("upd_lic_catalogo_parametro")
        v_comando.CommandType = CommandType.StoredProcedure

        ' The id is always sent because it is the key of the row, not a compared field.
        Me.m_db.AddInParameter(v_comando, "@p_id", DbType.Int32, Me.a_int_id)
        ' Example: an object loaded with active True and then set to a_bol_active = False adds
        ' @p_active = False; if a_bol_active is left at True, the parameter is omitted.
        If Me.a_bol_active <> Me.m_bol_active Then
            Me.m_db.AddInParameter(v_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If Me.a_str_catalogo_parametro <> Me.m_str_catalogo_parametro Then
            Me.m_db.AddInParameter(v_comando, "@p_catalogo_parametro", DbType.String, Me.a_str_catalogo_parametro)
        End If
        If Me.a_int_id_catalogo <> Me.m_int_id_catalogo Then
            Me.m_db.AddInParameter(v_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id_catalogo)
        End If
        If Me.a_int_id_parametro <> Me.m_int_id_parametro Then
            Me.m_db.AddInParameter(v_comando, "@p_id_parametro", DbType.Int32, Me.a_int_id_parametro)
        End If
        If Me.a_str_valorXdefecto <> Me.m_str_valorXdefecto Then
            Me.m_db.AddInParameter(v_comando, "@p_valorXdefecto", DbType.String, Me.a_str_valorXdefecto)
        End If

        ' The modifying user is sent on every call, even when no field has changed.
        Me.m_db.AddInParameter(v_comando, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        
        Try
            If Not p_trn Is Nothing Then
                v_int_result = Me.m_db.ExecuteNonQuery(v_comando, p_trn)
            Else
                v_int_result = Me.m_db.ExecuteNonQuery(v_comando)
            End If
        Catch ex As Exception
            ' Errors are returned as text rather than thrown, so callers must treat any non-empty
            ' result as a failure.
            v_str_result = ex.Message
        End Try

        Return v_str_result
    End Function

    ''' <summary>
    ''' Inserts the current a_ values with the given uid and eid, stores them in the private fields,
    ''' and sets a_int_id to the new row's id.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim v_comando As DbCommand
        ' m_db is Nothing after deserialisation, so it is rebuilt from the connection string
        ' before use.
        If Me.m_db Is Nothing Then
            Dim v_conex As New conexion
            Me.m_db = conexion.CrearBaseDatos(v_conex.f_str_cadenaConexion())
        End If
        Dim v_dtrResult As SqlClient.SqlDataReader = Nothing
        Dim v_str_result As String = ""
        v_comando = Me.m_db.GetSqlStringCommand("ins_lic_catalogo_parametro")
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid
        v_comando.CommandType = CommandType.StoredProcedure
        ' Insert sends every value whatever the snapshot holds; a_bol_active is not passed, so the
        ' procedure decides the initial active state.
        Me.m_db.AddInParameter(v_comando, "@p_uid", DbType.String, Me.m_str_uid)
        Me.m_db.AddInParameter(v_comando, "@p_eid", DbType.String, Me.m_str_eid)
        Me.m_db.AddInParameter(v_comando, "@p_catalogo_parametro", DbType.String, Me.a_str_catalogo_parametro)
        Me.m_db.AddInParameter(v_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id_catalogo)
        Me.m_db.AddInParameter(v_comando, "@p_id_parametro", DbType.Int32, Me.a_int_id_parametro)
        Me.m_db.AddInParameter(v_comando, "@p_valorXdefecto", DbType.String, Me.a_str_valorXdefecto)
       
        Me.m_db.AddInParameter(v_comando, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        Me.m_db.AddInParameter(v_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
       
        Try
            If Not p_trn Is Nothing Then
                v_dtrResult = CType(Me.m_db.ExecuteReader(v_comando, p_trn), SqlClient.SqlDataReader)
            Else
                v_dtrResult = CType(Me.m_db.ExecuteReader(v_comando), SqlClient.SqlDataReader)
            End If
            ' The procedure is expected to return the new row with an id column; only a_int_id is
            ' set, and the m_ snapshot is left as it was.
            If v_dtrResult.Read Then
                Me.a_int_id = CType(v_dtrResult.Item("id"), Int32)
            Else
                ' Reaching the end of the result without a row is reported as a fixed failure
                ' message instead of an exception.
                v_str_result = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_str_result = ex.Message
        Finally
            If Not v_dtrResult Is Nothing Then
                If Not v_dtrResult.IsClosed Then
                    v_dtrResult.Close()
                End If
            End If
        End Try
        Return v_str_result
    End Function
    ''' <summary>
    ''' Sets the active flag of row a_int_id to a_bol_active. The bulk methods call it repeatedly
    ''' after changing those two fields, so it reads them at call time.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim v_comando As DbCommand
        Dim v_int_result As Integer

        Dim v_str_result As String = ""
        v_comando = Me.m_db.GetSqlStringCommand("act_lic_catalogo_parametro")
        v_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_comando, "@p_id", DbType.Int32, a_int_id)
        Me.m_db.AddInParameter(v_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        Me.m_db.AddInParameter(v_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                v_int_result = Me.m_db.ExecuteNonQuery(v_comando, p_trn)
            Else
                v_int_result = Me.m_db.ExecuteNonQuery(v_comando)
            End If
        Catch ex As Exception
            ' The error text is prefixed with the class and method names so that messages
            ' concatenated by the bulk methods can be told apart.
            v_str_result = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return v_str_result
    End Function

    ''' <summary>
    ''' Shared variant that needs no instance: it builds its own Database and takes the id and flag
    ''' as text. With p_trn, the command runs on that transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Int32, ByVal p_trn As DbTransaction) As String
        Dim v_comando As DbCommand
        Dim v_int_result As Integer
        Dim v_str_result As String = ""
        Dim v_db As Database
        Dim v_conex As New conexion
        v_db = conexion.CrearBaseDatos(v_conex.f_str_cadenaConexion())

        v_comando = v_db.GetSqlStringCommand("act_lic_catalogo_parametro")
        v_comando.CommandType = CommandType.StoredProcedure
        ' The text-to-integer conversion happens before the Try block, so a non-numeric id throws
        ' to the caller instead of being returned as text.
        v_db.AddInParameter(v_comando, "@p_id", DbType.Int32, CType(p_int_id, Int32))
        ' Only the exact string "0" gives False; any other value, including "" or "false", gives
        ' True.
        v_db.AddInParameter(v_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        v_db.AddInParameter(v_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                v_int_result = v_db.ExecuteNonQuery(v_comando, p_trn)
            Else
                v_int_result = v_db.ExecuteNonQuery(v_comando)
            End If
        Catch ex As Exception
            v_str_result = " - f_strActivarXID : " + ex.Message
        End Try
        Return v_str_result
    End Function

    ''' <summary>
    ''' Returns the link rows as a DataTable named lic_catalogo_parametro. Optional filter, order
    ''' and column-list text is passed through to the procedure as given.
    ''' </summary>
    Public Shared Function f_dttlic_catalogo_parametros(ByVal p_str_filtro As String, _
                                                        ByVal p_str_orden As String, _
                                                        ByVal p_str_campos As String, _
                                                        ByVal p_str_eid As String) As DataTable
        Dim v_dtsResult As New DataSet
        Dim v_comando As DbCommand
        Dim v_db As Database
        Dim v_conex As New conexion
        v_db = conexion.CrearBaseDatos(v_conex.f_str_cadenaConexion())
        ' An empty eid selects the unscoped procedure; otherwise the _m variant is called with
        ' @p_eid.
        If p_str_eid = "" Then
            v_comando = v_db.GetSqlStringCommand("sel_lic_catalogo_parametros")
        Else
            v_comando = v_db.GetSqlStringCommand("sel_lic_catalogo_parametros_m")
            v_db.AddInParameter(v_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        v_comando.CommandType = CommandType.StoredProcedure
        ' Empty arguments are not sent at all, so the procedure's own defaults apply for them.
        If p_str_filtro <> "" Then
            v_db.AddInParameter(v_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            v_db.AddInParameter(v_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            v_db.AddInParameter(v_comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            v_dtsResult = v_db.ExecuteDataSet(v_comando)
            ' Only the first result table is returned, and it is renamed so that callers can refer
            ' to it by a fixed name.
            v_dtsResult.Tables(0).TableName = "lic_catalogo_parametro"
            Return v_dtsResult.Tables(0)
        Catch ex As Exception
            ' Failures are rethrown with the method name prefixed and only the original message
            ' kept.
            Throw New Exception("f_dttlic_catalogo_parametros : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same eid-based choice of procedure as f_dttlic_catalogo_parametros, but with no filter,
    ''' order or column arguments.
    ''' </summary>
    Public Shared Function f_dttListalic_catalogo_parametros(ByVal p_str_eid As String) As DataTable
        Dim v_dtsResult As New DataSet
        Dim v_comando As DbCommand
        Dim v_db As Database
        Dim v_conex As New conexion
        v_db = conexion.CrearBaseDatos(v_conex.f_str_cadenaConexion())
        If p_str_eid = "" Then
            v_comando = v_db.GetSqlStringCommand("lis_lic_catalogo_parametros")
        Else
            v_comando = v_db.GetSqlStringCommand("lis_lic_catalogo_parametros_m")
            v_db.AddInParameter(v_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        v_comando.CommandType = CommandType.StoredProcedure
        Try
            v_dtsResult = v_db.ExecuteDataSet(v_comando)
            v_dtsResult.Tables(0).TableName = "lic_catalogo_parametro"
            Return v_dtsResult.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListalic_catalogo_parametros : " + ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------------------------
    Public Sub f_str_enlazarAuxiliares()
        ' Loads the catalogue and parameter names for row a_int_id into the two _aux fields.
        Dim v_comando As DbCommand
        Dim v_dts_datos As New DataSet
        v_comando = Me.m_db.GetSqlStringCommand("reg_lic_catalogo_parametro_aux")
        v_comando.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(v_comando, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            v_dts_datos = Me.m_db.ExecuteDataSet(v_comando)
            ' The fields are set only when exactly one table with exactly one row comes back; any
            ' other result leaves them unchanged without an error.
            If v_dts_datos.Tables.Count = 1 Then
                If v_dts_datos.Tables(0).Rows.Count = 1 Then
                    ' A null catalogo or parametro value makes this conversion throw, which
                    ' surfaces as the wrapped exception below.
                    Me.a_str_catalogo_aux = CType(v_dts_datos.Tables(0).Rows(0).Item("catalogo"), String)
                    Me.a_str_parametro_aux = CType(v_dts_datos.Tables(0).Rows(0).Item("parametro"), String)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub


    '-----------------------------------------------------------------------------------------------------
    ' Metodos Insert actualizar, etc, Uso general
    '-----------------------------------------------------------------------------------------------------
    Public Function f_strActualizar_lic_catalogo_parametro_aux(ByVal p_str_uid As String, _
                                                ByVal p_str_catalogo_parametro_catalogo_catalogo As String, _
                                                ByVal p_str_catalogo_parametro_catalogo_catalogo_codigo As String, _
                                                ByVal p_str_catalogo_parametro_parametro_parametro As String, _
                                                ByVal p_str_catalogo_parametro_parametro_parametro_codigo As String) As String

        Dim v_comando As DbCommand
        Dim v_dts_datos As New DataSet
        Dim v_str_return As String = ""

        ' Runs ins_lic_catalogo_parametro_aux with the same parameters as
        ' f_strInsertar_lic_catalogo_parametro_aux.
        v_comando = Me.m_db.GetSqlStringCommand("ins_lic_catalogo_parametro_aux")
        v_comando.CommandType = CommandType.StoredProcedure

        Me.m_db.AddInParameter(v_comando, "@p_uid", DbType.String, p_str_uid)
        Me.m_db.AddInParameter(v_comando, "@p_catalogo_parametro_catalogo_catalogo", DbType.String, p_str_catalogo_parametro_catalogo_catalogo)
        Me.m_db.AddInParameter(v_comando, "@p_catalogo_parametro_catalogo_catalogo_codigo", DbType.String, p_str_catalogo_parametro_catalogo_catalogo_codigo)
        Me.m_db.AddInParameter(v_comando, "@p_catalogo_parametro_parametro_parametro", DbType.String, p_str_catalogo_parametro_parametro_parametro)
        Me.m_db.AddInParameter(v_comando, "@p_catalogo_parametro_parametro_parametro_codigo", DbType.String, p_str_catalogo_parametro_parametro_parametro_codigo)

        Try
            v_dts_datos = Me.m_db.ExecuteDataSet(v_comando)
            ' The result is v_count from the first row of the last table. An empty result makes
            ' this throw, and the message is returned instead, so the caller receives either a
            ' count or error text as a string.
            v_str_return = CType(v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0).Item("v_count"), String)
            v_dts_datos.Dispose()
        Catch ex As Exception
            v_str_return = ex.Message
        End Try
        Return v_str_return
    End Function

    Public Function f_strInsertar_lic_catalogo_parametro_aux(ByVal p_str_uid As String, _
                                                ByVal p_str_catalogo_parametro_catalogo_catalogo As String, _
                                                ByVal p_str_catalogo_parametro_catalogo_catalogo_codigo As String, _
                                                ByVal p_str_catalogo_parametro_parametro_parametro As String, _
                                                ByVal p_str_catalogo_parametro_parametro_parametro_codigo As String) As String

        Dim v_comando As DbCommand
        Dim v_dts_datos As New DataSet
        Dim v_str_return As String = ""

        v_comando = Me.m_db.GetSqlStringCommand("ins_lic_catalogo_parametro_aux")
        v_comando.CommandType = CommandType.StoredProcedure

        Me.m_db.AddInParameter(v_comando, "@p_uid", DbType.String, p_str_uid)
        Me.m_db.AddInParameter(v_comando, "@p_catalogo_parametro_catalogo_catalogo", DbType.String, p_str_catalogo_parametro_catalogo_catalogo)
        Me.m_db.AddInParameter(v_comando, "@p_catalogo_parametro_catalogo_catalogo_codigo", DbType.String, p_str_catalogo_parametro_catalogo_catalogo_codigo)
        Me.m_db.AddInParameter(v_comando, "@p_catalogo_parametro_parametro_parametro", DbType.String, p_str_catalogo_parametro_parametro_parametro)
        Me.m_db.AddInParameter(v_comando, "@p_catalogo_parametro_parametro_parametro_codigo", DbType.String, p_str_catalogo_parametro_parametro_parametro_codigo)

        Try
            v_dts_datos = Me.m_db.ExecuteDataSet(v_comando)
            ' As in the method above, the return value is either the v_count text or an exception
            ' message, and the two cannot be told apart by type.
            v_str_return = CType(v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0).Item("v_count"), String)
            v_dts_datos.Dispose()
        Catch ex As Exception
            v_str_return = ex.Message
        End Try
        Return v_str_return
    End Function

    ''' <summary>
    ''' Makes the active links of catalogue p_int_idcatalogo match the array of parameter ids:
    ''' existing links are switched off, listed ones are switched back on, and missing ones are
    ''' inserted, all in one transaction.
    ''' </summary>
    Public Function f_str_actualizarXcatalogo(ByVal parametro() As Integer, ByVal p_int_idcatalogo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_str_resp As String = ""
        ' The connection is created here so that the transaction can be passed to each write;
        ' Using disposes it even if Close is skipped.
        Dim v_db_conexion As DbConnection = m_db.CreateConnection
        Using v_db_conexion
            v_db_conexion.Open()
            Dim v_trn As DbTransaction = v_db_conexion.BeginTransaction()
            Try
                ' This read runs on its own connection, outside v_trn. The filter is built from an
                ' integer, so it holds only digits, for example [id_catalogo]=4.
                Dim v_dttParametros As DataTable = f_dttlic_catalogo_parametros(
                                                                                "[id_catalogo]=" & p_int_idcatalogo,
                                                                                "",
                                                                                "id,[id_parametro],active",
                                                                                p_str_eid
                                                                                )
                ' a_bol_active is both the value sent by f_strActivar and, in the next loop, the
                ' flag that records whether a parameter already has a row.
                Me.a_bol_active = False
                For Each v_dtrrelacion As DataRow In v_dttParametros.Rows
                    Me.a_int_id = v_dtrrelacion("id")
                    ' f_strActivar and f_strInsertar return their errors as text instead of
                    ' throwing. Those errors are appended here and the loop goes on. Any such
                    ' error, or an exception that reaches the Catch, causes a rollback.
                    v_str_resp = v_str_resp & f_strActivar(v_trn)
                Next

                ' Example: existing rows for parameter 3 (id 10) and parameter 5 (id 11), with
                ' parametro = {5, 7}. Rows 10 and 11 are switched off, row 11 is switched back on,
                ' and a new row is inserted for 7. The table is read once, so a parameter repeated
                ' in the array is inserted once for each occurrence.
                For Each v_drgrupo As Integer In parametro
                    Me.a_bol_active = False
                    For Each v_dtrrelacion As DataRow In v_dttParametros.Rows
                        ' Compares the integer with the boxed column value at run time; the first
                        ' matching row wins.
                        If v_drgrupo = v_dtrrelacion("id_parametro") Then
                            Me.a_bol_active = True
                            Me.a_int_id = v_dtrrelacion("id")
                            v_str_resp = v_str_resp & f_strActivar(v_trn)
                            Exit For
                        End If
                    Next
                    ' No row was found, so the catalogue and parameter are set and a new link is
                    ' inserted with the current values of the other a_ fields.
                    If Me.a_bol_active = False Then
                        Me.a_int_id_catalogo = p_int_idcatalogo
                        Me.a_int_id_parametro = v_drgrupo
                        v_str_resp = v_str_resp & f_strInsertar(p_str_uid, p_str_eid, v_trn)
                    End If
                Next

                ' Commits only if every f_strActivar and f_strInsertar call returned empty text;
                ' any error text rolls back every change.
                If v_str_resp = "" Then
                    v_trn.Commit()
                Else
                    v_trn.Rollback()
                End If
            Catch ex As Exception
                ' If the rollback itself fails, its type and message are appended so that the
                ' caller sees both failures.
                Try
                    v_trn.Rollback()
                    v_str_resp = v_str_resp & ex.Message
                Catch exr As Exception
                    v_str_resp = v_str_resp & "Rollback Exception Type: " & exr.GetType().ToString()
                    v_str_resp = v_str_resp & " - Message: " & exr.Message
                End Try
            Finally
                ' After the call, the instance's a_ fields hold whatever the last iteration left,
                ' not a loaded record.
                v_db_conexion.Close()
            End Try
        End Using
        Return v_str_resp
    End Function

    ''' <summary>
    ''' Mirror of f_str_actualizarXcatalogo with the roles swapped: it syncs the catalogues linked
    ''' to parameter p_int_idparametro with the given array.
    ''' </summary>
    Public Function f_str_actualizarXparametro(ByVal catalogo() As Integer, ByVal p_int_idparametro As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_str_resp As String = ""
        Dim v_db_conexion As DbConnection = m_db.CreateConnection
        Using v_db_conexion
            v_db_conexion.Open()
            Dim v_trn As DbTransaction = v_db_conexion.BeginTransaction()
            Try
                Dim v_dttCatalogos As DataTable = f_dttlic_catalogo_parametros(
                                                                                "[id_parametro]=" & p_int_idparametro,
                                                                                "",
                                                                                "id,[id_catalogo],active",
                                                                                p_str_eid
                                                                                )
                Me.a_bol_active = False
                For Each v_dtrrelacion As DataRow In v_dttCatalogos.Rows
                    Me.a_int_id = v_dtrrelacion("id")
                    v_str_resp = v_str_resp & f_strActivar(v_trn)
                Next

                For Each v_drcatalogo As Integer In catalogo
                    Me.a_bol_active = False
                    For Each v_dtrrelacion As DataRow In v_dttCatalogos.Rows
                        If v_drcatalogo = v_dtrrelacion("id_catalogo") Then
                            Me.a_bol_active = True
                            Me.a_int_id = v_dtrrelacion("id")
                            v_str_resp = v_str_resp & f_strActivar(v_trn)
                            Exit For
                        End If
                    Next
                    If Me.a_bol_active = False Then
                        Me.a_int_id_parametro = p_int_idparametro
                        Me.a_int_id_catalogo = v_drcatalogo
                        v_str_resp = v_str_resp & f_strInsertar(p_str_uid, p_str_eid, v_trn)
                    End If
                Next

                ' The commit here does not depend on v_str_resp: error text returned by
                ' f_strActivar or f_strInsertar is passed back to the caller, and only a thrown
                ' exception leads to a rollback.
                v_trn.Commit()
            Catch ex As Exception
                Try
                    v_trn.Rollback()
                    v_str_resp = v_str_resp & ex.Message
                Catch exr As Exception
                    v_str_resp = v_str_resp & "Rollback Exception Type: " & exr.GetType().ToString()
                    v_str_resp = v_str_resp & " - Message: " & exr.Message
                End Try
            Finally
                v_db_conexion.Close()
            End Try
        End Using
        Return v_str_resp
    End Function
End Class
End Namespace
