' Reads and writes rows of the gen_config table only through stored procedures: an instance is
' built with the id of the user making changes, optionally loads one row by id, then its public a_
' fields are edited and passed to insert, update or activate procedures. Loading copies each
' column into both a public a_ field and a private m_ shadow, and f_strActualizar sends only the
' fields whose a_ value now differs from its shadow. Shared functions each open their own Database
' from the connection string, for listings, database size, updating a value by configuration code
' and activating by id. Instance methods share m_db, created by the constructors. Listings and the
' shared functions f_str_actualizarValorConfig and f_str_tamanio throw wrapped exceptions, while
' instance writes and f_strActivarXID return the error text, with an empty string meaning success.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Web

Namespace capadatos.samm_datos

    ''' <summary>
    ''' Clase que controla lo datos de la tabla gen_config.
    ''' </summary>
    <Serializable()> _
    Public Class gen_config

        ''' <summary>
        ''' Public a_ fields hold the current, editable values; callers change these before calling
        ''' an insert, update or activate method.
        ''' </summary>
        Public a_int_id As [Integer] = 0
        Public a_bol_active As [Boolean] = True
        Public a_str_config As [String] = ""
        Public a_str_config_codigo As [String] = ""
        Public a_str_modulo As [String] = ""
        Public a_str_valor As [String] = ""
        Public a_str_descripcion As [String] = ""
        Public a_int_idObjeto As [Integer] = 0

        ''' <summary>
        ''' Private m_ shadows hold the values as last loaded by the id constructor; f_strActualizar
        ''' compares each a_ field with its shadow. After the user-only constructor they keep these
        ''' defaults, so an update sends any a_ field that differs from "", 0 or True.
        ''' </summary>
        Private m_int_id As [Integer] = 0
        Private m_bol_active As [Boolean] = True
        Private m_str_config As [String] = ""
        Private m_str_config_codigo As [String] = ""
        Private m_str_modulo As [String] = ""
        Private m_str_valor As [String] = ""
        Private m_str_descripcion As [String] = ""
        Private m_int_idObjeto As [Integer] = 0
        ''' <summary>
        ''' uid and eid have no a_ counterpart; they are filled only by the id constructor or by
        ''' f_strInsertar and are read back through the getters below.
        ''' </summary>
        Private m_str_uid As [String] = ""
        Private m_str_eid As [String] = ""
        ''' <summary>
        ''' Sent as the modifying user to every instance write, and also as the creating user on
        ''' insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' Left out of serialization, so after deserializing an instance m_db is Nothing; of the
        ''' instance methods only f_strInsertar recreates it before use.
        ''' </summary>
        <NonSerialized()> _
        Private m_db As Database

        ''' <summary>
        ''' Actauliza el valor de configuracion de acuerdo al identificador otorgado
        ''' </summary>
        ''' <param name="p_str_config">Codigo que identifica la configuracion</param>
        ''' <param name="p_str_valor">Valor que se encuentra ligado a la configuracion</param>
        ''' <param name="p_int_idUsuario">Id del usuario que realiza la actualizacion</param>
        ''' <param name="p_str_eid">Identificador del ente</param>
        ''' <returns>Cadena vacia en caso de exito u mensaje de error en caso de error</returns>
        Public Shared Function f_str_actualizarValorConfig(p_str_config As String, p_str_valor As String, p_int_idUsuario As Integer, p_str_eid As String) As String

            Dim ds_tablas As New DataSet
            Dim comm As DbCommand

            ' Each shared call builds its own Database from the connection string rather than
            ' using an instance's m_db.
            Dim db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
            ' The procedure name goes through GetSqlStringCommand, and setting CommandType to
            ' StoredProcedure further down makes it run as a procedure call; the same pattern is
            ' used throughout the class.
            comm = db.GetSqlStringCommand("_actualizarValorConfig")

            db.AddInParameter(comm, "@p_config", DbType.String, p_str_config)

            db.AddInParameter(comm, "@p_valor", DbType.String, p_str_valor)

            db.AddInParameter(comm, "@p_id_usuario_modifico", DbType.Int64, p_int_idUsuario)

            db.AddInParameter(comm, "@p_eid", DbType.String, p_str_eid)

            comm.CommandType = CommandType.StoredProcedure

            Try

                ' The affected row count is ignored, so a configuration code that matches no row
                ' still yields an empty string.
                db.ExecuteNonQuery(comm)
                Return String.Empty

            Catch ex As Exception
                ' Failures are thrown with the method name as prefix, so the returned string is
                ' empty whenever the method returns at all.
                Throw New Exception("f_str_actualizarValorConfig : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Tamaño de la db
        ''' </summary>
        ''' <returns>Tabla con el tamaño de la db</returns>
        Public Shared Function f_str_tamanio() As DataTable

            Dim ds_tablas As New DataSet
            Dim comm As DbCommand

            Dim db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
            comm = db.GetSqlStringCommand("sp_tamanioDB")
            comm.CommandType = CommandType.StoredProcedure

            Try

                ' Only the first result table is returned, renamed to the procedure name; any
                ' further tables are dropped.
                ds_tablas = db.ExecuteDataSet(comm)
                ds_tablas.Tables(0).TableName = "sp_tamanioDB"
                Return ds_tablas.Tables(0)

            Catch ex As Exception
                Throw New Exception("f_str_tamanio : " + ex.Message)

            End Try

        End Function

        ''' <summary>
        ''' Returns "" until the row has been loaded by id or inserted.
        ''' </summary>
        Public Function f_str_getUid() As [String]
            Return Me.m_str_uid
        End Function

        Public Function f_str_getEid() As [String]
            Return Me.m_str_eid
        End Function

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return Me.m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Constructor de la clase
        ''' </summary>
        ''' <param name="p_int_idUsuarioModifico">Usuario q modifica registro</param>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            ' No row is loaded here, so every a_ field and m_ shadow keeps its default value.
            Me.m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Constructor de la clase
        ''' </summary>
        ''' <param name="p_id">Id de la entidad</param>
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
            ' Loads the row with p_id; if the reader returns no row, all fields simply keep their
            ' defaults and no error is raised.
            Me.m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
            Dim sdr As SqlClient.SqlDataReader = Nothing
            Dim comm As DbCommand = Me.m_db.GetSqlStringCommand("reg_gen_config")
            comm.CommandType = CommandType.StoredProcedure
            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico

            Me.m_db.AddInParameter(comm, "@p_id", DbType.Int32, p_id)

            Try

                sdr = Me.m_db.ExecuteReader(comm)
                If sdr.Read() Then

                    ' Each column is checked for DBNull by type name; a NULL column leaves both
                    ' the a_ field and its shadow at the default, e.g. a NULL valor gives "" in
                    ' both, so an update will not send @p_valor unless the caller changes it.
                    If sdr("id").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id = CType(sdr("id"), [Integer])
                        ' Setting the shadow equal to the a_ field means a freshly loaded object
                        ' has no pending changes for f_strActualizar.
                        Me.m_int_id = Me.a_int_id
                    End If

                    If sdr("uid").GetType().ToString() <> "System.DBNull" Then
                        Me.m_str_uid = CType(sdr("uid"), [String])
                    End If

                    If sdr("eid").GetType().ToString() <> "System.DBNull" Then
                        Me.m_str_eid = CType(sdr("eid"), [String])
                    End If

                    If sdr("active").GetType().ToString() <> "System.DBNull" Then
                        Me.a_bol_active = CType(sdr("active"), [Boolean])
                        Me.m_bol_active = Me.a_bol_active
                    End If

                    If sdr("config").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_config = CType(sdr("config"), [String])
                        Me.m_str_config = Me.a_str_config
                    End If

                    If sdr("config_codigo").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_config_codigo = CType(sdr("config_codigo"), [String])
                        Me.m_str_config_codigo = Me.a_str_config_codigo
                    End If

                    If sdr("modulo").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_modulo = CType(sdr("modulo"), [String])
                        Me.m_str_modulo = Me.a_str_modulo
                    End If

                    If sdr("valor").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_valor = CType(sdr("valor"), [String])
                        Me.m_str_valor = Me.a_str_valor
                    End If

                    If sdr("descripcion").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_descripcion = CType(sdr("descripcion"), [String])
                        Me.m_str_descripcion = Me.a_str_descripcion
                    End If

                    If sdr("idObjeto").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_idObjeto = CType(sdr("idObjeto"), [Integer])
                        Me.m_int_idObjeto = Me.a_int_idObjeto
                    End If

                End If

            Catch ex As Exception
                ' The reader is closed here before rethrowing; the Finally block below repeats the
                ' close, but the IsClosed check skips it when already closed.
                If (Not sdr Is Nothing) Then
                    If (Not sdr.IsClosed) Then
                        sdr.Close()
                    End If
                End If
                ' The rethrown message is prefixed with the runtime class name.
                Throw New Exception([GetType]().Name + "- New   : " + ex.Message)
            Finally
                If (Not sdr Is Nothing) Then
                    If (Not sdr.IsClosed) Then
                        sdr.Close()
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Actualiza un registro gen_config
        ''' </summary>
        ''' <returns>Cadena vacía si se actualiza el registro</returns>
        Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
            ' The affected row count is captured but not inspected, so an id matching no row still
            ' returns "".
            Dim v_int_row_affected As Integer
            Dim v_str_resultado As String = ""
            Dim comm As DbCommand = Me.m_db.GetSqlStringCommand("upd_gen_config")

            comm.CommandType = CommandType.StoredProcedure

            ' The id is always sent because it selects the row; every other column is sent only
            ' when changed.
            Me.m_db.AddInParameter(comm, "@p_id", DbType.Int32, Me.a_int_id)

            ' Change detection by comparison: for example, after loading valor "10" and setting
            ' a_str_valor to "20" with nothing else changed, the command carries only @p_id,
            ' @p_valor and the user id. The shadows are not refreshed after success, so a second
            ' call resends the same fields.
            If Not a_bol_active = m_bol_active Then
                Me.m_db.AddInParameter(comm, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            If Not a_str_config = m_str_config Then
                Me.m_db.AddInParameter(comm, "@p_config", DbType.String, Me.a_str_config)
            End If
            If Not a_str_config_codigo = m_str_config_codigo Then
                Me.m_db.AddInParameter(comm, "@p_config_codigo", DbType.String, Me.a_str_config_codigo)
            End If
            If Not a_str_modulo = m_str_modulo Then
                Me.m_db.AddInParameter(comm, "@p_modulo", DbType.String, Me.a_str_modulo)
            End If
            If Not a_str_valor = m_str_valor Then
                Me.m_db.AddInParameter(comm, "@p_valor", DbType.String, Me.a_str_valor)
            End If
            If Not a_str_descripcion = m_str_descripcion Then
                Me.m_db.AddInParameter(comm, "@p_descripcion", DbType.String, Me.a_str_descripcion)
            End If
            If Not a_int_idObjeto = m_int_idObjeto Then
                Me.m_db.AddInParameter(comm, "@p_idObjeto", DbType.Int32, Me.a_int_idObjeto)
            End If
            Me.m_db.AddInParameter(comm, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try

                ' With a transaction the command runs on that transaction's connection; without
                ' one it runs on its own connection.
                If Not p_trn Is Nothing Then
                    v_int_row_affected = Me.m_db.ExecuteNonQuery(comm, p_trn)
                Else
                    v_int_row_affected = Me.m_db.ExecuteNonQuery(comm)
                End If

            Catch ex As Exception
                ' Errors are returned as text instead of thrown, so callers must test the result
                ' for a non-empty string.
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function


        ''' <summary>
        ''' Ingresa un registro de gen_config
        ''' </summary>
        ''' <returns>Cadena vacía si se inserta correctamente el registro</returns>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
            ' Recreating m_db here lets insertion work on an instance whose m_db was lost through
            ' serialization.
            If Me.m_db Is Nothing Then
                Me.m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
            End If
            Dim sdr As SqlClient.SqlDataReader = Nothing
            Dim comm As DbCommand = Me.m_db.GetSqlStringCommand("ins_gen_config")
            Dim v_str_resultado As String = ""

            ' uid and eid are stored on the object before execution, so they remain set even if
            ' the insert fails.
            Me.m_str_eid = p_str_eid
            Me.m_str_uid = p_str_uid

            comm.CommandType = System.Data.CommandType.StoredProcedure
            Me.m_db.AddInParameter(comm, "@p_uid", DbType.String, Me.m_str_uid)
            Me.m_db.AddInParameter(comm, "@p_eid", DbType.String, Me.m_str_eid)

            Me.m_db.AddInParameter(comm, "@p_config", DbType.String, Me.a_str_config)

            Me.m_db.AddInParameter(comm, "@p_config_codigo", DbType.String, Me.a_str_config_codigo)

            Me.m_db.AddInParameter(comm, "@p_modulo", DbType.String, Me.a_str_modulo)

            Me.m_db.AddInParameter(comm, "@p_valor", DbType.String, Me.a_str_valor)

            Me.m_db.AddInParameter(comm, "@p_descripcion", DbType.String, Me.a_str_descripcion)

            Me.m_db.AddInParameter(comm, "@p_idObjeto", DbType.Int32, Me.a_int_idObjeto)

            ' The same user id is recorded as both creator and modifier of the new row.
            Me.m_db.AddInParameter(comm, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
            Me.m_db.AddInParameter(comm, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    ' A reader is used rather than ExecuteNonQuery because the procedure is
                    ' expected to return the new row's id as a result row.
                    sdr = Me.m_db.ExecuteReader(comm, p_trn)
                Else
                    sdr = Me.m_db.ExecuteReader(comm)
                End If

                If sdr.Read() Then
                    ' The new id goes into a_int_id, which later updates and activations use as
                    ' @p_id; the m_ shadows are left untouched, so a later f_strActualizar
                    ' compares against defaults and resends any field differing from them.
                    Me.a_int_id = CType(sdr("id"), [Integer])

                Else
                    ' An empty result set is reported as a failure message even though the
                    ' procedure did execute.
                    v_str_resultado = "No se insertó el registro"
                End If

            Catch ex As Exception
                v_str_resultado = ex.Message
            Finally
                If (Not sdr Is Nothing) Then
                    If (Not sdr.IsClosed) Then
                        sdr.Close()
                    End If
                End If
            End Try

            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Activa o desactiva un registro gen_config
        ''' </summary>
        ''' <returns>Cadena vacía si se actualiza el registro</returns>
        Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String

            Dim v_int_row_affected As Integer
            Dim v_str_resultado As String = ""
            ' Unlike f_strActualizar, this always sends a_bol_active without comparing it to the
            ' shadow, and leaves m_bol_active unchanged afterwards.
            Dim comm As DbCommand = Me.m_db.GetSqlStringCommand("act_gen_config")

            comm.CommandType = CommandType.StoredProcedure

            Me.m_db.AddInParameter(comm, "@p_id", DbType.Int32, Me.a_int_id)
            Me.m_db.AddInParameter(comm, "@p_active", DbType.Boolean, Me.a_bol_active)
            Me.m_db.AddInParameter(comm, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try

                If Not p_trn Is Nothing Then
                    v_int_row_affected = Me.m_db.ExecuteNonQuery(comm, p_trn)
                Else
                    v_int_row_affected = Me.m_db.ExecuteNonQuery(comm)
                End If

            Catch ex As Exception
                ' The returned error text carries the class name and method name as prefix.
                v_str_resultado = [GetType]().Name + " - f_strActivar : " + ex.Message
            End Try

            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Shared form of f_strActivar that takes the id and the flag as strings and opens its own
        ''' Database.
        ''' </summary>
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String

            Dim v_int_row_affected As Integer
            Dim v_str_resultado As String = ""
            Dim mdb As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
            Dim comm As DbCommand = mdb.GetSqlStringCommand("act_gen_config")

            comm.CommandType = CommandType.StoredProcedure

            ' CInt runs before the Try block, so a non-numeric id throws to the caller instead of
            ' being returned as a message.
            mdb.AddInParameter(comm, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive; "1", "", "false" or any other text all
            ' send True.
            mdb.AddInParameter(comm, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            mdb.AddInParameter(comm, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try

                ' p_trn has no default here, but Nothing is accepted and runs the command on its
                ' own connection.
                If Not p_trn Is Nothing Then
                    v_int_row_affected = mdb.ExecuteNonQuery(comm, p_trn)
                Else
                    v_int_row_affected = mdb.ExecuteNonQuery(comm)
                End If

            Catch ex As Exception
                v_str_resultado = " - f_strActivarXID : " + ex.Message
            End Try

            Return v_str_resultado
        End Function

        ''' <summary>
        ''' Devuelve una tabla con la lista de gen_config
        ''' </summary>
        ''' <param name="p_str_filtro">Condición de selección de datos</param>
        ''' <param name="p_str_orden">Orden en el que se mostrarán los datos</param>
        ''' <param name="p_str_campos">Columnas que se mostrarán en el Select</param>
        ''' <param name="p_str_eid">Identificador del ente.</param>
        ''' <returns>Tabla con la lista de gen_config</returns>
        Public Shared Function f_dttgen_configes(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
            Dim ds_tablas As New DataSet
            Dim comm As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            ' An empty eid selects the unscoped listing procedure; otherwise the _m variant runs
            ' with @p_eid. VB's = treats Nothing as equal to "", so a Nothing eid also takes the
            ' unscoped path.
            If p_str_eid = "" Then
                comm = db.GetSqlStringCommand("sel_gen_configes")
            Else
                comm = db.GetSqlStringCommand("sel_gen_configes_m")
                db.AddInParameter(comm, "@p_eid", DbType.String, p_str_eid)
            End If

            comm.CommandType = CommandType.StoredProcedure

            ' Filter, order and column-list parameters are added only when non-empty; their text
            ' is passed unchanged to the procedure as strings.
            If Not p_str_filtro = "" Then
                db.AddInParameter(comm, "@p_filtro", DbType.String, p_str_filtro)
            End If

            If p_str_orden <> "" Then
                db.AddInParameter(comm, "@p_orden", DbType.String, p_str_orden)
            End If

            If p_str_campos <> "" Then
                db.AddInParameter(comm, "@p_campos", DbType.String, p_str_campos)
            End If

            Try
                ds_tablas = db.ExecuteDataSet(comm)
                ' The first result table is renamed gen_config before being returned; any further
                ' tables are ignored.
                ds_tablas.Tables(0).TableName = "gen_config"
                Return ds_tablas.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttgen_configes : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Devuelve una lista de gen_config
        ''' </summary>
        ''' <param name="p_str_eid">Identificador del ente</param>
        ''' <returns>Tabla con la lista de gen_config</returns>
        Public Shared Function f_dttListagen_configes(p_str_eid As String) As DataTable
            Dim ds_tablas As New DataSet
            Dim comm As DbCommand
            Dim db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
            ' Same eid rule as f_dttgen_configes: empty or Nothing uses the unscoped procedure,
            ' anything else the _m variant.
            If p_str_eid = "" Then
                comm = db.GetSqlStringCommand("lis_gen_configes")
            Else
                comm = db.GetSqlStringCommand("lis_gen_configes_m")
                db.AddInParameter(comm, "@p_eid", DbType.String, p_str_eid)
            End If


            comm.CommandType = CommandType.StoredProcedure

            Try
                ds_tablas = db.ExecuteDataSet(comm)
                ds_tablas.Tables(0).TableName = "gen_config"
                Return ds_tablas.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListagen_configes : " + ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' Runs reg_gen_config_aux for the current a_int_id; a failure is rethrown with the class
        ''' name and method name as prefix.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()

            Dim ds_data As New DataSet
            Dim comm As DbCommand = Me.m_db.GetSqlStringCommand("reg_gen_config_aux")

            comm.CommandType = CommandType.StoredProcedure

            Me.m_db.AddInParameter(comm, "@p_id", DbType.Int32, a_int_id)

            Try
                ds_data = Me.m_db.ExecuteDataSet(comm)
                If ds_data.Tables.Count = 1 Then
                    If ds_data.Tables(0).Rows.Count = 1 Then

                    End If
                End If
            Catch ex As Exception
                Throw New Exception([GetType]().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try

        End Sub


        ''' <summary>
        ''' Calls ins_gen_config_aux with the given uid, config and code, and returns the v_count
        ''' value from the first row of the last result table, e.g. with two tables returned it
        ''' reads row 0 of the second.
        ''' </summary>
        Public Function f_strActualizar_gen_config_aux(p_str_uid As String, p_str_config As String, p_str_config_codigo As String) As String

            Dim lds_data As New DataSet
            Dim lstr_salida As String = ""
            Dim comm As DbCommand = Me.m_db.GetSqlStringCommand("ins_gen_config_aux")

            comm.CommandType = CommandType.StoredProcedure

            Me.m_db.AddInParameter(comm, "@p_uid", DbType.String, p_str_uid)

            Me.m_db.AddInParameter(comm, "@p_config", DbType.String, p_str_config)

            Me.m_db.AddInParameter(comm, "@p_config_codigo", DbType.String, p_str_config_codigo)

            Try

                lds_data = Me.m_db.ExecuteDataSet(comm)

                ' The Object value is converted to String implicitly; if that table has no rows or
                ' v_count is DBNull the access or conversion throws, and the catch returns the
                ' exception text, so callers cannot tell a count from an error by emptiness alone.
                lstr_salida = lds_data.Tables(lds_data.Tables.Count - 1).Rows(0).Item("v_count")

                ' The DataSet is disposed only on the success path.
                lds_data.Dispose()

            Catch ex As Exception

                lstr_salida = ex.Message

            End Try

            Return lstr_salida

        End Function


        ''' <summary>
        ''' Runs the same procedure with the same parameters and result handling as
        ''' f_strActualizar_gen_config_aux, returning v_count from row 0 of the last table or the
        ''' exception text.
        ''' </summary>
        Public Function f_strInsertar_gen_config_aux(p_str_uid As String, p_str_config As String, p_str_config_codigo As String) As String

            Dim lds_data As New DataSet
            Dim lstr_salida As String = ""
            Dim comm As DbCommand = Me.m_db.GetSqlStringCommand("ins_gen_config_aux")

            comm.CommandType = CommandType.StoredProcedure

            Me.m_db.AddInParameter(comm, "@p_uid", DbType.String, p_str_uid)

            Me.m_db.AddInParameter(comm, "@p_config", DbType.String, p_str_config)

            Me.m_db.AddInParameter(comm, "@p_config_codigo", DbType.String, p_str_config_codigo)

            Try

                lds_data = Me.m_db.ExecuteDataSet(comm)

                lstr_salida = lds_data.Tables(lds_data.Tables.Count - 1).Rows(0).Item("v_count")

                lds_data.Dispose()

            Catch ex As Exception

                lstr_salida = ex.Message

            End Try

            Return lstr_salida

        End Function


    End Class

End Namespace
