' Wraps one record of the equ_estadoPrestamo table, reading and writing it only through stored
' procedures called with the Enterprise Library Database object. The public a_ fields hold the
' values callers edit, and the private m_ fields hold the values as loaded, so an update sends
' only the columns that changed. The id constructor loads a record, while the single-argument
' constructor prepares an empty instance for f_strInsertar. Shared functions query or toggle
' records without an instance. Write methods report failure as returned text and succeed with "",
' while read methods rethrow a wrapped exception.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
<System.Serializable()> Public Class equ_estadoPrestamo

#Region "DECLARACION DE VARIABLES"
    ''' <summary>
    ''' Editable values that callers set before calling f_strInsertar, f_strActualizar or
    ''' f_strActivar; a_int_id also keys the aux and loan queries.
    ''' </summary>
    Public a_int_id As Int32 = 0
    Public a_bol_active As Boolean = True
    Public a_str_estadoPrestamo As String = ""
    Public a_str_estadoPrestamo_codigo As String = ""


    ''' <summary>
    ''' Snapshot of the values read by the id constructor; nothing else sets these, so on an
    ''' instance built with the other constructor they keep 0, True and "", and any a_ value
    ''' differing from those counts as changed.
    ''' </summary>
    Dim m_int_id As Int32 = 0
    Dim m_bol_active As Boolean = True
    Dim m_str_estadoPrestamo As String = ""
    Dim m_str_estadoPrestamo_codigo As String = ""


    ''' <summary>
    ''' Filled either from the loaded row or from the f_strInsertar arguments; callers read them
    ''' through the accessor methods.
    ''' </summary>
    Dim m_str_uid As String = ""
    Dim m_str_eid As String = ""
    ''' <summary>
    ''' Sent to every write procedure as the modifying user, and on insert also as the creating
    ''' user.
    ''' </summary>
    Dim m_int_id_usuario_modifico As Int32 = 0

    ''' <summary>
    ''' Not carried through serialization, so it is Nothing after deserialization; f_strInsertar is
    ''' the only method that recreates it in that case.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
#End Region

#Region "METODOS DE ACCESO"

    Public Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Int32
        Return Me.m_int_id_usuario_modifico
    End Function
#End Region

    ''' <summary>
    ''' Opens the database object but loads nothing, leaving every field at its default until the
    ''' caller fills the a_ fields.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Int32)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record with id p_id; if the procedure returns no row, all fields keep their
    ''' defaults and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Int32, p_int_idUsuarioModifico As Int32)
        Dim dr As SqlDataReader = Nothing
        Dim dbCommand As DbCommand

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' GetSqlStringCommand only builds the command from the procedure name; the CommandType set
        ' next makes it run as a stored procedure call.
        dbCommand = m_db.GetSqlStringCommand("reg_equ_estadoPrestamo")

        dbCommand.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, p_id)
        Try
            dr = m_db.ExecuteReader(dbCommand)
            ' Only the first returned row is read.
            If dr.Read Then
                ' A DBNull column is detected by its type name and leaves the default in place;
                ' each value goes to both the a_ and m_ field so nothing counts as changed right
                ' after loading.
                If dr("id").GetType().ToString <> "System.DBNull" Then a_int_id = dr("id") : m_int_id = a_int_id
                If dr("uid").GetType().ToString <> "System.DBNull" Then m_str_uid = dr("uid")
                If dr("eid").GetType().ToString <> "System.DBNull" Then m_str_eid = dr("eid")
                If dr("active").GetType().ToString <> "System.DBNull" Then a_bol_active = dr("active") : m_bol_active = a_bol_active
                If dr("estadoPrestamo").GetType().ToString <> "System.DBNull" Then a_str_estadoPrestamo = dr("estadoPrestamo") : m_str_estadoPrestamo = a_str_estadoPrestamo
                If dr("estadoPrestamo_codigo").GetType().ToString <> "System.DBNull" Then a_str_estadoPrestamo_codigo = dr("estadoPrestamo_codigo") : m_str_estadoPrestamo_codigo = a_str_estadoPrestamo_codigo
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing; the Finally block checks IsClosed again, so
            ' it is not closed a second time.
            If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
            ' Only the message survives; the original exception is not attached as the inner
            ' exception.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try
    End Sub


#Region "METODOS"
    ''' <summary>
    ''' Returns "" when the procedure runs without error, otherwise the exception message; the
    ''' affected-row count is stored but not checked.
    ''' </summary>
    Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
        Dim dbCommand As DbCommand
        Dim v_int_registrosAfectados As Int32
        Dim v_str_resultado As String = ""

        dbCommand = m_db.GetSqlStringCommand("upd_equ_estadoPrestamo")

        dbCommand.CommandType = CommandType.StoredProcedure

        ' The id is always sent, while each optional parameter is added only when its a_ value
        ' differs from the snapshot; e.g. loading "A" and setting a_str_estadoPrestamo to "B" adds
        ' only @p_estadoPrestamo. The snapshot is not refreshed afterwards, so a second call
        ' resends the same changes.
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_estadoPrestamo <> m_str_estadoPrestamo Then m_db.AddInParameter(dbCommand, "@p_estadoPrestamo", DbType.String, a_str_estadoPrestamo)
        If a_str_estadoPrestamo_codigo <> m_str_estadoPrestamo_codigo Then m_db.AddInParameter(dbCommand, "@p_estadoPrestamo_codigo", DbType.String, a_str_estadoPrestamo_codigo)

        m_db.AddInParameter(dbCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command runs on that transaction's connection; without one,
            ' the Database object manages its own connection.
            If Not p_trn Is Nothing Then
                v_int_registrosAfectados = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                v_int_registrosAfectados = m_db.ExecuteNonQuery(dbCommand)
            End If

        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try

        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Inserts a new record and, on success, stores its new id in a_int_id; the uid and eid
    ''' arguments are kept in the m_ fields as well as sent.
    ''' </summary>
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
        Dim dbCommand As DbCommand
        Dim dr As SqlDataReader = Nothing
        Dim v_str_resultado As String = ""

        ' Covers an instance whose connection field was lost in deserialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        dbCommand = m_db.GetSqlStringCommand("ins_equ_estadoPrestamo")

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(dbCommand, "@p_estadoPrestamo", DbType.String, a_str_estadoPrestamo)
        m_db.AddInParameter(dbCommand, "@p_estadoPrestamo_codigo", DbType.String, a_str_estadoPrestamo_codigo)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                dr = m_db.ExecuteReader(dbCommand, p_trn)
            Else
                dr = m_db.ExecuteReader(dbCommand)
            End If

            ' The procedure is expected to return the new id in its first row; no row yields the
            ' "No se insertó el registro" message instead.
            If dr.Read Then
                a_int_id = dr("id")
            Else
                v_str_resultado = "No se insertó el registro"
            End If

        Catch ex As Exception
            v_str_resultado = ex.Message
        Finally
            If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Sends the current a_bol_active as the active flag for a_int_id; errors come back as text
    ''' prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
        Dim dbCommand As DbCommand
        Dim v_int_registrosAfectados As Int32
        Dim v_str_resultado As String = ""

        dbCommand = m_db.GetSqlStringCommand("act_equ_estadoPrestamo")

        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                v_int_registrosAfectados = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                v_int_registrosAfectados = m_db.ExecuteNonQuery(dbCommand)
            End If

        Catch ex As Exception
            v_str_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Takes id and flag as strings: the flag "0" means False and any other text, including "",
    ''' means True. CInt runs before the Try, so a non-numeric id throws instead of being returned
    ''' as text. p_trn may be Nothing.
    ''' </summary>
    Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, p_int_idUsuario As Int32, p_trn As DbTransaction) As String
        Dim m_Database As Database
        Dim dbCommand As DbCommand
        Dim v_int_registrosAfectados As Integer
        Dim v_str_resultado As String = ""

        m_Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        dbCommand = m_Database.GetSqlStringCommand("act_equ_estadoPrestamo")
        dbCommand.CommandType = CommandType.StoredProcedure

        m_Database.AddInParameter(dbCommand, "@p_id", DbType.Int32, CInt(p_int_id))
        m_Database.AddInParameter(dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_Database.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)


        Try
            If Not p_trn Is Nothing Then
                v_int_registrosAfectados = m_Database.ExecuteNonQuery(dbCommand, p_trn)
            Else
                v_int_registrosAfectados = m_Database.ExecuteNonQuery(dbCommand)
            End If
        Catch ex As Exception
            v_str_resultado = " - f_strActivarXID : " + ex.Message
        End Try


        Return v_str_resultado
    End Function

    Shared Function f_dttequ_estadoPrestamos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dbDataBase As Database
        Dim dbCommand As DbCommand
        Dim dsDataSet As DataSet = New DataSet()

        dbDataBase = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            dbCommand = dbDataBase.GetSqlStringCommand("sel_equ_estadoPrestamos")
        Else
            dbCommand = dbDataBase.GetSqlStringCommand("sel_equ_estadoPrestamos_m")
            dbDataBase.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If

        dbCommand.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then dbDataBase.AddInParameter(dbCommand, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then dbDataBase.AddInParameter(dbCommand, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then dbDataBase.AddInParameter(dbCommand, "@p_campos", DbType.String, p_str_campos)
        Try
            dsDataSet = dbDataBase.ExecuteDataSet(dbCommand)
            ' Only the first result table is returned, renamed to equ_estadoPrestamo; any further
            ' tables are dropped.
            dsDataSet.Tables(0).TableName = "equ_estadoPrestamo"
            Return dsDataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttequ_estadoPrestamos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid-based choice of procedure as the filtered query, but with no filter, order or field
    ''' parameters.
    ''' </summary>
    Shared Function f_dttListaequ_estadoPrestamos(ByVal p_str_eid As String) As DataTable
        Dim dbDataBase As Database
        Dim dbCommand As DbCommand
        Dim dsDataSet As DataSet = New DataSet()

        dbDataBase = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            dbCommand = dbDataBase.GetSqlStringCommand("lis_equ_estadoPrestamos")
        Else
            dbCommand = dbDataBase.GetSqlStringCommand("lis_equ_estadoPrestamos_m")
            dbDataBase.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If

        dbCommand.CommandType = CommandType.StoredProcedure


        Try
            dsDataSet = dbDataBase.ExecuteDataSet(dbCommand)
            dsDataSet.Tables(0).TableName = "equ_estadoPrestamo"
            Return dsDataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaequ_estadoPrestamos : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the aux procedure for a_int_id; failures are rethrown with the class name and method
    ''' name prefixed.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dbCommand As DbCommand
        Dim dsDataSet As DataSet = New DataSet()

        dbCommand = m_db.GetSqlStringCommand("reg_equ_estadoPrestamo_aux")
        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)

        Try
            dsDataSet = m_db.ExecuteDataSet(dbCommand)
            If dsDataSet.Tables.Count = 1 AndAlso dsDataSet.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses a_int_id as the status id, so the instance needs a loaded or inserted record; an empty
    ''' eid selects the unscoped procedure.
    ''' </summary>
    Public Function f_dtt_prestamos(p_str_eid As String) As DataTable
        Dim dbCommand As DbCommand
        Dim dsDataSet As DataSet = New DataSet()

        If p_str_eid = "" Then
            dbCommand = m_db.GetSqlStringCommand("sel_equ_prestamosXestadoPrestamo")
        Else
            dbCommand = m_db.GetSqlStringCommand("sel_equ_prestamosXestadoPrestamo_m")
            m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If

        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_id_estadoPrestamo", DbType.Int32, a_int_id)

        Try
            dsDataSet = m_db.ExecuteDataSet(dbCommand)
            ' The returned loan table is also renamed equ_estadoPrestamo.
            dsDataSet.Tables(0).TableName = "equ_estadoPrestamo"
            Return dsDataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttprestamo : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Calls ins_equ_estadoPrestamo_aux and returns the v_count value as text; an exception,
    ''' including an empty result table, returns its message instead.
    ''' </summary>
    Public Function f_strActualizar_equ_estadoPrestamo_aux(ByVal p_str_uid As String, p_str_estadoPrestamo As String, p_str_estadoPrestamo_codigo As String) As String
        Dim dbCommand As DbCommand
        Dim dsDataSet As DataSet = New DataSet()
        Dim v_str_resultado As String = ""

        dbCommand = m_db.GetSqlStringCommand("ins_equ_estadoPrestamo_aux")
        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbCommand, "@p_estadoPrestamo", DbType.String, p_str_estadoPrestamo)
        m_db.AddInParameter(dbCommand, "@p_estadoPrestamo_codigo", DbType.String, p_str_estadoPrestamo_codigo)

        Try
            dsDataSet = m_db.ExecuteDataSet(dbCommand)
            ' The last result table is used so earlier result sets are skipped; with two tables
            ' this reads Tables(1).Rows(0)("v_count").
            v_str_resultado = dsDataSet.Tables(dsDataSet.Tables.Count() - 1).Rows(0)("v_count")
            dsDataSet.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try

        Return v_str_resultado
    End Function


    ''' <summary>
    ''' Runs the same procedure with the same parameters as f_strActualizar_equ_estadoPrestamo_aux
    ''' and returns v_count or the error message in the same way.
    ''' </summary>
    Public Function f_strInsertar_equ_estadoPrestamo_aux(ByVal p_str_uid As String, p_str_estadoPrestamo As String, p_str_estadoPrestamo_codigo As String) As String
        Dim dbCommand As DbCommand
        Dim dsDataSet As DataSet = New DataSet()
        Dim v_str_resultado As String = ""

        dbCommand = m_db.GetSqlStringCommand("ins_equ_estadoPrestamo_aux")
        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbCommand, "@p_estadoPrestamo", DbType.String, p_str_estadoPrestamo)
        m_db.AddInParameter(dbCommand, "@p_estadoPrestamo_codigo", DbType.String, p_str_estadoPrestamo_codigo)

        Try
            dsDataSet = m_db.ExecuteDataSet(dbCommand)
            ' Dispose runs only on the success path; after an exception the DataSet is left to the
            ' garbage collector.
            v_str_resultado = dsDataSet.Tables(dsDataSet.Tables.Count() - 1).Rows(0)("v_count")
            dsDataSet.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try

        Return v_str_resultado
    End Function

#End Region

End Class
End Namespace
