' Maps one access record to stored procedures through an Enterprise Library Database handle. The
' public a_ fields hold the values a caller edits, and the private m_ fields keep a snapshot of
' the values as loaded, so f_strActualizar sends only the columns that differ. The id constructor
' fills both sets from reg_gen_accesosSamm. f_strInsertar sends every editable column and reads
' back the new id. The activation methods write only the active flag, and the shared functions
' return DataTables without needing an instance. Write methods return an empty string on success
' or an error text; read methods throw a wrapped exception.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
<System.Serializable()> Public Class gen_accesosSamm

    ''' <summary>
    ''' Caller-editable current values; each one is compared with its m_ counterpart in
    ''' f_strActualizar to decide which parameters to send.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_accesosSamm As String = ""
    Public a_str_accesosSamm_codigo As String = ""
    Public a_str_direccionIP As String = ""
    Public a_bol_esHijo As Boolean = False
    Public a_bol_esSalida As Boolean = False
    Public a_bol_edita As Boolean = False

    ''' <summary>
    ''' Snapshot of the stored values, filled only by the id constructor. It is not refreshed after
    ''' an update, so a second f_strActualizar on the same instance resends the same changed
    ''' columns.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_accesosSamm As String = ""
    Private m_str_accesosSamm_codigo As String = ""
    Private m_str_direccionIP As String = ""
    Private m_bol_esHijo As Boolean = False
    Private m_bol_esSalida As Boolean = False
    Private m_bol_edita As Boolean = False
    ''' <summary>
    ''' uid and eid come either from the loaded row or from f_strInsertar, and are readable only
    ''' through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Passed as the modifying user on every update and activation, and as both creator and
    ''' modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' The handle is not serialized, so after deserialization only f_strInsertar recreates it; the
    ''' other instance methods need a live m_db.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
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
    ''' Starts a new record with id 0, active True and the other fields at their defaults, ready for
    ''' the caller to fill and pass to f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with key p_id. If the procedure returns no row, Read is False and every field
    ''' keeps its default, so a_int_id stays 0 and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_dtr_dataReader As SqlDataReader = Nothing
        Dim v_cmd_comando As DbCommand = m_db.GetSqlStringCommand("reg_gen_accesosSamm")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, p_id)
        Try
            v_dtr_dataReader = m_db.ExecuteReader(v_cmd_comando)
            ' Only the first returned row is read; any further rows are ignored.
            If v_dtr_dataReader.Read Then
                ' A null column is detected by its runtime type name. A null leaves both the a_
                ' and m_ values at their defaults, so they stay equal and f_strActualizar will not
                ' send that column.
                If v_dtr_dataReader("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = v_dtr_dataReader("id")
                    ' Copying into the m_ field makes the snapshot equal to the loaded value,
                    ' which is what marks the field as unchanged.
                    m_int_id = a_int_id
                End If
                If v_dtr_dataReader("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = v_dtr_dataReader("uid")
                End If
                If v_dtr_dataReader("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = v_dtr_dataReader("eid")
                End If
                If v_dtr_dataReader("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = v_dtr_dataReader("active")
                    m_bol_active = a_bol_active
                End If
                If v_dtr_dataReader("accesosSamm").GetType().ToString <> "System.DBNull" Then
                    a_str_accesosSamm = v_dtr_dataReader("accesosSamm")
                    m_str_accesosSamm = a_str_accesosSamm
                End If
                If v_dtr_dataReader("accesosSamm_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_accesosSamm_codigo = v_dtr_dataReader("accesosSamm_codigo")
                    m_str_accesosSamm_codigo = a_str_accesosSamm_codigo
                End If
                If v_dtr_dataReader("direccionIP").GetType().ToString <> "System.DBNull" Then
                    a_str_direccionIP = v_dtr_dataReader("direccionIP")
                    m_str_direccionIP = a_str_direccionIP
                End If
                If v_dtr_dataReader("esHijo").GetType().ToString <> "System.DBNull" Then
                    a_bol_esHijo = v_dtr_dataReader("esHijo")
                    m_bol_esHijo = a_bol_esHijo
                End If
                If v_dtr_dataReader("esSalida").GetType().ToString <> "System.DBNull" Then
                    a_bol_esSalida = v_dtr_dataReader("esSalida")
                    m_bol_esSalida = a_bol_esSalida
                End If
                If v_dtr_dataReader("edita").GetType().ToString <> "System.DBNull" Then
                    a_bol_edita = v_dtr_dataReader("edita")
                    m_bol_edita = a_bol_edita
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here and again in Finally; the IsClosed check makes the second
            ' close do nothing.
            If v_dtr_dataReader IsNot Nothing Then
                If Not v_dtr_dataReader.IsClosed Then
                    v_dtr_dataReader.Close()
                End If
            End If
            ' Only the original message is kept, prefixed with the class name; the original
            ' exception object is not attached.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If v_dtr_dataReader IsNot Nothing Then
                If Not v_dtr_dataReader.IsClosed Then
                    v_dtr_dataReader.Close()
                End If
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String

        Dim strActualizado As String = ""
        Dim v_cmd_comando As DbCommand = m_db.GetSqlStringCommand("upd_gen_accesosSamm")
        Dim v_int_ejecuto As Integer
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        ' a_int_id is the key sent, so changing it before the call targets a different row.
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(v_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_accesosSamm <> m_str_accesosSamm Then
            m_db.AddInParameter(v_cmd_comando, "@p_accesosSamm", DbType.String, a_str_accesosSamm)
        End If
        If a_str_accesosSamm_codigo <> m_str_accesosSamm_codigo Then
            m_db.AddInParameter(v_cmd_comando, "@p_accesosSamm_codigo", DbType.String, a_str_accesosSamm_codigo)
        End If
        If a_str_direccionIP <> m_str_direccionIP Then
            m_db.AddInParameter(v_cmd_comando, "@p_direccionIP", DbType.String, a_str_direccionIP)
        End If
        If a_bol_esHijo <> m_bol_esHijo Then
            m_db.AddInParameter(v_cmd_comando, "@p_esHijo", DbType.Boolean, a_bol_esHijo)
        End If
        If a_bol_esSalida <> m_bol_esSalida Then
            m_db.AddInParameter(v_cmd_comando, "@p_esSalida", DbType.Boolean, a_bol_esSalida)
        End If
        If a_bol_edita <> m_bol_edita Then
            m_db.AddInParameter(v_cmd_comando, "@p_edita", DbType.Boolean, a_bol_edita)
        End If
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction, the command runs on that transaction's connection and the caller
            ' decides whether to commit or roll back.
            If p_trn IsNot Nothing Then
                v_int_ejecuto = m_db.ExecuteNonQuery(v_cmd_comando, p_trn)
            Else
                v_int_ejecuto = m_db.ExecuteNonQuery(v_cmd_comando)
            End If
        Catch ex As Exception
            strActualizado = ex.Message
        End Try

        Return strActualizado

    End Function

    ''' <summary>
    ''' Sends every editable column regardless of the snapshot, and first stores uid and eid in the
    ''' private fields. The new id is read into a_int_id only; m_int_id is left unchanged. It
    ''' returns an empty string on success, "No se insertó el registro" when no row comes back, or
    ''' the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String,
                              ByVal p_str_eid As String,
                              Optional p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the handle when it is missing, as after deserialization.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim v_dtr_dataReader As SqlDataReader = Nothing
        Dim v_cmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_accesosSamm")
        Dim v_str_result As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, m_str_eid)
        ' The active flag is not among the insert parameters, so its initial stored value is left
        ' to the procedure.
        m_db.AddInParameter(v_cmd_comando, "@p_accesosSamm", DbType.String, a_str_accesosSamm)
        m_db.AddInParameter(v_cmd_comando, "@p_accesosSamm_codigo", DbType.String, a_str_accesosSamm_codigo)
        m_db.AddInParameter(v_cmd_comando, "@p_direccionIP", DbType.String, a_str_direccionIP)
        m_db.AddInParameter(v_cmd_comando, "@p_esHijo", DbType.Boolean, a_bol_esHijo)
        m_db.AddInParameter(v_cmd_comando, "@p_esSalida", DbType.Boolean, a_bol_esSalida)
        m_db.AddInParameter(v_cmd_comando, "@p_edita", DbType.Boolean, a_bol_edita)
        ' The same user id is recorded as both creator and modifier.
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                v_dtr_dataReader = m_db.ExecuteReader(v_cmd_comando, p_trn)
            Else
                v_dtr_dataReader = m_db.ExecuteReader(v_cmd_comando)
            End If
            ' The procedure is expected to return the new row's id in a column named id.
            If v_dtr_dataReader.Read Then
                a_int_id = v_dtr_dataReader("id")
            Else
                v_str_result = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_str_result = ex.Message
        Finally
            If v_dtr_dataReader IsNot Nothing Then
                If Not v_dtr_dataReader.IsClosed Then
                    v_dtr_dataReader.Close()
                End If
            End If
        End Try
        Return v_str_result

    End Function

    ''' <summary>
    ''' Sends a_bol_active unconditionally, ignoring the snapshot. Errors come back as text prefixed
    ''' with the class and method names instead of being thrown.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String

        Dim strActivado As String = ""
        Dim v_cmd_comando As DbCommand = m_db.GetSqlStringCommand("act_gen_accesosSamm")
        Dim v_int_ejecuto As Integer
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(v_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                v_int_ejecuto = m_db.ExecuteNonQuery(v_cmd_comando, p_trn)
            Else
                v_int_ejecuto = m_db.ExecuteNonQuery(v_cmd_comando)
            End If
        Catch ex As Exception
            strActivado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return strActivado

    End Function
    ''' <summary>
    ''' Shared variant for callers that hold the id and flag as strings. CInt runs before the Try,
    ''' so a non-numeric id throws to the caller instead of being returned as text. p_trn is
    ''' required, but Nothing is accepted and runs without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String,
                                           p_bol_active As String,
                                           ByVal p_int_idUsuario As Integer,
                                           ByVal p_trn As DbTransaction) As String

        ' Creates its own connection object, because no instance field is available in a shared
        ' method.
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim strActivado As String = ""
        Dim v_cmd_comando As DbCommand = m_db.GetSqlStringCommand("act_gen_accesosSamm")
        Dim v_int_ejecuto As Integer
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only "0" maps to False; any other text, including "false" or "1", maps to True.
        m_db.AddInParameter(v_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                v_int_ejecuto = m_db.ExecuteNonQuery(v_cmd_comando, p_trn)
            Else
                v_int_ejecuto = m_db.ExecuteNonQuery(v_cmd_comando)
            End If
        Catch ex As Exception
            strActivado = " - f_strActivarXID : " + ex.Message
        End Try
        Return strActivado
    End Function
    Public Shared Function f_dttgen_accesosSammes(ByVal p_str_filtro As String,
                                               ByVal p_str_orden As String,
                                               ByVal p_str_campos As String,
                                               ByVal p_str_eid As String) As DataTable
        Dim v_dst_dataSet As New DataSet
        Dim v_cmd_comando As DbCommand
        Dim v_bd_objeto As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            v_cmd_comando = v_bd_objeto.GetSqlStringCommand("sel_gen_accesosSammes")
        Else
            v_cmd_comando = v_bd_objeto.GetSqlStringCommand("sel_gen_accesosSammes_m")
            v_bd_objeto.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        v_cmd_comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            v_bd_objeto.AddInParameter(v_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            v_bd_objeto.AddInParameter(v_cmd_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            v_bd_objeto.AddInParameter(v_cmd_comando, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            v_dst_dataSet = v_bd_objeto.ExecuteDataSet(v_cmd_comando)
            ' The first result table is renamed to gen_accesosSamm so that consumers find it under
            ' that name.
            v_dst_dataSet.Tables(0).TableName = "gen_accesosSamm"
            Return v_dst_dataSet.Tables(0)
        Catch ex As Exception
            ' Failures are rethrown with the function name prefixed, unlike the write methods,
            ' which return the text.
            Throw New Exception("f_dttgen_accesosSammes : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Chooses between the plain and _m list procedures on eid in the same way as
    ''' f_dttgen_accesosSammes, but takes no filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListagen_accesosSammes(ByVal p_str_eid As String) As DataTable
        Dim v_dst_dataSet As New DataSet
        Dim v_cmd_comando As DbCommand
        Dim v_bd_objeto As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            v_cmd_comando = v_bd_objeto.GetSqlStringCommand("lis_gen_accesosSammes")
        Else
            v_cmd_comando = v_bd_objeto.GetSqlStringCommand("lis_gen_accesosSammes_m")
            v_bd_objeto.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        Try
            v_dst_dataSet = v_bd_objeto.ExecuteDataSet(v_cmd_comando)
            v_dst_dataSet.Tables(0).TableName = "gen_accesosSamm"
            Return v_dst_dataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListagen_accesosSammes : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs reg_gen_accesosSamm_aux for the current a_int_id using the instance handle, and throws
    ''' a wrapped exception on failure.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim v_dst_dataSet As New DataSet
        Dim v_cmd_comando As DbCommand
        v_cmd_comando = m_db.GetSqlStringCommand("reg_gen_accesosSamm_aux")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        Try
            v_dst_dataSet = m_db.ExecuteDataSet(v_cmd_comando)
            If v_dst_dataSet.Tables.Count() = 1 AndAlso v_dst_dataSet.Tables(0).Rows.Count() = 1 Then

            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same procedure with the same three parameters as f_strInsertar_gen_accesosSamm_aux,
    ''' outside any transaction.
    ''' </summary>
    Public Function f_strActualizar_gen_accesosSamm_aux(ByVal p_str_uid As String,
                                            ByVal p_str_accesosSamm As String, ByVal p_str_accesosSamm_codigo As String) As String
        Dim v_dst_dataSet As New DataSet
        Dim v_str_result As String = ""
        Dim v_cmd_comando As DbCommand

        v_cmd_comando = m_db.GetSqlStringCommand("ins_gen_accesosSamm_aux")

        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_accesosSamm", DbType.String, p_str_accesosSamm)
        m_db.AddInParameter(v_cmd_comando, "@p_accesosSamm_codigo", DbType.String, p_str_accesosSamm_codigo)
        Try
            v_dst_dataSet = m_db.ExecuteDataSet(v_cmd_comando)
            ' The last result table is used because the procedure may return several result sets.
            ' The v_count value of its first row becomes the returned text. If that table has no
            ' rows, the resulting exception's message is returned instead.
            v_str_result = v_dst_dataSet.Tables(v_dst_dataSet.Tables.Count() - 1).Rows(0)("v_count")
            v_dst_dataSet.Dispose()
        Catch ex As Exception
            v_str_result = ex.Message
        End Try

        Return v_str_result
    End Function

    ''' <summary>
    ''' Calls ins_gen_accesosSamm_aux and returns the v_count value of the first row of the last
    ''' result table as text, or the exception message on failure. The caller cannot tell a count
    ''' from an error text except by its content.
    ''' </summary>
    Public Function f_strInsertar_gen_accesosSamm_aux(ByVal p_str_uid As String, ByVal p_str_accesosSamm As String, ByVal p_str_accesosSamm_codigo As String) As String
        Dim v_dst_dataSet As New DataSet
        Dim v_str_result As String = ""
        Dim v_cmd_comando As DbCommand

        v_cmd_comando = m_db.GetSqlStringCommand("ins_gen_accesosSamm_aux")

        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_accesosSamm", DbType.String, p_str_accesosSamm)
        m_db.AddInParameter(v_cmd_comando, "@p_accesosSamm_codigo", DbType.String, p_str_accesosSamm_codigo)
        Try
            v_dst_dataSet = m_db.ExecuteDataSet(v_cmd_comando)
            v_str_result = v_dst_dataSet.Tables(v_dst_dataSet.Tables.Count() - 1).Rows(0)("v_count")
            v_dst_dataSet.Dispose()
        Catch ex As Exception
            v_str_result = ex.Message
        End Try

        Return v_str_result
    End Function

End Class
End Namespace
