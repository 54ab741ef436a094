Imports System
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Namespace capadatos.samm_datos
''' <summary>
''' Data access for one issued certificate (certificate value) of a configuration: its issue date and the name of its file.
''' </summary>
<Serializable()> _
Public Class equ_certificadoValor

    ''' <summary>
    ''' Editable values. f_strActualizar sends only the ones that differ from the matching m_ field.
    ''' </summary>
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Public values that callers edit. The loading constructor copies each non-null column into
    ''' both an a_ field and its m_ twin. A column that is null, or a row that is missing, leaves
    ''' both at these defaults.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_certificadoValor As String = ""
    Public a_str_certificadoValor_codigo As String = ""
    Public a_int_id_certificadoConfiguracion As Integer = 0
    Public a_dat_fecha_fh As Date = #1/1/1900#
    Public a_str_certificado_archivo As String = ""

    ''' <summary>
    ''' Values as read by the loading constructor.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_certificadoValor As String = ""
    Private m_str_certificadoValor_codigo As String = ""
    Private m_int_id_certificadoConfiguracion As Integer = 0
    Private m_dat_fecha_fh As Date = #1/1/1900#
    Private m_str_certificado_archivo As String = ""
    ''' <summary>
    ''' Filled either by the loading constructor from the row or by f_strInsertar from its
    ''' arguments. They can be read only through f_str_getUid and f_str_getEid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not serialized, so it is Nothing after deserialization. Only f_strInsertar rebuilds it; the
    ''' other instance methods use it as it is.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

    Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function

    Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function

    ''' <summary>
    ''' For a new record. The user id is later sent as creator and as modifier.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Reads nothing from the database. Every a_ and m_ field starts at its declared default.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with id p_id. If no row comes back, every field keeps its default and a_int_id
    ''' stays 0.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        ' Starts as Nothing so the Finally block can tell whether ExecuteReader ever returned a
        ' reader before closing it.
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As Common.DbCommand

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        cmd = m_db.GetSqlStringCommand("reg_equ_certificadoValor")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

        Try
            dr = m_db.ExecuteReader(cmd)
            ' Only the first row is read. Any further rows returned by reg_equ_certificadoValor
            ' are ignored.
            If dr.Read Then

                ' Each column is tested for DBNull by its type name before assignment. A null
                ' column leaves the a_ and m_ pair equal, so that field is not sent by a later
                ' f_strActualizar unless the caller changes it.
                If dr("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = dr("id")
                    m_int_id = a_int_id
                End If

                ' uid and eid have no a_ field. They go only into the private copies exposed by
                ' the getters.
                If dr("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = dr("uid")
                End If

                If dr("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = dr("eid")
                End If

                If dr("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = dr("active")
                    m_bol_active = a_bol_active
                End If

                If dr("certificadoValor").GetType.ToString <> "System.DBNull" Then
                    a_str_certificadoValor = dr("certificadoValor")
                    m_str_certificadoValor = a_str_certificadoValor
                End If

                If dr("certificadoValor_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_certificadoValor_codigo = dr("certificadoValor_codigo")
                    m_str_certificadoValor_codigo = a_str_certificadoValor_codigo
                End If

                If dr("id_certificadoConfiguracion").GetType.ToString <> "System.DBNull" Then
                    a_int_id_certificadoConfiguracion = dr("id_certificadoConfiguracion")
                    m_int_id_certificadoConfiguracion = a_int_id_certificadoConfiguracion
                End If

                If dr("fecha_fh").GetType.ToString <> "System.DBNull" Then
                    a_dat_fecha_fh = dr("fecha_fh")
                    m_dat_fecha_fh = a_dat_fecha_fh
                End If

                If dr("certificado_archivo").GetType.ToString <> "System.DBNull" Then
                    a_str_certificado_archivo = dr("certificado_archivo")
                    m_str_certificado_archivo = a_str_certificado_archivo
                End If

            End If

        Catch ex As System.Exception
            ' Any failure here is rethrown with the class name prefixed. The reader is still
            ' closed by Finally first, so a failed load does not leave it open.
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" when the command ran without an exception, otherwise the bare exception message.
    ''' The affected row count in li_resultado is not checked, so an id that matches no row also
    ''' yields "".
    ''' </summary>
    Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim li_resultado As Integer
        Dim msj_error As String = ""
        Dim cmd As Common.DbCommand
        cmd = m_db.GetSqlStringCommand("upd_equ_certificadoValor")
        cmd.CommandType = CommandType.StoredProcedure

        ' The id is always sent and is never compared with m_int_id, so the row to update is
        ' whatever a_int_id holds at call time.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)

        ' Each optional parameter is added only when its value changed.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If a_str_certificadoValor <> m_str_certificadoValor Then
            m_db.AddInParameter(cmd, "@p_certificadoValor", DbType.String, Me.a_str_certificadoValor)
        End If
        If a_str_certificadoValor_codigo <> m_str_certificadoValor_codigo Then
            m_db.AddInParameter(cmd, "@p_certificadoValor_codigo", DbType.String, Me.a_str_certificadoValor_codigo)
        End If
        If a_int_id_certificadoConfiguracion <> m_int_id_certificadoConfiguracion Then
            m_db.AddInParameter(cmd, "@p_id_certificadoConfiguracion", DbType.Int32, Me.a_int_id_certificadoConfiguracion)
        End If
        ' Dates are compared by value, so re-assigning the same date sends nothing.
        If a_dat_fecha_fh <> m_dat_fecha_fh Then
            m_db.AddInParameter(cmd, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
        End If
        If a_str_certificado_archivo <> m_str_certificado_archivo Then
            m_db.AddInParameter(cmd, "@p_certificado_archivo", DbType.String, Me.a_str_certificado_archivo)
        End If

        ' The modifier is sent on every call, even when no field changed and only @p_id goes with
        ' it.
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command joins it and the caller commits or rolls back.
            ' Without one it runs on its own.
            If p_trn IsNot Nothing Then
                li_resultado = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_resultado = m_db.ExecuteNonQuery(cmd)
            End If

        Catch ex As Exception
            msj_error = ex.Message
        End Try

        Return msj_error
    End Function

    ''' <summary>
    ''' Inserts all editable fields except active and sets a_int_id from the "id" column of the
    ''' first returned row. Returns "" on success, otherwise a message.
    ''' </summary>
    Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As Common.DbCommand
        ' Rebuilds the handle lost after deserialization. f_strActualizar and f_strActivar do not
        ' do this.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("ins_equ_certificadoValor")
        Dim msj_error As String = ""

        ' Stored before the command runs, so they stay set even if the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(cmd, "@p_certificadoValor", DbType.String, Me.a_str_certificadoValor)
        m_db.AddInParameter(cmd, "@p_certificadoValor_codigo", DbType.String, Me.a_str_certificadoValor_codigo)
        m_db.AddInParameter(cmd, "@p_id_certificadoConfiguracion", DbType.Int32, Me.a_int_id_certificadoConfiguracion)
        m_db.AddInParameter(cmd, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
        m_db.AddInParameter(cmd, "@p_certificado_archivo", DbType.String, Me.a_str_certificado_archivo)

        ' The same user is recorded as creator and as modifier.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                dr = m_db.ExecuteReader(cmd, p_trn)
            Else
                dr = m_db.ExecuteReader(cmd)
            End If
            ' The new id is read from the "id" column of the first row only. No row at all
            ' produces the fixed message instead of an exception.
            If dr.Read Then
                ' Only a_int_id is updated. The m_ copies keep their earlier values, so a later
                ' f_strActualizar on this object compares against those.
                a_int_id = dr("id")
            Else
                msj_error = "No se insertó el registro"
            End If

        Catch ex As Exception
            msj_error = ex.Message
        Finally
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try

        Return msj_error
    End Function

    ''' <summary>
    ''' Sends a_bol_active whether or not it changed. Errors come back as a message prefixed with
    ''' the class and method name.
    ''' </summary>
    Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        ' Unlike f_strActualizar, the error message here carries the class and method name. As
        ' there, the row count is not checked.
        Dim li_resultado As Integer
        Dim msj_error As String = ""
        Dim cmd As Common.DbCommand
        cmd = m_db.GetSqlStringCommand("act_equ_certificadoValor")
        cmd.CommandType = CommandType.StoredProcedure

        ' The three parameters are always sent, with a_int_id choosing the row and a_bol_active
        ' the new state.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                li_resultado = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_resultado = m_db.ExecuteNonQuery(cmd)
            End If

        Catch ex As Exception
            msj_error = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try

        Return msj_error

    End Function

    Shared Function f_dttequ_certificadoValores(p_str_filtro As String, p_str_orden As String, p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim db As Database
        Dim cmd As Common.DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_equ_certificadoValores")
        Else
            cmd = db.GetSqlStringCommand("sel_equ_certificadoValores_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        ' Empty filter, order or fields are not sent, which leaves the procedure's defaults in
        ' effect.
        If p_str_filtro <> "" Then
            db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ds = db.ExecuteDataSet(cmd)
            ' Only the first table is returned, renamed equ_certificadoValor. Failures are
            ' rethrown with the function name prefixed to the message.
            ds.Tables(0).TableName = "equ_certificadoValor"
            Return (ds.Tables(0))
        Catch ex As Exception
            Throw New Exception("f_dttequ_certificadoValores : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The configurations of the rows p_str_idsObjeto (ids joined by commas) of the table, each with its
    ''' certificate and its latest value (issue date, due date, days left and state).
    ''' </summary>
    Shared Function f_dtt_consultarCertificadoValores(ByVal p_str_tabla As String, ByVal p_str_idsObjeto As String, ByVal p_str_eid As String) As DataTable

        ' Unlike the list function, all three parameters are always added, even when a string is
        ' empty.
        Dim ds As New DataSet
        Dim db As Database
        Dim cmd As Common.DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' The procedure is named with a leading underscore, and CommandType is set to
        ' StoredProcedure so that name is called rather than run as text.
        cmd = db.GetSqlStringCommand("_consultarCertificadoValores")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_tabla", DbType.String, p_str_tabla)
        db.AddInParameter(cmd, "@p_idsObjeto", DbType.String, p_str_idsObjeto)
        db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        Try
            ds = db.ExecuteDataSet(cmd)
            ' The table gets the same name as the list result, equ_certificadoValor, though its
            ' columns come from _consultarCertificadoValores.
            ds.Tables(0).TableName = "equ_certificadoValor"
            Return (ds.Tables(0))
        Catch ex As Exception
            Throw New Exception("f_dtt_consultarCertificadoValores : " & ex.Message)
        End Try

    End Function
End Class
End Namespace
