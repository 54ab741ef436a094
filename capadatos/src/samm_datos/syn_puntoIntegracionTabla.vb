' Maps one row of the integration-point tables to an object, reading and writing it through stored
' procedures on an Enterprise Library Database. The object holds public a_ fields that callers
' edit and a private m_ snapshot of the values last loaded or saved. The loading constructor fills
' both copies. f_strActualizar sends only the fields whose a_ value differs from the snapshot,
' then copies them into it. Insert, update and activation return an error string, empty on
' success, while loading, the list functions and f_str_enlazarAuxiliares throw a wrapped
' exception; the shared functions open their own connection on each call.
Imports System.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports capadatos

Namespace capadatos.samm_datos
''' <summary>
''' Only the field values are serialized; m_db is excluded, so after deserialization it is Nothing
''' and each instance method rebuilds it before use.
''' </summary>
<Serializable()> _
Public Class syn_puntoIntegracionTabla

#Region "Atributos"
    ''' <summary>
    ''' Editable values that the write methods send. a_int_id stays 0 until the loading constructor
    ''' finds a row or f_strInsertar reads back the new id.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_puntoIntegracionTabla As String = ""
    Public a_str_puntoIntegracionTabla_codigo As String = ""
    Public a_int_id_puntoIntegracion As Integer = 0
    ''' <summary>
    ''' Never read from the main row or sent to the database; only f_str_enlazarAuxiliares fills it.
    ''' </summary>
    Public a_str_puntoIntegracion_aux As String = ""
    Public a_str_tabla As String = ""
    ''' <summary>
    ''' The m_ snapshot is set by the loading constructor. f_strActualizar refreshes it after a
    ''' successful update; f_strActivar does not refresh it.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_puntoIntegracionTabla As String = ""
    Private m_str_puntoIntegracionTabla_codigo As String = ""
    Private m_int_id_puntoIntegracion As Integer = 0
    Private m_str_puntoIntegracion_aux As String = ""
    Private m_str_tabla As String = ""
    ''' <summary>
    ''' uid and eid are set only by the loading constructor or by f_strInsertar, are exposed through
    ''' the getters below and are never sent by an update.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id given to either constructor; it is sent as the modifying user on update and
    ''' activation, and as both creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
#End Region

    <NonSerialized()> Private m_db As Database

    Function f_str_getUid() As String
        f_str_getUid = m_str_uid
    End Function

    Function f_str_getEid() As String
        f_str_getEid = m_str_eid
    End Function

    Function f_int_getIdUsuarioModifico() As Integer
        f_int_getIdUsuarioModifico = m_int_id_usuario_modifico
    End Function

#Region "Constructores"

    ''' <summary>
    ''' Constructor for a new record. Fields keep their defaults until the caller sets them and
    ''' calls f_strInsertar, and the m_ snapshot also stays at its defaults.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim r_drd_reader As SqlDataReader = Nothing
        Dim l_dbc_comando As Common.DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("reg_syn_puntoIntegracionTabla")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_id)
        Try
            r_drd_reader = m_db.ExecuteReader(l_dbc_comando)
            If r_drd_reader.Read Then
                ' A column is copied only when its value is not DBNull, detected by comparing the
                ' type name. For example, a NULL tabla leaves a_str_tabla and m_str_tabla both "".
                If r_drd_reader("id").GetType.ToString() <> "System.DBNull" Then
                    a_int_id = r_drd_reader("id")
                    m_int_id = a_int_id
                End If
                If r_drd_reader("uid").GetType.ToString() <> "System.DBNull" Then
                    m_str_uid = r_drd_reader("uid")
                End If
                If r_drd_reader("eid").GetType.ToString() <> "System.DBNull" Then
                    m_str_eid = r_drd_reader("eid")
                End If
                If r_drd_reader("active").GetType.ToString() <> "System.DBNull" Then
                    a_bol_active = r_drd_reader("active")
                    m_bol_active = a_bol_active
                End If
                If r_drd_reader("puntoIntegracionTabla").GetType.ToString() <> "System.DBNull" Then
                    a_str_puntoIntegracionTabla = r_drd_reader("puntoIntegracionTabla")
                    m_str_puntoIntegracionTabla = a_str_puntoIntegracionTabla
                End If
                If r_drd_reader("puntoIntegracionTabla_codigo").GetType.ToString() <> "System.DBNull" Then
                    a_str_puntoIntegracionTabla_codigo = r_drd_reader("puntoIntegracionTabla_codigo")
                    m_str_puntoIntegracionTabla_codigo = a_str_puntoIntegracionTabla_codigo
                End If
                If r_drd_reader("id_puntoIntegracion").GetType.ToString() <> "System.DBNull" Then
                    a_int_id_puntoIntegracion = r_drd_reader("id_puntoIntegracion")
                    m_int_id_puntoIntegracion = a_int_id_puntoIntegracion
                End If
                If r_drd_reader("tabla").GetType.ToString() <> "System.DBNull" Then
                    a_str_tabla = r_drd_reader("tabla")
                    m_str_tabla = a_str_tabla
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before the wrapped exception is raised. The Finally block also
            ' runs, and its IsClosed check stops a second Close.
            If Not (r_drd_reader Is Nothing) Then
                If Not (r_drd_reader.IsClosed) Then
                    r_drd_reader.Close()
                End If
            End If
            ' The message is prefixed with the runtime class name so the failing loader can be
            ' identified; the original stack trace is not kept.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not (r_drd_reader Is Nothing) Then
                If Not (r_drd_reader.IsClosed) Then
                    r_drd_reader.Close()
                End If
            End If
        End Try
    End Sub

#End Region

#Region "Funciones Publicas"

    Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim r_int_num As Integer
        Dim r_str_Error As String = ""
        Dim l_dbc_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        l_dbc_comando = m_db.GetSqlStringCommand("upd_syn_puntoIntegracionTabla")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_puntoIntegracionTabla <> m_str_puntoIntegracionTabla Then m_db.AddInParameter(l_dbc_comando, "@p_puntoIntegracionTabla", DbType.String, a_str_puntoIntegracionTabla)
        If a_str_puntoIntegracionTabla_codigo <> m_str_puntoIntegracionTabla_codigo Then m_db.AddInParameter(l_dbc_comando, "@p_puntoIntegracionTabla_codigo", DbType.String, a_str_puntoIntegracionTabla_codigo)
        If a_int_id_puntoIntegracion <> m_int_id_puntoIntegracion Then m_db.AddInParameter(l_dbc_comando, "@p_id_puntoIntegracion", DbType.Int32, a_int_id_puntoIntegracion)
        If a_str_tabla <> m_str_tabla Then m_db.AddInParameter(l_dbc_comando, "@p_tabla", DbType.String, a_str_tabla)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command runs on the caller's connection and the caller
            ' commits or rolls back; without one, Database opens and closes its own connection.
            If Not p_trn Is Nothing Then
                r_int_num = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                r_int_num = m_db.ExecuteNonQuery(l_dbc_comando)
            End If
            ' The snapshot is refreshed only when ExecuteNonQuery does not throw, so after a
            ' failure the next call resends the same differences. The affected-row count is not
            ' checked, so an update that touches no row still refreshes the snapshot and returns
            ' "".
            m_bol_active = a_bol_active
            m_str_puntoIntegracionTabla = a_str_puntoIntegracionTabla
            m_str_puntoIntegracionTabla_codigo = a_str_puntoIntegracionTabla_codigo
            m_int_id_puntoIntegracion = a_int_id_puntoIntegracion
            m_str_tabla = a_str_tabla
        Catch ex As Exception
            ' Failures come back as the message text instead of an exception, so callers must test
            ' the result for a non-empty string.
            r_str_Error = ex.Message
        End Try

        Return r_str_Error
    End Function

    ''' <summary>
    ''' Insert sends every editable field regardless of the snapshot; a_bol_active is not sent. uid
    ''' and eid are stored before execution, so they stay set even if the insert fails. The m_
    ''' snapshot is not updated here, so a following f_strActualizar compares against the
    ''' constructor defaults.
    ''' </summary>
    Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim r_drd_reader As SqlDataReader = Nothing
        Dim l_dbc_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_syn_puntoIntegracionTabla")
        Dim r_str_Error As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(l_dbc_comando, "@p_puntoIntegracionTabla", DbType.String, a_str_puntoIntegracionTabla)
        m_db.AddInParameter(l_dbc_comando, "@p_puntoIntegracionTabla_codigo", DbType.String, a_str_puntoIntegracionTabla_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_id_puntoIntegracion", DbType.Int32, a_int_id_puntoIntegracion)
        m_db.AddInParameter(l_dbc_comando, "@p_tabla", DbType.String, a_str_tabla)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                r_drd_reader = m_db.ExecuteReader(l_dbc_comando, p_trn)
            Else
                r_drd_reader = m_db.ExecuteReader(l_dbc_comando)
            End If
            ' The procedure must return a row whose id column holds the new key. If it returns no
            ' row, the result is a fixed error text and a_int_id keeps its previous value.
            If r_drd_reader.Read Then
                a_int_id = r_drd_reader("id")
            Else
                r_str_Error = "No se insertó el registro"
            End If

        Catch ex As Exception
            r_str_Error = ex.Message
        Finally
            If Not (r_drd_reader Is Nothing) Then
                If Not (r_drd_reader.IsClosed) Then
                    r_drd_reader.Close()
                End If
            End If
        End Try

        Return r_str_Error
    End Function

    Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim r_int_num As Integer
        Dim r_str_Error As String = ""
        Dim l_dbc_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        l_dbc_comando = m_db.GetSqlStringCommand("act_syn_puntoIntegracionTabla")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                r_int_num = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                r_int_num = m_db.ExecuteNonQuery(l_dbc_comando)
            End If
        Catch ex As Exception
            ' Unlike f_strActualizar, the message is prefixed with the class and method name.
            r_str_Error = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return r_str_Error
    End Function

#End Region

#Region "Funciones Compartidas"

    ''' <summary>
    ''' Activation by id without loading the record; it builds its own Database. p_trn may be
    ''' Nothing, in which case the command runs outside a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        Dim r_int_num As Integer
        Dim r_str_Error As String = ""
        Dim l_db_db As Database
        Dim l_dbc_comando As Common.DbCommand

        l_db_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        l_dbc_comando = l_db_db.GetSqlStringCommand("act_syn_puntoIntegracionTabla")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' The string-to-Integer conversion runs before the Try, so a non-numeric id raises an
        ' exception to the caller instead of returning a message.
        l_db_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" gives False; any other value, for example "1", "" or "False",
        ' gives True.
        l_db_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_db_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                r_int_num = l_db_db.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                r_int_num = l_db_db.ExecuteNonQuery(l_dbc_comando)
            End If
        Catch ex As Exception
            r_str_Error = " - f_strActivarXID : " + ex.Message
        End Try

        Return r_str_Error
    End Function

    Shared Function f_dttsyn_puntoIntegracionTablas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbc As Common.DbCommand
        Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbc = l_db_db.GetSqlStringCommand("sel_syn_puntoIntegracionTablas")
        Else
            dbc = l_db_db.GetSqlStringCommand("sel_syn_puntoIntegracionTablas_m")
            l_db_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then l_db_db.AddInParameter(dbc, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then l_db_db.AddInParameter(dbc, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then l_db_db.AddInParameter(dbc, "@p_campos", DbType.String, p_str_campos)

        Try
            ds = l_db_db.ExecuteDataSet(dbc)
            ' Only the first result table is renamed and returned; any further tables from the
            ' procedure are dropped.
            ds.Tables(0).TableName = "syn_puntoIntegracionTabla"

            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttsyn_puntoIntegracionTablas : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same eid-based choice of procedure as the filtered list, but with no filter, order or field
    ''' parameters.
    ''' </summary>
    Shared Function f_dttListasyn_puntoIntegracionTablas(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbc As Common.DbCommand
        Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbc = l_db_db.GetSqlStringCommand("lis_syn_puntoIntegracionTablas")
        Else
            dbc = l_db_db.GetSqlStringCommand("lis_syn_puntoIntegracionTablas_m")
            l_db_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc.CommandType = CommandType.StoredProcedure

        Try
            ds = l_db_db.ExecuteDataSet(dbc)
            ds.Tables(0).TableName = "syn_puntoIntegracionTabla"

            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListasyn_puntoIntegracionTablas : " + ex.Message)
        End Try

    End Function

#End Region

#Region "Funciones Privadas"

    ''' <summary>
    ''' Needs a_int_id set, either by loading or by a successful insert. It assigns
    ''' a_str_puntoIntegracion_aux only when the result has exactly one table with exactly one row;
    ''' any other shape leaves the previous value unchanged.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dts_aux As New DataSet
        Dim dbc As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        dbc = m_db.GetSqlStringCommand("reg_syn_puntoIntegracionTabla_aux")

        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)

        Try
            l_dts_aux = m_db.ExecuteDataSet(dbc)
            If l_dts_aux.Tables.Count = 1 Then
                If l_dts_aux.Tables(0).Rows.Count = 1 Then
                    ' The value is converted implicitly to String, so a NULL puntoIntegracion
                    ' fails the conversion and comes out as the wrapped exception below.
                    a_str_puntoIntegracion_aux = l_dts_aux.Tables(0).Rows(0)("puntoIntegracion")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub

#End Region

End Class
End Namespace
