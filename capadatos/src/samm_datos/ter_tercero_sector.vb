' Maps rows of a link between a tercero and a sector to an object, and saves them back through
' stored procedures on a database from conexion.CrearBaseDatos. Each row field exists twice: a
' public a_ copy that callers edit and a private m_ copy of the value read at load, so
' f_strActualizar can send only the fields that changed. Instance methods share the m_db handle
' and the a_int_id key. The shared methods open their own handle. The two bulk methods deactivate
' every existing link of one tercero or sector, then reactivate or insert the requested ones
' inside one transaction.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
<Serializable()> Public Class ter_tercero_sector
    ''' <summary>
    ''' Public working values that callers read and set before calling the save methods; a_int_id
    ''' stays 0 until a row is loaded or inserted.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_tercero_sector As String = ""
    Public a_int_id_tercero As Integer = 0
    Public a_str_tercero_aux As String = ""
    Public a_int_id_sector As Integer = 0
    Public a_str_sector_aux As String = ""

    ''' <summary>
    ''' Values as loaded by the id constructor; f_strActualizar compares each a_ field with its m_
    ''' partner to choose which parameters to send.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_tercero_sector As String = ""
    Private m_int_id_tercero As Integer = 0
    Private m_str_tercero_aux As String = ""
    Private m_int_id_sector As Integer = 0
    Private m_str_sector_aux As String = ""

    ''' <summary>
    ''' uid and eid are set from the loaded row or from the arguments of f_strInsertar; eid also
    ''' selects the _m procedures in the shared queries.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Excluded from serialization, so a deserialized instance has m_db = Nothing; only
    ''' f_strInsertar recreates it on demand.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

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
    ''' Builds an empty object for a new row; the user id given here is sent as the modifying user
    ''' by every later save.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one row by id through reg_ter_tercero_sector; if no row comes back, all fields keep
    ''' their defaults, so a_int_id remains 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim reader As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_ter_tercero_sector")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            reader = m_db.ExecuteReader(cmd)
            If reader.Read Then
                ' Each column is copied only when it is not DBNull, so a null column leaves its
                ' default; both copies get the same value, so an immediate f_strActualizar sends
                ' no changed fields.
                If reader("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = reader("id")
                    m_int_id = a_int_id
                End If
                If reader("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = reader("uid")
                End If
                If reader("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = reader("eid")
                End If
                If reader("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = reader("active")
                    m_bol_active = a_bol_active
                End If
                If reader("tercero_sector").GetType.ToString <> "System.DBNull" Then
                    a_str_tercero_sector = reader("tercero_sector")
                    m_str_tercero_sector = a_str_tercero_sector
                End If
                If reader("id_tercero").GetType.ToString <> "System.DBNull" Then
                    a_int_id_tercero = reader("id_tercero")
                    m_int_id_tercero = a_int_id_tercero
                End If
                If reader("id_sector").GetType.ToString <> "System.DBNull" Then
                    a_int_id_sector = reader("id_sector")
                    m_int_id_sector = a_int_id_sector
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here before rethrowing; the Finally block checks IsClosed
            ' again, so it is not closed twice.
            If Not reader Is Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
            End If
            ' Errors are rethrown with the class name prefixed, so callers see which type failed.
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If Not reader Is Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" on success or the exception message; database errors never propagate. The id and
    ''' modifying user are always sent, other fields only when changed.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim intRet As Integer
        Dim str_Error As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_ter_tercero_sector")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        ' Example: loaded with id_sector 4, then the caller sets a_int_id_sector = 9; only
        ' @p_id_sector is added, and the procedure receives no value for unchanged fields.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_tercero_sector <> m_str_tercero_sector Then
            m_db.AddInParameter(cmd, "@p_tercero_sector", DbType.String, a_str_tercero_sector)
        End If
        If a_int_id_tercero <> m_int_id_tercero Then
            m_db.AddInParameter(cmd, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
        End If
        If a_int_id_sector <> m_int_id_sector Then
            m_db.AddInParameter(cmd, "@p_id_sector", DbType.Int32, a_int_id_sector)
        End If
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs on that transaction's connection, so the update
            ' commits or rolls back with the caller's other work.
            If Not p_trn Is Nothing Then
                intRet = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                intRet = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            str_Error = ex.Message
        End Try
        Return str_Error
    End Function
    ''' <summary>
    ''' Inserts the current a_ values and stores the new key in a_int_id; returns "" on success or
    ''' an error text. The same user id is sent as both creator and modifier.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Recreates the database handle, which is absent after deserialization because m_db is not
        ' serialized.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        End If
        Dim reader As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_ter_tercero_sector")
        Dim str_Error As String = ""
        ' uid and eid are kept on the instance, so f_str_getUid and f_str_getEid return them after
        ' the insert.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd, "@p_tercero_sector", DbType.String, a_str_tercero_sector)
        m_db.AddInParameter(cmd, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
        m_db.AddInParameter(cmd, "@p_id_sector", DbType.Int32, a_int_id_sector)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                reader = m_db.ExecuteReader(cmd, p_trn)
            Else
                reader = m_db.ExecuteReader(cmd)
            End If
            ' The procedure is expected to return the new id as a result row; no row at all is
            ' reported as a fixed error text instead of an exception.
            If reader.Read Then
                a_int_id = reader("id")
            Else
                str_Error = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_Error = ex.Message
        Finally
            If Not reader Is Nothing Then
                If Not reader.IsClosed Then
                    reader.Close()
                End If
            End If
        End Try
        Return str_Error
    End Function
    ''' <summary>
    ''' Sets the active flag of the row a_int_id to a_bol_active; the bulk methods reuse one
    ''' instance and change a_int_id between calls.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim intRet As Integer
        Dim str_Error As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_ter_tercero_sector")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                intRet = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                intRet = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            str_Error = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        Return str_Error
    End Function
    ''' <summary>
    ''' Shared variant taking id and flag as strings; CInt runs before the Try, so a non-numeric id
    ''' throws instead of returning an error text.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        Dim intRet As Integer
        Dim str_Error As String = ""
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim cmd As DbCommand = db.GetSqlStringCommand("act_ter_tercero_sector")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only "0" means inactive; "1", "" or any other text activate the row.
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                intRet = db.ExecuteNonQuery(cmd, p_trn)
            Else
                intRet = db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            str_Error = " - f_strActivarXID : " & ex.Message
        End Try
        Return str_Error
    End Function

    Public Shared Function f_dttter_tercero_sectores(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts As New DataSet
        Dim cmd As DbCommand
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_ter_tercero_sectores")
        Else
            cmd = db.GetSqlStringCommand("sel_ter_tercero_sectores_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        ' Filter, order and field list are passed only when non-empty, so the procedure's own
        ' defaults apply otherwise.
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
            dts = db.ExecuteDataSet(cmd)
            dts.Tables(0).TableName = "ter_tercero_sector"
            Return dts.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttter_tercero_sectores : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same choice between the plain and _m procedures as f_dttter_tercero_sectores, with no
    ''' filter, order or field arguments.
    ''' </summary>
    Public Shared Function f_dttListater_tercero_sectores(ByVal p_str_eid As String) As DataTable

        Dim dts As New DataSet
        Dim cmd As DbCommand
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_ter_tercero_sectores")
        Else
            cmd = db.GetSqlStringCommand("lis_ter_tercero_sectores_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        Try
            dts = db.ExecuteDataSet(cmd)
            dts.Tables(0).TableName = "ter_tercero_sector"
            Return dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListater_tercero_sectores : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the display names of the linked tercero and sector for a_int_id through
    ''' reg_ter_tercero_sector_aux.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dts As New DataSet
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_ter_tercero_sector_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            dts = m_db.ExecuteDataSet(cmd)
            ' Names are copied only for exactly one table with exactly one row; otherwise both aux
            ' strings keep their previous values.
            If dts.Tables.Count = 1 AndAlso dts.Tables(0).Rows.Count = 1 Then
                a_str_tercero_aux = dts.Tables(0).Rows(0)("tercero")
                a_str_sector_aux = dts.Tables(0).Rows(0)("sector")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the given sector ids the active set for one tercero. The whole sequence runs on one
    ''' connection and transaction, and any error text causes a rollback.
    ''' </summary>
    Public Function f_str_actualizarXtercero(ByVal sector As Integer(), ByVal p_int_idtercero As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim str_Error As String = ""
        Using conn As DbConnection = m_db.CreateConnection()
            conn.Open()
            Dim trn As DbTransaction = conn.BeginTransaction()
            Try
                Dim tbl As DataTable
                ' The lookup runs through the shared method on its own handle, outside trn, so it
                ' reads rows as committed before this call.
                tbl = f_dttter_tercero_sectores("[id_tercero]=" & p_int_idtercero, "", "id,[id_sector],active", p_str_eid)
                ' Deactivation is applied to every existing row first; the matching rows are then
                ' switched back on below.
                a_bol_active = False
                For Each row As DataRow In tbl.Rows
                    a_int_id = row("id")
                    ' f_strActivar and f_strInsertar return failures as text rather than throwing,
                    ' so these are appended to str_Error; any text there rolls the transaction
                    ' back instead of committing it.
                    str_Error += Me.f_strActivar(trn)
                Next
                ' Example: existing rows for sectors 3 and 5, input {5, 7}. Both are set inactive,
                ' 5 is found and reactivated, and 7 has no row, so it is inserted.
                For Each i As Integer In sector
                    a_bol_active = False
                    For Each row As DataRow In tbl.Rows
                        ' a_bol_active serves both as the value sent to f_strActivar and as the
                        ' flag telling whether a matching row was found.
                        If i = row("id_sector") Then
                            a_bol_active = True
                            a_int_id = row("id")
                            str_Error += Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' tbl is not reloaded after inserts, so a sector id that appears twice in the
                    ' input and has no row is inserted twice.
                    If a_bol_active = False Then
                        a_int_id_tercero = p_int_idtercero
                        a_int_id_sector = i
                        str_Error += f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Commit only if every activation and insert returned an empty string; an empty
                ' input array commits the deactivation of all rows.
                If str_Error = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' A failing rollback is appended to the message instead of thrown, so the caller
                ' always receives a string.
                Try
                    trn.Rollback()
                    str_Error += ex.Message
                Catch ex1 As Exception
                    str_Error += "Rollback Exception Type: " & ex1.GetType().ToString()
                    str_Error += " - Message: " & ex1.Message
                End Try
            Finally
                conn.Close()
            End Try
        End Using
        Return str_Error
    End Function
    ''' <summary>
    ''' Mirror of f_str_actualizarXtercero: the roles are swapped, so the tercero ids become the
    ''' active set for one sector.
    ''' </summary>
    Public Function f_str_actualizarXsector(ByVal tercero As Integer(), ByVal p_int_idsector As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim str_Error As String = ""

        Using conn As DbConnection = m_db.CreateConnection()
            conn.Open()
            Dim trn As DbTransaction = conn.BeginTransaction()
            Try
                Dim tbl As DataTable
                ' Filter and field list name id_tercero here, since rows are matched by tercero.
                tbl = f_dttter_tercero_sectores("[id_sector]=" & p_int_idsector, "", "id,[id_tercero],active", p_str_eid)
                a_bol_active = False

                For Each row As DataRow In tbl.Rows
                    a_int_id = row("id")
                    str_Error += Me.f_strActivar(trn)
                Next


                ' Example: existing rows for terceros 2 and 8, input {8}. Both are deactivated, 8
                ' is reactivated and nothing is inserted.
                For Each i As Integer In tercero
                    a_bol_active = False
                    For Each row As DataRow In tbl.Rows
                        If i = row("id_tercero") Then
                            a_bol_active = True
                            a_int_id = row("id")
                            str_Error += Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' Insert takes uid and eid in the order f_strInsertar declares them, which is
                    ' the reverse of this method's parameter order.
                    If a_bol_active = False Then
                        a_int_id_sector = p_int_idsector
                        a_int_id_tercero = i
                        str_Error += f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Same rule as the tercero variant: any accumulated error text rolls back all
                ' deactivations and inserts.
                If str_Error = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                Try
                    trn.Rollback()
                    str_Error += ex.Message
                Catch ex1 As Exception
                    str_Error += "Rollback Exception Type: " & ex1.GetType().ToString()
                    str_Error += " - Message: " & ex1.Message
                End Try
            Finally
                conn.Close()
            End Try
        End Using
        Return str_Error
    End Function
End Class
End Namespace
