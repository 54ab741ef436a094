' Reads and writes one naturalezaTercero record through stored procedures, using the Enterprise
' Library Database object made by conexion. The constructor that takes an id fills both the a_ and
' m_ fields from reg_ter_naturalezaTercero. The instance methods then insert, update or switch the
' active flag through the same m_db, and they refresh the m_ values after a successful call so the
' next update sends only what changed. Shared functions open their own Database for listings and
' for activation by id, and f_dtt_terceros lists the terceros linked to the current a_int_id.
' Write methods return an error message as a string instead of throwing, while the loading
' constructor and the query methods throw a wrapped exception.
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Public a_ fields hold the editable values. Private m_ fields hold the values as last read
    ''' from or saved to the database, which f_strActualizar uses to detect changes.
    ''' </summary>
    <Serializable()> _
    Public Class ter_naturalezaTercero
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_naturalezaTercero As String = ""
        Public a_str_naturalezaTercero_codigo As String = ""


        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_naturalezaTercero As String = ""
        Private m_str_naturalezaTercero_codigo As String = ""

        ''' <summary>
        ''' uid and eid come from the loaded row or from the f_strInsertar arguments and are read
        ''' back only through f_str_getUid and f_str_getEid.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Set only by the constructors and sent as the creating or modifying user on every insert,
        ''' update and activation.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0


        ''' <summary>
        ''' This is excluded from serialization, so it is Nothing after deserializing. f_strInsertar,
        ''' f_strActualizar, f_strActivar and f_dtt_terceros recreate it when it is Nothing.
        ''' </summary>
        <NonSerialized()> _
        Dim m_db As Database
        '-------------------------------------------------------------------------------------------------------

        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function
        '-------------------------------------------------------------------------------------------------------

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function
        '-------------------------------------------------------------------------------------------------------

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        '-------------------------------------------------------------------------------------------------------
        Sub New(ByVal p_int_idUsuarioModifico As Integer)
            'constructor para nuevo registro
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            'objeto tabla que maneja la conexion a la base de datos
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            'asigna el id del usuario que modifica

        End Sub

        ''' <summary>
        ''' Loads an existing record; p_id is the key passed to reg_ter_naturalezaTercero.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

            'constructor para editar
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            'objeto tabla que maneja la conexion a la base de datos

            Dim dtr_lector As SqlDataReader = Nothing
            ' GetSqlStringCommand receives only a procedure name here; setting CommandType to
            ' StoredProcedure on the next line makes it run as a procedure call.
            Dim dbm_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_ter_naturalezaTercero")
            dbm_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            'asigna el id del usuario que modifica

            m_db.AddInParameter(dbm_comando, "@p_id", DbType.Int32, p_id)

            Try
                ' If the procedure returns no row, Read is False and every field keeps its default
                ' (id 0, active True, empty strings), so an unknown id produces an object that
                ' looks new, with no error.
                dtr_lector = m_db.ExecuteReader(dbm_comando)

                If dtr_lector.Read Then

                    ' Each column is tested for DBNull through its runtime type name, and a null
                    ' column leaves both the a_ and m_ fields at their defaults. The a_ value is
                    ' copied into its m_ twin so f_strActualizar starts with no pending changes.
                    If dtr_lector.Item("id").GetType.ToString <> "System.DBNull" Then
                        a_int_id = dtr_lector.Item("id")
                        m_int_id = a_int_id
                    End If
                    If dtr_lector.Item("uid").GetType.ToString <> "System.DBNull" Then
                        m_str_uid = dtr_lector.Item("uid")
                    End If
                    If dtr_lector.Item("eid").GetType.ToString <> "System.DBNull" Then
                        m_str_eid = dtr_lector.Item("eid")
                    End If
                    If dtr_lector.Item("active").GetType.ToString <> "System.DBNull" Then
                        a_bol_active = dtr_lector.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If dtr_lector.Item("naturalezaTercero").GetType.ToString <> "System.DBNull" Then
                        a_str_naturalezaTercero = dtr_lector.Item("naturalezaTercero")
                        m_str_naturalezaTercero = a_str_naturalezaTercero
                    End If
                    If dtr_lector.Item("naturalezaTercero_codigo").GetType.ToString <> "System.DBNull" Then
                        a_str_naturalezaTercero_codigo = dtr_lector.Item("naturalezaTercero_codigo")
                        m_str_naturalezaTercero_codigo = a_str_naturalezaTercero_codigo
                    End If
                End If

            Catch ex As Exception
                ' The reader is closed here before rethrowing, and the IsClosed check in Finally
                ' keeps it from being closed twice.
                If Not dtr_lector Is Nothing Then
                    If Not dtr_lector.IsClosed Then
                        dtr_lector.Close()
                    End If
                End If

                ' Only the message is carried over, prefixed with the class name, for example
                ' "ter_naturalezaTercero- New   : " followed by the database error text.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                If Not dtr_lector Is Nothing Then
                    If Not dtr_lector.IsClosed Then
                        dtr_lector.Close()
                    End If
                End If
            End Try

        End Sub
        '-------------------------------------------------------------------------------------------------------

        Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
            ' The row count from ExecuteNonQuery is not checked: the function returns an empty
            ' string whenever no exception occurs, even if no row matched a_int_id, and returns
            ' the exception message otherwise.
            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbm_comando As Common.DbCommand = m_db.GetSqlStringCommand("upd_ter_naturalezaTercero")
            dbm_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbm_comando, "@p_id", DbType.Int32, a_int_id)

            ' Only fields that differ from their loaded values are sent. For example, changing
            ' only a_str_naturalezaTercero_codigo sends @p_id, @p_naturalezaTercero_codigo and
            ' @p_id_usuario_Modifico. The m_ values are refreshed after a successful call.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(dbm_comando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_naturalezaTercero <> m_str_naturalezaTercero Then
                m_db.AddInParameter(dbm_comando, "@p_naturalezaTercero", DbType.String, a_str_naturalezaTercero)
            End If
            If a_str_naturalezaTercero_codigo <> m_str_naturalezaTercero_codigo Then
                m_db.AddInParameter(dbm_comando, "@p_naturalezaTercero_codigo", DbType.String, a_str_naturalezaTercero_codigo)
            End If

            ' The modifying user is always added, so a call with no edits still runs the procedure
            ' with only @p_id and this parameter.
            m_db.AddInParameter(dbm_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' With a transaction the command runs inside it on the caller's connection.
                ' Otherwise Enterprise Library opens and closes its own connection.
                If Not p_trn Is Nothing Then
                    v_int_resultado = m_db.ExecuteNonQuery(dbm_comando, p_trn)
                Else
                    v_int_resultado = m_db.ExecuteNonQuery(dbm_comando)
                End If
                ' The baselines are refreshed only after the procedure returns without an
                ' exception. After a failure they keep their old values, so a retry sends the same
                ' changed fields.
                m_bol_active = a_bol_active
                m_str_naturalezaTercero = a_str_naturalezaTercero
                m_str_naturalezaTercero_codigo = a_str_naturalezaTercero_codigo
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '-------------------------------------------------------------------------------------------------------------
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String,
                                       Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String

            'retorna string vacio si inserta
            'retorna mensaje de error si no logra insertar

            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dtr_lector As SqlDataReader = Nothing
            Dim dbm_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_ter_naturalezaTercero")
            Dim v_str_resultado As String = ""
            ' uid and eid are stored before the procedure runs, so they stay on the object even
            ' when the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            dbm_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbm_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbm_comando, "@p_eid", DbType.String, m_str_eid)

            m_db.AddInParameter(dbm_comando, "@p_naturalezaTercero", DbType.String, a_str_naturalezaTercero)
            m_db.AddInParameter(dbm_comando, "@p_naturalezaTercero_codigo", DbType.String, a_str_naturalezaTercero_codigo)



            ' The same user id is recorded as both creator and modifier of the new row.
            m_db.AddInParameter(dbm_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    ' A reader is used instead of ExecuteNonQuery because the procedure returns
                    ' the new row, whose id is needed.
                    dtr_lector = m_db.ExecuteReader(dbm_comando, p_trn)
                Else
                    dtr_lector = m_db.ExecuteReader(dbm_comando)
                End If

                ' a_int_id is set from the returned row, and the m_ name and code take the
                ' inserted values, so a later f_strActualizar compares against them.
                If dtr_lector.Read Then
                    ' The active flag is not sent on insert and m_bol_active is left as it was. If
                    ' a_bol_active differs from it, a later f_strActualizar sends @p_active.
                    Me.a_int_id = dtr_lector.Item("id")
                    m_str_naturalezaTercero = a_str_naturalezaTercero
                    m_str_naturalezaTercero_codigo = a_str_naturalezaTercero_codigo
                Else
                    ' An insert that runs without error but returns no row is still reported as a
                    ' failure, with this message.
                    v_str_resultado = "No se insertó el registro"
                End If

            Catch ex As Exception
                v_str_resultado = ex.Message
            Finally
                If Not dtr_lector Is Nothing Then
                    If Not dtr_lector.IsClosed Then
                        dtr_lector.Close()
                    End If
                End If
            End Try
            ' Empty string on success; otherwise the "no row" message or the exception text.
            Return v_str_resultado

        End Function
        '-------------------------------------------------------------------------------------------------------
        Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String

            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""

            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbm_comando As Common.DbCommand = m_db.GetSqlStringCommand("act_ter_naturalezaTercero")
            dbm_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbm_comando, "@p_id", DbType.Int32, a_int_id)
            ' The current a_bol_active is always sent, unlike in f_strActualizar, so this call
            ' sets either state whether or not the flag changed.
            m_db.AddInParameter(dbm_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(dbm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    v_int_resultado = m_db.ExecuteNonQuery(dbm_comando, p_trn)
                Else
                    v_int_resultado = m_db.ExecuteNonQuery(dbm_comando)
                End If
                ' Only the active baseline is refreshed. Pending name or code edits in the a_
                ' fields still differ from their m_ values, so a later f_strActualizar still sends
                ' them.
                m_bol_active = a_bol_active

            Catch ex As Exception
                ' The error is prefixed with the class and method name, whereas f_strActualizar
                ' and f_strInsertar return the bare exception message.
                v_str_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try

            Return v_str_resultado
        End Function
        '-------------------------------------------------------------------------------------------------------
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String,
                                               ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
            ' Shared version of f_strActivar for callers that have only an id and a flag as
            ' strings. It builds its own Database, and p_trn may be Nothing to run without a
            ' transaction.
            Dim v_int_resultado As Integer
            Dim v_str_resultado As String = ""
            Dim dbm_Database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            Dim dbm_comando As Common.DbCommand = dbm_Database.GetSqlStringCommand("act_ter_naturalezaTercero")
            dbm_comando.CommandType = CommandType.StoredProcedure
            ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of
            ' coming back as a returned message.
            dbm_Database.AddInParameter(dbm_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive. Any other value, including "", "false" or
            ' "1", sends True.
            dbm_Database.AddInParameter(dbm_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            dbm_Database.AddInParameter(dbm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    v_int_resultado = dbm_Database.ExecuteNonQuery(dbm_comando, p_trn)
                Else
                    v_int_resultado = dbm_Database.ExecuteNonQuery(dbm_comando)
                End If


            Catch ex As Exception
                v_str_resultado = " - f_strActivarXID : " + ex.Message
            End Try

            Return v_str_resultado
        End Function

        '-------------------------------------------------------------------------------------------------------

        Public Shared Function f_dttter_naturalezaTerceros(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim dbm_comando As Common.DbCommand
            Dim dbm_Database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' An empty eid selects the unscoped procedure. Any other value selects the "_m"
            ' variant and passes the eid as @p_eid.
            If p_str_eid = "" Then
                dbm_comando = dbm_Database.GetSqlStringCommand("sel_ter_naturalezaTerceros")
            Else
                dbm_comando = dbm_Database.GetSqlStringCommand("sel_ter_naturalezaTerceros_m")
                dbm_Database.AddInParameter(dbm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            dbm_comando.CommandType = CommandType.StoredProcedure
            ' Filter, order and field-list strings are added only when non-empty, so otherwise the
            ' procedure's own parameter defaults apply. The text is passed through unchanged for
            ' the procedure to interpret.
            If p_str_filtro <> "" Then
                dbm_Database.AddInParameter(dbm_comando, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                dbm_Database.AddInParameter(dbm_comando, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                dbm_Database.AddInParameter(dbm_comando, "@p_campos", DbType.String, p_str_campos)
            End If

            Try

                dts_datos = dbm_Database.ExecuteDataSet(dbm_comando)
                ' The first result table is renamed so callers always receive a table named
                ' ter_naturalezaTercero, whatever name the DataSet gave it. Any further result
                ' sets are dropped.
                dts_datos.Tables(0).TableName = "ter_naturalezaTercero"

                Return dts_datos.Tables(0)
            Catch ex As Exception
                ' Errors are rethrown with the function name prefixed to the original message.
                Throw New Exception("f_dttter_naturalezaTerceros : " + ex.Message)
            End Try

        End Function

        '-------------------------------------------------------------------------------------------------------
        Public Shared Function f_dttListater_naturalezaTerceros(ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim dbm_comando As Common.DbCommand
            Dim dbm_Database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' Same eid rule as f_dttter_naturalezaTerceros: empty uses lis_ter_naturalezaTerceros,
            ' and any other value uses the "_m" procedure with @p_eid.
            If p_str_eid = "" Then
                dbm_comando = dbm_Database.GetSqlStringCommand("lis_ter_naturalezaTerceros")
            Else
                dbm_comando = dbm_Database.GetSqlStringCommand("lis_ter_naturalezaTerceros_m")
                dbm_Database.AddInParameter(dbm_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbm_comando.CommandType = CommandType.StoredProcedure
            Try
                dts_datos = dbm_Database.ExecuteDataSet(dbm_comando)
                dts_datos.Tables(0).TableName = "ter_naturalezaTercero"
                ' Only the first result table is returned, renamed the same way as in the filtered
                ' query.
                Return dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListater_naturalezaTerceros : " + ex.Message)
            End Try
        End Function

        Public Sub f_str_enlazarAuxiliares()
            Dim dst_datos As New DataSet
            Dim dbm_comando As Common.DbCommand
            ' m_db is used without the Nothing check the write methods perform, so this call needs
            ' an instance made by a constructor, not one just deserialized. It queries by the
            ' current a_int_id.
            dbm_comando = m_db.GetSqlStringCommand("reg_ter_naturalezaTercero_aux")
            dbm_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbm_comando, "@p_id", DbType.Int32, Me.a_int_id)

            Try
                dst_datos = m_db.ExecuteDataSet(dbm_comando)
                If dst_datos.Tables.Count = 1 Then
                    If dst_datos.Tables(0).Rows.Count = 1 Then

                    End If
                End If
            Catch ex As Exception
                ' Any failure is rethrown with the class and method name in front of the message.
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try

        End Sub

        '-------------------------------------------------------------------------------------------------------
        Public Function f_dtt_terceros(ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim dbm_comando As Common.DbCommand
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' Empty eid selects the unscoped procedure; otherwise the "_m" variant receives
            ' @p_eid.
            If p_str_eid = "" Then
                dbm_comando = m_db.GetSqlStringCommand("sel_ter_tercerosXnaturalezaTercero")
            Else
                dbm_comando = m_db.GetSqlStringCommand("sel_ter_tercerosXnaturalezaTercero_m")
                m_db.AddInParameter(dbm_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            dbm_comando.CommandType = CommandType.StoredProcedure
            ' The terceros are filtered by the current a_int_id, so the record should be loaded or
            ' inserted first. On a fresh object the query runs with id 0.
            m_db.AddInParameter(dbm_comando, "@p_id_naturalezaTercero", DbType.Int32, Me.a_int_id)
            Try

                dts_datos = m_db.ExecuteDataSet(dbm_comando)
                dts_datos.Tables(0).TableName = "ter_naturalezaTercero"

                Return dts_datos.Tables(0)
            Catch ex As Exception
                ' The label in this message is "f_dtttercero", which differs from the method name.
                Throw New Exception(Me.GetType().Name + " - f_dtttercero : " + ex.Message)
            End Try
        End Function
        '-------------------------------------------------------------------------------------------------------------

        '-------------------------------------------------------------------------------------------------------------
        Public Function f_strActualizar_ter_naturalezaTercero_aux(ByVal p_str_uid As String, ByVal p_str_naturalezaTercero As String, ByVal p_str_naturalezaTercero_codigo As String) As String

            'retorna string vacio si actualiza o inserta
            'retorna mensaje de error si no logra actualizar o insertar

            Dim dst_datos As New DataSet
            Dim v_str_resultado As String = ""
            Dim dbm_comando As Common.DbCommand
            ' Runs ins_ter_naturalezaTercero_aux, the same procedure used by
            ' f_strInsertar_ter_naturalezaTercero_aux, and relies on m_db already being set.
            dbm_comando = m_db.GetSqlStringCommand("ins_ter_naturalezaTercero_aux")
            dbm_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbm_comando, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(dbm_comando, "@p_naturalezaTercero", DbType.String, p_str_naturalezaTercero)
            m_db.AddInParameter(dbm_comando, "@p_naturalezaTercero_codigo", DbType.String, p_str_naturalezaTercero_codigo)
            Try
                dst_datos = m_db.ExecuteDataSet(dbm_comando)
                ' On success the return value is the "v_count" column from the first row of the
                ' last result table, converted to text. For example, with three tables it reads
                ' Tables(2).Rows(0). A result with no tables or no rows throws, and that message
                ' is returned instead.
                v_str_resultado = dst_datos.Tables(dst_datos.Tables.Count - 1).Rows(0).Item("v_count")
                dst_datos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '-------------------------------------------------------------------------------------------------------------
        Public Function f_strInsertar_ter_naturalezaTercero_aux(ByVal p_str_uid As String, ByVal p_str_naturalezaTercero As String, ByVal p_str_naturalezaTercero_codigo As String) As String

            'retorna string vacio si actualiza o inserta
            'retorna mensaje de error si no logra actualizar o insertar

            Dim dst_datos As New DataSet
            Dim v_str_resultado As String = ""
            Dim dbm_comando As Common.DbCommand
            ' Same procedure and parameters as f_strActualizar_ter_naturalezaTercero_aux, with
            ' m_db expected to be set by a constructor.
            dbm_comando = m_db.GetSqlStringCommand("ins_ter_naturalezaTercero_aux")
            dbm_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbm_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbm_comando, "@p_naturalezaTercero", DbType.String, p_str_naturalezaTercero)
            m_db.AddInParameter(dbm_comando, "@p_naturalezaTercero_codigo", DbType.String, p_str_naturalezaTercero_codigo)
            Try
                dst_datos = m_db.ExecuteDataSet(dbm_comando)
                ' As in the update variant, the result is the "v_count" text from the last table's
                ' first row, or the exception message if the call or the lookup fails.
                v_str_resultado = dst_datos.Tables(dst_datos.Tables.Count - 1).Rows(0).Item("v_count")
                dst_datos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function


    End Class


End Namespace
