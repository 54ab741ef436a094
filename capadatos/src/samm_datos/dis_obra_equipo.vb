' Maps one row of a link table between an obra and an equipo to an object, and reads and writes it
' through stored procedures via the Enterprise Library Database. Public a_ fields hold the
' editable values and private m_ fields keep the values as loaded, so f_strActualizar sends only
' the columns that changed. Instance methods use the m_db created by a constructor, while shared
' methods create their own. Write methods report failure as returned text instead of throwing,
' which lets f_str_actualizarXobra and f_str_actualizarXequipo chain activations and inserts on
' one transaction and choose commit or rollback from the accumulated text.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
''' <summary>
''' Serializable so instances can be stored or sent, but m_db is excluded from serialization, so a
''' deserialized instance has no database object until f_strInsertar re-creates it.
''' </summary>
<Serializable()> Public Class dis_obra_equipo

    ''' <summary>
    ''' Caller-editable values, written back by the insert, update and activate methods.
    ''' </summary>
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' The literal 1 converts to True, so new instances start active.
    ''' </summary>
    Public a_bol_active As Boolean = 1
    Public a_str_obra_equipo As String = ""
    Public a_int_id_obra As Integer = 0
    Public a_str_obra_aux As String = ""
    Public a_int_id_equipo As Integer = 0
    Public a_str_equipo_aux As String = ""
    Public a_dbl_promedioEsperado As Double = 0
    ''' <summary>
    ''' Snapshot of the values read by the loading constructor; f_strActualizar compares each a_
    ''' field against its m_ twin and only sends differences.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = 1
    Private m_str_obra_equipo As String = ""
    Private m_int_id_obra As Integer = 0
    Private m_str_obra_aux As String = ""
    Private m_int_id_equipo As Integer = 0
    Private m_str_equipo_aux As String = ""
    Private m_dbl_promedioEsperado As Double = 0
    ''' <summary>
    ''' uid and eid have no public copy; they are set only when loading a row or by f_strInsertar,
    ''' which also passes them to the procedure.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    <NonSerialized()>
    Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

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
    ''' Use for a record that does not exist yet: fill the a_ fields, then call f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with the given id into both the a_ fields and the m_ snapshot, so a following
    ''' f_strActualizar starts with nothing changed.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim sqlrDatos As SqlDataReader = Nothing
        Dim dbcComando As DbCommand

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' The text is a procedure name; setting CommandType to StoredProcedure makes it run as
        ' one.
        dbcComando = m_db.GetSqlStringCommand("reg_dis_obra_equipo")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)

        Try
            sqlrDatos = m_db.ExecuteReader(dbcComando)
            ' Only the first row is read. If none comes back, every field keeps its default,
            ' including a_int_id = 0.
            If sqlrDatos.Read() Then
                ' A column is copied only when its value is not DBNull, so a null column leaves
                ' the default in both the a_ and m_ copies and they still match.
                If sqlrDatos("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = sqlrDatos("id")
                    m_int_id = a_int_id
                End If
                If sqlrDatos("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = sqlrDatos("uid")
                End If
                If sqlrDatos("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = sqlrDatos("eid")
                End If
                If sqlrDatos("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = sqlrDatos("active")
                    m_bol_active = a_bol_active
                End If
                If sqlrDatos("obra_equipo").GetType().ToString() <> "System.DBNull" Then
                    a_str_obra_equipo = sqlrDatos("obra_equipo")
                    m_str_obra_equipo = a_str_obra_equipo
                End If
                If sqlrDatos("id_obra").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_obra = sqlrDatos("id_obra")
                    m_int_id_obra = a_int_id_obra
                End If
                If sqlrDatos("id_equipo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_equipo = sqlrDatos("id_equipo")
                    m_int_id_equipo = a_int_id_equipo
                End If
                If sqlrDatos("promedioEsperado").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_promedioEsperado = sqlrDatos("promedioEsperado")
                    m_dbl_promedioEsperado = a_dbl_promedioEsperado
                End If
            End If
        Catch ex As Exception
            ' Closes the reader before rethrowing; the Finally block runs as well, and its
            ' IsClosed check keeps the reader from being closed twice.
            If Not sqlrDatos Is Nothing Then
                If Not sqlrDatos.IsClosed Then sqlrDatos.Close()
            End If
            ' The new exception carries only the message text, prefixed with the type name, with
            ' no inner exception.
            Throw New Exception(Me.GetType.Name + "- New   : " & ex.Message())
        Finally
            If Not sqlrDatos Is Nothing Then
                If Not sqlrDatos.IsClosed Then sqlrDatos.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Updates the row identified by a_int_id. The id and the user are always sent; every other
    ''' column is sent only when it differs from the loaded snapshot.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim intResultado As Integer
        Dim strResultado As String = ""
        Dim dbcComando As DbCommand

        dbcComando = m_db.GetSqlStringCommand("upd_dis_obra_equipo")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        ' Example: loaded with id_obra 4, then a_int_id_obra set to 9; only @p_id_obra is added
        ' besides @p_id and the user. Unchanged columns are left out of the call.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_obra_equipo <> m_str_obra_equipo Then m_db.AddInParameter(dbcComando, "@p_obra_equipo", DbType.String, a_str_obra_equipo)
        If a_int_id_obra <> m_int_id_obra Then m_db.AddInParameter(dbcComando, "@p_id_obra", DbType.Int32, a_int_id_obra)
        If a_int_id_equipo <> m_int_id_equipo Then m_db.AddInParameter(dbcComando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        If a_dbl_promedioEsperado <> m_dbl_promedioEsperado Then m_db.AddInParameter(dbcComando, "@p_promedioEsperado", DbType.Double, a_dbl_promedioEsperado)

        m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins it; otherwise it runs on its own connection.
            If Not p_trn Is Nothing Then
                intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strResultado = ex.Message
        End Try
        ' An empty string means no exception; the affected-row count in intResultado is not
        ' inspected.
        Return strResultado

    End Function

    ''' <summary>
    ''' Inserts a new row from the a_ fields and stores the uid and eid it is given. The active flag
    ''' is not sent. On success the new id is left in a_int_id.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim sqlrDatos As SqlDataReader = Nothing
        Dim dbcComando As DbCommand
        Dim strResultado As String = ""

        ' m_db can be Nothing after deserialization, so it is created here when missing.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        dbcComando = m_db.GetSqlStringCommand("ins_dis_obra_equipo")
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo", DbType.String, a_str_obra_equipo)
        m_db.AddInParameter(dbcComando, "@p_id_obra", DbType.Int32, a_int_id_obra)
        m_db.AddInParameter(dbcComando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        m_db.AddInParameter(dbcComando, "@p_promedioEsperado", DbType.Double, a_dbl_promedioEsperado)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                sqlrDatos = m_db.ExecuteReader(dbcComando, p_trn)
            Else
                sqlrDatos = m_db.ExecuteReader(dbcComando)
            End If
            ' The procedure must return the new id as the first row. Storing it in a_int_id lets
            ' later f_strActivar or f_strActualizar calls target the new row; the m_ snapshot is
            ' not changed.
            If sqlrDatos.Read() Then
                a_int_id = sqlrDatos("id")
            Else
                ' No exception but also no row counts as a failure, reported as text so
                ' transactional callers roll back.
                strResultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            strResultado = ex.Message
        Finally
            If Not sqlrDatos Is Nothing Then
                If Not sqlrDatos.IsClosed Then
                    sqlrDatos.Close()
                End If
            End If
        End Try
        Return strResultado

    End Function

    ''' <summary>
    ''' Writes a_bol_active for the row a_int_id unconditionally, without comparing to the snapshot.
    ''' Callers set both fields before each call, as the actualizarX methods do.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim intResultado As Integer
        Dim strResultado As String = ""
        Dim dbcComando As DbCommand

        dbcComando = m_db.GetSqlStringCommand("act_dis_obra_equipo")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strResultado = Me.GetType.Name + " - f_strActivar : " & ex.Message
        End Try

        Return strResultado

    End Function

    ''' <summary>
    ''' Shared version of f_strActivar for callers holding only text values; it builds its own
    ''' database object.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        Dim intResultado As Integer
        Dim strResultado As String = ""
        Dim dbcComando As DbCommand

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        dbcComando = m_db.GetSqlStringCommand("act_dis_obra_equipo")
        dbcComando.CommandType = CommandType.StoredProcedure

        ' CInt runs outside the Try, so a non-numeric id raises an exception instead of returning
        ' text. Any active text other than "0", including "", means True.
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            ' p_trn must be passed but may be Nothing, in which case the command runs without a
            ' transaction.
            If Not p_trn Is Nothing Then
                intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strResultado = " - f_strActivarXID : " & ex.Message
        End Try

        Return strResultado
    End Function

    ''' <summary>
    ''' Returns the selected rows as a table named dis_obra_equipo. Filter, order and column list go
    ''' to the procedure as text.
    ''' </summary>
    Public Shared Function f_dttdis_obra_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dtsDatos As New DataSet
        Dim dtbResultado As DataTable
        Dim dbcComando As DbCommand
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' An empty eid selects the unscoped procedure; any other value selects the _m variant and
        ' sends the eid.
        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("sel_dis_obra_equipos")
        Else
            dbcComando = m_db.GetSqlStringCommand("sel_dis_obra_equipos_m")
            m_db.AddInParameter(dbcComando, "@p_eid", System.Data.DbType.String, p_str_eid)
        End If

        dbcComando.CommandType = CommandType.StoredProcedure

        ' Empty strings are not sent at all, rather than sent as empty parameters.
        If p_str_filtro <> "" Then m_db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)

        Try
            dtsDatos = m_db.ExecuteDataSet(dbcComando)
            ' Renaming the first table gives callers a fixed table name regardless of what the
            ' procedure returns.
            dtsDatos.Tables(0).TableName = "dis_obra_equipo"
            dtbResultado = dtsDatos.Tables(0)
            Return dtbResultado
        Catch ex As Exception
            Throw New Exception("f_dttdis_obra_equipos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same eid-based choice of procedure as f_dttdis_obra_equipos, but with no filter, order or
    ''' column parameters.
    ''' </summary>
    Public Shared Function f_dttListadis_obra_equipos(ByVal p_str_eid As String) As DataTable
        Dim dtsDatos As New DataSet
        Dim dtbResultado As DataTable
        Dim dbcComando As DbCommand
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("lis_dis_obra_equipos")
        Else
            dbcComando = m_db.GetSqlStringCommand("lis_dis_obra_equipos_m")
            m_db.AddInParameter(dbcComando, "@p_eid", System.Data.DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure

        Try
            dtsDatos = m_db.ExecuteDataSet(dbcComando)
            dtsDatos.Tables(0).TableName = "dis_obra_equipo"
            dtbResultado = dtsDatos.Tables(0)
            Return dtbResultado
        Catch ex As Exception
            Throw New Exception(" - f_dttListadis_obra_equipos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills a_str_obra_aux and a_str_equipo_aux for the row a_int_id. They are left unchanged
    ''' unless the result is exactly one table with exactly one row.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsDatos As New DataSet
        Dim dbcComando As DbCommand

        dbcComando = m_db.GetSqlStringCommand("reg_dis_obra_equipo_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcComando)
            If dtsDatos.Tables.Count = 1 AndAlso dtsDatos.Tables(0).Rows.Count = 1 Then
                a_str_obra_aux = dtsDatos.Tables(0).Rows(0).Item("obra")
                a_str_equipo_aux = dtsDatos.Tables(0).Rows(0).Item("equipo")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " & ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Calls the same procedure with the same parameters as f_strInsertar_dis_obra_equipo_aux and
    ''' returns the v_count value or an error message.
    ''' </summary>
    Public Function f_strActualizar_dis_obra_equipo_aux(ByVal p_str_uid As String, ByVal p_str_obra_equipo_obra_obra As String, ByVal p_str_obra_equipo_obra_obra_codigo As String, ByVal p_str_obra_equipo_equipo_equipo As String, ByVal p_str_obra_equipo_equipo_equipo_codigo As String, ByVal p_str_obra_equipo_equipo_equipo_serial As String) As String
        Dim strResultado As String = ""
        Dim dtsDatos As New DataSet
        Dim dbcComando As DbCommand

        dbcComando = m_db.GetSqlStringCommand("ins_dis_obra_equipo_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo_obra_obra", DbType.String, p_str_obra_equipo_obra_obra)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo_obra_obra_codigo", DbType.String, p_str_obra_equipo_obra_obra_codigo)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo_equipo_equipo", DbType.String, p_str_obra_equipo_equipo_equipo)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo_equipo_equipo_codigo", DbType.String, p_str_obra_equipo_equipo_equipo_codigo)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo_equipo_equipo_serial", DbType.String, p_str_obra_equipo_equipo_equipo_serial)
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcComando)
            ' Reads v_count from the first row of the last result table. When that table has no
            ' rows, the exception message is returned instead, so callers get either a count or
            ' error text.
            strResultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
            dtsDatos.Dispose()
        Catch ex As Exception
            strResultado = ex.Message
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Sends the uid and the descriptive texts to the aux procedure and returns the v_count value
    ''' as text, or the exception message.
    ''' </summary>
    Public Function f_strInsertar_dis_obra_equipo_aux(ByVal p_str_uid As String, ByVal p_str_obra_equipo_obra_obra As String, ByVal p_str_obra_equipo_obra_obra_codigo As String, ByVal p_str_obra_equipo_equipo_equipo As String, ByVal p_str_obra_equipo_equipo_equipo_codigo As String, ByVal p_str_obra_equipo_equipo_equipo_serial As String) As String
        Dim strResultado As String = ""
        Dim dtsDatos As New DataSet
        Dim dbcComando As DbCommand

        dbcComando = m_db.GetSqlStringCommand("ins_dis_obra_equipo_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo_obra_obra", DbType.String, p_str_obra_equipo_obra_obra)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo_obra_obra_codigo", DbType.String, p_str_obra_equipo_obra_obra_codigo)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo_equipo_equipo", DbType.String, p_str_obra_equipo_equipo_equipo)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo_equipo_equipo_codigo", DbType.String, p_str_obra_equipo_equipo_equipo_codigo)
        m_db.AddInParameter(dbcComando, "@p_obra_equipo_equipo_equipo_serial", DbType.String, p_str_obra_equipo_equipo_equipo_serial)
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcComando)
            strResultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
            dtsDatos.Dispose()
        Catch ex As Exception
            strResultado = ex.Message
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Makes the given equipment ids the active set for one obra inside a single transaction.
    ''' Existing links are deactivated and then reactivated or inserted per requested id, and the
    ''' result is committed only if every step returned empty text.
    ''' </summary>
    Public Function f_str_actualizarXobra(equipo() As Integer, p_int_idobra As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim dtbDatos As DataTable
        Dim dtrRow As DataRow
        Dim p_str_resultado As String = ""

        ' Opens a dedicated connection and transaction; every write below is passed trn so all of
        ' them commit or roll back together.
        Using cnx As System.Data.Common.DbConnection = m_db.CreateConnection()
            cnx.Open()
            Dim trn As System.Data.Common.DbTransaction = cnx.BeginTransaction()
            Try
                ' The read goes through the shared method, which uses its own database object and
                ' no transaction, so it sees only committed rows. The filter is built by
                ' concatenating the integer id.
                dtbDatos = f_dttdis_obra_equipos("[id_obra]=" & p_int_idobra, "", "id,[id_equipo],active", p_str_eid)
                ' First pass: every existing link for the obra, active or not, is set inactive.
                Me.a_bol_active = False
                For Each dtrRow In dtbDatos.Rows
                    Me.a_int_id = dtrRow("id")
                    p_str_resultado &= Me.f_strActivar(trn)
                Next
                ' Example: obra 7 has rows id 10 (equipo 3) and id 11 (equipo 5); equipo = {5, 8}.
                ' Row 11 is reactivated, 8 gets a new row, and row 10 stays inactive.
                For Each conductor_id In equipo
                    Me.a_bol_active = False
                    For Each dtrRow In dtbDatos.Rows
                        ' a_bol_active doubles as the found flag, and setting it True before
                        ' f_strActivar is also what makes that call reactivate the row.
                        If conductor_id = dtrRow("id_equipo") Then
                            Me.a_bol_active = True
                            Me.a_int_id = dtrRow("id")
                            p_str_resultado &= Me.f_strActivar(trn)
                            ' Leaves the inner loop after the first match, so when several rows
                            ' share an equipo only the first is reactivated.
                            GoTo Salir
                        End If
                    Next
' No match means no row exists for this pair, so one is inserted. f_strInsertar overwrites
' a_int_id with the new id, and the next iteration replaces it again.
Salir:              If Not Me.a_bol_active Then
                        Me.a_int_id_obra = p_int_idobra
                        Me.a_int_id_equipo = conductor_id
                        p_str_resultado &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' f_strActivar and f_strInsertar report failures as text rather than throwing, so
                ' the commit runs only when no text came back. Otherwise, or on an exception, the
                ' transaction is rolled back.
                If p_str_resultado = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' Rollback is wrapped separately so a failing rollback adds its own type and
                ' message to the returned text instead of escaping.
                Try
                    trn.Rollback()
                    p_str_resultado &= ex.Message
                Catch ex2 As Exception
                    p_str_resultado &= "Rollback Exception Type: " & ex2.GetType().ToString()
                    p_str_resultado &= " - Message: " & ex2.Message
                End Try
            Finally
                ' The Using block disposes the connection too; Close here just releases it as soon
                ' as the work ends.
                cnx.Close()
            End Try
        End Using
        Return p_str_resultado
    End Function

    ''' <summary>
    ''' Mirror of f_str_actualizarXobra with roles swapped: makes the given obra ids the active set
    ''' for one equipo in one transaction.
    ''' </summary>
    Public Function f_str_actualizarXequipo(obra() As Integer, p_int_idequipo As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim dtbDatos As DataTable
        Dim dtrRow As DataRow

        Dim p_str_resultado As String = ""
        Using cnx As System.Data.Common.DbConnection = m_db.CreateConnection()
            cnx.Open()
            Dim trn As System.Data.Common.DbTransaction = cnx.BeginTransaction()
            Try
                ' Loads every link for the equipo through the shared list method, which reads
                ' outside the transaction.
                dtbDatos = f_dttdis_obra_equipos("[id_equipo]=" & p_int_idequipo, "", "id,[id_obra],active", p_str_eid)
                Me.a_bol_active = False
                For Each dtrRow In dtbDatos.Rows
                    Me.a_int_id = dtrRow("id")
                    p_str_resultado &= Me.f_strActivar(trn)
                Next
                For Each conductor_id In obra
                    Me.a_bol_active = False
                    For Each dtrRow In dtbDatos.Rows
                        If conductor_id = dtrRow("id_obra") Then
                            Me.a_bol_active = True
                            Me.a_int_id = dtrRow("id")
                            p_str_resultado &= Me.f_strActivar(trn)
                            GoTo Salir
                        End If
                    Next
' A requested obra with no existing row gets a new link for this equipo.
Salir:              If Not Me.a_bol_active Then
                        Me.a_int_id_equipo = p_int_idequipo
                        Me.a_int_id_obra = conductor_id
                        p_str_resultado &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Commit only when every activation and insert returned empty text, as in
                ' f_str_actualizarXobra.
                If p_str_resultado = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                Try
                    trn.Rollback()
                    p_str_resultado &= ex.Message
                Catch ex2 As Exception
                    p_str_resultado &= "Rollback Exception Type: " & ex2.GetType().ToString()
                    p_str_resultado &= " - Message: " & ex2.Message
                End Try
            Finally
                cnx.Close()
            End Try
        End Using
        Return p_str_resultado
    End Function

End Class
End Namespace
