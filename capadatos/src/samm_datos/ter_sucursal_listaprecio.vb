' Maps one row that links a sucursal to a listaprecio onto public a_ fields, and reads and writes
' it through stored procedures called with the Enterprise Library Database object. Each public a_
' field has a private m_ twin that holds the value last loaded from the database, and
' f_strActualizar sends only the fields where the two differ. Shared readers return DataTables
' filtered by text or by eid. Two bulk methods use those readers to make all links of one sucursal
' or one listaprecio match an id array inside a single transaction: they deactivate every existing
' row, then reactivate or insert. Instance writes return error text instead of throwing, while the
' constructor, the readers and f_str_enlazarAuxiliares throw.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data.Common


Namespace capadatos.samm_datos

''' <summary>
''' The class is Serializable, but m_db is marked NonSerialized, so a deserialized copy has m_db =
''' Nothing. Only f_strInsertar rebuilds m_db before using it.
''' </summary>
<Serializable()> _
Public Class ter_sucursal_listaprecio
    ''' <summary>
    ''' The a_ fields are the values callers edit. a_int_id picks the row for update, activate and
    ''' aux lookups, and f_strInsertar overwrites it with the id the database returns.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_sucursal_listaprecio As String = ""
    Public a_int_id_sucursal As Integer = 0
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares. No write method sends it, and the same holds for
    ''' a_str_listaprecio_aux.
    ''' </summary>
    Public a_str_sucursal_aux As String = ""
    Public a_int_id_listaprecio As Integer = 0
    Public a_str_listaprecio_aux As String = ""
    ''' <summary>
    ''' The m_ fields hold the snapshot taken by the id constructor and keep their defaults for
    ''' objects built with the one-argument constructor. No write method refreshes them, so a
    ''' repeated f_strActualizar compares against the original load again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_sucursal_listaprecio As String = ""
    Private m_int_id_sucursal As Integer = 0
    Private m_str_sucursal_aux As String = ""
    Private m_int_id_listaprecio As Integer = 0
    Private m_str_listaprecio_aux As String = ""

    ''' <summary>
    ''' uid and eid come from the loaded row or from the arguments of f_strInsertar. They are
    ''' exposed only through getters.
    ''' </summary>
    Private m_str_uid As String = ""
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Private m_str_eid As String = ""
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    ''' <summary>
    ''' The user id given to either constructor is sent as the modifier by every instance write, and
    ''' as both creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
    <NonSerialized()> Private m_db As Database

    ''' <summary>
    ''' Leaves every a_ field at its default and opens a Database from the configured connection
    ''' string. The object is then ready for f_strInsertar once the ids and the description are set.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads row p_id and copies each non-null column into both the a_ field and its m_ twin, so a
    ''' fresh load counts as unchanged for f_strActualizar. If the procedure returns no row, the
    ''' object keeps its defaults, with a_int_id at 0, and no error is raised. Database errors are
    ''' rethrown with the class name in front.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("reg_ter_sucursal_listaprecio")
        cmd.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            dr = m_db.ExecuteReader(cmd)
            If dr.Read Then
                'ID
                If Not dr("id").GetType.ToString = "System.DBNull" Then
                    Me.a_int_id = dr("id")
                    Me.m_int_id = a_int_id
                End If
                'UID
                If Not dr("uid").GetType.ToString = "System.DBNull" Then
                    Me.m_str_uid = dr("uid")
                End If
                'EID
                If Not dr("eid").GetType.ToString = "System.DBNull" Then
                    Me.m_str_eid = dr("eid")
                End If
                'Active
                If Not dr("active").GetType.ToString = "System.DBNull" Then
                    Me.a_bol_active = dr("active")
                    Me.m_bol_active = a_bol_active
                End If
                'Sucursal - listaprecio
                If Not dr("sucursal_listaprecio").GetType.ToString = "System.DBNull" Then
                    Me.a_str_sucursal_listaprecio = dr("sucursal_listaprecio")
                    Me.m_str_sucursal_listaprecio = a_str_sucursal_listaprecio
                End If
                'id_Sucursal
                If Not dr("id_sucursal").GetType.ToString = "System.DBNull" Then
                    Me.a_int_id_sucursal = dr("id_sucursal")
                    Me.m_int_id_sucursal = a_int_id_sucursal
                End If
                'id_Listaprecio
                If Not dr("id_listaprecio").GetType.ToString = "System.DBNull" Then
                    Me.a_int_id_listaprecio = dr("id_listaprecio")
                    Me.m_int_id_listaprecio = a_int_id_listaprecio
                End If

            End If
        Catch ex As Exception
            If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim resultado As Integer
        Dim str_msg As String = ""
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("upd_ter_sucursal_listaprecio")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        If Not Me.a_bol_active = Me.m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If Not Me.a_str_sucursal_listaprecio = Me.m_str_sucursal_listaprecio Then
            m_db.AddInParameter(cmd, "@p_sucursal_listaprecio", DbType.String, a_str_sucursal_listaprecio)
        End If
        If Not Me.a_int_id_sucursal = Me.m_int_id_sucursal Then
            m_db.AddInParameter(cmd, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        End If
        If Not Me.a_int_id_listaprecio = Me.m_int_id_listaprecio Then
            m_db.AddInParameter(cmd, "@p_id_listaprecio", DbType.Int32, a_int_id_listaprecio)
        End If

        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                resultado = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                resultado = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            str_msg = ex.Message
        End Try
        Return str_msg
    End Function

    ''' <summary>
    ''' Inserts using the current description, id_sucursal and id_listaprecio; the active flag is
    ''' not sent. The uid and eid arguments are stored on the object first. The procedure must
    ''' return a row: its id becomes a_int_id, no row gives a fixed Spanish message, an exception
    ''' gives its message, and success gives an empty string.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the Database when it is missing, for example on a deserialized copy.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("ins_ter_sucursal_listaprecio")
        Dim str_msg As String = ""

        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, Me.m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, Me.m_str_eid)

        m_db.AddInParameter(cmd, "@p_sucursal_listaprecio", DbType.String, a_str_sucursal_listaprecio)
        m_db.AddInParameter(cmd, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        m_db.AddInParameter(cmd, "@p_id_listaprecio", DbType.Int32, a_int_id_listaprecio)

        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                dr = m_db.ExecuteReader(cmd, p_trn)
            Else
                dr = m_db.ExecuteReader(cmd)
            End If

            ' Only the first row is read. CInt on its id column must succeed, otherwise the
            ' conversion error is returned as the message.
            If dr.Read Then
                Me.a_int_id = CInt(dr("id"))
            Else
                str_msg = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_msg = ex.Message
        Finally
            If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try
        Return str_msg
    End Function

    ''' <summary>
    ''' Writes the current a_bol_active for row a_int_id and ignores the m_ snapshot. Because of
    ''' this, the bulk methods can flip many rows with one object just by changing a_int_id between
    ''' calls. Errors come back with the class and method name in front.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim resultado As Integer
        Dim str_msg As String = ""
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("act_ter_sucursal_listaprecio")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                resultado = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                resultado = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            str_msg = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return str_msg
    End Function
    ''' <summary>
    ''' Shared variant that takes the id and the flag as strings and opens its own Database. The
    ''' flag is False only for exactly "0", so "1" and "false" both activate. CInt runs before the
    ''' Try, so a non-numeric id throws instead of being returned. Passing Nothing for p_trn runs
    ''' the call outside any transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim resultado As Integer
        Dim str_msg As String = ""
        Dim m_db As Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("act_ter_sucursal_listaprecio")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                resultado = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                resultado = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            str_msg = " - f_strActivarXID : " + ex.Message
        End Try
        Return str_msg
    End Function

    Public Shared Function f_dttter_sucursal_listaprecios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, p_str_eid As String) As DataTable
        Dim ds As New DataSet()
        Dim cmd As DbCommand
        Dim m_db As Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_ter_sucursal_listaprecios")
        Else
            cmd = m_db.GetSqlStringCommand("sel_ter_sucursal_listaprecios_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then m_db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "ter_sucursal_listaprecio"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttter_sucursal_listaprecios : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same eid switch as the filtered reader, but calls the lis_ procedures and passes no
    ''' filter, order or columns.
    ''' </summary>
    Public Shared Function f_dttListater_sucursal_listaprecios(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet()
        Dim cmd As DbCommand
        Dim m_db As Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("lis_ter_sucursal_listaprecios")
        Else
            cmd = m_db.GetSqlStringCommand("lis_ter_sucursal_listaprecios_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "ter_sucursal_listaprecio"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListater_sucursal_listaprecios : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills both _aux strings for a_int_id. They are set only when exactly one table with exactly
    ''' one row comes back; any other shape leaves the previous values.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("reg_ter_sucursal_listaprecio_aux")
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(cmd)
            If ds.Tables.Count = 1 Then
                If ds.Tables(0).Rows.Count = 1 Then
                    Me.a_str_sucursal_aux = ds.Tables(0).Rows(0)("sucursal")
                    a_str_listaprecio_aux = ds.Tables(0).Rows(0)("listaprecio")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the links of sucursal p_int_idsucursal match the listaprecio ids in the array.
    ''' Example: existing rows for listaprecios 1 and 2 with array {2,3}. Rows 1 and 2 are
    ''' deactivated, row 2 is reactivated and a row for 3 is inserted, so only 2 and 3 stay active.
    ''' The result is the concatenated error text; an empty result means the transaction was
    ''' committed.
    ''' </summary>
    Public Function f_str_actualizarXsucursal(ByVal listaprecio As Integer(), p_int_idsucursal As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim str_msg As String = ""
        ' The connection is created and owned here, and every activate and insert below runs on
        ' its transaction.
        Using cnx As DbConnection = m_db.CreateConnection
            cnx.Open()
            Dim trn As DbTransaction = cnx.BeginTransaction()
            Try
                ' The existing rows are read through the shared reader, which opens its own
                ' Database, so this read happens outside trn.
                Dim dt As DataTable = ter_sucursal_listaprecio.f_dttter_sucursal_listaprecios("[id_sucursal]=" & p_int_idsucursal, "", "id,[id_listaprecio],active", p_str_eid)
                ' Set once, so every f_strActivar call in this loop writes False.
                a_bol_active = False
                For Each dr As DataRow In dt.Rows
                    a_int_id = CInt(dr("id"))
                    str_msg &= Me.f_strActivar(trn)
                Next
                For Each id As Integer In listaprecio
                    ' Doubles as a found flag. It turns True only when an existing row matches,
                    ' and that True is also the value f_strActivar writes.
                    a_bol_active = False
                    For Each dr As DataRow In dt.Rows
                        ' Exit For stops at the first match, so if the table holds several rows
                        ' for one listaprecio, only the first is reactivated.
                        If id = dr("id_listaprecio") Then
                            a_bol_active = True
                            a_int_id = CInt(dr("id"))
                            str_msg &= Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' The ids set here stay on the object. The description keeps whatever value
                    ' the object already had, and the insert also replaces a_int_id.
                    If Not a_bol_active Then
                        'no lo encontro, lo adiciona 
                        a_int_id_sucursal = p_int_idsucursal
                        a_int_id_listaprecio = id

                        ' dt is never reloaded. If the same new id appears twice in the array, it
                        ' is not found either time and is inserted twice.
                        str_msg &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' f_strActivar and f_strInsertar return their errors as text instead of throwing,
                ' so the loop goes on; any returned text rolls the transaction back instead of
                ' committing it. Callers must treat a non-empty result as failure.
                If str_msg = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' A failing rollback is reported through its exception type and message appended
                ' to the text instead of being thrown.
                Try
                    trn.Rollback()
                    str_msg &= ex.Message
                Catch ex2 As Exception
                    str_msg &= "Rollback Exception Type: " & ex2.GetType().ToString()
                    str_msg &= " - Message: " & ex2.Message
                End Try
            Finally
                cnx.Close()
            End Try
        End Using
        Return str_msg
    End Function

    ''' <summary>
    ''' Mirrors f_str_actualizarXsucursal with the roles swapped. It reconciles the sucursal links
    ''' of one listaprecio against the given sucursal ids, with the same deactivate-all then
    ''' reactivate-or-insert order, inside one transaction.
    ''' </summary>
    Public Function f_str_actualizarXlistaprecio(ByVal sucursal As Integer(), p_int_idlistaprecio As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim str_msg As String = ""
        Using cnx As DbConnection = m_db.CreateConnection
            cnx.Open()
            Dim trn As DbTransaction = cnx.BeginTransaction()
            Try
                ' The filter and column list name id_sucursal here, because the matching loop
                ' below reads that column.
                Dim dt As DataTable = ter_sucursal_listaprecio.f_dttter_sucursal_listaprecios("[id_listaprecio]=" & p_int_idlistaprecio, "", "id,[id_sucursal],active", p_str_eid)
                a_bol_active = False
                For Each dr As DataRow In dt.Rows
                    a_int_id = CInt(dr("id"))
                    str_msg &= Me.f_strActivar(trn)
                Next
                For Each id As Integer In sucursal
                    a_bol_active = False
                    For Each dr As DataRow In dt.Rows
                        ' The first row whose id_sucursal equals the requested id is reactivated,
                        ' and the search stops there.
                        If id = dr("id_sucursal") Then
                            a_bol_active = True
                            a_int_id = CInt(dr("id"))
                            str_msg &= Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' Reached when no existing row matched, so a new link is inserted for this
                    ' sucursal under the fixed listaprecio.
                    If Not a_bol_active Then
                        'no lo encontro, lo adiciona 
                        a_int_id_listaprecio = p_int_idlistaprecio
                        a_int_id_sucursal = id

                        str_msg &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Failed steps come back as text and make the transaction roll back.
                If str_msg = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' Rollback errors are appended to the returned text the same way as in the
                ' sucursal version.
                Try
                    trn.Rollback()
                    str_msg &= ex.Message
                Catch ex2 As Exception
                    str_msg &= "Rollback Exception Type: " & ex2.GetType().ToString()
                    str_msg &= " - Message: " & ex2.Message
                End Try
            Finally
                cnx.Close()
            End Try
        End Using
        Return str_msg
    End Function

End Class
End Namespace
