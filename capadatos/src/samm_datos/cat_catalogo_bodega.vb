' Maps a single cat_catalogo_bodega record to stored procedures through the Enterprise Library
' Database object. The record links an id_catalogo to an id_bodega and holds quantity, cost and
' location columns. An instance is either built blank for an insert or loaded by id. Callers edit
' its public a_ fields and write them back with f_strInsertar, f_strActualizar or f_strActivar,
' each of which builds the Database only when it is missing. Shared functions list rows or set
' active by id without an instance. The two actualizarX methods combine listing, activation and
' insert in one transaction, so that the active rows of one catalog or bodega match a given list
' of ids.
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
<System.Serializable()> _
Public Class cat_catalogo_bodega
    ''' <summary>
    ''' The public a_ fields are the editable values; the private m_ fields keep the values last
    ''' loaded or saved, so f_strActualizar can tell which ones changed.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_catalogo_bodega As String = ""
    Public a_dbl_disponible As Double = 0
    Public a_dbl_existencia As Double = 0
    Public a_dbl_reservado As Double = 0
    Public a_dbl_existenciaMinima As Double = 0
    Public a_dbl_enOrdenes As Double = 0
    Public a_str_localizacion As String = ""
    Public a_dbl_costo As Double = 0
    Public a_dbl_existenciaMaxima As Double = 0
    Public a_int_id_catalogo As Integer = 0
    ''' <summary>
    ''' a_str_catalogo_aux and a_str_bodega_aux are filled only by f_str_enlazarAuxiliares, and no
    ''' insert or update ever sends them.
    ''' </summary>
    Public a_str_catalogo_aux As String = ""
    Public a_int_id_bodega As Integer = 0
    Public a_str_bodega_aux As String = ""
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_catalogo_bodega As String = ""
    Private m_dbl_disponible As Double = 0
    Private m_dbl_existencia As Double = 0
    Private m_dbl_reservado As Double = 0
    Private m_dbl_existenciaMinima As Double = 0
    Private m_dbl_enOrdenes As Double = 0
    Private m_str_localizacion As String = ""
    Private m_dbl_costo As Double = 0
    Private m_dbl_existenciaMaxima As Double = 0
    Private m_int_id_catalogo As Integer = 0
    Private m_str_catalogo_aux As String = ""
    Private m_int_id_bodega As Integer = 0
    Private m_str_bodega_aux As String = ""
    ''' <summary>
    ''' uid and eid have no public setter: the loading constructor fills them from the row, and
    ''' f_strInsertar fills them from its arguments.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id given to the constructor. Every write sends it as the modifying user, and an
    ''' insert also sends it as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' The database object is not serialized, so after deserialization it is Nothing; the insert,
    ''' update, activate and sync methods recreate it.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database = Nothing

    Public Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return Me.m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Reuses the held Database, and builds one from the connection string only when m_db is
    ''' Nothing.
    ''' </summary>
    Private Sub s_asegurarDb()
        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
    End Sub

    ''' <summary>
    ''' Copies the a_ values into the m_ snapshot after a successful write, so the next
    ''' f_strActualizar sends only later changes. The flag leaves m_bol_active untouched when the
    ''' write did not send active, as after an insert. The aux names, uid and eid are not part of
    ''' the snapshot.
    ''' </summary>
    Private Sub s_fijarValoresGuardados(ByVal p_bol_incluirActive As Boolean)
        Me.m_int_id = Me.a_int_id
        If p_bol_incluirActive Then Me.m_bol_active = Me.a_bol_active
        Me.m_str_catalogo_bodega = Me.a_str_catalogo_bodega
        Me.m_dbl_disponible = Me.a_dbl_disponible
        Me.m_dbl_existencia = Me.a_dbl_existencia
        Me.m_dbl_reservado = Me.a_dbl_reservado
        Me.m_dbl_existenciaMinima = Me.a_dbl_existenciaMinima
        Me.m_dbl_enOrdenes = Me.a_dbl_enOrdenes
        Me.m_str_localizacion = Me.a_str_localizacion
        Me.m_dbl_costo = Me.a_dbl_costo
        Me.m_dbl_existenciaMaxima = Me.a_dbl_existenciaMaxima
        Me.m_int_id_catalogo = Me.a_int_id_catalogo
        Me.m_int_id_bodega = Me.a_int_id_bodega
    End Sub

    ''' <summary>
    ''' Starts a blank record for f_strInsertar. Its a_ and m_ fields hold equal defaults, so an
    ''' f_strActualizar on such an instance would send only the id and the user.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        MyBase.New()
        Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row by id through reg_cat_catalogo_bodega and sets each a_ field together with its
    ''' m_ copy, so a freshly loaded object has no pending changes.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)
        MyBase.New()
        Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim registro As SqlClient.SqlDataReader = Nothing
        Dim comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("reg_cat_catalogo_bodega")
        comando.CommandType = CommandType.StoredProcedure
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        Me.m_db.AddInParameter(comando, "@p_id", DbType.Int32, p_id)
        Try
            registro = Me.m_db.ExecuteReader(comando)
            ' When no row matches, no field is touched and the object keeps its defaults,
            ' including a_int_id 0. Nothing signals the miss to the caller.
            If registro.Read() Then
                ' A DBNull column is skipped rather than cast, so that field keeps its default: 0,
                ' an empty string, or True for active.
                If registro("id").GetType().ToString() <> "System.DBNull" Then Me.a_int_id = CType(registro("id"), Integer) : Me.m_int_id = Me.a_int_id
                If registro("uid").GetType().ToString() <> "System.DBNull" Then Me.m_str_uid = CType(registro("uid"), String)
                If registro("eid").GetType().ToString() <> "System.DBNull" Then Me.m_str_eid = CType(registro("eid"), String)
                If registro("active").GetType().ToString() <> "System.DBNull" Then Me.a_bol_active = CType(registro("active"), Boolean) : Me.m_bol_active = Me.a_bol_active
                If registro("catalogo_bodega").GetType().ToString() <> "System.DBNull" Then Me.a_str_catalogo_bodega = CType(registro("catalogo_bodega"), String) : Me.m_str_catalogo_bodega = Me.a_str_catalogo_bodega
                If registro("disponible").GetType().ToString() <> "System.DBNull" Then Me.a_dbl_disponible = CType(registro("disponible"), Double) : Me.m_dbl_disponible = Me.a_dbl_disponible
                If registro("existencia").GetType().ToString() <> "System.DBNull" Then Me.a_dbl_existencia = CType(registro("existencia"), Double) : Me.m_dbl_existencia = Me.a_dbl_existencia
                If registro("reservado").GetType().ToString() <> "System.DBNull" Then Me.a_dbl_reservado = CType(registro("reservado"), Double) : Me.m_dbl_reservado = Me.a_dbl_reservado
                If registro("existenciaMinima").GetType().ToString() <> "System.DBNull" Then Me.a_dbl_existenciaMinima = CType(registro("existenciaMinima"), Double) : Me.m_dbl_existenciaMinima = Me.a_dbl_existenciaMinima
                If registro("enOrdenes").GetType().ToString() <> "System.DBNull" Then Me.a_dbl_enOrdenes = CType(registro("enOrdenes"), Double) : Me.m_dbl_enOrdenes = Me.a_dbl_enOrdenes
                If registro("localizacion").GetType().ToString() <> "System.DBNull" Then Me.a_str_localizacion = CType(registro("localizacion"), String) : Me.m_str_localizacion = Me.a_str_localizacion
                If registro("costo").GetType().ToString() <> "System.DBNull" Then Me.a_dbl_costo = CType(registro("costo"), Double) : Me.m_dbl_costo = Me.a_dbl_costo
                If registro("existenciaMaxima").GetType().ToString() <> "System.DBNull" Then Me.a_dbl_existenciaMaxima = CType(registro("existenciaMaxima"), Double) : Me.m_dbl_existenciaMaxima = Me.a_dbl_existenciaMaxima
                If registro("id_catalogo").GetType().ToString() <> "System.DBNull" Then Me.a_int_id_catalogo = CType(registro("id_catalogo"), Integer) : Me.m_int_id_catalogo = Me.a_int_id_catalogo
                If registro("id_bodega").GetType().ToString() <> "System.DBNull" Then Me.a_int_id_bodega = CType(registro("id_bodega"), Integer) : Me.m_int_id_bodega = Me.a_int_id_bodega

            End If
        Catch ex As Exception
            If registro IsNot Nothing Then If Not registro.IsClosed Then registro.Close()
            ' Any failure is rethrown as a plain Exception whose message starts with the class
            ' name. The original exception is not attached as an inner exception.
            Throw New Exception(Me.GetType.Name + "- New   : " & ex.Message)
        Finally
            If registro IsNot Nothing Then If Not registro.IsClosed Then registro.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sends only the fields whose a_ value differs from the m_ value last loaded or saved,
    ''' so the procedure receives just those columns; a field set back to its saved value is not
    ''' sent. The id and the modifying user are always sent.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        ' Returns an empty string on success. An error from executing the procedure is returned as
        ' its message text instead of being thrown.
        Dim intRegistrosAfectados As Integer
        f_strActualizar = ""

        s_asegurarDb()
        Dim comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("upd_cat_catalogo_bodega")
        comando.CommandType = CommandType.StoredProcedure

        ' a_int_id is always sent to pick the row. Example: after loading existencia 10 and costo
        ' 5, the caller sets existencia to 12, so the call carries only @p_id, @p_existencia=12
        ' and the user.
        Me.m_db.AddInParameter(comando, "@p_id", DbType.Int32, Me.a_int_id)
        ' Doubles are compared exactly, so a difference in the smallest digit still counts as a
        ' change and is sent.
        If Me.a_bol_active <> Me.m_bol_active Then Me.m_db.AddInParameter(comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        If Me.a_str_catalogo_bodega <> Me.m_str_catalogo_bodega Then Me.m_db.AddInParameter(comando, "@p_catalogo_bodega", DbType.String, Me.a_str_catalogo_bodega)
        If Me.a_dbl_disponible <> Me.m_dbl_disponible Then Me.m_db.AddInParameter(comando, "@p_disponible", DbType.Double, Me.a_dbl_disponible)
        If Me.a_dbl_existencia <> Me.m_dbl_existencia Then Me.m_db.AddInParameter(comando, "@p_existencia", DbType.Double, Me.a_dbl_existencia)
        If Me.a_dbl_reservado <> Me.m_dbl_reservado Then Me.m_db.AddInParameter(comando, "@p_reservado", DbType.Double, Me.a_dbl_reservado)
        If Me.a_dbl_existenciaMinima <> Me.m_dbl_existenciaMinima Then Me.m_db.AddInParameter(comando, "@p_existenciaMinima", DbType.Double, Me.a_dbl_existenciaMinima)
        If Me.a_dbl_enOrdenes <> Me.m_dbl_enOrdenes Then Me.m_db.AddInParameter(comando, "@p_enOrdenes", DbType.Double, Me.a_dbl_enOrdenes)
        If Me.a_str_localizacion <> Me.m_str_localizacion Then Me.m_db.AddInParameter(comando, "@p_localizacion", DbType.String, Me.a_str_localizacion)
        If Me.a_dbl_costo <> Me.m_dbl_costo Then Me.m_db.AddInParameter(comando, "@p_costo", DbType.Double, Me.a_dbl_costo)
        If Me.a_dbl_existenciaMaxima <> Me.m_dbl_existenciaMaxima Then Me.m_db.AddInParameter(comando, "@p_existenciaMaxima", DbType.Double, Me.a_dbl_existenciaMaxima)
        If Me.a_int_id_catalogo <> Me.m_int_id_catalogo Then Me.m_db.AddInParameter(comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id_catalogo)
        If Me.a_int_id_bodega <> Me.m_int_id_bodega Then Me.m_db.AddInParameter(comando, "@p_id_bodega", DbType.Int32, Me.a_int_id_bodega)
        Me.m_db.AddInParameter(comando, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)


        Try
            If p_trn IsNot Nothing Then
                intRegistrosAfectados = Me.m_db.ExecuteNonQuery(comando, p_trn)
            Else
                intRegistrosAfectados = Me.m_db.ExecuteNonQuery(comando)
            End If
            ' The snapshot is refreshed only after the procedure runs without error, so a failed
            ' update keeps its pending changes for a retry. A second successful call made right
            ' after sends just the id and the user.
            s_fijarValoresGuardados(True)
        Catch ex As Exception
            f_strActualizar = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Sends every editable column whatever the snapshot holds, except id and active. uid and eid
    ''' are stored on the object before the call, even if the insert then fails.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim registro As SqlClient.SqlDataReader = Nothing
        Dim comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_bodega")
        Dim strError As String = ""

        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid
        comando.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(comando, "@p_uid", DbType.String, Me.m_str_uid)
        Me.m_db.AddInParameter(comando, "@p_eid", DbType.String, Me.m_str_eid)
        Me.m_db.AddInParameter(comando, "@p_catalogo_bodega", DbType.String, Me.a_str_catalogo_bodega)
        Me.m_db.AddInParameter(comando, "@p_disponible", DbType.Double, Me.a_dbl_disponible)
        Me.m_db.AddInParameter(comando, "@p_existencia", DbType.Double, Me.a_dbl_existencia)
        Me.m_db.AddInParameter(comando, "@p_reservado", DbType.Double, Me.a_dbl_reservado)
        Me.m_db.AddInParameter(comando, "@p_existenciaMinima", DbType.Double, Me.a_dbl_existenciaMinima)
        Me.m_db.AddInParameter(comando, "@p_enOrdenes", DbType.Double, Me.a_dbl_enOrdenes)
        Me.m_db.AddInParameter(comando, "@p_localizacion", DbType.String, Me.a_str_localizacion)
        Me.m_db.AddInParameter(comando, "@p_costo", DbType.Double, Me.a_dbl_costo)
        Me.m_db.AddInParameter(comando, "@p_existenciaMaxima", DbType.Double, Me.a_dbl_existenciaMaxima)
        Me.m_db.AddInParameter(comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id_catalogo)
        Me.m_db.AddInParameter(comando, "@p_id_bodega", DbType.Int32, Me.a_int_id_bodega)
        ' The constructor's user is recorded as both creator and modifier.
        Me.m_db.AddInParameter(comando, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        Me.m_db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                registro = Me.m_db.ExecuteReader(comando, p_trn)
            Else
                registro = Me.m_db.ExecuteReader(comando)
            End If

            ' The procedure must return a row carrying the new id. That id becomes a_int_id and
            ' the snapshot is refreshed without active, because active was not sent. When no row
            ' comes back, the method returns a fixed failure message rather than throwing.
            If registro.Read Then
                Me.a_int_id = registro("id")
                s_fijarValoresGuardados(False)
            Else
                strError = "No se insertó el registro"
            End If
        Catch ex As Exception
            strError = ex.Message
        Finally
            If registro IsNot Nothing Then
                If Not registro.IsClosed Then
                    registro.Close()
                End If
            End If
        End Try
        ' An empty string means the insert succeeded.
        Return strError
    End Function

    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim intRegistrosAfectados As Integer
        f_strActivar = ""

        s_asegurarDb()
        Dim comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("act_cat_catalogo_bodega")
        comando.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(comando, "@p_id", DbType.Int32, Me.a_int_id)
        Me.m_db.AddInParameter(comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        Me.m_db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                intRegistrosAfectados = Me.m_db.ExecuteNonQuery(comando, p_trn)
            Else
                intRegistrosAfectados = Me.m_db.ExecuteNonQuery(comando)
            End If
        Catch ex As Exception
            f_strActivar = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Shared variant that builds its own Database and takes the id and the flag as strings. "0"
    ''' means inactive, and any other text, including an empty string, means active. The id is
    ''' converted before the Try, so a non-numeric id throws instead of returning an error string.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As Common.DbTransaction) As String
        Dim intRegistrosAfectados As Integer
        f_strActivarXID = ""
        Dim _db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim comando As Common.DbCommand = _db.GetSqlStringCommand("act_cat_catalogo_bodega")
        comando.CommandType = CommandType.StoredProcedure
        _db.AddInParameter(comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        _db.AddInParameter(comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        _db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                intRegistrosAfectados = _db.ExecuteNonQuery(comando, p_trn)
            Else
                intRegistrosAfectados = _db.ExecuteNonQuery(comando)
            End If
        Catch ex As Exception
            f_strActivarXID = " - f_strActivarXID : " + ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns the listing as a DataTable. An empty eid selects sel_cat_catalogo_bodegas with no
    ''' eid parameter, and any other eid selects the _m procedure and passes the eid to it. Filter,
    ''' order and field list are passed as text and left out when empty. Errors are rethrown with
    ''' the method name as a prefix.
    ''' </summary>
    Public Shared Function f_dttcat_catalogo_bodegas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts As New DataSet()
        Dim comando As Common.DbCommand
        Dim _db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            comando = _db.GetSqlStringCommand("sel_cat_catalogo_bodegas")
        Else
            comando = _db.GetSqlStringCommand("sel_cat_catalogo_bodegas_m")
            _db.AddInParameter(comando, "@p_eid", DbType.String, p_str_eid)

        End If

        comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then _db.AddInParameter(comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then _db.AddInParameter(comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then _db.AddInParameter(comando, "@p_campos", DbType.String, p_str_campos)

        Try
            dts = _db.ExecuteDataSet(comando)
            ' Only the first result table is returned, renamed so callers can rely on a fixed
            ' table name.
            dts.Tables(0).TableName = "cat_catalogo_bodega"
            Return dts.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_catalogo_bodegas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same eid rule as f_dttcat_catalogo_bodegas, with no filter, order or field list,
    ''' and returns only the first table.
    ''' </summary>
    Public Shared Function f_dttListacat_catalogo_bodegas(ByVal p_str_eid As String) As DataTable
        Dim dts As New DataSet()
        Dim comando As Common.DbCommand
        Dim _db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            comando = _db.GetSqlStringCommand("lis_cat_catalogo_bodegas")
        Else
            comando = _db.GetSqlStringCommand("lis_cat_catalogo_bodegas_m")
            _db.AddInParameter(comando, "@p_eid", DbType.String, p_str_eid)
        End If

        comando.CommandType = CommandType.StoredProcedure

        Try
            dts = _db.ExecuteDataSet(comando)
            dts.Tables(0).TableName = "cat_catalogo_bodega"
            Return dts.Tables(0)

        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_catalogo_bodegas : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads the linked catalog and bodega names for a_int_id from reg_cat_catalogo_bodega_aux and
    ''' stores them in the aux fields.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dts As New DataSet()
        Dim comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("reg_cat_catalogo_bodega_aux")
        comando.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(comando, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            dts = Me.m_db.ExecuteDataSet(comando)
            ' The result is used only when there is exactly one table with exactly one row; any
            ' other shape leaves both names as they were. A DBNull name fails the String cast and
            ' surfaces as the wrapped exception.
            If dts.Tables.Count = 1 AndAlso dts.Tables(0).Rows.Count = 1 Then
                Me.a_str_catalogo_aux = CType(dts.Tables(0).Rows(0)("catalogo"), String)
                Me.a_str_bodega_aux = CType(dts.Tables(0).Rows(0)("bodega"), String)


            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs ins_cat_catalogo_bodega_aux with the uid and the four name and code strings. It returns
    ''' the v_count column from the first row of the last result table, as text. Any error,
    ''' including an empty result, is returned as its message, so a count and an error are both
    ''' plain strings.
    ''' </summary>
    Public Function f_strActualizar_cat_catalogo_bodega_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_bodega_catalogo_catalogo As String, ByVal p_str_catalogo_bodega_catalogo_catalogo_codigo As String, ByVal p_str_catalogo_bodega_bodega_bodega As String, ByVal p_str_catalogo_bodega_bodega_bodega_codigo As String) As String
        Dim dts As New DataSet()
        Dim strResultado As String = ""
        Dim comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_bodega_aux")
        comando.CommandType = CommandType.StoredProcedure

        Me.m_db.AddInParameter(comando, "@p_uid", DbType.String, p_str_uid)
        Me.m_db.AddInParameter(comando, "@p_catalogo_bodega_catalogo_catalogo", DbType.String, p_str_catalogo_bodega_catalogo_catalogo)
        Me.m_db.AddInParameter(comando, "@p_catalogo_bodega_catalogo_catalogo_codigo", DbType.String, p_str_catalogo_bodega_catalogo_catalogo_codigo)
        Me.m_db.AddInParameter(comando, "@p_catalogo_bodega_bodega_bodega", DbType.String, p_str_catalogo_bodega_bodega_bodega)
        Me.m_db.AddInParameter(comando, "@p_catalogo_bodega_bodega_bodega_codigo", DbType.String, p_str_catalogo_bodega_bodega_bodega_codigo)
        Try
            dts = Me.m_db.ExecuteDataSet(comando)
            strResultado = dts.Tables(dts.Tables.Count - 1).Rows(0)("v_count")
            dts.Dispose()
        Catch ex As Exception
            strResultado = ex.Message
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Uses the same procedure, parameters and result handling as
    ''' f_strActualizar_cat_catalogo_bodega_aux.
    ''' </summary>
    Public Function f_strInsertar_cat_catalogo_bodega_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_bodega_catalogo_catalogo As String, ByVal p_str_catalogo_bodega_catalogo_catalogo_codigo As String, ByVal p_str_catalogo_bodega_bodega_bodega As String, ByVal p_str_catalogo_bodega_bodega_bodega_codigo As String) As String
        Dim dts As New DataSet()
        Dim strResultado As String = ""
        Dim comando As Common.DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_catalogo_bodega_aux")
        comando.CommandType = CommandType.StoredProcedure

        Me.m_db.AddInParameter(comando, "@p_uid", DbType.String, p_str_uid)
        Me.m_db.AddInParameter(comando, "@p_catalogo_bodega_catalogo_catalogo", DbType.String, p_str_catalogo_bodega_catalogo_catalogo)
        Me.m_db.AddInParameter(comando, "@p_catalogo_bodega_catalogo_catalogo_codigo", DbType.String, p_str_catalogo_bodega_catalogo_catalogo_codigo)
        Me.m_db.AddInParameter(comando, "@p_catalogo_bodega_bodega_bodega", DbType.String, p_str_catalogo_bodega_bodega_bodega)
        Me.m_db.AddInParameter(comando, "@p_catalogo_bodega_bodega_bodega_codigo", DbType.String, p_str_catalogo_bodega_bodega_bodega_codigo)
        Try
            dts = Me.m_db.ExecuteDataSet(comando)
            strResultado = dts.Tables(dts.Tables.Count - 1).Rows(0)("v_count")
            dts.Dispose()
        Catch ex As Exception
            strResultado = ex.Message
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Makes the active rows of catalog p_int_idcatalogo match the bodega ids in the array, inside
    ''' one transaction. Every existing row is first deactivated; then each listed bodega either
    ''' reactivates its row or gets a newly inserted one. Example: rows 10 (bodega 1) and 11 (bodega
    ''' 2) with array {2, 3}. Rows 10 and 11 are deactivated, 11 is reactivated, and a row for
    ''' bodega 3 is inserted, so 10 stays inactive. An empty array leaves every row inactive.
    ''' </summary>
    Public Function f_str_actualizarXcatalogo(ByVal bodega() As Integer, ByVal p_int_idcatalogo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim strRespuesta As String = ""
        Dim trans As Common.DbTransaction
        s_asegurarDb()
        Dim Conn As Common.DbConnection = Me.m_db.CreateConnection
        Using Conn
            Conn.Open()
            trans = Conn.BeginTransaction
            Try
                ' The current rows are read once, through the shared listing on its own connection
                ' outside the transaction, before any change is made. As a result, a bodega listed
                ' twice that had no row is inserted twice.
                Dim objDataRow As DataTable = Me.f_dttcat_catalogo_bodegas("[id_catalogo]=" & p_int_idcatalogo, "", "id,[id_bodega],active", p_str_eid)
                ' Deactivation runs through the instance's own a_ fields, so a_int_id and
                ' a_bol_active are overwritten as working state.
                Me.a_bol_active = False
                For Each rowTemp As DataRow In objDataRow.Rows
                    Me.a_int_id = rowTemp("id")
                    ' f_strActivar and f_strInsertar report errors as returned text, not
                    ' exceptions. Those messages are appended to the result and the transaction
                    ' still commits; only an exception reaching this Try rolls it back.
                    strRespuesta += Me.f_strActivar(trans)
                Next
                ' a_bol_active doubles as the found flag: it is set False before the search and
                ' True once a matching row is reactivated.
                For Each idb As Integer In bodega
                    Me.a_bol_active = False
                    For Each rowTemp As DataRow In objDataRow.Rows
                        If idb = rowTemp("id_bodega") Then
                            Me.a_bol_active = True
                            Me.a_int_id = rowTemp("id")
                            strRespuesta += Me.f_strActivar(trans)
                            Exit For
                        End If
                    Next
                    ' When nothing matched, the pair is inserted with the instance's other a_
                    ' values (quantities, cost, location) as they stand, because only the catalog
                    ' and bodega are set here. After the loop, the a_ fields hold the last
                    ' processed row.
                    If Me.a_bol_active = False Then
                        Me.a_int_id_catalogo = p_int_idcatalogo
                        Me.a_int_id_bodega = idb
                        strRespuesta += Me.f_strInsertar(p_str_uid, p_str_eid, trans)
                    End If
                Next
                trans.Commit()
            Catch ex As Exception
                ' On an exception, the work is rolled back and its message appended. If the
                ' rollback itself fails, its type and message are appended instead of the original
                ' message.
                Try
                    trans.Rollback()
                    strRespuesta += ex.Message
                Catch ex2 As Exception
                    strRespuesta += "Rollback Exception Type: " & ex2.GetType().ToString()
                    strRespuesta += " - Message: " & ex2.Message
                End Try
            Finally
                ' An empty return means no step appended an error.
                Conn.Close()
            End Try
        End Using

        Return strRespuesta
    End Function

    ''' <summary>
    ''' Mirrors f_str_actualizarXcatalogo with the roles swapped. All rows of bodega p_int_idbodega
    ''' are deactivated, then each listed catalog id reactivates its row or gets a new one, in one
    ''' transaction. The same working-state, duplicate and error rules apply.
    ''' </summary>
    Public Function f_str_actualizarXbodega(ByVal catalogo() As Integer, ByVal p_int_idbodega As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim strRespuesta As String = ""
        Dim trans As Common.DbTransaction
        s_asegurarDb()
        Dim Conn As Common.DbConnection = Me.m_db.CreateConnection
        Using Conn
            Conn.Open()
            trans = Conn.BeginTransaction
            Try
                Dim objDataRow As DataTable = Me.f_dttcat_catalogo_bodegas("[id_bodega]=" & p_int_idbodega, "", "id,[id_catalogo],active", p_str_eid)
                Me.a_bol_active = False
                For Each rowTemp As DataRow In objDataRow.Rows
                    Me.a_int_id = rowTemp("id")
                    strRespuesta += Me.f_strActivar(trans)
                Next
                For Each idc As Integer In catalogo
                    Me.a_bol_active = False
                    For Each rowTemp As DataRow In objDataRow.Rows
                        ' Rows are matched on id_catalogo here, and inserts take id_bodega from
                        ' the parameter.
                        If idc = rowTemp("id_catalogo") Then
                            Me.a_bol_active = True
                            Me.a_int_id = rowTemp("id")
                            strRespuesta += Me.f_strActivar(trans)
                            Exit For
                        End If
                    Next
                    If Me.a_bol_active = False Then
                        Me.a_int_id_bodega = p_int_idbodega
                        Me.a_int_id_catalogo = idc
                        strRespuesta += Me.f_strInsertar(p_str_uid, p_str_eid, trans)
                    End If
                Next
                trans.Commit()
            Catch ex As Exception
                Try
                    trans.Rollback()
                    strRespuesta += ex.Message
                Catch ex2 As Exception
                    strRespuesta += "Rollback Exception Type: " & ex2.GetType().ToString()
                    strRespuesta += " - Message: " & ex2.Message
                End Try
            Finally
                ' An empty return means no activation or insert appended an error.
                Conn.Close()
            End Try
        End Using

        Return strRespuesta
    End Function

End Class
End Namespace
