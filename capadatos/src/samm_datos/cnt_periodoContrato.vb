' Maps one period-contract row to an object and runs the stored procedures that load, insert,
' update, activate and list those rows. Callers edit the public a_ fields. The private m_ fields
' keep the values as loaded, so f_strActualizar can send only the columns that changed. Instance
' methods share the Database in m_db, which the constructors build. Shared methods create their
' own Database on each call. The loading constructor and the list methods throw wrapped
' exceptions, while write methods return the error message, with an empty string meaning success.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
<Serializable> Public Class cnt_periodoContrato

    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_periodoContrato As String = ""
    Public a_str_periodoContrato_codigo As String = ""

    ''' <summary>
    ''' Snapshot of the values as loaded; only the loading constructor sets these, and nothing after
    ''' a save refreshes them, so they keep the loaded values for later comparisons.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_periodoContrato As String = ""
    Private m_str_periodoContrato_codigo As String = ""
    ''' <summary>
    ''' Set by the loading constructor or by f_strInsertar and exposed only through the getters
    ''' below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent to every write procedure as the modifying user, and on insert also as the creating
    ''' user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' This is not serialized, so it is Nothing after deserialization. Only f_strInsertar and
    ''' f_strActualizar recreate it before use.
    ''' </summary>
    <NonSerialized> Private m_db As Database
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
    ''' Builds an empty object for a new record: fields keep their defaults (id 0, active True,
    ''' empty strings) until the caller fills the a_ fields and calls f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub

    ''' <summary>
    ''' Loads the row for p_id through reg_cnt_periodoContrato and copies each non-null column into
    ''' both the a_ and the m_ field, so the object starts with no pending changes.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim v_dtr_lector As SqlDataReader = Nothing
        Dim v_cmd_comando As DbCommand
        ' GetSqlStringCommand only receives the procedure name; setting CommandType to
        ' StoredProcedure on the next line is what makes it run as a procedure call.
        v_cmd_comando = m_db.GetSqlStringCommand("reg_cnt_periodoContrato")
        v_cmd_comando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, p_id)

        Try

            v_dtr_lector = m_db.ExecuteReader(v_cmd_comando)
            ' When no row matches, nothing is assigned and no error is raised, so the object keeps
            ' a_int_id = 0 and the default values.
            If v_dtr_lector.Read() Then
                ' A DBNull column is detected by its type name and skipped, leaving that field at
                ' its default instead of failing on the conversion.
                If v_dtr_lector("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = v_dtr_lector("id")
                    m_int_id = a_int_id
                End If
                If v_dtr_lector("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = v_dtr_lector("uid")
                End If
                If v_dtr_lector("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = v_dtr_lector("eid")
                End If
                If v_dtr_lector("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = v_dtr_lector("active")
                    m_bol_active = a_bol_active
                End If
                If v_dtr_lector("periodoContrato").GetType().ToString() <> "System.DBNull" Then
                    a_str_periodoContrato = v_dtr_lector("periodoContrato")
                    m_str_periodoContrato = a_str_periodoContrato
                End If
                If v_dtr_lector("periodoContrato_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_periodoContrato_codigo = v_dtr_lector("periodoContrato_codigo")
                    m_str_periodoContrato_codigo = a_str_periodoContrato_codigo
                End If

            End If

        Catch ex As Exception
            ' The reader is closed before rethrowing; the Finally block closes it again only if it
            ' is still open, so the double check is harmless.
            If v_dtr_lector IsNot Nothing Then
                If Not v_dtr_lector.IsClosed Then v_dtr_lector.Close()
            End If
            ' Only the message is carried over, prefixed with the class name; the original
            ' exception is not attached as an inner exception.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If v_dtr_lector IsNot Nothing Then
                If Not v_dtr_lector.IsClosed Then v_dtr_lector.Close()
            End If
        End Try
    End Sub


    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""
        Dim v_cmd_comando As DbCommand
        v_cmd_comando = m_db.GetSqlStringCommand("upd_cnt_periodoContrato")
        v_cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        ' Example: loaded active = True and the caller sets a_bol_active = False, so @p_active is
        ' added; if both are True the parameter is left out of the call entirely.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(v_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_periodoContrato <> m_str_periodoContrato Then
            m_db.AddInParameter(v_cmd_comando, "@p_periodoContrato", DbType.String, a_str_periodoContrato)
        End If
        If a_str_periodoContrato_codigo <> m_str_periodoContrato_codigo Then
            m_db.AddInParameter(v_cmd_comando, "@p_periodoContrato_codigo", DbType.String, a_str_periodoContrato_codigo)
        End If
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs on that transaction's connection, so it commits
            ' or rolls back together with the caller's other work.
            If p_trn IsNot Nothing Then
                v_int_resultado = m_db.ExecuteNonQuery(v_cmd_comando, p_trn)
            Else
                v_int_resultado = m_db.ExecuteNonQuery(v_cmd_comando)
            End If
        Catch ex As Exception
            ' The affected-row count is not examined; the caller only learns of failure through
            ' the returned exception message, and an empty string means no exception.
            v_str_resultado = ex.Message

        End Try

        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Inserts a new row from the a_ fields plus the given uid and eid, then reads the generated id
    ''' back into a_int_id.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim v_dtr_lector As SqlDataReader = Nothing
        Dim v_cmd_comando As DbCommand
        v_cmd_comando = m_db.GetSqlStringCommand("ins_cnt_periodoContrato")
        Dim v_str_resultado As String = ""
        ' uid and eid are stored on the object before the call, so the getters return them even if
        ' the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        v_cmd_comando.CommandType = CommandType.StoredProcedure 'ACA ASIGNAMOS EL TIPO DE COMANDO QUE EJECUTAREMOS
        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(v_cmd_comando, "@p_periodoContrato", DbType.String, a_str_periodoContrato)
        m_db.AddInParameter(v_cmd_comando, "@p_periodoContrato_codigo", DbType.String, a_str_periodoContrato_codigo)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ' The reader is cast to SqlDataReader, which requires the Database to be backed by
                ' the SQL Server provider.
                v_dtr_lector = DirectCast(m_db.ExecuteReader(v_cmd_comando, p_trn), SqlDataReader)
            Else
                v_dtr_lector = DirectCast(m_db.ExecuteReader(v_cmd_comando), SqlDataReader)
            End If
            ' The procedure must return a row with an id column; if it returns none, a fixed
            ' message is returned instead of an empty string. Only a_int_id is set here, and the
            ' m_ snapshot keeps its defaults.
            If v_dtr_lector.Read() Then
                a_int_id = v_dtr_lector("id")
            Else
                v_str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_str_resultado = ex.Message
        Finally
            If v_dtr_lector IsNot Nothing Then
                If Not v_dtr_lector.IsClosed Then v_dtr_lector.Close()
            End If
        End Try
        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Sends a_bol_active unconditionally, without comparing it to m_bol_active, and uses the
    ''' existing m_db as is.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""
        Dim v_cmd_comando As DbCommand
        v_cmd_comando = m_db.GetSqlStringCommand("act_cnt_periodoContrato")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(v_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                v_int_resultado = m_db.ExecuteNonQuery(v_cmd_comando, p_trn)
            Else
                v_int_resultado = m_db.ExecuteNonQuery(v_cmd_comando)
            End If
        Catch ex As Exception
            ' Unlike f_strActualizar, the returned message is prefixed with the class and method
            ' names.
            v_str_resultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try

        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Shared variant that activates or deactivates a row by id without loading it; the id and the
    ''' flag arrive as strings.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""
        Dim v_db As Database

        v_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_cmd_comando As DbCommand
        v_cmd_comando = v_db.GetSqlStringCommand("act_cnt_periodoContrato")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try block, so a non-numeric id throws to the caller instead of
        ' being returned as a message.
        v_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" maps to False; any other value, including "1", "" or "false",
        ' maps to True.
        v_db.AddInParameter(v_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        v_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                v_int_resultado = v_db.ExecuteNonQuery(v_cmd_comando, p_trn)
            Else
                v_int_resultado = v_db.ExecuteNonQuery(v_cmd_comando)
            End If
        Catch ex As Exception
            v_str_resultado = " - f_strActivarXID : " + ex.Message
        End Try

        Return v_str_resultado
    End Function

    Public Shared Function f_dttcnt_periodoContratos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim v_dts_datos As New DataSet
        Dim v_db As Database
        v_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_cmd_comando As DbCommand
        If p_str_eid = "" Then
            v_cmd_comando = v_db.GetSqlStringCommand("sel_cnt_periodoContratos")
        Else
            v_cmd_comando = v_db.GetSqlStringCommand("sel_cnt_periodoContratos_m")
            v_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        v_cmd_comando.CommandType = CommandType.StoredProcedure 'ACA ASIGNAMOS EL TIPO DE COMANDO QUE EJECUTAREMOS
        ' Empty filter, order or field strings are simply not sent, so the procedure receives only
        ' the parameters the caller supplied.
        If p_str_filtro <> "" Then
            v_db.AddInParameter(v_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            v_db.AddInParameter(v_cmd_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            v_db.AddInParameter(v_cmd_comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            v_dts_datos = v_db.ExecuteDataSet(v_cmd_comando)
            ' Only the first result set is returned, renamed for the caller; an empty DataSet
            ' makes Tables(0) throw, and that error is wrapped below.
            v_dts_datos.Tables(0).TableName = "cnt_periodoContrato"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcnt_periodoContratos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid-based procedure choice as the method above, but with no filter, order or field
    ''' parameters.
    ''' </summary>
    Public Shared Function f_dttListacnt_periodoContratos(p_str_eid As String) As DataTable
        Dim v_dts_datos As New DataSet
        Dim v_db As Database
        v_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_cmd_comando As DbCommand
        If p_str_eid = "" Then
            v_cmd_comando = v_db.GetSqlStringCommand("lis_cnt_periodoContratos")
        Else
            v_cmd_comando = v_db.GetSqlStringCommand("lis_cnt_periodoContratos_m")
            v_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        Try
            v_dts_datos = v_db.ExecuteDataSet(v_cmd_comando)
            v_dts_datos.Tables(0).TableName = "cnt_periodoContrato"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacnt_periodoContratos : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs the aux procedure for the current a_int_id on m_db; any failure is rethrown with the
    ''' class and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim v_dts_datos As New DataSet
        Dim v_cmd_comando As DbCommand
        v_cmd_comando = m_db.GetSqlStringCommand("reg_cnt_periodoContrato_aux")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd_comando)
            If v_dts_datos.Tables.Count = 1 Then
                If v_dts_datos.Tables(0).Rows.Count = 1 Then
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the contracts linked to this period by a_int_id, choosing the _m procedure variant
    ''' when eid is given.
    ''' </summary>
    Public Function f_dtt_contratos(p_str_eid As String) As DataTable
        Dim v_dts_datos As New DataSet
        Dim v_cmd_comando As DbCommand
        If p_str_eid = "" Then
            v_cmd_comando = m_db.GetSqlStringCommand("sel_cnt_contratosXperiodoContrato")
        Else
            v_cmd_comando = m_db.GetSqlStringCommand("sel_cnt_contratosXperiodoContrato_m")
            m_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id_periodoContrato", DbType.Int32, a_int_id)

        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd_comando)
            ' The result table is named after this class even though its rows are contracts.
            v_dts_datos.Tables(0).TableName = "cnt_periodoContrato"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttcontrato : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calls ins_cnt_periodoContrato_aux with the given uid and values;
    ''' f_strInsertar_cnt_periodoContrato_aux below calls the same procedure with the same
    ''' parameters.
    ''' </summary>
    Public Function f_strActualizar_cnt_periodoContrato_aux(ByVal p_str_uid As String, ByVal p_str_periodoContrato As String, p_str_periodoContrato_codigo As String) As String
        Dim v_dts_datos As New DataSet
        Dim v_str_resultado As String = ""
        Dim v_cmd_comando As DbCommand

        v_cmd_comando = m_db.GetSqlStringCommand("ins_cnt_periodoContrato_aux")
        v_cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_periodoContrato", DbType.String, p_str_periodoContrato)
        m_db.AddInParameter(v_cmd_comando, "@p_periodoContrato_codigo", DbType.String, p_str_periodoContrato_codigo)

        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd_comando)
            ' Reads v_count from the first row of the last result set, because the procedure may
            ' return several tables. An empty last table throws, and the catch returns that
            ' message instead, so a count and an error are both returned as plain strings.
            v_str_resultado = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0)("v_count")
            ' Dispose runs only on success; on error the DataSet is left for the garbage
            ' collector.
            v_dts_datos.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try

        Return v_str_resultado
    End Function

    Public Function f_strInsertar_cnt_periodoContrato_aux(ByVal p_str_uid As String, ByVal p_str_periodoContrato As String, p_str_periodoContrato_codigo As String) As String
        Dim v_dts_datos As New DataSet
        Dim v_str_resultado As String = ""
        Dim v_cmd_comando As DbCommand

        v_cmd_comando = m_db.GetSqlStringCommand("ins_cnt_periodoContrato_aux")
        v_cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_periodoContrato", DbType.String, p_str_periodoContrato)
        m_db.AddInParameter(v_cmd_comando, "@p_periodoContrato_codigo", DbType.String, p_str_periodoContrato_codigo)

        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd_comando)
            ' Same last-table v_count read as in the update variant, with the same handling of
            ' empty results and errors.
            v_str_resultado = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0)("v_count")
            v_dts_datos.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try

        Return v_str_resultado
    End Function

End Class
End Namespace
