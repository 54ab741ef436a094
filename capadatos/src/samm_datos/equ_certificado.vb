' Loads, inserts, updates and switches the active flag of one certificate record through stored
' procedures on the Enterprise Library Database, and shared functions return certificate lists as
' DataTables. Each editable value is kept twice: a public a_ field the caller changes and a
' private m_ copy set when the record is loaded, and f_strActualizar sends only the fields whose
' two copies differ. The usual order is to construct with an id to load, change public fields,
' then call f_strActualizar; or to construct with only the user id, fill the fields and call
' f_strInsertar, which writes the new id into a_int_id. Write methods return an error message that
' is empty on success, while the loading constructor and the list functions throw instead.
Imports System
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Namespace capadatos.samm_datos
''' <summary>
''' Every field except m_db is serialized, so a deserialized instance keeps both the edited values
''' and the loaded snapshot, and an update made after deserialization still sends only the changed
''' fields.
''' </summary>
<Serializable()> _
Public Class equ_certificado

    ''' <summary>
    ''' Values the caller reads and edits; the declared defaults (0, True, empty string) are what
    ''' f_strInsertar sends for any field the caller leaves unset.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_certificado As String = ""
    Public a_str_certificado_codigo As String = ""
    Public a_str_componente As String = ""
    Public a_str_unidad As String = ""
    Public a_str_categoria As String = ""
    Public a_str_alcance As String = ""
    Public a_int_dias As Integer = 0
    Public a_str_estandaresAplicables As String = ""
    Public a_str_observaciones As String = ""

    ''' <summary>
    ''' Snapshot of the values as loaded by the id constructor; f_strActualizar compares each public
    ''' field against its copy here, and neither an update nor an insert refreshes these copies.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_certificado As String = ""
    Private m_str_certificado_codigo As String = ""
    Private m_str_componente As String = ""
    Private m_str_unidad As String = ""
    Private m_str_categoria As String = ""
    Private m_str_alcance As String = ""
    Private m_int_dias As Integer = 0
    Private m_str_estandaresAplicables As String = ""
    Private m_str_observaciones As String = ""
    ''' <summary>
    ''' Set only from the loaded row or from the arguments of f_strInsertar, and readable only
    ''' through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given to the constructor; it is sent as the modifying user on every instance write,
    ''' and as both creating and modifying user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Left out of serialization, so a deserialized instance has m_db as Nothing. Only
    ''' f_strInsertar and f_strActualizar recreate it.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

    Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function

    Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function
    Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Starts a new, unsaved record: only a Database is created from the connection string, no
    ''' query runs, and every field keeps its default.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record with id p_id through reg_equ_certificado and reads only the first row; when
    ''' no row comes back, no error is raised, every field keeps its default and a_int_id stays 0.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As Common.DbCommand

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        cmd = m_db.GetSqlStringCommand("reg_equ_certificado")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

        Try
            dr = m_db.ExecuteReader(cmd)
            If dr.Read Then

                ' A NULL column is detected by its type name and skipped, so the field keeps its
                ' declared default; for example, a NULL dias leaves both a_int_dias and m_int_dias
                ' at 0. Each column sets the public field and its snapshot to the same value, so a
                ' freshly loaded instance has no pending changes.
                If dr("id").GetType.ToString <> "System.DBNull" Then
                    ' The Object from the reader is converted on assignment; a column whose value
                    ' cannot convert throws, which the Catch below turns into a new exception.
                    a_int_id = dr("id")
                    m_int_id = a_int_id
                End If

                ' uid and eid have no public field, so they are not editable and f_strActualizar
                ' never sends them.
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

                If dr("certificado").GetType.ToString <> "System.DBNull" Then
                    a_str_certificado = dr("certificado")
                    m_str_certificado = a_str_certificado
                End If

                If dr("certificado_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_certificado_codigo = dr("certificado_codigo")
                    m_str_certificado_codigo = a_str_certificado_codigo
                End If

                If dr("componente").GetType.ToString <> "System.DBNull" Then
                    a_str_componente = dr("componente")
                    m_str_componente = a_str_componente
                End If

                If dr("unidad").GetType.ToString <> "System.DBNull" Then
                    a_str_unidad = dr("unidad")
                    m_str_unidad = a_str_unidad
                End If

                If dr("categoria").GetType.ToString <> "System.DBNull" Then
                    a_str_categoria = dr("categoria")
                    m_str_categoria = a_str_categoria
                End If

                If dr("alcance").GetType.ToString <> "System.DBNull" Then
                    a_str_alcance = dr("alcance")
                    m_str_alcance = a_str_alcance
                End If

                If dr("dias").GetType.ToString <> "System.DBNull" Then
                    a_int_dias = dr("dias")
                    m_int_dias = a_int_dias
                End If

                If dr("estandaresAplicables").GetType.ToString <> "System.DBNull" Then
                    a_str_estandaresAplicables = dr("estandaresAplicables")
                    m_str_estandaresAplicables = a_str_estandaresAplicables
                End If

                If dr("observaciones").GetType.ToString <> "System.DBNull" Then
                    a_str_observaciones = dr("observaciones")
                    m_str_observaciones = a_str_observaciones
                End If

            End If

        Catch ex As System.Exception
            ' The reader is closed before rethrowing, and the Finally block checks IsClosed so it
            ' does not close it again. The new exception carries only the message text, prefixed
            ' with the class name.
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try

    End Sub

    Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim li_resultado As Integer
        Dim msj_error As String = ""
        Dim cmd As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("upd_equ_certificado")
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)

        ' VB string comparison treats Nothing and the empty string as equal, so setting a public
        ' string field to Nothing when its snapshot is empty is not sent as a change.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If a_str_certificado <> m_str_certificado Then
            m_db.AddInParameter(cmd, "@p_certificado", DbType.String, Me.a_str_certificado)
        End If
        If a_str_certificado_codigo <> m_str_certificado_codigo Then
            m_db.AddInParameter(cmd, "@p_certificado_codigo", DbType.String, Me.a_str_certificado_codigo)
        End If
        If a_str_componente <> m_str_componente Then
            m_db.AddInParameter(cmd, "@p_componente", DbType.String, Me.a_str_componente)
        End If
        If a_str_unidad <> m_str_unidad Then
            m_db.AddInParameter(cmd, "@p_unidad", DbType.String, Me.a_str_unidad)
        End If
        If a_str_categoria <> m_str_categoria Then
            m_db.AddInParameter(cmd, "@p_categoria", DbType.String, Me.a_str_categoria)
        End If
        If a_str_alcance <> m_str_alcance Then
            m_db.AddInParameter(cmd, "@p_alcance", DbType.String, Me.a_str_alcance)
        End If
        If a_int_dias <> m_int_dias Then
            m_db.AddInParameter(cmd, "@p_dias", DbType.Int32, Me.a_int_dias)
        End If
        If a_str_estandaresAplicables <> m_str_estandaresAplicables Then
            m_db.AddInParameter(cmd, "@p_estandaresAplicables", DbType.String, Me.a_str_estandaresAplicables)
        End If
        If a_str_observaciones <> m_str_observaciones Then
            m_db.AddInParameter(cmd, "@p_observaciones", DbType.String, Me.a_str_observaciones)
        End If

        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        ' Failures are returned as text rather than thrown, so callers must test the result for an
        ' empty string; with a transaction the command runs inside it.
        Try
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
    ''' Inserts a new record from the public fields, except a_int_id and a_bol_active, which are not
    ''' sent. uid and eid are stored on the instance before the call, so the getters return them
    ''' even when the insert fails.
    ''' </summary>
    Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("ins_equ_certificado")
        Dim msj_error As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(cmd, "@p_certificado", DbType.String, Me.a_str_certificado)
        m_db.AddInParameter(cmd, "@p_certificado_codigo", DbType.String, Me.a_str_certificado_codigo)
        m_db.AddInParameter(cmd, "@p_componente", DbType.String, Me.a_str_componente)
        m_db.AddInParameter(cmd, "@p_unidad", DbType.String, Me.a_str_unidad)
        m_db.AddInParameter(cmd, "@p_categoria", DbType.String, Me.a_str_categoria)
        m_db.AddInParameter(cmd, "@p_alcance", DbType.String, Me.a_str_alcance)
        m_db.AddInParameter(cmd, "@p_dias", DbType.Int32, Me.a_int_dias)
        m_db.AddInParameter(cmd, "@p_estandaresAplicables", DbType.String, Me.a_str_estandaresAplicables)
        m_db.AddInParameter(cmd, "@p_observaciones", DbType.String, Me.a_str_observaciones)

        ' The same constructor user id is recorded as both creator and modifier.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If p_trn IsNot Nothing Then
                dr = m_db.ExecuteReader(cmd, p_trn)
            Else
                dr = m_db.ExecuteReader(cmd)
            End If
            ' The procedure is expected to return a row with an id column, which becomes a_int_id;
            ' a result with no row yields a fixed error message instead. m_int_id and the other
            ' snapshot copies are left unchanged.
            If dr.Read Then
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
    ''' Sends a_bol_active every time, whether or not it differs from the snapshot, together with
    ''' a_int_id and the modifying user. Errors are returned with the class and method name as
    ''' prefix.
    ''' </summary>
    Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim li_resultado As Integer
        Dim msj_error As String = ""
        Dim cmd As Common.DbCommand
        cmd = m_db.GetSqlStringCommand("act_equ_certificado")
        cmd.CommandType = CommandType.StoredProcedure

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

    ''' <summary>
    ''' Switches the active flag without an instance; id and flag arrive as strings. CInt runs
    ''' before the Try, so a non-numeric id throws to the caller instead of being returned as text.
    ''' Only "0" gives False; any other flag, such as "false" or an empty string, gives True.
    ''' </summary>
    Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String

        Dim li_resultado As Integer
        Dim msj_error As String = ""
        Dim db As Database
        Dim cmd As Common.DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        cmd = db.GetSqlStringCommand("act_equ_certificado")
        cmd.CommandType = CommandType.StoredProcedure

        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                li_resultado = db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_resultado = db.ExecuteNonQuery(cmd)
            End If

        Catch ex As Exception
            msj_error = " - f_strActivarXID : " & ex.Message
        End Try

        Return msj_error

    End Function

    Shared Function f_dttequ_certificados(p_str_filtro As String, p_str_orden As String, p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim db As Database
        Dim cmd As Common.DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_equ_certificados")
        Else
            cmd = db.GetSqlStringCommand("sel_equ_certificados_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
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
            ' The first result table is renamed equ_certificado before it is returned; if the
            ' procedure returns no table, Tables(0) throws and the error is rethrown with the
            ' function name as prefix.
            ds.Tables(0).TableName = "equ_certificado"
            Return (ds.Tables(0))
        Catch ex As Exception
            Throw New Exception("f_dttequ_certificados : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same selection of procedure by p_str_eid as f_dttequ_certificados, but takes no
    ''' filter, order or field list.
    ''' </summary>
    Shared Function f_dttListaequ_certificados(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim db As Database
        Dim cmd As Common.DbCommand
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_equ_certificados")
        Else
            cmd = db.GetSqlStringCommand("lis_equ_certificados_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure

        Try
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "equ_certificado"
            Return (ds.Tables(0))
        Catch ex As Exception
            Throw New Exception(" - f_dttListaequ_certificados : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs reg_equ_certificado_aux for the current a_int_id on the instance's m_db, and rethrows
    ''' any failure with the class and method name as prefix.
    ''' </summary>
    Sub f_str_enlazarAuxiliares()

        Dim ds As New DataSet
        Dim cmd As Common.DbCommand
        cmd = m_db.GetSqlStringCommand("reg_equ_certificado_aux")
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            ds = m_db.ExecuteDataSet(cmd)
            If ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count = 1 Then

            End If

        Catch ex As System.Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
