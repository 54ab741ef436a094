' Reads and writes one record that pairs an activity id with an executor id, calling stored
' procedures through the Enterprise Library Database class. An instance is either created empty,
' for inserts and batch updates, or loaded by id. Loading copies each column into a public a_
' field and a private m_ snapshot, and f_strActualizar compares the two so it sends only the
' columns that changed. Every method that writes returns its error as text (empty on success) and
' accepts an optional transaction, which lets the two batch methods chain several activations and
' inserts inside one transaction on one connection. Shared methods create their own Database to
' list rows or to set the active flag by id.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
<Serializable()> Public Class pro_actividad_ejecutor
    ''' <summary>
    ''' The a_ fields are the public, editable values that callers set before calling the write
    ''' methods. For Integer, -Nothing evaluates to 0, so every id starts at 0 until it is loaded or
    ''' assigned.
    ''' </summary>
    Public a_int_id As Integer = -Nothing
    Public a_bol_active As Boolean = True
    Public a_str_actividad_ejecutor As String = ""
    Public a_int_id_actividad As Integer = -Nothing
    Public a_str_actividad_aux As String = ""
    Public a_int_id_ejecutores As Integer = -Nothing
    Public a_str_ejecutores_aux As String = ""
    '---------------------------------------------------------------
    Private m_int_id As Integer = -Nothing
    ''' <summary>
    ''' The m_ fields hold the values as they were read by the loading constructor. f_strActualizar
    ''' compares each a_ field with its m_ twin to decide which parameters to send.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_actividad_ejecutor As String = ""
    Private m_int_id_actividad As Integer = -Nothing
    Private m_str_actividad_aux As String = ""
    Private m_int_id_ejecutores As Integer = -Nothing
    Private m_str_ejecutores_aux As String = ""
    ''' <summary>
    ''' The record's uid and eid are set only by the loading constructor or by f_strInsertar, and
    ''' they are read back through f_str_getUid and f_str_getEid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' This user id is sent as the modifier on every update, activation and insert made through
    ''' this instance, and as the creator on inserts.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = -Nothing
    ''' <summary>
    ''' This field is not serialized, so it is Nothing after deserialization. f_strInsertar,
    ''' f_strActualizar, f_strActivar and f_str_enlazarAuxiliares create it again.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database
    '---------------------------------------------------------------
    '  Metodo:      Get Informes
    '  Comentario:    Trae Id de columna x
    '---------------------------------------------------------------
    Public Function f_str_getUid() As String
        ' Returns an empty string until the object has been loaded from a row that has a uid or
        ' has been inserted.
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    '--------------------------------------------------------------------------------------------------
    '   Metodo:    New - Llenado con datos vacíos
    '   Comentario:  Crea una instancia de la clase pro_actividad_ejecutor
    '---------------------------------------------------------------------------------------------------
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Builds an unloaded instance: every a_ and m_ field keeps its default, and only the
        ' database handle and the acting user are set. Use this one before f_strInsertar or the
        ' batch methods.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    '---------------------------------------------------------------------------------------------------------------
    '   Metodo:    New - Llenado
    '   Comentario:  Crea una instancia de la clase pro_actividad_ejecutor y la llena con los datos requeridos
    '---------------------------------------------------------------------------------------------------------------
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        '------------------------------------------------------------
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lec_dr As SqlDataReader = Nothing
        ' The procedure name is passed as command text, and setting CommandType to StoredProcedure
        ' afterwards makes the provider run it as a procedure.
        Dim cmd_comando As DbCommand = m_db.GetSqlStringCommand("reg_pro_actividad_ejecutor")
        cmd_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, p_id)
        '------------------------------------------------------------
        Try
            ' Only the first row is read. If the procedure returns no row, every field keeps its
            ' default and no error is raised.
            lec_dr = CType(m_db.ExecuteReader(cmd_comando), SqlDataReader)
            If lec_dr.Read() Then
                ' A column holding DBNull is skipped, leaving both its a_ and m_ fields at their
                ' defaults. Both are set together, so a freshly loaded object has no pending
                ' changes for f_strActualizar.
                If lec_dr.Item("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CType(lec_dr.Item("id"), Integer)
                    m_int_id = Me.a_int_id
                End If
                ''''''''''''''
                If lec_dr.Item("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CType(lec_dr.Item("uid"), String)
                If lec_dr.Item("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CType(lec_dr.Item("eid"), String)
                ''''''''''''''
                If lec_dr.Item("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CType(lec_dr.Item("active"), Boolean)
                    m_bol_active = Me.a_bol_active
                End If
                If lec_dr.Item("actividad_ejecutor").GetType().ToString() <> "System.DBNull" Then
                    a_str_actividad_ejecutor = CType(lec_dr.Item("actividad_ejecutor"), String)
                    m_str_actividad_ejecutor = Me.a_str_actividad_ejecutor
                End If
                If lec_dr.Item("id_actividad").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_actividad = CType(lec_dr.Item("id_actividad"), Integer)
                    m_int_id_actividad = Me.a_int_id_actividad
                End If
                If lec_dr.Item("id_ejecutores").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_ejecutores = CType(lec_dr.Item("id_ejecutores"), Integer)
                    m_int_id_ejecutores = Me.a_int_id_ejecutores
                End If
                '''''''''''''''''''''

            End If
        Catch excepcion As Exception
            ' The reader is closed before the exception is rethrown with the class name prepended.
            ' The IsClosed check stops the Finally block from closing it a second time.
            If Not lec_dr Is Nothing Then
                If Not lec_dr.IsClosed Then
                    lec_dr.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + excepcion.Message)
        Finally
            If Not lec_dr Is Nothing Then
                If Not lec_dr.IsClosed Then
                    lec_dr.Close()
                End If
            End If
        End Try
    End Sub

    '---------------------------------------------------------------------------------------------------------------
    '   Metodo:    f_strActualizar
    '   Comentario:  Actualiza los datos del pro_actividad_ejecutor en la BD y devuelve un valor alfanumérico que indicará si 
    '               la transacción fue exitosa o no, 
    '---------------------------------------------------------------------------------------------------------------
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        '''''''''''''''''''''
        Dim v_int_conteo_ejec As Integer
        Dim v_str_error As String = ""
        ' The handle is rebuilt here when it is Nothing, so this method also works on an instance
        ' that has been deserialized.
        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim cmd_comando As DbCommand = Me.m_db.GetSqlStringCommand("upd_pro_actividad_ejecutor")
        cmd_comando.CommandType = CommandType.StoredProcedure
        ' The id always identifies the row. The remaining fields are added only when their a_
        ' value differs from the loaded m_ value, so a parameter left out means that column is
        ' unchanged. Example: loaded with active True, then a_bol_active is set to False, so only
        ' @p_id, @p_active and the user id are sent.
        Me.m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)
        If Me.a_bol_active <> Me.m_bol_active Then
            Me.m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If Me.a_str_actividad_ejecutor <> Me.m_str_actividad_ejecutor Then
            Me.m_db.AddInParameter(cmd_comando, "@p_actividad_ejecutor", DbType.String, Me.a_str_actividad_ejecutor)
        End If
        If Me.a_int_id_actividad <> Me.m_int_id_actividad Then
            Me.m_db.AddInParameter(cmd_comando, "@p_id_actividad", DbType.Int32, Me.a_int_id_actividad)
        End If
        If Me.a_int_id_ejecutores <> Me.m_int_id_ejecutores Then
            Me.m_db.AddInParameter(cmd_comando, "@p_id_ejecutores", DbType.Int32, Me.a_int_id_ejecutores)
        End If
        ' The modifying user is sent on every call, even when no column changed.
        Me.m_db.AddInParameter(cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            ' With a transaction, the command runs on that transaction's connection and becomes
            ' part of it. Without one, the Database opens and closes its own connection.
            If Not p_trn Is Nothing Then
                v_int_conteo_ejec = Me.m_db.ExecuteNonQuery(cmd_comando, p_trn)
            Else
                v_int_conteo_ejec = Me.m_db.ExecuteNonQuery(cmd_comando)
            End If
        Catch excepcion As Exception
            ' Failures are returned as the exception message rather than thrown. An empty result
            ' means the statement ran without error.
            v_str_error = excepcion.Message
        End Try
        Return v_str_error
    End Function
    '---------------------------------------------------------------
    '   Metodo:      f_strInsertar
    '   Comentario:    Inserta un nuevo pro_actividad_ejecutor en la BD.
    '---------------------------------------------------------------
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        '''''''''''''''''''''''''''''''
        If Me.m_db Is Nothing Then
            ' The handle is recreated when it is missing, as in the other instance write methods.
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        ''''''''''''''''''''''''''''''''
        Dim lector As SqlDataReader = Nothing
        Dim v_str_error As String = ""
        Dim cmd_comando As DbCommand = Me.m_db.GetSqlStringCommand("ins_pro_actividad_ejecutor")
        ' uid and eid are stored before the call, so the getters return them even when the insert
        ' fails.
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid
        cmd_comando.CommandType = CommandType.StoredProcedure

        Me.m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, Me.m_str_uid)
        Me.m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, Me.m_str_eid)
        ' Unlike f_strActualizar, the insert sends every field and ignores the m_ snapshot. The
        ' active flag is not sent, so its value comes from the procedure.
        Me.m_db.AddInParameter(cmd_comando, "@p_actividad_ejecutor", DbType.String, Me.a_str_actividad_ejecutor)
        Me.m_db.AddInParameter(cmd_comando, "@p_id_actividad", DbType.Int32, Me.a_int_id_actividad)
        Me.m_db.AddInParameter(cmd_comando, "@p_id_ejecutores", DbType.Int32, Me.a_int_id_ejecutores)
        ' The same acting user is recorded both as creator and as modifier of the new row.
        Me.m_db.AddInParameter(cmd_comando, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        Me.m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                lector = CType(m_db.ExecuteReader(cmd_comando, p_trn), SqlDataReader)
            Else
                lector = CType(m_db.ExecuteReader(cmd_comando), SqlDataReader)
            End If
            ' The procedure is expected to return the new id in its first row. That id overwrites
            ' a_int_id, so a following f_strActivar or f_strActualizar targets the new row.
            If lector.Read Then
                Me.a_int_id = CType(lector.Item("id"), Integer)
            Else
                ' A result with no rows is treated as a failure, and the method returns a fixed
                ' message instead of an empty string.
                v_str_error = "No se insertó el registro"
            End If
        Catch excepcion As Exception
            v_str_error = excepcion.Message
        Finally
            ' The reader is closed whether the insert succeeded or not. With a caller's
            ' transaction, that connection stays open for the following commands.
            If Not lector Is Nothing Then
                If Not lector.IsClosed Then
                    lector.Close()
                End If
            End If

        End Try
        Return v_str_error
    End Function

    '---------------------------------------------------------------
    '   Metodo:    f_strActivar
    '   Comentario:  Activar un pro_actividad_ejecutor de la BD.
    '---------------------------------------------------------------
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        '''''''''''''''''''''''
        Dim v_int_conteo_elem As Integer
        Dim v_str_error As String = ""
        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim cmd_comando As DbCommand = Me.m_db.GetSqlStringCommand("act_pro_actividad_ejecutor")
        cmd_comando.CommandType = CommandType.StoredProcedure
        ' a_bol_active is sent as it stands, whatever the m_ snapshot holds, so the same call both
        ' activates (True) and deactivates (False) the row given by a_int_id.
        Me.m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)
        Me.m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        Me.m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                v_int_conteo_elem = Me.m_db.ExecuteNonQuery(cmd_comando, p_trn)
            Else
                v_int_conteo_elem = Me.m_db.ExecuteNonQuery(cmd_comando)
            End If
        Catch excepcion As Exception
            ' Errors are prefixed with the class and method name and returned, not thrown.
            v_str_error = Me.GetType().Name + " - f_strActivar : " + excepcion.Message
        End Try
        Return v_str_error
    End Function
    '---------------------------------------------------------------
    '   Metodo:    f_strActivarXID
    '   Comentario:  Activa o desactiva un pro_actividad_ejecutor de la BD por su id.
    '---------------------------------------------------------------
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim v_int_conteo_ejec As Integer
        Dim v_str_error As String = ""
        ' Shared, so it builds its own Database and needs no instance. Both id and flag arrive as
        ' strings.
        Dim bd_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd_comando As DbCommand = bd_base.GetSqlStringCommand("act_pro_actividad_ejecutor")
        cmd_comando.CommandType = CommandType.StoredProcedure
        ' The id is converted before the Try block. Text such as "12" becomes 12, while
        ' non-numeric text throws to the caller instead of being returned as an error string.
        bd_base.AddInParameter(cmd_comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only "0" maps to False. Any other text, including "1" or an empty string, maps to True.
        bd_base.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        bd_base.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            ' Passing Nothing for the transaction runs the command on its own connection.
            If Not p_trn Is Nothing Then
                v_int_conteo_ejec = bd_base.ExecuteNonQuery(cmd_comando, p_trn)
            Else
                v_int_conteo_ejec = bd_base.ExecuteNonQuery(cmd_comando)
            End If
        Catch excepcion As Exception
            v_str_error = " - f_strActivarXID : " + excepcion.Message
        End Try
        Return v_str_error
    End Function
    '---------------------------------------------------------------
    '   Metodo:      f_dttpro_actividad_ejecutores
    '   Comentario:    Retorna una tabla con los filtros 
    '---------------------------------------------------------------
    Public Shared Function f_dttpro_actividad_ejecutores(ByVal p_str_filtro As String, _
                                            ByVal p_str_orden As String, _
                                            ByVal p_str_campos As String, _
                                            ByVal p_str_eid As String) As DataTable
        Dim dst_datos As New DataSet()
        Dim cmd_comando As DbCommand
        Dim bd_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' An empty eid selects the procedure without the _m suffix. Any other value selects the _m
        ' procedure and passes eid to it.
        If p_str_eid = "" Then
            cmd_comando = bd_base.GetSqlStringCommand("sel_pro_actividad_ejecutores")
        Else
            cmd_comando = bd_base.GetSqlStringCommand("sel_pro_actividad_ejecutores_m")
            bd_base.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd_comando.CommandType = CommandType.StoredProcedure
        ' Filter, order and field list are added only when they are not empty, so an empty
        ' argument leaves that parameter to the procedure's default. The batch methods pass a
        ' filter on one id column and a field list, with no order.
        If p_str_filtro <> "" Then
            bd_base.AddInParameter(cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            bd_base.AddInParameter(cmd_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            bd_base.AddInParameter(cmd_comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            dst_datos = bd_base.ExecuteDataSet(cmd_comando)
            ' Only the first result table is returned, renamed so callers and bindings see a fixed
            ' table name.
            dst_datos.Tables(0).TableName = "pro_actividad_ejecutor"
            Return dst_datos.Tables(0)
        Catch excepcion As Exception
            ' Errors are rethrown with the method name prepended, unlike the write methods, which
            ' return their errors.
            Throw New Exception("f_dttpro_actividad_ejecutores : " + excepcion.Message)
        End Try
    End Function
    '---------------------------------------------------------------
    '   Metodo:      f_dttListapro_actividad_ejecutores
    '   Comentario:    Retorna una tabla con schema definido 
    '---------------------------------------------------------------
    Public Shared Function f_dttListapro_actividad_ejecutores(ByVal p_str_eid As String) As DataTable
        Dim dst_datos As New DataSet()
        Dim cmd_comando As DbCommand
        Dim bd_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            ' Chooses between the same two forms by eid as f_dttpro_actividad_ejecutores, but
            ' sends no filter, order or field list.
            cmd_comando = bd_base.GetSqlStringCommand("lis_pro_actividad_ejecutores")
        Else
            cmd_comando = bd_base.GetSqlStringCommand("lis_pro_actividad_ejecutores_m")
            bd_base.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd_comando.CommandType = CommandType.StoredProcedure
        Try
            dst_datos = bd_base.ExecuteDataSet(cmd_comando)
            dst_datos.Tables(0).TableName = "pro_actividad_ejecutor"
            Return dst_datos.Tables(0)
        Catch excepcion As Exception
            Throw New Exception(" - f_dttListapro_actividad_ejecutores : " + excepcion.Message)
        End Try
    End Function

    Public Sub f_str_enlazarAuxiliares()
        Dim dts_auxiliares As New DataSet
        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim cmd_comando As DbCommand = m_db.GetSqlStringCommand("reg_pro_actividad_ejecutor_aux")
        cmd_comando.CommandType = CommandType.StoredProcedure
        ' The lookup uses a_int_id, so this must run after the object is loaded or inserted.
        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)
        ''''''''''''''''''''''
        Try
            dts_auxiliares = m_db.ExecuteDataSet(cmd_comando)
            ' The auxiliary texts are set only when the procedure returns exactly one table with
            ' exactly one row. Any other shape leaves a_str_actividad_aux and a_str_ejecutores_aux
            ' unchanged without raising an error.
            If dts_auxiliares.Tables.Count = 1 Then
                If dts_auxiliares.Tables(0).Rows.Count = 1 Then
                    Me.a_str_actividad_aux = CType(dts_auxiliares.Tables(0).Rows(0)("actividad"), String)
                    Me.a_str_ejecutores_aux = CType(dts_auxiliares.Tables(0).Rows(0)("ejecutores"), String)
                End If
            End If
        Catch excepcion As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + excepcion.Message)
        End Try
    End Sub

    '---------------------------------------------------------------
    '   Metodo:    f_str_actualizarXactividad 
    '
    '   Comentario:  Actualización masiva del actividad
    '---------------------------------------------------------------
    Public Function f_str_actualizarXactividad(ByVal ejecutor() As Integer, _
                                               ByVal p_int_idactividad As Integer, _
                                               ByVal p_str_eid As String, _
                                               ByVal p_str_uid As String) As String

        Dim v_str_error As String = ""
        Dim trn_transaccion As DbTransaction
        Dim cnx_conexion As DbConnection
        ' A connection is opened by hand so that one transaction can span every activation and
        ' insert below. Each call receives trn_transaccion and therefore runs on this connection.
        cnx_conexion = m_db.CreateConnection
        Using (cnx_conexion)
            Try
                cnx_conexion.Open()
                trn_transaccion = cnx_conexion.BeginTransaction
                Try
                    ' The current rows for the activity are read once, before any change, through
                    ' a separate shared call that does not use this transaction. Both loops below
                    ' match against this snapshot.
                    Dim dt_insumos As DataTable = f_dttpro_actividad_ejecutores("[id_actividad]=" + CType(p_int_idactividad, String), "", "id,[id_ejecutores],active", p_str_eid)
                    '''''''''''''''''''''''''''''''''''
                    Me.a_bol_active = False
                    ' Each pass reuses this instance, overwriting a_int_id, and appends any error
                    ' text from f_strActivar to v_str_error.
                    For Each rw_rows_new As DataRow In dt_insumos.Rows()
                        Me.a_int_id = CType(rw_rows_new("id"), Integer)
                        v_str_error = v_str_error & Me.f_strActivar(trn_transaccion)
                    Next
                    ' Example: the activity has rows id 10 (executor 2) and id 11 (executor 3),
                    ' and the array is {3, 4}. Rows 10 and 11 are deactivated first, row 11 is
                    ' reactivated, and a new row (activity, executor 4) is inserted. An empty
                    ' array leaves every row inactive.
                    For Each v_int_municipio As Integer In ejecutor
                        Me.a_bol_active = False
                        For Each rw_rows_new As DataRow In dt_insumos.Rows()
                            ' a_bol_active serves both as the value sent and as a found flag. It
                            ' is True only when a matching row was reactivated, and Exit For stops
                            ' at the first match.
                            If v_int_municipio = rw_rows_new("id_ejecutores") Then
                                Me.a_bol_active = True
                                Me.a_int_id = CType(rw_rows_new("id"), Integer)
                                v_str_error = v_str_error & Me.f_strActivar(trn_transaccion)
                                Exit For
                            End If
                        Next
                        '------------Si no existe el el profile lo crea'
                        If Me.a_bol_active = False Then
                            Me.a_int_id_actividad = p_int_idactividad
                            Me.a_int_id_ejecutores = v_int_municipio
                            v_str_error = v_str_error & Me.f_strInsertar(p_str_uid, p_str_eid, trn_transaccion)
                        End If
                    Next
                    ' f_strActivar and f_strInsertar return their errors as text instead of
                    ' throwing. The transaction is rolled back when some steps failed, and the
                    ' caller must check the returned string. Empty means every step succeeded.
                    If v_str_error = "" Then
                        trn_transaccion.Commit()
                    Else
                        trn_transaccion.Rollback()
                    End If
                Catch excepcion As Exception
                    Try
                        trn_transaccion.Rollback()
                        ' An exception also rolls back, and its message is appended to any errors
                        ' collected so far.
                        v_str_error = v_str_error & excepcion.Message
                    Catch excepcion2 As Exception
                        ' If the rollback itself fails, its type and message are appended as well,
                        ' so the caller gets one string describing both failures.
                        v_str_error = v_str_error & "Rollback Exception Type: " & excepcion2.GetType().ToString()
                        v_str_error = v_str_error & " - Message: " & excepcion2.Message
                    End Try
                End Try
            Finally
                ' The connection is closed here whether the transaction was committed, rolled back
                ' or abandoned. Using then disposes it.
                cnx_conexion.Close()
            End Try
        End Using

        ' After the call, the instance's a_ fields hold the values of the last row processed, not
        ' of any single record.
        Return v_str_error

    End Function

    '---------------------------------------------------------------
    '   Metodo:      f_str_actualizarXejecutor
    '   Comentario:    Actualización masiva del ejecutor
    '---------------------------------------------------------------
    Public Function f_str_actualizarXejecutor(ByVal actividad() As Integer, _
                                              ByVal p_int_idejecutor As Integer, _
                                              ByVal p_str_eid As String, _
                                              ByVal p_str_uid As String) As String
        '------------------------------------------
        Dim v_str_error As String = ""
        Dim trn_transaccion As DbTransaction
        Dim cnx_conexion As DbConnection
        cnx_conexion = m_db.CreateConnection
        Using (cnx_conexion)
            Try
                cnx_conexion.Open()
                trn_transaccion = cnx_conexion.BeginTransaction
                Try
                    ' Mirror of f_str_actualizarXactividad with the roles swapped: the executor is
                    ' fixed and the array lists activity ids. The snapshot is filtered by executor
                    ' and returns id_actividad for matching.
                    Dim dt_insumos As DataTable = f_dttpro_actividad_ejecutores("[id_ejecutores]=" + CType(p_int_idejecutor, String), "", "id,[id_actividad],active", p_str_eid)

                    ' Every current row of the executor is deactivated first. The loop below then
                    ' reactivates or inserts one row per activity id in the array.
                    Me.a_bol_active = False
                    For Each rw_rows_new As DataRow In dt_insumos.Rows()
                        Me.a_int_id = CType(rw_rows_new("id"), Integer)
                        v_str_error = v_str_error & Me.f_strActivar(trn_transaccion)
                    Next

                    For Each v_int_actividad As Integer In actividad
                        Me.a_bol_active = False
                        For Each rw_rows_new As DataRow In dt_insumos.Rows()
                            ' The first snapshot row with this activity is reactivated.
                            ' a_bol_active stays False when no row matches, which triggers the
                            ' insert below.
                            If v_int_actividad = rw_rows_new("id_actividad") Then
                                Me.a_bol_active = True
                                Me.a_int_id = CType(rw_rows_new("id"), Integer)
                                v_str_error = v_str_error & Me.f_strActivar(trn_transaccion)
                                Exit For
                            End If
                        Next
                        '------------Si no existe el el profile lo crea'
                        If Me.a_bol_active = False Then
                            ' A new pair is built from the fixed executor and the current activity
                            ' id, then inserted inside the same transaction.
                            Me.a_int_id_ejecutores = p_int_idejecutor
                            Me.a_int_id_actividad = v_int_actividad
                            v_str_error = v_str_error & Me.f_strInsertar(p_str_uid, p_str_eid, trn_transaccion)
                        End If
                    Next
                    ' Errors returned by the steps roll the transaction back, so the caller must
                    ' check the returned string.
                    If v_str_error = "" Then
                        trn_transaccion.Commit()
                    Else
                        trn_transaccion.Rollback()
                    End If
                Catch excepcion As Exception
                    Try
                        trn_transaccion.Rollback()
                        v_str_error = v_str_error & excepcion.Message
                    Catch excepcion2 As Exception
                        v_str_error = v_str_error & "Rollback Exception Type: " & excepcion2.GetType().ToString()
                        v_str_error = v_str_error & " - Message: " & excepcion2.Message
                    End Try
                End Try
            Finally
                ' The connection is closed in every outcome before the combined error text is
                ' returned. Empty text means the transaction was committed.
                cnx_conexion.Close()
            End Try
        End Using
        Return v_str_error
    End Function

End Class
End Namespace
