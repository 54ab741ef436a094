' Maps a report field type record to an object and back through stored procedures called via an
' Enterprise Library Database. To create a record, construct with just the user id, fill the a_
' fields, then call f_strInsertar. To change one, construct with a record id plus user id, which
' loads the row, then edit the a_ fields and call f_strActualizar or f_strActivar. Each write can
' join a caller's DbTransaction and returns an error message, which is empty on success. Loading
' and listing methods throw wrapped exceptions instead. The Shared methods build their own
' Database and need no instance.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports capadatos
Namespace capadatos.samm_datos
<Serializable()> _
Public Class rep_tipoCampoReporte
    ''' <summary>
    ''' The a_ fields are the public working values. The m_ fields below keep the values as last loaded or updated,
    ''' and f_strActualizar compares the two sets to decide which columns to send.
    ''' </summary>
    Public a_int_id As Int32 = 0
    ''' <summary>
    ''' These defaults are what a new object inserts and what a loaded object keeps for any column
    ''' returned as DBNull.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_tipoCampoReporte As String = ""
    Public a_str_tipoCampoReporte_codigo As String = ""
    'propiedades modificadas
    Private m_int_id As Int32 = 0
    Private m_bol_active As Boolean = True
    Private m_str_tipoCampoReporte As String = ""
    Private m_str_tipoCampoReporte_codigo As String = ""
    'campos de auditoria
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set once by the constructor. It is sent as the modifying user on every write and also as the
    ''' creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Int32 = 0
    ''' <summary>
    ''' The Database is not serialized, so it is Nothing after deserialization. f_strInsertar,
    ''' f_strActualizar, f_strActivar and f_dtt_campoReportes recreate it when it is Nothing.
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
    ''' Opens no row and leaves every field at its default, so this form is meant for building a
    ''' record to pass to f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row by id. If the procedure returns no row, Read is False and nothing is raised,
    ''' so the object keeps its defaults and a_int_id stays 0. A caller can test a_int_id to tell
    ''' whether a row was found.
    ''' </summary>
    Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim dtrAux As SqlDataReader = Nothing
        Dim dbcComando As DbCommand = Nothing
        dbcComando = m_db.GetSqlStringCommand("reg_rep_tipoCampoReporte")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)
        Try
            dtrAux = m_db.ExecuteReader(dbcComando)
            If (dtrAux.Read) Then
                ' A DBNull column is skipped for both the a_ and m_ copies, so the pair still
                ' match and f_strActualizar will not send that column unless the caller changes
                ' it.
                If (dtrAux.Item("id").GetType().ToString <> "System.DBNull") Then
                    ' The Object from the reader is converted implicitly. A value that cannot
                    ' convert raises an exception, which reaches the Catch below.
                    a_int_id = dtrAux.Item("id")
                    m_int_id = a_int_id
                End If
                If (dtrAux.Item("uid").GetType().ToString <> "System.DBNull") Then
                    m_str_uid = dtrAux.Item("uid")
                End If
                If (dtrAux.Item("eid").GetType().ToString <> "System.DBNull") Then
                    m_str_eid = dtrAux.Item("eid")
                End If

                If (dtrAux.Item("active").GetType().ToString <> "System.DBNull") Then
                    a_bol_active = dtrAux.Item("active")
                    m_bol_active = a_bol_active
                End If
                If (dtrAux.Item("tipoCampoReporte").GetType().ToString <> "System.DBNull") Then
                    a_str_tipoCampoReporte = dtrAux.Item("tipoCampoReporte")
                    m_str_tipoCampoReporte = a_str_tipoCampoReporte
                End If
                If (dtrAux.Item("tipoCampoReporte_codigo").GetType().ToString <> "System.DBNull") Then
                    a_str_tipoCampoReporte_codigo = dtrAux.Item("tipoCampoReporte_codigo")
                    m_str_tipoCampoReporte_codigo = a_str_tipoCampoReporte_codigo
                End If

            End If

        Catch ex As Exception
            ' The reader is closed here and again in Finally. The IsClosed test makes the second
            ' close a no-op. Only the message text is carried into the new exception, prefixed
            ' with the type name.
            If dtrAux IsNot Nothing Then
                If Not dtrAux.IsClosed Then
                    dtrAux.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If dtrAux IsNot Nothing Then
                If Not dtrAux.IsClosed Then
                    dtrAux.Close()
                End If
            End If
        End Try

    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String

        Dim dbcComando As DbCommand = Nothing
        Dim intRegistrosActualizados As Int32
        Dim strError As String = ""
        If m_db Is Nothing Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        End If
        dbcComando = m_db.GetSqlStringCommand("upd_rep_tipoCampoReporte")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        If (a_bol_active <> m_bol_active) Then
            m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If (a_str_tipoCampoReporte <> m_str_tipoCampoReporte) Then
            m_db.AddInParameter(dbcComando, "@p_tipoCampoReporte", DbType.String, a_str_tipoCampoReporte)
        End If
        If (a_str_tipoCampoReporte_codigo <> m_str_tipoCampoReporte_codigo) Then
            m_db.AddInParameter(dbcComando, "@p_tipoCampoReporte_codigo", DbType.String, a_str_tipoCampoReporte_codigo)
        End If
        m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                intRegistrosActualizados = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intRegistrosActualizados = m_db.ExecuteNonQuery(dbcComando)
            End If
            ' The baseline moves only after ExecuteNonQuery returns, so after an exception the
            ' same columns are sent again on retry. The affected-row count is not checked, so a
            ' call matching zero rows still resets the baseline.
            m_bol_active = a_bol_active
            m_str_tipoCampoReporte = a_str_tipoCampoReporte
            m_str_tipoCampoReporte_codigo = a_str_tipoCampoReporte_codigo

        Catch ex As Exception
            ' Errors come back as the message string rather than as an exception, so callers must
            ' test for a non-empty result.
            strError = ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' a_bol_active is not sent, so the active state of a new row is left to the procedure. The new
    ''' id is read from the "id" column of the first row the procedure returns.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        End If

        Dim dtrAux As SqlDataReader = Nothing
        Dim dbcComando As DbCommand = Nothing
        Dim intRegistrosInsertados As Int32
        dbcComando = m_db.GetSqlStringCommand("ins_rep_tipoCampoReporte")
        Dim strError As String = ""
        ' The audit values are stored before the command runs, so the object keeps them even when
        ' the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(dbcComando, "@p_tipoCampoReporte", DbType.String, a_str_tipoCampoReporte)
        m_db.AddInParameter(dbcComando, "@p_tipoCampoReporte_codigo", DbType.String, a_str_tipoCampoReporte_codigo)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dtrAux = m_db.ExecuteReader(dbcComando, p_trn)
            Else
                dtrAux = m_db.ExecuteReader(dbcComando)
            End If
            If (dtrAux.Read) Then
                ' Only a_int_id is set here, while the m_ baseline keeps its earlier values. For
                ' example, after inserting with a_str_tipoCampoReporte = "X" on an object built by
                ' the one-argument constructor, the baseline is still "", so a later
                ' f_strActualizar sends @p_tipoCampoReporte again.
                a_int_id = dtrAux.Item("id")
            Else
                ' A procedure that returns no row produces this fixed message instead of an
                ' exception.
                strError = "No se insertó el registro"
            End If
        Catch ex As Exception
            strError = ex.Message
        Finally
            If dtrAux IsNot Nothing Then
                If Not dtrAux.IsClosed Then
                    dtrAux.Close()
                End If
            End If

        End Try
        Return strError
    End Function
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim dbcComando As DbCommand = Nothing
        Dim intRegistrosActualizados As Int32
        Dim strError As String = ""
        If m_db Is Nothing Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        End If
        dbcComando = m_db.GetSqlStringCommand("act_rep_tipoCampoReporte")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                intRegistrosActualizados = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intRegistrosActualizados = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strError = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Takes the id and active flag as strings. The CInt conversion and parameter setup run before
    ''' the Try, so a non-numeric id throws to the caller instead of being returned as a message.
    ''' p_trn must be passed but may be Nothing, which runs the command on its own.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Int32, ByVal p_trn As System.Data.Common.DbTransaction) As String
        Dim dbcComando As DbCommand = Nothing
        Dim intRegistrosActualizados As Int32
        Dim strError As String = ""
        Dim m_db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        dbcComando = m_db.GetSqlStringCommand("act_rep_tipoCampoReporte")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" gives False. Any other value, including "" or "false", gives
        ' True.
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                intRegistrosActualizados = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intRegistrosActualizados = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strError = " - f_strActivarXID : " & ex.Message
        End Try
        Return strError
    End Function

    Public Shared Function f_dttrep_tipoCampoReportes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dtsAux As New DataSet
        Dim dbcComando As DbCommand
        Dim m_db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("sel_rep_tipoCampoReportes")
        Else
            dbcComando = m_db.GetSqlStringCommand("sel_rep_tipoCampoReportes_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            m_db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            m_db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            m_db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            dtsAux = m_db.ExecuteDataSet(dbcComando)
            dtsAux.Tables( _
            0).TableName = "rep_tipoCampoReporte"
            Return dtsAux.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttrep_tipoCampoReportes : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same eid-based choice between the plain and _m procedures as
    ''' f_dttrep_tipoCampoReportes, but takes no filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListarep_tipoCampoReportes(ByVal p_str_eid As String) As DataTable
        Dim dtsAux As New DataSet
        Dim dbcComando As DbCommand
        Dim m_db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("lis_rep_tipoCampoReportes")
        Else
            dbcComando = m_db.GetSqlStringCommand("lis_rep_tipoCampoReportes_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcComando.CommandType = CommandType.StoredProcedure
        Try
            dtsAux = m_db.ExecuteDataSet(dbcComando)
            dtsAux.Tables( _
            0).TableName = "rep_tipoCampoReporte"
            Return dtsAux.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListarep_tipoCampoReportes : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the _aux procedure for a_int_id and copies nothing from its result into the object. A
    ''' failure is rethrown with the type name and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsAux As New DataSet
        Dim dbcComando As DbCommand
        dbcComando = m_db.GetSqlStringCommand("reg_rep_tipoCampoReporte_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        Try
            dtsAux = m_db.ExecuteDataSet(dbcComando)
            If (dtsAux.Tables.Count = 1) Then
                If (dtsAux.Tables(0).Rows.Count = 1) Then

                End If

            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Lists the campoReporte rows linked to this object through a_int_id, so the object needs a
    ''' loaded or inserted id first. With a_int_id at 0 the procedure is queried for id 0. It
    ''' chooses the procedure by p_str_eid the same way the Shared list methods do.
    ''' </summary>
    Public Function f_dtt_campoReportes(ByVal p_str_eid As String) As DataTable
        Dim dtsAux As New DataSet
        Dim dbcComando As DbCommand
        If m_db Is Nothing Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        End If
        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("sel_rep_campoReportesXtipoCampoReporte")
        Else
            dbcComando = m_db.GetSqlStringCommand("sel_rep_campoReportesXtipoCampoReporte_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id_tipoCampoReporte", DbType.Int32, a_int_id)
        Try
            dtsAux = m_db.ExecuteDataSet(dbcComando)
            ' Gets the same table name as the Shared list methods, so any code that looks tables
            ' up by name sees both results as rep_tipoCampoReporte.
            dtsAux.Tables(0).TableName = "rep_tipoCampoReporte"
            Return dtsAux.Tables(0)
        Catch ex As Exception
            Throw New Exception( _
            Me.GetType.Name & " - f_dttcampoReporte : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs ins_rep_tipoCampoReporte_aux and reads "v_count" from the first row of the last result
    ''' table, converting it to the returned string. On any failure, including a last table with no
    ''' rows, the exception message is returned instead. The return value is therefore either that
    ''' count or an error text.
    ''' </summary>
    Public Function f_strActualizar_rep_tipoCampoReporte_aux(ByVal p_str_uid As String, ByVal p_str_tipoCampoReporte As String, ByVal p_str_tipoCampoReporte_codigo As String) As String
        Dim dtsAux As New DataSet
        Dim str_Error As String = ""
        Dim dbcComando As DbCommand
        dbcComando = m_db.GetSqlStringCommand("ins_rep_tipoCampoReporte_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_tipoCampoReporte", DbType.String, p_str_tipoCampoReporte)
        m_db.AddInParameter(dbcComando, "@p_tipoCampoReporte_codigo", DbType.String, p_str_tipoCampoReporte_codigo)
        Try
            dtsAux = m_db.ExecuteDataSet(dbcComando)
            str_Error = dtsAux.Tables(dtsAux.Tables.Count - 1).Rows(0)("v_count")
            dtsAux.Dispose()
        Catch ex As Exception
            str_Error = ex.Message
        End Try
        Return str_Error
    End Function
    ''' <summary>
    ''' Calls the same procedure with the same three parameters as
    ''' f_strActualizar_rep_tipoCampoReporte_aux, and returns either the "v_count" value or an
    ''' exception message in the same way.
    ''' </summary>
    Public Function f_strInsertar_rep_tipoCampoReporte_aux(ByVal p_str_uid As String, ByVal p_str_tipoCampoReporte As String, ByVal p_str_tipoCampoReporte_codigo As String) As String
        Dim dtsAux As New DataSet
        Dim str_Error As String = ""
        Dim dbcComando As DbCommand
        dbcComando = m_db.GetSqlStringCommand("ins_rep_tipoCampoReporte_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_tipoCampoReporte", DbType.String, p_str_tipoCampoReporte)
        m_db.AddInParameter(dbcComando, "@p_tipoCampoReporte_codigo", DbType.String, p_str_tipoCampoReporte_codigo)
        Try
            dtsAux = m_db.ExecuteDataSet(dbcComando)
            str_Error = dtsAux.Tables(dtsAux.Tables.Count - 1).Rows(0)("v_count")
            dtsAux.Dispose()
        Catch ex As Exception
            str_Error = ex.Message
        End Try
        Return str_Error
    End Function
End Class
End Namespace
