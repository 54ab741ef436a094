' Reads and writes one record of the doc_motivoestado table through stored procedures, using an
' Enterprise Library Database object. An instance is either loaded by id in the second constructor
' or filled by hand and saved with f_strInsertar. Its public a_ fields are then edited and written
' back with f_strActualizar or f_strActivar. Shared functions return lists as DataTables without
' needing an instance. Write methods return an empty string on success and the error text on
' failure, while read methods throw a wrapped exception. Methods keyed on a_int_id need a prior
' load or insert to have set it.
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
''' <summary>
''' Serialization skips m_db (NonSerialized), so a deserialized instance has m_db = Nothing. Only
''' f_strActualizar, f_strInsertar and f_strActivar recreate it; the other instance methods use m_db
''' as they find it.
''' </summary>
<Serializable()>
Public Class doc_motivoestado
    'atributos
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_motivoestado As String = ""
    Public a_str_motivoestado_codigo As String = ""
    Public a_int_id_estadoTipoDocumento As Integer = 0
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares; the loading constructor and the write methods never
    ''' set or send it.
    ''' </summary>
    Public a_str_estadoTipoDocumento_aux As String = ""
    ''' <summary>
    ''' The m_ fields keep the values as last loaded or updated. f_strActualizar compares the public a_ fields
    ''' against them to decide which columns to send.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_motivoestado As String = ""
    Private m_str_motivoestado_codigo As String = ""
    Private m_int_id_estadoTipoDocumento As Integer = 0
    Private m_str_estadoTipoDocumento_aux As String = ""
    ''' <summary>
    ''' uid and eid are set only by the loading constructor or by f_strInsertar. The update and
    ''' activate procedures never receive them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Comes from the constructor and is sent as the modifying user on every write; f_strInsertar
    ''' also sends it as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    <NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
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
    ''' Builds an empty object without touching the database. Both a_ and m_ keep their defaults, so
    ''' nothing counts as changed until a field is edited.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Runs reg_doc_motivoestado for p_id and reads only the first row. If no row comes back, every
    ''' field keeps its default, including a_int_id = 0. Each column is copied into both its a_ and
    ''' its m_ field, so a freshly loaded object has no pending changes for f_strActualizar.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dtr_datos As SqlDataReader = Nothing
        Dim dbcComando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_motivoestado")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)
        Try
            dtr_datos = m_db.ExecuteReader(dbcComando)
            If dtr_datos.Read = True Then
                ' A NULL column is detected by its runtime type name and skipped, so the field
                ' keeps its default; for example, a NULL motivoestado leaves "".
                If dtr_datos.Item("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = dtr_datos.Item("id")
                    m_int_id = a_int_id
                End If
                If dtr_datos.Item("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = dtr_datos.Item("uid")
                End If
                If dtr_datos.Item("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = dtr_datos.Item("eid")
                End If
                If dtr_datos.Item("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = dtr_datos.Item("active")
                    m_bol_active = a_bol_active
                End If
                If dtr_datos.Item("motivoestado").GetType.ToString <> "System.DBNull" Then
                    a_str_motivoestado = dtr_datos.Item("motivoestado")
                    m_str_motivoestado = a_str_motivoestado
                End If
                If dtr_datos.Item("motivoestado_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_motivoestado_codigo = dtr_datos.Item("motivoestado_codigo")
                    m_str_motivoestado_codigo = a_str_motivoestado_codigo
                End If
                If dtr_datos.Item("id_estadoTipoDocumento").GetType.ToString <> "System.DBNull" Then
                    a_int_id_estadoTipoDocumento = dtr_datos.Item("id_estadoTipoDocumento")
                    m_int_id_estadoTipoDocumento = a_int_id_estadoTipoDocumento
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here before rethrowing, and the Finally block below runs as
            ' well. The IsClosed checks keep the second close from acting on an already closed
            ' reader.
            If dtr_datos IsNot Nothing Then
                If Not dtr_datos.IsClosed Then dtr_datos.Close()
            End If
            ' Only the message of the original exception is carried over, prefixed with the class
            ' name.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message())
        Finally
            If dtr_datos IsNot Nothing Then
                If Not dtr_datos.IsClosed Then dtr_datos.Close()
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim rsl_int_numeroRegistrosActualizados As Integer
        Dim rsl_str_actualizar As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbcComando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_doc_motivoestado")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_motivoestado <> m_str_motivoestado Then m_db.AddInParameter(dbcComando, "@p_motivoestado", DbType.String, a_str_motivoestado)
        If a_str_motivoestado_codigo <> m_str_motivoestado_codigo Then m_db.AddInParameter(dbcComando, "@p_motivoestado_codigo", DbType.String, a_str_motivoestado_codigo)
        If a_int_id_estadoTipoDocumento <> m_int_id_estadoTipoDocumento Then m_db.AddInParameter(dbcComando, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction, the command runs on that transaction's connection and the caller
            ' decides when to commit or roll back.
            If p_trn IsNot Nothing Then
                rsl_int_numeroRegistrosActualizados = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                rsl_int_numeroRegistrosActualizados = m_db.ExecuteNonQuery(dbcComando)
            End If
            ' The snapshot is refreshed only after the command succeeds. A failed call leaves the
            ' differences in place, so a retry sends the same columns again. A second successful
            ' call with no edits sends only id and user.
            m_bol_active = a_bol_active
            m_str_motivoestado = a_str_motivoestado
            m_str_motivoestado_codigo = a_str_motivoestado_codigo
            m_int_id_estadoTipoDocumento = a_int_id_estadoTipoDocumento
        Catch ex As Exception
            rsl_str_actualizar = ex.Message
        End Try
        Return rsl_str_actualizar
    End Function
    ''' <summary>
    ''' Inserts the current a_ values and stores the new key in a_int_id from the "id" column of the
    ''' first returned row. If no row comes back, the method returns "No se insertó el registro".
    ''' a_bol_active is not sent. uid and eid are stored in the object before execution, so they
    ''' remain set even if the insert fails.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dtr_datos As SqlDataReader = Nothing
        Dim dbcComando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_motivoestado")
        Dim rsl_str_insertar As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbcComando, "@p_motivoestado", DbType.String, a_str_motivoestado)
        m_db.AddInParameter(dbcComando, "@p_motivoestado_codigo", DbType.String, a_str_motivoestado_codigo)
        m_db.AddInParameter(dbcComando, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dtr_datos = m_db.ExecuteReader(dbcComando, p_trn)
            Else
                dtr_datos = m_db.ExecuteReader(dbcComando)
            End If
            ' The m_ snapshot is not updated after an insert and keeps its defaults ("" and 0). A
            ' later f_strActualizar therefore resends every field that differs from those
            ' defaults.
            If dtr_datos.Read = True Then
                a_int_id = dtr_datos.Item("id")
            Else
                rsl_str_insertar = "No se insertó el registro"
            End If
        Catch ex As Exception
            rsl_str_insertar = ex.Message
        Finally
            If dtr_datos IsNot Nothing Then
                If Not dtr_datos.IsClosed Then dtr_datos.Close()
            End If
        End Try
        Return rsl_str_insertar
    End Function
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim rsl_int_numeroRegistrosActivados As Integer
        Dim rsl_str_activar As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbcComando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_doc_motivoestado")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                rsl_int_numeroRegistrosActivados = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                rsl_int_numeroRegistrosActivados = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            rsl_str_activar = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return rsl_str_activar
    End Function
    ''' <summary>
    ''' Shared form of f_strActivar for callers that have only the id and flag as strings, such as
    ''' grid values. It opens its own Database and needs no loaded instance.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
        Dim rsl_int_numeroRegistrosActivados As Integer
        Dim rsl_str_activar As String = ""
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbcComando As System.Data.Common.DbCommand = db.GetSqlStringCommand("act_doc_motivoestado")
        dbcComando.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id raises its conversion exception to the
        ' caller instead of returning an error string.
        db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" deactivates. Any other value, for example "1" or "", is sent
        ' as True.
        db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                rsl_int_numeroRegistrosActivados = db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                rsl_int_numeroRegistrosActivados = db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            rsl_str_activar = " - f_strActivarXID : " + ex.Message
        End Try
        Return rsl_str_activar
    End Function
    Public Shared Function f_dttdoc_motivoestados(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts_datos As New DataSet
        Dim dbcComando As System.Data.Common.DbCommand
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            dbcComando = db.GetSqlStringCommand("sel_doc_motivoestados")
        Else
            dbcComando = db.GetSqlStringCommand("sel_doc_motivoestados_m")
            db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
        Try
            dts_datos = db.ExecuteDataSet(dbcComando)
            ' Reads only the first result set, so the procedure must return at least one. The
            ' table is renamed "doc_motivoestado" for the caller.
            dts_datos.Tables(0).TableName = "doc_motivoestado"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_motivoestados : " + ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Same eid-based choice between the plain and _m procedures as f_dttdoc_motivoestados, but
    ''' with no filter, order or column arguments.
    ''' </summary>
    Public Shared Function f_dttListadoc_motivoestados(ByVal p_str_eid As String) As DataTable
        Dim dts_datos As New DataSet
        Dim dbcComando As System.Data.Common.DbCommand
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            dbcComando = db.GetSqlStringCommand("lis_doc_motivoestados")
        Else
            dbcComando = db.GetSqlStringCommand("lis_doc_motivoestados_m")
            db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        Try
            dts_datos = db.ExecuteDataSet(dbcComando)
            dts_datos.Tables(0).TableName = "doc_motivoestado"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_motivoestados : " + ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Loads the auxiliary text for the related estadoTipoDocumento of a_int_id. The field is set
    ''' only when exactly one table with exactly one row is returned; otherwise it keeps its
    ''' previous value.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dts_datos As New DataSet
        Dim dbcComando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_motivoestado_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        Try
            dts_datos = m_db.ExecuteDataSet(dbcComando)
            If dts_datos.Tables.Count = 1 Then
                If dts_datos.Tables(0).Rows.Count = 1 Then
                    a_str_estadoTipoDocumento_aux = dts_datos.Tables(0).Rows(0).Item("estadoTipoDocumento")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message())
        End Try
    End Sub
    ''' <summary>
    ''' Returns the estadoTipoDocumento rows linked to this record by a_int_id, so the record must
    ''' be loaded or inserted first. A non-empty eid switches to the _m procedure.
    ''' </summary>
    Public Overloads Function f_dtt_documento_estadoTipoDocumentos(ByVal p_str_eid As String) As DataTable
        Dim dts_datos As New DataSet
        Dim dbcComando As System.Data.Common.DbCommand
        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("sel_doc_documento_estadoTipoDocumentosXmotivoestado")
        Else
            dbcComando = m_db.GetSqlStringCommand("sel_doc_documento_estadoTipoDocumentosXmotivoestado_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        ' @p_id_motivoestado is added after the eid parameter. Parameters are bound by name, so
        ' this order has no effect.
        m_db.AddInParameter(dbcComando, "@p_id_motivoestado", DbType.Int32, a_int_id)
        Try
            dts_datos = m_db.ExecuteDataSet(dbcComando)
            dts_datos.Tables(0).TableName = "doc_motivoestado"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttdocumento_estadoTipoDocumento : " + ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as f_dtt_documento_estadoTipoDocumentos, returning the documents that reference
    ''' this record's a_int_id.
    ''' </summary>
    Public Overloads Function f_dtt_documentos(ByVal p_str_eid As String) As DataTable
        Dim dts_datos As New DataSet
        Dim dbcComando As System.Data.Common.DbCommand
        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("sel_doc_documentosXmotivoestado")
        Else
            dbcComando = m_db.GetSqlStringCommand("sel_doc_documentosXmotivoestado_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id_motivoestado", DbType.Int32, a_int_id)
        Try
            dts_datos = m_db.ExecuteDataSet(dbcComando)
            dts_datos.Tables(0).TableName = "doc_motivoestado"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttdocumento : " + ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Runs ins_doc_motivoestado_aux with text values and codes instead of ids. It leaves the a_
    ''' and m_ fields untouched and returns the v_count column of the first row of the last result
    ''' set, or the exception message. It calls the same procedure with the same parameters as
    ''' f_strInsertar_doc_motivoestado_aux.
    ''' </summary>
    Public Function f_strActualizar_doc_motivoestado_aux(ByVal p_str_uid As String, ByVal p_str_motivoestado As String, ByVal p_str_motivoestado_codigo As String, ByVal p_str_motivoestado_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_motivoestado_estadoTipoDocumento_estadoTipoDocumento_codigo As String) As String
        Dim dts_datos As New DataSet
        Dim rsl_strActualizacion As String = ""
        Dim dbcComando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_motivoestado_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_motivoestado", DbType.String, p_str_motivoestado)
        m_db.AddInParameter(dbcComando, "@p_motivoestado_codigo", DbType.String, p_str_motivoestado_codigo)
        m_db.AddInParameter(dbcComando, "@p_motivoestado_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_motivoestado_estadoTipoDocumento_estadoTipoDocumento)
        m_db.AddInParameter(dbcComando, "@p_motivoestado_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_motivoestado_estadoTipoDocumento_estadoTipoDocumento_codigo)
        Try
            dts_datos = m_db.ExecuteDataSet(dbcComando)
            ' The last result set is used, so earlier result sets from the procedure are ignored.
            ' If that set has no rows, Rows(0) throws, and the Catch returns the exception message
            ' instead of a count.
            rsl_strActualizacion = dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            dts_datos.Dispose()
        Catch ex As Exception
            rsl_strActualizacion = ex.Message
        End Try
        Return rsl_strActualizacion
    End Function
    ''' <summary>
    ''' Same body and procedure as f_strActualizar_doc_motivoestado_aux; both names lead to
    ''' ins_doc_motivoestado_aux with identical parameters.
    ''' </summary>
    Public Function f_strInsertar_doc_motivoestado_aux(ByVal p_str_uid As String, ByVal p_str_motivoestado As String, ByVal p_str_motivoestado_codigo As String, ByVal p_str_motivoestado_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_motivoestado_estadoTipoDocumento_estadoTipoDocumento_codigo As String) As String
        Dim dts_datos As New DataSet
        Dim rsl_strInsercion As String = ""
        Dim dbcComando As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_motivoestado_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcComando, "@p_motivoestado", DbType.String, p_str_motivoestado)
        m_db.AddInParameter(dbcComando, "@p_motivoestado_codigo", DbType.String, p_str_motivoestado_codigo)
        m_db.AddInParameter(dbcComando, "@p_motivoestado_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_motivoestado_estadoTipoDocumento_estadoTipoDocumento)
        m_db.AddInParameter(dbcComando, "@p_motivoestado_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_motivoestado_estadoTipoDocumento_estadoTipoDocumento_codigo)
        Try
            dts_datos = m_db.ExecuteDataSet(dbcComando)
            ' v_count is converted to a String on assignment, so callers cannot tell a count from
            ' an error message by type alone; they must inspect the text.
            rsl_strInsercion = dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            dts_datos.Dispose()
        Catch ex As Exception
            rsl_strInsercion = ex.Message
        End Try
        Return rsl_strInsercion
    End Function
End Class
End Namespace
