' Stores, loads, updates and lists rows that link a location to a document item with a quantity,
' calling stored procedures through Enterprise Library's Database. Each editable column has a
' public a_ field that callers change and a private m_ copy that holds the value as loaded, so an
' update sends only the columns that differ. Single-record writes return error text instead of
' throwing, while loading and listing throw. The two f_str_actualizarX methods use the same
' object's a_ fields as working state to resynchronise every link for one location or item inside
' one transaction. They commit only when every call returned empty text.
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Namespace capadatos.samm_datos
<Serializable()>
Public Class gen_localizacion_itemDocumento
    ''' <summary>
    ''' Public a_ fields are the values callers edit and the values every write procedure sends. The
    ''' paired m_ fields below are compared with them in f_strActualizar.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_localizacion_itemDocumento As String = ""
    Public a_int_id_localizacion As Integer = 0
    Public a_str_localizacion_aux As String = ""
    Public a_int_id_itemDocumento As Integer = 0
    Public a_str_itemDocumento_aux As String = ""
    Public a_int_cantidad As Integer = 0
    ''' <summary>
    ''' Only the loading constructor fills these snapshots. Neither f_strInsertar nor
    ''' f_strActualizar refreshes them, so an a_ value that still differs from its snapshot is sent
    ''' again on every later update.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_localizacion_itemDocumento As String = ""
    Private m_int_id_localizacion As Integer = 0
    Private m_str_localizacion_aux As String = ""
    Private m_int_id_itemDocumento As Integer = 0
    Private m_str_itemDocumento_aux As String = ""
    Private m_int_cantidad As Integer = 0
    ''' <summary>
    ''' uid and eid are set only by the loading constructor or by f_strInsertar, and are read
    ''' through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on every write, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Excluded from serialization, so it is Nothing after deserialization. Only f_strInsertar
    ''' creates it again when it is missing.
    ''' </summary>
    <NonSerialized()>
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
    ''' Builds an empty record for insertion. No database read happens, so every a_ and m_ field
    ''' keeps its default and a_int_id stays 0.
    ''' </summary>
    Sub New(p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one record by id through reg_gen_localizacion_itemDocumento. Only the first row is
    ''' read. Each column is copied into both its a_ field and its m_ snapshot only when it is not
    ''' DBNull, so null or missing rows leave the defaults in place. Any failure is rethrown with
    ''' the class name as prefix.
    ''' </summary>
    Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_dtrgen_localizacion_itemDocumento As SqlDataReader = Nothing
        Dim l_cmd As DbCommand = m_db.GetSqlStringCommand("reg_gen_localizacion_itemDocumento")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, p_id)
        Try
            l_dtrgen_localizacion_itemDocumento = m_db.ExecuteReader(l_cmd)
            If l_dtrgen_localizacion_itemDocumento.Read Then
                ' DBNull is detected by comparing the value's runtime type name as text. A match
                ' skips the assignment and keeps the field's default.
                If l_dtrgen_localizacion_itemDocumento.Item("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = l_dtrgen_localizacion_itemDocumento.Item("id")
                    m_int_id = a_int_id
                End If
                If l_dtrgen_localizacion_itemDocumento.Item("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = l_dtrgen_localizacion_itemDocumento.Item("uid")
                End If
                If l_dtrgen_localizacion_itemDocumento.Item("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = l_dtrgen_localizacion_itemDocumento.Item("eid")
                End If
                If l_dtrgen_localizacion_itemDocumento.Item("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = l_dtrgen_localizacion_itemDocumento.Item("active")
                    m_bol_active = a_bol_active
                End If
                If l_dtrgen_localizacion_itemDocumento.Item("localizacion_itemDocumento").GetType().ToString <> "System.DBNull" Then
                    a_str_localizacion_itemDocumento = l_dtrgen_localizacion_itemDocumento.Item("localizacion_itemDocumento")
                    m_str_localizacion_itemDocumento = a_str_localizacion_itemDocumento
                End If
                If l_dtrgen_localizacion_itemDocumento.Item("id_localizacion").GetType().ToString <> "System.DBNull" Then
                    a_int_id_localizacion = l_dtrgen_localizacion_itemDocumento.Item("id_localizacion")
                    m_int_id_localizacion = a_int_id_localizacion
                End If
                If l_dtrgen_localizacion_itemDocumento.Item("id_itemDocumento").GetType().ToString <> "System.DBNull" Then
                    a_int_id_itemDocumento = l_dtrgen_localizacion_itemDocumento.Item("id_itemDocumento")
                    m_int_id_itemDocumento = a_int_id_itemDocumento
                End If
                If l_dtrgen_localizacion_itemDocumento.Item("cantidad").GetType().ToString <> "System.DBNull" Then
                    a_int_cantidad = l_dtrgen_localizacion_itemDocumento.Item("cantidad")
                    m_int_cantidad = a_int_cantidad
                End If
            End If
        Catch ex As Exception
            ' Closing the reader here happens before the exception is rethrown. The Finally block
            ' checks IsClosed, so the reader is never closed twice.
            If l_dtrgen_localizacion_itemDocumento IsNot Nothing Then
                If l_dtrgen_localizacion_itemDocumento.IsClosed = False Then
                    l_dtrgen_localizacion_itemDocumento.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If l_dtrgen_localizacion_itemDocumento IsNot Nothing Then
                If l_dtrgen_localizacion_itemDocumento.IsClosed = False Then
                    l_dtrgen_localizacion_itemDocumento.Close()
                End If
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
        Dim l_int_records As Integer
        Dim l_str_resultado As String = ""
        Dim l_cmd As DbCommand = m_db.GetSqlStringCommand("upd_gen_localizacion_itemDocumento")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(l_cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_localizacion_itemDocumento <> m_str_localizacion_itemDocumento Then
            m_db.AddInParameter(l_cmd, "@p_localizacion_itemDocumento", DbType.String, a_str_localizacion_itemDocumento)
        End If
        If a_int_id_localizacion <> m_int_id_localizacion Then
            m_db.AddInParameter(l_cmd, "@p_id_localizacion", DbType.Int32, a_int_id_localizacion)
        End If
        If a_int_id_itemDocumento <> m_int_id_itemDocumento Then
            m_db.AddInParameter(l_cmd, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
        End If
        If a_int_cantidad <> m_int_cantidad Then
            m_db.AddInParameter(l_cmd, "@p_cantidad", DbType.Int32, a_int_cantidad)
        End If
        m_db.AddInParameter(l_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a caller-supplied transaction, the command runs on that transaction's
            ' connection. Without one, the Database object runs the command on its own connection.
            If p_trn IsNot Nothing Then
                l_int_records = m_db.ExecuteNonQuery(l_cmd, p_trn)
            Else
                l_int_records = m_db.ExecuteNonQuery(l_cmd)
            End If
        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try
        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Records uid and eid on the object, then inserts every a_ value except active and a_int_id.
    ''' On success, the "id" column of the first returned row becomes a_int_id. The result is empty
    ''' text on success, a fixed message when no row comes back, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
        ' Recreates the database object when it is Nothing, for example on an instance rebuilt by
        ' deserialization.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim l_dtr_reader As SqlDataReader = Nothing
        Dim comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_localizacion_itemDocumento")
        Dim ls_resultado As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(comando, "@p_localizacion_itemDocumento", DbType.String, a_str_localizacion_itemDocumento)
        m_db.AddInParameter(comando, "@p_id_localizacion", DbType.Int32, a_int_id_localizacion)
        m_db.AddInParameter(comando, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
        m_db.AddInParameter(comando, "@p_cantidad", DbType.Int32, a_int_cantidad)
        ' The same user id is recorded as both creator and modifier of the new row.
        m_db.AddInParameter(comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                l_dtr_reader = m_db.ExecuteReader(comando, p_trn)
            Else
                l_dtr_reader = m_db.ExecuteReader(comando)
            End If
            If l_dtr_reader.Read Then
                a_int_id = l_dtr_reader("id")
            Else
                ls_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            ls_resultado = ex.Message
        Finally
            If l_dtr_reader IsNot Nothing Then
                If l_dtr_reader.IsClosed = False Then
                    l_dtr_reader.Close()
                End If
            End If
        End Try
        Return ls_resultado
    End Function
    ''' <summary>
    ''' Writes a_bol_active as the active flag of the row a_int_id. The sync methods below call it
    ''' repeatedly after changing those two fields. Failures are returned as text prefixed with the
    ''' class name.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
        Dim l_int_records As Integer
        Dim l_str_resultado As String = ""
        Dim l_cmd As DbCommand = m_db.GetSqlStringCommand("act_gen_localizacion_itemDocumento")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                l_int_records = m_db.ExecuteNonQuery(l_cmd, p_trn)
            Else
                l_int_records = m_db.ExecuteNonQuery(l_cmd)
            End If
        Catch ex As Exception
            l_str_resultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and flag as strings and builds its own
    ''' Database object. CInt runs before the Try, so a non-numeric id throws instead of returning
    ''' text.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
        Dim l_int_records As Integer
        Dim l_str_resultado As String = ""
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_cmd As DbCommand = l_db.GetSqlStringCommand("act_gen_localizacion_itemDocumento")
        l_cmd.CommandType = CommandType.StoredProcedure
        l_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" gives False. Any other text, including "1", "false" or empty
        ' text, gives True.
        l_db.AddInParameter(l_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                l_int_records = l_db.ExecuteNonQuery(l_cmd, p_trn)
            Else
                l_int_records = l_db.ExecuteNonQuery(l_cmd)
            End If
        Catch ex As Exception
            l_str_resultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return l_str_resultado
    End Function
    Public Shared Function f_dttgen_localizacion_itemDocumentos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand

        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_gen_localizacion_itemDocumentos")
        Else
            cmd = db.GetSqlStringCommand("sel_gen_localizacion_itemDocumentos_m")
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
            ds.Tables(0).TableName = "gen_localizacion_itemDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttgen_localizacion_itemDocumentos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure selection by eid as the filtered query above, but with no filter, order or
    ''' field parameters. It returns the first table renamed to the class name.
    ''' </summary>
    Public Shared Function f_dttListagen_localizacion_itemDocumentos(p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand

        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_gen_localizacion_itemDocumentos")
        Else
            cmd = db.GetSqlStringCommand("lis_gen_localizacion_itemDocumentos_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        Try
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "gen_localizacion_itemDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListagen_localizacion_itemDocumentos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads the display names for the linked location and item into the two _aux fields by
    ''' a_int_id. They are set only when exactly one table with exactly one row comes back, and left
    ''' unchanged otherwise.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dts_datos As New DataSet
        Dim cmd As DbCommand

        cmd = m_db.GetSqlStringCommand("reg_gen_localizacion_itemDocumento_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            l_dts_datos = m_db.ExecuteDataSet(cmd)
            If l_dts_datos.Tables.Count = 1 Then
                If l_dts_datos.Tables(0).Rows.Count = 1 Then
                    a_str_localizacion_aux = l_dts_datos.Tables(0).Rows(0).Item("localizacion")
                    a_str_itemDocumento_aux = l_dts_datos.Tables(0).Rows(0).Item("itemDocumento")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Makes the active item links of one location match the given item ids, inside its own
    ''' connection and transaction. Every existing link is first set inactive. Each requested id
    ''' then reactivates its existing row or inserts a new one. For example, existing items 3 and 5
    ''' with a request for 5 and 8 leave 3 inactive, reactivate 5 and insert 8. The result is empty
    ''' text after a commit, otherwise the collected messages.
    ''' </summary>
    Public Function f_str_actualizarXlocalizacion(ByVal itemDocumento() As Integer, ByVal p_int_idlocalizacion As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim db_connection As DbConnection
        Dim trn As DbTransaction
        Dim l_str_error As String = ""
        db_connection = m_db.CreateConnection()
        Using (db_connection)
            db_connection.Open()
            trn = db_connection.BeginTransaction
            Try
                ' The filter text is built by concatenating the location id. This read runs on a
                ' separate Database object outside trn, before any change is made.
                Dim ldt_localizacion_itemDocumentos As DataTable = f_dttgen_localizacion_itemDocumentos("[id_localizacion]=" & p_int_idlocalizacion, "", "id,[id_itemDocumento],active", p_str_eid)
                'Inactiva todas los itemDocumentos relacionados que ya no se usan
                a_bol_active = False

                ' Each pass overwrites a_int_id on this object, so after the method the object's
                ' a_ fields hold whatever the last step processed, not the record it was loaded
                ' with.
                For Each p_ldr As DataRow In ldt_localizacion_itemDocumentos.Rows
                    ' 1. Inactiva todas las relaciones registradas en la base de datos
                    a_int_id = p_ldr.Item("id")
                    ' f_strActivar returns failures as text instead of throwing. Those messages
                    ' pile up here and are checked before the commit below.
                    l_str_error = l_str_error + f_strActivar(trn)
                Next

                ' The table read at the start is never refreshed. A requested id that appears
                ' twice and has no existing row is therefore inserted once per occurrence.
                For Each l_int_itemDocumento As Integer In itemDocumento
                    'Si la relacion a insertar no existe
                    a_bol_active = False
                    ' a_bol_active doubles as a found flag. It stays False when no existing row
                    ' matches this id, which sends the id to the insert below.
                    For Each l_ldr_itemDocumento In ldt_localizacion_itemDocumentos.Rows
                        ' Si Existe la relacion, activa el registro
                        If l_int_itemDocumento = CType(l_ldr_itemDocumento, DataRow).Item("id_itemDocumento") Then
                            a_bol_active = True
                            a_int_id = CType(l_ldr_itemDocumento, DataRow).Item("id")
                            l_str_error = l_str_error + f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' 3. Inserta la nueva relacion
                    If a_bol_active = False Then
                        ' Insertion reads location, item and quantity from the a_ fields, so
                        ' a_int_cantidad keeps whatever value the object already held.
                        a_int_id_localizacion = p_int_idlocalizacion
                        a_int_id_itemDocumento = l_int_itemDocumento
                        l_str_error = l_str_error + f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' The commit runs only when the calls above returned no messages. Otherwise the
                ' changes are rolled back.
                If l_str_error = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' The rollback sits in its own Try so that a failing rollback adds its type and
                ' message to the returned text instead of escaping.
                Try
                    trn.Rollback()
                    l_str_error = l_str_error + ex.Message
                Catch ex2 As Exception
                    l_str_error = l_str_error & "Rollback Exception Type: " & ex2.GetType().ToString() & " - Message: " & ex2.Message
                End Try
            Finally
                ' Closing in Finally ends the connection on every path. The Using block also
                ' disposes it afterwards.
                db_connection.Close()
            End Try
        End Using
        Return l_str_error
    End Function
    ''' <summary>
    ''' Mirror of f_str_actualizarXlocalizacion with the roles swapped. It makes the active location
    ''' links of one item match the given location ids, first deactivating every existing link, then
    ''' reactivating matches or inserting new rows in one transaction.
    ''' </summary>
    Public Function f_str_actualizarXitemDocumento(ByVal localizacion() As Integer, ByVal p_int_iditemDocumento As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim db_connection As DbConnection
        Dim trn As DbTransaction
        Dim l_str_error As String = ""

        db_connection = m_db.CreateConnection()
        Using (db_connection)
            db_connection.Open()
            trn = db_connection.BeginTransaction
            Try
                ' The filter concatenates the item id and selects id, location and active. As
                ' above, this read runs outside trn before any change.
                Dim ldt_localizacion_itemDocumentos As DataTable = f_dttgen_localizacion_itemDocumentos("[id_itemDocumento]=" & p_int_iditemDocumento, "", "id,[id_localizacion],active", p_str_eid)
                'Inactiva todos los itemDocumentos relacionados que ya no se usan
                a_bol_active = False

                For Each p_ldr As DataRow In ldt_localizacion_itemDocumentos.Rows
                    ' 1. Inactiva todas las relaciones existentes en la base de datos
                    a_int_id = p_ldr.Item("id")
                    l_str_error = l_str_error + f_strActivar(trn)
                Next

                ' As in the location version, a repeated location id with no existing row is
                ' inserted once per occurrence, because the initial table is not updated.
                For Each l_int_localizacion As Integer In localizacion
                    'Si la relacion a insertar no existe
                    a_bol_active = False
                    For Each l_drw_localizacion In ldt_localizacion_itemDocumentos.Rows
                        ' Si la relacion existe se activa el registro.
                        If l_int_localizacion = CType(l_drw_localizacion, DataRow).Item("id_localizacion") Then
                            a_bol_active = True
                            a_int_id = CType(l_drw_localizacion, DataRow).Item("id")
                            l_str_error = l_str_error + f_strActivar(trn)
                            Exit For
                        End If
                    Next

                    ' 3. Inserta la nueva relacion
                    If a_bol_active = False Then
                        ' Both link ids come from this loop. Quantity and text columns for the
                        ' insert come from whatever the object's a_ fields already hold.
                        a_int_id_itemDocumento = p_int_iditemDocumento
                        a_int_id_localizacion = l_int_localizacion
                        l_str_error = l_str_error + f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Any non-empty message from the deactivations, reactivations or inserts rolls
                ' back all of them together.
                If l_str_error = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                Try
                    trn.Rollback()
                    l_str_error = l_str_error + ex.Message
                Catch ex2 As Exception
                    l_str_error = l_str_error & "Rollback Exception Type: " & ex2.GetType().ToString() & " - Message: " & ex2.Message
                End Try
            Finally
                db_connection.Close()
            End Try
        End Using
        Return l_str_error
    End Function
End Class
End Namespace
