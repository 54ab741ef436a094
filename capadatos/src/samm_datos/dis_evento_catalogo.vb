' Reads and writes links between an event and a catalog entry through stored procedures called via
' the Enterprise Library Database object. Each column has a public a_ field that callers edit and
' a private m_ field holding the value as loaded, and updating sends only the columns whose two
' copies differ. Instances either start empty or load one row by id. Shared methods list rows and
' switch the active flag without an instance. The two reconcile methods run inside one transaction
' and reuse the instance's a_ fields as working state for the activate and insert calls.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' m_db is excluded from serialization, so after deserializing it is Nothing until f_strActualizar
''' or f_strInsertar recreates it; the other instance methods use it as they find it.
''' </summary>
<Serializable()>
Public Class dis_evento_catalogo
        ''' <summary>
        ''' Public editable values; the save methods read these, and the reconcile methods overwrite
        ''' id, active, id_evento and id_catalogo while they loop.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_evento_catalogo As String = ""
        Public a_bol_equipoAuxiliar As Boolean = True
        Public a_dbl_cantidad As Double = 0
        Public a_dbl_valorUnitario As Double = 0
        Public a_dbl_total As Double = 0
        Public a_int_id_evento As Integer = 0
        ''' <summary>
        ''' The two _aux strings are display text filled only by f_str_enlazarAuxiliares and are
        ''' never sent by insert or update.
        ''' </summary>
        Public a_str_evento_aux As String = ""
        Public a_int_id_catalogo As Integer = 0
        Public a_str_catalogo_aux As String = ""
        Public a_str_observaciones As String = ""

    ''' <summary>
    ''' Snapshot of the loaded row that f_strActualizar compares against; with the one-argument
    ''' constructor it keeps these defaults, so an a_ value equal to its default is not sent on
    ''' update.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_evento_catalogo As String = ""
    Private m_bol_equipoAuxiliar As Boolean = True
    Private m_dbl_cantidad As Double = 0
    Private m_dbl_valorUnitario As Double = 0
    Private m_dbl_total As Double = 0
    Private m_int_id_evento As Integer = 0
    Private m_str_evento_aux As String = ""
    Private m_int_id_catalogo As Integer = 0
    Private m_str_catalogo_aux As String = ""
    Private m_str_observaciones As String = ""
    ''' <summary>
    ''' uid and eid come from the loaded row or from the arguments of f_strInsertar.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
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
    ''' Starts an empty record that is not loaded, typically before f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one row with reg_dis_evento_catalogo; when no row comes back, every field keeps its
    ''' default and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As System.Data.SqlClient.SqlDataReader = Nothing
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("reg_dis_evento_catalogo")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            dr = m_db.ExecuteReader(cmd)
            If dr.Read Then
                ' A DBNull column is detected by its type name and skipped, so its a_ and m_
                ' fields keep their defaults; each non-null value is copied to both, which leaves
                ' the record unchanged until a caller edits an a_ field.
                If dr.Item("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = dr.Item("id")
                    m_int_id = a_int_id
                End If
                If dr.Item("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = dr.Item("uid")
                End If
                If dr.Item("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = dr.Item("eid")
                End If
                If dr.Item("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = dr.Item("active")
                    m_bol_active = a_bol_active
                End If
                If dr.Item("evento_catalogo").GetType().ToString <> "System.DBNull" Then
                    a_str_evento_catalogo = dr.Item("evento_catalogo")
                    m_str_evento_catalogo = a_str_evento_catalogo
                End If
                If dr.Item("equipoAuxiliar").GetType().ToString <> "System.DBNull" Then
                    a_bol_equipoAuxiliar = dr.Item("equipoAuxiliar")
                    m_bol_equipoAuxiliar = a_bol_equipoAuxiliar
                End If
                If dr.Item("cantidad").GetType().ToString <> "System.DBNull" Then
                    a_dbl_cantidad = dr.Item("cantidad")
                    m_dbl_cantidad = a_dbl_cantidad
                End If
                If dr.Item("valorUnitario").GetType().ToString <> "System.DBNull" Then
                    a_dbl_valorUnitario = dr.Item("valorUnitario")
                    m_dbl_valorUnitario = a_dbl_valorUnitario
                End If
                If dr.Item("total").GetType().ToString <> "System.DBNull" Then
                    a_dbl_total = dr.Item("total")
                    m_dbl_total = a_dbl_total
                End If
                If dr.Item("id_evento").GetType().ToString <> "System.DBNull" Then
                    a_int_id_evento = dr.Item("id_evento")
                    m_int_id_evento = a_int_id_evento
                End If
                If dr.Item("id_catalogo").GetType().ToString <> "System.DBNull" Then
                    a_int_id_catalogo = dr.Item("id_catalogo")
                    m_int_id_catalogo = a_int_id_catalogo
                End If
                If dr.Item("observaciones").GetType().ToString <> "System.DBNull" Then
                    a_str_observaciones = dr.Item("observaciones")
                    m_str_observaciones = a_str_observaciones
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, and the error message is prefixed with the
            ' class name; Finally checks IsClosed so a second close is avoided.
            If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Returns "" on success or the exception message on failure; the affected row count is
    ''' captured but not checked, so an id matching no row still returns "".
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim cmd As DbCommand
        Dim li_cant_row As Integer
        Dim ls_error As String = ""

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("upd_dis_evento_catalogo")
        cmd.CommandType = CommandType.StoredProcedure
        ' The id and the modifying user are always sent; the other columns are sent only when they
        ' have changed.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        ' Example: with cantidad loaded as 5 and set to 7, @p_cantidad is sent with 7; left at 5,
        ' the parameter is omitted.
        If Not a_bol_active = m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If Not a_str_evento_catalogo = m_str_evento_catalogo Then
            m_db.AddInParameter(cmd, "@p_evento_catalogo", DbType.String, a_str_evento_catalogo)
        End If
        If Not a_bol_equipoAuxiliar = m_bol_equipoAuxiliar Then
            m_db.AddInParameter(cmd, "@p_equipoAuxiliar", DbType.Boolean, a_bol_equipoAuxiliar)
        End If
        If Not a_dbl_cantidad = m_dbl_cantidad Then
            m_db.AddInParameter(cmd, "@p_cantidad", DbType.Double, a_dbl_cantidad)
        End If
        If Not a_dbl_valorUnitario = m_dbl_valorUnitario Then
            m_db.AddInParameter(cmd, "@p_valorUnitario", DbType.Double, a_dbl_valorUnitario)
        End If
        If Not a_dbl_total = m_dbl_total Then
            m_db.AddInParameter(cmd, "@p_total", DbType.Double, a_dbl_total)
        End If
        If Not a_int_id_evento = m_int_id_evento Then
            m_db.AddInParameter(cmd, "@p_id_evento", DbType.Int32, a_int_id_evento)
        End If
        If Not a_int_id_catalogo = m_int_id_catalogo Then
            m_db.AddInParameter(cmd, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        End If
        If Not a_str_observaciones = m_str_observaciones Then
            m_db.AddInParameter(cmd, "@p_observaciones", DbType.String, a_str_observaciones)
        End If

        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs on that transaction's connection, which lets the
            ' reconcile methods group several writes.
            If p_trn IsNot Nothing Then
                li_cant_row = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_cant_row = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ls_error = ex.Message
        End Try

        Return ls_error
    End Function

    ''' <summary>
    ''' Stores uid and eid, sends every a_ value except active and id, and reads the new id into
    ''' a_int_id. Returns "" on success, a fixed message when the procedure returns no row, or the
    ''' exception text. The m_ snapshot other than uid and eid is left as it was.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim dr As System.Data.SqlClient.SqlDataReader = Nothing
        Dim cmd As DbCommand
        Dim ls_output As String = ""
        cmd = m_db.GetSqlStringCommand("ins_dis_evento_catalogo")
        ' These are assigned before the Try, so they persist even when the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd, "@p_evento_catalogo", DbType.String, a_str_evento_catalogo)
        m_db.AddInParameter(cmd, "@p_equipoAuxiliar", DbType.Boolean, a_bol_equipoAuxiliar)
        m_db.AddInParameter(cmd, "@p_cantidad", DbType.Double, a_dbl_cantidad)
        m_db.AddInParameter(cmd, "@p_valorUnitario", DbType.Double, a_dbl_valorUnitario)
        m_db.AddInParameter(cmd, "@p_total", DbType.Double, a_dbl_total)
        m_db.AddInParameter(cmd, "@p_id_evento", DbType.Int32, a_int_id_evento)
        m_db.AddInParameter(cmd, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        m_db.AddInParameter(cmd, "@p_observaciones", DbType.String, a_str_observaciones)
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dr = m_db.ExecuteReader(cmd, p_trn)
            Else
                dr = m_db.ExecuteReader(cmd)
            End If
            If dr.Read Then
                ' The procedure must return the new key in a column named id in its first row.
                a_int_id = dr.Item("id")
            Else
                ls_output = "No se insertó el registro"
            End If
        Catch ex As Exception
            ls_output = ex.Message
        Finally
            If Not dr Is Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try
        Return ls_output
    End Function

    ''' <summary>
    ''' Writes a_bol_active as the active flag of the row a_int_id; returns "" or the error prefixed
    ''' with the class and method name, which callers concatenate.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim cmd As DbCommand
        Dim li_cant_row As Integer
        Dim ls_error As String = ""

        cmd = m_db.GetSqlStringCommand("act_dis_evento_catalogo")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                li_cant_row = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_cant_row = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ls_error = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try

        Return ls_error
    End Function

    ''' <summary>
    ''' Shared form of the activate call, with id and flag passed as strings; CInt runs before the
    ''' Try, so a non-numeric id throws instead of being returned as a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim cmd As DbCommand
        Dim li_cant_row As Integer
        Dim ls_error As String = ""
        Dim db As Database
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        cmd = db.GetSqlStringCommand("act_dis_evento_catalogo")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the string "0" maps to False; "1", "" or any other text maps to True.
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                li_cant_row = db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_cant_row = db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ls_error = " - f_strActivarXID : " + ex.Message
        End Try

        Return ls_error
    End Function

    Public Shared Function f_dttdis_evento_catalogos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        Dim db As Database
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_dis_evento_catalogos")
        Else
            cmd = db.GetSqlStringCommand("sel_dis_evento_catalogos_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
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
            ds = db.ExecuteDataSet(cmd)
            ' The first result table is renamed so callers and bindings see a fixed table name.
            ds.Tables(0).TableName = "dis_evento_catalogo"
            Return (ds.Tables(0))
        Catch ex As Exception
            Throw New Exception("f_dttdis_evento_catalogos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid-based choice of procedure as the filtered query, but with no filter, order or field
    ''' arguments.
    ''' </summary>
    Public Shared Function f_dttListadis_evento_catalogos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        Dim db As Database
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_dis_evento_catalogos")
        Else
            cmd = db.GetSqlStringCommand("lis_dis_evento_catalogos_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        Try
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "dis_evento_catalogo"
            Return (ds.Tables(0))
        Catch ex As Exception
            Throw New Exception(" - f_dttListadis_evento_catalogos : " + ex.Message)
        End Try
    End Function
        ''' <summary>
        ''' Fills the two _aux display strings from the row with id a_int_id; they are set only when
        ''' the result has exactly one table with exactly one row, otherwise they keep their
        ''' previous values.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("reg_dis_evento_catalogo_aux")

        cmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(cmd)
            If ds.Tables.Count = 1 Then
                If ds.Tables(0).Rows.Count = 1 Then
                        a_str_evento_aux = ds.Tables(0).Rows(0).Item("evento")
                        a_str_catalogo_aux = ds.Tables(0).Rows(0).Item("catalogo")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the given uid with event and catalog names and codes to ins_dis_evento_catalogo_aux.
    ''' The method returns v_count as text on success or the exception message on failure, so
    ''' callers must tell them apart by content.
    ''' </summary>
    Public Function f_strActualizar_dis_evento_catalogo_aux(ByVal p_str_uid As String, ByVal p_str_evento_catalogo_evento_evento As String,
        ByVal p_str_evento_catalogo_evento_evento_codigo As String, ByVal p_str_evento_catalogo_catalogo_catalogo As String,
        ByVal p_str_evento_catalogo_catalogo_catalogo_codigo As String) As String

        Dim ds As New DataSet
        Dim cmd As DbCommand

        Dim ls_str_count As String = ""

        cmd = m_db.GetSqlStringCommand("ins_dis_evento_catalogo_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_evento_catalogo_evento_evento", DbType.String, p_str_evento_catalogo_evento_evento)
        m_db.AddInParameter(cmd, "@p_evento_catalogo_evento_evento_codigo", DbType.String, p_str_evento_catalogo_evento_evento_codigo)
        m_db.AddInParameter(cmd, "@p_evento_catalogo_catalogo_catalogo", DbType.String, p_str_evento_catalogo_catalogo_catalogo)
        m_db.AddInParameter(cmd, "@p_evento_catalogo_catalogo_catalogo_codigo", DbType.String, p_str_evento_catalogo_catalogo_catalogo_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ' Reads v_count from the last result set; if that set has no rows, the resulting
            ' exception is caught and its message is returned.
            ls_str_count = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            ls_str_count = ex.Message
        End Try

        Return ls_str_count
    End Function

    ''' <summary>
    ''' Identical to f_strActualizar_dis_evento_catalogo_aux: the same procedure, parameters and
    ''' return handling.
    ''' </summary>
    Public Function f_strInsertar_dis_evento_catalogo_aux(ByVal p_str_uid As String, ByVal p_str_evento_catalogo_evento_evento As String,
                                                          ByVal p_str_evento_catalogo_evento_evento_codigo As String, ByVal p_str_evento_catalogo_catalogo_catalogo As String,
                                                          ByVal p_str_evento_catalogo_catalogo_catalogo_codigo As String) As String

        Dim ds As New DataSet
        Dim cmd As DbCommand

        Dim ls_str_count As String = ""

        cmd = m_db.GetSqlStringCommand("ins_dis_evento_catalogo_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_evento_catalogo_evento_evento", DbType.String, p_str_evento_catalogo_evento_evento)
        m_db.AddInParameter(cmd, "@p_evento_catalogo_evento_evento_codigo", DbType.String, p_str_evento_catalogo_evento_evento_codigo)
        m_db.AddInParameter(cmd, "@p_evento_catalogo_catalogo_catalogo", DbType.String, p_str_evento_catalogo_catalogo_catalogo)
        m_db.AddInParameter(cmd, "@p_evento_catalogo_catalogo_catalogo_codigo", DbType.String, p_str_evento_catalogo_catalogo_catalogo_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ls_str_count = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            ls_str_count = ex.Message
        End Try

        Return ls_str_count
    End Function
        ''' <summary>
        ''' Makes the active catalog links of one event match the given array. The method opens its
        ''' own connection and transaction, deactivates every existing link, reactivates the rows
        ''' whose catalog is requested and inserts links for the rest. Example: existing catalogs
        ''' {3,5} and requested {5,8}: 3 and 5 are deactivated, 5 is reactivated, 8 is inserted, and
        ''' 3 stays inactive.
        ''' </summary>
        Public Function f_str_actualizarXevento(ByVal catalogo As Integer(), ByVal p_int_idevento As Integer,
                                           ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim ls_output As String = ""
            Dim dbConn As System.Data.Common.DbConnection
            Dim trans As System.Data.Common.DbTransaction
            dbConn = m_db.CreateConnection
            Using dbConn
                dbConn.Open()
                trans = dbConn.BeginTransaction
                Try
                    Dim resul As DataTable

                    ' The lookup runs on its own connection outside the transaction, so it sees
                    ' only committed rows.
                    resul = dis_evento_catalogo.f_dttdis_evento_catalogos("[id_evento]=" & p_int_idevento, "", "id,[id_catalogo],active", p_str_eid)
                    ' A False flag makes each f_strActivar call below deactivate the row a_int_id.
                    a_bol_active = False
                    For Each row As DataRow In resul.Rows
                        a_int_id = row("id")
                        ls_output += f_strActivar(trans)
                    Next

                    For Each cat As Integer In catalogo
                        a_bol_active = False
                        For Each row As DataRow In resul.Rows
                            ' a_bol_active doubles as a found flag: it becomes True only when a
                            ' matching row was reactivated, and it decides below whether to
                            ' insert.
                            If cat = row("id_catalogo") Then
                                a_bol_active = True
                                a_int_id = row("id")
                                ls_output += f_strActivar(trans)
                                Exit For
                            End If
                        Next
                        'Si el catalogo está en la tabla de evento_catalogo, entonces no registrarlo
                        If Not a_bol_active Then
                            a_int_id_evento = p_int_idevento
                            a_int_id_catalogo = cat
                            ' Other a_ values such as cantidad and observaciones go into each
                            ' insert as the instance holds them, and each insert overwrites
                            ' a_int_id with the new key.
                            ls_output += f_strInsertar(p_str_uid, p_str_eid, trans)
                        End If
                    Next

                    ' Each sub-call returns "" on success, so any accumulated text means at least
                    ' one failure and the whole set is rolled back.
                    If ls_output = "" Then
                        trans.Commit()
                    Else
                        trans.Rollback()
                    End If
                Catch ex As Exception
                    Try
                        ' A failure during rollback is appended to the output instead of escaping,
                        ' so the caller always gets a string.
                        trans.Rollback()
                        ls_output += ex.Message
                    Catch ex2 As Exception
                        ls_output += "Rollback Exception Type: " & ex2.GetType.ToString()
                        ls_output += " - Message: " & ex2.Message
                    End Try
                Finally

                    ' Closing in Finally releases the connection on every path; the Using block
                    ' disposes it as well.
                    dbConn.Close()
                End Try
            End Using
            Return ls_output
        End Function
        ''' <summary>
        ''' Mirror of f_str_actualizarXevento with the roles swapped: it makes the active event
        ''' links of one catalog entry match the given event ids within one transaction, using the
        ''' same deactivate, reactivate and insert steps.
        ''' </summary>
        Public Function f_str_actualizarXcatalogo(ByVal evento As Integer(), ByVal p_int_idcatalogo As Integer,
                                           ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim ls_output As String = ""
            Dim dbConn As System.Data.Common.DbConnection
            Dim trans As System.Data.Common.DbTransaction
            dbConn = m_db.CreateConnection
            Using dbConn
                dbConn.Open()
                trans = dbConn.BeginTransaction
                Try
                    Dim resul As DataTable

                    ' The filter keys on the catalog id, and id_evento is requested so the loop
                    ' below can match against the event array.
                    resul = dis_evento_catalogo.f_dttdis_evento_catalogos("[id_catalogo]=" & p_int_idcatalogo, "", "id,[id_evento],active", p_str_eid)

                    a_bol_active = False
                    For Each row As DataRow In resul.Rows
                        a_int_id = row("id")
                        ls_output += f_strActivar(trans)
                    Next
                    For Each ev As Integer In evento
                        a_bol_active = False
                        For Each row As DataRow In resul.Rows
                            ' As in the event version, a_bol_active marks that a match was found,
                            ' which prevents an insert for this event.
                            If ev = row("id_evento") Then
                                a_bol_active = True
                                a_int_id = row("id")
                                ls_output += f_strActivar(trans)
                                Exit For
                            End If
                        Next
                        If Not a_bol_active Then
                            a_int_id_catalogo = p_int_idcatalogo
                            a_int_id_evento = ev
                            ls_output += f_strInsertar(p_str_uid, p_str_eid, trans)
                        End If
                    Next
                    ' Commits only when every activate and insert call returned an empty string;
                    ' otherwise all changes are rolled back.
                    If ls_output = "" Then
                        trans.Commit()
                    Else
                        trans.Rollback()
                    End If
                Catch ex As Exception
                    Try
                        trans.Rollback()
                        ls_output += ex.Message
                    Catch ex2 As Exception
                        ls_output += "Rollback Exception Type: " & ex2.GetType.ToString()
                        ls_output += " - Message: " & ex2.Message
                    End Try
                Finally

                    dbConn.Close()
                End Try
            End Using
            Return ls_output
        End Function

    End Class
End Namespace
