' Reads and writes one kind of catalog entry through stored procedures, using the Enterprise
' Library Database wrapper over a connection string built by capadatos.conexion. An instance loads
' a row by id in its constructor. Callers then edit the a_ fields and call f_strInsertar,
' f_strActualizar or f_strActivar, which build a command, run it inside the caller's transaction
' when one is passed, and return an empty string on success or an error message. Shared functions
' open their own Database and return DataTables for the list, the filtered selection and a summary
' whose result sets are merged into one table. The base class cat_catalogo supplies the id, the
' active flag and the general catalog fields that insert and update also send.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos

    ''' <summary>
    ''' Each persisted field has a public a_ value that callers edit and a private m_ copy of the
    ''' value last loaded. The update compares the two. m_db is not serialized and is Nothing after
    ''' deserialization; f_strInsertar, f_strActualizar and f_strActivar rebuild it in that case.
    ''' </summary>
    <Serializable()> Public Class cat_catalogo_otro
        Inherits cat_catalogo

        ''' <summary>
        ''' Values the caller edits; insert sends all three, and update compares each against its m_
        ''' twin.
        ''' </summary>
        Public a_str_catalogo_otro As String = ""
        Public a_dbl_costo As Double = 0
        ''' <summary>
        ''' Declared as Double although it is passed to the procedures as DbType.Int32.
        ''' </summary>
        Public a_int_periodoAlquiler As Double = 0

        ''' <summary>
        ''' Snapshot of the last loaded values, written only by the id constructor, so on an
        ''' instance built with the user-only constructor these stay at their defaults.
        ''' </summary>
        Private m_str_catalogo_otro As String = ""
        Private m_dbl_costo As Double = 0
        Private m_int_periodoAlquiler As Double = 0

        ''' <summary>
        ''' Set either from the loaded row or by f_strInsertar before its command runs. Update and
        ''' activation never send them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""

        ''' <summary>
        ''' Sent by insert as both creator and modifier, and by update and activation as the
        ''' modifier.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        <NonSerialized()> Private m_db As Database

        Public Shared Function f_dtt_resumenOtros(p_int_idcatalogo As Integer, p_str_eid As String) As DataTable
            Dim _dts_Datos As New DataSet
            Dim _cmd_comando As Common.DbCommand
            Dim _db_BaseDatos As Database

            Dim _cnx_conexion As New capadatos.conexion
            _db_BaseDatos = capadatos.conexion.CrearBaseDatos(_cnx_conexion.f_str_cadenaConexion()) 'BASE DE DATOS
            If p_str_eid = "" Then
                _cmd_comando = _db_BaseDatos.GetSqlStringCommand("a_sel_cat_resumenOtro")                        'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
            Else
                _cmd_comando = _db_BaseDatos.GetSqlStringCommand("a_sel_cat_resumenOtro_m")                        'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
                _db_BaseDatos.AddInParameter(_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            _cmd_comando.CommandType = CommandType.StoredProcedure
            _db_BaseDatos.AddInParameter(_cmd_comando, "@p_id_catalogo", DbType.Int32, p_int_idcatalogo)
            ' A database failure is rethrown with the function name prefixed, so callers get an
            ' exception here rather than an error string.
            Try
                _dts_Datos = _db_BaseDatos.ExecuteDataSet(_cmd_comando)
                Return f_dtt_combinarTablas(_dts_Datos)
            Catch ex As Exception
                Throw New Exception("f_dtt_resumenOtros : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Flattens every result set into one table. Merge with a schema-less target adds the
        ''' missing columns, so tables with columns A,B and A,C give a table A,B,C whose rows from
        ''' each source leave the other's columns null. Rows are appended unless the sources define
        ''' primary keys, and then matching rows are combined. An empty DataSet yields an empty
        ''' table.
        ''' </summary>
        Private Shared Function f_dtt_combinarTablas(p_dts As DataSet) As DataTable
            Dim _dtt_datosGenerales As New DataTable
            For Each _dtt_Datos As DataTable In p_dts.Tables
                _dtt_datosGenerales.Merge(_dtt_Datos, True)
            Next
            Return _dtt_datosGenerales
        End Function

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
        ''' Prepares a blank instance for insertion. The id, uid, eid and the m_ snapshot keep their
        ''' defaults until f_strInsertar runs.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            MyBase.New(p_int_idUsuarioModifico)
            Dim _cnx_conexion As New capadatos.conexion
            m_db = capadatos.conexion.CrearBaseDatos(_cnx_conexion.f_str_cadenaConexion()) 'BASE DE DATOS
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads the row with this id. Both the a_ and the m_ copy are set to the same value, so a
        ''' freshly loaded object has no pending changes for f_strActualizar.
        ''' </summary>
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)   'CONSTRUCTOR, sobrecargado
            MyBase.New(p_id, p_int_idUsuarioModifico)
            Dim _cnx_conexion As New capadatos.conexion
            ' Declared outside the Try so that both the Catch and the Finally can close it.
            Dim _drd_datos As SqlDataReader = Nothing
            Dim _cmd_comando As Common.DbCommand
            m_db = capadatos.conexion.CrearBaseDatos(_cnx_conexion.f_str_cadenaConexion()) 'BASE DE DATOS
            _cmd_comando = m_db.GetSqlStringCommand("reg_cat_catalogo_otro")                        'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
            _cmd_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(_cmd_comando, "@p_id", DbType.Int32, p_id)
            Try
                _drd_datos = m_db.ExecuteReader(_cmd_comando)
                ' Only the first row is read. If the procedure returns none, every field keeps its
                ' default and no error is raised.
                If _drd_datos.Read Then
                    ' Null columns are skipped by comparing the runtime type name, which leaves
                    ' the field at its default instead of failing the assignment.
                    If _drd_datos("id").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id = _drd_datos("id")
                        Me.m_int_id = Me.a_int_id
                    End If
                    If _drd_datos("uid").GetType().ToString() <> "System.DBNull" Then Me.m_str_uid = _drd_datos("uid")
                    If _drd_datos("eid").GetType().ToString() <> "System.DBNull" Then Me.m_str_eid = _drd_datos("eid")
                    If _drd_datos("active").GetType().ToString() <> "System.DBNull" Then
                        Me.a_bol_active = _drd_datos("active")
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    ' The column name contains a dot, so it must match the procedure's result
                    ' exactly.
                    If _drd_datos("catalogo.otro").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_catalogo_otro = _drd_datos("catalogo.otro")
                        Me.m_str_catalogo_otro = Me.a_str_catalogo_otro
                    End If

                    If _drd_datos("costo").GetType().ToString() <> "System.DBNull" Then
                        Me.a_dbl_costo = _drd_datos("costo")
                        Me.m_dbl_costo = Me.a_dbl_costo
                    End If

                    If _drd_datos("periodoAlquiler").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_periodoAlquiler = _drd_datos("periodoAlquiler")
                        Me.m_int_periodoAlquiler = Me.a_int_periodoAlquiler
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed here and again in Finally. The IsClosed checks make the
                ' second close a no-op, and the error is rethrown with the class name prefixed.
                If _drd_datos IsNot Nothing Then
                    If Not _drd_datos.IsClosed Then _drd_datos.Close()
                End If
                Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
            Finally
                If _drd_datos IsNot Nothing Then
                    If Not _drd_datos.IsClosed Then _drd_datos.Close()
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            Dim _int_numeroFilasActualizadas As Integer                                             'VARIABLE PARA CAPTURAR NUMERO DE FILAS ACTUALIZADAS  
            Dim _str_MensajeError As String = ""
            Dim _cmd_comando As Common.DbCommand                                                    'COMANDO PARA EJECUTAR INSTRUCCIONES DE SQL                
            ' Rebuilt lazily because m_db is lost on deserialization.
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            _cmd_comando = m_db.GetSqlStringCommand("upd_cat_catalogo_otro")                       'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
            _cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)                   'ASIGNA VALORES A COMMANDO    
            ' Uses Not … = rather than <>, and the effect is the same: the parameter is present
            ' only when the value changed.
            If Not Me.a_bol_active = Me.m_bol_active Then m_db.AddInParameter(_cmd_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
            If Not Me.a_str_catalogo_otro = Me.m_str_catalogo_otro Then m_db.AddInParameter(_cmd_comando, "@p_catalogo_otro", DbType.String, Me.a_str_catalogo_otro)
            If Not Me.a_dbl_costo = Me.m_dbl_costo Then m_db.AddInParameter(_cmd_comando, "@p_costo", DbType.Double, Me.a_dbl_costo)
            m_db.AddInParameter(_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' The base-class fields and the rental period are sent unconditionally, whether or not
            ' they changed.
            m_db.AddInParameter(_cmd_comando, "@p_catalogo_codigo", DbType.String, Me.a_str_catalogo_codigo)
            m_db.AddInParameter(_cmd_comando, "@p_codigoInventario", DbType.String, Me.a_str_codigoInventario)
            m_db.AddInParameter(_cmd_comando, "@p_precioVenta", DbType.Double, Me.a_dbl_precioVenta)
            m_db.AddInParameter(_cmd_comando, "@p_tiempoConsecucion", DbType.Int32, Me.a_int_tiempoConsecucion)
            m_db.AddInParameter(_cmd_comando, "@p_esNacional", DbType.Boolean, Me.a_bol_esNacional)
            m_db.AddInParameter(_cmd_comando, "@p_id_familia", DbType.Int32, Me.a_int_id_familia)
            m_db.AddInParameter(_cmd_comando, "@p_id_subTipoCatalogo", DbType.Int32, Me.a_int_id_subTipoCatalogo)
            m_db.AddInParameter(_cmd_comando, "@p_id_unidad", DbType.Int32, Me.a_int_id_unidad)
            m_db.AddInParameter(_cmd_comando, "@p_id_impuesto", DbType.Int32, Me.a_int_id_impuesto)
            m_db.AddInParameter(_cmd_comando, "@p_descripcion", DbType.String, Me.a_str_descripcion)
            m_db.AddInParameter(_cmd_comando, "@p_bloquearCostear", DbType.Boolean, Me.a_bol_bloquearCostear)
            m_db.AddInParameter(_cmd_comando, "@p_periodoAlquiler", DbType.Int32, Me.a_int_periodoAlquiler)

            ' The row count is captured but not inspected, so the result depends only on whether
            ' an exception occurs. The message comes back without a prefix.
            Try
                If p_trn IsNot Nothing Then
                    _int_numeroFilasActualizadas = m_db.ExecuteNonQuery(_cmd_comando, p_trn)
                Else
                    _int_numeroFilasActualizadas = m_db.ExecuteNonQuery(_cmd_comando)
                End If
            Catch ex As Exception
                _str_MensajeError = ex.Message
            End Try
            Return _str_MensajeError
        End Function
        ''' <summary>
        ''' Inserts a new row and reads the generated id back from the first row the procedure
        ''' returns. Returns an empty string on success, a fixed message when no row comes back, or
        ''' the exception text.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _drd_datos As SqlDataReader = Nothing
            Dim _cmd_comando As Common.DbCommand
            Dim _str_error As String = ""
            ' Stored before the command runs, so f_str_getUid and f_str_getEid return these values
            ' even if the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            _cmd_comando = m_db.GetSqlStringCommand("ins_cat_catalogo_otro")
            _cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(_cmd_comando, "@p_eid", DbType.String, m_str_eid)

            m_db.AddInParameter(_cmd_comando, "@p_catalogo_otro", DbType.String, Me.a_str_catalogo_otro)
            m_db.AddInParameter(_cmd_comando, "@p_costo", DbType.Double, Me.a_dbl_costo)
            m_db.AddInParameter(_cmd_comando, "@p_periodoAlquiler", DbType.Int32, Me.a_int_periodoAlquiler)

            m_db.AddInParameter(_cmd_comando, "@p_catalogo_codigo", DbType.String, Me.a_str_catalogo_codigo)
            m_db.AddInParameter(_cmd_comando, "@p_codigoInventario", DbType.String, Me.a_str_codigoInventario)
            m_db.AddInParameter(_cmd_comando, "@p_precioVenta", DbType.Double, Me.a_dbl_precioVenta)
            m_db.AddInParameter(_cmd_comando, "@p_tiempoConsecucion", DbType.Int32, Me.a_int_tiempoConsecucion)
            m_db.AddInParameter(_cmd_comando, "@p_esNacional", DbType.Boolean, Me.a_bol_esNacional)
            m_db.AddInParameter(_cmd_comando, "@p_id_familia", DbType.Int32, Me.a_int_id_familia)
            m_db.AddInParameter(_cmd_comando, "@p_id_subTipoCatalogo", DbType.Int32, Me.a_int_id_subTipoCatalogo)
            m_db.AddInParameter(_cmd_comando, "@p_id_unidad", DbType.Int32, Me.a_int_id_unidad)
            m_db.AddInParameter(_cmd_comando, "@p_id_impuesto", DbType.Int32, Me.a_int_id_impuesto)
            m_db.AddInParameter(_cmd_comando, "@p_descripcion", DbType.String, Me.a_str_descripcion)
            m_db.AddInParameter(_cmd_comando, "@p_bloquearCostear", DbType.Boolean, Me.a_bol_bloquearCostear)
            ' The same user id fills both the creator and modifier parameters.
            m_db.AddInParameter(_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    _drd_datos = m_db.ExecuteReader(_cmd_comando, p_trn)
                Else
                    _drd_datos = m_db.ExecuteReader(_cmd_comando)
                End If
                ' Only a_int_id is set from the result, while m_int_id and the m_ snapshot of the
                ' other fields keep their earlier values.
                If _drd_datos.Read Then
                    Me.a_int_id = _drd_datos("id")
                Else
                    _str_error = "No se insertó el registro"
                End If
            Catch ex As Exception
                _str_error = ex.Message
            Finally
                If _drd_datos IsNot Nothing Then
                    If Not _drd_datos.IsClosed Then _drd_datos.Close()
                End If
            End Try
            Return _str_error
        End Function

        ''' <summary>
        ''' Writes the current a_bol_active unconditionally, unlike f_strActualizar, which sends it
        ''' only when it changed. Errors come back prefixed with the class name and function.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            Dim _int_numeroFilasActualizadas As Integer                                             'VARIABLE PARA CAPTURAR NUMERO DE FILAS ACTUALIZADAS  
            Dim _str_MensajeError As String = ""
            Dim _cmd_comando As Common.DbCommand                                                    'COMANDO PARA EJECUTAR INSTRUCCIONES DE SQL                
            If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            _cmd_comando = m_db.GetSqlStringCommand("act_cat_catalogo_otro")                        'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
            _cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)                   'ASIGNA VALORES A COMMANDO    
            m_db.AddInParameter(_cmd_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    _int_numeroFilasActualizadas = m_db.ExecuteNonQuery(_cmd_comando, p_trn)
                Else
                    _int_numeroFilasActualizadas = m_db.ExecuteNonQuery(_cmd_comando)
                End If
            Catch ex As Exception
                _str_MensajeError = Me.GetType().Name & " - f_strActivar : " & ex.Message
            End Try
            Return _str_MensajeError
        End Function

        ''' <summary>
        ''' Toggles activation without loading an instance. It builds its own Database, and p_trn
        ''' may be Nothing to run outside a transaction.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
            Dim _int_numeroFilasActualizadas As Integer                                             'VARIABLE PARA CAPTURAR NUMERO DE FILAS ACTUALIZADAS  
            Dim _str_MensajeError As String = ""
            Dim _db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
            Dim _cmd_comando As Common.DbCommand                                                    'COMANDO PARA EJECUTAR INSTRUCCIONES DE SQL                
            _cmd_comando = _db.GetSqlStringCommand("act_cat_catalogo_otro")                        'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
            _cmd_comando.CommandType = CommandType.StoredProcedure
            ' CInt runs before the Try, so a non-numeric id string throws instead of returning a
            ' message.
            _db.AddInParameter(_cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))                   'ASIGNA VALORES A COMMANDO    
            ' Only the exact string "0" means inactive. "1", "" or "false" all set the row active.
            _db.AddInParameter(_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            _db.AddInParameter(_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    _int_numeroFilasActualizadas = _db.ExecuteNonQuery(_cmd_comando, p_trn)
                Else
                    _int_numeroFilasActualizadas = _db.ExecuteNonQuery(_cmd_comando)
                End If
            Catch ex As Exception
                _str_MensajeError = " - f_strActivarXID : " & ex.Message
            End Try
            Return _str_MensajeError
        End Function

        ''' <summary>
        ''' A non-empty eid selects the _m procedure. Each of filter, order and fields is added only
        ''' when non-empty, so an empty string leaves that parameter out of the call.
        ''' </summary>
        Public Shared Function f_dttcat_catalogo_otros(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, p_str_eid As String) As DataTable
            Dim _dts_datos As New DataSet
            Dim _cmd_comando As Common.DbCommand
            Dim _db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion()) 'BASE DE DATOS
            If p_str_eid = "" Then
                _cmd_comando = _db.GetSqlStringCommand("sel_cat_catalogo_otros") 'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
            Else
                _cmd_comando = _db.GetSqlStringCommand("sel_cat_catalogo_otros_m") 'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
                _db.AddInParameter(_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            _cmd_comando.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then _db.AddInParameter(_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
            If Not p_str_orden = "" Then _db.AddInParameter(_cmd_comando, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then _db.AddInParameter(_cmd_comando, "@p_campos", DbType.String, p_str_campos)
            Try
                _dts_datos = _db.ExecuteDataSet(_cmd_comando)
                ' Only the first result set is returned, renamed with a dotted name. If the
                ' procedure returns no table, the indexing fails inside the Try and is rethrown
                ' with the function name.
                _dts_datos.Tables(0).TableName = "cat_catalogo.otro"
                Return _dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttcat_catalogo.otros : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same eid switch as the other shared queries, with no other parameters. The first result
        ''' set is returned under the name cat_catalogo_otro.
        ''' </summary>
        Public Shared Function f_dttListacat_catalogo_otros(p_str_eid As String) As DataTable
            Dim _dts_datos As New DataSet
            Dim _cmd_comando As Common.DbCommand
            Dim _db_BaseDatos As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion()) 'BASE DE DATOS
            If p_str_eid = "" Then
                _cmd_comando = _db_BaseDatos.GetSqlStringCommand("lis_cat_catalogo_otros")         'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
            Else
                _cmd_comando = _db_BaseDatos.GetSqlStringCommand("lis_cat_catalogo_otros_m")        'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
                _db_BaseDatos.AddInParameter(_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            _cmd_comando.CommandType = CommandType.StoredProcedure
            Try
                _dts_datos = _db_BaseDatos.ExecuteDataSet(_cmd_comando)
                _dts_datos.Tables(0).TableName = "cat_catalogo_otro"
                Return _dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListacat_catalogo.otros : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Uses m_db directly without rebuilding it, so it needs an instance whose m_db was set by
        ''' a constructor. Its only effect is running the query and rethrowing failures with a
        ''' prefix, since the row check has an empty body.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim _dts_datos As New DataSet
            Dim _cmd_comando As Common.DbCommand
            _cmd_comando = m_db.GetSqlStringCommand("reg_cat_catalogo_otro_aux")
            _cmd_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(_cmd_comando, "@p_id", DbType.Int32, Me.a_int_id)
            Try
                _dts_datos = m_db.ExecuteDataSet(_cmd_comando)
                If _dts_datos.Tables.Count = 1 Then
                    If _dts_datos.Tables(0).Rows.Count = 1 Then

                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Runs the aux procedure and returns the v_count column of the first row of the last
        ''' result set as a string. Any failure, including an empty result, returns the exception
        ''' text instead, so callers cannot tell a count from an error by type. Like
        ''' f_str_enlazarAuxiliares, it relies on m_db already being set.
        ''' </summary>
        Public Function f_strActualizar_cat_catalogo_otro_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_otro As String) As String
            Dim _dts_Datos As New DataSet
            Dim _str_error As String = ""
            Dim _cmd_Comando As Common.DbCommand
            _cmd_Comando = m_db.GetSqlStringCommand("ins_cat_catalogo_otro_aux")
            _cmd_Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_Comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_cmd_Comando, "@p_catalogo_otro", DbType.String, p_str_catalogo_otro)
            Try
                _dts_Datos = m_db.ExecuteDataSet(_cmd_Comando)
                ' Tables.Count - 1 targets the last result set, so any earlier sets the procedure
                ' returns are ignored.
                _str_error = _dts_Datos.Tables(_dts_Datos.Tables.Count - 1).Rows(0)("v_count")
                _dts_Datos.Dispose()
            Catch ex As Exception
                _str_error = ex.Message
            End Try
            Return _str_error
        End Function
        ''' <summary>
        ''' Calls the same procedure with the same parameters as
        ''' f_strActualizar_cat_catalogo_otro_aux and reads v_count the same way, with the same
        ''' reliance on m_db.
        ''' </summary>
        Public Function f_strInsertar_cat_catalogo_otro_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_otro As String) As String
            Dim _dts_Datos As New DataSet
            Dim _str_error As String = ""
            Dim _cmd_Comando As Common.DbCommand
            _cmd_Comando = m_db.GetSqlStringCommand("ins_cat_catalogo_otro_aux")
            _cmd_Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_Comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_cmd_Comando, "@p_catalogo_otro", DbType.String, p_str_catalogo_otro)
            Try
                _dts_Datos = m_db.ExecuteDataSet(_cmd_Comando)
                _str_error = _dts_Datos.Tables(_dts_Datos.Tables.Count - 1).Rows(0)("v_count")
                _dts_Datos.Dispose()
            Catch ex As Exception
                _str_error = ex.Message
            End Try
            Return _str_error
        End Function
    End Class

    ''' <summary>
    ''' Exposes the merged summary query without cat_catalogo_otro's base class or instance state.
    ''' Both functions match the shared ones in that class.
    ''' </summary>
    Public Class cat_catalogo_otros
        Public Shared Function f_dtt_resumenOtros(p_int_idcatalogo As Integer, p_str_eid As String) As DataTable
            Dim _dts_Datos As New DataSet
            Dim _cmd_comando As Common.DbCommand
            Dim _db_BaseDatos As Database

            Dim _cnx_conexion As New capadatos.conexion
            _db_BaseDatos = capadatos.conexion.CrearBaseDatos(_cnx_conexion.f_str_cadenaConexion()) 'BASE DE DATOS
            If p_str_eid = "" Then
                _cmd_comando = _db_BaseDatos.GetSqlStringCommand("a_sel_cat_resumenOtro")                        'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
            Else
                _cmd_comando = _db_BaseDatos.GetSqlStringCommand("a_sel_cat_resumenOtro_m")                        'COMMANDO LLAMA AL PROCEDIMIENTO ALMACENADO
                _db_BaseDatos.AddInParameter(_cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            _cmd_comando.CommandType = CommandType.StoredProcedure
            _db_BaseDatos.AddInParameter(_cmd_comando, "@p_id_catalogo", DbType.Int32, p_int_idcatalogo)
            Try
                _dts_Datos = _db_BaseDatos.ExecuteDataSet(_cmd_comando)
                Return f_dtt_combinarTablas(_dts_Datos)
            Catch ex As Exception
                Throw New Exception("f_dtt_resumenOtros : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Merges every result set into one new table, adding the columns that are missing from
        ''' each. Rows are appended, or combined when the sources define primary keys.
        ''' </summary>
        Private Shared Function f_dtt_combinarTablas(p_dts As DataSet) As DataTable
            Dim _dtt_datosGenerales As New DataTable
            For Each _dtt_Datos As DataTable In p_dts.Tables
                _dtt_datosGenerales.Merge(_dtt_Datos, True)
            Next
            Return _dtt_datosGenerales
        End Function
    End Class
End Namespace
