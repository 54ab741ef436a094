' Maps one equipment-state record between a SQL Server database and memory, using Enterprise
' Library stored-procedure commands. The loading constructor reads a row into pairs of fields: the
' public a_ fields are the values callers edit, and the private m_ fields keep what was read.
' f_strActualizar compares each pair and sends only the columns that differ. The insert, update
' and activate methods report failure by returning the exception text, with an empty string
' meaning success, while the constructor and the table queries throw. The Shared list methods open
' their own connection, and each instance method uses the m_db connection created by a
' constructor.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Serializable so instances can be stored or passed by value; the connection field below is
''' excluded, so a deserialized copy has no connection.
''' </summary>
<Serializable()> Public Class equ_estadoEquipo

#Region "Declaración de miembros"

    ''' <summary>
    ''' Editable values that callers change before calling f_strInsertar, f_strActualizar or
    ''' f_strActivar; a_int_id also selects the row for every instance command.
    ''' </summary>
    Public a_int_id As Int32 = 0
	Public a_bol_active As Boolean = true
	Public a_str_estadoEquipo As String = ""
	Public a_str_estadoEquipo_codigo As String = ""
    Public a_bol_activo As Boolean = false

    ''' <summary>
    ''' Snapshot of the values as loaded; only the loading constructor fills it, and f_strActualizar
    ''' compares against it to decide which parameters to send.
    ''' </summary>
    Private m_int_id As Int32 = 0
	Private m_bol_active As Boolean = true
	Private m_str_estadoEquipo As String = ""
	Private m_str_estadoEquipo_codigo As String = ""
	Private m_bol_activo As Boolean = false
    ''' <summary>
    ''' Set by the loading constructor or by f_strInsertar, and read back only through the getters
    ''' below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' Audit user id given to every constructor and sent as the modifying (and, on insert,
    ''' creating) user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Int32 = 0
    ''' <summary>
    ''' Not serialized, so after deserialization it is Nothing; only f_strInsertar recreates it.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

#End Region

#Region "Constructores"

    ''' <summary>
    '''    Inicializa la clase sin datos basicos, el método insert devuelve el id del dato insertado, pero los datos vacios de esta clase se pueden enviar el La tabla que devuelve 
    ''' el SP de "AL INSERTAR" para darles valor a todas las columnas de la tabla y así la clase y la tabla quedan con los mismos constructores y datos,
    ''' </summary>
    ''' <param name="p_int_idUsuarioModifico">El id del usuario de quien creo el registro.</param>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Builds the connection from the configured connection string; nothing is loaded, so every
        ' a_ field keeps its default until the caller sets it.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion) 'Incluye la cadena de conexion de web.config
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    '''  Inicializa la clase cargando los datos iniciales de un registro, a través de un Id de registro
    ''' </summary>
    ''' <param name="p_id"></param>
    ''' <param name="p_int_idUsuarioModifico">El id del usuario de quien creo el registro.</param>
    ''' <remarks>Se usa para instanciar esta clase para realizar operaciones en la base de datos, modificacion borrado, etc. </remarks>
    Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Integer)
        'se crea la conexion
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion) 'Incluye la cadena de conexion de web.config
        'objeto para leer datos
        Dim dr As SqlClient.SqlDataReader = Nothing
        ' The procedure name goes through GetSqlStringCommand and is then switched to
        ' StoredProcedure, so the text is run as a procedure name rather than as SQL.
        Dim sql_registro As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_estadoEquipo")
        sql_registro.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        'los parametros del instanciamiento
        m_db.AddInParameter(sql_registro, "@p_id", DbType.Int32, p_id)
        Try
            ' Only the first row is read; if the procedure returns no row, every field keeps its
            ' declared default, for example a_int_id stays 0.
            dr = m_db.ExecuteReader(sql_registro) 'Recorro el datareader para cargar los valores
            If dr.Read() Then
				' DBNull is detected by comparing the runtime type name, so a NULL column leaves
				' both the a_ and the m_ field at their defaults instead of failing in CInt, CBool
				' or CType.
				If dr("id").GetType().ToString() <> "System.DBNull" Then
					a_int_id = CInt(dr("id"))
					m_int_id = a_int_id
				End If
				' uid and eid have no a_ copy, so callers can read them but cannot change them
				' through the update.
				If dr("uid").GetType().ToString() <> "System.DBNull" Then
					m_str_uid = CType(dr("uid"), String)
				End If
				If dr("eid").GetType().ToString() <> "System.DBNull" Then
					m_str_eid = CType(dr("eid"), String)
				End If
				If dr("active").GetType().ToString() <> "System.DBNull" Then
					a_bol_active = CBool(dr("active"))
					m_bol_active = a_bol_active
				End If
				If dr("estadoEquipo").GetType().ToString() <> "System.DBNull" Then
					a_str_estadoEquipo = CType(dr("estadoEquipo"), String)
					m_str_estadoEquipo = a_str_estadoEquipo
				End If
				If dr("estadoEquipo_codigo").GetType().ToString() <> "System.DBNull" Then
					a_str_estadoEquipo_codigo = CType(dr("estadoEquipo_codigo"), String)
					m_str_estadoEquipo_codigo = a_str_estadoEquipo_codigo
				End If
				If dr("activo").GetType().ToString() <> "System.DBNull" Then
					a_bol_activo = CBool(dr("activo"))
					m_bol_activo = a_bol_activo
				End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, so the connection it holds is released; the
            ' Finally block repeats the check for the success path.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
            ' Wraps the error with the class name, so callers see a message such as
            ' "equ_estadoEquipo- New   : " followed by the original text.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try
    End Sub

#End Region

#Region "Metodos de acceso a la base de datos"
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim v_int_roAffects As Integer
		Dim msgError As String = ""

        Dim sql_actualizar As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_equ_estadoEquipo")
        sql_actualizar.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(sql_actualizar, "@p_id", DbType.Int32, a_int_id)

		' Example: a loaded row has active True, and the caller sets a_bol_active to False and
		' changes nothing else; only @p_id, @p_active and @p_id_usuario_Modifico are sent, and any
		' column whose parameter is left out is up to the procedure.
		If a_bol_active <> m_bol_active Then
			m_db.AddInParameter(sql_actualizar, "@p_active", DbType.Boolean, a_bol_active)
		End If
		' String comparison uses VB "<>", so "abc" and "ABC" count as different and the parameter
		' is sent.
		If a_str_estadoEquipo <> m_str_estadoEquipo Then
			m_db.AddInParameter(sql_actualizar, "@p_estadoEquipo", DbType.String, a_str_estadoEquipo)
		End If
		If a_str_estadoEquipo_codigo <> m_str_estadoEquipo_codigo Then
			m_db.AddInParameter(sql_actualizar, "@p_estadoEquipo_codigo", DbType.String, a_str_estadoEquipo_codigo)
		End If
		If a_bol_activo <> m_bol_activo Then
			m_db.AddInParameter(sql_actualizar, "@p_activo", DbType.Boolean, a_bol_activo)
		End If


        m_db.AddInParameter(sql_actualizar, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                v_int_roAffects = m_db.ExecuteNonQuery(sql_actualizar, p_trn)
            Else
                v_int_roAffects = m_db.ExecuteNonQuery(sql_actualizar)
            End If
        Catch ex As Exception
			msgError = ex.Message
        End Try
		Return msgError
	End Function
    ''' <summary>
    ''' Inserts a new row from the a_ values plus the given uid and eid, then stores the id returned
    ''' by the procedure in a_int_id; m_int_id is not updated.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        ' Recreates the connection when m_db is Nothing, for example after deserialization.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion) 'Incluye la cadena de conexion de web.config
        End If

		Dim dr As SqlClient.SqlDataReader = Nothing

        Dim sql_insertar As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_estadoEquipo")
		Dim msgError As String = ""

		' uid and eid are stored on the instance before execution, so they keep the new values
		' even if the insert fails.
		m_str_eid = p_str_eid
		m_str_uid = p_str_uid
		 
        sql_insertar.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_insertar, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(sql_insertar, "@p_eid", DbType.String, m_str_eid)
		' a_bol_active is not among the insert parameters; the initial value of that column is set
		' by the procedure.
		m_db.AddInParameter(sql_insertar, "@p_estadoEquipo", DbType.String, a_str_estadoEquipo)
		m_db.AddInParameter(sql_insertar, "@p_estadoEquipo_codigo", DbType.String, a_str_estadoEquipo_codigo)
		m_db.AddInParameter(sql_insertar, "@p_activo", DbType.Boolean, a_bol_activo)

        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(sql_insertar, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
		m_db.AddInParameter(sql_insertar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try

			If Not p_trn Is Nothing Then
				dr = m_db.ExecuteReader(sql_insertar, p_trn) 'Recorro el datareader para cargar los valores
			Else
				dr = m_db.ExecuteReader(sql_insertar) 'Recorro el datareader para cargar los valores
			End If

			' The procedure must return the new id in a column named "id" on its first row; with
			' no row, the error text "No se insertó el registro" is returned instead.
			If dr.Read() Then
				a_int_id = CInt(dr("id"))
			Else
				msgError = "No se insertó el registro"
            End If

        Catch ex As Exception
			msgError = ex.Message
		Finally
			If Not dr Is Nothing Then
				If Not dr.IsClosed Then
					dr.Close()
				End If
			End If
		End Try
		Return msgError
	End Function
	
    ''' <summary>
    ''' Sends only id, active flag and user, so f_strActivar changes the active state without
    ''' touching the other columns; errors come back as a message prefixed with the class and method
    ''' name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim v_int_roAffects As Integer
		Dim msgError As String = ""
        Dim sql_actualizar As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_equ_estadoEquipo")
        sql_actualizar.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(sql_actualizar, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(sql_actualizar, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(sql_actualizar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                v_int_roAffects = m_db.ExecuteNonQuery(sql_actualizar, p_trn)
            Else
                v_int_roAffects = m_db.ExecuteNonQuery(sql_actualizar)
            End If
        Catch ex As Exception
			msgError = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
		Return msgError
	End Function

    ''' <summary>
    ''' Shared version of f_strActivar for callers with no loaded instance; it opens its own
    ''' connection, and p_trn may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
        Dim v_int_roAffects As Integer
        Dim msgError As String = ""
		'se crea la conexion
		Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion) 'toma los datos del web config
		Dim sql_actualizar As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_equ_estadoEquipo")
        sql_actualizar.CommandType = CommandType.StoredProcedure
        ' The id arrives as a string; CType converts it before the Try, so a non-numeric value
        ' such as "abc" raises an exception to the caller instead of returning a message.
        m_db.AddInParameter(sql_actualizar, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" means inactive; "1", "" or any other text gives True.
        m_db.AddInParameter(sql_actualizar, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(sql_actualizar, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                v_int_roAffects = m_db.ExecuteNonQuery(sql_actualizar, p_trn)
            Else
                v_int_roAffects = m_db.ExecuteNonQuery(sql_actualizar)
            End If
        Catch ex As Exception
            msgError = " - f_strActivarXID : " + ex.Message
        End Try
        Return msgError
    End Function


    ''' <summary>
    ''' Returns the state table, using the multi-eid procedure variant when p_str_eid is non-empty;
    ''' filter, order and field parameters are added only when non-empty, so the procedure's
    ''' defaults apply otherwise.
    ''' </summary>
    Public Shared Function f_dttequ_estadoEquipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts As New DataSet
        'se crea la conexion
		Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion) 'toma los datos del web config
		Dim sql_cmd As DbCommand
        If p_str_eid = "" Then
            sql_cmd = m_db.GetSqlStringCommand("sel_equ_estadoEquipos")
        Else
            sql_cmd = m_db.GetSqlStringCommand("sel_equ_estadoEquipos_m")
            m_db.AddInParameter(sql_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
		sql_cmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            m_db.AddInParameter(sql_cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            m_db.AddInParameter(sql_cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            m_db.AddInParameter(sql_cmd, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            dts = m_db.ExecuteDataSet(sql_cmd)
			' The first result table is renamed so consumers can refer to it as "equ_estadoEquipo"
			' whichever procedure produced it.
			dts.Tables(0).TableName = "equ_estadoEquipo"
			Return (dts.Tables(0))
        Catch ex As Exception
			Throw New Exception("f_dttequ_estadoEquipos : " + ex.Message)
		End Try
	End Function
    ''' <summary>
    ''' Same eid-based choice of procedure as above, for the short list, with no filtering options;
    ''' errors are rethrown with the method name.
    ''' </summary>
    Public Shared Function f_dttListaequ_estadoEquipos(ByVal p_str_eid As String) As DataTable
        Dim dts As New DataSet
        'se crea la conexion
		Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion) 'toma los datos del web config
		Dim sql_cmd As DbCommand
        If p_str_eid = "" Then
            sql_cmd = m_db.GetSqlStringCommand("lis_equ_estadoEquipos")
        Else
            sql_cmd = m_db.GetSqlStringCommand("lis_equ_estadoEquipos_m")
            m_db.AddInParameter(sql_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
		sql_cmd.CommandType = CommandType.StoredProcedure
        Try
            dts = m_db.ExecuteDataSet(sql_cmd)
			dts.Tables(0).TableName = "equ_estadoEquipo"
			Return (dts.Tables(0))
        Catch ex As Exception
			Throw New Exception(" - f_dttListaequ_estadoEquipos : " + ex.Message)
		End Try
	End Function
	''' <summary>
	''' Runs reg_equ_estadoEquipo_aux for the current a_int_id using the instance connection; any
	''' error is rethrown with the class and method name.
	''' </summary>
	Public Sub f_str_enlazarAuxiliares()
        Dim dts As New DataSet
        'Instanciamiento de dependencia
		Dim sql_registro As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_estadoEquipo_aux")
		sql_registro.CommandType = CommandType.StoredProcedure
		m_db.AddInParameter(sql_registro, "@p_id", DbType.Int32, a_int_id)

        Try
			dts = m_db.ExecuteDataSet(sql_registro)
			If dts.Tables.Count = 1 AndAlso dts.Tables(0).Rows.Count = 1 Then
			End If
		Catch ex As Exception
			Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
		End Try
	End Sub
    Public Function f_dtt_equipos(p_str_eid As String) As DataTable
        Dim dts As New DataSet
		Dim sql_cmd As DbCommand
        If p_str_eid = "" Then
            sql_cmd = m_db.GetSqlStringCommand("sel_equ_equiposXestadoEquipo")
        Else
            sql_cmd = m_db.GetSqlStringCommand("sel_equ_equiposXestadoEquipo_m")
            m_db.AddInParameter(sql_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
		
		sql_cmd.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(sql_cmd, "@p_id_estadoEquipo", DbType.Int32, a_int_id)

		Try
            dts = m_db.ExecuteDataSet(sql_cmd)
            ' The result is also named "equ_estadoEquipo", even though it comes from the
            ' equipment-by-state procedure.
            dts.Tables(0).TableName = "equ_estadoEquipo"
            Return dts.Tables(0)
        Catch ex As Exception
			Throw New Exception(Me.GetType().Name + " - f_dttequipo : " + ex.Message)
		End Try
	End Function
    ''' <summary>
    ''' Calls ins_equ_estadoEquipo_aux with the given values and returns the "v_count" value as
    ''' text; on failure the exception message is returned in its place.
    ''' </summary>
    Public Overloads Function f_strActualizar_equ_estadoEquipo_aux(ByVal p_str_uid As String, ByVal p_str_estadoEquipo As String, ByVal p_str_estadoEquipo_codigo As String) As String
        Dim v_dtt_datos As New DataSet
        Dim v_str_msg As String = ""
    	Dim sql_registro As System.Data.Common.DbCommand
        sql_registro = m_db.GetSqlStringCommand("ins_equ_estadoEquipo_aux")
        sql_registro.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(sql_registro, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(sql_registro, "@p_estadoEquipo", DbType.String, p_str_estadoEquipo)
		m_db.AddInParameter(sql_registro, "@p_estadoEquipo_codigo", DbType.String, p_str_estadoEquipo_codigo)

        Try
            v_dtt_datos = m_db.ExecuteDataSet(sql_registro)
            ' Reads from the last result table the procedure returns, so earlier result sets are
            ' ignored; with no row, Rows(0) fails and the message is returned.
            v_str_msg = CType(v_dtt_datos.Tables(v_dtt_datos.Tables.Count - 1).Rows(0)("v_count"), String)
            v_dtt_datos.Dispose()
        Catch ex As Exception
            v_str_msg = ex.Message
        End Try
        Return v_str_msg
    End Function
    ''' <summary>
    ''' Same procedure, parameters and return handling as f_strActualizar_equ_estadoEquipo_aux,
    ''' converting "v_count" with CStr instead of CType.
    ''' </summary>
    Public Overloads Function f_strInsertar_equ_estadoEquipo_aux(ByVal p_str_uid As String, ByVal p_str_estadoEquipo As String, ByVal p_str_estadoEquipo_codigo As String) As String
        Dim v_dtt_datos As New DataSet
        Dim v_str_msg As String = ""
    	Dim sql_registro As System.Data.Common.DbCommand
    	sql_registro = m_db.GetSqlStringCommand("ins_equ_estadoEquipo_aux")
    	sql_registro.CommandType = CommandType.StoredProcedure

		m_db.AddInParameter(sql_registro, "@p_uid", DbType.String, p_str_uid)
		m_db.AddInParameter(sql_registro, "@p_estadoEquipo", DbType.String, p_str_estadoEquipo)
		m_db.AddInParameter(sql_registro, "@p_estadoEquipo_codigo", DbType.String, p_str_estadoEquipo_codigo)

        Try

            v_dtt_datos = m_db.ExecuteDataSet(sql_registro)
            v_str_msg = CStr(v_dtt_datos.Tables(v_dtt_datos.Tables.Count - 1).Rows(0)("v_count"))
            v_dtt_datos.Dispose()
        Catch ex As Exception
            v_str_msg = ex.Message
        End Try
        Return v_str_msg
    End Function
#End Region

End Class
End Namespace
