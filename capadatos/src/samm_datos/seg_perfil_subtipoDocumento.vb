' Loads, inserts, updates and activates rows that pair an id_perfil with an id_subtipoDocumento,
' calling named stored procedures through an Enterprise Library Database. Callers edit the public
' a_ fields, while the private m_ fields hold the values read by the loading constructor.
' f_strActualizar sends only the columns whose a_ value differs from that snapshot. The instance
' write methods return an empty string on success and error text otherwise, which lets the two
' sync methods collect failures and choose commit or rollback for one transaction. Shared methods
' build their own Database and use no instance state.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
<System.Serializable()>
Public Class seg_perfil_subtipoDocumento
    ''' <summary>
    ''' The a_ fields are the editable values every write method reads; the loading constructor and
    ''' f_strInsertar also write a_int_id back.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_perfil_subtipoDocumento As String = ""
    Public a_int_id_perfil As Integer = 0
    ''' <summary>
    ''' a_str_perfil_aux and a_str_subtipoDocumento_aux are filled only by f_str_enlazarAuxiliares
    ''' from the perfil and subtipoDocumento columns, and no write method sends them.
    ''' </summary>
    Public a_str_perfil_aux As String = ""
    Public a_int_id_subtipoDocumento As Integer = 0
    Public a_str_subtipoDocumento_aux As String = ""

    ''' <summary>
    ''' These m_ fields mirror the a_ fields as loaded and are set only in the loading constructor;
    ''' f_strActualizar compares each pair to decide which parameters to send.
    ''' </summary>
    Dim m_int_id As Integer = 0
    Dim m_bol_active As Boolean = True
    Dim m_str_perfil_subtipoDocumento As String = ""
    Dim m_int_id_perfil As Integer = 0
    Dim m_str_perfil_aux As String = ""
    Dim m_int_id_subtipoDocumento As Integer = 0
    Dim m_str_subtipoDocumento_aux As String = ""
    ''' <summary>
    ''' uid and eid come from the loaded row or from the arguments of f_strInsertar and are exposed
    ''' only through the getters below.
    ''' </summary>
    Dim m_str_uid As String = ""
    Dim m_str_eid As String = ""
    ''' <summary>
    ''' Id of the user passed to either constructor; it is sent as the modifier on update and
    ''' activation and as both creator and modifier on insert.
    ''' </summary>
    Dim m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' After deserialization this field is Nothing. f_strInsertar, f_strActualizar, f_strActivar
    ''' and the two sync methods recreate it before use.
    ''' </summary>
    <NonSerialized()>
    Dim m_db As Database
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
    ''' Creates an instance with default field values and a ready Database, suitable for
    ''' f_strInsertar once the a_ fields are set.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one row by id through reg_seg_perfil_subtipoDocumento. If the procedure returns no
    ''' row, every field keeps its default, so a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer,
        ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim dbo_reg As SqlClient.SqlDataReader = Nothing
        Dim dbc_reg As DbCommand = m_db.GetSqlStringCommand("reg_seg_perfil_subtipoDocumento")
        dbc_reg.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbc_reg, "@p_id", DbType.Int32, p_id)
        Try
            dbo_reg = m_db.ExecuteReader(dbc_reg)
            If dbo_reg.Read() Then
                ' Each column is tested by the type name of its value, and a DBNull column leaves
                ' both the a_ field and its m_ copy at their defaults. Setting both to the same
                ' value is what makes f_strActualizar treat the field as unchanged.
                If (dbo_reg("id").GetType().ToString() <> "System.DBNull") Then
                    a_int_id = dbo_reg("id")
                    m_int_id = a_int_id
                End If
                If (dbo_reg("uid").GetType().ToString() <> "System.DBNull") Then m_str_uid = dbo_reg("uid")
                If (dbo_reg("eid").GetType().ToString() <> "System.DBNull") Then m_str_eid = dbo_reg("eid")
                If (dbo_reg("active").GetType().ToString() <> "System.DBNull") Then
                    a_bol_active = dbo_reg("active")
                    m_bol_active = a_bol_active
                End If
                If (dbo_reg("perfil_subtipoDocumento").GetType().ToString() <> "System.DBNull") Then
                    a_str_perfil_subtipoDocumento = dbo_reg("perfil_subtipoDocumento")
                    m_str_perfil_subtipoDocumento = a_str_perfil_subtipoDocumento
                End If
                If (dbo_reg("id_perfil").GetType().ToString() <> "System.DBNull") Then
                    a_int_id_perfil = dbo_reg("id_perfil")
                    m_int_id_perfil = a_int_id_perfil
                End If
                If (dbo_reg("id_subtipoDocumento").GetType().ToString() <> "System.DBNull") Then
                    a_int_id_subtipoDocumento = dbo_reg("id_subtipoDocumento")
                    m_int_id_subtipoDocumento = a_int_id_subtipoDocumento
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before the exception is rethrown; the Finally block checks
            ' IsClosed, so it does not close it a second time.
            If Not dbo_reg Is Nothing Then
                If Not dbo_reg.IsClosed Then
                    dbo_reg.Close()
                End If
            End If
            ' The error is rethrown with the class name prefixed, so construction fails rather
            ' than returning a partly filled object.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not dbo_reg Is Nothing Then
                If Not dbo_reg.IsClosed Then
                    dbo_reg.Close()
                End If
            End If
        End Try

    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intRegistrosAfectados As Integer
        Dim strMensaje As String = ""
        Dim dbc_upd As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        End If
        dbc_upd = m_db.GetSqlStringCommand("upd_seg_perfil_subtipoDocumento")
        dbc_upd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_upd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbc_upd, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_perfil_subtipoDocumento <> m_str_perfil_subtipoDocumento Then m_db.AddInParameter(dbc_upd, "@p_perfil_subtipoDocumento", DbType.String, a_str_perfil_subtipoDocumento)
        If a_int_id_perfil <> m_int_id_perfil Then m_db.AddInParameter(dbc_upd, "@p_id_perfil", DbType.Int32, a_int_id_perfil)
        If a_int_id_subtipoDocumento <> m_int_id_subtipoDocumento Then m_db.AddInParameter(dbc_upd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
        m_db.AddInParameter(dbc_upd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' With a transaction the command runs on that transaction's connection; without one
        ' Enterprise Library opens and closes its own. Success is judged only by the absence of an
        ' exception, and the affected row count is not examined.
        Try
            If p_trn IsNot Nothing Then
                intRegistrosAfectados = m_db.ExecuteNonQuery(dbc_upd, p_trn)
            Else
                intRegistrosAfectados = m_db.ExecuteNonQuery(dbc_upd)
            End If
        Catch ex As Exception
            ' Unlike f_strActivar, the message is returned without a class or method prefix.
            strMensaje = ex.Message
        End Try
        Return strMensaje
    End Function
    ''' <summary>
    ''' Inserts a new row from the a_ values and the given uid and eid, which are also kept in
    ''' m_str_uid and m_str_eid. The procedure is read as a result set so the id in its first row
    ''' can be stored in a_int_id. a_bol_active is not sent.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String,
    ByVal p_str_eid As String,
    Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        End If
        Dim dbo_ins As SqlClient.SqlDataReader = Nothing
        Dim dbc_ins As DbCommand = m_db.GetSqlStringCommand("ins_seg_perfil_subtipoDocumento")
        Dim strMensaje As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbc_ins.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_ins, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbc_ins, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(dbc_ins, "@p_perfil_subtipoDocumento", DbType.String, a_str_perfil_subtipoDocumento)

        m_db.AddInParameter(dbc_ins, "@p_id_perfil", DbType.Int32, a_int_id_perfil)

        m_db.AddInParameter(dbc_ins, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)

        m_db.AddInParameter(dbc_ins, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc_ins, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dbo_ins = m_db.ExecuteReader(dbc_ins, p_trn)
            Else
                dbo_ins = m_db.ExecuteReader(dbc_ins)
            End If
            ' A missing result row becomes an error message even though nothing threw, so callers
            ' that concatenate messages treat it as a failure.
            If dbo_ins.Read Then
                a_int_id = dbo_ins("id")
            Else
                strMensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            strMensaje = ex.Message
        Finally
            If Not dbo_ins Is Nothing Then
                If Not dbo_ins.IsClosed Then
                    dbo_ins.Close()
                End If
            End If
        End Try
        Return strMensaje
    End Function
    ''' <summary>
    ''' Sets the active flag of row a_int_id to a_bol_active, always sending both regardless of the
    ''' loaded snapshot. The two sync methods drive it by changing a_int_id and a_bol_active between
    ''' calls.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intRegistrosAfectados As Integer
        Dim strMensaje As String = ""
        Dim dbc_act As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        End If
        dbc_act = m_db.GetSqlStringCommand("act_seg_perfil_subtipoDocumento")
        dbc_act.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_act, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbc_act, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbc_act, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                intRegistrosAfectados = m_db.ExecuteNonQuery(dbc_act, p_trn)
            Else
                intRegistrosAfectados = m_db.ExecuteNonQuery(dbc_act)
            End If
        Catch ex As Exception
            strMensaje = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return strMensaje
    End Function
    ''' <summary>
    ''' Shared variant of f_strActivar taking the id and the flag as text. Only the exact string "0"
    ''' becomes False, while "1", an empty string or any other text becomes True. CInt runs before
    ''' the Try, so a non-numeric id throws instead of returning a message. p_trn may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(
        ByVal p_int_id As String,
        ByVal p_bol_active As String,
        ByVal p_int_idUsuario As Integer,
        ByVal p_trn As DbTransaction) As String
        Dim intRegistrosAfectados As Integer
        Dim strMensaje As String = ""
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        Dim dbc_act As DbCommand
        dbc_act = db.GetSqlStringCommand("act_seg_perfil_subtipoDocumento")
        dbc_act.CommandType = CommandType.StoredProcedure
        db.AddInParameter(dbc_act, "@p_id", DbType.Int32, CInt(p_int_id))
        db.AddInParameter(dbc_act, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbc_act, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                intRegistrosAfectados = db.ExecuteNonQuery(dbc_act, p_trn)
            Else
                intRegistrosAfectados = db.ExecuteNonQuery(dbc_act)
            End If
        Catch ex As Exception
            strMensaje = " - f_strActivarXID : " + ex.Message
        End Try
        Return strMensaje
    End Function
    Public Shared Function f_dttseg_perfil_subtipoDocumentos(ByVal p_str_filtro As String,
    ByVal p_str_orden As String,
                        ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dtsGeneral As New DataSet
        Dim dbc_sel As DbCommand
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        If p_str_eid = "" Then
            dbc_sel = db.GetSqlStringCommand("sel_seg_perfil_subtipoDocumentos")
        Else
            dbc_sel = db.GetSqlStringCommand("sel_seg_perfil_subtipoDocumentos_m")
            db.AddInParameter(dbc_sel, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_sel.CommandType = CommandType.StoredProcedure
        ' The filter is handed to the procedure as text; the sync methods build it as, for
        ' example, [id_perfil]=7.
        If p_str_filtro <> "" Then db.AddInParameter(dbc_sel, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbc_sel, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbc_sel, "@p_campos", DbType.String, p_str_campos)
        Try
            ' If the procedure returns no result set, Tables(0) throws and the error is rewrapped
            ' below with the method name.
            dtsGeneral = db.ExecuteDataSet(dbc_sel)
            dtsGeneral.Tables(0).TableName = "seg_perfil_subtipoDocumento"
            Return dtsGeneral.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttseg_perfil_subtipoDocumentos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same eid rule as f_dttseg_perfil_subtipoDocumentos but calls the lis_ procedures
    ''' and takes no filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListaseg_perfil_subtipoDocumentos(ByVal p_str_eid As String) As DataTable
        Dim dtsGeneral As New DataSet
        Dim dbc_sel As DbCommand
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        If p_str_eid = "" Then
            dbc_sel = db.GetSqlStringCommand("lis_seg_perfil_subtipoDocumentos")
        Else
            dbc_sel = db.GetSqlStringCommand("lis_seg_perfil_subtipoDocumentos_m")
            db.AddInParameter(dbc_sel, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_sel.CommandType = CommandType.StoredProcedure
        Try
            dtsGeneral = db.ExecuteDataSet(dbc_sel)
            dtsGeneral.Tables(0).TableName = "seg_perfil_subtipoDocumento"
            Return dtsGeneral.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaseg_perfil_subtipoDocumentos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the two aux fields for row a_int_id, so a_int_id must be set first by loading or
    ''' inserting. It uses m_db directly, so a constructor must have created it. The values are
    ''' assigned only when exactly one table with exactly one row comes back; otherwise both keep
    ''' their previous values.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsGeneral As New DataSet
        Dim dbc_reg As DbCommand = m_db.GetSqlStringCommand("reg_seg_perfil_subtipoDocumento_aux")
        dbc_reg.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_reg, "@p_id", DbType.Int32, a_int_id)
        Try
            dtsGeneral = m_db.ExecuteDataSet(dbc_reg)
            If dtsGeneral.Tables.Count = 1 Then
                If dtsGeneral.Tables(0).Rows.Count = 1 Then
                    a_str_perfil_aux = dtsGeneral.Tables(0).Rows(0)("perfil")
                    a_str_subtipoDocumento_aux = dtsGeneral.Tables(0).Rows(0)("subtipoDocumento")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the rows for id_perfil p_int_idperfil match the array inside one transaction: every
    ''' existing row is first deactivated, then each listed value either reactivates its row or is
    ''' inserted. Example: existing rows id 10 (subtipo 1) and id 11 (subtipo 2), input {2, 3}. Rows
    ''' 10 and 11 go inactive, 11 goes active again, a row for subtipo 3 is inserted, and 10 stays
    ''' inactive. An empty array deactivates all rows.
    ''' </summary>
    Public Function f_str_actualizarXperfil(
                                    ByVal subtipoDocumento() As Integer,
                                    ByVal p_int_idperfil As Integer,
                                    ByVal p_str_eid As String,
                                    ByVal p_str_uid As String) As String

        Dim strMensajes = ""
        Dim trn As DbTransaction
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        End If
        ' The connection comes from m_db, so the transaction it starts can be passed to
        ' f_strActivar and f_strInsertar, which run on the same Database.
        Dim cnx As DbConnection = m_db.CreateConnection()
        Using (cnx)
            cnx.Open()
            trn = cnx.BeginTransaction
            Try
                ' This Shared query builds its own Database and takes no transaction, so it reads
                ' outside trn. dtg is read once, so rows inserted later in this call are not in
                ' it, and a value repeated in the array is inserted once per occurrence. The field
                ' list asks for exactly the columns the loops read.
                Dim dtg As DataTable = f_dttseg_perfil_subtipoDocumentos("[id_perfil]=" & p_int_idperfil,
                                                               "",
                                                               "id,[id_subtipoDocumento],active", p_str_eid)
                ' Desactivar todos los existentes
                a_bol_active = False
                For Each dtr As DataRow In dtg.Rows
                    a_int_id = dtr("id")
                    strMensajes += f_strActivar(trn)
                Next
                ' Insertar (o marcar activos) los que vienen
                For Each opcion As Integer In subtipoDocumento
                    ' a_bol_active serves both as the found flag for this value and as the flag
                    ' f_strActivar sends. It stays False when no row matches, which selects the
                    ' insert branch.
                    a_bol_active = False
                    For Each dtr As DataRow In dtg.Rows
                        If opcion = dtr("id_subtipoDocumento") Then
                            a_bol_active = True
                            a_int_id = dtr("id")
                            strMensajes += f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If a_bol_active = False Then
                        ' The two id fields are set just before each insert, and f_strInsertar
                        ' then overwrites a_int_id with the new row's id.
                        a_int_id_perfil = p_int_idperfil
                        a_int_id_subtipoDocumento = opcion
                        strMensajes += f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' f_strActivar and f_strInsertar catch their own errors and return them as text,
                ' so those failures never reach the Catch below. Any such text rolls the
                ' transaction back, and the text comes back in strMensajes.
                If strMensajes = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' A failing rollback is caught separately, so its type and message are added to
                ' the returned text instead of escaping the method.
                Try
                    trn.Rollback()
                    strMensajes += ex.Message
                Catch ex2 As Exception
                    strMensajes += "Rollback Exception Type: " & ex2.GetType().ToString()
                    strMensajes += " - Message: " & ex2.Message
                End Try
            Finally
                cnx.Close()
            End Try
        End Using

        Return strMensajes
    End Function

    ''' <summary>
    ''' Mirrors f_str_actualizarXperfil with the roles swapped: p_int_idsubtipoDocumento is fixed,
    ''' and the array lists id_perfil values. These are matched against the id_perfil column of
    ''' existing rows, reactivated when found and inserted otherwise.
    ''' </summary>
    Public Function f_str_actualizarXsubtipoDocumento(
                                    ByVal perfil() As Integer,
                                    ByVal p_int_idsubtipoDocumento As Integer,
                                    ByVal p_str_eid As String,
                                    ByVal p_str_uid As String) As String

        Dim strMensajes = ""
        Dim trn As DbTransaction
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion())
        End If
        Dim cnx As DbConnection = m_db.CreateConnection()
        Using (cnx)
            cnx.Open()
            trn = cnx.BeginTransaction
            Try
                ' The filter is [id_subtipoDocumento]= followed by the id, and the field list asks
                ' for the id_perfil column the matching loop compares.
                Dim dtg As DataTable = f_dttseg_perfil_subtipoDocumentos("[id_subtipoDocumento]=" & p_int_idsubtipoDocumento,
                                                               "",
                                                               "id,[id_perfil],active", p_str_eid)
                ' Desactivar todos los existentes
                a_bol_active = False
                For Each dtr As DataRow In dtg.Rows
                    a_int_id = dtr("id")
                    strMensajes += f_strActivar(trn)
                Next
                ' Insertar (o marcar activos) los que vienen
                For Each opcion As Integer In perfil
                    a_bol_active = False
                    For Each dtr As DataRow In dtg.Rows
                        If opcion = dtr("id_perfil") Then
                            a_bol_active = True
                            a_int_id = dtr("id")
                            strMensajes += f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If a_bol_active = False Then
                        a_int_id_subtipoDocumento = p_int_idsubtipoDocumento
                        a_int_id_perfil = opcion
                        strMensajes += f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Any text gathered from f_strActivar or f_strInsertar rolls back every
                ' deactivation and insert made here, and that text is returned.
                If strMensajes = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                Try
                    trn.Rollback()
                    strMensajes += ex.Message
                Catch ex2 As Exception
                    strMensajes += "Rollback Exception Type: " & ex2.GetType().ToString()
                    strMensajes += " - Message: " & ex2.Message
                End Try
            Finally
                cnx.Close()
            End Try
        End Using

        Return strMensajes
    End Function
End Class
End Namespace
