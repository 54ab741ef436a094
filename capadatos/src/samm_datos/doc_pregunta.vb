' Reads and writes one question record through stored procedures, using an Enterprise Library
' Database built from the connection string. Loading fills each public a_ field and a matching
' private m_ snapshot. Callers then edit the a_ fields: f_strActualizar sends only the fields that
' differ from the snapshot, f_strInsertar sends them all and writes back the new id, and
' f_strActivar sends the active flag. Shared functions list rows without needing an instance. The
' write methods return an error string that is empty on success, while the read methods wrap
' failures in a new Exception and throw it.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
<Serializable()>
Public Class doc_pregunta
#Region "Atributos"
    ''' <summary>
    ''' Public a_ fields are the values callers read and edit. They keep these defaults when the
    ''' object is built without an id, when no row is found, or when a column is DBNull.
    ''' a_bol_active and a_bol_activa map to two different columns, "active" and "activa".
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_pregunta As String = ""
    Public a_str_pregunta_codigo As String = ""
    Public a_int_orden As Integer = 0
    Public a_bol_activa As Boolean = True
    Public a_int_valor As Integer = 1
    Public a_int_id_evaluacion As Integer = 0
    Public a_str_evaluacion_aux As String = ""

    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_pregunta As String = ""
    Private m_str_pregunta_codigo As String = ""
    Private m_int_orden As Integer = 0
    Private m_bol_activa As Boolean = True
    Private m_int_valor As Integer = 1
    Private m_int_id_evaluacion As Integer = 0
    Private m_str_evaluacion_aux As String = ""
    ''' <summary>
    ''' uid and eid are set only by the loading constructor or by f_strInsertar, and they can be
    ''' read only through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id passed as the modifier to every write procedure. f_strInsertar also passes it as the
    ''' creator.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' After deserialization m_db is Nothing. f_strInsertar, f_strActualizar and f_strActivar
    ''' recreate it, so every other instance method throws until a new connection is set.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database
#End Region

    Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Opens a connection but reads nothing, so a_int_id stays 0 until f_strInsertar stores the id
    ''' the procedure returns.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row through reg_doc_pregunta, keyed by p_id.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dtr_doc_pregunta As SqlDataReader = Nothing
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_pregunta")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, p_id)
        Try
            dtr_doc_pregunta = m_db.ExecuteReader(dbc_comando)
            ' If no row comes back, no error is raised and every field keeps its default, so
            ' a_int_id = 0 is how callers can tell the id was not found.
            If dtr_doc_pregunta.Read Then
                ' Each column is tested for DBNull by its runtime type name. A null column leaves
                ' that field at its default instead of failing the assignment.
                If dtr_doc_pregunta("id").GetType().ToString() <> "System.DBNull" Then
                    ' Writing the same value to both the a_ and m_ field means a freshly loaded
                    ' object has no pending differences for f_strActualizar.
                    a_int_id = dtr_doc_pregunta("id")
                    m_int_id = a_int_id
                End If
                If dtr_doc_pregunta("uid").GetType().ToString() <> "System.DBNull" Then
                    ' uid and eid have no public a_ field, so only the private copy is filled.
                    m_str_uid = dtr_doc_pregunta("uid")
                End If
                If dtr_doc_pregunta("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = dtr_doc_pregunta("eid")
                End If
                If dtr_doc_pregunta("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = dtr_doc_pregunta("active")
                    m_bol_active = a_bol_active
                End If
                If dtr_doc_pregunta("pregunta").GetType().ToString() <> "System.DBNull" Then
                    a_str_pregunta = dtr_doc_pregunta("pregunta")
                    m_str_pregunta = a_str_pregunta
                End If
                If dtr_doc_pregunta("pregunta_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_pregunta_codigo = dtr_doc_pregunta("pregunta_codigo")
                    m_str_pregunta_codigo = a_str_pregunta_codigo
                End If
                If dtr_doc_pregunta("orden").GetType().ToString() <> "System.DBNull" Then
                    a_int_orden = dtr_doc_pregunta("orden")
                    m_int_orden = a_int_orden
                End If
                If dtr_doc_pregunta("activa").GetType().ToString() <> "System.DBNull" Then
                    a_bol_activa = dtr_doc_pregunta("activa")
                    m_bol_activa = a_bol_activa
                End If
                If dtr_doc_pregunta("valor").GetType().ToString() <> "System.DBNull" Then
                    a_int_valor = dtr_doc_pregunta("valor")
                    m_int_valor = a_int_valor
                End If
                If dtr_doc_pregunta("id_evaluacion").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_evaluacion = dtr_doc_pregunta("id_evaluacion")
                    m_int_id_evaluacion = a_int_id_evaluacion
                End If
            End If
        Catch ex As Exception
            ' On failure the reader is closed before the error is rethrown with the class name as
            ' a prefix. The Finally block checks IsClosed so it does not close the reader a second
            ' time.
            If dtr_doc_pregunta IsNot Nothing Then
                If dtr_doc_pregunta.IsClosed = False Then
                    dtr_doc_pregunta.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " & ex.Message)
        Finally
            If dtr_doc_pregunta IsNot Nothing Then
                If dtr_doc_pregunta.IsClosed = False Then
                    dtr_doc_pregunta.Close()
                End If
            End If
        End Try

    End Sub
#Region "Actualizar"
    ''' <summary>
    ''' Saves edits through upd_doc_pregunta, keyed by a_int_id. It runs inside p_trn when one is
    ''' given.
    ''' </summary>
    Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
        Dim int_regs_act As Integer
        Dim str_error As String = ""
        ' Rebuilds the connection when m_db is Nothing, as happens after deserialization.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("upd_doc_pregunta")
        dbc_comando.CommandType = CommandType.StoredProcedure
        ' @p_id and the modifier are always sent. Each other field becomes a parameter only when
        ' it differs from its snapshot, so unchanged fields are left out of the call.
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_pregunta <> m_str_pregunta Then
            m_db.AddInParameter(dbc_comando, "@p_pregunta", DbType.String, a_str_pregunta)
        End If
        If a_str_pregunta_codigo <> m_str_pregunta_codigo Then
            m_db.AddInParameter(dbc_comando, "@p_pregunta_codigo", DbType.String, a_str_pregunta_codigo)
        End If
        If a_int_orden <> m_int_orden Then
            m_db.AddInParameter(dbc_comando, "@p_orden", DbType.Int32, a_int_orden)
        End If
        If a_bol_activa <> m_bol_activa Then
            m_db.AddInParameter(dbc_comando, "@p_activa", DbType.Boolean, a_bol_activa)
        End If
        If a_int_valor <> m_int_valor Then
            m_db.AddInParameter(dbc_comando, "@p_valor", DbType.Int32, a_int_valor)
        End If
        If a_int_id_evaluacion <> m_int_id_evaluacion Then
            m_db.AddInParameter(dbc_comando, "@p_id_evaluacion", DbType.Int32, a_int_id_evaluacion)
        End If
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                int_regs_act = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                int_regs_act = m_db.ExecuteNonQuery(dbc_comando)
            End If
        Catch ex As Exception
            ' The affected-row count is not checked, so an id that matches no row still returns
            ' "". Only an exception turns into a non-empty message.
            str_error = ex.Message
        End Try
        Return str_error
    End Function
#End Region
#Region "Insertar"
    ''' <summary>
    ''' Inserts through ins_doc_pregunta, sending every field whatever the snapshots hold. p_trn is
    ''' used when it is supplied.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        Dim rdr_datos As SqlDataReader = Nothing
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_pregunta")
        Dim str_error As String = ""
        ' uid and eid are stored on the object before the procedure runs, so they stay set even if
        ' the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbc_comando, "@p_pregunta", DbType.String, a_str_pregunta)
        m_db.AddInParameter(dbc_comando, "@p_pregunta_codigo", DbType.String, a_str_pregunta_codigo)
        m_db.AddInParameter(dbc_comando, "@p_orden", DbType.Int32, a_int_orden)
        m_db.AddInParameter(dbc_comando, "@p_activa", DbType.Boolean, a_bol_activa)
        m_db.AddInParameter(dbc_comando, "@p_valor", DbType.Int32, a_int_valor)
        m_db.AddInParameter(dbc_comando, "@p_id_evaluacion", DbType.Int32, a_int_id_evaluacion)
        ' The same user id fills both the creator and the modifier parameter.
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                rdr_datos = m_db.ExecuteReader(dbc_comando, p_trn)
            Else
                rdr_datos = m_db.ExecuteReader(dbc_comando)
            End If
            ' The procedure must return a row with an "id" column. That value goes into a_int_id
            ' only; m_int_id is left as it was.
            If rdr_datos.Read Then
                a_int_id = rdr_datos("id")
            Else
                ' A call that returns no row is reported with this fixed Spanish message rather
                ' than an exception.
                str_error = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_error = ex.Message
        Finally
            If rdr_datos IsNot Nothing Then
                If rdr_datos.IsClosed = False Then
                    rdr_datos.Close()
                End If
            End If
        End Try
        Return str_error
    End Function
#End Region
#Region "Activar"
    ''' <summary>
    ''' Sends a_bol_active to act_doc_pregunta every time, without comparing it to the snapshot. An
    ''' error comes back as a message prefixed with the class name.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
        Dim int_regs_act As Integer
        Dim str_error As String = ""

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("act_doc_pregunta")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                int_regs_act = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                int_regs_act = m_db.ExecuteNonQuery(dbc_comando)
            End If
        Catch ex As Exception
            str_error = Me.GetType().Name + " - f_strActivar : " & ex.Message
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and the flag as strings and opens its own
    ''' connection.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As DbTransaction) As String
        Dim int_regs_act As Integer
        Dim str_error As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbc_comando As DbCommand = db.GetSqlStringCommand("act_doc_pregunta")
        dbc_comando.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try block, so a non-numeric id throws InvalidCastException instead
        ' of returning an error string.
        db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" gives False. Any other text, for example "1", "" or "false",
        ' gives True.
        db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                int_regs_act = db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                int_regs_act = db.ExecuteNonQuery(dbc_comando)
            End If
        Catch ex As Exception
            str_error = " - f_strActivarXID : " & ex.Message
        End Try
        Return str_error
    End Function
#End Region

    Shared Function f_dttdoc_preguntas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts_doc_preguntas As DataSet = New DataSet()
        Dim dbc_comando As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            dbc_comando = db.GetSqlStringCommand("sel_doc_preguntas")
        Else
            dbc_comando = db.GetSqlStringCommand("sel_doc_preguntas_m")
            db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            db.AddInParameter(dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(dbc_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(dbc_comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            dts_doc_preguntas = db.ExecuteDataSet(dbc_comando)
            dts_doc_preguntas.Tables(0).TableName = "doc_pregunta"
            Return dts_doc_preguntas.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_preguntas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same empty-eid choice between lis_doc_preguntas and lis_doc_preguntas_m, with no
    ''' other parameters. The first table comes back renamed "doc_pregunta".
    ''' </summary>
    Public Shared Function f_dttListadoc_preguntas(ByVal p_str_eid As String) As DataTable
        Dim dts_doc_preguntas As DataSet = New DataSet()
        Dim dbc_comando As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            dbc_comando = db.GetSqlStringCommand("lis_doc_preguntas")
        Else
            dbc_comando = db.GetSqlStringCommand("lis_doc_preguntas_m")
            db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure

        Try
            dts_doc_preguntas = db.ExecuteDataSet(dbc_comando)
            dts_doc_preguntas.Tables(0).TableName = "doc_pregunta"
            Return dts_doc_preguntas.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_preguntas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads reg_doc_pregunta_aux for a_int_id. a_str_evaluacion_aux is set only when the result
    ''' has exactly one table with exactly one row; otherwise it keeps its previous value. It uses
    ''' m_db directly, so the connection must already exist.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim dts_datos As DataSet = New DataSet()
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_pregunta_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        Try
            dts_datos = m_db.ExecuteDataSet(dbc_comando)
            If dts_datos.Tables.Count = 1 Then
                If dts_datos.Tables(0).Rows.Count = 1 Then
                    a_str_evaluacion_aux = dts_datos.Tables(0).Rows(0).Item("evaluacion")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
    Public Function f_dtt_opcionRespuestas(ByVal p_str_eid As String) As DataTable
        Dim dts_datos As DataSet = New DataSet()
        Dim dbc_comando As DbCommand
        If p_str_eid = "" Then
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_opcionRespuestasXpregunta")
        Else
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_opcionRespuestasXpregunta_m")
            m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id_pregunta", DbType.Int32, a_int_id)
        Try
            dts_datos = m_db.ExecuteDataSet(dbc_comando)
            dts_datos.Tables(0).TableName = "doc_pregunta"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttopcionRespuesta : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as f_dtt_opcionRespuestas but calls the documento variants of the
    ''' procedure. Its first table is also renamed "doc_pregunta".
    ''' </summary>
    Public Function f_dtt_documento_opcionRespuestas(ByVal p_str_eid As String) As DataTable
        Dim dts_datos As DataSet = New DataSet()
        Dim dbc_comando As DbCommand
        If p_str_eid = "" Then
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_documento_opcionRespuestasXpregunta")
        Else
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_documento_opcionRespuestasXpregunta_m")
            m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id_pregunta", DbType.Int32, a_int_id)
        Try
            dts_datos = m_db.ExecuteDataSet(dbc_comando)
            dts_datos.Tables(0).TableName = "doc_pregunta"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttdocumento_opcionRespuesta : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calls ins_doc_pregunta_aux with the five strings as given and returns the v_count value as a
    ''' string. A failure also comes back as a string, the exception message, so the caller cannot
    ''' tell a count from an error by type.
    ''' </summary>
    Function f_strActualizar_doc_pregunta_aux(ByVal p_str_uid As String, ByVal p_str_pregunta As String, ByVal p_str_pregunta_codigo As String, ByVal p_str_pregunta_evaluacion_evaluacion As String, ByVal p_str_pregunta_evaluacion_evaluacion_codigo As String) As String
        Dim dts_datos As DataSet = New DataSet()
        Dim str_id As String = ""
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_pregunta_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_pregunta", DbType.String, p_str_pregunta)
        m_db.AddInParameter(dbc_comando, "@p_pregunta_codigo", DbType.String, p_str_pregunta_codigo)
        m_db.AddInParameter(dbc_comando, "@p_pregunta_evaluacion_evaluacion", DbType.String, p_str_pregunta_evaluacion_evaluacion)
        m_db.AddInParameter(dbc_comando, "@p_pregunta_evaluacion_evaluacion_codigo", DbType.String, p_str_pregunta_evaluacion_evaluacion_codigo)

        Try
            dts_datos = m_db.ExecuteDataSet(dbc_comando)
            ' v_count is read from the first row of the last result table. If that table has no
            ' rows, Rows(0) throws and the exception message becomes the return value.
            str_id = dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            dts_datos.Dispose()
        Catch ex As Exception
            str_id = ex.Message
        End Try
        Return str_id
    End Function
    ''' <summary>
    ''' Runs the same procedure with the same parameters and the same result handling as
    ''' f_strActualizar_doc_pregunta_aux.
    ''' </summary>
    Function f_strInsertar_doc_pregunta_aux(ByVal p_str_uid As String, ByVal p_str_pregunta As String, ByVal p_str_pregunta_codigo As String, ByVal p_str_pregunta_evaluacion_evaluacion As String, ByVal p_str_pregunta_evaluacion_evaluacion_codigo As String) As String
        Dim dts_datos As DataSet = New DataSet()
        Dim str_id As String = ""
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_pregunta_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_pregunta", DbType.String, p_str_pregunta)
        m_db.AddInParameter(dbc_comando, "@p_pregunta_codigo", DbType.String, p_str_pregunta_codigo)
        m_db.AddInParameter(dbc_comando, "@p_pregunta_evaluacion_evaluacion", DbType.String, p_str_pregunta_evaluacion_evaluacion)
        m_db.AddInParameter(dbc_comando, "@p_pregunta_evaluacion_evaluacion_codigo", DbType.String, p_str_pregunta_evaluacion_evaluacion_codigo)

        Try
            dts_datos = m_db.ExecuteDataSet(dbc_comando)
            str_id = dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            dts_datos.Dispose()
        Catch ex As Exception
            str_id = ex.Message
        End Try
        Return str_id
    End Function

End Class
End Namespace
