' Maps one row of the link between an etapa and a documento_proyecto onto SQL Server stored
' procedures, using the Enterprise Library Database object. Public a_ fields hold the values
' callers edit. Private m_ fields keep what the loading constructor read, so f_strActualizar can
' send only the fields that changed. Instance methods share m_db and the modifying user id given
' to the constructor, while shared methods build their own Database. Write methods return an empty
' string on success and error text otherwise; the two bulk methods concatenate these strings to
' decide between commit and rollback in one transaction.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
<Serializable()> _
Public Class doc_documento_proyecto_etapa
    ''' <summary>
    ''' Public a_ fields are the editable current values. a_int_id selects the row for every update,
    ''' activation and aux lookup, and f_strInsertar and the bulk methods overwrite it as they work
    ''' through rows.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_documento_proyecto_etapa As String = ""
    Public a_int_id_etapa As Integer = 0
    ''' <summary>
    ''' The two _aux strings are filled only by f_str_enlazarAuxiliares, never by the constructors.
    ''' </summary>
    Public a_str_etapa_aux As String = ""
    Public a_int_id_documento_proyecto As Integer = 0
    Public a_str_documento_proyecto_aux As String = ""
    ''' <summary>
    ''' Private m_ fields are the snapshot read by the id constructor. f_strActualizar compares each
    ''' a_ field against its m_ twin, and nothing in this class refreshes the snapshot after a save.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documento_proyecto_etapa As String = ""
    Private m_int_id_etapa As Integer = 0
    Private m_str_etapa_aux As String = ""
    Private m_int_id_documento_proyecto As Integer = 0
    Private m_str_documento_proyecto_aux As String = ""
    ''' <summary>
    ''' uid and eid are set by the id constructor or by f_strInsertar and are readable only through
    ''' the getters.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Excluded from serialization, so it is Nothing on a deserialized copy; of the methods here,
    ''' only f_strInsertar recreates it before use.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
    ''' <summary>
    ''' Sent as the modifying user by every instance write, and also as the creator on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0


    ''' <summary>
    ''' Read-only access to uid and eid, which have no public a_ twin.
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
    ''' <summary>
    ''' Creates an empty instance with defaults in both the a_ and m_ fields. A later
    ''' f_strActualizar therefore sends each a_ field that differs from its default: for example,
    ''' a_int_id_etapa = 5 differs from 0 and is sent, while a_bol_active = True equals m_bol_active
    ''' and is not.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one row by id through reg_doc_documento_proyecto_etapa. Each non-null column is copied
    ''' into both its a_ and m_ field, so the two start out equal. If no row comes back, every field
    ''' keeps its default and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_dtr_doc_documento_proyecto_etapa As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_etapa")
        cmd.CommandType = Data.CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            v_dtr_doc_documento_proyecto_etapa = m_db.ExecuteReader(cmd)
            If v_dtr_doc_documento_proyecto_etapa.Read Then
                ' The null check compares the runtime type name of the column value with
                ' System.DBNull, so a null column leaves the field at its default instead of
                ' failing the assignment.
                If v_dtr_doc_documento_proyecto_etapa("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = v_dtr_doc_documento_proyecto_etapa("id")
                    m_int_id = a_int_id
                End If
                If v_dtr_doc_documento_proyecto_etapa("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = v_dtr_doc_documento_proyecto_etapa("uid")
                End If
                If v_dtr_doc_documento_proyecto_etapa("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = v_dtr_doc_documento_proyecto_etapa("eid")
                End If
                If v_dtr_doc_documento_proyecto_etapa("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = v_dtr_doc_documento_proyecto_etapa("active")
                    m_bol_active = a_bol_active
                End If
                ' These column names contain a dot, while the parameter names used on writes use
                ' an underscore.
                If v_dtr_doc_documento_proyecto_etapa("documento.proyecto_etapa").GetType().ToString <> "System.DBNull" Then
                    a_str_documento_proyecto_etapa = v_dtr_doc_documento_proyecto_etapa("documento.proyecto_etapa")
                    m_str_documento_proyecto_etapa = a_str_documento_proyecto_etapa
                End If
                If v_dtr_doc_documento_proyecto_etapa("id_etapa").GetType().ToString <> "System.DBNull" Then
                    a_int_id_etapa = v_dtr_doc_documento_proyecto_etapa("id_etapa")
                    m_int_id_etapa = a_int_id_etapa
                End If
                If v_dtr_doc_documento_proyecto_etapa("id_documento.proyecto").GetType().ToString <> "System.DBNull" Then
                    a_int_id_documento_proyecto = v_dtr_doc_documento_proyecto_etapa("id_documento.proyecto")
                    m_int_id_documento_proyecto = a_int_id_documento_proyecto
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing. The Finally block repeats the same check,
            ' and IsClosed stops a second Close.
            If v_dtr_doc_documento_proyecto_etapa IsNot Nothing Then
                If Not v_dtr_doc_documento_proyecto_etapa.IsClosed Then
                    v_dtr_doc_documento_proyecto_etapa.Close()
                End If
            End If
            ' The rethrown exception carries only the class name and the original message text.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If v_dtr_doc_documento_proyecto_etapa IsNot Nothing Then
                If Not v_dtr_doc_documento_proyecto_etapa.IsClosed Then
                    v_dtr_doc_documento_proyecto_etapa.Close()
                End If
            End If
        End Try
    End Sub
    Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_doc_documento_proyecto_etapa")
        cmd.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_documento_proyecto_etapa <> m_str_documento_proyecto_etapa Then m_db.AddInParameter(cmd, "@p_documento_proyecto_etapa", DbType.String, a_str_documento_proyecto_etapa)
        If a_int_id_etapa <> m_int_id_etapa Then m_db.AddInParameter(cmd, "@p_id_etapa", DbType.Int32, a_int_id_etapa)
        If a_int_id_documento_proyecto <> m_int_id_documento_proyecto Then m_db.AddInParameter(cmd, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction, the command runs on that transaction's connection; without one,
            ' the Database object opens and closes its own connection.
            If p_trn IsNot Nothing Then
                v_int_resultado = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                v_int_resultado = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Inserts a new row from the current a_ fields plus the given uid and eid, which it also
    ''' stores; a_bol_active is not sent. The id column of the first returned row is written to
    ''' a_int_id, and an empty result gives the message "No se insertó el registro".
    ''' </summary>
    Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Recreates the Database when m_db is Nothing, as it is after deserialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_dtr_doc_documento_proyecto_etapa As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_etapa")
        Dim v_str_resultado As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmd.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd, "@p_documento_proyecto_etapa", DbType.String, a_str_documento_proyecto_etapa)
        m_db.AddInParameter(cmd, "@p_id_etapa", DbType.Int32, a_int_id_etapa)
        m_db.AddInParameter(cmd, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                v_dtr_doc_documento_proyecto_etapa = m_db.ExecuteReader(cmd, p_trn)
            Else
                v_dtr_doc_documento_proyecto_etapa = m_db.ExecuteReader(cmd)
            End If
            ' The m_ snapshot is not updated, so a later f_strActualizar on this instance still
            ' compares against the constructor's values.
            If v_dtr_doc_documento_proyecto_etapa.Read Then
                a_int_id = v_dtr_doc_documento_proyecto_etapa("id")
            Else
                v_str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_str_resultado = ex.Message
        Finally
            ' Closing the reader in Finally matters under a transaction: the next command on the
            ' same connection, as in the bulk loops, cannot run while this reader is still open.
            If v_dtr_doc_documento_proyecto_etapa IsNot Nothing Then
                If Not v_dtr_doc_documento_proyecto_etapa.IsClosed Then
                    v_dtr_doc_documento_proyecto_etapa.Close()
                End If
            End If
        End Try
        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Writes a_bol_active to row a_int_id through act_doc_documento_proyecto_etapa, always sending
    ''' the flag, unlike f_strActualizar. The bulk methods call it repeatedly and change a_int_id
    ''' and a_bol_active between calls. Errors come back prefixed with the class and method name.
    ''' </summary>
    Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_doc_documento_proyecto_etapa")
        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""
        cmd.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                v_int_resultado = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                v_int_resultado = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            v_str_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Shared form of f_strActivar for callers that hold only string values. Any p_bol_active other
    ''' than exactly "0" counts as True, so "1", "false" and "" all activate. CInt on p_int_id runs
    ''' before the Try, so a non-numeric id throws instead of returning a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim cmd As DbCommand
        ' p_trn may be Nothing. When it is given, the command joins that transaction even though
        ' db is a fresh Database object.
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""
        cmd = db.GetSqlStringCommand("act_doc_documento_proyecto_etapa")
        cmd.CommandType = Data.CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                v_int_resultado = db.ExecuteNonQuery(cmd, p_trn)
            Else
                v_int_resultado = db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            v_str_resultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return v_str_resultado
    End Function
    Public Shared Function f_dttdoc_documento_proyecto_etapas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim v_dts_datos As New DataSet()
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_doc_documento_proyecto_etapas")
        Else
            cmd = db.GetSqlStringCommand("sel_doc_documento_proyecto_etapas_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = Data.CommandType.StoredProcedure

        If p_str_filtro <> "" Then db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)

        Try
            ' Runs on its own connection, outside any caller transaction, and rethrows failures
            ' with the method name.
            v_dts_datos = db.ExecuteDataSet(cmd)
            v_dts_datos.Tables(0).TableName = "doc_documento.proyecto_etapa"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_documento.proyecto_etapas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' List variant with the same eid switch but no filter, order or field arguments. Its table
    ''' name uses an underscore rather than a dot.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_proyecto_etapas(ByVal p_str_eid As String) As DataTable
        Dim v_dts_datos As New DataSet()
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_doc_documento_proyecto_etapas")
        Else
            cmd = db.GetSqlStringCommand("lis_doc_documento_proyecto_etapas_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = Data.CommandType.StoredProcedure
        Try
            v_dts_datos = db.ExecuteDataSet(cmd)
            v_dts_datos.Tables(0).TableName = "doc_documento_proyecto_etapa"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_documento.proyecto_etapas : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills a_str_etapa_aux and a_str_documento_proyecto_aux for a_int_id from the reg_..._aux
    ''' procedure. They are set only when the result is exactly one table with exactly one row; any
    ''' other shape leaves the previous values untouched.
    ''' </summary>
    Sub f_str_enlazarAuxiliares()
        Dim v_dts_datos As New DataSet
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_etapa_aux")
        cmd.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        Try
            v_dts_datos = m_db.ExecuteDataSet(cmd)
            If v_dts_datos.Tables.Count = 1 AndAlso v_dts_datos.Tables(0).Rows.Count = 1 Then
                a_str_etapa_aux = v_dts_datos.Tables(0).Rows(0).Item("etapa")
                a_str_documento_proyecto_aux = v_dts_datos.Tables(0).Rows(0).Item("documento_proyecto")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs ins_doc_documento_proyecto_etapa_aux with the uid and three text values. Returns, as a
    ''' string, the v_count column from the first row of the last result table. If the call fails or
    ''' that table has no rows, the exception message is returned in the same string, so a caller
    ''' must tell a count from an error by its content.
    ''' </summary>
    Function f_strActualizar_doc_documento_proyecto_etapa_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_etapa_etapa_etapa As String, ByVal p_str_documento_proyecto_etapa_etapa_etapa_codigo As String, ByVal p_str_documento_proyecto_etapa_documento_proyecto_documento_proyecto As String) As String
        Dim v_dst_resultados As New DataSet
        Dim v_str_resultado As String = ""
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_etapa_aux")
        cmd.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_documento_proyecto_etapa_etapa_etapa", DbType.String, p_str_documento_proyecto_etapa_etapa_etapa)
        m_db.AddInParameter(cmd, "@p_documento_proyecto_etapa_etapa_etapa_codigo", DbType.String, p_str_documento_proyecto_etapa_etapa_etapa_codigo)
        m_db.AddInParameter(cmd, "@p_documento_proyecto_etapa_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_etapa_documento_proyecto_documento_proyecto)
        Try
            v_dst_resultados = m_db.ExecuteDataSet(cmd)
            ' Tables.Count - 1 picks the last result set; when there is only one set, that is
            ' table 0.
            v_str_resultado = v_dst_resultados.Tables(v_dst_resultados.Tables.Count - 1).Rows(0).Item("v_count")
            v_dst_resultados.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Calls the same procedure with the same parameters as
    ''' f_strActualizar_doc_documento_proyecto_etapa_aux and returns its result the same way.
    ''' </summary>
    Function f_strInsertar_doc_documento_proyecto_etapa_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_etapa_etapa_etapa As String, ByVal p_str_documento_proyecto_etapa_etapa_etapa_codigo As String, ByVal p_str_documento_proyecto_etapa_documento_proyecto_documento_proyecto As String) As String
        Dim v_dst_resultados As New DataSet
        Dim v_str_resultado As String = ""
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_etapa_aux")
        cmd.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_documento_proyecto_etapa_etapa_etapa", DbType.String, p_str_documento_proyecto_etapa_etapa_etapa)
        m_db.AddInParameter(cmd, "@p_documento_proyecto_etapa_etapa_etapa_codigo", DbType.String, p_str_documento_proyecto_etapa_etapa_etapa_codigo)
        m_db.AddInParameter(cmd, "@p_documento_proyecto_etapa_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_etapa_documento_proyecto_documento_proyecto)
        Try
            v_dst_resultados = m_db.ExecuteDataSet(cmd)
            v_str_resultado = v_dst_resultados.Tables(v_dst_resultados.Tables.Count - 1).Rows(0).Item("v_count")
            v_dst_resultados.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function


    ''' <summary>
    ''' Makes the set of active etapas linked to one documento_proyecto match the etapa array,
    ''' inside one transaction. It deactivates all existing links, reactivates those whose etapa is
    ''' in the array, and inserts links for etapas that have no row yet.
    ''' </summary>
    Function f_str_actualizarXdocumento_proyecto(ByVal etapa As Integer(), ByVal p_int_iddocumento_proyecto As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_dbt_transacion As DbTransaction
        Dim v_cnn_curr As DbConnection
        Dim v_str_resultado As String = ""
        ' This method owns the connection: it is opened here, closed in Finally and disposed by
        ' Using, and every write below runs on the transaction begun on it.
        v_cnn_curr = m_db.CreateConnection()
        Using v_cnn_curr
            v_cnn_curr.Open()
            v_dbt_transacion = v_cnn_curr.BeginTransaction()
            Try
                Dim datatable_doc_documento_proyecto_etapa As DataTable
                ' Reads every link for the document, active or not, through the shared query,
                ' which runs outside this transaction. The table is read once, so rows inserted
                ' later in the loop are not seen in it.
                datatable_doc_documento_proyecto_etapa = f_dttdoc_documento_proyecto_etapas("[id_documento.proyecto]=" & p_int_iddocumento_proyecto, "", "id,[id_etapa],active", p_str_eid)
                ' The first pass deactivates every existing link; the second pass reactivates the
                ' ones that are still wanted.
                a_bol_active = False
                For Each fila As DataRow In datatable_doc_documento_proyecto_etapa.Rows
                    a_int_id = fila.Item("id")
                    v_str_resultado += f_strActivar(v_dbt_transacion)
                Next
                ' a_bol_active doubles as a found flag: it is reset to False for each id and set
                ' to True when a matching row is reactivated.
                For Each id_etapa As Integer In etapa
                    a_bol_active = False
                    For Each fila As DataRow In datatable_doc_documento_proyecto_etapa.Rows
                        ' Example: with existing rows for etapas 3 and 7 and etapa = {7, 9}, both
                        ' rows are deactivated, 7 matches and is reactivated, 9 finds no row and
                        ' is inserted, and 3 stays inactive.
                        If id_etapa = fila.Item("id_etapa") Then
                            a_bol_active = True
                            a_int_id = fila.Item("id")
                            v_str_resultado += f_strActivar(v_dbt_transacion)
                            Exit For
                        End If
                    Next
                    ' An id with no existing row is inserted. An id repeated in the array and
                    ' absent from the table is inserted once per occurrence, because the table is
                    ' not read again.
                    If Not a_bol_active Then
                        a_int_id_documento_proyecto = p_int_iddocumento_proyecto
                        a_int_id_etapa = id_etapa
                        v_str_resultado += f_strInsertar(p_str_uid, p_str_eid, v_dbt_transacion)
                    End If
                Next
                ' Any non-empty message from the loop rolls back every step, including activations
                ' that succeeded. With an empty etapa array, this commits the deactivation of
                ' every link.
                If v_str_resultado = "" Then
                    v_dbt_transacion.Commit()
                Else
                    v_dbt_transacion.Rollback()
                End If
            Catch ex As Exception
                ' If Rollback itself fails, its exception type and message are appended after the
                ' original message.
                Try
                    v_dbt_transacion.Rollback()
                    v_str_resultado += ex.Message
                Catch ex2 As Exception
                    v_str_resultado += String.Concat("Rollback Exception Type: ", ex2.GetType())
                    v_str_resultado += " - Message: " & ex2.Message
                End Try

            Finally
                v_cnn_curr.Close()
            End Try
        End Using
        ' Returns all collected messages concatenated; an empty string means the transaction was
        ' committed. a_int_id, a_bol_active, a_int_id_etapa and a_int_id_documento_proyecto are
        ' left at the values of the last row processed.
        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Mirrors f_str_actualizarXdocumento_proyecto with the roles swapped. It holds the etapa fixed
    ''' and synchronizes the set of documento_proyecto ids linked to it, using the same
    ''' deactivate-all, then reactivate-or-insert passes in one transaction.
    ''' </summary>
    Function f_str_actualizarXetapa(ByVal documento_proyecto As Integer(), ByVal p_int_idetapa As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_dbt_transacion As DbTransaction
        Dim v_cnn_curr As DbConnection
        Dim v_str_resultado As String = ""
        v_cnn_curr = m_db.CreateConnection()
        Using v_cnn_curr
            v_cnn_curr.Open()
            v_dbt_transacion = v_cnn_curr.BeginTransaction()
            Try
                Dim datatable_doc_documento_proyecto_etapa As DataTable
                ' Selects every link for this etapa, active or not, returning the id, document id
                ' and active columns.
                datatable_doc_documento_proyecto_etapa = f_dttdoc_documento_proyecto_etapas("[id_etapa]=" & p_int_idetapa, "", "id,[id_documento.proyecto],active", p_str_eid)
                a_bol_active = False
                For Each fila As DataRow In datatable_doc_documento_proyecto_etapa.Rows
                    a_int_id = fila.Item("id")
                    v_str_resultado += f_strActivar(v_dbt_transacion)
                Next
                For Each documento_proyecto_id As Integer In documento_proyecto
                    a_bol_active = False
                    For Each fila As DataRow In datatable_doc_documento_proyecto_etapa.Rows
                        ' The match is on the row's id_documento.proyecto column. On a hit, the
                        ' row is reactivated and the search stops at the first match.
                        If documento_proyecto_id = fila.Item("id_documento.proyecto") Then
                            a_bol_active = True
                            a_int_id = fila.Item("id")
                            v_str_resultado += f_strActivar(v_dbt_transacion)
                            Exit For
                        End If
                    Next
                    ' Example: with existing links to documents 2 and 4 and documento_proyecto =
                    ' {4}, both are deactivated, 4 is reactivated, nothing is inserted, and 2
                    ' stays inactive.
                    If Not a_bol_active Then
                        a_int_id_etapa = p_int_idetapa
                        a_int_id_documento_proyecto = documento_proyecto_id
                        v_str_resultado += f_strInsertar(p_str_uid, p_str_eid, v_dbt_transacion)
                    End If
                Next
                ' Commits only when every activation and insert returned an empty string;
                ' otherwise the whole synchronization is undone.
                If v_str_resultado = "" Then
                    v_dbt_transacion.Commit()
                Else
                    v_dbt_transacion.Rollback()
                End If
            Catch ex As Exception
                Try
                    v_dbt_transacion.Rollback()
                    v_str_resultado += ex.Message
                Catch ex2 As Exception
                    v_str_resultado += String.Concat("Rollback Exception Type: ", ex2.GetType())
                    v_str_resultado += " - Message: " & ex2.Message
                End Try

            Finally
                ' Closes the connection whether the transaction was committed, rolled back or left
                ' by an exception.
                v_cnn_curr.Close()
            End Try
        End Using
        Return v_str_resultado
    End Function


End Class
End Namespace
