' Maps one link row joining a documento, a catalogo tempario and an item documento to a
' serializable object, and runs stored procedures through the Enterprise Library Database to load,
' insert, update, activate and list such rows. Public a_ fields hold the values a caller edits,
' while private m_ fields keep the values as loaded, so an update sends only the columns that
' changed. The id constructor loads a row, f_strInsertar stores the new id in a_int_id, and
' f_strActivar writes a_bol_active for a_int_id. The two sync methods use these inside one
' transaction to deactivate every existing link on one side, then reactivate or insert one per
' requested id. Most write methods return error text, with an empty string meaning success; the
' constructor, the list functions and f_str_enlazarAuxiliares throw instead.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports capadatos

Namespace capadatos.samm_datos

    ''' <summary>
    ''' Marked Serializable so instances can be stored or passed by value; everything but the
    ''' connection travels with the object.
    ''' </summary>
    <Serializable()> Public Class doc_documento_catalogo_tempario


        ''' <summary>
        ''' Working values read and written by callers and by the sync methods; the three _aux
        ''' strings are filled only by f_str_enlazarAuxiliares and are never sent by any write.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_documento_catalogo_tempario As String = ""
        Public a_int_id_catalogo_tempario As Integer = 0
        Public a_str_catalogo_tempario_aux As String = ""
        Public a_int_id_documento As Integer = 0
        Public a_str_documento_aux As String = ""
        Public a_int_id_itemDocumento As Integer = 0
        Public a_str_itemDocumento_aux As String = ""

        ''' <summary>
        ''' Snapshot of the loaded row, set only by the id constructor; f_strActualizar compares
        ''' each a_ field against its m_ twin. Neither insert nor update refreshes these, so after
        ''' f_strInsertar they stay at their defaults and a later update on the same instance sends
        ''' every field that differs from those defaults.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_documento_catalogo_tempario As String = ""
        Private m_int_id_catalogo_tempario As Integer = 0
        Private m_str_catalogo_tempario_aux As String = ""
        Private m_int_id_documento As Integer = 0
        Private m_str_documento_aux As String = ""
        Private m_int_id_itemDocumento As Integer = 0
        Private m_str_itemDocumento_aux As String = ""


        ''' <summary>
        ''' uid and eid come from the loaded row or from f_strInsertar's arguments; the user id
        ''' comes from the constructor and is sent as the modifying user on every write, and also as
        ''' the creating user on insert.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Not serialized, so a deserialized instance has no connection. f_strInsertar,
        ''' f_strActualizar, f_strActivar and the two sync methods rebuild it when it is Nothing.
        ''' </summary>
        <NonSerialized>
        Private m_db As Database

        ''' <summary>
        ''' Read-only access to the identifiers held in the private fields above.
        ''' </summary>
        Function f_str_getUid() As String
            Return m_str_uid
        End Function
        Function f_str_getEid() As String
            Return m_str_eid
        End Function
        Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Builds an empty instance for a new record: only the connection and the user id are set,
        ''' and every a_ field keeps its default until the caller fills it.
        ''' </summary>
        Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads the row with the given id through reg_doc_documento_catalogo_tempario, reading
        ''' only the first row returned. If no row comes back nothing is set, so a_int_id stays 0
        ''' and the caller can test it to detect a missing record.
        ''' </summary>
        Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            Dim dr As SqlDataReader = Nothing
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim cmd_select As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_catalogo_tempario")
            cmd_select.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmd_select, "@p_id", DbType.Int32, p_id)
            Try
                dr = m_db.ExecuteReader(cmd_select)
                If dr.Read() Then
                    ' Each column is tested for DBNull by its type name before casting; a null
                    ' column leaves both the a_ and m_ fields at their defaults instead of
                    ' throwing.
                    If dr.Item("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = CType(dr.Item("id"), Integer)
                        m_int_id = a_int_id
                    End If
                    If dr.Item("uid").GetType().ToString() <> "System.DBNull" Then
                        m_str_uid = CType(dr.Item("uid"), String)
                    End If
                    If dr.Item("eid").GetType().ToString() <> "System.DBNull" Then
                        m_str_eid = CType(dr.Item("eid"), String)
                    End If

                    If dr.Item("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = CType(dr.Item("active"), Boolean)
                        m_bol_active = a_bol_active
                    End If
                    ' These two columns are read with a dot in their names, while the parameters
                    ' sent by the write methods use an underscore; the reader names must match the
                    ' result set of the procedure exactly.
                    If dr.Item("documento_catalogo.tempario").GetType().ToString() <> "System.DBNull" Then
                        a_str_documento_catalogo_tempario = CType(dr.Item("documento_catalogo.tempario"), String)
                        m_str_documento_catalogo_tempario = a_str_documento_catalogo_tempario
                    End If
                    If dr.Item("id_catalogo.tempario").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_catalogo_tempario = CType(dr.Item("id_catalogo.tempario"), Integer)
                        m_int_id_catalogo_tempario = a_int_id_catalogo_tempario
                    End If
                    If dr.Item("id_documento").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_documento = CType(dr.Item("id_documento"), Integer)
                        m_int_id_documento = a_int_id_documento
                    End If
                    If dr.Item("id_itemDocumento").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_itemDocumento = CType(dr.Item("id_itemDocumento"), Integer)
                        m_int_id_itemDocumento = a_int_id_itemDocumento
                    End If

                End If
            Catch ex As Exception
                ' The reader is closed before the wrapped exception is raised, and the Finally
                ' block checks IsClosed so the second close is skipped; only the original message
                ' survives, prefixed with the type name.
                If (Not dr Is Nothing) Then If (Not dr.IsClosed) Then dr.Close()
                Throw New Exception(Me.GetType().Name + "- New   : " & ex.Message)
            Finally
                If (Not dr Is Nothing) Then If (Not dr.IsClosed) Then dr.Close()
            End Try
        End Sub
        Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim rowsAffected As Integer
            Dim ls_str_Err As String = ""
            Dim cmd_update As Common.DbCommand

            cmd_update = m_db.GetSqlStringCommand("upd_doc_documento_catalogo_tempario")
            cmd_update.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_update, "@p_id", DbType.Int32, a_int_id)

            If a_bol_active <> m_bol_active Then m_db.AddInParameter(cmd_update, "@p_active", DbType.Boolean, a_bol_active)
            If a_str_documento_catalogo_tempario <> m_str_documento_catalogo_tempario Then m_db.AddInParameter(cmd_update, "@p_documento_catalogo_tempario", DbType.String, a_str_documento_catalogo_tempario)
            If a_int_id_catalogo_tempario <> m_int_id_catalogo_tempario Then m_db.AddInParameter(cmd_update, "@p_id_catalogo_tempario", DbType.Int32, a_int_id_catalogo_tempario)
            If a_int_id_documento <> m_int_id_documento Then m_db.AddInParameter(cmd_update, "@p_id_documento", DbType.Int32, a_int_id_documento)
            If a_int_id_itemDocumento <> m_int_id_itemDocumento Then m_db.AddInParameter(cmd_update, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
            m_db.AddInParameter(cmd_update, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' With a transaction the command runs on that transaction's connection; without
                ' one the Database object opens and closes its own connection for this single
                ' call.
                If p_trn IsNot Nothing Then
                    rowsAffected = m_db.ExecuteNonQuery(cmd_update, p_trn)
                Else
                    rowsAffected = m_db.ExecuteNonQuery(cmd_update)
                End If
            Catch ex As Exception
                ls_str_Err = ex.Message
            End Try
            Return ls_str_Err
        End Function
        ''' <summary>
        ''' Inserts a new row from the a_ values and the given uid and eid, and reads the new id
        ''' into a_int_id. The active flag is not sent, so a new row's active state is whatever the
        ''' procedure sets. uid and eid are stored in the m_ fields before execution, so they remain
        ''' set even when the insert fails.
        ''' </summary>
        Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dr As SqlDataReader = Nothing
            Dim cmd_insert As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_catalogo_tempario")
            Dim ls_str_Err As String = ""

            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            cmd_insert.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd_insert, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmd_insert, "@p_eid", DbType.String, m_str_eid)

            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario", DbType.String, a_str_documento_catalogo_tempario)
            m_db.AddInParameter(cmd_insert, "@p_id_catalogo_tempario", DbType.Int32, a_int_id_catalogo_tempario)
            m_db.AddInParameter(cmd_insert, "@p_id_documento", DbType.Int32, a_int_id_documento)
            m_db.AddInParameter(cmd_insert, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
            m_db.AddInParameter(cmd_insert, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd_insert, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    dr = m_db.ExecuteReader(cmd_insert, p_trn)
                Else
                    dr = m_db.ExecuteReader(cmd_insert)
                End If
                ' The procedure must return a row with an id column; an empty result is reported
                ' as an error string rather than an exception.
                If dr.Read() Then
                    a_int_id = CType(dr.Item("id"), Integer)
                Else
                    ls_str_Err = "No se insertó el registro"
                End If
            Catch ex As Exception
                ls_str_Err = ex.Message
            Finally
                ' Closing the reader here also frees the transaction's connection, which the sync
                ' methods reuse for the next command in their loop.
                If (Not dr Is Nothing) Then If (Not dr.IsClosed) Then dr.Close()
            End Try
            Return ls_str_Err
        End Function
        ''' <summary>
        ''' Writes a_bol_active as the active flag of row a_int_id; the sync methods set both fields
        ''' before each call, and errors are prefixed with the type and method name.
        ''' </summary>
        Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim rowsAffected As Integer
            Dim ls_str_Err As String = ""
            Dim cmd_select As Common.DbCommand

            cmd_select = m_db.GetSqlStringCommand("act_doc_documento_catalogo_tempario")
            cmd_select.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_select, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(cmd_select, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmd_select, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    rowsAffected = m_db.ExecuteNonQuery(cmd_select, p_trn)
                Else
                    rowsAffected = m_db.ExecuteNonQuery(cmd_select)
                End If
            Catch ex As Exception
                ls_str_Err = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return ls_str_Err
        End Function
        ''' <summary>
        ''' Shared variant taking id and flag as strings, for callers without an instance. The id is
        ''' converted before the Try block, so a non-numeric string raises an exception to the
        ''' caller instead of returning error text.
        ''' </summary>
        Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim rowsAffected As Integer
            Dim ls_str_Err As String = ""
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim cmd As Common.DbCommand = db.GetSqlStringCommand("act_doc_documento_catalogo_tempario")
            cmd.CommandType = CommandType.StoredProcedure
            db.AddInParameter(cmd, "@p_id", DbType.Int32, CType(p_int_id, Integer))
            ' Only the exact string "0" means inactive; anything else, including "", "false" or
            ' "False", becomes True. Example: p_bol_active = "false" activates the row.
            db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    rowsAffected = db.ExecuteNonQuery(cmd, p_trn)
                Else
                    rowsAffected = db.ExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                ls_str_Err = " - f_strActivarXID : " + ex.Message
            End Try
            Return ls_str_Err
        End Function

        Shared Function f_dttdoc_documento_catalogo_temparios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim oDS_res As DataSet = New DataSet
            Dim dbCommand As Common.DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            If p_str_eid = "" Then
                dbCommand = db.GetSqlStringCommand("sel_doc_documento_catalogo_temparios")
            Else
                dbCommand = db.GetSqlStringCommand("sel_doc_documento_catalogo_temparios_m")
                db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            ' The filter text is passed as is to the procedure; the sync methods build it as a
            ' column condition such as "[id_documento]=5".
            If Not p_str_filtro = "" Then
                db.AddInParameter(dbCommand, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If Not p_str_orden = "" Then
                db.AddInParameter(dbCommand, "@p_orden", DbType.String, p_str_orden)
            End If
            If Not p_str_campos = "" Then
                db.AddInParameter(dbCommand, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                oDS_res = db.ExecuteDataSet(dbCommand)
                ' The returned table is renamed with a dot in its name, while
                ' f_dttListadoc_documento_catalogo_temparios names its table with an underscore.
                oDS_res.Tables(0).TableName = "doc_documento_catalogo.tempario"
                Return oDS_res.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttdoc_documento_catalogo.temparios : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Same pattern as the select above, but with no filter, order or field list: only the eid
        ''' decides between the plain and the _m list procedure.
        ''' </summary>
        Shared Function f_dttListadoc_documento_catalogo_temparios(ByVal p_str_eid As String) As DataTable
            Dim oDS_res As DataSet = New DataSet
            Dim dbCommand As Common.DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

            If p_str_eid = "" Then
                dbCommand = db.GetSqlStringCommand("lis_doc_documento_catalogo_temparios")
            Else
                dbCommand = db.GetSqlStringCommand("lis_doc_documento_catalogo_temparios_m")
                db.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            dbCommand.CommandType = CommandType.StoredProcedure
            Try
                oDS_res = db.ExecuteDataSet(dbCommand)
                oDS_res.Tables(0).TableName = "doc_documento_catalogo_tempario"
                Return oDS_res.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_documento_catalogo.temparios : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Fills the three _aux description fields for a_int_id, and only when the procedure
        ''' returns exactly one table with exactly one row; any other shape leaves them unchanged.
        ''' It uses m_db directly, so it needs an instance built by a constructor rather than one
        ''' just deserialized.
        ''' </summary>
        Sub f_str_enlazarAuxiliares()
            Dim oDS_res As New DataSet
            Dim cmd_enlazar As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_catalogo_tempario_aux")
            cmd_enlazar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_enlazar, "@p_id", DbType.Int32, a_int_id)

            Try
                oDS_res = m_db.ExecuteDataSet(cmd_enlazar)
                If oDS_res.Tables.Count = 1 Then
                    If oDS_res.Tables(0).Rows.Count = 1 Then
                        ' CType of a DBNull column to String throws, so a null description ends in
                        ' the wrapped exception below rather than an empty string.
                        a_str_catalogo_tempario_aux = CType(oDS_res.Tables(0).Rows(0).Item("catalogo_tempario"), String)
                        a_str_documento_aux = CType(oDS_res.Tables(0).Rows(0).Item("documento"), String)
                        a_str_itemDocumento_aux = CType(oDS_res.Tables(0).Rows(0).Item("itemDocumento"), String)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Runs ins_doc_documento_catalogo_tempario_aux with a uid and six descriptive values, and
        ''' takes no transaction. Unlike the other write methods, success returns non-empty text:
        ''' the v_count value described below.
        ''' </summary>
        Function f_strActualizar_doc_documento_catalogo_tempario_aux(ByVal p_str_uid As String, ByVal p_str_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario As String, ByVal p_str_documento_catalogo_tempario_documento_documento As String, ByVal p_str_documento_catalogo_tempario_documento_documento_codigo As String, ByVal p_int_documento_catalogo_tempario_documento_documento_numero As Integer, ByVal p_str_documento_catalogo_tempario_itemDocumento_itemDocumento As String, ByVal p_str_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo As String) As String
            Dim oDS_res As New DataSet
            Dim ls_str_Err As String = ""
            Dim cmd_insert As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_catalogo_tempario_aux")
            cmd_insert.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd_insert, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario", DbType.String, p_str_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_documento_documento", DbType.String, p_str_documento_catalogo_tempario_documento_documento)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_documento_documento_codigo", DbType.String, p_str_documento_catalogo_tempario_documento_documento_codigo)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_documento_documento_numero", DbType.Int32, p_int_documento_catalogo_tempario_documento_documento_numero)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_itemDocumento_itemDocumento", DbType.String, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo", DbType.String, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo)

            Try
                oDS_res = m_db.ExecuteDataSet(cmd_insert)
                ' Reads v_count from the first row of the last result table. Example: three result
                ' sets whose last holds v_count 1 give "1"; an empty last table makes Rows(0)
                ' throw, and that message is returned instead.
                ls_str_Err = CType(oDS_res.Tables(oDS_res.Tables.Count - 1).Rows(0).Item("v_count"), String)
                oDS_res.Dispose()
            Catch ex As Exception
                ls_str_Err = ex.Message
            End Try

            Return ls_str_Err
        End Function
        ''' <summary>
        ''' Sends the same procedure and the same parameters as
        ''' f_strActualizar_doc_documento_catalogo_tempario_aux, so both return v_count in the same
        ''' way.
        ''' </summary>
        Function f_strInsertar_doc_documento_catalogo_tempario_aux(ByVal p_str_uid As String, ByVal p_str_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario As String, ByVal p_str_documento_catalogo_tempario_documento_documento As String, ByVal p_str_documento_catalogo_tempario_documento_documento_codigo As String, ByVal p_int_documento_catalogo_tempario_documento_documento_numero As Integer, ByVal p_str_documento_catalogo_tempario_itemDocumento_itemDocumento As String, ByVal p_str_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo As String) As String
            Dim oDS_res As New DataSet
            Dim ls_str_Err As String = ""
            Dim cmd_insert As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_catalogo_tempario_aux")
            cmd_insert.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd_insert, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario", DbType.String, p_str_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_documento_documento", DbType.String, p_str_documento_catalogo_tempario_documento_documento)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_documento_documento_codigo", DbType.String, p_str_documento_catalogo_tempario_documento_documento_codigo)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_documento_documento_numero", DbType.Int32, p_int_documento_catalogo_tempario_documento_documento_numero)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_itemDocumento_itemDocumento", DbType.String, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento)
            m_db.AddInParameter(cmd_insert, "@p_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo", DbType.String, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo)

            Try
                oDS_res = m_db.ExecuteDataSet(cmd_insert)
                ls_str_Err = CType(oDS_res.Tables(oDS_res.Tables.Count - 1).Rows(0).Item("v_count"), String)
                oDS_res.Dispose()
            Catch ex As Exception
                ls_str_Err = ex.Message
            End Try

            Return ls_str_Err
        End Function
        ''' <summary>
        ''' Makes the active links of one document match the catalogo tempario ids in the array,
        ''' inside one transaction on a connection opened here. Each write shares this instance's a_
        ''' fields, so they hold the last processed row's values afterwards. An empty array simply
        ''' deactivates every existing link of the document.
        ''' </summary>
        Function f_str_actualizarXdocumento(ByVal catalogo_tempario() As Integer, ByVal p_int_iddocumento As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim ls_str_Err As String = ""
            Dim dbConnection As DbConnection
            Dim dbTransaction As DbTransaction
            dbConnection = m_db.CreateConnection

            Using dbConnection
                dbConnection.Open()
                dbTransaction = dbConnection.BeginTransaction()
                Try
                    Dim dt_DocumentoCatalogo_tempario As DataTable
                    ' The current links are read through the shared list function, which opens its
                    ' own connection outside the transaction, so it reflects only committed data.
                    dt_DocumentoCatalogo_tempario = f_dttdoc_documento_catalogo_temparios("[id_documento]=" & p_int_iddocumento, "", "id,[id_catalogo.tempario],active", p_str_eid)

                    ' First pass: every existing link of the document is set inactive, so any id
                    ' not in the array ends up inactive.
                    a_bol_active = False
                    For Each r As DataRow In dt_DocumentoCatalogo_tempario.Rows
                        a_int_id = CType(r.Item("id"), Integer)
                        ' Errors from f_strActivar and f_strInsertar come back as text and do not
                        ' stop the loop; any error text or an exception raised in this block
                        ' causes the rollback instead of the commit.
                        ls_str_Err += f_strActivar(dbTransaction)
                    Next
                    ' Second pass: an existing row with the same catalogo tempario id is
                    ' reactivated, otherwise a new row is inserted. Example: existing catalogs {3,
                    ' 8} and array {8, 9} leave 3 inactive, reactivate 8 and insert 9. The table
                    ' is not refreshed, so an id listed twice and not yet linked is inserted
                    ' twice.
                    For Each i As Integer In catalogo_tempario
                        a_bol_active = False
                        For Each r As DataRow In dt_DocumentoCatalogo_tempario.Rows
                            ' Compares the integer with the row's Object value through late
                            ' binding; the column is read by the dotted name requested in the
                            ' field list above.
                            If i = r.Item("id_catalogo.tempario") Then
                                a_bol_active = True
                                a_int_id = CType(r.Item("id"), Integer)
                                ls_str_Err += f_strActivar(dbTransaction)
                                Exit For
                            End If
                        Next
                        ' a_bol_active also serves as the found flag; it stays False only when no
                        ' existing row matched, and f_strInsertar does not send it anyway.
                        If Not a_bol_active Then
                            a_int_id_documento = p_int_iddocumento
                            a_int_id_catalogo_tempario = i
                            ' f_strInsertar overwrites a_int_id with the new id, and
                            ' a_int_id_itemDocumento goes out with whatever value the instance
                            ' already holds.
                            ls_str_Err += f_strInsertar(p_str_uid, p_str_eid, dbTransaction)
                        End If
                    Next
                    ' The transaction commits only when no step produced error text; any message,
                    ' even from one row, rolls back every deactivation and insert.
                    If ls_str_Err = "" Then
                        dbTransaction.Commit()
                    Else
                        dbTransaction.Rollback()
                    End If
                Catch ex As Exception
                    ' A rollback can itself fail, so its exception type and message are appended
                    ' to the error text instead of replacing the original message.
                    Try
                        dbTransaction.Rollback()
                        ls_str_Err += ex.Message
                    Catch exRollback As Exception
                        ls_str_Err += "Rollback Exception Type: " & exRollback.GetType().ToString()
                        ls_str_Err += " - Message: " + exRollback.Message
                    End Try
                Finally
                    ' Closing here and disposing at the end of the Using block both run whether
                    ' the work committed, rolled back or threw.
                    dbConnection.Close()
                End Try
            End Using

            ' Returns the concatenated error texts of every step; an empty string means everything
            ' was committed.
            Return ls_str_Err
        End Function
        ''' <summary>
        ''' Mirror of f_str_actualizarXdocumento with the roles swapped: makes the active links of
        ''' one catalogo tempario match the documento ids in the array, using the same deactivate,
        ''' reactivate or insert passes in one transaction.
        ''' </summary>
        Function f_str_actualizarXcatalogo_tempario(ByVal documento() As Integer, ByVal p_int_idcatalogo_tempario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim ls_str_Err As String = ""
            Dim dbConnection As DbConnection
            Dim dbTransaction As DbTransaction
            dbConnection = m_db.CreateConnection

            Using dbConnection
                dbConnection.Open()
                dbTransaction = dbConnection.BeginTransaction()
                Try
                    Dim dt_DocumentoCatalogo_tempario As DataTable
                    ' Reads the committed links of this catalogo tempario, outside the
                    ' transaction, asking for id, id_documento and active.
                    dt_DocumentoCatalogo_tempario = f_dttdoc_documento_catalogo_temparios("[id_catalogo.tempario]=" & p_int_idcatalogo_tempario, "", "id,[id_documento],active", p_str_eid)
                    a_bol_active = False
                    For Each r As DataRow In dt_DocumentoCatalogo_tempario.Rows
                        a_int_id = CType(r.Item("id"), Integer)
                        ls_str_Err += f_strActivar(dbTransaction)
                    Next
                    ' Example: existing documents {4, 6} and array {6, 7} leave 4 inactive,
                    ' reactivate 6 and insert a link for 7, all committed together only when no
                    ' step returned error text.
                    For Each i As Integer In documento
                        a_bol_active = False
                        For Each r As DataRow In dt_DocumentoCatalogo_tempario.Rows
                            If i = r.Item("id_documento") Then
                                a_bol_active = True
                                a_int_id = CType(r.Item("id"), Integer)
                                ls_str_Err += f_strActivar(dbTransaction)
                                Exit For
                            End If
                        Next
                        If Not a_bol_active Then
                            a_int_id_catalogo_tempario = p_int_idcatalogo_tempario
                            a_int_id_documento = i
                            ' Each insert overwrites a_int_id, and the item document id goes out
                            ' unchanged from the instance, as in the document-side method.
                            ls_str_Err += f_strInsertar(p_str_uid, p_str_eid, dbTransaction)
                        End If
                    Next
                    If ls_str_Err = "" Then
                        dbTransaction.Commit()
                    Else
                        dbTransaction.Rollback()
                    End If
                Catch ex As Exception
                    Try
                        dbTransaction.Rollback()
                        ls_str_Err += ex.Message
                    Catch exRollback As Exception
                        ls_str_Err += "Rollback Exception Type: " & exRollback.GetType().ToString()
                        ls_str_Err += " - Message: " + exRollback.Message
                    End Try
                Finally
                    dbConnection.Close()
                End Try
            End Using

            Return ls_str_Err
        End Function
    End Class
End Namespace
