' Reads and writes records that link an etapa to an actividad, using stored procedures run through
' the Enterprise Library Database class. An instance keeps two copies of each editable value. The
' public a_ fields are the ones callers change, and the private m_ fields hold what the loading
' constructor read, so f_strActualizar can send only the changed columns. The write methods catch
' database errors and return their message, where an empty string means success. The constructor,
' the listings and f_str_enlazarAuxiliares throw instead. The two bulk methods use the shared
' listing to deactivate every existing link on one side, then reactivate or insert the selected
' links inside a single transaction.
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
    <Serializable()>
    Public Class pro_etapa_actividad

#Region "Atributos"

        ''' <summary>
        ''' The public a_ fields are the values callers edit and the values sent on insert, activate
        ''' and update. The two aux strings are display names that only f_str_enlazarAuxiliares
        ''' fills.
        ''' </summary>
        Public a_int_id As Integer
        Public a_bol_active As Boolean
        Public a_str_etapa_actividad As String
        Public a_int_id_etapa As Integer
        Public a_str_etapa_aux As String
        Public a_int_id_actividad As Integer
        Public a_str_actividad_aux As String
        ''' <summary>
        ''' The m_ copies of the editable values are assigned only by the constructors.
        ''' f_strActualizar compares each a_ field with its m_ counterpart to decide which
        ''' parameters to send.
        ''' </summary>
        Private m_int_id As Integer
        Private m_bol_active As Boolean
        Private m_str_etapa_actividad As String
        Private m_int_id_etapa As Integer
        Private m_str_etapa_aux As String
        Private m_int_id_actividad As Integer
        Private m_str_actividad_aux As String
        ''' <summary>
        ''' uid and eid come either from the loaded row or from the arguments of f_strInsertar.
        ''' </summary>
        Private m_str_uid As String
        Private m_str_eid As String
        ''' <summary>
        ''' Sent as the modifying user on every write, and also as the creating user on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer


        ''' <summary>
        ''' Not serialized, so it is Nothing after deserialization. The instance methods recreate it
        ''' before use.
        ''' </summary>
        <NonSerialized> Private m_db As Database
#End Region

#Region "Getters"
        ''' <summary>
        ''' Read-only access to the values that have no public field.
        ''' </summary>
        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Constructor de clase pro_etapa_actividad
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)

            ' Both constructors start every field from the same defaults: zero ids, empty strings
            ' and active set to True.
            Me.a_int_id = 0
            Me.a_bol_active = True
            Me.a_str_etapa_actividad = ""
            Me.a_int_id_etapa = 0
            Me.a_str_etapa_aux = ""
            Me.a_int_id_actividad = 0
            Me.a_str_actividad_aux = ""
            Me.m_int_id = 0
            Me.m_bol_active = True
            Me.m_str_etapa_actividad = ""
            Me.m_int_id_etapa = 0
            Me.m_str_etapa_aux = ""
            Me.m_int_id_actividad = 0
            Me.m_str_actividad_aux = ""
            Me.m_str_uid = ""
            Me.m_str_eid = ""
            Me.m_int_id_usuario_modifico = 0
            ' Each instance builds its own Database handle from the connection string supplied by
            ' conexion.
            Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
            ' Assigned after the defaults, so the reset to zero a few lines above does not discard
            ' the caller's user id.
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Constructor de clase pro_etapa_actividad
        ''' </summary>
        ''' <param name="p_id">Id de pro_etapa_actividad</param>
        Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)

            Me.a_int_id = 0
            Me.a_bol_active = True
            Me.a_str_etapa_actividad = ""
            Me.a_int_id_etapa = 0
            Me.a_str_etapa_aux = ""
            Me.a_int_id_actividad = 0
            Me.a_str_actividad_aux = ""
            Me.m_int_id = 0
            Me.m_bol_active = True
            Me.m_str_etapa_actividad = ""
            Me.m_int_id_etapa = 0
            Me.m_str_etapa_aux = ""
            Me.m_int_id_actividad = 0
            Me.m_str_actividad_aux = ""
            Me.m_str_uid = ""
            Me.m_str_eid = ""
            Me.m_int_id_usuario_modifico = 0
            Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())

            Dim dtrResultado As SqlClient.SqlDataReader = Nothing
            Dim dbProcedimiento As System.Data.Common.DbCommand

            ' Loads one record by id. The command text is the procedure name, and CommandType
            ' turns it into a procedure call.
            dbProcedimiento = Me.m_db.GetSqlStringCommand("reg_pro_etapa_actividad")
            dbProcedimiento.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            Me.m_db.AddInParameter(dbProcedimiento, "@p_id", DbType.Int32, p_id)

            Try
                dtrResultado = CType(Me.m_db.ExecuteReader(dbProcedimiento), SqlClient.SqlDataReader)
                ' Only the first row is read. If the procedure returns no row, no error is raised
                ' and the object keeps its defaults, so a_int_id stays 0.
                If dtrResultado.Read Then
                    ' Each column is checked against DBNull by its type name, so a null column
                    ' keeps its default instead of being converted. Loaded values go into both the
                    ' a_ and m_ copies, so the object starts with no pending changes.
                    If dtrResultado("id").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id = dtrResultado("id")
                        Me.m_int_id = Me.a_int_id
                    End If
                    If dtrResultado("uid").GetType().ToString() <> "System.DBNull" Then
                        Me.m_str_uid = dtrResultado("uid")
                    End If
                    If dtrResultado("eid").GetType().ToString() <> "System.DBNull" Then
                        Me.m_str_eid = dtrResultado("eid")
                    End If
                    If dtrResultado("active").GetType().ToString() <> "System.DBNull" Then
                        Me.a_bol_active = dtrResultado("active")
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    If dtrResultado("etapa_actividad").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_etapa_actividad = dtrResultado("etapa_actividad")
                        Me.m_str_etapa_actividad = Me.a_str_etapa_actividad
                    End If

                    If dtrResultado("id_etapa").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id_etapa = dtrResultado("id_etapa")
                        Me.m_int_id_etapa = Me.a_int_id_etapa
                    End If
                    If dtrResultado("id_actividad").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id_actividad = dtrResultado("id_actividad")
                        Me.m_int_id_actividad = Me.a_int_id_actividad
                    End If
                End If

            Catch eOrigen As Exception
                ' The reader is closed before rethrowing, and the Finally block checks IsClosed,
                ' so it does not close it twice. The new exception carries only the class name and
                ' the original message, not the original exception object.
                If dtrResultado Is Nothing = False Then
                    If dtrResultado.IsClosed = False Then dtrResultado.Close()
                End If
                Throw (New Exception(Me.GetType().Name + "- New   : " + eOrigen.Message))
            Finally
                If dtrResultado Is Nothing = False Then
                    If dtrResultado.IsClosed = False Then dtrResultado.Close()
                End If
            End Try
        End Sub

#End Region

#Region "Metodos"

        ''' <summary>
        ''' Procedimiento para actualizar datos de pro_etapa_actividad
        ''' </summary>
        Public Function f_strActualizar(Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim strError As String = ""
            Dim intResultado As Integer
            Dim dbProcedimiento As System.Data.Common.DbCommand


            If m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
            End If
            dbProcedimiento = m_db.GetSqlStringCommand("upd_pro_etapa_actividad")
            dbProcedimiento.CommandType = System.Data.CommandType.StoredProcedure

            ' The id is always sent and identifies the row to update, as the modifying user
            ' further down does too.
            Me.m_db.AddInParameter(dbProcedimiento, "@p_id", DbType.Int32, Me.a_int_id)

            ' A column is sent only when its a_ value differs from the m_ snapshot. Example: load
            ' a row with id_etapa 4, set a_int_id_etapa to 6 and change nothing else; only @p_id,
            ' @p_id_etapa and @p_id_usuario_Modifico are passed. String comparison follows VB
            ' rules, so Nothing and an empty string count as equal. The snapshot is not refreshed
            ' after the call.
            If a_bol_active <> m_bol_active Then
                Me.m_db.AddInParameter(dbProcedimiento, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            If a_str_etapa_actividad <> m_str_etapa_actividad Then
                Me.m_db.AddInParameter(dbProcedimiento, "@p_etapa_actividad", DbType.String, Me.a_str_etapa_actividad)
            End If
            If a_int_id_etapa <> m_int_id_etapa Then
                Me.m_db.AddInParameter(dbProcedimiento, "@p_id_etapa", DbType.Int32, Me.a_int_id_etapa)
            End If
            If a_int_id_actividad <> m_int_id_actividad Then
                Me.m_db.AddInParameter(dbProcedimiento, "@p_id_actividad", DbType.Int32, Me.a_int_id_actividad)
            End If

            Me.m_db.AddInParameter(dbProcedimiento, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    ' With a transaction, the command runs on that transaction's connection;
                    ' otherwise the Database opens and closes a connection of its own.
                    intResultado = Me.m_db.ExecuteNonQuery(dbProcedimiento, p_trn)
                Else
                    intResultado = Me.m_db.ExecuteNonQuery(dbProcedimiento)
                End If
            Catch eOrigen As Exception
                ' Any failure is returned as its bare message. An empty string means the update
                ' ran without an exception, whatever row count it reported.
                strError = eOrigen.Message
            End Try

            Return (strError)
        End Function

        ''' <summary>
        ''' Procedimiento que se utiliza para Insertar datos en la tabla pro_etapa_actividad
        ''' </summary>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
            End If
            Dim dtrResultado As System.Data.SqlClient.SqlDataReader = Nothing
            Dim dbProcedimiento As System.Data.Common.DbCommand
            Dim strResultado As String = ""

            ' uid and eid are stored on the instance before being sent, so f_str_getUid and
            ' f_str_getEid return them afterwards, even when the insert fails.
            Me.m_str_eid = p_str_eid
            Me.m_str_uid = p_str_uid
            dbProcedimiento = Me.m_db.GetSqlStringCommand("ins_pro_etapa_actividad")
            dbProcedimiento.CommandType = System.Data.CommandType.StoredProcedure

            Me.m_db.AddInParameter(dbProcedimiento, "@p_uid", DbType.String, Me.m_str_uid)
            Me.m_db.AddInParameter(dbProcedimiento, "@p_eid", DbType.String, Me.m_str_eid)
            Me.m_db.AddInParameter(dbProcedimiento, "@p_etapa_actividad", DbType.String, Me.a_str_etapa_actividad)
            Me.m_db.AddInParameter(dbProcedimiento, "@p_id_etapa", DbType.Int32, Me.a_int_id_etapa)
            Me.m_db.AddInParameter(dbProcedimiento, "@p_id_actividad", DbType.Int32, Me.a_int_id_actividad)
            ' The same user id fills both the creating-user and the modifying-user columns.
            Me.m_db.AddInParameter(dbProcedimiento, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
            Me.m_db.AddInParameter(dbProcedimiento, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    ' ExecuteReader is used rather than ExecuteNonQuery because the procedure
                    ' returns the new row's id as a result set.
                    dtrResultado = CType(Me.m_db.ExecuteReader(dbProcedimiento, p_trn), System.Data.SqlClient.SqlDataReader)
                Else
                    dtrResultado = CType(Me.m_db.ExecuteReader(dbProcedimiento), System.Data.SqlClient.SqlDataReader)
                End If
                ' The id from the first row becomes a_int_id, so later activate or update calls
                ' address the new row; the m_ snapshot is not updated. An empty result is reported
                ' as a fixed message instead of an id.
                If dtrResultado.Read Then
                    Me.a_int_id = CInt(dtrResultado("id"))
                Else
                    strResultado = "No se insertó el registro"
                End If
            Catch eOrigen As Exception
                strResultado = eOrigen.Message
            Finally
                ' The reader is closed in every case, so the connection is freed for the next
                ' command, which matters when several calls share one transaction's connection.
                If dtrResultado Is Nothing = False Then
                    If dtrResultado.IsClosed = False Then dtrResultado.Close()
                End If
            End Try
            Return (strResultado)
        End Function

        ''' <summary>
        ''' Sets the active flag of row a_int_id to a_bol_active unconditionally, without comparing
        ''' against the snapshot. The bulk methods drive it by changing those two fields between
        ''' calls.
        ''' </summary>
        Public Function f_strActivar(Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String
            Dim strError As String = ""
            Dim intResultado As Integer
            Dim dbProcedimiento As System.Data.Common.DbCommand

            If m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
            End If
            dbProcedimiento = m_db.GetSqlStringCommand("act_pro_etapa_actividad")
            dbProcedimiento.CommandType = System.Data.CommandType.StoredProcedure

            Me.m_db.AddInParameter(dbProcedimiento, "@p_id", DbType.Int32, Me.a_int_id)
            Me.m_db.AddInParameter(dbProcedimiento, "@p_active", DbType.Boolean, Me.a_bol_active)
            Me.m_db.AddInParameter(dbProcedimiento, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    intResultado = Me.m_db.ExecuteNonQuery(dbProcedimiento, p_trn)
                Else
                    intResultado = Me.m_db.ExecuteNonQuery(dbProcedimiento)
                End If
            Catch eOrigen As Exception
                ' Unlike f_strActualizar, this method prefixes the message with the class and
                ' method name.
                strError = Me.GetType().Name + " - f_strActivar : " + eOrigen.Message
            End Try

            Return (strError)
        End Function

        ''' <summary>
        ''' Shared version of f_strActivar for callers without an instance. It takes the id and flag
        ''' as strings and builds its own Database handle.
        ''' </summary>
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As System.Data.Common.DbTransaction) As String
            Dim strError As String = ""
            Dim intResultado As Integer
            Dim dbProcedimiento As System.Data.Common.DbCommand
            Dim objDatabase As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())

            dbProcedimiento = objDatabase.GetSqlStringCommand("act_pro_etapa_actividad")
            dbProcedimiento.CommandType = System.Data.CommandType.StoredProcedure

            ' CInt runs before the Try, so a non-numeric id raises an exception to the caller
            ' instead of returning a message.
            objDatabase.AddInParameter(dbProcedimiento, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive; any other value, including "" or "false",
            ' sends True. Example: "0" gives False and "1" gives True.
            objDatabase.AddInParameter(dbProcedimiento, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            objDatabase.AddInParameter(dbProcedimiento, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                ' p_trn is required by the signature but may be Nothing, in which case the command
                ' runs outside any transaction.
                If p_trn IsNot Nothing Then
                    intResultado = objDatabase.ExecuteNonQuery(dbProcedimiento, p_trn)
                Else
                    intResultado = objDatabase.ExecuteNonQuery(dbProcedimiento)
                End If

            Catch eOrigen As Exception
                strError = " - f_strActivarXID : " + eOrigen.Message
            End Try

            Return (strError)
        End Function

        Public Shared Function f_dttpro_etapa_actividades(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
            Dim dstResultado As New DataSet
            Dim dbProcedimiento As System.Data.Common.DbCommand
            Dim objDatabase As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())

            ' Nothing counts as empty here, because VB string equality treats Nothing and ""
            ' alike.
            If p_str_eid = "" Then
                dbProcedimiento = objDatabase.GetSqlStringCommand("sel_pro_etapa_actividades")
            Else
                dbProcedimiento = objDatabase.GetSqlStringCommand("sel_pro_etapa_actividades_m")
                objDatabase.AddInParameter(dbProcedimiento, "@p_eid", DbType.String, p_str_eid)
            End If
            dbProcedimiento.CommandType = System.Data.CommandType.StoredProcedure

            ' Empty or Nothing arguments are left out rather than sent as empty strings. The bulk
            ' methods pass a filter such as [id_etapa]=5, a column list such as
            ' id,[id_actividad],active, and an empty order.
            If p_str_filtro <> "" Then
                objDatabase.AddInParameter(dbProcedimiento, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                objDatabase.AddInParameter(dbProcedimiento, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                objDatabase.AddInParameter(dbProcedimiento, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                dstResultado = objDatabase.ExecuteDataSet(dbProcedimiento)

                ' Only the first table of the result is returned, renamed to pro_etapa_actividad.
                ' A result with no tables raises an error, which is rewrapped with the method
                ' name.
                dstResultado.Tables(0).TableName = "pro_etapa_actividad"
                Return (dstResultado.Tables(0))
            Catch eOrigen As Exception
                Throw (New Exception("f_dttpro_etapa_actividades : " + eOrigen.Message))
            End Try
        End Function

        ''' <summary>
        ''' Makes the same eid-based choice between the plain procedure and the _m variant as the
        ''' filtered listing, but without filter, order or column arguments.
        ''' </summary>
        Public Shared Function f_dttListapro_etapa_actividades(p_str_eid As String) As DataTable
            Dim dstResultado As New DataSet
            Dim dbProcedimiento As System.Data.Common.DbCommand
            Dim objDatabase As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())

            If p_str_eid = "" Then
                dbProcedimiento = objDatabase.GetSqlStringCommand("lis_pro_etapa_actividades")
            Else
                dbProcedimiento = objDatabase.GetSqlStringCommand("lis_pro_etapa_actividades_m")
                objDatabase.AddInParameter(dbProcedimiento, "@p_eid", DbType.String, p_str_eid)
            End If
            dbProcedimiento.CommandType = System.Data.CommandType.StoredProcedure

            Try
                dstResultado = objDatabase.ExecuteDataSet(dbProcedimiento)

                dstResultado.Tables(0).TableName = "pro_etapa_actividad"
                Return (dstResultado.Tables(0))
            Catch eOrigen As Exception
                Throw (New Exception(" - f_dttListapro_etapa_actividades : " + eOrigen.Message))
            End Try
        End Function

        ''' <summary>
        ''' Fills the display names a_str_etapa_aux and a_str_actividad_aux for row a_int_id. Values
        ''' are copied only when the result has exactly one table with exactly one row; otherwise
        ''' the previous names remain. Errors are thrown, wrapped with the class and method name.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim dstDatos As New DataSet
            Dim dbProcedimiento As System.Data.Common.DbCommand

            If m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
            End If
            dbProcedimiento = Me.m_db.GetSqlStringCommand("reg_pro_etapa_actividad_aux")
            dbProcedimiento.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(dbProcedimiento, "@p_id", DbType.Int32, Me.a_int_id)
            Try
                dstDatos = Me.m_db.ExecuteDataSet(dbProcedimiento)
                If dstDatos.Tables.Count = 1 Then
                    If dstDatos.Tables(0).Rows.Count = 1 Then
                        Me.a_str_etapa_aux = dstDatos.Tables(0).Rows(0)("etapa")
                        Me.a_str_actividad_aux = dstDatos.Tables(0).Rows(0)("actividad")
                    End If
                End If
            Catch eOrigen As Exception
                Throw (New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + eOrigen.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Makes the set of active links for etapa p_int_idetapa match the actividad array in one
        ''' transaction. Every existing link is deactivated, then each listed actividad either
        ''' reactivates its link or gets a new one inserted. Example: with rows id 10 (actividad 3)
        ''' and id 11 (actividad 7) and the array {7, 9}, rows 10 and 11 are deactivated, row 11 is
        ''' reactivated and a link for actividad 9 is inserted. An empty array leaves every link
        ''' inactive.
        ''' </summary>
        Public Function f_str_actualizarXetapa(actividad() As Integer, p_int_idetapa As Integer, p_str_eid As String, p_str_uid As String) As String
            Dim strResultado As String = ""
            If m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
            End If
            Using cnxConexion As System.Data.Common.DbConnection = Me.m_db.CreateConnection
                cnxConexion.Open()
                Dim trnTransaccion As System.Data.Common.DbTransaction = cnxConexion.BeginTransaction
                Try
                    ' The existing links are read through the shared listing, which builds its own
                    ' Database handle, so this read is not part of the transaction. The table is
                    ' not refreshed afterwards, so an actividad that appears twice in the array
                    ' and is not yet linked is inserted once for each occurrence.
                    Dim dttTabla As DataTable = f_dttpro_etapa_actividades("[id_etapa]=" & p_int_idetapa, "", "id,[id_actividad],active", p_str_eid)
                    ' a_bol_active is set to False once, and f_strActivar sends that value for
                    ' every listed row, so all of them are deactivated first.
                    Me.a_bol_active = False
                    For Each row As DataRow In dttTabla.Rows
                        Me.a_int_id = row("id")
                        strResultado += Me.f_strActivar(trnTransaccion)
                    Next

                    'Listado de nuevas actividades
                    For Each item As Integer In actividad
                        ' a_bol_active doubles as the found flag. It becomes True only when a
                        ' listed row has this actividad, and that row is then reactivated by its
                        ' own id.
                        Me.a_bol_active = False
                        For Each row As DataRow In dttTabla.Rows
                            If item = row("id_actividad") Then
                                Me.a_bol_active = True
                                Me.a_int_id = row("id")
                                strResultado += Me.f_strActivar(trnTransaccion)
                                Exit For
                            End If
                        Next
                        ' When nothing matches, the etapa and actividad are set on the instance
                        ' and a new link is inserted, which also moves a_int_id to the new row's
                        ' id.
                        If Me.a_bol_active = False Then
                            Me.a_int_id_etapa = p_int_idetapa
                            Me.a_int_id_actividad = item
                            ' f_strActivar and f_strInsertar report failures as text, not
                            ' exceptions. Their messages are appended here and any message
                            ' prevents the commit.
                            strResultado += Me.f_strInsertar(p_str_uid, p_str_eid, trnTransaccion)
                        End If
                    Next
                    ' Rolling back also undoes the deactivations done earlier in this call, so the
                    ' links return to their state before the call.
                    If strResultado = "" Then
                        trnTransaccion.Commit()
                    Else
                        trnTransaccion.Rollback()
                    End If
                Catch eOrigen As Exception
                    ' Rollback also happens when an exception escapes, for example from the
                    ' listing or a cast. If the rollback itself fails, its type and message are
                    ' added to the result.
                    Try
                        trnTransaccion.Rollback()
                        strResultado &= eOrigen.Message
                    Catch exRollback As Exception
                        strResultado &= "Rollback Exception Type: " & exRollback.GetType().ToString()
                        strResultado += " - Message: " & exRollback.Message
                    End Try
                Finally
                    ' The connection is closed here and disposed again by Using. Instance fields
                    ' changed in the loops keep their last values after the method returns.
                    cnxConexion.Close()
                End Try
            End Using
            Return strResultado
        End Function

        ''' <summary>
        ''' Mirror of f_str_actualizarXetapa with the roles swapped. The actividad is fixed, and its
        ''' active etapa links are made to match the etapa array by deactivating all of them,
        ''' reactivating matches and inserting the rest in one transaction.
        ''' </summary>
        Public Function f_str_actualizarXactividad(etapa() As Integer, p_int_idactividad As Integer, p_str_eid As String, p_str_uid As String) As String
            Dim strResultado As String = ""
            If m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
            End If
            Using cnxConexion As System.Data.Common.DbConnection = Me.m_db.CreateConnection
                cnxConexion.Open()
                Dim trnTransaccion As System.Data.Common.DbTransaction = cnxConexion.BeginTransaction
                Try
                    ' As in the etapa version, the listing is read outside the transaction and is
                    ' not refreshed during the loops.
                    Dim dttTabla As DataTable = f_dttpro_etapa_actividades("[id_actividad]=" & p_int_idactividad, "", "id,[id_etapa],active", p_str_eid)
                    Me.a_bol_active = False
                    For Each row As DataRow In dttTabla.Rows
                        Me.a_int_id = row("id")
                        strResultado += Me.f_strActivar(trnTransaccion)
                    Next

                    'Listado de nuevas etapas
                    For Each item As Integer In etapa
                        Me.a_bol_active = False
                        For Each row As DataRow In dttTabla.Rows
                            ' Matches on id_etapa. a_bol_active again serves as the found flag,
                            ' and the matching row is reactivated by its id.
                            If item = row("id_etapa") Then
                                Me.a_bol_active = True
                                Me.a_int_id = row("id")
                                strResultado += Me.f_strActivar(trnTransaccion)
                                Exit For
                            End If
                        Next
                        If Me.a_bol_active = False Then
                            Me.a_int_id_actividad = p_int_idactividad
                            Me.a_int_id_etapa = item
                            ' Insert and activate failures come back as text and are appended, so
                            ' they decide the commit below instead of reaching the Catch.
                            strResultado += Me.f_strInsertar(p_str_uid, p_str_eid, trnTransaccion)
                        End If
                    Next
                    If strResultado = "" Then
                        trnTransaccion.Commit()
                    Else
                        trnTransaccion.Rollback()
                    End If
                Catch eOrigen As Exception
                    Try
                        ' Rolls back when an exception escapes. If the rollback itself fails, its
                        ' type and message are added to the result.
                        trnTransaccion.Rollback()
                        strResultado &= eOrigen.Message
                    Catch exRollback As Exception
                        strResultado &= "Rollback Exception Type: " & exRollback.GetType().ToString()
                        strResultado += " - Message: " & exRollback.Message
                    End Try
                Finally
                    cnxConexion.Close()
                End Try
            End Using
            Return strResultado
        End Function

#End Region

    End Class

End Namespace
