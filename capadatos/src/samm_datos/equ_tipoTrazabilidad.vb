' Maps one traceability-type record to and from SQL Server stored procedures through an Enterprise
' Library Database object. Public a_ fields hold the values a caller edits, and private m_ fields
' keep the values last loaded, so an update sends only the columns that changed. An instance is
' built either empty, ready for f_strInsertar, or from an id, loaded through the second
' constructor. Shared methods create their own connection for activation by id and for listings,
' while instance methods reuse the one made in the constructor.
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
Public Class equ_tipoTrazabilidad
    ''' <summary>
    ''' Caller-editable values; insert, update and activation read these rather than the m_ copies.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_tipoTrazabilidad As String = ""
    Public a_str_tipoTrazabilidad_codigo As String = ""


    ''' <summary>
    ''' Baseline values copied from the database row in the loading constructor; f_strActualizar
    ''' compares each a_ field against its m_ partner to decide which parameters to send.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_tipoTrazabilidad As String = ""
    Private m_str_tipoTrazabilidad_codigo As String = ""
    ''' <summary>
    ''' uid and eid are set only by loading or by f_strInsertar, and are exposed read-only through
    ''' the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given at construction and sent as the modifying user (and as the creator on insert)
    ''' by every write.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Created in each constructor, so every instance method depends on one of them having run
    ''' first.
    ''' </summary>
    Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database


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
    ''' Builds an unloaded object: all fields keep their defaults, id 0 and active True, which suits
    ''' a later f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one record by id; if the procedure returns no row, the object stays at its defaults
    ''' and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim drr As SqlDataReader = Nothing
        Dim dcmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_tipoTrazabilidad")
        dcmd.CommandType = System.Data.CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dcmd, "@p_id", System.Data.DbType.Int32, p_id)
        Try
            drr = DirectCast(m_db.ExecuteReader(dcmd), SqlDataReader)
            ' Only the first row is read; any further rows are ignored.
            If drr.Read Then
                ' Each column is copied only when it is not DBNull, so a null column leaves the
                ' default value in both the a_ and m_ field.
                If drr.Item("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CInt(drr.Item("id"))
                    m_int_id = a_int_id
                End If
                If drr.Item("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CStr(drr.Item("uid"))
                If drr.Item("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CStr(drr.Item("eid"))
                If drr.Item("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CBool(drr.Item("active"))
                    m_bol_active = a_bol_active
                End If
                If drr.Item("tipoTrazabilidad").GetType().ToString() <> "System.DBNull" Then
                    a_str_tipoTrazabilidad = CStr(drr.Item("tipoTrazabilidad"))
                    m_str_tipoTrazabilidad = a_str_tipoTrazabilidad
                End If
                If drr.Item("tipoTrazabilidad_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_tipoTrazabilidad_codigo = CStr(drr.Item("tipoTrazabilidad_codigo"))
                    m_str_tipoTrazabilidad_codigo = a_str_tipoTrazabilidad_codigo
                End If

            End If
        Catch e As Exception
            ' Closes the reader before rethrowing; a column name missing from the result also
            ' lands here as an exception.
            If Not drr Is Nothing Then If Not drr.IsClosed Then drr.Close()
            ' The message gains the class name and "- New" as a prefix, and the original exception
            ' is not kept as inner exception.
            Throw New Exception(Me.GetType.Name + "- New   : " + e.Message)
        Finally
            If Not drr Is Nothing Then If Not drr.IsClosed Then drr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string on success or the exception message on failure, so callers test for
    ''' "" instead of catching.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim rowsAffected As Integer
        Dim strRes As String = ""
        Dim dcmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_equ_tipoTrazabilidad")
        dcmd.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(dcmd, "@p_id", System.Data.DbType.Int32, Me.a_int_id)
        ' A field is sent only when it differs from its loaded value; for example, loaded
        ' tipoTrazabilidad "A" changed to "B" with code untouched sends just @p_id,
        ' @p_tipoTrazabilidad and the user id.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dcmd, "@p_active", System.Data.DbType.Boolean, Me.a_bol_active)
        End If
        If a_str_tipoTrazabilidad <> m_str_tipoTrazabilidad Then
            m_db.AddInParameter(dcmd, "@p_tipoTrazabilidad", System.Data.DbType.String, Me.a_str_tipoTrazabilidad)
        End If
        If a_str_tipoTrazabilidad_codigo <> m_str_tipoTrazabilidad_codigo Then
            m_db.AddInParameter(dcmd, "@p_tipoTrazabilidad_codigo", System.Data.DbType.String, Me.a_str_tipoTrazabilidad_codigo)
        End If
        ' Always sent, whatever fields changed.
        m_db.AddInParameter(dcmd, "@p_id_usuario_Modifico", System.Data.DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins it; without one it runs on its own connection.
            If Not p_trn Is Nothing Then
                rowsAffected = m_db.ExecuteNonQuery(dcmd, p_trn)
            Else
                rowsAffected = m_db.ExecuteNonQuery(dcmd)
            End If
        Catch ex As Exception
            ' Unlike the other writers, the message carries no method prefix.
            strRes = ex.Message
        End Try
        Return strRes
    End Function

    'copia el objeto en la base de datos
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        ' Sends uid, eid, both text fields and the user id as creator and modifier; active is not
        ' sent, and the new id comes back as a result row.
        Dim drr As SqlDataReader = Nothing
        Dim strRes As String = ""
        Dim dcmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_tipoTrazabilidad")
        ' Stored before execution, so they remain on the object even if the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dcmd.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(dcmd, "@p_uid", System.Data.DbType.String, Me.m_str_uid)
        m_db.AddInParameter(dcmd, "@p_eid", System.Data.DbType.String, Me.m_str_eid)
        m_db.AddInParameter(dcmd, "@p_tipoTrazabilidad", System.Data.DbType.String, Me.a_str_tipoTrazabilidad)
        m_db.AddInParameter(dcmd, "@p_tipoTrazabilidad_codigo", System.Data.DbType.String, Me.a_str_tipoTrazabilidad_codigo)
        m_db.AddInParameter(dcmd, "@p_id_usuario_creo", System.Data.DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dcmd, "@p_id_usuario_modifico", System.Data.DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                drr = DirectCast(m_db.ExecuteReader(dcmd, p_trn), SqlDataReader)
            Else
                drr = DirectCast(m_db.ExecuteReader(dcmd), SqlDataReader)
            End If
            ' The first row's id column becomes a_int_id, letting later update, activation and
            ' child queries target the new record.
            If drr.Read Then
                a_int_id = CInt(drr.Item("id"))
            Else
                ' No row returned is reported as a failure message rather than an exception.
                strRes = "No se insertó el registro"
            End If
        Catch ex As Exception
            strRes = ex.Message
        Finally
            If Not drr Is Nothing Then If Not drr.IsClosed Then drr.Close()
        End Try
        Return strRes
    End Function

    'activa o desactiva el objeto en la base de datos
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        ' Sends id, the current a_bol_active and the user id, whether or not active changed;
        ' returns "" or a prefixed error message.
        Dim rowsAffected As Integer
        Dim strRes As String = ""
        Dim dcmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_equ_tipoTrazabilidad")
        dcmd.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(dcmd, "@p_id", System.Data.DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(dcmd, "@p_active", System.Data.DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(dcmd, "@p_id_usuario_modifico", System.Data.DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                rowsAffected = m_db.ExecuteNonQuery(dcmd, p_trn)
            Else
                rowsAffected = m_db.ExecuteNonQuery(dcmd)
            End If

        Catch ex As Exception
            strRes = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return strRes
    End Function

    ''' <summary>
    ''' Shared variant for callers holding only string values; CInt on the id runs outside the Try,
    ''' so a non-numeric id such as "abc" throws instead of returning a message.
    ''' </summary>
    Public Overloads Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
        Dim rowsAffected As Integer
        Dim strRes As String = ""
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dcmd As System.Data.Common.DbCommand = db.GetSqlStringCommand("act_equ_tipoTrazabilidad")
        dcmd.CommandType = System.Data.CommandType.StoredProcedure
        db.AddInParameter(dcmd, "@p_id", System.Data.DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive; "1", "" or "false" all become True.
        db.AddInParameter(dcmd, "@p_active", System.Data.DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dcmd, "@p_id_usuario_modifico", System.Data.DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                rowsAffected = db.ExecuteNonQuery(dcmd, p_trn)
            Else
                rowsAffected = db.ExecuteNonQuery(dcmd)
            End If

        Catch ex As Exception
            ' Without an instance, the prefix omits the class name.
            strRes = " - f_strActivarXID : " + ex.Message
        End Try
        Return strRes
    End Function

    'devuelve una tabla con los objetos de la base de datos
    Public Overloads Shared Function f_dttequ_tipoTrazabilidades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        ' Returns the first result set, renamed; an empty eid selects the procedure without
        ' @p_eid, any other value the _m variant that receives it.
        Dim ds As New DataSet
        Dim dcmd As System.Data.Common.DbCommand
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            dcmd = db.GetSqlStringCommand("sel_equ_tipoTrazabilidades")
        Else
            dcmd = db.GetSqlStringCommand("sel_equ_tipoTrazabilidades_m")
            db.AddInParameter(dcmd, "@p_eid", System.Data.DbType.String, p_str_eid)
        End If

        dcmd.CommandType = System.Data.CommandType.StoredProcedure
        ' Filter, order and field list are passed only when non-empty, leaving the procedure's own
        ' defaults in force otherwise.
        If p_str_filtro <> "" Then db.AddInParameter(dcmd, "@p_filtro", System.Data.DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dcmd, "@p_orden", System.Data.DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dcmd, "@p_campos", System.Data.DbType.String, p_str_campos)
        Try
            ds = db.ExecuteDataSet(dcmd)
            ' Renaming the table gives callers a fixed name, for example when the table is added
            ' to another DataSet.
            ds.Tables(0).TableName = "equ_tipoTrazabilidad"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttequ_tipoTrazabilidades : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same eid-based choice of procedure as the method above, but with no filter, order or field
    ''' parameters.
    ''' </summary>
    Public Overloads Shared Function f_dttListaequ_tipoTrazabilidades(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dcmd As System.Data.Common.DbCommand
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            dcmd = db.GetSqlStringCommand("lis_equ_tipoTrazabilidades")
        Else
            dcmd = db.GetSqlStringCommand("lis_equ_tipoTrazabilidades_m")
            db.AddInParameter(dcmd, "@p_eid", System.Data.DbType.String, p_str_eid)
        End If
        dcmd.CommandType = System.Data.CommandType.StoredProcedure

        Try
            ds = db.ExecuteDataSet(dcmd)
            ds.Tables(0).TableName = "equ_tipoTrazabilidad"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaequ_tipoTrazabilidades : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the auxiliary procedure for the current a_int_id; a result of exactly one table with
    ''' one row is checked, and errors are rethrown with a prefix.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        Dim dcmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_tipoTrazabilidad_aux")
        dcmd.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(dcmd, "@p_id", System.Data.DbType.Int32, Me.a_int_id)
        Try
            ds = m_db.ExecuteDataSet(dcmd)
            If ds.Tables.Count = 1 Then
                If ds.Tables(0).Rows.Count = 1 Then

                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Lists traceability records belonging to this type by a_int_id, so the object must be loaded
    ''' or inserted first; eid picks the procedure variant as in the listings.
    ''' </summary>
    Public Function f_dtt_trazabilidades(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dcmd As System.Data.Common.DbCommand
        If p_str_eid = "" Then
            dcmd = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXtipoTrazabilidad")
        Else
            dcmd = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXtipoTrazabilidad_m")
            m_db.AddInParameter(dcmd, "@p_eid", System.Data.DbType.String, p_str_eid)
        End If
        dcmd.CommandType = System.Data.CommandType.StoredProcedure
        ' Added after the eid parameter in both branches, so it is present in either case.
        m_db.AddInParameter(dcmd, "@p_id_tipoTrazabilidad", System.Data.DbType.Int32, Me.a_int_id)
        Try
            ds = m_db.ExecuteDataSet(dcmd)
            ' The returned table carries the same name as the type listings.
            ds.Tables(0).TableName = "equ_tipoTrazabilidad"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dtttrazabilidad : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the v_count value of the first row of the last result set, as text.
    ''' </summary>
    Public Function f_strActualizar_equ_tipoTrazabilidad_aux(ByVal p_str_uid As String, ByVal p_str_tipoTrazabilidad As String, ByVal p_str_tipoTrazabilidad_codigo As String) As String
        Dim ds As New DataSet
        Dim res As String = ""
        Dim dcmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_tipoTrazabilidad_aux")
        dcmd.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(dcmd, "@p_uid", System.Data.DbType.String, p_str_uid)
        m_db.AddInParameter(dcmd, "@p_tipoTrazabilidad", System.Data.DbType.String, p_str_tipoTrazabilidad)
        m_db.AddInParameter(dcmd, "@p_tipoTrazabilidad_codigo", System.Data.DbType.String, p_str_tipoTrazabilidad_codigo)
        Try
            ds = m_db.ExecuteDataSet(dcmd)
            ' If that last table has no rows, Rows(0) throws and the catch returns the message
            ' instead.
            res = CStr(ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count"))
            ds.Dispose()
        Catch ex As Exception
            ' Errors and counts both come back as strings, so callers must tell them apart by
            ' content.
            res = ex.Message
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Same call and result handling as the method above: v_count as text on success, the exception
    ''' message on failure.
    ''' </summary>
    Public Function f_strInsertar_equ_tipoTrazabilidad_aux(ByVal p_str_uid As String, ByVal p_str_tipoTrazabilidad As String, ByVal p_str_tipoTrazabilidad_codigo As String) As String
        Dim ds As New DataSet
        Dim res As String = ""
        Dim dcmd As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_tipoTrazabilidad_aux")
        dcmd.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(dcmd, "@p_uid", System.Data.DbType.String, p_str_uid)
        m_db.AddInParameter(dcmd, "@p_tipoTrazabilidad", System.Data.DbType.String, p_str_tipoTrazabilidad)
        m_db.AddInParameter(dcmd, "@p_tipoTrazabilidad_codigo", System.Data.DbType.String, p_str_tipoTrazabilidad_codigo)
        Try
            ds = m_db.ExecuteDataSet(dcmd)
            ' The DataSet is disposed only on this success path.
            res = CStr(ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count"))
            ds.Dispose()
        Catch ex As Exception
            res = ex.Message
        End Try
        Return res
    End Function

End Class
End Namespace
