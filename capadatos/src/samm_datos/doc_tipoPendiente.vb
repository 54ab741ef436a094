' Maps one tipoPendiente row to an object and runs its stored procedures through an Enterprise
' Library Database built from conexion's connection string. The id constructor loads a row into
' two copies of each value. Callers edit the public a_ fields. The private m_ fields keep the
' loaded snapshot, and f_strActualizar compares against it so it sends only changed columns.
' f_strInsertar, f_strActualizar and f_strActivar report failures by returning the exception
' message, with an empty string meaning success, while the loaders and list functions rethrow
' wrapped exceptions. Shared functions open their own Database and need no instance.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlTypes

Namespace capadatos.samm_datos
''' <summary>
''' Serialization carries both the a_ values and the m_ snapshot, so a deserialized instance still
''' sends only changed columns on update.
''' </summary>
<System.Serializable()> _
Public Class doc_tipoPendiente

    ''' <summary>
    ''' Editable values that callers set before f_strInsertar, f_strActualizar or f_strActivar;
    ''' a_int_id also keys every per-record query.
    ''' </summary>
    public a_int_id As Integer = 0     
	public a_bol_active As Boolean = True     
	public a_str_tipoPendiente As String = ""     
	public a_str_tipoPendiente_codigo As String = ""     
	''' <summary>
	''' Snapshot of the values read by the id constructor, which f_strActualizar compares the a_
	''' fields against. Only that constructor writes them, so on an instance built with the
	''' user-only constructor they keep their initial defaults.
	''' </summary>
	private m_int_id As Integer = 0
	private m_bol_active As Boolean = True
	private m_str_tipoPendiente As String = ""
	private m_str_tipoPendiente_codigo As String = ""
	''' <summary>
	''' Set by the id constructor or by f_strInsertar, and exposed read-only through f_str_getUid
	''' and f_str_getEid.
	''' </summary>
	private m_str_uid As String = ""
	private m_str_eid As String = ""	
	''' <summary>
	''' User id given to either constructor; sent as the modifier on every write and as both creator
	''' and modifier on insert.
	''' </summary>
	private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' This field is not serialized, so after deserialization it is Nothing. f_strInsertar,
    ''' f_strActualizar and f_strActivar rebuild it; every other instance method uses it as is.
    ''' </summary>
    <NonSerialized()> _ 
    Private m_db As Database
	   
   
    Public Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function
	
	 	
	
	Public Function f_int_getIdUsuarioModifico() As Integer
        Return Me.m_int_id_usuario_modifico
    End Function
   
    ''' <summary>
    ''' Builds an instance for inserting; every value stays at its field default until the caller
    ''' sets the a_ fields.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        Me.m_db = conexion.CrearBaseDatos((New conexion()).f_str_cadenaConexion())      
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one record by id through reg_doc_tipoPendiente and fills both the a_ fields and the
    ''' snapshot.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Me.m_db = conexion.CrearBaseDatos((New conexion()).f_str_cadenaConexion())

        Dim dr As SqlDataReader = Nothing
        ' GetSqlStringCommand is used here, but the CommandType change below makes the text run as
        ' a stored procedure name.
        Dim cmd As DbCommand = Me.m_db.GetSqlStringCommand("reg_doc_tipoPendiente")
        cmd.CommandType = CommandType.StoredProcedure
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        Me.m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

        Try
            dr = Me.m_db.ExecuteReader(cmd)
            ' If no row comes back nothing is assigned, so the object keeps id 0 and default
            ' values without any error.
            If dr.Read Then
                ' Each column is copied only when it isn't DBNull, detected by its runtime type
                ' name, so a null column leaves the field default. The a_ and m_ copies start
                ' equal, so a later update sends nothing for unchanged values.
                If dr("id").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id = dr("id")
                    m_int_id = a_int_id
                End If
                If dr("uid").GetType().ToString() <> "System.DBNull" Then
                    Me.m_str_uid = dr("uid")
                End If
                If dr("eid").GetType().ToString() <> "System.DBNull" Then
                    Me.m_str_eid = dr("eid")
                End If
                If dr("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = dr("active")
                    m_bol_active = a_bol_active
                End If
                If dr("tipoPendiente").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_tipoPendiente = dr("tipoPendiente")
                    m_str_tipoPendiente = a_str_tipoPendiente
                End If
                If dr("tipoPendiente_codigo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_tipoPendiente_codigo = dr("tipoPendiente_codigo")
                    m_str_tipoPendiente_codigo = a_str_tipoPendiente_codigo
                End If
                
            End If

        Catch ex As Exception
            ' Closes the reader before rethrowing; the Finally block checks IsClosed, so it skips
            ' a second close.
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If

            ' Replaces the original exception with a new one that keeps only its message, prefixed
            ' with the type name.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)

        Finally
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string on success or the exception message on failure. The affected row
    ''' count is stored but never checked, so an id that matches no row also returns an empty
    ''' string.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim f_int_cantRegAfec As Integer
        Dim f_str_mensajeError As String = ""
        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos((New conexion()).f_str_cadenaConexion())
        End If
        Dim f_cmd As DbCommand = Me.m_db.GetSqlStringCommand("upd_doc_tipoPendiente")
        f_cmd.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(f_cmd, "@p_id", DbType.Int32, Me.a_int_id)
        
        ' Each column parameter is added only when the a_ value differs from the loaded snapshot.
        ' Example: loaded tipoPendiente "A" and codigo "X", then the caller sets tipoPendiente to
        ' "B". Only @p_id, @p_tipoPendiente and the user id are sent.
        If Me.a_bol_active <> m_bol_active Then 
			Me.m_db.AddInParameter(f_cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
		End If
        If Me.a_str_tipoPendiente <> m_str_tipoPendiente Then 
			Me.m_db.AddInParameter(f_cmd, "@p_tipoPendiente", DbType.String, Me.a_str_tipoPendiente)
		End If
        If Me.a_str_tipoPendiente_codigo <> m_str_tipoPendiente_codigo Then 
			Me.m_db.AddInParameter(f_cmd, "@p_tipoPendiente_codigo", DbType.String, Me.a_str_tipoPendiente_codigo)
		End If
        Me.m_db.AddInParameter(f_cmd, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        
        Try
            ' With a transaction the command joins it, and the caller then owns the commit or
            ' rollback.
            If p_trn IsNot Nothing Then
                f_int_cantRegAfec = Me.m_db.ExecuteNonQuery(f_cmd, p_trn)
            Else
                f_int_cantRegAfec = Me.m_db.ExecuteNonQuery(f_cmd)
            End If

        Catch ex As Exception
            f_str_mensajeError = ex.Message
        End Try

        Return f_str_mensajeError
    End Function   
						    
    ''' <summary>
    ''' Stores uid and eid on the instance before running, so they stay set even if the insert
    ''' fails.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos((New conexion()).f_str_cadenaConexion())
        End If

        Dim dr As SqlDataReader = Nothing
        Dim cmd As DbCommand = Me.m_db.GetSqlStringCommand("ins_doc_tipoPendiente")
        Dim f_str_mensajeError As String = ""

        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(cmd, "@p_uid", DbType.String, Me.m_str_uid)
        Me.m_db.AddInParameter(cmd, "@p_eid", DbType.String, Me.m_str_eid)	
        	
        ' Active isn't sent on insert; only the two text values, uid, eid and the user id go to
        ' the procedure.
        Me.m_db.AddInParameter(cmd, "@p_tipoPendiente", DbType.String, Me.a_str_tipoPendiente)
        Me.m_db.AddInParameter(cmd, "@p_tipoPendiente_codigo", DbType.String, Me.a_str_tipoPendiente_codigo)
        
        ' The same constructor-supplied user id fills both creator and modifier.
        Me.m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        Me.m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        
        

        Try
            If p_trn IsNot Nothing Then
                dr = Me.m_db.ExecuteReader(cmd, p_trn)
            Else
                dr = Me.m_db.ExecuteReader(cmd)
            End If

            ' The procedure's first row must carry the new id, which goes into a_int_id while the
            ' m_ snapshot is left unchanged. When no row comes back, the method returns the fixed
            ' Spanish message instead of throwing.
            If dr.Read() Then
                Me.a_int_id = dr("id")
            Else
                f_str_mensajeError = "No se insertó el registro"
            End If

        Catch ex As Exception
            f_str_mensajeError = ex.Message

        Finally
            If dr IsNot Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If

        End Try

        Return f_str_mensajeError
    End Function

    ''' <summary>
    ''' Unlike f_strActualizar, always sends the current a_bol_active whether or not it changed.
    ''' Errors are prefixed with the type and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim f_int_cantRegAfec As Integer
        Dim f_str_mensajeError As String = ""
        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos((New conexion()).f_str_cadenaConexion())
        End If
        Dim f_cmd As DbCommand = Me.m_db.GetSqlStringCommand("act_doc_tipoPendiente")
        f_cmd.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(f_cmd, "@p_id", DbType.Int32, Me.a_int_id)
        Me.m_db.AddInParameter(f_cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        Me.m_db.AddInParameter(f_cmd, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                f_int_cantRegAfec = Me.m_db.ExecuteNonQuery(f_cmd, p_trn)
            Else
                f_int_cantRegAfec = Me.m_db.ExecuteNonQuery(f_cmd)
            End If

        Catch ex As Exception
            f_str_mensajeError = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return f_str_mensajeError
    End Function

    ''' <summary>
    ''' Shared counterpart of f_strActivar that takes string arguments. CInt runs before the Try, so
    ''' a non-numeric id throws instead of returning a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim f_int_cantRegAfec As Integer
        Dim f_str_mensajeError As String = ""

        Dim m_db As Database = conexion.CrearBaseDatos((New conexion()).f_str_cadenaConexion())
        Dim f_cmd As DbCommand = m_db.GetSqlStringCommand("act_doc_tipoPendiente")
        f_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(f_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" deactivates. Any other value, such as "1" or "false", sends
        ' True.
        m_db.AddInParameter(f_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(f_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            ' The transaction parameter isn't optional, but Nothing is still accepted and runs the
            ' command on its own.
            If p_trn IsNot Nothing Then
                f_int_cantRegAfec = m_db.ExecuteNonQuery(f_cmd, p_trn)
            Else
                f_int_cantRegAfec = m_db.ExecuteNonQuery(f_cmd)
            End If

        Catch ex As Exception
            f_str_mensajeError = " - f_strActivarXID : " + ex.Message
        End Try

        Return f_str_mensajeError
    End Function
	
    Public Shared Function f_dttdoc_tipoPendientes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim f_dts_resultado As New DataSet
        Dim f_cmd As DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos((New conexion()).f_str_cadenaConexion())

        If p_str_eid = "" Then
            f_cmd = m_db.GetSqlStringCommand("sel_doc_tipoPendientes")

        Else
            f_cmd = m_db.GetSqlStringCommand("sel_doc_tipoPendientes_m")
            m_db.AddInParameter(f_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        f_cmd.CommandType = CommandType.StoredProcedure

        ' Filter, order and field list are each added only when non-empty, so the procedure
        ' receives only the ones the caller supplied.
        If p_str_filtro <> "" Then
            m_db.AddInParameter(f_cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If

        If p_str_orden <> "" Then
            m_db.AddInParameter(f_cmd, "@p_orden", DbType.String, p_str_orden)
        End If

        If p_str_campos <> "" Then
            m_db.AddInParameter(f_cmd, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            f_dts_resultado = m_db.ExecuteDataSet(f_cmd)
            f_dts_resultado.Tables(0).TableName = "doc_tipoPendiente"

            Return f_dts_resultado.Tables(0)

        Catch ex As Exception
            ' Any failure, including a result with no tables, is rethrown with only the message
            ' kept.
            Throw New Exception("f_dttdoc_tipoPendientes : " + ex.Message)

        End Try
        
    End Function
	
	''' <summary>
	''' Uses the same eid choice of procedure as f_dttdoc_tipoPendientes, but takes no filter, order
	''' or field parameters.
	''' </summary>
	Public Shared Function f_dttListadoc_tipoPendientes(ByVal p_str_eid As String) As DataTable

        Dim f_dts_resultado As New DataSet
        Dim f_cmd As DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos((New conexion()).f_str_cadenaConexion())

        If p_str_eid = "" Then
            f_cmd = m_db.GetSqlStringCommand("lis_doc_tipoPendientes")
        Else
            f_cmd = m_db.GetSqlStringCommand("lis_doc_tipoPendientes_m")
            m_db.AddInParameter(f_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        f_cmd.CommandType = CommandType.StoredProcedure      

        Try
            f_dts_resultado = m_db.ExecuteDataSet(f_cmd)

            f_dts_resultado.Tables(0).TableName = "doc_tipoPendiente"

            Return f_dts_resultado.Tables(0)

        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_tipoPendientes : " + ex.Message)

        End Try
    End Function   	
	
   ''' <summary>
   ''' Runs the auxiliary procedure for the current a_int_id on the instance's m_db; errors are
   ''' rethrown with the type and method name.
   ''' </summary>
   Public Sub f_str_enlazarAuxiliares()

        Dim f_dts_resultado As New DataSet
        Dim f_cmd As DbCommand = Me.m_db.GetSqlStringCommand("reg_doc_tipoPendiente_aux")

        f_cmd.CommandType = CommandType.StoredProcedure
		Me.m_db.AddInParameter(f_cmd, "@p_id", DbType.Int32, Me.a_int_id)		
			   
        Try
            f_dts_resultado = Me.m_db.ExecuteDataSet(f_cmd)
			
			If f_dts_resultado.Tables.Count = 1 AndAlso f_dts_resultado.Tables(0).Rows.Count = 1 Then
				
			End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)

        End Try


    End Sub
	
    ''' <summary>
    ''' Lists rows from the archivos procedures for this record's a_int_id, choosing the procedure
    ''' by eid as the shared list functions do. The returned table is still named doc_tipoPendiente.
    ''' </summary>
    Public Function f_dtt_archivos(ByVal p_str_eid As String) As DataTable

        Dim f_dts_resultado As New DataSet
        Dim f_cmd As DbCommand


        If p_str_eid = "" Then
            f_cmd = Me.m_db.GetSqlStringCommand("sel_gen_archivosXtipoPendiente")
        Else
            f_cmd = Me.m_db.GetSqlStringCommand("sel_gen_archivosXtipoPendiente_m")
            Me.m_db.AddInParameter(f_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        f_cmd.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(f_cmd, "@p_id_tipoPendiente", DbType.Int32, Me.a_int_id)

        Try
            f_dts_resultado = Me.m_db.ExecuteDataSet(f_cmd)

            f_dts_resultado.Tables(0).TableName = "doc_tipoPendiente"

            Return f_dts_resultado.Tables(0)

        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttarchivo : " + ex.Message)

        End Try
    End Function
	
	''' <summary>
	''' Follows the same pattern as f_dtt_archivos, using the
	''' sel_doc_pendienteDocumentosXtipoPendiente procedures keyed by a_int_id.
	''' </summary>
	Public Function f_dtt_pendienteDocumentos(ByVal p_str_eid As String) As DataTable

        Dim f_dts_resultado As New DataSet
        Dim f_cmd As DbCommand


        If p_str_eid = "" Then
            f_cmd = Me.m_db.GetSqlStringCommand("sel_doc_pendienteDocumentosXtipoPendiente")
        Else
            f_cmd = Me.m_db.GetSqlStringCommand("sel_doc_pendienteDocumentosXtipoPendiente_m")
            Me.m_db.AddInParameter(f_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        f_cmd.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(f_cmd, "@p_id_tipoPendiente", DbType.Int32, Me.a_int_id)

        Try
            f_dts_resultado = Me.m_db.ExecuteDataSet(f_cmd)

            f_dts_resultado.Tables(0).TableName = "doc_tipoPendiente"

            Return f_dts_resultado.Tables(0)

        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttpendienteDocumento : " + ex.Message)

        End Try
    End Function
End Class
End Namespace
