' Stores and edits the rows that link an etapa to an actividad, calling stored procedures through
' the Enterprise Library Database abstraction. An instance is either empty or loaded by id; its
' public a_ fields hold the editable values, while the private m_ fields keep what was read at
' load so an update sends only the columns that changed. Insert, activate and update report
' failure as returned text, whereas loading, listing and auxiliary lookups throw wrapped
' exceptions. Shared methods build their own Database. The two batch methods reuse one instance
' inside a single transaction: they deactivate the existing links for one actividad or etapa, then
' reactivate or insert the requested ones.
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic

Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Marked serializable so instances can be stored or copied, but the Database handle is excluded
''' and is lost on deserialization.
''' </summary>
<Serializable()> _
Public Class pro_actividad_etapa
    ''' <summary>
    ''' Public a_ fields are the values callers read and edit; they are the source for every
    ''' parameter sent on insert, update and activate.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_actividad_etapa As String = ""
    Public a_int_id_etapa As Integer = 0
    ''' <summary>
    ''' The two _aux text fields are filled only by f_str_enlazarAuxiliares and are never written
    ''' back to the database.
    ''' </summary>
    Public a_str_etapa_aux As String = ""
    Public a_int_id_actividad As Integer = 0
    Public a_str_actividad_aux As String = ""

    ''' <summary>
    ''' Private m_ fields are snapshots taken by the loading constructor; f_strActualizar compares
    ''' the a_ fields against them to decide which columns to send. They are not refreshed after an
    ''' update or insert, so a later update compares against the originally loaded values again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_actividad_etapa As String = ""
    Private m_int_id_etapa As Integer = 0
    Private m_str_etapa_aux As String = ""
    Private m_int_id_actividad As Integer = 0
    Private m_str_actividad_aux As String = ""
    ''' <summary>
    ''' uid and eid come from the loaded row or from the arguments of f_strInsertar; eid also
    ''' selects the _m variants of the list procedures.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id given to the constructor is sent as the modifying user on every write, and on
    ''' insert also as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so a deserialized instance has no Database until f_strInsertar rebuilds it;
    ''' the other instance methods use m_db as it stands.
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
    ''' Creates an empty instance whose fields keep their defaults (id 0, active True, empty
    ''' strings), ready for f_strInsertar or for the batch methods.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row by id through reg_pro_actividad_etapa. If the procedure returns no row, every
    ''' field keeps its default, so a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim myReadsql As SqlDataReader = Nothing
        Dim sqlComm As DbCommand = m_db.GetSqlStringCommand("reg_pro_actividad_etapa")
        sqlComm.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(sqlComm, "@p_id", DbType.Int32, p_id)

        Try
            myReadsql = CType(m_db.ExecuteReader(sqlComm), SqlDataReader)

            ' Only the first row is read; any further rows are ignored.
            If myReadsql.Read() Then
                ' DBNull is detected by comparing the value's type name, and a null column leaves
                ' both the a_ field and its m_ snapshot at the default.
                If myReadsql("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CInt(myReadsql("id"))
                    m_int_id = a_int_id
                End If
                If myReadsql("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = CStr(myReadsql("uid"))
                End If
                If myReadsql("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = CStr(myReadsql("eid"))
                End If
                If myReadsql("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CBool(myReadsql("active"))
                    m_bol_active = a_bol_active
                End If
                If myReadsql("actividad_etapa").GetType().ToString() <> "System.DBNull" Then
                    a_str_actividad_etapa = CStr(myReadsql("actividad_etapa"))
                    m_str_actividad_etapa = a_str_actividad_etapa
                End If
                If myReadsql("id_etapa").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_etapa = CInt(myReadsql("id_etapa"))
                    m_int_id_etapa = a_int_id_etapa
                End If
                If myReadsql("id_actividad").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_actividad = CInt(myReadsql("id_actividad"))
                    m_int_id_actividad = a_int_id_actividad
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, and the message is prefixed with the class
            ' name so the failing constructor can be identified.
            If Not myReadsql Is Nothing Then
                If Not myReadsql.IsClosed Then myReadsql.Close()
            End If
            Throw New Exception(Me.[GetType]().Name + "- New   : " + ex.Message)
        Finally
            If Not myReadsql Is Nothing Then
                If Not myReadsql.IsClosed Then myReadsql.Close()
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lint_filas_afectadas As Integer
        Dim lstr_Error As String = ""

        Dim sqlComm As DbCommand = m_db.GetSqlStringCommand("upd_pro_actividad_etapa")
        sqlComm.CommandType = CommandType.StoredProcedure

        ' The id always comes from a_int_id, so changing that field redirects the update to
        ' another row.
        m_db.AddInParameter(sqlComm, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(sqlComm, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_actividad_etapa <> m_str_actividad_etapa Then
            m_db.AddInParameter(sqlComm, "@p_actividad_etapa", DbType.String, a_str_actividad_etapa)
        End If
        If a_int_id_etapa <> m_int_id_etapa Then
            m_db.AddInParameter(sqlComm, "@p_id_etapa", DbType.Int32, a_int_id_etapa)
        End If
        If a_int_id_actividad <> m_int_id_actividad Then
            m_db.AddInParameter(sqlComm, "@p_id_actividad", DbType.Int32, a_int_id_actividad)
        End If
        ' The modifying user is sent on every update even when no other column changed.
        m_db.AddInParameter(sqlComm, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command joins it; without one, Enterprise Library runs the
            ' command on a connection of its own.
            If Not p_trn Is Nothing Then
                lint_filas_afectadas = m_db.ExecuteNonQuery(sqlComm, p_trn)
            Else
                lint_filas_afectadas = m_db.ExecuteNonQuery(sqlComm)
            End If
        Catch ex As System.Exception
            lstr_Error = ex.Message
        End Try

        Return lstr_Error
    End Function

    ''' <summary>
    ''' Inserts through ins_pro_actividad_etapa and stores the uid and eid it is given. The
    ''' procedure must return the new id in its first row; that id replaces a_int_id. Returns an
    ''' empty string on success or the error text otherwise.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the Database when it is missing, which happens after deserialization because
        ' m_db is not serialized.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        Dim myReadsql As SqlDataReader = Nothing
        Dim sqlComm As DbCommand = m_db.GetSqlStringCommand("ins_pro_actividad_etapa")
        Dim lstr_Error As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        sqlComm.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(sqlComm, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(sqlComm, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(sqlComm, "@p_actividad_etapa", DbType.String, a_str_actividad_etapa)
        m_db.AddInParameter(sqlComm, "@p_id_etapa", DbType.Int32, a_int_id_etapa)
        m_db.AddInParameter(sqlComm, "@p_id_actividad", DbType.Int32, a_int_id_actividad)
        ' The same user id is passed as both the creating and the modifying user.
        m_db.AddInParameter(sqlComm, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(sqlComm, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                myReadsql = CType(m_db.ExecuteReader(sqlComm, p_trn), SqlDataReader)
            Else
                myReadsql = CType(m_db.ExecuteReader(sqlComm), SqlDataReader)
            End If

            ' No returned row is reported as an error text rather than an exception, so callers
            ' such as the batch methods see it in the returned string.
            If myReadsql.Read Then
                Me.a_int_id = CInt(myReadsql("id"))
            Else
                lstr_Error = "No se insertó el registro"
            End If

        Catch ex As System.Exception
            lstr_Error = ex.Message
        Finally
            If Not myReadsql Is Nothing Then _
               If Not myReadsql.IsClosed Then myReadsql.Close()
        End Try

        Return lstr_Error
    End Function
    ''' <summary>
    ''' Sets the active flag of the row given by a_int_id to whatever a_bol_active currently holds,
    ''' without comparing against the snapshot. The batch methods rely on this by switching
    ''' a_bol_active and a_int_id between calls.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lint_filas_afectadas As Integer
        Dim lstr_Error As String = ""

        Dim sqlComm As DbCommand = m_db.GetSqlStringCommand("act_pro_actividad_etapa")
        sqlComm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sqlComm, "@p_id", DbType.Int32, a_int_id)
        ' Always sends the flag, unlike f_strActualizar, so activating an already active row still
        ' runs the procedure.
        m_db.AddInParameter(sqlComm, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(sqlComm, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                lint_filas_afectadas = m_db.ExecuteNonQuery(sqlComm, p_trn)
            Else
                lint_filas_afectadas = m_db.ExecuteNonQuery(sqlComm)
            End If

        Catch ex As Exception
            lstr_Error = Me.[GetType]().Name + " - f_strActivar : " + ex.Message
        End Try

        Return lstr_Error
    End Function

    ''' <summary>
    ''' Shared version of f_strActivar that builds its own Database and takes the id and flag as
    ''' text.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim lint_filas_afectadas As Integer
        Dim lstr_Error As String = ""
        Dim db_aux As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim sqlComm_aux As DbCommand = db_aux.GetSqlStringCommand("act_pro_actividad_etapa")
        sqlComm_aux.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id throws to the caller instead of becoming
        ' returned error text.
        db_aux.AddInParameter(sqlComm_aux, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the text "0" gives False; any other value, including "1" or an empty string, gives
        ' True.
        db_aux.AddInParameter(sqlComm_aux, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db_aux.AddInParameter(sqlComm_aux, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                lint_filas_afectadas = db_aux.ExecuteNonQuery(sqlComm_aux, p_trn)
            Else
                lint_filas_afectadas = db_aux.ExecuteNonQuery(sqlComm_aux)
            End If

        Catch ex As Exception
            lstr_Error = " - f_strActivarXID : " + ex.Message
        End Try

        Return lstr_Error
    End Function

    ''' <summary>
    ''' Returns the first table produced by the list procedure, renamed pro_actividad_etapa. The
    ''' filter, order and column list are passed as SQL text fragments, for example
    ''' "[id_actividad]=7" as built by the batch methods.
    ''' </summary>
    Public Shared Function f_dttpro_actividad_etapas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dtsLista As New DataSet()
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim sqlComm As DbCommand
        ' An empty eid selects sel_pro_actividad_etapas; any other value selects the _m variant
        ' and passes the eid to it.
        If p_str_eid = "" Then
            sqlComm = db.GetSqlStringCommand("sel_pro_actividad_etapas")
        Else
            sqlComm = db.GetSqlStringCommand("sel_pro_actividad_etapas_m")
            db.AddInParameter(sqlComm, "@p_eid", DbType.String, p_str_eid)
        End If
        sqlComm.CommandType = CommandType.StoredProcedure

        ' Empty filter, order or column arguments are left out entirely, so the procedure's own
        ' defaults apply.
        If p_str_filtro <> "" Then
            db.AddInParameter(sqlComm, "@p_filtro", DbType.String, p_str_filtro)
        End If

        If p_str_orden <> "" Then
            db.AddInParameter(sqlComm, "@p_orden", DbType.String, p_str_orden)
        End If

        If p_str_campos <> "" Then
            db.AddInParameter(sqlComm, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            dtsLista = db.ExecuteDataSet(sqlComm)
            dtsLista.Tables(0).TableName = "pro_actividad_etapa"
            Return dtsLista.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttpro_actividad_etapas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid-based choice of procedure as f_dttpro_actividad_etapas, but with no filter, order
    ''' or column arguments.
    ''' </summary>
    Public Shared Function f_dttListapro_actividad_etapas(ByVal p_str_eid As String) As DataTable
        Dim dtsLista As New DataSet()
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim sqlComm As DbCommand
        If p_str_eid = "" Then
            sqlComm = db.GetSqlStringCommand("lis_pro_actividad_etapas")
        Else
            sqlComm = db.GetSqlStringCommand("lis_pro_actividad_etapas_m")
            db.AddInParameter(sqlComm, "@p_eid", DbType.String, p_str_eid)
        End If
        sqlComm.CommandType = CommandType.StoredProcedure

        Try
            dtsLista = db.ExecuteDataSet(sqlComm)
            dtsLista.Tables(0).TableName = "pro_actividad_etapa"
            Return dtsLista.Tables(0)

        Catch ex As Exception
            Throw New Exception(" - f_dttListapro_actividad_etapas : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Looks up the display names of the linked etapa and actividad for a_int_id and stores them in
    ''' the _aux fields.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim dtsLista As New DataSet()
        Dim sqlComm As DbCommand = m_db.GetSqlStringCommand("reg_pro_actividad_etapa_aux")
        sqlComm.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sqlComm, "@p_id", DbType.Int32, a_int_id)

        Try
            dtsLista = m_db.ExecuteDataSet(sqlComm)

            ' The names are copied only when exactly one table with exactly one row comes back;
            ' otherwise the _aux fields keep their previous values. A DBNull name makes CStr
            ' throw, which is rethrown with the method name.
            If dtsLista.Tables.Count = 1 AndAlso dtsLista.Tables(0).Rows.Count = 1 Then
                a_str_etapa_aux = CStr(dtsLista.Tables(0).Rows(0)("etapa"))
                a_str_actividad_aux = CStr(dtsLista.Tables(0).Rows(0)("actividad"))
            End If

        Catch ex As Exception
            Throw New Exception(Me.[GetType]().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Makes the active links of one actividad match the etapa ids given, inside one transaction.
    ''' Example: actividad 7 has rows id 10 (etapa 1) and id 11 (etapa 2), and etapa is {2, 3}. Rows
    ''' 10 and 11 are deactivated, row 11 is reactivated for etapa 2, and a new row is inserted for
    ''' etapa 3.
    ''' </summary>
    Public Function f_str_actualizarXactividad(ByVal etapa() As Integer, ByVal p_int_idactividad As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim trn As DbTransaction
        Dim cnx As DbConnection
        Dim lstr_Error As String = ""
        cnx = m_db.CreateConnection()
        Using cnx
            Dim dttetapas As DataTable
            cnx.Open()
            trn = cnx.BeginTransaction
            Try

                ' Reads the current links with the shared list method, which builds its own
                ' Database rather than using cnx or trn.
                dttetapas = f_dttpro_actividad_etapas("[id_actividad]=" & p_int_idactividad, "", "id,[id_etapa],active", p_str_eid)
                ' Every existing link is first set inactive, so a link whose etapa is not in the
                ' array ends up inactive.
                a_bol_active = False
                For Each drw_etapa As DataRow In dttetapas.Rows
                    a_int_id = CInt(drw_etapa("id"))
                    lstr_Error &= f_strActivar(trn)
                Next
                ' a_bol_active doubles as the found flag: it becomes True only when an existing
                ' row matches, which also makes f_strActivar reactivate that row.
                For Each int_id As Integer In etapa
                    a_bol_active = False
                    For Each drw_etapa As DataRow In dttetapas.Rows
                        If int_id = drw_etapa("id_etapa") Then
                            a_bol_active = True
                            a_int_id = CInt(drw_etapa("id"))
                            lstr_Error &= f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' No existing row matched, so a new link is inserted with the current
                    ' a_str_actividad_etapa text; f_strInsertar also overwrites a_int_id with the
                    ' new id.
                    If Not a_bol_active Then
                        a_int_id_actividad = p_int_idactividad
                        a_int_id_etapa = int_id
                        lstr_Error &= f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' f_strActivar and f_strInsertar catch their own exceptions and return text, so
                ' their failures never reach the Catch below; Commit runs only when no text was
                ' collected. Callers must check the returned string.
                If lstr_Error = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If

            Catch ex As Exception
                ' An exception here rolls back and appends its message; if the rollback itself
                ' throws, that exception's type and message are appended as well.
                Try
                    trn.Rollback()
                    lstr_Error &= ex.Message
                Catch ex1 As Exception
                    lstr_Error &= "Rollback Exception Type: " & ex1.GetType().ToString()
                    lstr_Error &= " - Message: " & ex1.Message
                End Try
            Finally
                cnx.Close()
            End Try
        End Using
        Return lstr_Error
    End Function

    ''' <summary>
    ''' Mirror of f_str_actualizarXactividad with the roles swapped: it makes the active links of
    ''' one etapa match the actividad ids given, deactivating existing rows, then reactivating
    ''' matches and inserting the missing ones.
    ''' </summary>
    Public Function f_str_actualizarXetapa(ByVal actividad() As Integer, ByVal p_int_idetapa As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim trn As DbTransaction
        Dim cnx As DbConnection
        Dim lstr_Error As String = ""
        cnx = m_db.CreateConnection()
        Using cnx
            Dim dttactividades As DataTable
            cnx.Open()
            trn = cnx.BeginTransaction
            Try

                ' The column list asks for id_actividad here because matching is done by actividad
                ' instead of by etapa.
                dttactividades = f_dttpro_actividad_etapas("[id_etapa]=" & p_int_idetapa, "", "id,[id_actividad],active", p_str_eid)
                a_bol_active = False
                For Each drw_actividad As DataRow In dttactividades.Rows
                    a_int_id = CInt(drw_actividad("id"))
                    lstr_Error &= f_strActivar(trn)
                Next
                ' As in the other batch method, a_bol_active serves as the found flag that decides
                ' between reactivating an existing row and inserting a new one.
                For Each int_id As Integer In actividad
                    a_bol_active = False
                    For Each drw_actividad As DataRow In dttactividades.Rows
                        If int_id = drw_actividad("id_actividad") Then
                            a_bol_active = True
                            a_int_id = CInt(drw_actividad("id"))
                            lstr_Error &= f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If Not a_bol_active Then
                        a_int_id_etapa = p_int_idetapa
                        a_int_id_actividad = int_id
                        lstr_Error &= f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Any text returned by f_strActivar or f_strInsertar rolls back the whole batch,
                ' including the deactivations that succeeded.
                If lstr_Error = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If

            Catch ex As Exception
                Try
                    trn.Rollback()
                    lstr_Error &= ex.Message
                Catch ex1 As Exception
                    lstr_Error &= "Rollback Exception Type: " & ex1.GetType().ToString()
                    lstr_Error &= " - Message: " & ex1.Message
                End Try
            Finally
                cnx.Close()
            End Try
        End Using
        Return lstr_Error
    End Function

End Class
End Namespace
