' Maps one row that links a catalog item to a price list, with its sale price and discount
' percentage, onto stored procedures called through Enterprise Library's Database. Instances carry
' two copies of each column: m_ holds what the constructor loaded or the last successful update
' saved, and a_ is the public copy callers edit. Insert, update and activate each build one
' command and report failure as returned text rather than as an exception. The shared methods
' query or toggle rows without an instance. The two sync methods combine a query, activations and
' inserts inside one transaction.
Imports Microsoft.Practices.EnterpriseLibrary.Data

Imports System.Data.Common
Imports System.Data.SqlTypes
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Math

Namespace capadatos.samm_datos
<Serializable()> Public Class cat_catalogo_listaPrecio
#Region "---------------- Atributos ----------------"
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' Key used by f_strActualizar, f_strActivar and f_str_enlazarAuxiliares; it is filled by the
    ''' id constructor and replaced by f_strInsertar with the id the database returns.
    ''' </summary>
    Public a_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Public a_bol_active As Boolean = True
    Private m_str_catalogo_listaPrecio As String = ""
    Public a_str_catalogo_listaPrecio As String = ""
    Private m_dbl_PrecioVenta As Double = 0
    Public a_dbl_PrecioVenta As Double = 0
    Private m_int_id_catalogo As Integer = 0
    Public a_int_id_catalogo As Integer = 0
    ''' <summary>
    ''' Display text filled only by f_str_enlazarAuxiliares; it is never sent back to the database.
    ''' </summary>
    Private m_str_catalogo_aux As String = ""
    Public a_str_catalogo_aux As String = ""
    Private m_int_id_listaPrecio As Integer = 0
    Public a_int_id_listaPrecio As Integer = 0
    Private m_str_listaPrecio_aux As String = ""
    Public a_str_listaPrecio_aux As String = ""
    Private m_dbl_porcDto As Double = 0
    Public a_dbl_porcDto As Double = 0
    ''' <summary>
    ''' Set from the loaded row or by f_strInsertar; only the insert procedure receives these
    ''' values.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' m_db is not serialized. After deserialization it is Nothing, and f_strInsertar,
    ''' f_strActualizar, f_strActivar, f_str_enlazarAuxiliares and the two f_str_actualizarX sync
    ''' methods create it again.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
#End Region
#Region "---------------- Getters ----------------"
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
#End Region
#Region "---------------- Constructores ----------------"
    ''' <summary>
    ''' Leaves every a_ field at its default, ready for callers to fill before f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub
    ''' <summary>
    ''' Loads one row by key into both the a_ and m_ copies; if the procedure returns no row, every
    ''' field keeps its default and a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dtrResultado As SqlDataReader = Nothing
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("reg_cat_catalogo_listaPrecio")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)
        Try
            dtrResultado = m_db.ExecuteReader(dbcComando)
            ' Only the first row is read; any further rows are ignored.
            If dtrResultado.Read Then
                ' A DBNull column is skipped, so the field keeps its default instead of failing
                ' the cast.
                If dtrResultado("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = dtrResultado("id") : m_int_id = a_int_id
                End If
                If dtrResultado("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = dtrResultado("uid")
                End If
                If dtrResultado("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = dtrResultado("eid")
                End If
                If dtrResultado("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = dtrResultado("active") : m_bol_active = a_bol_active
                End If
                If dtrResultado("catalogo_listaPrecio").GetType.ToString <> "System.DBNull" Then
                    a_str_catalogo_listaPrecio = dtrResultado("catalogo_listaPrecio") : m_str_catalogo_listaPrecio = a_str_catalogo_listaPrecio
                End If
                If dtrResultado("PrecioVenta").GetType.ToString <> "System.DBNull" Then
                    a_dbl_PrecioVenta = dtrResultado("PrecioVenta") : m_dbl_PrecioVenta = a_dbl_PrecioVenta
                End If
                If dtrResultado("id_catalogo").GetType.ToString <> "System.DBNull" Then
                    a_int_id_catalogo = dtrResultado("id_catalogo") : m_int_id_catalogo = a_int_id_catalogo
                End If
                If dtrResultado("id_listaPrecio").GetType.ToString <> "System.DBNull" Then
                    a_int_id_listaPrecio = dtrResultado("id_listaPrecio") : m_int_id_listaPrecio = a_int_id_listaPrecio
                End If
                If dtrResultado("porcDto").GetType.ToString <> "System.DBNull" Then
                    a_dbl_porcDto = dtrResultado("porcDto") : m_dbl_porcDto = a_dbl_porcDto
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing; the Finally block checks IsClosed, so it
            ' does not close it a second time.
            If Not dtrResultado Is Nothing Then
                If Not dtrResultado.IsClosed Then
                    dtrResultado.Close()
                End If
            End If
            ' Unlike the write methods, this constructor throws, with the type name added in front
            ' of the original message.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not dtrResultado Is Nothing Then
                If Not dtrResultado.IsClosed Then
                    dtrResultado.Close()
                End If
            End If
        End Try

    End Sub
#End Region
#Region "---------------- Metodos ----------------"
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim inRegistrosAfectados As Integer
        Dim strResultado As String = ""

        ' m_db must be created before GetSqlStringCommand can build the command.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("upd_cat_catalogo_listaPrecio")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        ' Each m_ field keeps the value loaded by the constructor, and its a_ twin is the editable
        ' copy. Only fields whose a_ value differs from m_ are sent as parameters, so unchanged
        ' columns are left out of the call. The m_ values are updated after a successful call.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_catalogo_listaPrecio <> m_str_catalogo_listaPrecio Then
            m_db.AddInParameter(dbcComando, "@p_catalogo_listaPrecio", DbType.String, a_str_catalogo_listaPrecio)
        End If
        If a_dbl_PrecioVenta <> m_dbl_PrecioVenta Then
            m_db.AddInParameter(dbcComando, "@p_PrecioVenta", DbType.Double, a_dbl_PrecioVenta)
        End If
        If a_int_id_catalogo <> m_int_id_catalogo Then
            m_db.AddInParameter(dbcComando, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        End If
        If a_int_id_listaPrecio <> m_int_id_listaPrecio Then
            m_db.AddInParameter(dbcComando, "@p_id_listaPrecio", DbType.Int32, a_int_id_listaPrecio)
        End If
        If a_dbl_porcDto <> m_dbl_porcDto Then
            m_db.AddInParameter(dbcComando, "@p_porcDto", DbType.Double, a_dbl_porcDto)
        End If
        ' The user id is sent on every call, even when no column changed.
        m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins that transaction's connection; without one, the
            ' Database opens and closes its own connection.
            If Not p_trn Is Nothing Then
                inRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                inRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando)
            End If
            ' These assignments are reached only if ExecuteNonQuery did not throw, so after a
            ' failed call the differences stay pending and a retry sends them again.
            m_bol_active = a_bol_active : m_str_catalogo_listaPrecio = a_str_catalogo_listaPrecio : m_dbl_PrecioVenta = a_dbl_PrecioVenta
            m_int_id_catalogo = a_int_id_catalogo : m_int_id_listaPrecio = a_int_id_listaPrecio : m_dbl_porcDto = a_dbl_porcDto
        Catch ex As Exception
            strResultado = ex.Message
        End Try

        Return strResultado

    End Function
    ''' <summary>
    ''' Sends every a_ column except active, whatever its value, and returns an empty string or an
    ''' error text. On success the new key is put in a_int_id, but the m_ copies are not updated, so
    ''' a later f_strActualizar on the same object compares against the values loaded by the
    ''' constructor.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' m_db is created here if it is still missing.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim dtrResultado As SqlDataReader = Nothing
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_listaPrecio")
        Dim strResultado As String = ""
        ' uid and eid are stored before the call, so they stay set even if the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbcComando, "@p_catalogo_listaPrecio", DbType.String, a_str_catalogo_listaPrecio)

        m_db.AddInParameter(dbcComando, "@p_PrecioVenta", DbType.Double, a_dbl_PrecioVenta)

        m_db.AddInParameter(dbcComando, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)

        m_db.AddInParameter(dbcComando, "@p_id_listaPrecio", DbType.Int32, a_int_id_listaPrecio)

        m_db.AddInParameter(dbcComando, "@p_porcDto", DbType.Double, a_dbl_porcDto)

        ' The same user is recorded as both creator and modifier of the new row.
        m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                dtrResultado = m_db.ExecuteReader(dbcComando, p_trn)
            Else
                dtrResultado = m_db.ExecuteReader(dbcComando)
            End If
            ' The procedure is expected to return the new key in an id column of its first row; an
            ' empty result is reported as a failure message.
            If dtrResultado.Read Then
                a_int_id = dtrResultado("id")
            Else
                strResultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            strResultado = ex.Message
        Finally
            If Not dtrResultado Is Nothing Then
                If Not dtrResultado.IsClosed Then
                    dtrResultado.Close()
                End If
            End If
        End Try

        Return strResultado

    End Function
    ''' <summary>
    ''' Writes a_bol_active for the row a_int_id and leaves m_bol_active unchanged, so a later
    ''' f_strActualizar still sees active as changed and sends it again.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim inRegistrosAfectados As Integer
        Dim strResultado As String = ""

        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("act_cat_catalogo_listaPrecio")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        ' The same procedure sets the row active or inactive, depending on this flag.
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                inRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                inRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strResultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return strResultado

    End Function
    ''' <summary>
    ''' Needs no instance and creates its own Database; p_trn may be Nothing, and the command then
    ''' runs on its own connection.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As DbTransaction) As String

        Dim inRegistrosAfectados As Integer
        Dim strResultado As String = ""

        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("act_cat_catalogo_listaPrecio")
        dbcComando.CommandType = CommandType.StoredProcedure
        ' The conversion runs before the Try, so an id text that is not numeric throws to the
        ' caller instead of being returned as text.
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the text "0" gives False; any other text, including an empty one, gives True.
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                inRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                inRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strResultado = " - f_strActivarXID : " + ex.Message
        End Try

        Return strResultado

    End Function
    ''' <summary>
    ''' Returns the first result table renamed to cat_catalogo_listaPrecio, and rethrows any failure
    ''' with the method name in front of the message.
    ''' </summary>
    Public Shared Function f_dttcat_catalogo_listaPrecios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, p_str_eid As String) As DataTable

        Dim dstResultados As New DataSet
        Dim dbcComando As DbCommand

        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' An empty eid selects the procedure without an eid parameter; any other value selects the
        ' _m variant and passes the eid to it.
        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("sel_cat_catalogo_listaPrecios")
        Else
            dbcComando = m_db.GetSqlStringCommand("sel_cat_catalogo_listaPrecios_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        ' Empty filter, order or field texts are not sent, so the procedure's own parameter
        ' defaults apply.
        If p_str_filtro <> "" Then m_db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
        Try
            dstResultados = m_db.ExecuteDataSet(dbcComando)
            ' A result with no tables fails here, and the error is rethrown by the Catch below.
            dstResultados.Tables(0).TableName = "cat_catalogo_listaPrecio"
            Return dstResultados.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_catalogo_listaPrecios : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works like f_dttcat_catalogo_listaPrecios but calls the lis_ procedures and sends no filter,
    ''' order or field list.
    ''' </summary>
    Public Shared Function f_dttListacat_catalogo_listaPrecios(p_str_eid As String) As DataTable

        Dim dstResultados As New DataSet
        Dim dbcComando As DbCommand

        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("lis_cat_catalogo_listaPrecios")
        Else
            dbcComando = m_db.GetSqlStringCommand("lis_cat_catalogo_listaPrecios_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        Try
            dstResultados = m_db.ExecuteDataSet(dbcComando)
            dstResultados.Tables(0).TableName = "cat_catalogo_listaPrecio"
            Return dstResultados.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_catalogo_listaPrecios : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills the two display texts for a_int_id. They change only when the result has exactly one
    ''' table holding exactly one row; otherwise they keep their previous values.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim dstResultado As New DataSet
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("reg_cat_catalogo_listaPrecio_aux")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        Try
            dstResultado = m_db.ExecuteDataSet(dbcComando)
            ' Both counts must be exactly 1; zero or several rows leave the display texts as they
            ' were.
            If dstResultado.Tables.Count = 1 Then
                If dstResultado.Tables(0).Rows.Count = 1 Then
                    a_str_catalogo_aux = dstResultado.Tables(0).Rows(0)("catalogo")
                    a_str_listaPrecio_aux = dstResultado.Tables(0).Rows(0)("listaPrecio")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns, as text, the v_count column of the first row of the last result table, or the
    ''' exception message if the call fails.
    ''' </summary>
    Public Function f_strActualizar_cat_catalogo_listaPrecio_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_listaPrecio_catalogo_catalogo As String, ByVal p_str_catalogo_listaPrecio_catalogo_catalogo_codigo As String, ByVal p_str_catalogo_listaPrecio_listaPrecio_listaPrecio As String, ByVal p_str_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo As String) As String

        Dim dstResultado As New DataSet
        Dim strResultado As String = ""
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_listaPrecio_aux")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_catalogo_listaPrecio_catalogo_catalogo", DbType.String, p_str_catalogo_listaPrecio_catalogo_catalogo)
        m_db.AddInParameter(dbcComando, "@p_catalogo_listaPrecio_catalogo_catalogo_codigo", DbType.String, p_str_catalogo_listaPrecio_catalogo_catalogo_codigo)
        m_db.AddInParameter(dbcComando, "@p_catalogo_listaPrecio_listaPrecio_listaPrecio", DbType.String, p_str_catalogo_listaPrecio_listaPrecio_listaPrecio)
        m_db.AddInParameter(dbcComando, "@p_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo", DbType.String, p_str_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo)
        Try
            dstResultado = m_db.ExecuteDataSet(dbcComando)
            ' A last table with no rows throws here, and the message is returned instead of a
            ' count.
            strResultado = dstResultado.Tables(dstResultado.Tables.Count - 1).Rows(0)("v_count")
            dstResultado.Dispose()
        Catch ex As Exception
            strResultado = ex.Message
        End Try

        Return strResultado

    End Function
    ''' <summary>
    ''' Calls the same procedure with the same parameters as
    ''' f_strActualizar_cat_catalogo_listaPrecio_aux, so the two methods give the same results.
    ''' </summary>
    Public Function f_strInsertar_cat_catalogo_listaPrecio_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_listaPrecio_catalogo_catalogo As String, ByVal p_str_catalogo_listaPrecio_catalogo_catalogo_codigo As String, ByVal p_str_catalogo_listaPrecio_listaPrecio_listaPrecio As String, ByVal p_str_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo As String) As String

        Dim dstResultado As New DataSet
        Dim strResultado As String = ""
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_listaPrecio_aux")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_catalogo_listaPrecio_catalogo_catalogo", DbType.String, p_str_catalogo_listaPrecio_catalogo_catalogo)
        m_db.AddInParameter(dbcComando, "@p_catalogo_listaPrecio_catalogo_catalogo_codigo", DbType.String, p_str_catalogo_listaPrecio_catalogo_catalogo_codigo)
        m_db.AddInParameter(dbcComando, "@p_catalogo_listaPrecio_listaPrecio_listaPrecio", DbType.String, p_str_catalogo_listaPrecio_listaPrecio_listaPrecio)
        m_db.AddInParameter(dbcComando, "@p_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo", DbType.String, p_str_catalogo_listaPrecio_listaPrecio_listaPrecio_codigo)
        Try
            dstResultado = m_db.ExecuteDataSet(dbcComando)
            strResultado = dstResultado.Tables(dstResultado.Tables.Count - 1).Rows(0)("v_count")
            dstResultado.Dispose()
        Catch ex As Exception
            strResultado = ex.Message
        End Try

        Return strResultado

    End Function

    ''' <summary>
    ''' Makes the active links of catalog p_int_idcatalogo match the price list ids in listaPrecio,
    ''' all in one transaction. Example: rows 10 (list 1) and 11 (list 2) exist and the array is {2,
    ''' 3}. Rows 10 and 11 are set inactive, row 11 is set active again, and a new row is inserted
    ''' for list 3. An empty array leaves every row inactive and inserts nothing.
    ''' </summary>
    Public Function f_str_actualizarXcatalogo(listaPrecio As Integer(), p_int_idcatalogo As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim strResultado As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim conConexion As DbConnection = m_db.CreateConnection()
        Using conConexion
            conConexion.Open()
            Dim trnTransaccion As DbTransaction = conConexion.BeginTransaction
            Try
                ' The existing rows are read once, through a separate Database call outside the
                ' transaction, before any change. A list id repeated in the array that has no row
                ' is therefore inserted once for each time it appears.
                Dim dtt As DataTable = f_dttcat_catalogo_listaPrecios("[id_catalogo]=" & p_int_idcatalogo, "", "id,[id_listaPrecio],active", p_str_eid)
                ' With the flag False, the loop below sets every existing row of the catalog
                ' inactive.
                a_bol_active = False
                For Each row As DataRow In dtt.Rows
                    a_int_id = row.Item("id")
                    ' f_strActivar and f_strInsertar catch their own errors and return them as
                    ' text. Those messages are appended here, never reach the Catch below, and the
                    ' transaction is then rolled back.
                    strResultado = strResultado + f_strActivar(trnTransaccion)
                Next
                ' For each requested list, a_bol_active is reused as a found flag: it becomes True
                ' when a row matches, and that row is set active.
                For Each element As Integer In listaPrecio
                    a_bol_active = False
                    For Each row As DataRow In dtt.Rows
                        ' The id_listaPrecio value from the row is compared with the array element
                        ' as an integer; Exit For stops at the first matching row.
                        If element = row.Item("id_listaPrecio") Then
                            a_bol_active = True
                            a_int_id = row.Item("id")
                            strResultado = strResultado + f_strActivar(trnTransaccion)
                            Exit For
                        End If
                    Next
                    ' No row matched, so a new one is inserted with this catalog and this list.
                    ' Its price and discount are whatever a_ values the instance holds at that
                    ' point.
                    If Not a_bol_active Then
                        a_int_id_catalogo = p_int_idcatalogo
                        a_int_id_listaPrecio = element
                        strResultado = strResultado + f_strInsertar(p_str_uid, p_str_eid, trnTransaccion)
                    End If
                Next
                ' Any text returned by an activate or insert call rolls back the whole
                ' transaction, and that text is returned.
                If strResultado = "" Then
                    trnTransaccion.Commit()
                Else
                    trnTransaccion.Rollback()
                End If
            Catch ex As Exception
                ' If Rollback itself fails, its exception type and message are added to the result
                ' instead of being thrown.
                Try
                    trnTransaccion.Rollback()
                    strResultado = strResultado + ex.Message
                Catch exRollback As Exception
                    strResultado += "Rollback Exception Type: " & exRollback.GetType().ToString()
                    strResultado = strResultado + " - Message: " & exRollback.Message
                End Try
            Finally
                conConexion.Close()
            End Try
        End Using
        Return strResultado
    End Function

    ''' <summary>
    ''' Mirror of f_str_actualizarXcatalogo with the roles swapped: it keeps price list
    ''' p_int_idlistaPrecio and syncs its set of catalog ids. Existing rows are set inactive,
    ''' matching rows are set active again, missing catalogs are inserted, and the transaction
    ''' commits only when no error text was gathered.
    ''' </summary>
    Public Function f_str_actualizarXlistaPrecio(catalogo As Integer(), p_int_idlistaPrecio As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim strResultado As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim conConexion As DbConnection = m_db.CreateConnection()
        Using conConexion
            conConexion.Open()
            Dim trnTransaccion As DbTransaction = conConexion.BeginTransaction
            Try
                ' Read once, before any change, and outside the transaction, just as in
                ' f_str_actualizarXcatalogo.
                Dim dtt As DataTable = f_dttcat_catalogo_listaPrecios("[id_listaPrecio]=" & p_int_idlistaPrecio, "", "id,[id_catalogo],active", p_str_eid)
                a_bol_active = False
                For Each row As DataRow In dtt.Rows
                    a_int_id = row.Item("id")
                    ' Errors returned as text by f_strActivar or f_strInsertar are appended
                    ' and cause a rollback.
                    strResultado = strResultado + f_strActivar(trnTransaccion)
                Next
                ' a_bol_active serves again as the found flag, reset to False for each catalog id.
                For Each element As Integer In catalogo
                    a_bol_active = False
                    For Each row As DataRow In dtt.Rows
                        If element = row.Item("id_catalogo") Then
                            a_bol_active = True
                            a_int_id = row.Item("id")
                            strResultado = strResultado + f_strActivar(trnTransaccion)
                            Exit For
                        End If
                    Next
                    ' No existing row for this catalog, so one is inserted using the instance's
                    ' current price and discount values.
                    If Not a_bol_active Then
                        a_int_id_listaPrecio = p_int_idlistaPrecio
                        a_int_id_catalogo = element
                        strResultado = strResultado + f_strInsertar(p_str_uid, p_str_eid, trnTransaccion)
                    End If
                Next
                If strResultado = "" Then
                    trnTransaccion.Commit()
                Else
                    trnTransaccion.Rollback()
                End If
            Catch ex As Exception
                Try
                    trnTransaccion.Rollback()
                    strResultado = strResultado + ex.Message
                Catch exRollback As Exception
                    strResultado += "Rollback Exception Type: " & exRollback.GetType().ToString()
                    strResultado = strResultado + " - Message: " & exRollback.Message
                End Try
            Finally
                conConexion.Close()
            End Try
        End Using
        Return strResultado
    End Function

#End Region

End Class
End Namespace
