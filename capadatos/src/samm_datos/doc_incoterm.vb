' Reads and writes incoterm records through stored procedures, using Enterprise Library's Database
' wrapper over SQL Server. A record is loaded through the id constructor, which fills both the
' public a_ fields and their private m_ copies. f_strActualizar later compares the two sets and
' sends only the fields whose values differ. Instance methods share the m_db connection object and
' the modifying user id given to the constructor. Shared methods build their own connection and
' return lists or switch the active flag by id. Insert, update and activate calls can join a
' caller's transaction.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
<Serializable()> _
Public Class doc_incoterm

#Region "atributos"


''' <summary>
''' Public working values that callers edit; f_strActualizar sends a field only when it no longer
''' matches its m_ copy below.
''' </summary>
Public a_int_id As Integer = 0 
Public a_bol_active As Boolean = true 
Public a_str_incoterm As String = ""
Public a_str_incoterm_codigo As String = ""

    ''' <summary>
    ''' Snapshot of the values read by the id constructor; after the user-only constructor they keep
    ''' these defaults, so they match the a_ defaults until a caller changes a field.
    ''' </summary>
    Dim m_int_id As Integer = 0 
    Dim m_bol_active As Boolean = true 
    Dim m_str_incoterm As String = ""
    Dim m_str_incoterm_codigo As String = ""
''' <summary>
''' Set by the id constructor from the "uid" and "eid" columns, or by f_strInsertar from its
''' arguments; exposed only through the getters below.
''' </summary>
Private m_str_uid As String = ""
Private m_str_eid As String = ""

''' <summary>
''' Passed as the creating and/or modifying user to every write procedure this instance runs.
''' </summary>
Dim m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not serialized, so after deserialization m_db is Nothing; only f_strInsertar recreates it
    ''' before use.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

#End Region

#Region "funciones y procedimientos"
    'funcion que retorna el uid de la entidad

    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    'funcion que retorna el uid empresa de la entidad

    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    'funcion que retorna el id usuario moidifica de la entidad
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Builds a connection for an instance with no loaded record, meant for f_strInsertar or
        ' for setting a_int_id by hand.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_DataReader As SqlDataReader = Nothing
        ' Loads one record with reg_doc_incoterm; if no row comes back, every field keeps its
        ' default and no error is raised.
        Dim l_Command As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_incoterm")
        l_Command.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_Command, "@p_id", DbType.Int32, p_id)
        Try
            l_DataReader = DirectCast(m_db.ExecuteReader(l_Command), SqlDataReader)
            If l_DataReader.Read Then    
        ' Each column is copied only when it is not DBNull, so a null column leaves the default,
        ' for example 0 for id or "" for incoterm.
        If l_DataReader("id").GetType().ToString() <> "System.DBNull" Then
            a_int_id = CInt(l_DataReader("id"))
            ' Copying into the m_ field as well marks the value as unchanged, so a later
            ' f_strActualizar will not resend it unless the caller edits a_int_id... the a_ field.
            m_int_id = a_int_id
        End If
        If l_DataReader("uid").GetType().ToString() <> "System.DBNull" Then
            m_str_uid = CStr(l_DataReader("uid"))
        End If
        If l_DataReader("eid").GetType().ToString() <> "System.DBNull" Then
            m_str_eid = CStr(l_DataReader("eid"))
        End If
        If l_DataReader("active").GetType().ToString() <> "System.DBNull" Then
            a_bol_active = CBool(l_DataReader("active"))
            m_bol_active = a_bol_active
        End If
        If l_DataReader("incoterm").GetType().ToString() <> "System.DBNull" Then
            a_str_incoterm = CStr(l_DataReader("incoterm"))
            m_str_incoterm = a_str_incoterm
        End If
        If l_DataReader("incoterm_codigo").GetType().ToString() <> "System.DBNull" Then
            a_str_incoterm_codigo = CStr(l_DataReader("incoterm_codigo"))
            m_str_incoterm_codigo = a_str_incoterm_codigo
        End If
    End If
        Catch ex As Exception
            ' The reader is closed before rethrowing; Finally then finds it already closed and
            ' skips the second Close.
            If Not l_DataReader Is Nothing Then
                If Not l_DataReader.IsClosed Then l_DataReader.Close()
            End If
            ' Read failures reach the caller as a new exception whose message carries the class
            ' name and the original message.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not l_DataReader Is Nothing Then
                If Not l_DataReader.IsClosed Then l_DataReader.Close()
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim l_int_affected As Integer
        Dim l_str_Result As String = ""		
        ' Returns "" on success or the exception text on failure; the row count is not checked, so
        ' an id that matches nothing still returns "".
        Dim l_Command As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_doc_incoterm")
        l_Command.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_Command, "@p_id", DbType.Int32, a_int_id)
         
        ' Change detection: if a record loaded with incoterm "FOB" has a_str_incoterm set to "CIF"
        ' and nothing else edited, only @p_id, @p_incoterm and @p_id_usuario_Modifico are sent.
        ' The m_ copies are not refreshed afterwards, so a second call resends the same changed
        ' fields.
        If a_bol_active<>m_bol_active  Then
            m_db.AddInParameter(l_Command, "@p_active", DbType.Boolean, a_bol_active)
        End If	
        If a_str_incoterm<>m_str_incoterm  Then
            m_db.AddInParameter(l_Command, "@p_incoterm", DbType.String, a_str_incoterm)
        End If
        If a_str_incoterm_codigo<>m_str_incoterm_codigo  Then
            m_db.AddInParameter(l_Command, "@p_incoterm_codigo", DbType.String, a_str_incoterm_codigo)
        End If	
        m_db.AddInParameter(l_Command, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs on it and the caller decides commit or rollback;
            ' without one it runs on its own connection.
            If Not p_trn Is Nothing Then
         l_int_affected = m_db.ExecuteNonQuery(l_Command,p_trn)
      	Else
          l_int_affected = m_db.ExecuteNonQuery(l_Command)
      	End If                 
        Catch ex As Exception
            l_str_Result = ex.Message
        End Try	
        Return l_str_Result
    End Function
    ''' <summary>
    ''' Inserts a new record and stores the generated key in a_int_id; returns "" on success, "No se
    ''' insertó el registro" when the procedure returns no row, or the exception text.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        ' Recreates the connection when it is missing, for example on an instance that was
        ' deserialized.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_DataReader As SqlDataReader = Nothing
        Dim l_Command As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_incoterm")
        Dim l_str_Result As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        l_Command.CommandType = CommandType.StoredProcedure
       
        m_db.AddInParameter(l_Command, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_Command, "@p_eid", DbType.String, m_str_eid)
        ' The active flag is not sent here, so its initial value is whatever ins_doc_incoterm
        ' sets. The m_ snapshot is not updated either, so after an insert a_ fields holding text
        ' still differ from the "" m_ values and a following f_strActualizar would send them.
        m_db.AddInParameter(l_Command, "@p_incoterm", DbType.String, a_str_incoterm)
        m_db.AddInParameter(l_Command, "@p_incoterm_codigo", DbType.String, a_str_incoterm_codigo)
        ' The same user id is recorded as both creator and modifier.
        m_db.AddInParameter(l_Command, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_Command, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
         l_DataReader = DirectCast(m_db.ExecuteReader(l_Command, p_trn), SqlDataReader)
      	Else
          l_DataReader = DirectCast(m_db.ExecuteReader(l_Command), SqlDataReader)
      	End If                 
            If l_DataReader.Read() Then
   	             ' The procedure is expected to return the new key in a column named "id" on its
   	             ' first row.
   	             a_int_id = CInt(l_DataReader("id"))
            Else
                l_str_Result = "No se insertó el registro"
            End If
        Catch ex As Exception
            l_str_Result = ex.Message
        Finally
            If Not l_DataReader Is Nothing Then
                If Not l_DataReader.IsClosed Then l_DataReader.Close()
            End If
        End Try
        Return l_str_Result
    End Function

 	''' <summary>
 	''' Sends the current a_bol_active value for the record a_int_id, whether or not it changed;
 	''' returns "" or the class name, method name and exception text.
 	''' </summary>
 	Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim l_int_affected As Integer
        Dim l_str_Result As String = ""		
        Dim l_Command As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_doc_incoterm")
        l_Command.CommandType = CommandType.StoredProcedure										
        m_db.AddInParameter(l_Command, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_Command, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_Command, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico) 
        Try
            If Not p_trn Is Nothing Then
         l_int_affected = m_db.ExecuteNonQuery(l_Command, p_trn)
      	Else
          l_int_affected = m_db.ExecuteNonQuery(l_Command)
      	End If                 
        Catch ex As Exception
            l_str_Result = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try	
        Return l_str_Result
    End Function

    ''' <summary>
    ''' Shared version of f_strActivar for callers that only have the id and flag as strings and do
    ''' not load the record.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_int_affected As Integer
        Dim l_str_Result As String = ""
        Dim l_Command As System.Data.Common.DbCommand = l_db.GetSqlStringCommand("act_doc_incoterm")
        l_Command.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so an id string that is not numeric raises an exception
        ' instead of being returned as text.
        l_db.AddInParameter(l_Command, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the string "0" turns the record off; any other value, such as "1", "false" or "",
        ' sends True.
        l_db.AddInParameter(l_Command, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_db.AddInParameter(l_Command, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                l_int_affected = l_db.ExecuteNonQuery(l_Command, p_trn)
            Else
                l_int_affected = l_db.ExecuteNonQuery(l_Command)
            End If
        Catch ex As Exception
            l_str_Result = " - f_strActivarXID : " + ex.Message
        End Try
        Return l_str_Result
    End Function

    Public Shared Function f_dttdoc_incotermes(ByVal p_str_filtro As String, ByVal p_str_orden As String, p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_dts_Datos As New DataSet
        Dim l_Command As System.Data.Common.DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then 
            l_Command = l_db.GetSqlStringCommand("sel_doc_incotermes")
	    Else
	        l_Command = l_db.GetSqlStringCommand("sel_doc_incotermes_m")
	        l_db.AddInParameter(l_Command, "@p_eid", DbType.String, p_str_eid)
 	    End If

	    l_Command.CommandType = CommandType.StoredProcedure
        ' Filter, order and field list are sent only when non-empty, leaving the procedure's own
        ' defaults for omitted values.
        If p_str_filtro <> "" Then l_db.AddInParameter(l_Command, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then l_db.AddInParameter(l_Command, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then l_db.AddInParameter(l_Command, "@p_campos", DbType.String, p_str_campos)

        Try 
            l_dts_Datos = l_db.ExecuteDataSet(l_Command)           
            ' Only the first result table is returned, renamed "doc_incoterm"; failures are
            ' rethrown with the method name in front.
            l_dts_Datos.Tables(0).TableName = "doc_incoterm"
            Return l_dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_incotermes : " + ex.Message)
        End Try
	End Function

	''' <summary>
	''' Like f_dttdoc_incotermes but without filter, order or field options, calling the lis_
	''' procedures instead.
	''' </summary>
	Public Shared Function f_dttListadoc_incotermes(ByVal p_str_eid As String) As DataTable
        Dim l_dts_Datos As New DataSet
        Dim l_Command As System.Data.Common.DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then 
            l_Command = l_db.GetSqlStringCommand("lis_doc_incotermes")
	    Else
	        l_Command = l_db.GetSqlStringCommand("lis_doc_incotermes_m")
	        l_db.AddInParameter(l_Command, "@p_eid", DbType.String, p_str_eid)
 	    End If

	    l_Command.CommandType = CommandType.StoredProcedure
        Try 
            l_dts_Datos = l_db.ExecuteDataSet(l_Command)           
            l_dts_Datos.Tables(0).TableName = "doc_incoterm"
            Return l_dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_incotermes : " + ex.Message)
        End Try
    End Function
    'procedimiento que trae los datos de los auxiliares que tiene enlazado
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dts_Datos As New DataSet
        ' Runs reg_doc_incoterm_aux for a_int_id and checks for exactly one table with exactly one
        ' row; database errors are rethrown with the class and method names.
        Dim l_Command As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_incoterm_aux")
        l_Command.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_Command, "@p_id", DbType.Int32, a_int_id)
        Try
            l_dts_Datos = m_db.ExecuteDataSet(l_Command)
            If l_dts_Datos.Tables.Count = 1 Then
                If l_dts_Datos.Tables(0).Rows.Count = 1 Then

                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    Public Function f_dtt_itemDocumentos(ByVal p_str_eid As String) As DataTable
          
        Dim l_dts_Datos As DataSet = New DataSet
        Dim l_Command As System.Data.Common.DbCommand
        If p_str_eid = "" Then 
            l_Command = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXincoterm")
        Else
	        l_Command = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXincoterm_m")
            m_db.AddInParameter(l_Command, "@p_eid", DbType.String, p_str_eid)
        End If
	    l_Command.CommandType = CommandType.StoredProcedure
	    m_db.AddInParameter(l_Command, "@p_id_incoterm", DbType.Int32, a_int_id)
	    
        Try 
            l_dts_Datos = m_db.ExecuteDataSet(l_Command)           
            ' The returned table is named "doc_incoterm" even though its rows come from the item
            ' document procedure.
            l_dts_Datos.Tables(0).TableName = "doc_incoterm"
            Return l_dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttitemDocumento : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calls ins_doc_incoterm_aux with the given uid, incoterm and code, using none of the instance
    ''' fields.
    ''' </summary>
    Public Function f_strActualizar_doc_incoterm_aux(ByVal p_str_uid As String, ByVal p_str_incoterm As String, ByVal p_str_incoterm_codigo As String) As String
        Dim l_dts_Datos As New DataSet
        Dim l_str_Result As String = ""
        Dim l_Command As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_incoterm_aux")
        l_Command.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_Command, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_Command, "@p_incoterm", DbType.String, p_str_incoterm)
        m_db.AddInParameter(l_Command, "@p_incoterm_codigo", DbType.String, p_str_incoterm_codigo)
        Try
            l_dts_Datos = m_db.ExecuteDataSet(l_Command)

            ' The result is taken from the "v_count" column of the first row of the last result
            ' table, as text; if that table has no rows the exception message is returned instead,
            ' so callers get either the count text or an error string.
            l_str_Result = CStr(l_dts_Datos.Tables(l_dts_Datos.Tables.Count - 1).Rows(0).Item("v_count"))
            l_dts_Datos.Dispose()
        Catch ex As Exception
            l_str_Result = ex.Message
        End Try
        Return l_str_Result
    End Function
    ''' <summary>
    ''' Same procedure, parameters and result handling as f_strActualizar_doc_incoterm_aux.
    ''' </summary>
    Public Function f_strInsertar_doc_incoterm_aux(ByVal p_str_uid As String, ByVal p_str_incoterm As String, ByVal p_str_incoterm_codigo As String) As String
        Dim l_dts_Datos As New DataSet
        Dim l_str_Result As String = ""
        Dim l_Command As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_incoterm_aux")
        l_Command.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_Command, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_Command, "@p_incoterm", DbType.String, p_str_incoterm)
        m_db.AddInParameter(l_Command, "@p_incoterm_codigo", DbType.String, p_str_incoterm_codigo)
        Try
            l_dts_Datos = m_db.ExecuteDataSet(l_Command)

            ' Reading the last table allows the procedure to return earlier result sets before the
            ' one holding v_count.
            l_str_Result = CStr(l_dts_Datos.Tables(l_dts_Datos.Tables.Count - 1).Rows(0).Item("v_count"))
            l_dts_Datos.Dispose()
        Catch ex As Exception
            l_str_Result = ex.Message
        End Try
        Return l_str_Result
    End Function
#End Region

End Class
End Namespace
