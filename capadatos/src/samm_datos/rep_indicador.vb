' Reads and writes one row of the rep_indicador data through stored procedures called with the
' Enterprise Library Database object. Each column is held twice: the public a_ field is the value
' callers edit, and the private m_ field keeps the value read from the database. The loading
' constructor fills both copies, and f_strActualizar compares them so that only edited columns are
' sent. Loading and listing methods throw a wrapped exception on failure. The write methods catch
' errors and return the message, so an empty string means the call did not fail.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
<Serializable()>
Public Class rep_indicador

    ''' <summary>
    ''' Editable copies of the row's columns. Callers set these before f_strInsertar or
    ''' f_strActualizar, and the loading constructor fills them from the database.
    ''' </summary>
    Public a_int_id As Int32 = 0
    Public a_bol_active As Boolean = True
    Public a_str_indicador As String = ""
    Public a_str_indicador_codigo As String = ""
    Public a_int_id_reporte As Int32 = 0
    ''' <summary>
    ''' Only f_str_enlazarAuxiliares fills this field. No constructor or write method reads or sends
    ''' it.
    ''' </summary>
    Public a_str_reporte_aux As String = ""
    Public a_str_titulo As String = ""
    Public a_str_descripcion As String = ""
    Public a_str_cabecera As String = ""
    Public a_str_seccion1 As String = ""
    Public a_str_seccion2 As String = ""
    Public a_str_seccion3 As String = ""
    Public a_str_seccion4 As String = ""
    Public a_str_seccion5 As String = ""
    Public a_str_seccion6 As String = ""
    Public a_str_seccion7 As String = ""
    Public a_str_seccion8 As String = ""
    ''' <summary>
    ''' Values as loaded by the id constructor. f_strActualizar adds a column's parameter only when
    ''' its a_ twin differs from the value here. No method in the class refreshes them after a
    ''' write.
    ''' </summary>
    Private m_int_id As Int32 = 0
    Private m_bol_active As Boolean = True
    Private m_str_indicador As String = ""
    Private m_str_indicador_codigo As String = ""
    Private m_int_id_reporte As Int32 = 0
    Private m_str_reporte_aux As String = ""
    Private m_str_titulo As String = ""
    Private m_str_descripcion As String = ""
    Private m_str_cabecera As String = ""
    Private m_str_seccion1 As String = ""
    Private m_str_seccion2 As String = ""
    Private m_str_seccion3 As String = ""
    Private m_str_seccion4 As String = ""
    Private m_str_seccion5 As String = ""
    Private m_str_seccion6 As String = ""
    Private m_str_seccion7 As String = ""
    Private m_str_seccion8 As String = ""
    ''' <summary>
    ''' Set from the row on load, or from the arguments of f_strInsertar. Nothing else in the class
    ''' changes these two values.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user by every write method, and also as the creating user by
    ''' f_strInsertar.
    ''' </summary>
    Private m_int_id_usuario_modifico As Int32 = 0
    ''' <summary>
    ''' Not serialized, so after deserialization this is Nothing. f_strInsertar, f_strActualizar,
    ''' f_strActivar and the auxiliary methods recreate it when it is Nothing.
    ''' </summary>
    <NonSerialized()>
    Dim m_db As Database
    Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Function f_int_getIdUsuarioModifico() As Int32
        Return m_int_id_usuario_modifico
    End Function


    ''' <summary>
    ''' Prepares an empty object: only the connection and the user id are set. The a_ and m_ copies
    ''' keep matching defaults, which is the state f_strInsertar reads.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Int32)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub
    ''' <summary>
    ''' Loads the row whose id is p_id through reg_rep_indicador. If no row comes back, every field
    ''' keeps its default and a_int_id stays 0, with no error raised.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim dr As SqlClient.SqlDataReader = Nothing

        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_rep_indicador")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        'cargar filtro
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

        Try
            dr = m_db.ExecuteReader(cmd)
            ' Only the first row is read. Each column is checked for DBNull before it is assigned,
            ' so a NULL column leaves both copies at their defaults ("" or 0, and True for
            ' active).
            If dr.Read Then
                If (dr("id").GetType.ToString <> "System.DBNull") Then
                    Me.a_int_id = dr("id")
                    ' The m_ copy is set to the same loaded value, so right after loading every
                    ' pair matches and f_strActualizar would send only the id and the user.
                    Me.m_int_id = Me.a_int_id
                End If
                If (dr("uid").GetType.ToString <> "System.DBNull") Then Me.m_str_uid = dr("uid")
                If (dr("eid").GetType.ToString <> "System.DBNull") Then Me.m_str_eid = dr("eid")
                If (dr("active").GetType.ToString <> "System.DBNull") Then
                    Me.a_bol_active = dr("active")
                    Me.m_bol_active = Me.a_bol_active
                End If
                If (dr("indicador").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_indicador = dr("indicador")
                    Me.m_str_indicador = Me.a_str_indicador
                End If
                If (dr("indicador_codigo").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_indicador_codigo = dr("indicador_codigo")
                    Me.m_str_indicador_codigo = Me.a_str_indicador_codigo
                End If
                If (dr("id_reporte").GetType.ToString <> "System.DBNull") Then
                    Me.a_int_id_reporte = dr("id_reporte")
                    Me.m_int_id_reporte = Me.a_int_id_reporte
                End If
                If (dr("titulo").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_titulo = dr("titulo")
                    Me.m_str_titulo = Me.a_str_titulo
                End If
                If (dr("descripcion").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_descripcion = dr("descripcion")
                    Me.m_str_descripcion = Me.a_str_descripcion
                End If
                If (dr("cabecera").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_cabecera = dr("cabecera")
                    Me.m_str_cabecera = Me.a_str_cabecera
                End If
                If (dr("seccion1").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_seccion1 = dr("seccion1")
                    Me.m_str_seccion1 = Me.a_str_seccion1
                End If
                If (dr("seccion2").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_seccion2 = dr("seccion2")
                    Me.m_str_seccion2 = Me.a_str_seccion2
                End If
                If (dr("seccion3").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_seccion3 = dr("seccion3")
                    Me.m_str_seccion3 = Me.a_str_seccion3
                End If
                If (dr("seccion4").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_seccion4 = dr("seccion4")
                    Me.m_str_seccion4 = Me.a_str_seccion4
                End If
                If (dr("seccion5").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_seccion5 = dr("seccion5")
                    Me.m_str_seccion5 = Me.a_str_seccion5
                End If
                If (dr("seccion6").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_seccion6 = dr("seccion6")
                    Me.m_str_seccion6 = Me.a_str_seccion6
                End If
                If (dr("seccion7").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_seccion7 = dr("seccion7")
                    Me.m_str_seccion7 = Me.a_str_seccion7
                End If
                If (dr("seccion8").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_seccion8 = dr("seccion8")
                    Me.m_str_seccion8 = Me.a_str_seccion8
                End If

            End If

        Catch ex As Exception
            ' Closes the reader before rethrowing. The Finally block checks IsClosed, so the
            ' reader is not closed twice.
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
            ' The message starts with the class name so the caller can tell where the load failed;
            ' the original exception is not kept as an inner exception.
            Throw New Exception(Me.GetType().Name + "- New   : " & ex.Message)
        Finally
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Updates the row identified by a_int_id through upd_rep_indicador. It returns "" on success
    ''' or the exception message on failure, and never throws from the execution step.
    ''' </summary>
    Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim i_rowCount As Int32
        Dim str_mensaje As String = ""
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("upd_rep_indicador")
        cmd.CommandType = CommandType.StoredProcedure
        'parametros entrada
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        ' Change detection: a column's parameter is added only when its a_ value differs from its
        ' m_ value. For example, after loading titulo "A" and setting a_str_titulo to "B", only
        ' @p_id, @p_titulo and the user id are sent.
        If (Me.a_bol_active <> Me.m_bol_active) Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If (Me.a_str_indicador <> Me.m_str_indicador) Then
            m_db.AddInParameter(cmd, "@p_indicador", DbType.String, Me.a_str_indicador)
        End If
        If (Me.a_str_indicador_codigo <> Me.m_str_indicador_codigo) Then
            m_db.AddInParameter(cmd, "@p_indicador_codigo", DbType.String, Me.a_str_indicador_codigo)
        End If
        If (Me.a_int_id_reporte <> Me.m_int_id_reporte) Then
            m_db.AddInParameter(cmd, "@p_id_reporte", DbType.Int32, Me.a_int_id_reporte)
        End If
        If (Me.a_str_titulo <> Me.m_str_titulo) Then
            m_db.AddInParameter(cmd, "@p_titulo", DbType.String, Me.a_str_titulo)
        End If
        If (Me.a_str_descripcion <> Me.m_str_descripcion) Then
            m_db.AddInParameter(cmd, "@p_descripcion", DbType.String, Me.a_str_descripcion)
        End If
        If (Me.a_str_cabecera <> Me.m_str_cabecera) Then
            m_db.AddInParameter(cmd, "@p_cabecera", DbType.String, Me.a_str_cabecera)
        End If
        If (Me.a_str_seccion1 <> Me.m_str_seccion1) Then
            m_db.AddInParameter(cmd, "@p_seccion1", DbType.String, Me.a_str_seccion1)
        End If
        If (Me.a_str_seccion2 <> Me.m_str_seccion2) Then
            m_db.AddInParameter(cmd, "@p_seccion2", DbType.String, Me.a_str_seccion2)
        End If
        If (Me.a_str_seccion3 <> Me.m_str_seccion3) Then
            m_db.AddInParameter(cmd, "@p_seccion3", DbType.String, Me.a_str_seccion3)
        End If
        If (Me.a_str_seccion4 <> Me.m_str_seccion4) Then
            m_db.AddInParameter(cmd, "@p_seccion4", DbType.String, Me.a_str_seccion4)
        End If
        If (Me.a_str_seccion5 <> Me.m_str_seccion5) Then
            m_db.AddInParameter(cmd, "@p_seccion5", DbType.String, Me.a_str_seccion5)
        End If
        If (Me.a_str_seccion6 <> Me.m_str_seccion6) Then
            m_db.AddInParameter(cmd, "@p_seccion6", DbType.String, Me.a_str_seccion6)
        End If
        If (Me.a_str_seccion7 <> Me.m_str_seccion7) Then
            m_db.AddInParameter(cmd, "@p_seccion7", DbType.String, Me.a_str_seccion7)
        End If
        If (Me.a_str_seccion8 <> Me.m_str_seccion8) Then
            m_db.AddInParameter(cmd, "@p_seccion8", DbType.String, Me.a_str_seccion8)
        End If
        ' The user id is always sent, even when no column changed.
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)


        'ejecutar 
        Try
            ' With a transaction the command runs inside it and the caller decides when to commit
            ' or roll back; without one it runs on its own.
            If p_trn IsNot Nothing Then
                ' The affected-row count is not checked, so an id that matches no row still
                ' returns an empty string.
                i_rowCount = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i_rowCount = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            str_mensaje = ex.Message
        End Try
        Return str_mensaje
    End Function

    ''' <summary>
    ''' Inserts a new row through ins_rep_indicador and stores the uid and eid given. Every editable
    ''' column is sent whether or not it was changed; active is not sent.
    ''' </summary>
    Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_rep_indicador")
        Dim str_mensaje As String = ""
        ' The uid and eid are kept on the object before the call, so they stay set even if the
        ' insert then fails.
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid

        'nuevo codigo
        cmd.CommandType = CommandType.StoredProcedure
        'parametros entrada
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, Me.m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, Me.m_str_eid)
        m_db.AddInParameter(cmd, "@p_indicador", DbType.String, Me.a_str_indicador)
        m_db.AddInParameter(cmd, "@p_indicador_codigo", DbType.String, Me.a_str_indicador_codigo)
        m_db.AddInParameter(cmd, "@p_id_reporte", DbType.Int32, Me.a_int_id_reporte)
        m_db.AddInParameter(cmd, "@p_titulo", DbType.String, Me.a_str_titulo)
        m_db.AddInParameter(cmd, "@p_descripcion", DbType.String, Me.a_str_descripcion)
        m_db.AddInParameter(cmd, "@p_cabecera", DbType.String, Me.a_str_cabecera)
        m_db.AddInParameter(cmd, "@p_seccion1", DbType.String, Me.a_str_seccion1)
        m_db.AddInParameter(cmd, "@p_seccion2", DbType.String, Me.a_str_seccion2)
        m_db.AddInParameter(cmd, "@p_seccion3", DbType.String, Me.a_str_seccion3)
        m_db.AddInParameter(cmd, "@p_seccion4", DbType.String, Me.a_str_seccion4)
        m_db.AddInParameter(cmd, "@p_seccion5", DbType.String, Me.a_str_seccion5)
        m_db.AddInParameter(cmd, "@p_seccion6", DbType.String, Me.a_str_seccion6)
        m_db.AddInParameter(cmd, "@p_seccion7", DbType.String, Me.a_str_seccion7)
        m_db.AddInParameter(cmd, "@p_seccion8", DbType.String, Me.a_str_seccion8)
        ' The same user id fills both the creating and the modifying user parameters.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        'ejecutar
        Try
            If (p_trn IsNot Nothing) Then
                dr = m_db.ExecuteReader(cmd, p_trn)
            Else
                dr = m_db.ExecuteReader(cmd)
            End If
            ' The procedure is expected to return the new id in its first row. That id goes into
            ' a_int_id, which later calls to f_strActualizar, f_strActivar and
            ' f_str_enlazarAuxiliares use. The m_ copies are not updated here.
            If dr.Read() Then
                Me.a_int_id = dr("id")
            Else
                ' An empty result set is reported as an error message rather than an exception.
                str_mensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_mensaje = ex.Message
        Finally
            ' The reader is closed on both success and failure so the connection it holds is
            ' released.
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try
        Return str_mensaje

    End Function

    ''' <summary>
    ''' Sets the active flag of the row a_int_id to the current a_bol_active through
    ''' act_rep_indicador. The flag is sent whether or not it differs from the loaded value.
    ''' </summary>
    Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim i_rowCount As Int32
        Dim str_mensaje As String = ""
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("act_rep_indicador")
        cmd.CommandType = CommandType.StoredProcedure
        'parametros entrada
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        'ejecutar
        Try
            If p_trn IsNot Nothing Then
                i_rowCount = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i_rowCount = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' On failure the message is prefixed with the class and method names; on success the
            ' result is "".
            str_mensaje = Me.GetType().Name + " - f_strActivar : " & ex.Message
        End Try
        Return str_mensaje
    End Function
    ''' <summary>
    ''' Shared form of f_strActivar for callers that hold only string values from a list or grid. It
    ''' opens its own connection, so no instance is needed.
    ''' </summary>
    Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Int32, p_trn As Common.DbTransaction) As String

        Dim i_rowCount As Int32
        Dim str_mensaje As String = ""

        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("act_rep_indicador")
        cmd.CommandType = CommandType.StoredProcedure
        'parametros entrada
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive. "1", "", "false" or any other text sets the
        ' row to active.
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        'ejecutar
        Try
            If p_trn IsNot Nothing Then
                i_rowCount = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i_rowCount = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            str_mensaje = " - f_strActivarXID : " & ex.Message
        End Try
        Return str_mensaje
    End Function

    ''' <summary>
    ''' Returns the rows chosen by the filter, order and column-list strings as a DataTable named
    ''' rep_indicador.
    ''' </summary>
    Shared Function f_dttrep_indicadores(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' An empty eid selects sel_rep_indicadores with no eid parameter. Any other value selects
        ' sel_rep_indicadores_m and passes the eid to it.
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_rep_indicadores")
        Else
            cmd = db.GetSqlStringCommand("sel_rep_indicadores_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure

        ' Each of filter, order and columns is added only when it is non-empty, so an empty string
        ' leaves that parameter off the command entirely.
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
            ds_datos = db.ExecuteDataSet(cmd)
            ' Only the first result set is returned. If the procedure returns none, Tables(0)
            ' fails and the error is rethrown with the method name prefixed.
            ds_datos.Tables(0).TableName = "rep_indicador"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttrep_indicadores : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same eid switch as f_dttrep_indicadores, between lis_rep_indicadores and
    ''' lis_rep_indicadores_m. No filter, order or column arguments are passed, and the first result
    ''' set is returned as a table named rep_indicador.
    ''' </summary>
    Shared Function f_dttListarep_indicadores(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_rep_indicadores")
        Else
            cmd = db.GetSqlStringCommand("lis_rep_indicadores_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        Try
            ds_datos = db.ExecuteDataSet(cmd)
            ds_datos.Tables(0).TableName = "rep_indicador"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListarep_indicadores : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills a_str_reporte_aux from reg_rep_indicador_aux for the row a_int_id. Call it after
    ''' loading or inserting, because with a_int_id at 0 it queries id 0.
    ''' </summary>
    Sub f_str_enlazarAuxiliares()
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If


        Dim ds_datos As New DataSet
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_rep_indicador_aux")

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)


        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            ' The value is taken only when the procedure returns exactly one table with exactly
            ' one row. Otherwise a_str_reporte_aux keeps its previous value and no error is
            ' raised.
            If ds_datos.Tables.Count = 1 Then
                If ds_datos.Tables(0).Rows.Count = 1 Then
                    Me.a_str_reporte_aux = ds_datos.Tables(0).Rows(0)("reporte")

                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs ins_rep_indicador_aux with the uid and the four text values given. It uses none of the
    ''' object's own fields, only its connection.
    ''' </summary>
    Function f_strActualizar_rep_indicador_aux(ByVal p_str_uid As String, ByVal p_str_indicador As String, ByVal p_str_indicador_codigo As String, ByVal p_str_indicador_reporte_reporte As String, ByVal p_str_indicador_reporte_reporte_codigo As String) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim ds_datos As New DataSet
        Dim str_error_id As String = ""
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_rep_indicador_aux")
        cmd.CommandType = CommandType.StoredProcedure
        'Parametros de Entrada 
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_indicador", DbType.String, p_str_indicador)
        m_db.AddInParameter(cmd, "@p_indicador_codigo", DbType.String, p_str_indicador_codigo)
        m_db.AddInParameter(cmd, "@p_indicador_reporte_reporte", DbType.String, p_str_indicador_reporte_reporte)
        m_db.AddInParameter(cmd, "@p_indicador_reporte_reporte_codigo", DbType.String, p_str_indicador_reporte_reporte_codigo)
        'Ejecutar 
        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            ' The result is the v_count column of the first row of the last result set, turned
            ' into a string. Both a count and an error message come back through the same return
            ' value, so callers must tell them apart by content.
            str_error_id = ds_datos.Tables(ds_datos.Tables.Count - 1).Rows(0)("v_count")
            ds_datos.Dispose()

        Catch ex As Exception
            ' A procedure error, no result set, or an empty last table all end here, and the
            ' exception message is returned in place of the count.
            str_error_id = ex.Message
        End Try
        Return str_error_id
    End Function

    ''' <summary>
    ''' Calls the same procedure ins_rep_indicador_aux with the same parameters and the same v_count
    ''' result handling as f_strActualizar_rep_indicador_aux.
    ''' </summary>
    Function f_strInsertar_rep_indicador_aux(ByVal p_str_uid As String, ByVal p_str_indicador As String, ByVal p_str_indicador_codigo As String, ByVal p_str_indicador_reporte_reporte As String, ByVal p_str_indicador_reporte_reporte_codigo As String) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim ds_datos As New DataSet
        Dim str_error_id As String = ""
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_rep_indicador_aux")
        cmd.CommandType = CommandType.StoredProcedure
        'Parametros de Entrada 
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_indicador", DbType.String, p_str_indicador)
        m_db.AddInParameter(cmd, "@p_indicador_codigo", DbType.String, p_str_indicador_codigo)
        m_db.AddInParameter(cmd, "@p_indicador_reporte_reporte", DbType.String, p_str_indicador_reporte_reporte)
        m_db.AddInParameter(cmd, "@p_indicador_reporte_reporte_codigo", DbType.String, p_str_indicador_reporte_reporte_codigo)
        'Ejecutar 
        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            ' As in the update form, the first row of the last table must exist and have a v_count
            ' column, otherwise the exception message is returned.
            str_error_id = ds_datos.Tables(ds_datos.Tables.Count - 1).Rows(0)("v_count")
            ds_datos.Dispose()

        Catch ex As Exception
            str_error_id = ex.Message
        End Try
        Return str_error_id
    End Function

End Class
End Namespace
