' Maps one row of the dimension catalog onto an object and saves it through stored procedures
' called with an Enterprise Library Database. The constructor that takes an id loads the row with
' reg_cat_dimension and copies each column into both a public a_ field and a private m_ snapshot.
' f_strActualizar compares the two sets so that it sends only the columns the caller changed.
' f_strInsertar sends every value and reads back the new id. Shared methods return lists as
' DataTables, using the _m procedures when an eid is given. Most write methods return an error
' message, empty on success, while the read methods throw a wrapped exception.
Imports capadatos
Imports System.Data.Common

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Because m_db is NonSerialized, a deserialized instance has m_db = Nothing, and f_strInsertar
    ''' is the only method here that creates it again.
    ''' </summary>
    <Serializable()>
    Public Class cat_dimension

#Region "[Declaraciones]"
        ''' <summary>
        ''' Public a_ fields hold the values callers read and edit. a_int_id is the key that update,
        ''' activate and the aux load send. It stays 0 until a load or an insert sets it.
        ''' </summary>
        Public a_int_id As Int32 = 0
        Public a_bol_active As Boolean = True
        Public a_str_dimension As String = ""
        Public a_str_dimension_codigo As String = ""
        Public a_bol_aplicaEnX As Boolean = False
        Public a_bol_aplicaEnY As Boolean = False
        Public a_bol_aplicaEnZ As Boolean = False

        ''' <summary>
        ''' Snapshot of the values as loaded, compared field by field in f_strActualizar. After the
        ''' constructor for a new record it holds the same defaults as the a_ fields, so only fields
        ''' the caller assigned count as changed. No method here rewrites it after a save.
        ''' </summary>
        Private m_int_id As Int32 = 0
        Private m_bol_active As Boolean = True
        Private m_str_dimension As String = ""
        Private m_str_dimension_codigo As String = ""
        Private m_bol_aplicaEnX As Boolean = False
        Private m_bol_aplicaEnY As Boolean = False
        Private m_bol_aplicaEnZ As Boolean = False

        ''' <summary>
        ''' uid and eid can only be read from outside, through the getters. They are set by the
        ''' loading constructor or by f_strInsertar.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id given to the constructor. Every write sends it as the modifier, and
        ''' f_strInsertar also sends it as the creator.
        ''' </summary>
        Private m_int_id_usuario_modifico As Int32 = 0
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

#End Region

#Region "[constructores]"
        ''' <summary>
        ''' Constructor for a record not yet stored. It only opens the Database wrapper and reads
        ''' nothing, so the caller fills the a_ fields before calling f_strInsertar.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads one record by id. Only the first row returned is read. If no row comes back, every
        ''' field keeps its default and no error is raised, so a_int_id = 0 is the sign that nothing
        ''' was found.
        ''' </summary>
        Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Int32)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim r_dr As SqlClient.SqlDataReader = Nothing


            Dim l_cmd_comando As DbCommand
            ' The procedure name is passed as command text, and CommandType is then switched to
            ' StoredProcedure so that the name runs as a procedure.
            l_cmd_comando = m_db.GetSqlStringCommand("reg_cat_dimension")

            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_id)
            Try
                r_dr = m_db.ExecuteReader(l_cmd_comando)
                If r_dr.Read() Then
                    ' A column that is null is skipped, so both the a_ field and the m_ snapshot
                    ' keep their equal defaults and the column never looks changed to
                    ' f_strActualizar.
                    If r_dr("id").GetType().ToString() <> "System.DBNull" Then
                        ' Each value goes from Object to the field by implicit late-bound
                        ' conversion. A column whose type cannot convert throws, and the catch
                        ' below handles it.
                        a_int_id = r_dr("id")
                        m_int_id = a_int_id
                    End If

                    ' uid and eid go only into private fields, with no public copy to edit.
                    If r_dr("uid").GetType().ToString() <> "System.DBNull" Then
                        m_str_uid = r_dr("uid")
                    End If

                    If r_dr("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = r_dr("eid")
                    End If

                    If r_dr("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = r_dr("active")
                        m_bol_active = a_bol_active
                    End If

                    If r_dr("dimension").GetType().ToString() <> "System.DBNull" Then
                        a_str_dimension = r_dr("dimension")
                        m_str_dimension = a_str_dimension
                    End If

                    If r_dr("dimension_codigo").GetType().ToString() <> "System.DBNull" Then
                        a_str_dimension_codigo = r_dr("dimension_codigo")
                        m_str_dimension_codigo = a_str_dimension_codigo
                    End If

                    If r_dr("aplicaEnX").GetType().ToString() <> "System.DBNull" Then
                        a_bol_aplicaEnX = r_dr("aplicaEnX")
                        m_bol_aplicaEnX = a_bol_aplicaEnX
                    End If

                    If r_dr("aplicaEnY").GetType().ToString() <> "System.DBNull" Then
                        a_bol_aplicaEnY = r_dr("aplicaEnY")
                        m_bol_aplicaEnY = a_bol_aplicaEnY
                    End If

                    If r_dr("aplicaEnZ").GetType().ToString() <> "System.DBNull" Then
                        a_bol_aplicaEnZ = r_dr("aplicaEnZ")
                        m_bol_aplicaEnZ = a_bol_aplicaEnZ
                    End If

                End If
            Catch ex As Exception
                ' The catch closes the reader, then throws a new Exception that has only the class
                ' name and the message. The original exception type and stack are not kept.
                If (Not (r_dr) Is Nothing) Then
                    If (Not (r_dr.IsClosed)) Then
                        r_dr.Close()
                    End If
                End If
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                ' The Finally block runs after success and after the catch. The IsClosed check
                ' stops the reader from being closed a second time.
                If (Not (r_dr) Is Nothing) Then
                    If (Not (r_dr.IsClosed)) Then
                        r_dr.Close()
                    End If
                End If
            End Try

        End Sub

#End Region

#Region "[metodos]"

        ''' <summary>
        '''  Actualiza un registro
        ''' </summary>
        ''' <returns>Devuelve vacio si se guardo con exito</returns>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim l_int_numeroRegistros As Int32
            Dim l_str_error As String = ""


            Dim l_cmd_comando As DbCommand = m_db.GetSqlStringCommand("upd_cat_dimension")
            l_cmd_comando.CommandType = CommandType.StoredProcedure

            ' The id is always sent. Every other column is added only when its a_ value differs
            ' from the snapshot. For example, if the row was loaded with dimension "A" and the
            ' caller set "B", then @p_dimension = "B" is sent, and an unchanged aplicaEnX adds no
            ' parameter.
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
            If a_bol_active <> m_bol_active Then m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            If a_str_dimension <> m_str_dimension Then m_db.AddInParameter(l_cmd_comando, "@p_dimension", DbType.String, a_str_dimension)
            If a_str_dimension_codigo <> m_str_dimension_codigo Then m_db.AddInParameter(l_cmd_comando, "@p_dimension_codigo", DbType.String, a_str_dimension_codigo)
            If a_bol_aplicaEnX <> m_bol_aplicaEnX Then m_db.AddInParameter(l_cmd_comando, "@p_aplicaEnX", DbType.Boolean, a_bol_aplicaEnX)
            If a_bol_aplicaEnY <> m_bol_aplicaEnY Then m_db.AddInParameter(l_cmd_comando, "@p_aplicaEnY", DbType.Boolean, a_bol_aplicaEnY)
            If a_bol_aplicaEnZ <> m_bol_aplicaEnZ Then m_db.AddInParameter(l_cmd_comando, "@p_aplicaEnZ", DbType.Boolean, a_bol_aplicaEnZ)
            ' The modifier id is sent whether or not any column changed.
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' With a transaction, the command runs on that transaction's connection. Without
                ' one, the Database wrapper opens and closes its own connection.
                If Not (p_trn Is Nothing) Then
                    l_int_numeroRegistros = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    ' Success means only that no exception was thrown. A call that affects zero
                    ' rows still returns an empty string.
                    l_int_numeroRegistros = m_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                ' Only the bare exception message is returned, with no class or method prefix.
                l_str_error = ex.Message
            End Try

            Return l_str_error
        End Function

        ''' <summary>
        '''  Inserta un registro
        ''' </summary>
        ''' <returns>Devuelve vacio si se guardo con exito</returns>
        Public Function f_strInsertar(ByVal p_str_uid As String,
                                      ByVal p_str_eid As String,
                                             Optional ByVal p_trn As DbTransaction = Nothing) As String

            ' The connection wrapper is rebuilt when missing, for example on an instance that was
            ' deserialized.
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim l_dr_data As SqlClient.SqlDataReader = Nothing
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("ins_cat_dimension")
            Dim l_str_errorTransaccion As String = ""

            ' uid and eid are stored before the call, so they stay set on the instance even if the
            ' insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            ' Every value is sent whatever the snapshot holds. a_bol_active is not sent to the
            ' insert procedure.
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(l_cmd_comando, "@p_dimension", DbType.String, a_str_dimension)
            m_db.AddInParameter(l_cmd_comando, "@p_dimension_codigo", DbType.String, a_str_dimension_codigo)
            m_db.AddInParameter(l_cmd_comando, "@p_aplicaEnX", DbType.Boolean, a_bol_aplicaEnX)
            m_db.AddInParameter(l_cmd_comando, "@p_aplicaEnY", DbType.Boolean, a_bol_aplicaEnY)
            m_db.AddInParameter(l_cmd_comando, "@p_aplicaEnZ", DbType.Boolean, a_bol_aplicaEnZ)
            ' The same user id is sent as both creator and modifier.
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not (p_trn Is Nothing) Then
                    l_dr_data = m_db.ExecuteReader(l_cmd_comando, p_trn)
                Else
                    l_dr_data = m_db.ExecuteReader(l_cmd_comando)
                End If
                ' The procedure must return a row with an "id" column, and its value becomes
                ' a_int_id. If no row comes back, the fixed message is returned and a_int_id keeps
                ' its old value. m_int_id is not updated here.
                If l_dr_data.Read() Then
                    a_int_id = l_dr_data("id")
                Else
                    l_str_errorTransaccion = "No se insertó el registro"
                End If
            Catch ex As Exception
                ' Any exception becomes the returned message. The Finally block still closes the
                ' reader.
                l_str_errorTransaccion = ex.Message
            Finally
                If (Not (l_dr_data) Is Nothing) Then
                    If (Not (l_dr_data.IsClosed)) Then
                        l_dr_data.Close()
                    End If
                End If
            End Try

            Return l_str_errorTransaccion
        End Function

        ''' <summary>
        '''  Actualiza un registro
        ''' </summary>
        ''' <returns>Devuelve vacio si se guardo con exito</returns>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim l_int_numeroRegistros As Int32
            Dim l_str_error As String = ""

            Dim l_cmd_comando As DbCommand
            ' Sends the id, the current a_bol_active and the user id whether or not a_bol_active
            ' changed, so the caller sets a_bol_active before calling.
            l_cmd_comando = m_db.GetSqlStringCommand("act_cat_dimension")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not (p_trn Is Nothing) Then
                    l_int_numeroRegistros = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    l_int_numeroRegistros = m_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                ' The message is prefixed with the class and method name, unlike f_strActualizar.
                l_str_error = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try

            Return l_str_error
        End Function
        ''' <summary>
        ''' Activamos o desactivamos un registro mediante su id.
        ''' </summary>
        ''' <returns>Devuelve vacio si se guardo con exito</returns>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String,
                                               ByVal p_bol_active As String,
                                               ByVal p_int_idUsuario As Int32,
                                               ByVal p_trn As DbTransaction) As String
            Dim l_int_numeroRegistros As Int32
            Dim l_str_error As String = ""
            ' Each call builds its own Database wrapper from the connection string.
            Dim l_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = l_db.GetSqlStringCommand("act_cat_dimension")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            l_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            l_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            l_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                ' p_trn is required but may be Nothing, in which case the command runs without a
                ' transaction.
                If Not (p_trn Is Nothing) Then
                    l_int_numeroRegistros = l_db.ExecuteNonQuery(l_cmd_comando, p_trn)
                Else
                    l_int_numeroRegistros = l_db.ExecuteNonQuery(l_cmd_comando)
                End If
            Catch ex As Exception
                l_str_error = " - f_strActivarXID : " + ex.Message
            End Try

            Return l_str_error
        End Function
        ''' <summary>
        ''' Obtenemos un DataTable en base a los parametos indicados
        ''' </summary>
        ''' <param name="p_str_filtro">filtro SQL </param>
        ''' <param name="p_str_orden">Orden SQL </param>
        ''' <param name="p_str_campos">Campos </param>
        ''' <returns>DataTable</returns>
        Public Shared Function f_dttcat_dimensiones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim l_dtt_tabla As New DataSet
            Dim l_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim l_cmd_comando As DbCommand
            If (p_str_eid = "") Then
                l_cmd_comando = l_db.GetSqlStringCommand("sel_cat_dimensiones")
            Else
                l_cmd_comando = l_db.GetSqlStringCommand("sel_cat_dimensiones_m")
                l_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_orden", DbType.String, p_str_orden)
            If (p_str_campos <> "") Then l_db.AddInParameter(l_cmd_comando, "@p_campos", DbType.String, p_str_campos)

            Try
                ' The first result set is renamed "cat_dimension" and returned. If the procedure
                ' returns no result set, Tables(0) throws, and the exception is rethrown with the
                ' method name prefixed.
                l_dtt_tabla = l_db.ExecuteDataSet(l_cmd_comando)
                l_dtt_tabla.Tables(0).TableName = "cat_dimension"

                Return l_dtt_tabla.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttcat_dimensiones : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Obtenemos un DataTable de La lista del registros
        ''' </summary>
        ''' <returns>DataTable</returns>
        Public Shared Function f_dttListacat_dimensiones(ByVal p_str_eid As String) As DataTable
            Dim l_dtt_tabla As New DataSet
            Dim l_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim l_cmd_comando As DbCommand
            If (p_str_eid = "") Then
                l_cmd_comando = l_db.GetSqlStringCommand("lis_cat_dimensiones")
            Else
                l_cmd_comando = l_db.GetSqlStringCommand("lis_cat_dimensiones_m")
                l_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            Try
                l_dtt_tabla = l_db.ExecuteDataSet(l_cmd_comando)
                l_dtt_tabla.Tables(0).TableName = "cat_dimension"

                Return l_dtt_tabla.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListacat_dimensiones : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Cargamos todos los datos del auxiliar en la clase
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim l_dts_dataSet As DataSet = New DataSet
            Dim l_cmd_comando As DbCommand
            ' Uses the instance m_db, so it needs an instance built by a constructor, not one that
            ' was deserialized.
            l_cmd_comando = m_db.GetSqlStringCommand("reg_cat_dimension_aux")

            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)

            Try

                l_dts_dataSet = m_db.ExecuteDataSet(l_cmd_comando)

                If (l_dts_dataSet.Tables.Count = 1) AndAlso (l_dts_dataSet.Tables(0).Rows.Count = 1) Then

                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Calls ins_cat_dimension_aux with the given uid, dimension and code. It returns the
        ''' "v_count" value from the first row of the last result table as a string. On any
        ''' exception it returns the exception message instead, so the same string holds either a
        ''' count or an error.
        ''' </summary>
        Public Function f_strActualizar_cat_dimension_aux(ByVal p_str_uid As String,
                                         ByVal p_str_dimension As String, ByVal p_str_dimension_codigo As String) As String
            Dim l_dts_dataSet As DataSet = New DataSet

            Dim l_str_mensaje As String = ""
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("ins_cat_dimension_aux")

            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_dimension", DbType.String, p_str_dimension)
            m_db.AddInParameter(l_cmd_comando, "@p_dimension_codigo", DbType.String, p_str_dimension_codigo)

            Try

                l_dts_dataSet = m_db.ExecuteDataSet(l_cmd_comando)

                ' If the last table has no rows, Rows(0) throws, and the catch returns that
                ' message. Dispose is reached only on the success path.
                l_str_mensaje = l_dts_dataSet.Tables(l_dts_dataSet.Tables.Count - 1).Rows(0)("v_count")

                l_dts_dataSet.Dispose()

            Catch ex As Exception
                l_str_mensaje = ex.Message
            End Try

            Return l_str_mensaje
        End Function
        ''' <summary>
        ''' Sends the same procedure and the same three parameters as
        ''' f_strActualizar_cat_dimension_aux and reads v_count the same way, so both give the same
        ''' result for the same arguments.
        ''' </summary>
        Public Function f_strInsertar_cat_dimension_aux(ByVal p_str_uid As String,
                                         ByVal p_str_dimension As String, ByVal p_str_dimension_codigo As String) As String
            Dim l_dts_dataSet As DataSet = New DataSet
            Dim l_str_mensaje As String = ""
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("ins_cat_dimension_aux")

            l_cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_cmd_comando, "@p_dimension", DbType.String, p_str_dimension)
            m_db.AddInParameter(l_cmd_comando, "@p_dimension_codigo", DbType.String, p_str_dimension_codigo)

            Try

                l_dts_dataSet = m_db.ExecuteDataSet(l_cmd_comando)

                l_str_mensaje = l_dts_dataSet.Tables(l_dts_dataSet.Tables.Count - 1).Rows(0)("v_count")

                l_dts_dataSet.Dispose()

            Catch ex As Exception
                l_str_mensaje = ex.Message
            End Try

            Return l_str_mensaje
        End Function
#End Region

    End Class
End Namespace
