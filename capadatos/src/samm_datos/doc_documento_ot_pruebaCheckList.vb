' Maps one row that links a work-order document to a checklist test onto an object, and runs the
' stored procedures that read, insert, update, activate and list such rows. Public a_ fields hold
' the values callers edit. Private m_ fields keep the values read by the loading constructor, so
' f_strActualizar can send only the columns that changed. Instance writes return an empty string
' on success and the error text otherwise, which lets the two bulk methods join the results and
' choose between commit and rollback. Shared methods build their own Database and need no
' instance.
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common 'Necesario para trabajar con Transacciones
Namespace capadatos.samm_datos
''' <summary>
''' Instances can be serialized, but m_db is marked NonSerialized, so a deserialized copy holds
''' Nothing there. Among the methods, only f_strActualizar and f_strInsertar recreate it before use.
''' </summary>
<Serializable()> _
Public Class doc_documento_ot_pruebaCheckList
    ' ---------------------------------------------------
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_documento_ot_pruebaCheckList As String = ""
    Public a_int_id_documento_ot As Integer = 0
    Public a_str_documento_ot_aux As String = ""
    Public a_int_id_pruebaCheckList As Integer = 0
    Public a_str_pruebaCheckList_aux As String = ""
    ''' <summary>
    ''' Snapshot copies of the public fields, filled only when the id constructor finds a row.
    ''' f_strActualizar compares each editable a_ field with its m_ copy to decide which parameters
    ''' to send.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documento_ot_pruebaCheckList As String = ""
    Private m_int_id_documento_ot As Integer = 0
    Private m_str_documento_ot_aux As String = ""
    Private m_int_id_pruebaCheckList As Integer = 0
    Private m_str_pruebaCheckList_aux As String = ""
    ''' <summary>
    ''' Set from the loaded row or from the arguments of f_strInsertar, and exposed read-only
    ''' through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id sent with every write as the modifier and, on insert, also as the creator.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ' ----------------------------------------------------------
    <NonSerialized()> _
    Private m_db As Database
    ' ----------------------------------------------------------
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
    'Constructor que mandara a inicializar los valores de la clase
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Creates an object for a new row. The m_ snapshots keep their defaults, so a later
        ' f_strActualizar sends every field that differs from those defaults.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads row p_id through the reg_ procedure. When no row comes back, the fields stay at their
    ''' defaults and no error is raised, so a_int_id = 0 is the sign of a missing record. Database
    ''' errors are rethrown with the class name prefixed.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim r As SqlDataReader = Nothing
        Dim cmd As System.Data.Common.DbCommand
        cmd = m_db.GetSqlStringCommand("reg_doc_documento_ot_pruebaCheckList")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            r = CType(m_db.ExecuteReader(cmd), SqlDataReader)
            If r.Read Then
                ' Each column is copied only when it is not DBNull (checked by type name), so null
                ' columns leave the defaults in place. Column names here use a dot, as in
                ' "id_documento.ot", while the fields and the update parameters use an underscore.
                If r.Item("id").GetType.ToString <> "System.DBNull" Then a_int_id = r.Item("id") : m_int_id = a_int_id
                If r.Item("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = r.Item("uid")
                If r.Item("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = r.Item("eid")
                If r.Item("active").GetType.ToString <> "System.DBNull" Then a_bol_active = r.Item("active") : m_bol_active = a_bol_active
                If r.Item("documento.ot_pruebaCheckList").GetType.ToString <> "System.DBNull" Then a_str_documento_ot_pruebaCheckList = r.Item("documento.ot_pruebaCheckList") : m_str_documento_ot_pruebaCheckList = a_str_documento_ot_pruebaCheckList
                If r.Item("id_documento.ot").GetType.ToString <> "System.DBNull" Then a_int_id_documento_ot = r.Item("id_documento.ot") : m_int_id_documento_ot = a_int_id_documento_ot
                If r.Item("id_pruebaCheckList").GetType.ToString <> "System.DBNull" Then a_int_id_pruebaCheckList = r.Item("id_pruebaCheckList") : m_int_id_pruebaCheckList = a_int_id_pruebaCheckList
            End If
        Catch ex As Exception
            ' Closing here as well as in Finally does no harm, because both places check IsClosed
            ' first.
            If Not r Is Nothing Then If Not r.IsClosed Then r.Close()
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not r Is Nothing Then If Not r.IsClosed Then r.Close()
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim i_Retorno As Integer
        Dim v_str_resultado As String = ""
        Dim cmd As System.Data.Common.DbCommand
        ' Rebuilds the connection when m_db is Nothing, as it is after deserialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        cmd = m_db.GetSqlStringCommand("upd_doc_documento_ot_pruebaCheckList")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_documento_ot_pruebaCheckList <> m_str_documento_ot_pruebaCheckList Then m_db.AddInParameter(cmd, "@p_documento_ot_pruebaCheckList", DbType.String, a_str_documento_ot_pruebaCheckList)
        If a_int_id_documento_ot <> m_int_id_documento_ot Then m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
        If a_int_id_pruebaCheckList <> m_int_id_pruebaCheckList Then m_db.AddInParameter(cmd, "@p_id_pruebaCheckList", DbType.Int32, a_int_id_pruebaCheckList)
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        'Validamos que tipo de ejecucion se va a realizar con el m_db 
        Try
            ' With a transaction, the command runs on that transaction's connection and commits or
            ' rolls back with it. Without one, it runs on its own connection.
            If Not p_trn Is Nothing Then
                i_Retorno = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i_Retorno = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim r As SqlDataReader = Nothing
        Dim cmd As System.Data.Common.DbCommand
        cmd = m_db.GetSqlStringCommand("ins_doc_documento_ot_pruebaCheckList")
        Dim v_str_resultado As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd, "@p_documento_ot_pruebaCheckList", DbType.String, a_str_documento_ot_pruebaCheckList)
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
        m_db.AddInParameter(cmd, "@p_id_pruebaCheckList", DbType.Int32, a_int_id_pruebaCheckList)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        'Validamos que tipo de ejecucion se va a realizar con la  Base de Datos
        Try
            If Not p_trn Is Nothing Then
                r = CType(m_db.ExecuteReader(cmd, p_trn), SqlDataReader)
            Else
                r = CType(m_db.ExecuteReader(cmd), SqlDataReader)
            End If
            If r.Read Then
                a_int_id = r.Item("id")
            Else
                v_str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_str_resultado = ex.Message
        Finally
            ' The reader is closed in every case, so the bulk methods can issue further commands
            ' on the same transaction connection.
            If Not r Is Nothing Then If Not r.IsClosed Then r.Close()
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Sets the active state of row a_int_id to a_bol_active, so callers set both fields first.
    ''' Errors come back prefixed with the class name instead of being thrown.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim i_Retorno As Integer
        Dim v_str_resultado As String = ""
        Dim cmd As System.Data.Common.DbCommand
        cmd = m_db.GetSqlStringCommand("act_doc_documento_ot_pruebaCheckList")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        'Validamos que tipo de ejecucion se va a realizar con el m_db 
        Try
            If Not p_trn Is Nothing Then
                i_Retorno = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i_Retorno = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            v_str_resultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Shared variant that takes the id and the flag as text. CInt runs before the Try, so a
    ''' non-numeric id throws instead of returning text. A flag of "0" gives False, and any other
    ''' value, such as "1", gives True. A Nothing transaction runs the command on its own
    ''' connection.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim i_Retorno As Integer
        Dim v_str_resultado As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As System.Data.Common.DbCommand
        cmd = db.GetSqlStringCommand("act_doc_documento_ot_pruebaCheckList")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        'Validamos que tipo de ejecucion se va a realizar con el m_db 
        Try
            If Not p_trn Is Nothing Then
                i_Retorno = db.ExecuteNonQuery(cmd, p_trn)
            Else
                i_Retorno = db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            v_str_resultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' An empty p_str_eid selects the plain procedure, and any other value selects the _m procedure
    ''' filtered by that eid. Filter, order and field list are passed as raw text and only when
    ''' non-empty, for example filter "[id_documento.ot]=25" with fields
    ''' "id,[id_pruebaCheckList],active". Returns the first result table, renamed. Errors are
    ''' rethrown with the method name.
    ''' </summary>
    Public Shared Function f_dttdoc_documento_ot_pruebaCheckListes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As System.Data.Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_doc_documento_ot_pruebaCheckListes")
        Else
            cmd = db.GetSqlStringCommand("sel_doc_documento_ot_pruebaCheckListes_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
        Try
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento.ot_pruebaCheckList"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_documento.ot_pruebaCheckListes : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unfiltered list, using the same eid rule to choose between the plain and the _m procedure.
    ''' Returns the first result table, renamed.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_ot_pruebaCheckListes(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As System.Data.Common.DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_doc_documento_ot_pruebaCheckListes")
        Else
            cmd = db.GetSqlStringCommand("lis_doc_documento_ot_pruebaCheckListes_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        Try
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot_pruebaCheckList"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_documento.ot_pruebaCheckListes : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the two _aux display strings for row a_int_id only when the procedure returns exactly
    ''' one table with exactly one row; otherwise they keep their previous values. A DBNull value
    ''' fails the string conversion and surfaces as the wrapped exception.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        Dim cmd As System.Data.Common.DbCommand
        cmd = m_db.GetSqlStringCommand("reg_doc_documento_ot_pruebaCheckList_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(cmd)
            If ds.Tables.Count = 1 Then
                If ds.Tables(0).Rows.Count = 1 Then
                    a_str_documento_ot_aux = ds.Tables(0).Rows(0).Item("documento_ot")
                    a_str_pruebaCheckList_aux = ds.Tables(0).Rows(0).Item("pruebaCheckList")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sends four text values keyed by p_str_uid to the ins_ _aux procedure. Returns the v_count
    ''' column of the first row of the last result table as text. Any error, including an empty last
    ''' table, returns the exception message instead, so callers tell the two apart only by content.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_ot_pruebaCheckList_aux(ByVal p_str_uid As String, ByVal p_str_documento_ot_pruebaCheckList_documento_ot_documento_ot As String, ByVal p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList As String, ByVal p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo As String) As String
        Dim t_ds As New DataSet
        Dim v_str_resultado As String = ""
        Dim cmd As System.Data.Common.DbCommand
        cmd = m_db.GetSqlStringCommand("ins_doc_documento_ot_pruebaCheckList_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_documento_ot_pruebaCheckList_documento_ot_documento_ot", DbType.String, p_str_documento_ot_pruebaCheckList_documento_ot_documento_ot)
        m_db.AddInParameter(cmd, "@p_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList", DbType.String, p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList)
        m_db.AddInParameter(cmd, "@p_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo)
        Try
            t_ds = m_db.ExecuteDataSet(cmd)
            v_str_resultado = t_ds.Tables(t_ds.Tables.Count - 1).Rows(0).Item("v_count")
            t_ds.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Uses the same procedure and parameters as
    ''' f_strActualizar_doc_documento_ot_pruebaCheckList_aux, so the two calls behave identically.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_ot_pruebaCheckList_aux(ByVal p_str_uid As String, ByVal p_str_documento_ot_pruebaCheckList_documento_ot_documento_ot As String, ByVal p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList As String, ByVal p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo As String) As String
        Dim t_ds As New DataSet
        Dim v_str_resultado As String = ""
        Dim cmd As System.Data.Common.DbCommand
        cmd = m_db.GetSqlStringCommand("ins_doc_documento_ot_pruebaCheckList_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_documento_ot_pruebaCheckList_documento_ot_documento_ot", DbType.String, p_str_documento_ot_pruebaCheckList_documento_ot_documento_ot)
        m_db.AddInParameter(cmd, "@p_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList", DbType.String, p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList)
        m_db.AddInParameter(cmd, "@p_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo)
        Try
            t_ds = m_db.ExecuteDataSet(cmd)
            v_str_resultado = t_ds.Tables(t_ds.Tables.Count - 1).Rows(0).Item("v_count")
            t_ds.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Makes the active links of document p_int_iddocumento_ot match the checklist ids in
    ''' pruebaCheckList, inside one transaction. It first deactivates every existing link. It then
    ''' reactivates the link for each listed id, or inserts a new one when none exists. Example:
    ''' existing rows (id 10, checklist 3) and (id 11, checklist 4) with input {4, 7} leave row 10
    ''' inactive, reactivate row 11 and insert a link for checklist 7.
    ''' </summary>
    Public Function f_str_actualizarXdocumento_ot(ByVal pruebaCheckList() As Integer, ByVal p_int_iddocumento_ot As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_str_resultado As String = ""
        Dim t_dtt_temp As DataTable
        Dim v_trn As DbTransaction
        Using accessor As DbConnection = m_db.CreateConnection
            accessor.Open()
            ' The transaction belongs to accessor and is passed to every write, so the whole sync
            ' commits or rolls back as one unit.
            v_trn = accessor.BeginTransaction()
            Try
                ' This read goes through a separate Database outside v_trn and happens before any
                ' write, so it sees the links as they stood before the sync.
                t_dtt_temp = doc_documento_ot_pruebaCheckList.f_dttdoc_documento_ot_pruebaCheckListes("[id_documento.ot]=" & p_int_iddocumento_ot, "", "id,[id_pruebaCheckList],active", p_str_eid)
                ' False here is the state that each call in the following loop sends.
                a_bol_active = False
                For Each l_dtr As DataRow In t_dtt_temp.Rows
                    a_int_id = l_dtr("id")
                    ' f_strActivar and f_strInsertar catch their own errors and return text, so
                    ' their failures are appended here and do not stop the loop. Any appended
                    ' failure rolls the transaction back instead of committing it.
                    v_str_resultado &= f_strActivar(v_trn)
                Next
                ' a_bol_active is reset for each wanted id and then serves as the found flag as
                ' well as the state to send. A match turns it True, reactivates that row and stops
                ' the inner search.
                For Each l_id As Integer In pruebaCheckList
                    a_bol_active = False
                    For Each l_dtr As DataRow In t_dtt_temp.Rows
                        If l_id = l_dtr("id_pruebaCheckList") Then
                            a_bol_active = True
                            a_int_id = l_dtr("id")
                            v_str_resultado &= f_strActivar(v_trn)
                            Exit For
                        End If
                    Next
                    ' No existing row matched, so a new link is inserted. An id repeated in the
                    ' array with no existing row is inserted once per occurrence.
                    If Not a_bol_active Then
                        a_int_id_documento_ot = p_int_iddocumento_ot
                        a_int_id_pruebaCheckList = l_id
                        v_str_resultado &= f_strInsertar(p_str_uid, p_str_eid, v_trn)
                    End If
                Next
                ' Commits only when every call returned an empty string. An empty array therefore
                ' commits with all existing links deactivated.
                If v_str_resultado = "" Then
                    v_trn.Commit()
                Else
                    v_trn.Rollback()
                End If
                '- Corresponde a la transaccion 
            Catch ex As Exception
                ' The original message is appended only when the rollback succeeds. If the
                ' rollback itself fails, its type and message are appended instead.
                Try
                    v_trn.Rollback()
                    v_str_resultado &= ex.Message
                Catch ex2 As Exception
                    v_str_resultado &= "Rollback Exception Type: " & ex2.GetType.ToString
                    v_str_resultado &= " - Message: " & ex2.Message
                End Try
            Finally
                ' Closes the connection whether the sync committed, rolled back or failed. Using
                ' then disposes it.
                accessor.Close()
            End Try

        End Using
        ' Returns "" on success, otherwise the joined error texts. The object's a_ fields keep the
        ' values from the last row processed.
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Mirror of f_str_actualizarXdocumento_ot with the roles swapped: it syncs the document links
    ''' of checklist p_int_idpruebaCheckList to the ids in documento_ot, using the same deactivate,
    ''' reactivate-or-insert steps and the same commit rule.
    ''' </summary>
    Public Function f_str_actualizarXpruebaCheckList(ByVal documento_ot() As Integer, ByVal p_int_idpruebaCheckList As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_str_resultado As String = ""
        Dim t_dtt_temp As DataTable
        Dim v_trn As DbTransaction
        Using accessor As DbConnection = m_db.CreateConnection
            accessor.Open()
            v_trn = accessor.BeginTransaction()
            Try
                t_dtt_temp = doc_documento_ot_pruebaCheckList.f_dttdoc_documento_ot_pruebaCheckListes("[id_pruebaCheckList]=" & p_int_idpruebaCheckList, "", "id,[id_documento.ot],active", p_str_eid)
                a_bol_active = False
                For Each l_dtr As DataRow In t_dtt_temp.Rows
                    a_int_id = l_dtr("id")
                    v_str_resultado &= f_strActivar(v_trn)
                Next
                For Each l_id As Integer In documento_ot
                    a_bol_active = False
                    For Each l_dtr As DataRow In t_dtt_temp.Rows
                        ' Matches on the dotted column name requested in the field list above.
                        If l_id = l_dtr("id_documento.ot") Then
                            a_bol_active = True
                            a_int_id = l_dtr("id")
                            v_str_resultado &= f_strActivar(v_trn)
                            Exit For
                        End If
                    Next
                    If Not a_bol_active Then
                        a_int_id_pruebaCheckList = p_int_idpruebaCheckList
                        a_int_id_documento_ot = l_id
                        v_str_resultado &= f_strInsertar(p_str_uid, p_str_eid, v_trn)
                    End If
                Next
                If v_str_resultado = "" Then
                    v_trn.Commit()
                Else
                    v_trn.Rollback()
                End If
                '- Corresponde a la transaccion 
            Catch ex As Exception
                Try
                    v_trn.Rollback()
                    v_str_resultado &= ex.Message
                Catch ex2 As Exception
                    v_str_resultado &= "Rollback Exception Type: " & ex2.GetType.ToString
                    v_str_resultado &= " - Message: " & ex2.Message
                End Try
            Finally
                accessor.Close()
            End Try

        End Using
        Return v_str_resultado
    End Function
End Class
End Namespace
