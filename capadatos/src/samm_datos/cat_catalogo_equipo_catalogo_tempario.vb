' Reads and writes one record that pairs an id_catalogo_equipo with an id_catalogo_tempario,
' always through stored procedures run on a Database object built from conexion. The public a_
' fields hold the editable values, and the private m_ fields keep the values read by the id
' constructor, so f_strActualizar can send only the columns that differ. The instance write
' methods report failure by returning the error text, where an empty string means success; the
' shared list queries throw instead. The two actualizarX methods combine the list query with
' f_strActivar and f_strInsertar inside one transaction, so that the set of active links for one
' catalog entry matches an array of ids.
Imports capadatos.fenvovel_datos
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
<Serializable()> Public Class cat_catalogo_equipo_catalogo_tempario

#Region "Variables publicas"
    '''''Datos principales
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_catalogo_equipo_catalogo_tempario As String = ""
    ''' <summary>
    ''' Assigning Nothing to an Integer gives 0, so both catalog ids start at 0 until they are
    ''' loaded or set.
    ''' </summary>
    Public a_int_id_catalogo_equipo As Integer = Nothing
    ''' <summary>
    ''' Display text filled only by f_str_enlazarAuxiliares; no write method sends the aux fields.
    ''' </summary>
    Public a_str_catalogo_equipo_aux As String = ""
    Public a_int_id_catalogo_tempario As Integer = Nothing
    Public a_str_catalogo_tempario_aux As String = ""


#End Region

#Region "Variables privadas"

    '''''Datos Principales
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_catalogo_equipo_catalogo_tempario As String = ""
    Private m_int_id_catalogo_equipo As Integer = Nothing
    Private m_str_catalogo_equipo_aux As String = ""
    Private m_int_id_catalogo_tempario As Integer = Nothing
    Private m_str_catalogo_tempario_aux As String = ""

    ''' <summary>
    ''' uid and eid come either from the loaded row or from the arguments of f_strInsertar.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = Nothing
    ''' <summary>
    ''' Not serialized, so a deserialized instance has m_db = Nothing. Only f_strInsertar recreates
    ''' it, and the other instance methods would throw a NullReferenceException on it.
    ''' </summary>
    <NonSerialized()> Private m_db As Database


#End Region
#Region "Métodos get"
    ''' <summary>
    ''' These getters return empty strings until a row is loaded or inserted.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return Me.m_int_id_usuario_modifico
    End Function

#End Region

#Region "Metodos Públicos"
    ''' <summary>
    ''' Creates the connection without loading anything, so every field keeps its default and the
    ''' object is ready for f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record by id and reads only the first row. When no row comes back, no error is
    ''' raised and the fields keep their defaults.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim rdr As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_cat_catalogo_equipo_catalogo_tempario")
        cmd.CommandType = CommandType.StoredProcedure
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico

        '@p_id
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try

            rdr = m_db.ExecuteReader(cmd)
            If rdr.Read() Then
                '''''Datos Principales
                If (rdr("id").GetType().ToString() <> "System.DBNull") Then
                    Me.a_int_id = rdr("id")
                    Me.m_int_id = Me.a_int_id
                End If
                If (rdr("uid").GetType().ToString() <> "System.DBNull") Then
                    Me.m_str_uid = rdr("uid")
                End If
                If (rdr("eid").GetType().ToString() <> "System.DBNull") Then
                    Me.m_str_eid = rdr("eid")
                End If
                If (rdr("active").GetType().ToString() <> "System.DBNull") Then
                    Me.a_bol_active = rdr("active")
                    Me.m_bol_active = Me.a_bol_active
                End If
                ' The reader columns use dotted names, while the procedure parameters use
                ' underscores.
                If (rdr("catalogo.equipo_catalogo.tempario").GetType().ToString() <> "System.DBNull") Then
                    Me.a_str_catalogo_equipo_catalogo_tempario = rdr("catalogo.equipo_catalogo.tempario")
                    Me.m_str_catalogo_equipo_catalogo_tempario = Me.a_str_catalogo_equipo_catalogo_tempario
                End If
                If (rdr("id_catalogo.equipo").GetType().ToString() <> "System.DBNull") Then
                    Me.a_int_id_catalogo_equipo = rdr("id_catalogo.equipo")
                    Me.m_int_id_catalogo_equipo = Me.a_int_id_catalogo_equipo
                End If
                If (rdr("id_catalogo.tempario").GetType().ToString() <> "System.DBNull") Then
                    Me.a_int_id_catalogo_tempario = rdr("id_catalogo.tempario")
                    Me.m_int_id_catalogo_tempario = Me.a_int_id_catalogo_tempario
                End If

            End If

        Catch ex As Exception
            ' Closes the reader before wrapping the error so it does not keep the connection busy;
            ' the IsClosed check stops the Finally block from closing it a second time.
            If Not rdr Is Nothing Then
                If Not rdr.IsClosed Then
                    rdr.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            If Not rdr Is Nothing Then
                If Not rdr.IsClosed Then
                    rdr.Close()
                End If
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim nRowsAffected As Integer
        Dim msgError As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_cat_catalogo_equipo_catalogo_tempario")
        cmd.CommandType = CommandType.StoredProcedure

        '''''Datos Principales
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        If (a_bol_active <> m_bol_active) Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If (a_str_catalogo_equipo_catalogo_tempario <> m_str_catalogo_equipo_catalogo_tempario) Then
            m_db.AddInParameter(cmd, "@p_catalogo_equipo_catalogo_tempario", DbType.String, Me.a_str_catalogo_equipo_catalogo_tempario)
        End If
        If (a_int_id_catalogo_equipo <> m_int_id_catalogo_equipo) Then
            m_db.AddInParameter(cmd, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id_catalogo_equipo)
        End If
        If (a_int_id_catalogo_tempario <> m_int_id_catalogo_tempario) Then
            m_db.AddInParameter(cmd, "@p_id_catalogo_tempario", DbType.Int32, Me.a_int_id_catalogo_tempario)
        End If

        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins it; without one, it runs outside any
            ' transaction.
            If (Not p_trn Is Nothing) Then
                nRowsAffected = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                nRowsAffected = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' Errors are returned rather than thrown, and an empty string means success.
            msgError = ex.Message
        End Try
        Return msgError
    End Function

    ''' <summary>
    ''' Inserts a new record with the current a_ catalog values and the given uid and eid, storing
    ''' those two in the m_ fields first; a_bol_active is not sent.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Recreates the connection when m_db is Nothing, as happens after deserialization.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        Dim rdr As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_catalogo_tempario")
        Dim msgError As String = ""
        '@p_eid
        m_str_eid = p_str_eid
        '@p_uid
        m_str_uid = p_str_uid
        cmd.CommandType = CommandType.StoredProcedure

        '_Datos principales
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, Me.m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, Me.m_str_eid)
        m_db.AddInParameter(cmd, "@p_catalogo_equipo_catalogo_tempario", DbType.String, Me.a_str_catalogo_equipo_catalogo_tempario)
        m_db.AddInParameter(cmd, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id_catalogo_equipo)
        m_db.AddInParameter(cmd, "@p_id_catalogo_tempario", DbType.Int32, Me.a_int_id_catalogo_tempario)

        ' The same user is recorded as both creator and modifier.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If (Not p_trn Is Nothing) Then
                rdr = m_db.ExecuteReader(cmd, p_trn)
            Else
                rdr = m_db.ExecuteReader(cmd)
            End If

            ' Reads the new id from the first returned row into a_int_id. If no row comes back,
            ' the method returns a fixed Spanish error text, which callers treat like any other
            ' failure.
            If rdr.Read() Then
                Me.a_int_id = rdr("id")
            Else
                msgError = "No se insertó el registro"
            End If
        Catch ex As Exception
            msgError = ex.Message
        Finally
            If Not rdr Is Nothing Then
                If Not rdr.IsClosed Then
                    rdr.Close()
                End If
            End If
        End Try
        Return msgError
    End Function

    ''' <summary>
    ''' Sets the active flag of record a_int_id to a_bol_active and always sends that value, unlike
    ''' f_strActualizar; the actualizarX methods set both fields before each call.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim nRowsAffected As Integer
        Dim msgError As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_cat_catalogo_equipo_catalogo_tempario")
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If (Not p_trn Is Nothing) Then
                nRowsAffected = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                nRowsAffected = m_db.ExecuteNonQuery(cmd)
            End If

        Catch ex As Exception
            msgError = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return msgError
    End Function

    ''' <summary>
    ''' Shared variant that takes the id and the flag as text and opens its own connection; p_trn
    ''' may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        Dim nRowsAffected As Integer
        Dim msgError As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmd As DbCommand = db.GetSqlStringCommand("act_cat_catalogo_equipo_catalogo_tempario")
        cmd.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try, so a non-numeric id throws to the caller instead of being
        ' returned as text.
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only "0" gives False; any other text, such as "1" or "false", gives True.
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If (Not p_trn Is Nothing) Then
                nRowsAffected = db.ExecuteNonQuery(cmd, p_trn)
            Else
                nRowsAffected = db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            msgError = " - f_strActivarXID : " + ex.Message
        End Try

        Return msgError
    End Function

    Public Shared Function f_dttcat_catalogo_equipo_catalogo_temparios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts As New DataSet
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim cmd As DbCommand
        If (p_str_eid = "") Then
            cmd = db.GetSqlStringCommand("sel_cat_catalogo_equipo_catalogo_temparios")
        Else
            cmd = db.GetSqlStringCommand("sel_cat_catalogo_equipo_catalogo_temparios_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        ' The filter goes to the procedure as a single string; the actualizarX methods build it as
        ' a bracketed column comparison such as [id_catalogo.equipo]=4.
        If (p_str_filtro <> "") Then
            db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If (p_str_orden <> "") Then
            db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        End If

        If (p_str_campos <> "") Then
            db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            dts = db.ExecuteDataSet(cmd)
            ' Returns only the first result table, renamed with the dotted name; the list query
            ' below uses an underscored name.
            dts.Tables(0).TableName = "cat_catalogo.equipo_catalogo.tempario"
            Return (dts.Tables(0))
        Catch ex As Exception
            Throw New Exception("f_dttcat_catalogo.equipo_catalogo.temparios : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the plain and the _m procedure in the same way as above, but passes no
    ''' filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListacat_catalogo_equipo_catalogo_temparios(ByVal p_str_eid As String) As DataTable
        Dim dts As New DataSet
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim cmd As DbCommand
        If (p_str_eid = "") Then
            cmd = db.GetSqlStringCommand("lis_cat_catalogo_equipo_catalogo_temparios")
        Else
            cmd = db.GetSqlStringCommand("lis_cat_catalogo_equipo_catalogo_temparios_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure

        Try
            dts = db.ExecuteDataSet(cmd)
            dts.Tables(0).TableName = "cat_catalogo_equipo_catalogo_tempario"
            Return (dts.Tables(0))
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_catalogo.equipo_catalogo.temparios : " + ex.Message)
        End Try
    End Function

    '''''Datos Auxiliares
    Public Sub f_str_enlazarAuxiliares()
        ' Fills the two aux display fields for a_int_id. They change only when exactly one table
        ' with exactly one row comes back; otherwise they keep their previous values.
        Dim dts As New DataSet
        ' Uses m_db as it is, so on a deserialized instance GetSqlStringCommand throws outside the
        ' Try.
        Dim db As Database = m_db
        Dim cmd As DbCommand = db.GetSqlStringCommand("reg_cat_catalogo_equipo_catalogo_tempario_aux")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        Try
            dts = db.ExecuteDataSet(cmd)
            If dts.Tables.Count = 1 AndAlso dts.Tables(0).Rows.Count() = 1 Then
                a_str_catalogo_equipo_aux = dts.Tables(0).Rows(0)("catalogo_equipo")
                a_str_catalogo_tempario_aux = dts.Tables(0).Rows(0)("catalogo_tempario")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the aux procedure with a uid and two text values, and returns v_count from the first
    ''' row of the last result table as text. If that table is empty, Rows(0) throws and its message
    ''' is returned instead.
    ''' </summary>
    Public Function f_strActualizar_cat_catalogo_equipo_catalogo_tempario_aux(ByVal p_str_uid As String,
ByVal p_str_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo As String, ByVal p_str_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario As String) As String
        Dim dts As New DataSet
        Dim msg_err_sp As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_catalogo_tempario_aux")
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo)
        m_db.AddInParameter(cmd, "@p_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario", DbType.String, p_str_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario)

        Try
            dts = m_db.ExecuteDataSet(cmd)
            msg_err_sp = dts.Tables(dts.Tables.Count - 1).Rows(0)("v_count")
            dts.Dispose()
        Catch ex As Exception
            msg_err_sp = ex.Message
        End Try
        Return msg_err_sp
    End Function

    ''' <summary>
    ''' Runs the same procedure with the same parameters as the method above and returns the same
    ''' v_count text, so the two methods give identical results.
    ''' </summary>
    Public Function f_strInsertar_cat_catalogo_equipo_catalogo_tempario_aux(ByVal p_str_uid As String,
ByVal p_str_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo As String, ByVal p_str_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario As String) As String
        Dim dts As New DataSet
        Dim msg_err_sp As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_catalogo_equipo_catalogo_tempario_aux")
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo", DbType.String, p_str_catalogo_equipo_catalogo_tempario_catalogo_equipo_catalogo_equipo)
        m_db.AddInParameter(cmd, "@p_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario", DbType.String, p_str_catalogo_equipo_catalogo_tempario_catalogo_tempario_catalogo_tempario)

        Try
            dts = m_db.ExecuteDataSet(cmd)
            msg_err_sp = dts.Tables(dts.Tables.Count - 1).Rows(0)("v_count")
            dts.Dispose()
        Catch ex As Exception
            msg_err_sp = ex.Message
        End Try
        Return msg_err_sp
    End Function

    ''' <summary>
    ''' Makes the active links of equipo p_int_idcatalogo_equipo match the tempario ids in
    ''' catalogo_tempario, within one transaction. Every existing link is deactivated first; then
    ''' each requested id either reactivates its existing row or gets a new one inserted. The method
    ''' overwrites a_int_id, a_bol_active and both a_ catalog ids, so the object no longer holds the
    ''' record it was loaded with.
    ''' </summary>
    Public Function f_str_actualizarXcatalogo_equipo(ByVal catalogo_tempario() As Integer, ByVal p_int_idcatalogo_equipo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim cnx As DbConnection
        Dim trn As DbTransaction
        Dim msgerror As String = ""

        ' If Open throws, the outer Try has only a Finally, so the exception reaches the caller;
        ' Using still disposes the connection.
        cnx = m_db.CreateConnection
        Using cnx
            Try
                cnx.Open()
                trn = cnx.BeginTransaction

                Try
                    ' The existing rows are read through the shared query, which opens its own
                    ' connection and does not run inside trn.
                    Dim dttcat_catalogo_equipo_catalogo_temparios As DataTable = Me.f_dttcat_catalogo_equipo_catalogo_temparios("[id_catalogo.equipo]=" & p_int_idcatalogo_equipo, "", "id,[id_catalogo.tempario],active", p_str_eid)
                    ' First pass marks every current link inactive, so any id missing from the
                    ' array ends up inactive, and an empty array deactivates them all.
                    Me.a_bol_active = False
                    For Each drw_per As DataRow In dttcat_catalogo_equipo_catalogo_temparios.Rows
                        Me.a_int_id = drw_per("id")
                        msgerror &= Me.f_strActivar(trn)
                    Next
                    ' Example: row 10 holds tempario 5, row 11 holds tempario 7, and the array is
                    ' {7, 9}. Both rows go inactive, 7 matches row 11 and reactivates it, and 9
                    ' matches nothing, so a new link is inserted; row 10 stays inactive. A
                    ' duplicate id repeats its activation or its insertion.
                    For Each lng_id_per As Integer In catalogo_tempario
                        Me.a_bol_active = False
                        For Each drw_per As DataRow In dttcat_catalogo_equipo_catalogo_temparios.Rows
                            ' a_bol_active doubles as the found flag: it stays False when no row
                            ' matches, which sends the id to the insert branch below.
                            If lng_id_per = drw_per("id_catalogo.tempario") Then
                                Me.a_bol_active = True
                                Me.a_int_id = drw_per("id")
                                msgerror &= Me.f_strActivar(trn)
                                Exit For
                            End If
                        Next
                        If Not Me.a_bol_active Then
                            Me.a_int_id_catalogo_equipo = p_int_idcatalogo_equipo
                            Me.a_int_id_catalogo_tempario = lng_id_per
                            ' f_strInsertar sends the a_ catalog ids and stores the new id in
                            ' a_int_id; the insert does not send active.
                            msgerror &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next
                    ' f_strActivar and f_strInsertar return errors as text instead of throwing, so
                    ' the transaction commits only when msgerror is empty and is rolled back
                    ' otherwise.
                    If msgerror = "" Then
                        trn.Commit()
                    Else
                        trn.Rollback()
                    End If
                Catch exin As Exception
                    ' When Rollback succeeds, the original message is appended. When Rollback
                    ' itself throws, only the rollback error's type and message are kept.
                    Try
                        trn.Rollback()
                        msgerror &= exin.Message
                    Catch exout As Exception
                        msgerror &= "Rollback Exception Type: " & exout.GetType().ToString
                        msgerror &= " - Message: " & exout.Message
                    End Try
                End Try
            Finally
                cnx.Close()
            End Try
        End Using
        Return msgerror
    End Function

    ''' <summary>
    ''' Mirror of the method above with the roles swapped: the active links of one tempario are made
    ''' to match an array of equipo ids. It uses the same deactivate-then-reactivate-or-insert
    ''' steps, the same transaction and error handling, and overwrites the same a_ fields.
    ''' </summary>
    Public Function f_str_actualizarXcatalogo_tempario(ByVal catalogo_equipo() As Integer, ByVal p_int_idcatalogo_tempario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim cnx As DbConnection
        Dim trn As DbTransaction
        Dim msgerror As String = ""

        cnx = m_db.CreateConnection
        Using cnx
            Try
                cnx.Open()
                trn = cnx.BeginTransaction

                Try
                    ' Filters on the tempario column and reads back id_catalogo.equipo, which the
                    ' loop compares against each requested id.
                    Dim dttcat_catalogo_equipo_catalogo_temparios As DataTable = Me.f_dttcat_catalogo_equipo_catalogo_temparios("[id_catalogo.tempario]=" & p_int_idcatalogo_tempario, "", "id,[id_catalogo.equipo],active", p_str_eid)
                    Me.a_bol_active = False
                    For Each drw_per As DataRow In dttcat_catalogo_equipo_catalogo_temparios.Rows
                        Me.a_int_id = drw_per("id")
                        msgerror &= Me.f_strActivar(trn)
                    Next
                    For Each lng_id_per As Integer In catalogo_equipo
                        Me.a_bol_active = False
                        For Each drw_per As DataRow In dttcat_catalogo_equipo_catalogo_temparios.Rows
                            If lng_id_per = drw_per("id_catalogo.equipo") Then
                                Me.a_bol_active = True
                                Me.a_int_id = drw_per("id")
                                msgerror &= Me.f_strActivar(trn)
                                Exit For
                            End If
                        Next
                        ' No existing row has this equipo id, so a new link is inserted with the
                        ' fixed tempario id.
                        If Not Me.a_bol_active Then
                            Me.a_int_id_catalogo_tempario = p_int_idcatalogo_tempario
                            Me.a_int_id_catalogo_equipo = lng_id_per
                            msgerror &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next
                    ' Any text returned by f_strActivar or f_strInsertar means at least one step
                    ' failed, so the whole set is rolled back.
                    If msgerror = "" Then
                        trn.Commit()
                    Else
                        trn.Rollback()
                    End If
                Catch exin As Exception
                    Try
                        trn.Rollback()
                        msgerror &= exin.Message
                    Catch exout As Exception
                        msgerror &= "Rollback Exception Type: " & exout.GetType().ToString
                        msgerror &= " - Message: " & exout.Message
                    End Try
                End Try
            Finally
                cnx.Close()
            End Try
        End Using
        Return msgerror
    End Function

#End Region

End Class
End Namespace
