' Stores and reads the rows that link a fixed visit (visitaFija) to a catalogo item with a
' quantity and a price, by calling stored procedures through the Enterprise Library Database
' object. Each instance holds one row. The id constructor loads it into both the public a_ fields
' and a private m_ copy, and f_strActualizar sends only the a_ fields that differ from that copy.
' Write methods return an empty string on success and error text otherwise, and accept an optional
' transaction. Shared methods list rows or change activity by id without an instance, and the two
' actualizarX methods reuse one instance to resync every link of a visit or a catalogo inside a
' single transaction.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Linq

Namespace capadatos.samm_datos

<Serializable()> _
Public Class cnt_visitaFija_catalogo

    ''' <summary>
    ''' Public a_ fields are the editable values that callers read and set, and that the write
    ''' methods send to the stored procedures.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_visitaFija_catalogo As String = ""
    Public a_dbl_cantidad As Double = 0
    Public a_dbl_precio As Double = 0
    Public a_int_id_visitaFija As Integer = 0
    ''' <summary>
    ''' The two _aux strings are filled only by f_str_enlazarAuxiliares and are never sent back by
    ''' any write method.
    ''' </summary>
    Public a_str_visitaFija_aux As String = ""
    Public a_int_id_catalogo As Integer = 0
    Public a_str_catalogo_aux As String = ""
    ''' <summary>
    ''' The private copies from m_int_id to m_str_catalogo_aux hold the values loaded by the id
    ''' constructor. f_strActualizar compares against them, and no write method refreshes them
    ''' afterwards.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_visitaFija_catalogo As String = ""
    Private m_dbl_cantidad As Double = 0
    Private m_dbl_precio As Double = 0
    Private m_int_id_visitaFija As Integer = 0
    Private m_str_visitaFija_aux As String = ""
    Private m_int_id_catalogo As Integer = 0
    Private m_str_catalogo_aux As String = ""
    ''' <summary>
    ''' uid and eid come from the loaded row or from the arguments of f_strInsertar.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id taken by both constructors and sent as the modifier on every instance write, and
    ''' also as the creator on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialised, so a deserialised instance has no database. f_strInsertar, f_strActualizar,
    ''' f_strActivar, the two _aux methods and the two resync methods recreate it when missing.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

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
    ''' Opens the database handle without loading a row, so the a_ and m_ fields keep their
    ''' defaults. f_strActualizar on such an instance sends every a_ field that differs from 0, ""
    ''' or True.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dtrResultado As SqlDataReader = Nothing
        ' The reg_ procedure is called with @p_id and only its first row is read. If it returns no
        ' row, every field stays at its default and no error is raised.
        Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("reg_cnt_visitaFija_catalogo")
        cmdInsertar.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmdInsertar, "@p_id", DbType.Int32, p_id)
        Try
            dtrResultado = m_db.ExecuteReader(cmdInsertar)
            If dtrResultado.Read Then
                ' Checking the type name skips DBNull columns, so a null value leaves both the a_
                ' and m_ field at their default instead of failing the assignment. Setting both
                ' copies means an unchanged field is later left out of f_strActualizar.
                If dtrResultado("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = dtrResultado!id
                    m_int_id = a_int_id
                End If
                If dtrResultado("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = dtrResultado!uid
                End If
                If dtrResultado("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = dtrResultado!eid
                End If
                If dtrResultado("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = dtrResultado!active
                    m_bol_active = a_bol_active
                End If
                If dtrResultado("visitaFija_catalogo").GetType().ToString() <> "System.DBNull" Then
                    a_str_visitaFija_catalogo = dtrResultado!visitaFija_catalogo
                    m_str_visitaFija_catalogo = a_str_visitaFija_catalogo
                End If
                If dtrResultado("cantidad").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_cantidad = dtrResultado!cantidad
                    m_dbl_cantidad = a_dbl_cantidad
                End If
                If dtrResultado("precio").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_precio = dtrResultado!precio
                    m_dbl_precio = a_dbl_precio
                End If
                If dtrResultado("id_visitaFija").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_visitaFija = dtrResultado!id_visitaFija
                    m_int_id_visitaFija = a_int_id_visitaFija
                End If
                If dtrResultado("id_catalogo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_catalogo = dtrResultado!id_catalogo
                    m_int_id_catalogo = a_int_id_catalogo
                End If
            End If
        Catch ex As Exception
            If Not dtrResultado Is Nothing Then
                If Not dtrResultado.IsClosed Then
                    dtrResultado.Close()
                End If
            End If
            ' The reader is closed before rethrowing, and the message is prefixed with the class
            ' name so a failed load can be located.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not dtrResultado Is Nothing Then
                If Not dtrResultado.IsClosed Then
                    dtrResultado.Close()
                End If
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intNumRegistrosActualizados As Integer
        Dim strMensaje As String = ""
        Dim cmdActualizar As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        cmdActualizar = m_db.GetSqlStringCommand("upd_cnt_visitaFija_catalogo")
        cmdActualizar.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, a_int_id)
        If Not (a_bol_active = m_bol_active) Then
            m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If Not (a_str_visitaFija_catalogo = m_str_visitaFija_catalogo) Then
            m_db.AddInParameter(cmdActualizar, "@p_visitaFija_catalogo", DbType.String, a_str_visitaFija_catalogo)
        End If
        If Not (a_dbl_cantidad = m_dbl_cantidad) Then
            m_db.AddInParameter(cmdActualizar, "@p_cantidad", DbType.Double, a_dbl_cantidad)
        End If
        If Not (a_dbl_precio = m_dbl_precio) Then
            m_db.AddInParameter(cmdActualizar, "@p_precio", DbType.Double, a_dbl_precio)
        End If
        If Not (a_int_id_visitaFija = m_int_id_visitaFija) Then
            m_db.AddInParameter(cmdActualizar, "@p_id_visitaFija", DbType.Int32, a_int_id_visitaFija)
        End If
        If Not (a_int_id_catalogo = m_int_id_catalogo) Then
            m_db.AddInParameter(cmdActualizar, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        End If
        m_db.AddInParameter(cmdActualizar, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs on that transaction's connection, so it commits
            ' or rolls back with the caller's other steps. Without one, the Database object opens
            ' and closes its own connection.
            If Not p_trn Is Nothing Then
                intNumRegistrosActualizados = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
            Else
                intNumRegistrosActualizados = m_db.ExecuteNonQuery(cmdActualizar)
            End If
        Catch ex As Exception
            strMensaje = ex.Message
        End Try
        Return strMensaje
    End Function

    ''' <summary>
    ''' Records uid and eid on the instance and sends every a_ value except id and active, with the
    ''' same user as creator and modifier. The new id is read from the first returned row. The
    ''' result is "" on success, a fixed message when no row comes back, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        Dim dtrResultado As SqlDataReader = Nothing
        Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_cnt_visitaFija_catalogo")
        Dim strMensaje As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmdInsertar.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmdInsertar, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmdInsertar, "@p_visitaFija_catalogo", DbType.String, a_str_visitaFija_catalogo)
        m_db.AddInParameter(cmdInsertar, "@p_cantidad", DbType.Double, a_dbl_cantidad)
        m_db.AddInParameter(cmdInsertar, "@p_precio", DbType.Double, a_dbl_precio)
        m_db.AddInParameter(cmdInsertar, "@p_id_visitaFija", DbType.Int32, a_int_id_visitaFija)
        m_db.AddInParameter(cmdInsertar, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        m_db.AddInParameter(cmdInsertar, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmdInsertar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                dtrResultado = m_db.ExecuteReader(cmdInsertar, p_trn)
            Else
                dtrResultado = m_db.ExecuteReader(cmdInsertar)
            End If
            If dtrResultado.Read Then
                ' Only a_int_id changes. m_int_id and the other m_ copies keep their earlier
                ' values.
                a_int_id = dtrResultado!id
            Else
                strMensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            strMensaje = ex.Message
        Finally
            If Not dtrResultado Is Nothing Then
                If Not dtrResultado.IsClosed Then
                    dtrResultado.Close()
                End If
            End If
        End Try

        Return strMensaje
    End Function

    ''' <summary>
    ''' Unlike f_strActualizar, this always sends a_bol_active, so it sets the flag of row a_int_id
    ''' to whatever the instance holds. The resync methods rely on this by setting a_int_id and
    ''' a_bol_active before each call. Errors are returned with the class and method name as prefix.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intNumRegistrosActualizados As Integer
        Dim strMensaje As String = ""
        Dim cmdActividad As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        cmdActividad = m_db.GetSqlStringCommand("act_cnt_visitaFija_catalogo")
        cmdActividad.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdActividad, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmdActividad, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmdActividad, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                intNumRegistrosActualizados = m_db.ExecuteNonQuery(cmdActividad, p_trn)
            Else
                intNumRegistrosActualizados = m_db.ExecuteNonQuery(cmdActividad)
            End If
        Catch ex As Exception
            strMensaje = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return strMensaje
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar that needs no instance. The id text goes through CInt before the
    ''' try block, so a non-numeric id throws instead of returning a message. An active text of "0"
    ''' means inactive, and any other text, including "", means active. p_trn may be Nothing to run
    ''' without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim intNumRegistrosActualizados As Integer
        Dim strMensaje As String = ""
        Dim m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmdActividad As DbCommand
        cmdActividad = m_db.GetSqlStringCommand("act_cnt_visitaFija_catalogo")
        cmdActividad.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdActividad, "@p_id", DbType.Int32, CInt(p_int_id))
        m_db.AddInParameter(cmdActividad, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(cmdActividad, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                intNumRegistrosActualizados = m_db.ExecuteNonQuery(cmdActividad, p_trn)
            Else
                intNumRegistrosActualizados = m_db.ExecuteNonQuery(cmdActividad)
            End If
        Catch ex As Exception
            strMensaje = " - f_strActivarXID : " + ex.Message
        End Try
        Return strMensaje
    End Function

    ''' <summary>
    ''' An empty eid selects the unscoped sel_ procedure, and any other eid selects the _m variant
    ''' and passes it. Filter, order and fields are added only when non-empty, so an empty string
    ''' leaves that parameter out for the procedure to handle. The resync methods pass a filter text
    ''' such as "[id_visitaFija]=42". The first result table is renamed and returned, and failures
    ''' are rethrown with the method name.
    ''' </summary>
    Public Shared Function f_dttcnt_visitaFija_catalogos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dtsResultado As New DataSet
        Dim m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmdSeleccionar As DbCommand

        If p_str_eid = "" Then
            cmdSeleccionar = m_db.GetSqlStringCommand("sel_cnt_visitaFija_catalogos")
        Else
            cmdSeleccionar = m_db.GetSqlStringCommand("sel_cnt_visitaFija_catalogos_m")
            m_db.AddInParameter(cmdSeleccionar, "@p_eid", DbType.String, p_str_eid)
        End If

        cmdSeleccionar.CommandType = CommandType.StoredProcedure
        If Not p_str_filtro = "" Then
            m_db.AddInParameter(cmdSeleccionar, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If Not p_str_orden = "" Then
            m_db.AddInParameter(cmdSeleccionar, "@p_orden", DbType.String, p_str_orden)
        End If
        If Not p_str_campos = "" Then
            m_db.AddInParameter(cmdSeleccionar, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            dtsResultado = m_db.ExecuteDataSet(cmdSeleccionar)
            dtsResultado.Tables(0).TableName = "cnt_visitaFija_catalogo"
            Return dtsResultado.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcnt_visitaFija_catalogos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same choice between the plain and _m procedures by eid as f_dttcnt_visitaFija_catalogos, but
    ''' with no filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListacnt_visitaFija_catalogos(ByVal p_str_eid As String) As DataTable
        Dim dtsResultado As New DataSet
        Dim m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmdSeleccionar As DbCommand

        If p_str_eid = "" Then
            cmdSeleccionar = m_db.GetSqlStringCommand("lis_cnt_visitaFija_catalogos")
        Else
            cmdSeleccionar = m_db.GetSqlStringCommand("lis_cnt_visitaFija_catalogos_m")
            m_db.AddInParameter(cmdSeleccionar, "@p_eid", DbType.String, p_str_eid)
        End If

        cmdSeleccionar.CommandType = CommandType.StoredProcedure
        Try
            dtsResultado = m_db.ExecuteDataSet(cmdSeleccionar)
            dtsResultado.Tables(0).TableName = "cnt_visitaFija_catalogo"
            Return dtsResultado.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacnt_visitaFija_catalogos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the two display strings for a_int_id only when exactly one table with exactly one row
    ''' comes back; otherwise they keep their previous values. It uses m_db as set by a constructor,
    ''' so it needs an instance that was built rather than deserialised.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsResultado As New DataSet
        Dim cmdSeleccionar As DbCommand
        cmdSeleccionar = m_db.GetSqlStringCommand("reg_cnt_visitaFija_catalogo_aux")
        cmdSeleccionar.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdSeleccionar, "@p_id", DbType.Int32, a_int_id)

        Try
            dtsResultado = m_db.ExecuteDataSet(cmdSeleccionar)
            If dtsResultado.Tables.Count = 1 Then
                If dtsResultado.Tables(0).Rows.Count = 1 Then
                    a_str_visitaFija_aux = dtsResultado.Tables(0).Rows(0)("visitaFija")
                    a_str_catalogo_aux = dtsResultado.Tables(0).Rows(0)("catalogo")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the five strings to the ins_..._aux procedure and returns, as text, the v_count
    ''' column of the first row of the last result table. Any failure, including an empty last
    ''' table, returns the exception message instead, so callers tell success from failure only by
    ''' the content.
    ''' </summary>
    Public Function f_strActualizar_cnt_visitaFija_catalogo_aux(p_str_uid As String, p_str_visitaFija_catalogo_visitaFija_visitaFija As String, p_str_visitaFija_catalogo_visitaFija_visitaFija_codigo As String, p_str_visitaFija_catalogo_catalogo_catalogo As String, p_str_visitaFija_catalogo_catalogo_catalogo_codigo As String) As String
        Dim dtrResultado As DataSet = New DataSet
        Dim strMensaje As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_cnt_visitaFija_catalogo_aux")
        cmdInsertar.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmdInsertar, "@p_visitaFija_catalogo_visitaFija_visitaFija", DbType.String, p_str_visitaFija_catalogo_visitaFija_visitaFija)
        m_db.AddInParameter(cmdInsertar, "@p_visitaFija_catalogo_visitaFija_visitaFija_codigo", DbType.String, p_str_visitaFija_catalogo_visitaFija_visitaFija_codigo)
        m_db.AddInParameter(cmdInsertar, "@p_visitaFija_catalogo_catalogo_catalogo", DbType.String, p_str_visitaFija_catalogo_catalogo_catalogo)
        m_db.AddInParameter(cmdInsertar, "@p_visitaFija_catalogo_catalogo_catalogo_codigo", DbType.String, p_str_visitaFija_catalogo_catalogo_catalogo_codigo)
        Try
            dtrResultado = m_db.ExecuteDataSet(cmdInsertar)
            strMensaje = dtrResultado.Tables(dtrResultado.Tables.Count - 1).Rows(0)("v_count")
            dtrResultado.Dispose()
        Catch ex As Exception
            strMensaje = ex.Message
        End Try
        Return strMensaje
    End Function

    ''' <summary>
    ''' Same procedure, parameters and result handling as
    ''' f_strActualizar_cnt_visitaFija_catalogo_aux.
    ''' </summary>
    Public Function f_strInsertar_cnt_visitaFija_catalogo_aux(p_str_uid As String, p_str_visitaFija_catalogo_visitaFija_visitaFija As String, p_str_visitaFija_catalogo_visitaFija_visitaFija_codigo As String, p_str_visitaFija_catalogo_catalogo_catalogo As String, p_str_visitaFija_catalogo_catalogo_catalogo_codigo As String) As String
        Dim dtrResultado As DataSet = New DataSet
        Dim strMensaje As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_cnt_visitaFija_catalogo_aux")
        cmdInsertar.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmdInsertar, "@p_visitaFija_catalogo_visitaFija_visitaFija", DbType.String, p_str_visitaFija_catalogo_visitaFija_visitaFija)
        m_db.AddInParameter(cmdInsertar, "@p_visitaFija_catalogo_visitaFija_visitaFija_codigo", DbType.String, p_str_visitaFija_catalogo_visitaFija_visitaFija_codigo)
        m_db.AddInParameter(cmdInsertar, "@p_visitaFija_catalogo_catalogo_catalogo", DbType.String, p_str_visitaFija_catalogo_catalogo_catalogo)
        m_db.AddInParameter(cmdInsertar, "@p_visitaFija_catalogo_catalogo_catalogo_codigo", DbType.String, p_str_visitaFija_catalogo_catalogo_catalogo_codigo)
        Try
            dtrResultado = m_db.ExecuteDataSet(cmdInsertar)
            strMensaje = dtrResultado.Tables(dtrResultado.Tables.Count - 1).Rows(0)("v_count")
            dtrResultado.Dispose()
        Catch ex As Exception
            strMensaje = ex.Message
        End Try
        Return strMensaje
    End Function

    ''' <summary>
    ''' Makes the active links of visit p_int_idvisitaFija match the catalogo ids given, inside one
    ''' transaction on its own connection. It reuses this instance as a scratch row and overwrites
    ''' a_int_id, a_bol_active, a_int_id_visitaFija and a_int_id_catalogo, so afterwards it no
    ''' longer describes the row it was built from. Example: rows for catalogo 5 (id 10) and 7 (id
    ''' 11) with input {5, 9}. Rows 10 and 11 are deactivated, row 10 is reactivated, and a row for
    ''' 9 is inserted, leaving 7 inactive.
    ''' </summary>
    Public Function f_str_actualizarXvisitaFija(ByVal catalogo() As Integer, ByVal p_int_idvisitaFija As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim str_mensaje As String = "", trans As DbTransaction
        Dim dt As DataTable

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Using cnx As DbConnection = m_db.CreateConnection()
            cnx.Open()
            trans = cnx.BeginTransaction()
            Try
                ' The current links are read once, before any change, so rows inserted below are
                ' not in dt. A catalogo id that repeats in the input and is absent from dt is
                ' therefore inserted once per repetition.
                dt = f_dttcnt_visitaFija_catalogos("[id_visitaFija]=" & p_int_idvisitaFija, "", "id,[id_catalogo],active", p_str_eid)
                ' Step one sets every existing link of the visit to inactive.
                a_bol_active = False
                For Each dr As DataRow In dt.Rows
                    Me.a_int_id = dr("id")
                    str_mensaje += Me.f_strActivar(trans)
                Next

                ' Step two reactivates the existing row of each requested id, found by a linear
                ' scan of dt, or inserts a row when none matches. a_bol_active doubles as the
                ' found flag.
                For Each already_param In catalogo
                    Me.a_bol_active = False
                    For Each dr As DataRow In dt.Rows
                        If already_param = dr("id_catalogo") Then
                            Me.a_bol_active = True
                            Me.a_int_id = dr("id")
                            str_mensaje += Me.f_strActivar(trans)
                            Exit For
                        End If
                    Next

                    ' At this point a_bol_active is False. f_strInsertar does not send active, so
                    ' the new row's flag is left to the insert procedure.
                    If Not Me.a_bol_active Then
                        Me.a_int_id_visitaFija = p_int_idvisitaFija
                        Me.a_int_id_catalogo = already_param
                        str_mensaje += Me.f_strInsertar(p_str_uid, p_str_eid, trans)
                    End If
                Next
                ' f_strActivar and f_strInsertar return error text instead of throwing. Their
                ' failures are appended to str_mensaje and the transaction is then rolled back
                ' instead of committed.
                If str_mensaje = "" Then trans.Commit() Else trans.Rollback()
            Catch ex As Exception
                ' Exceptions, for example from the list query or a failed conversion of a column
                ' value, roll back and append their message. A rollback that itself fails appends
                ' its type and message.
                Try
                    trans.Rollback()
                    str_mensaje += ex.Message
                Catch exRoll As Exception
                    str_mensaje += "Rollback Exception Type: " & exRoll.GetType().ToString()
                    str_mensaje += " - Message: " & exRoll.Message
                End Try
            Finally
                cnx.Close()
            End Try
        End Using
        Return str_mensaje
    End Function

    ''' <summary>
    ''' Same deactivate-all, then reactivate-or-insert steps as f_str_actualizarXvisitaFija, with
    ''' the roles swapped. Here catalogo p_int_idcatalogo is fixed and its active links are made to
    ''' match the visit ids given, in one transaction, with the same overwriting of this instance's
    ''' a_ fields.
    ''' </summary>
    Public Function f_str_actualizarXcatalogo(ByVal visitaFija() As Integer, ByVal p_int_idcatalogo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim str_mensaje As String = "", trans As DbTransaction
        Dim dt As DataTable

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Using cnx As DbConnection = m_db.CreateConnection()
            cnx.Open()
            trans = cnx.BeginTransaction()
            Try
                ' The field list keeps id, id_visitaFija and active. dt is read once before any
                ' change, so a repeated visit id that is not yet linked is inserted once per
                ' repetition.
                dt = f_dttcnt_visitaFija_catalogos("[id_catalogo]=" & p_int_idcatalogo, "", "id,[id_visitaFija],active", p_str_eid)
                a_bol_active = False
                For Each dr As DataRow In dt.Rows
                    Me.a_int_id = dr("id")
                    str_mensaje += Me.f_strActivar(trans)
                Next

                For Each already_param In visitaFija
                    Me.a_bol_active = False
                    For Each dr As DataRow In dt.Rows
                        If already_param = dr("id_visitaFija") Then
                            Me.a_bol_active = True
                            Me.a_int_id = dr("id")
                            str_mensaje += Me.f_strActivar(trans)
                            Exit For
                        End If
                    Next

                    If Not Me.a_bol_active Then
                        Me.a_int_id_catalogo = p_int_idcatalogo
                        Me.a_int_id_visitaFija = already_param
                        str_mensaje += Me.f_strInsertar(p_str_uid, p_str_eid, trans)
                    End If
                Next
                ' Error text returned by any f_strActivar or f_strInsertar call makes the whole
                ' resync roll back.
                If str_mensaje = "" Then trans.Commit() Else trans.Rollback()
            Catch ex As Exception
                Try
                    trans.Rollback()
                    str_mensaje += ex.Message
                Catch exRoll As Exception
                    str_mensaje += "Rollback Exception Type: " & exRoll.GetType().ToString()
                    str_mensaje += " - Message: " & exRoll.Message
                End Try
            Finally
                cnx.Close()
            End Try
        End Using
        Return str_mensaje
    End Function
End Class
End Namespace
