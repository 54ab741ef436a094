' Maps one row of a link between a project document and a physical resource, with a quantity, and
' calls stored procedures to read, insert, update, activate and list those rows. Public a_ fields
' hold the values the caller edits, and private m_ fields keep the values last loaded by the id
' constructor, so f_strActualizar can send only what changed. Instance methods report failure as a
' returned message, where an empty string means success. The two bulk methods reuse one instance
' inside a transaction, calling f_strActivar and f_strInsertar in turn.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Namespace capadatos.samm_datos
<Serializable()> _
Public Class doc_documento_proyecto_recursoFisico
    ''' <summary>
    ''' Editable values. Callers set these before f_strInsertar, f_strActualizar or f_strActivar,
    ''' which read them directly.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_documento_proyecto_recursoFisico As String = ""
    Public a_int_id_recursoFisico As Integer = 0
    Public a_str_recursoFisico_aux As String = ""
    Public a_int_id_documento_proyecto As Integer = 0
    Public a_str_documento_proyecto_aux As String = ""
    Public a_int_cantidad As Integer = 0

    ''' <summary>
    ''' Values as loaded by the id constructor. Only that constructor sets them, so after an insert
    ''' or update they still hold the loaded values and the next update compares against those.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documento_proyecto_recursoFisico As String = ""
    Private m_int_id_recursoFisico As Integer = 0
    Private m_str_recursoFisico_aux As String = ""
    Private m_int_id_documento_proyecto As Integer = 0
    Private m_str_documento_proyecto_aux As String = ""
    Private m_int_cantidad As Integer = 0

    ''' <summary>
    ''' Set by the id constructor from the row, or by f_strInsertar from its arguments; otherwise
    ''' empty.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id sent as modifier on every write, and also as creator on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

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
    ''' Not serialized; the instance methods recreate it when missing.
    ''' </summary>
    <NonSerialized()>
    Dim m_db As Database

    ''' <summary>
    ''' Leaves every field at its default, for building a new row that f_strInsertar will send.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the row with the given id through the reg_ procedure and copies each non-null column
    ''' into both the a_ and m_ field, so the two match until the caller edits.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim dtr As SqlClient.SqlDataReader = Nothing
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_recursoFisico")
        cmd.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            dtr = m_db.ExecuteReader(cmd)
            ' If no row comes back, every field keeps its default, including a_int_id = 0, and no
            ' error is raised.
            If dtr.Read Then

                ' A null column is skipped, so its field keeps its default (0, "" or True).
                If dtr.Item("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CType(dtr.Item("id"), Integer)
                    m_int_id = a_int_id
                End If

                If dtr.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = CType(dtr.Item("uid"), String)
                End If
                If dtr.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = CType(dtr.Item("eid"), String)
                End If
                If dtr.Item("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CType(dtr.Item("active"), Boolean)
                    m_bol_active = a_bol_active
                End If
                If dtr.Item("documento.proyecto_recursoFisico").GetType().ToString() <> "System.DBNull" Then
                    a_str_documento_proyecto_recursoFisico = CType(dtr.Item("documento.proyecto_recursoFisico"), String)
                    m_str_documento_proyecto_recursoFisico = a_str_documento_proyecto_recursoFisico
                End If
                If dtr.Item("id_recursoFisico").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_recursoFisico = CType(dtr.Item("id_recursoFisico"), Integer)
                    m_int_id_recursoFisico = a_int_id_recursoFisico
                End If
                If dtr.Item("id_documento.proyecto").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento_proyecto = CType(dtr.Item("id_documento.proyecto"), Integer)
                    m_int_id_documento_proyecto = a_int_id_documento_proyecto
                End If
                If dtr.Item("cantidad").GetType().ToString() <> "System.DBNull" Then
                    a_int_cantidad = CType(dtr.Item("cantidad"), Integer)
                    m_int_cantidad = a_int_cantidad
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing; the Finally check on IsClosed keeps it from
            ' being closed a second time.
            If dtr IsNot Nothing Then If dtr.IsClosed = False Then dtr.Close()
            ' Read failures are thrown, not returned, wrapped with the runtime type name.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)

        Finally
            If dtr IsNot Nothing Then If dtr.IsClosed = False Then dtr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Updates row a_int_id. The transaction, when given, is passed to ExecuteNonQuery; otherwise
    ''' the library runs the command on its own connection.
    ''' </summary>
    Public Function f_strActualizar(Optional p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim resultado As String = ""
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("upd_doc_documento_proyecto_recursoFisico")
        cmd.CommandType = CommandType.StoredProcedure
        Dim i As Integer
        ' Id and modifying user are always sent. Each other parameter is added only when its a_
        ' value differs from the loaded m_ value: loaded cantidad 3, a_int_cantidad set to 5, so
        ' only @p_cantidad = 5 is added besides these two.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_documento_proyecto_recursoFisico <> m_str_documento_proyecto_recursoFisico Then m_db.AddInParameter(cmd, "@p_documento_proyecto_recursoFisico", DbType.String, a_str_documento_proyecto_recursoFisico)
        If a_int_id_recursoFisico <> m_int_id_recursoFisico Then m_db.AddInParameter(cmd, "@p_id_recursoFisico", DbType.Int32, a_int_id_recursoFisico)
        If a_int_id_documento_proyecto <> m_int_id_documento_proyecto Then m_db.AddInParameter(cmd, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        If a_int_cantidad <> m_int_cantidad Then m_db.AddInParameter(cmd, "@p_cantidad", DbType.Int32, a_int_cantidad)
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                i = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' The error text is returned rather than thrown, so callers must check for a non-empty
            ' result.
            resultado = ex.Message
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Inserts a new row from the a_ values and stores the given uid and eid on the instance. On
    ''' success the new id from the procedure's first result row is written to a_int_id.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dtr As SqlClient.SqlDataReader = Nothing
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_recursoFisico")
        Dim resultado As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(cmd, "@p_documento_proyecto_recursoFisico", DbType.String, a_str_documento_proyecto_recursoFisico)
        m_db.AddInParameter(cmd, "@p_id_recursoFisico", DbType.Int32, a_int_id_recursoFisico)
        m_db.AddInParameter(cmd, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        m_db.AddInParameter(cmd, "@p_cantidad", DbType.Int32, a_int_cantidad)
        ' The same user is sent as both creator and modifier.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dtr = m_db.ExecuteReader(cmd, p_trn)
            Else
                dtr = m_db.ExecuteReader(cmd)
            End If
            ' A call with no returned row yields the Spanish message instead of an id, and the
            ' empty-string success test then fails.
            If dtr.Read Then
                a_int_id = CType(dtr.Item("id"), Integer)
            Else
                resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            resultado = ex.Message
        Finally
            If dtr IsNot Nothing Then If dtr.IsClosed = False Then dtr.Close()
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Sends the current a_bol_active for row a_int_id, both to switch a row on and to switch it
    ''' off. Errors are returned prefixed with the type and method name.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim resultado As String = ""
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("act_doc_documento_proyecto_recursoFisico")
        cmd.CommandType = CommandType.StoredProcedure
        Dim i As Integer
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                i = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return resultado
    End Function
    ''' <summary>
    ''' Shared form of f_strActivar that takes id and state as strings. The id is converted before
    ''' the Try, so a non-numeric id raises an exception instead of returning a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        Dim m_db As Database
        Dim resultado As String = ""
        Dim cmd As Common.DbCommand
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        cmd = m_db.GetSqlStringCommand("act_doc_documento_proyecto_recursoFisico")
        cmd.CommandType = CommandType.StoredProcedure
        Dim i As Integer
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only "0" means inactive; any other text, including "", activates the row.
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                i = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            resultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return resultado
    End Function

    Public Shared Function f_dttdoc_documento_proyecto_recursoFisicos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim lst As New DataSet
        Dim m_db As Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmd As Common.DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_doc_documento_proyecto_recursoFisicos")
        Else
            cmd = m_db.GetSqlStringCommand("sel_doc_documento_proyecto_recursoFisicos_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        ' Filter, order and field list are each sent only when non-empty, so "" leaves that
        ' parameter to the procedure's own default.
        If p_str_filtro <> "" Then m_db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
        Try
            lst = m_db.ExecuteDataSet(cmd)
            lst.Tables(0).TableName = "doc_documento.proyecto_recursoFisico"
            Return lst.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_documento.proyecto_recursoFisicos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid choice as f_dttdoc_documento_proyecto_recursoFisicos, but calls the lis_ procedures
    ''' and takes no filter or ordering.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_proyecto_recursoFisicos(ByVal p_str_eid As String) As DataTable
        Dim lst As New DataSet
        Dim m_db As Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmd As Common.DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("lis_doc_documento_proyecto_recursoFisicos")
        Else
            cmd = m_db.GetSqlStringCommand("lis_doc_documento_proyecto_recursoFisicos_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        Try
            lst = m_db.ExecuteDataSet(cmd)
            lst.Tables(0).TableName = "doc_documento_proyecto_recursoFisico"
            Return lst.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_documento.proyecto_recursoFisicos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the two _aux display strings for row a_int_id. They are set only when exactly one
    ''' table with exactly one row comes back; otherwise they keep their previous values.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim lst As New DataSet
        Dim cmd As Common.DbCommand
        cmd = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_recursoFisico_aux")

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            lst = m_db.ExecuteDataSet(cmd)
            If lst.Tables.Count = 1 AndAlso lst.Tables(0).Rows.Count = 1 Then
                a_str_recursoFisico_aux = CType(lst.Tables(0).Rows(0)("recursoFisico"), String)
                a_str_documento_proyecto_aux = CType(lst.Tables(0).Rows(0)("documento_proyecto"), String)
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the active resources of one document project equal to the given array, inside one
    ''' transaction on a new connection. Every existing link for the project is first deactivated,
    ''' then each requested resource either reactivates its row or gets a new one. Example: rows id
    ''' 10 (resource 4) and id 11 (resource 7), request {7, 9}: 10 and 11 go inactive, 11 is
    ''' reactivated, a row for 9 is inserted, and 10 stays inactive.
    ''' </summary>
    Public Function f_str_actualizarXdocumento_proyecto(ByVal recursoFisico() As Integer, ByVal p_int_iddocumento_proyecto As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim resultado As String = ""
        Dim cnx As DbConnection = m_db.CreateConnection()
        Using cnx
            cnx.Open()
            Dim trn As DbTransaction = cnx.BeginTransaction()
            Try
                ' Read through the shared list method, which builds its own connection, so this
                ' query runs outside trn.
                Dim dtts As DataTable = f_dttdoc_documento_proyecto_recursoFisicos("[id_documento.proyecto]=" & p_int_iddocumento_proyecto, "", "id,[id_recursoFisico],active", p_str_eid)
                ' Deactivation is sent for every row found, including rows already inactive.
                Me.a_bol_active = False
                For Each row As DataRow In dtts.Rows
                    Me.a_int_id = row("id")
                    ' Each call's error text is appended, so any failure leaves resultado
                    ' non-empty.
                    resultado = resultado & Me.f_strActivar(trn)
                Next
                ' The table is read once and not refreshed, so an id repeated in the array that
                ' has no row is inserted once per occurrence. An empty array just deactivates all
                ' links.
                For Each iddeletext As Integer In recursoFisico
                    Me.a_bol_active = False
                    For Each drw As DataRow In dtts.Rows
                        ' a_bol_active doubles as the "found" flag: True after a match, still
                        ' False when no row matched.
                        If (iddeletext = drw("id_recursoFisico")) Then
                            Me.a_bol_active = True
                            Me.a_int_id = drw("id")
                            resultado = resultado & Me.f_strActivar(trn)
                            ' Only the first matching row is reactivated.
                            Exit For
                        End If
                    Next
                    ' The instance's a_ fields are overwritten here and in the loop above, so
                    ' after the call they describe the last row handled.
                    If Not Me.a_bol_active Then
                        Me.a_int_id_documento_proyecto = p_int_iddocumento_proyecto
                        Me.a_int_id_recursoFisico = iddeletext
                        resultado = resultado & Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Commits only when every activation and insert returned an empty string; any
                ' collected message rolls back the whole set.
                If resultado = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' An exception also rolls back, and a failing rollback has its type and message
                ' appended instead of being thrown.
                Try
                    trn.Rollback()
                    resultado = resultado + ex.Message
                Catch ex1 As Exception
                    resultado = resultado + "Rollback Exception Type: " & ex1.GetType().ToString()
                    resultado = resultado + " - Message: " & ex1.Message
                End Try
            Finally
                ' Closes the connection; Using then disposes it.
                cnx.Close()
            End Try
        End Using
        Return resultado
    End Function
    ''' <summary>
    ''' Mirror of f_str_actualizarXdocumento_proyecto with the roles swapped: it makes the active
    ''' document projects of one physical resource equal to the given array, deactivating every
    ''' existing link first and then reactivating matches or inserting new rows in one transaction.
    ''' </summary>
    Public Function f_str_actualizarXrecursoFisico(ByVal documento_proyecto() As Integer, ByVal p_int_idrecursoFisico As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim resultado As String = ""
        Dim cnx As DbConnection = m_db.CreateConnection()
        Using cnx
            cnx.Open()
            Dim trn As DbTransaction = cnx.BeginTransaction()
            Try
                ' Read outside trn, like the other bulk method, with the resource as filter and
                ' the project column listed.
                Dim dtts As DataTable = f_dttdoc_documento_proyecto_recursoFisicos("[id_recursoFisico]=" & p_int_idrecursoFisico, "", "id,[id_documento.proyecto],active", p_str_eid)
                Me.a_bol_active = False
                For Each row As DataRow In dtts.Rows
                    Me.a_int_id = row("id")
                    resultado = resultado & Me.f_strActivar(trn)
                Next
                For Each iddeletext As Integer In documento_proyecto
                    Me.a_bol_active = False
                    For Each drw As DataRow In dtts.Rows
                        ' A matching project id reactivates that row and sets the found flag; the
                        ' first match ends the search.
                        If (iddeletext = drw("id_documento.proyecto")) Then
                            Me.a_bol_active = True
                            Me.a_int_id = drw("id")
                            resultado = resultado & Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' No match means a new link is inserted for this resource and project with the
                    ' instance's current cantidad and text values, since only the two ids are set
                    ' here.
                    If Not Me.a_bol_active Then
                        Me.a_int_id_recursoFisico = p_int_idrecursoFisico
                        Me.a_int_id_documento_proyecto = iddeletext
                        resultado = resultado & Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Same rule as the other bulk method: any non-empty result causes a rollback.
                If resultado = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                Try
                    trn.Rollback()
                    resultado = resultado + ex.Message
                Catch ex1 As Exception
                    resultado = resultado + "Rollback Exception Type: " & ex1.GetType().ToString()
                    resultado = resultado + " - Message: " & ex1.Message
                End Try
            Finally
                cnx.Close()
            End Try
        End Using
        Return resultado
    End Function
End Class
End Namespace
