' Maps one rep_origenDato database row onto a serializable object and runs its stored procedures
' for loading by id, inserting, updating only changed fields, activating, listing, and handling
' the auxiliary report link. Each a_ field is the editable public value, and its m_ twin is a
' private snapshot of the last value read from or written to the database. f_strActualizar
' compares each pair to decide which parameters to send. Instance methods share m_db, while the
' Shared methods open their own Database on every call. The write methods return database failures
' as a message string, whereas the loading constructor, the list queries and
' f_str_enlazarAuxiliares throw wrapped exceptions.
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos

    <Serializable()> Public Class rep_origenDato
        ''' <summary>
        ''' Public working values that callers read and edit. a_int_id identifies the row for
        ''' update, activation and the auxiliary lookup, and it is filled by the loading constructor
        ''' or by a successful f_strInsertar.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_origenDato As String = ""
        Public a_str_origenDato_codigo As String = ""
        Public a_int_id_reporte As Integer = 0
        Public a_str_reporte_aux As String = ""
        Public a_int_duracion As Integer = 0

        ''' <summary>
        ''' Snapshot of the last loaded or saved values, set only by the loading constructor and by
        ''' a successful f_strActualizar. f_strInsertar and f_strActivar leave it untouched, so
        ''' after an insert it still holds the defaults, and a following update sends every field
        ''' that differs from them.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_origenDato As String = ""
        Private m_str_origenDato_codigo As String = ""
        Private m_int_id_reporte As Integer = 0
        Private m_str_reporte_aux As String = ""
        Private m_int_duracion As Integer = 0

        ''' <summary>
        ''' uid and eid come from the loaded row or from the arguments of f_strInsertar. The user id
        ''' given to either constructor is sent as the modifying user, and on insert also as the
        ''' creating user.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' This is not serialized, so it is Nothing after deserialization. f_strInsertar,
        ''' f_strActualizar, f_strActivar and the auxiliary methods recreate it when it is Nothing.
        ''' </summary>
        <NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

        Public Function f_str_getUid() As String
            Return Me.m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return Me.m_str_eid
        End Function

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return Me.m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Creates an empty object without touching the table. Every a_ field keeps its default,
        ''' including a_int_id = 0, ready for f_strInsertar.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads the row with id p_id through reg_rep_origenDato and copies each non-null column
        ''' into both the a_ field and its m_ snapshot, so a freshly loaded object has no pending
        ''' changes. If no row comes back, no error is raised and every field keeps its default, so
        ''' a_int_id stays 0.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            Dim dtrResultados As SqlDataReader = Nothing
            Dim dbcComando As DbCommand
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            dbcComando = m_db.GetSqlStringCommand("reg_rep_origenDato")
            dbcComando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)
            Try
                dtrResultados = CType(m_db.ExecuteReader(dbcComando), SqlDataReader)
                If dtrResultados.Read() Then

                    ' A column is tested for NULL by comparing the runtime type name of its value
                    ' with "System.DBNull". A NULL column is skipped, so the field keeps its
                    ' initializer instead of failing the conversion.
                    If dtrResultados.Item("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = dtrResultados.Item("id")
                        m_int_id = a_int_id
                    End If
                    ' uid and eid have no a_ counterpart; they are kept privately and exposed only
                    ' through f_str_getUid and f_str_getEid.
                    If dtrResultados.Item("uid").GetType().ToString() <> "System.DBNull" Then
                        m_str_uid = dtrResultados.Item("uid")
                    End If
                    If dtrResultados.Item("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = dtrResultados.Item("eid")
                    End If
                    If dtrResultados.Item("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = dtrResultados.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If dtrResultados.Item("origenDato").GetType().ToString() <> "System.DBNull" Then
                        a_str_origenDato = dtrResultados.Item("origenDato")
                        m_str_origenDato = a_str_origenDato
                    End If
                    If dtrResultados.Item("origenDato_codigo").GetType().ToString() <> "System.DBNull" Then
                        a_str_origenDato_codigo = dtrResultados.Item("origenDato_codigo")
                        m_str_origenDato_codigo = a_str_origenDato_codigo
                    End If
                    If dtrResultados.Item("id_reporte").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_reporte = dtrResultados.Item("id_reporte")
                        m_int_id_reporte = a_int_id_reporte
                    End If
                    If dtrResultados.Item("duracion").GetType().ToString() <> "System.DBNull" Then
                        a_int_duracion = dtrResultados.Item("duracion")
                        m_int_duracion = a_int_duracion
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed and set to Nothing before the rethrow, so the Finally block
                ' finds Nothing and does not close it a second time. The new exception's message
                ' carries the class name followed by the original message text.
                If Not dtrResultados Is Nothing Then
                    If Not dtrResultados.IsClosed Then
                        dtrResultados.Close()
                    End If
                    dtrResultados = Nothing
                End If
                Throw (New Exception(Me.GetType().Name + "- New   : " + ex.Message))
            Finally
                If Not dtrResultados Is Nothing Then
                    If Not dtrResultados.IsClosed Then
                        dtrResultados.Close()
                    End If
                    dtrResultados = Nothing
                End If
            End Try
        End Sub

        ''' <summary>
        ''' This returns "" on success, or the exception message on failure. On success the m_
        ''' snapshot is refreshed, so a later call sends only fields changed since then.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim intResultado As Integer
            Dim strMensaje As String = ""
            Dim dbcComando As DbCommand

            dbcComando = m_db.GetSqlStringCommand("upd_rep_origenDato")
            dbcComando.CommandType = CommandType.StoredProcedure
            ' @p_id and the modifying user are always sent, while each data field is added only
            ' when its a_ value differs from the snapshot. Example: after loading a row with
            ' duracion 30, setting a_int_duracion to 45 and calling this sends just @p_id,
            ' @p_duracion = 45 and @p_id_usuario_Modifico.
            m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)

            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
            End If

            If a_str_origenDato <> m_str_origenDato Then
                m_db.AddInParameter(dbcComando, "@p_origenDato", DbType.String, a_str_origenDato)
            End If
            If a_str_origenDato_codigo <> m_str_origenDato_codigo Then
                m_db.AddInParameter(dbcComando, "@p_origenDato_codigo", DbType.String, a_str_origenDato_codigo)
            End If
            If a_int_id_reporte <> m_int_id_reporte Then
                m_db.AddInParameter(dbcComando, "@p_id_reporte", DbType.Int32, a_int_id_reporte)
            End If
            If a_int_duracion <> m_int_duracion Then
                m_db.AddInParameter(dbcComando, "@p_duracion", DbType.Int32, a_int_duracion)
            End If

            m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' When p_trn is given, the command runs inside the caller's transaction, and
                ' committing or rolling back is left to the caller.
                If Not p_trn Is Nothing Then
                    intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
                Else
                    intResultado = m_db.ExecuteNonQuery(dbcComando)
                End If
                ' The snapshot is refreshed only after ExecuteNonQuery returns without an
                ' exception. On failure the m_ values stay unchanged, so the same changes are sent
                ' again on the next call. With p_trn, the snapshot is updated even though the
                ' transaction may still be rolled back.
                m_bol_active = a_bol_active
                m_str_origenDato = a_str_origenDato
                m_str_origenDato_codigo = a_str_origenDato_codigo
                m_int_id_reporte = a_int_id_reporte
                m_int_duracion = a_int_duracion
            Catch ex As Exception
                strMensaje = ex.Message
            End Try
            Return strMensaje

        End Function

        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' m_db is rebuilt here if it is Nothing.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim dtrResultados As SqlDataReader = Nothing
            Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("ins_rep_origenDato")
            Dim strMensaje = ""
            ' uid and eid are stored before the command runs, so they stay on the object even if
            ' the insert fails.
            m_str_eid = p_str_eid

            m_str_uid = p_str_uid

            dbcComando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)
            ' a_bol_active is not part of the insert; only the data fields, uid, eid and the user
            ' are passed.
            m_db.AddInParameter(dbcComando, "@p_origenDato", DbType.String, a_str_origenDato)
            m_db.AddInParameter(dbcComando, "@p_origenDato_codigo", DbType.String, a_str_origenDato_codigo)
            m_db.AddInParameter(dbcComando, "@p_id_reporte", DbType.Int32, a_int_id_reporte)
            m_db.AddInParameter(dbcComando, "@p_duracion", DbType.Int32, a_int_duracion)

            ' The same user id fills both the creator and the modifier parameters.
            m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    dtrResultados = CType(m_db.ExecuteReader(dbcComando, p_trn), SqlDataReader)
                Else
                    dtrResultados = CType(m_db.ExecuteReader(dbcComando), SqlDataReader)
                End If
                ' The new key is read from the "id" column of the first returned row and becomes
                ' a_int_id. If no row is returned, the fixed message below is produced instead of
                ' an exception, and a_int_id keeps its earlier value.
                If dtrResultados.Read() Then
                    a_int_id = dtrResultados.Item("id")
                Else
                    strMensaje = "No se insertó el registro"
                End If

            Catch ex As Exception
                strMensaje = ex.Message
            Finally
                If Not dtrResultados Is Nothing Then
                    If Not dtrResultados.IsClosed Then
                        dtrResultados.Close()
                    End If
                    dtrResultados = Nothing
                End If

            End Try


            Return strMensaje
        End Function

        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim intResultado As Integer
            Dim strMensaje = ""

            Dim dbcComando As DbCommand

            dbcComando = m_db.GetSqlStringCommand("act_rep_origenDato")
            dbcComando.CommandType = CommandType.StoredProcedure

            ' a_bol_active is sent whether or not it differs from the snapshot, and m_bol_active
            ' is not refreshed. If a_bol_active had been changed, a later f_strActualizar
            ' therefore still sees a difference and sends @p_active again.
            m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)

            m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
                Else
                    intResultado = m_db.ExecuteNonQuery(dbcComando)
                End If
            Catch ex As Exception
                strMensaje = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try


            Return strMensaje
        End Function

        ''' <summary>
        ''' Shared form of f_strActivar for callers that only hold the id and flag as text. It opens
        ''' its own Database, so no instance is needed.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim intResultado As Integer
            Dim strMensaje = ""

            Dim dbABaseDatos As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbcComando As DbCommand

            dbcComando = dbABaseDatos.GetSqlStringCommand("act_rep_origenDato")
            dbcComando.CommandType = CommandType.StoredProcedure
            ' The id text is converted before the Try, so a non-numeric value such as "abc" throws
            ' an InvalidCastException to the caller instead of being returned as a message.
            dbABaseDatos.AddInParameter(dbcComando, "@p_id", DbType.Int32, CType(p_int_id, Integer))


            ' Only the exact text "0" deactivates; any other value, including "" or "false", is
            ' sent as True.
            dbABaseDatos.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

            dbABaseDatos.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    intResultado = dbABaseDatos.ExecuteNonQuery(dbcComando, p_trn)
                Else
                    intResultado = dbABaseDatos.ExecuteNonQuery(dbcComando)
                End If
            Catch ex As Exception
                ' Being Shared, this method has no instance, so the message carries no class name
                ' prefix.
                strMensaje = " - f_strActivarXID : " + ex.Message
            End Try


            Return strMensaje
        End Function

        Public Shared Function f_dttrep_origenDatos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String,
                                                      ByVal p_str_eid As String) As DataTable
            Dim dtsResultados As New DataSet
            Dim dbABaseDatos As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbcComando As DbCommand

            If p_str_eid = "" Then
                dbcComando = dbABaseDatos.GetSqlStringCommand("sel_rep_origenDatos")
            Else
                dbcComando = dbABaseDatos.GetSqlStringCommand("sel_rep_origenDatos_m")

                dbABaseDatos.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
            End If


            dbcComando.CommandType = CommandType.StoredProcedure


            ' Empty filter, order or field strings are omitted rather than sent as empty
            ' parameters.
            If p_str_filtro <> "" Then
                dbABaseDatos.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                dbABaseDatos.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                dbABaseDatos.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
            End If


            ' Any failure is rethrown with the method name prefixed, including a result with no
            ' tables, which fails at Tables(0).
            Try
                dtsResultados = dbABaseDatos.ExecuteDataSet(dbcComando)
                dtsResultados.Tables(0).TableName = "rep_origenDato"
                Return dtsResultados.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttrep_origenDatos : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Chooses the procedure by p_str_eid the same way as f_dttrep_origenDatos, but sends no
        ''' filter, order or field parameters.
        ''' </summary>
        Public Shared Function f_dttListarep_origenDatos(ByVal p_str_eid As String) As DataTable
            Dim dtsResultados As New DataSet
            Dim dbABaseDatos As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbcComando As DbCommand

            If p_str_eid = "" Then
                dbcComando = dbABaseDatos.GetSqlStringCommand("lis_rep_origenDatos")
            Else
                dbcComando = dbABaseDatos.GetSqlStringCommand("lis_rep_origenDatos_m")

                dbABaseDatos.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
            End If


            dbcComando.CommandType = CommandType.StoredProcedure



            Try
                dtsResultados = dbABaseDatos.ExecuteDataSet(dbcComando)
                dtsResultados.Tables(0).TableName = "rep_origenDato"
                Return dtsResultados.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListarep_origenDatos : " + ex.Message)
            End Try

        End Function



        ''' <summary>
        ''' Looks up the report linked to the current a_int_id through reg_rep_origenDato_aux and
        ''' places its "reporte" column in a_str_reporte_aux. The field is set only when the result
        ''' has exactly one table with exactly one row; zero or several rows leave its previous
        ''' value. m_str_reporte_aux is not updated, and neither f_strActualizar nor f_strInsertar
        ''' sends a_str_reporte_aux.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim dtsResultados As New DataSet
            Dim dbcComando As DbCommand


            dbcComando = m_db.GetSqlStringCommand("reg_rep_origenDato_aux")
            dbcComando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)

            Try
                dtsResultados = m_db.ExecuteDataSet(dbcComando)
                If dtsResultados.Tables.Count = 1 Then
                    If dtsResultados.Tables(0).Rows.Count = 1 Then

                        ' A NULL "reporte" would fail the conversion to String and surface as the
                        ' wrapped exception below.
                        a_str_reporte_aux = dtsResultados.Tables(0).Rows(0).Item("reporte")


                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub


        ''' <summary>
        ''' Runs ins_rep_origenDato_aux with the same five parameters as
        ''' f_strInsertar_rep_origenDato_aux, so both methods make the same call. The row is
        ''' addressed by p_str_uid, not by a_int_id.
        ''' </summary>
        Public Function f_strActualizar_rep_origenDato_aux(ByVal p_str_uid As String, ByVal p_str_origenDato As String, ByVal p_str_origenDato_codigo As String, ByVal p_str_origenDato_reporte_reporte As String, ByVal p_str_origenDato_reporte_reporte_codigo As String) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim dtsResultados As New DataSet
            Dim dbcComando As DbCommand

            Dim strResultado = ""

            dbcComando = m_db.GetSqlStringCommand("ins_rep_origenDato_aux")
            dbcComando.CommandType = CommandType.StoredProcedure


            m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbcComando, "@p_origenDato", DbType.String, p_str_origenDato)
            m_db.AddInParameter(dbcComando, "@p_origenDato_codigo", DbType.String, p_str_origenDato_codigo)
            m_db.AddInParameter(dbcComando, "@p_origenDato_reporte_reporte", DbType.String, p_str_origenDato_reporte_reporte)
            m_db.AddInParameter(dbcComando, "@p_origenDato_reporte_reporte_codigo", DbType.String, p_str_origenDato_reporte_reporte_codigo)

            Try
                dtsResultados = m_db.ExecuteDataSet(dbcComando)
                ' The result is the "v_count" column from the first row of the last returned
                ' table, converted to text. Any exception, including an empty last table failing
                ' at Rows(0), returns its message instead, so a caller can tell success from
                ' failure only by the content of the string.
                strResultado = dtsResultados.Tables(dtsResultados.Tables.Count - 1).Rows(0).Item("v_count")
                dtsResultados.Dispose()
            Catch ex As Exception
                strResultado = ex.Message
            End Try
            Return strResultado

        End Function

        ''' <summary>
        ''' The command and parameters are identical to f_strActualizar_rep_origenDato_aux, so
        ''' calling both runs ins_rep_origenDato_aux twice.
        ''' </summary>
        Public Function f_strInsertar_rep_origenDato_aux(ByVal p_str_uid As String, ByVal p_str_origenDato As String, ByVal p_str_origenDato_codigo As String, ByVal p_str_origenDato_reporte_reporte As String, ByVal p_str_origenDato_reporte_reporte_codigo As String) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim dtsResultados As New DataSet
            Dim dbcComando As DbCommand

            Dim strResultado = ""

            dbcComando = m_db.GetSqlStringCommand("ins_rep_origenDato_aux")
            dbcComando.CommandType = CommandType.StoredProcedure


            m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbcComando, "@p_origenDato", DbType.String, p_str_origenDato)
            m_db.AddInParameter(dbcComando, "@p_origenDato_codigo", DbType.String, p_str_origenDato_codigo)
            m_db.AddInParameter(dbcComando, "@p_origenDato_reporte_reporte", DbType.String, p_str_origenDato_reporte_reporte)
            m_db.AddInParameter(dbcComando, "@p_origenDato_reporte_reporte_codigo", DbType.String, p_str_origenDato_reporte_reporte_codigo)

            Try
                dtsResultados = m_db.ExecuteDataSet(dbcComando)
                ' Uses the same result rule as f_strActualizar_rep_origenDato_aux: the v_count
                ' text on success and the exception message otherwise.
                strResultado = dtsResultados.Tables(dtsResultados.Tables.Count - 1).Rows(0).Item("v_count")
                dtsResultados.Dispose()
            Catch ex As Exception
                strResultado = ex.Message
            End Try
            Return strResultado

        End Function

    End Class
End Namespace
