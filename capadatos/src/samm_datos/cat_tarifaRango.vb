' Reads and writes one tariff-range record (a range start, a range end, a price and the id of its
' tariff) through stored procedures on an Enterprise Library Database. Each editable value lives
' twice: a public a_ field that callers change and a private m_ field holding the value as the
' loading constructor read it. f_strActualizar compares the two copies and sends only the values
' that differ. So the id constructor should run before an update. Write methods return an empty
' string on success or an error message; the read methods throw.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Because m_db is NonSerialized, a deserialized instance has no Database. f_strInsertar is the
''' only method that recreates it when it is Nothing; the other instance methods use m_db directly.
''' </summary>
<System.Serializable()>
Public Class cat_tarifaRango
    ''' <summary>
    ''' Public working values read by f_strInsertar, f_strActualizar and f_strActivar. The loading
    ''' constructor fills them from the database.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_tarifaRango As String = ""
    Public a_str_tarifaRango_codigo As String = ""
    Public a_dbl_rangoInicio As Double = 0
    Public a_dbl_rangoFin As Double = 0
    Public a_dbl_precio As Double = 0
    Public a_int_id_tarifa As Integer = 0
    Public a_str_tarifa_aux As String = ""
    ''' <summary>
    ''' Snapshot of the loaded values that f_strActualizar compares against. Nothing here refreshes
    ''' them after an update or insert, so a second update on the same object sends the same changes
    ''' again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_tarifaRango As String = ""
    Private m_str_tarifaRango_codigo As String = ""
    Private m_dbl_rangoInicio As Double = 0
    Private m_dbl_rangoFin As Double = 0
    Private m_dbl_precio As Double = 0
    Private m_int_id_tarifa As Integer = 0
    Private m_str_tarifa_aux As String = ""
    ''' <summary>
    ''' uid and eid come from the loading constructor or from the arguments of f_strInsertar; this
    ''' class only exposes them through the getters.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given to the constructor. It is sent as the modifier on every write, and also as the
    ''' creator on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    <NonSerialized()> Private m_db As Database

#Region "Generadas"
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

    ''' <summary>
    ''' Constructor for a record that does not exist yet; every field keeps its default. With this
    ''' constructor both copies start equal, so f_strActualizar would send only values changed from
    ''' the defaults, with id 0 unless a_int_id is set.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loading constructor. It runs reg_cat_tarifaRango for p_id and copies the first row into both
    ''' the a_ and m_ fields. If no row comes back, nothing is raised: every field keeps its default
    ''' and a_int_id stays 0.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim dtrReader As SqlDataReader = Nothing
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("reg_cat_tarifaRango")
        dbcComando.CommandType = CommandType.StoredProcedure

#Region "Campos comando"
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)
#End Region
        Try
            dtrReader = CType(m_db.ExecuteReader(dbcComando), SqlDataReader)
            If dtrReader.Read Then
                ' Each column is tested for DBNull by type name, and a null column leaves the
                ' default in both copies. For example, a null precio keeps 0 in a_dbl_precio and
                ' m_dbl_precio, so an update sends @p_precio only if the caller changes it.
                If (dtrReader.Item("id").GetType.ToString <> "System.DBNull") Then
                    a_int_id = CType(dtrReader.Item("id"), Integer)
                    m_int_id = a_int_id
                End If
                If (dtrReader.Item("uid").GetType.ToString <> "System.DBNull") Then
                    m_str_uid = CType(dtrReader.Item("uid"), String)
                End If
                If (dtrReader.Item("eid").GetType.ToString <> "System.DBNull") Then
                    m_str_eid = CType(dtrReader.Item("eid"), String)
                End If
                If (dtrReader.Item("active").GetType.ToString <> "System.DBNull") Then
                    a_bol_active = CType(dtrReader.Item("active"), Boolean)
                    m_bol_active = a_bol_active
                End If
                If (dtrReader.Item("tarifaRango").GetType.ToString <> "System.DBNull") Then
                    a_str_tarifaRango = CType(dtrReader.Item("tarifaRango"), String)
                    m_str_tarifaRango = a_str_tarifaRango
                End If
                If (dtrReader.Item("tarifaRango_codigo").GetType.ToString <> "System.DBNull") Then
                    a_str_tarifaRango_codigo = CType(dtrReader.Item("tarifaRango_codigo"), String)
                    m_str_tarifaRango_codigo = a_str_tarifaRango_codigo
                End If
                If (dtrReader.Item("rangoInicio").GetType.ToString <> "System.DBNull") Then
                    a_dbl_rangoInicio = CType(dtrReader.Item("rangoInicio"), Double)
                    m_dbl_rangoInicio = a_dbl_rangoInicio
                End If
                If (dtrReader.Item("rangoFin").GetType.ToString <> "System.DBNull") Then
                    a_dbl_rangoFin = CType(dtrReader.Item("rangoFin"), Double)
                    m_dbl_rangoFin = a_dbl_rangoFin
                End If
                If (dtrReader.Item("precio").GetType.ToString <> "System.DBNull") Then
                    a_dbl_precio = CType(dtrReader.Item("precio"), Double)
                    m_dbl_precio = a_dbl_precio
                End If
                If (dtrReader.Item("id_tarifa").GetType.ToString <> "System.DBNull") Then
                    a_int_id_tarifa = CType(dtrReader.Item("id_tarifa"), Integer)
                    m_int_id_tarifa = a_int_id_tarifa
                End If
            End If
        Catch ex As Exception
            ' Closing in the Catch as well as in the Finally is guarded by IsClosed, so the reader
            ' is closed only once. The rethrown exception carries only the class name and the
            ' inner message.
            If Not dtrReader Is Nothing Then
                If Not dtrReader.IsClosed Then dtrReader.Close()
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not dtrReader Is Nothing Then
                If Not dtrReader.IsClosed Then dtrReader.Close()
            End If
        End Try
    End Sub
#Region "Custom"

    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim intNumRegAfectados As Integer
        Dim strRegistrosAfectados As String
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("upd_cat_tarifaRango")
        strRegistrosAfectados = ""
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, Me.a_int_id)
        If (Me.a_bol_active <> Me.m_bol_active) Then
            m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If (Me.a_str_tarifaRango <> Me.m_str_tarifaRango) Then m_db.AddInParameter(dbcComando, "@p_tarifaRango", DbType.String, Me.a_str_tarifaRango)
        If (Me.a_str_tarifaRango_codigo <> Me.m_str_tarifaRango_codigo) Then m_db.AddInParameter(dbcComando, "@p_tarifaRango_codigo", DbType.String, Me.a_str_tarifaRango_codigo)
        ' Doubles are compared exactly, so any difference, however small, sends the parameter.
        If (Me.a_dbl_rangoInicio <> Me.m_dbl_rangoInicio) Then
            m_db.AddInParameter(dbcComando, "@p_rangoInicio", DbType.Double, Me.a_dbl_rangoInicio)
        End If
        If (Me.a_dbl_rangoFin <> Me.m_dbl_rangoFin) Then
            m_db.AddInParameter(dbcComando, "@p_rangoFin", DbType.Double, Me.a_dbl_rangoFin)
        End If
        If (Me.a_dbl_precio <> Me.m_dbl_precio) Then
            m_db.AddInParameter(dbcComando, "@p_precio", DbType.Double, Me.a_dbl_precio)
        End If
        If (Me.a_int_id_tarifa <> Me.m_int_id_tarifa) Then
            m_db.AddInParameter(dbcComando, "@p_id_tarifa", DbType.Int32, Me.a_int_id_tarifa)
        End If
        m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins the caller's transaction, and committing or
            ' rolling back is left to the caller.
            If Not p_trn Is Nothing Then
                intNumRegAfectados = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intNumRegAfectados = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strRegistrosAfectados = ex.Message
        End Try
        Return strRegistrosAfectados
    End Function

    ''' <summary>
    ''' Sends every a_ value except active, together with the given uid and eid, which are also
    ''' stored on the object. The procedure must return a row with column "id", which becomes
    ''' a_int_id. If no row comes back, the method returns "No se insertó el registro"; an exception
    ''' returns its message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim dtrReader As SqlDataReader = Nothing
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_tarifaRango")
        Dim strRegistrosAfectados As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbcComando, "@p_tarifaRango", DbType.String, a_str_tarifaRango)
        m_db.AddInParameter(dbcComando, "@p_tarifaRango_codigo", DbType.String, a_str_tarifaRango_codigo)
        m_db.AddInParameter(dbcComando, "@p_rangoInicio", DbType.Double, a_dbl_rangoInicio)
        m_db.AddInParameter(dbcComando, "@p_rangoFin", DbType.Double, a_dbl_rangoFin)
        m_db.AddInParameter(dbcComando, "@p_precio", DbType.Double, a_dbl_precio)
        m_db.AddInParameter(dbcComando, "@p_id_tarifa", DbType.Int32, a_int_id_tarifa)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                dtrReader = CType(m_db.ExecuteReader(dbcComando, p_trn), SqlDataReader)
            Else
                dtrReader = CType(m_db.ExecuteReader(dbcComando), SqlDataReader)
            End If
            ' Only "id" is read back; the m_ snapshot keeps its previous values, so an update
            ' right after the insert compares against those.
            If dtrReader.Read Then
                a_int_id = CType(dtrReader.Item("id"), Integer)
            Else
                strRegistrosAfectados = "No se insertó el registro"
            End If
        Catch ex As Exception
            strRegistrosAfectados = ex.Message
        Finally
            If Not dtrReader Is Nothing Then
                If Not dtrReader.IsClosed Then dtrReader.Close()
            End If
        End Try
        Return strRegistrosAfectados
    End Function

    ''' <summary>
    ''' Sends a_bol_active without comparing it to the snapshot. To deactivate, set a_bol_active to
    ''' False and then call this method. Errors come back prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim intNumRegAfectados As Integer
        Dim strRegistrosAfectados As String
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("act_cat_tarifaRango")
        strRegistrosAfectados = ""
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                intNumRegAfectados = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intNumRegAfectados = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strRegistrosAfectados = Me.GetType.Name() + " - f_strActivar : " + ex.Message
        End Try
        Return strRegistrosAfectados
    End Function
    ''' <summary>
    ''' Shared form that needs no loaded instance and opens its own Database. p_int_id is converted
    ''' with CType before the Try, so a non-numeric id throws instead of coming back as a message.
    ''' p_bol_active maps "0" to False and every other string, including "" or "false", to True.
    ''' Pass Nothing for p_trn to run outside a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        Dim intNumRegAfectados As Integer
        Dim strRegistrosAfectados As String
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim dbcComando As Common.DbCommand = db.GetSqlStringCommand("act_cat_tarifaRango")
        strRegistrosAfectados = ""
        dbcComando.CommandType = CommandType.StoredProcedure
        db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                intNumRegAfectados = db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intNumRegAfectados = db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strRegistrosAfectados = " - f_strActivarXID : " + ex.Message
        End Try
        Return strRegistrosAfectados
    End Function

    Public Shared Function f_dttcat_tarifaRangos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dstReader As New DataSet
        Dim dbcComando As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcComando = db.GetSqlStringCommand("sel_cat_tarifaRangos")
        Else
            dbcComando = db.GetSqlStringCommand("sel_cat_tarifaRangos_m")
            db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
        Try
            dstReader = db.ExecuteDataSet(dbcComando)
            dstReader.Tables(0).TableName = "cat_tarifaRango"
            Return dstReader.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_tarifaRangos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same eid rule as f_dttcat_tarifaRangos but with the lis_ procedures and no filter
    ''' parameters. The first result table is returned under the same name.
    ''' </summary>
    Public Shared Function f_dttListacat_tarifaRangos(ByVal p_str_eid As String) As DataTable
        Dim dstReader As New DataSet
        Dim dbcComando As Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcComando = db.GetSqlStringCommand("lis_cat_tarifaRangos")
        Else
            dbcComando = db.GetSqlStringCommand("lis_cat_tarifaRangos_m")
            db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        Try
            dstReader = db.ExecuteDataSet(dbcComando)
            dstReader.Tables(0).TableName = "cat_tarifaRango"
            Return dstReader.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_tarifaRangos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills a_str_tarifa_aux with the "tarifa" column for a_int_id. The field is set only when
    ''' exactly one table with exactly one row comes back; otherwise it keeps its previous value.
    ''' Errors are rethrown with the class and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dstReader As New DataSet
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("reg_cat_tarifaRango_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            dstReader = m_db.ExecuteDataSet(dbcComando)
            If dstReader.Tables.Count = 1 Then
                If dstReader.Tables(0).Rows.Count = 1 Then
                    a_str_tarifa_aux = CType(dstReader.Tables(0).Rows(0).Item("tarifa"), String)
                End If
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs ins_cat_tarifaRango_aux with the same parameters as f_strInsertar_cat_tarifaRango_aux,
    ''' so both calls behave the same. The return value is either the "v_count" value as text or an
    ''' exception message.
    ''' </summary>
    Public Function f_strActualizar_cat_tarifaRango_aux(ByVal p_str_uid As String, ByVal p_str_tarifaRango As String, ByVal p_str_tarifaRango_codigo As String, ByVal p_str_tarifaRango_tarifa_tarifa As String, ByVal p_str_tarifaRango_tarifa_tarifa_codigo As String) As String
        Dim dstReader As New DataSet
        Dim strNumRegistros As String = ""
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_tarifaRango_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_tarifaRango", DbType.String, p_str_tarifaRango)
        m_db.AddInParameter(dbcComando, "@p_tarifaRango_codigo", DbType.String, p_str_tarifaRango_codigo)
        m_db.AddInParameter(dbcComando, "@p_tarifaRango_tarifa_tarifa", DbType.String, p_str_tarifaRango_tarifa_tarifa)
        m_db.AddInParameter(dbcComando, "@p_tarifaRango_tarifa_tarifa_codigo", DbType.String, p_str_tarifaRango_tarifa_tarifa_codigo)
        Try
            dstReader = m_db.ExecuteDataSet(dbcComando)
            ' "v_count" is read from the first row of the last result table. If that table has no
            ' rows, Rows(0) throws, and the error text is returned instead of a count.
            strNumRegistros = CType(dstReader.Tables(dstReader.Tables.Count - 1).Rows(0).Item("v_count"), String)
            dstReader.Dispose()
        Catch ex As Exception
            strNumRegistros = ex.Message
        End Try
        Return strNumRegistros
    End Function

    ''' <summary>
    ''' Same procedure and return rule as f_strActualizar_cat_tarifaRango_aux: a "v_count" string on
    ''' success, or the exception message on failure.
    ''' </summary>
    Public Function f_strInsertar_cat_tarifaRango_aux(ByVal p_str_uid As String, ByVal p_str_tarifaRango As String, ByVal p_str_tarifaRango_codigo As String, ByVal p_str_tarifaRango_tarifa_tarifa As String, ByVal p_str_tarifaRango_tarifa_tarifa_codigo As String) As String
        Dim dstReader As New DataSet
        Dim strNumRegistros As String = ""
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_tarifaRango_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_tarifaRango", DbType.String, p_str_tarifaRango)
        m_db.AddInParameter(dbcComando, "@p_tarifaRango_codigo", DbType.String, p_str_tarifaRango_codigo)
        m_db.AddInParameter(dbcComando, "@p_tarifaRango_tarifa_tarifa", DbType.String, p_str_tarifaRango_tarifa_tarifa)
        m_db.AddInParameter(dbcComando, "@p_tarifaRango_tarifa_tarifa_codigo", DbType.String, p_str_tarifaRango_tarifa_tarifa_codigo)
        Try
            dstReader = m_db.ExecuteDataSet(dbcComando)
            strNumRegistros = CType(dstReader.Tables(dstReader.Tables.Count - 1).Rows(0).Item("v_count"), String)
            dstReader.Dispose()
        Catch ex As Exception
            strNumRegistros = ex.Message
        End Try
        Return strNumRegistros
    End Function
#End Region
End Class

End Namespace
