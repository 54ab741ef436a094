' Maps one overhall record to a database row through stored procedures run by an Enterprise
' Library Database object. The id constructor loads a row and copies each column into both a
' public a_ field and a private m_ twin. Callers edit the a_ fields, and f_strActualizar sends
' only the ones that now differ from their twin. Insert, update and activate report failure as a
' returned message string, while the loading constructor, the auxiliary lookup and the shared list
' queries throw wrapped exceptions. Instance methods reuse m_db, which both constructors create,
' while each shared method opens its own connection per call; writes run inside a caller's
' DbTransaction when one is given.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports system.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
<Serializable()> _
Public Class equ_overhall
    ''' <summary>
    ''' Public a_ fields hold the values callers read and edit; their defaults (0, True, empty,
    ''' 1/1/1900) remain when a row is not loaded or a column is DBNull.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_overhall As String = ""
    Public a_str_overhall_codigo As String = ""
    Public a_dbl_horometro As Double = 0
    Public a_dat_fecha_ff As Date = #1/1/1900#
    Public a_int_id_equipo As Integer = 0
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares, never by the loading constructor, and never sent
    ''' back by insert or update.
    ''' </summary>
    Public a_str_equipo_aux As String = ""
    Public a_int_id_documento_ot As Integer = 0
    Public a_str_documento_ot_aux As String = ""
    '  - Variables Locales ------------
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' The m_ fields keep the values last read by the id constructor, so f_strActualizar can tell
    ''' which a_ fields changed. Nothing else writes them, so after insert or update they still hold
    ''' the loaded (or default) values.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_overhall As String = ""
    Private m_str_overhall_codigo As String = ""
    Private m_dbl_horometro As Double = 0
    Private m_dat_fecha_ff As Date = #1/1/1900#
    Private m_int_id_equipo As Integer = 0
    Private m_str_equipo_aux As String = ""
    Private m_int_id_documento_ot As Integer = 0
    Private m_str_documento_ot_aux As String = ""
    Private m_str_uid As String = "" 'identificador único
    Private m_str_eid As String = "" 'identificador del ERP
    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' The connection is not serialized, so a deserialized instance has m_db as Nothing. Only
    ''' f_strInsertar and f_strActualizar reopen it; the other instance methods expect it to be set.
    ''' </summary>
    <NonSerialized> _
   Private m_db As Database
    ''' <summary>
    ''' uid and eid have no setters; they change only when the id constructor loads a row or
    ''' f_strInsertar is called.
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
    ''' Builds an empty record with an open Database handle, ready for f_strInsertar; a_int_id stays
    ''' 0 until the insert returns the new id.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one row by id through reg_equ_overhall. If the procedure returns no row, every field
    ''' keeps its default and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim drd_datos As SqlDataReader = Nothing
        Dim dbc_comando As DbCommand
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        dbc_comando = m_db.GetSqlStringCommand("reg_equ_overhall")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, p_id)
        Try
            drd_datos = m_db.ExecuteReader(dbc_comando)
            If drd_datos.Read Then
                ' Each column is tested by runtime type name, so a DBNull leaves both the a_ field
                ' and its m_ twin at their defaults and they stay equal.
                If drd_datos.Item("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CType(drd_datos.Item("id"), Integer)
                    m_int_id = a_int_id
                End If
                If drd_datos.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = CType(drd_datos.Item("uid"), String)
                End If
                If drd_datos.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = CType(drd_datos.Item("eid"), String)
                End If
                If drd_datos.Item("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CType(drd_datos.Item("active"), Boolean)
                    m_bol_active = a_bol_active
                End If
                If drd_datos.Item("overhall").GetType().ToString() <> "System.DBNull" Then
                    a_str_overhall = CType(drd_datos.Item("overhall"), String)
                    m_str_overhall = a_str_overhall
                End If
                If drd_datos.Item("overhall_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_overhall_codigo = CType(drd_datos.Item("overhall_codigo"), String)
                    m_str_overhall_codigo = a_str_overhall_codigo
                End If
                If drd_datos.Item("horometro").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_horometro = CType(drd_datos.Item("horometro"), Double)
                    m_dbl_horometro = a_dbl_horometro
                End If
                If drd_datos.Item("fecha_ff").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fecha_ff = CType(drd_datos.Item("fecha_ff"), Date)
                    m_dat_fecha_ff = a_dat_fecha_ff
                End If
                If drd_datos.Item("id_equipo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_equipo = CType(drd_datos.Item("id_equipo"), Integer)
                    m_int_id_equipo = a_int_id_equipo
                End If
                ' The column is read as "id_documento.ot" with a dot, unlike the underscore used
                ' in the update and insert parameter names.
                If drd_datos.Item("id_documento.ot").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento_ot = CType(drd_datos.Item("id_documento.ot"), Integer)
                    m_int_id_documento_ot = a_int_id_documento_ot
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing; the Finally block checks IsClosed again, so
            ' a second close is not attempted.
            If drd_datos IsNot Nothing Then
                If Not (drd_datos.IsClosed) Then
                    drd_datos.Close()
                End If
            End If
            ' Errors surface as a new Exception whose message is prefixed with the class name, so
            ' the original exception type and stack trace are not kept.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If drd_datos IsNot Nothing Then
                If Not (drd_datos.IsClosed) Then
                    drd_datos.Close()
                End If
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim dbc_comando As DbCommand
        Dim intResultado As Integer
        Dim strError As String
        strError = ""
        ' Reopens the connection when the instance came from deserialization, where m_db is
        ' Nothing.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        dbc_comando = m_db.GetSqlStringCommand("upd_equ_overhall")
        dbc_comando.CommandType = CommandType.StoredProcedure
        ' The id comes from a_int_id, so changing that field redirects the update to another row.
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_overhall <> m_str_overhall Then
            m_db.AddInParameter(dbc_comando, "@p_overhall", DbType.String, a_str_overhall)
        End If
        If a_str_overhall_codigo <> m_str_overhall_codigo Then
            m_db.AddInParameter(dbc_comando, "@p_overhall_codigo", DbType.String, a_str_overhall_codigo)
        End If
        If a_dbl_horometro <> m_dbl_horometro Then
            m_db.AddInParameter(dbc_comando, "@p_horometro", DbType.Double, a_dbl_horometro)
        End If
        If a_dat_fecha_ff <> m_dat_fecha_ff Then
            m_db.AddInParameter(dbc_comando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
        End If
        If a_int_id_equipo <> m_int_id_equipo Then
            m_db.AddInParameter(dbc_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        End If
        If a_int_id_documento_ot <> m_int_id_documento_ot Then
            m_db.AddInParameter(dbc_comando, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
        End If
        ' The user parameter is spelled "@p_id_usuario_Modifico" here, with a capital M, unlike
        ' the other write methods.
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                intResultado = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbc_comando)
            End If
        Catch ex As Exception
            strError = ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Sends every a_ field, whether or not it changed, and reads the new id from the first row the
    ''' procedure returns into a_int_id. An empty string means success; a missing row gives a fixed
    ''' Spanish message, and an exception gives its own message. The uid and eid are stored on the
    ''' instance before the call, so they stay set even if the insert fails.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim drd_datos As SqlDataReader = Nothing
        Dim dbc_comando As DbCommand
        Dim strError As String
        strError = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbc_comando = m_db.GetSqlStringCommand("ins_equ_overhall")
        dbc_comando.CommandType = CommandType.StoredProcedure
        ' a_bol_active is not passed on insert; only act_equ_overhall sets the active flag.
        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbc_comando, "@p_overhall", DbType.String, a_str_overhall)
        m_db.AddInParameter(dbc_comando, "@p_overhall_codigo", DbType.String, a_str_overhall_codigo)
        m_db.AddInParameter(dbc_comando, "@p_horometro", DbType.Double, a_dbl_horometro)
        m_db.AddInParameter(dbc_comando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
        m_db.AddInParameter(dbc_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        m_db.AddInParameter(dbc_comando, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                drd_datos = m_db.ExecuteReader(dbc_comando, p_trn)
            Else
                drd_datos = m_db.ExecuteReader(dbc_comando)
            End If
            If drd_datos.Read Then
                ' The m_ twins are not updated here, so a following f_strActualizar compares
                ' against the defaults or earlier loaded values, not against what was just
                ' inserted.
                a_int_id = CType(drd_datos.Item("id"), Integer)
            Else
                strError = "No se insertó el registro"
            End If
        Catch ex As Exception
            strError = ex.Message
        Finally
            If drd_datos IsNot Nothing Then
                If Not (drd_datos.IsClosed) Then
                    drd_datos.Close()
                End If
            End If
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Always sends a_bol_active and a_int_id, regardless of m_bol_active, and uses m_db without
    ''' reopening it, so a deserialized instance must be given a connection first by calling
    ''' f_strInsertar or f_strActualizar. Failures come back as the message prefixed with the class
    ''' and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim dbc_comando As DbCommand
        Dim intResultado As Integer
        Dim strError As String
        strError = ""

        dbc_comando = m_db.GetSqlStringCommand("act_equ_overhall")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                intResultado = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbc_comando)
            End If
        Catch ex As Exception
            strError = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Shared variant taking text inputs. The id conversion and parameter setup run before the Try
    ''' block, so a non-numeric id throws instead of returning a message. Only "0" deactivates: "0"
    ''' gives False, while "1", "false" or "" all give True.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim db As Database
        Dim dbc_comando As DbCommand
        Dim intResultado As Integer
        Dim strError As String
        strError = ""
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        dbc_comando = db.GetSqlStringCommand("act_equ_overhall")
        dbc_comando.CommandType = CommandType.StoredProcedure
        db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                intResultado = db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                intResultado = db.ExecuteNonQuery(dbc_comando)
            End If
        Catch ex As Exception
            ' Only this call's own failure is returned as text; the prefix lacks the class name
            ' used by f_strActivar.
            strError = " - f_strActivarXID : " + ex.Message
        End Try
        Return strError
    End Function
    Public Shared Function f_dttequ_overhalles(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts_datos As New DataSet
        Dim dbc_comando As DbCommand
        Dim db As Database

        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbc_comando = db.GetSqlStringCommand("sel_equ_overhalles")
        Else
            dbc_comando = db.GetSqlStringCommand("sel_equ_overhalles_m")
            db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure
        If Not p_str_filtro = "" Then
            db.AddInParameter(dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If Not p_str_orden = "" Then
            db.AddInParameter(dbc_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If Not p_str_campos = "" Then
            db.AddInParameter(dbc_comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            dts_datos = db.ExecuteDataSet(dbc_comando)
            ' The first result table is renamed "equ_overhall" and returned on its own; any
            ' further tables in the DataSet are dropped.
            dts_datos.Tables(0).TableName = "equ_overhall"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttequ_overhalles : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same eid switch as f_dttequ_overhalles, choosing lis_equ_overhalles or lis_equ_overhalles_m,
    ''' with no filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListaequ_overhalles(ByVal p_str_eid As String) As DataTable
        Dim dts_datos As New DataSet
        Dim dbc_comando As DbCommand
        Dim db As Database

        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbc_comando = db.GetSqlStringCommand("lis_equ_overhalles")
        Else
            dbc_comando = db.GetSqlStringCommand("lis_equ_overhalles_m")
            db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure
        Try
            dts_datos = db.ExecuteDataSet(dbc_comando)
            dts_datos.Tables(0).TableName = "equ_overhall"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaequ_overhalles : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the two _aux display fields for a_int_id. It assigns them only when the procedure
    ''' returns exactly one table with exactly one row; otherwise they keep their previous values.
    ''' Needs m_db, so it is not usable on a deserialized instance until a connection is reopened.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dts_ds As New DataSet
        Dim cmdComando As DbCommand
        cmdComando = m_db.GetSqlStringCommand("reg_equ_overhall_aux")
        cmdComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdComando, "@p_id", DbType.Int32, a_int_id)
        Try
            dts_ds = m_db.ExecuteDataSet(cmdComando)
            If dts_ds.Tables.Count = 1 Then
                If dts_ds.Tables(0).Rows.Count = 1 Then
                    a_str_equipo_aux = CType(dts_ds.Tables(0).Rows(0).Item("equipo"), String)
                    a_str_documento_ot_aux = CType(dts_ds.Tables(0).Rows(0).Item("documento_ot"), String)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Calls ins_equ_overhall_aux, the same procedure as f_strInsertar_equ_overhall_aux, with the
    ''' record described by its text values rather than ids. Uses m_db and does not touch any field
    ''' of the instance.
    ''' </summary>
    Public Function f_strActualizar_equ_overhall_aux(ByVal p_str_uid As String, ByVal p_str_overhall As String, ByVal p_str_overhall_codigo As String, ByVal p_str_overhall_equipo_equipo As String, ByVal p_str_overhall_equipo_equipo_codigo As String, ByVal p_str_overhall_equipo_equipo_serial As String, ByVal p_str_overhall_documento_ot_documento_ot As String) As String
        Dim dts_ds As New DataSet
        Dim str_error As String = ""
        Dim dbc_comando As DbCommand
        dbc_comando = m_db.GetSqlStringCommand("ins_equ_overhall_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_overhall", DbType.String, p_str_overhall)
        m_db.AddInParameter(dbc_comando, "@p_overhall_codigo", DbType.String, p_str_overhall_codigo)
        m_db.AddInParameter(dbc_comando, "@p_overhall_equipo_equipo", DbType.String, p_str_overhall_equipo_equipo)
        m_db.AddInParameter(dbc_comando, "@p_overhall_equipo_equipo_codigo", DbType.String, p_str_overhall_equipo_equipo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_overhall_equipo_equipo_serial", DbType.String, p_str_overhall_equipo_equipo_serial)
        m_db.AddInParameter(dbc_comando, "@p_overhall_documento_ot_documento_ot", DbType.String, p_str_overhall_documento_ot_documento_ot)
        Try
            dts_ds = m_db.ExecuteDataSet(dbc_comando)
            ' Returns v_count from the first row of the last result table, converted to String. If
            ' there are no tables or rows, indexing throws and the exception message is returned
            ' instead, so the caller gets either a count or an error text in the same string.
            str_error = dts_ds.Tables(dts_ds.Tables.Count - 1).Rows(0).Item("v_count")
            dts_ds.Dispose()
        Catch ex As Exception
            str_error = ex.Message
        End Try
        Return (str_error)
    End Function
    ''' <summary>
    ''' Identical in parameters, procedure and result handling to f_strActualizar_equ_overhall_aux;
    ''' neither reads nor changes the instance fields.
    ''' </summary>
    Public Function f_strInsertar_equ_overhall_aux(ByVal p_str_uid As String, ByVal p_str_overhall As String, ByVal p_str_overhall_codigo As String, ByVal p_str_overhall_equipo_equipo As String, ByVal p_str_overhall_equipo_equipo_codigo As String, ByVal p_str_overhall_equipo_equipo_serial As String, ByVal p_str_overhall_documento_ot_documento_ot As String) As String
        Dim dts_ds As New DataSet
        Dim str_error As String = ""
        Dim dbc_comando As DbCommand
        dbc_comando = m_db.GetSqlStringCommand("ins_equ_overhall_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_overhall", DbType.String, p_str_overhall)
        m_db.AddInParameter(dbc_comando, "@p_overhall_codigo", DbType.String, p_str_overhall_codigo)
        m_db.AddInParameter(dbc_comando, "@p_overhall_equipo_equipo", DbType.String, p_str_overhall_equipo_equipo)
        m_db.AddInParameter(dbc_comando, "@p_overhall_equipo_equipo_codigo", DbType.String, p_str_overhall_equipo_equipo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_overhall_equipo_equipo_serial", DbType.String, p_str_overhall_equipo_equipo_serial)
        m_db.AddInParameter(dbc_comando, "@p_overhall_documento_ot_documento_ot", DbType.String, p_str_overhall_documento_ot_documento_ot)
        Try
            dts_ds = m_db.ExecuteDataSet(dbc_comando)
            ' The DataSet is disposed only on the success path; when an exception is caught, its
            ' message replaces the v_count result.
            str_error = dts_ds.Tables(dts_ds.Tables.Count - 1).Rows(0).Item("v_count")
            dts_ds.Dispose()
        Catch ex As Exception
            str_error = ex.Message
        End Try
        Return (str_error)
    End Function
End Class
End Namespace
