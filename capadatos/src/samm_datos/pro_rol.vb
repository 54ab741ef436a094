Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
#Region "pro_rol"
Namespace capadatos.samm_datos
''' <summary>
''' m_db is not serialized, so after deserialization it is Nothing; the instance methods recreate it before use.
''' </summary>
<Serializable()>
Public Class pro_rol
#Region "Atributos"
    'Atributos de pro_rol
    Public a_int_id As Integer = 0 'identificador único
    Public a_bol_active As Boolean = True 'activo
    Public a_str_rol As String = "" 'rol
    Public a_str_rol_codigo As String = "" 'rol_codigo
    'Atributos de manejo interno de la clase
    Private m_int_id As Integer = 0 'identificador único
    Private m_bol_active As Boolean = True 'activo
    Private m_str_rol As String = "" 'rol
    Private m_str_rol_codigo As String = "" 'rol_codigo
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0
    'Atributos de objetos a instanciar de la clase
    <NonSerialized()> Private m_db As Database 'Objeto interno de acceso a datos
#End Region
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
    ''' Inicializa los atributos para la creacion del objeto
    ''' </summary>
    ''' <param name="p_int_idUsuarioModifico">Identificador del usuario que modificara el objeto</param>
    ''' <remarks>Crea los atributos nuevos necesarios para CrearInstancia</remarks>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        ' No database read here; the fields keep their defaults until the caller sets them before
        ' f_strInsertar.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub

    ''' <summary>
    ''' Constructor para crear esta clase y con el valor de los atributos desde la base de datos
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, _
                   ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim l_dtr_pro_rol As SqlClient.SqlDataReader = Nothing
        Dim l_dbc_comando As DbCommand

        l_dbc_comando = m_db.GetSqlStringCommand("reg_pro_rol")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_id)
        Try
            l_dtr_pro_rol = m_db.ExecuteReader(l_dbc_comando)
            ' When no row matches the id, the object keeps its defaults and a_int_id stays 0.
            If l_dtr_pro_rol.Read Then
                'obtención identificador único
                If l_dtr_pro_rol("id").GetType.ToString <> "System.DBNull" Then 'En caso de permitir nulos
                    a_int_id = l_dtr_pro_rol("id")
                    m_int_id = a_int_id
                End If
                'obtención uid
                If l_dtr_pro_rol("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = l_dtr_pro_rol("uid")
                End If
                'obtención eid
                If l_dtr_pro_rol("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = l_dtr_pro_rol("eid")
                End If
                'obtención activo
                If l_dtr_pro_rol("active").GetType.ToString <> "System.DBNull" Then 'En caso de permitir nulos
                    a_bol_active = l_dtr_pro_rol("active")
                    m_bol_active = a_bol_active
                End If
                'obtención rol
                If l_dtr_pro_rol("rol").GetType.ToString <> "System.DBNull" Then 'En caso de permitir nulos
                    a_str_rol = l_dtr_pro_rol("rol")
                    m_str_rol = a_str_rol
                End If
                'obtención rol_codigo
                If l_dtr_pro_rol("rol_codigo").GetType.ToString <> "System.DBNull" Then 'En caso de permitir nulos
                    a_str_rol_codigo = l_dtr_pro_rol("rol_codigo")
                    m_str_rol_codigo = a_str_rol_codigo
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before the wrapped exception is thrown; the IsClosed check in
            ' Finally keeps it from being closed twice.
            If l_dtr_pro_rol IsNot Nothing Then
                If Not l_dtr_pro_rol.IsClosed Then l_dtr_pro_rol.Close()
            End If
            ' The original exception is replaced by one whose message carries the class name; its
            ' stack trace is not kept.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If l_dtr_pro_rol IsNot Nothing Then
                If Not l_dtr_pro_rol.IsClosed Then l_dtr_pro_rol.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Guarda la instancia del objeto clase
    ''' </summary>
    ''' <param name="p_trn">Transacción</param>
    ''' <returns>mensaje a mostrar en caso de que no se haga la acción</returns>
    ''' <remarks>Actualiza registro</remarks>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim l_str_mensaje As String = ""
        Dim l_int_filas_actualizadas As Integer
        Dim l_ddc_comando As DbCommand 'Objeto que representa parámetro a pasar a procedimiento almacenado en base de datos

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        l_ddc_comando = m_db.GetSqlStringCommand("upd_pro_rol")
        l_ddc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_ddc_comando, "@p_id", DbType.Int32, a_int_id)
        'Si hay un cambio en active
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(l_ddc_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        'Si hay un cambio en rol
        If a_str_rol <> m_str_rol Then
            m_db.AddInParameter(l_ddc_comando, "@p_rol", DbType.String, a_str_rol)
        End If
        'Si hay un cambio en rol_codigo
        If a_str_rol_codigo <> m_str_rol_codigo Then
            m_db.AddInParameter(l_ddc_comando, "@p_rol_codigo", DbType.String, a_str_rol_codigo)
        End If
        m_db.AddInParameter(l_ddc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' Errors are returned as a message, not thrown; an empty string means the call ran, even
        ' if it changed no rows.
        Try
            ' With a transaction, the command runs on that transaction's connection so it commits
            ' or rolls back with the rest of the work.
            If p_trn IsNot Nothing Then
                l_int_filas_actualizadas = m_db.ExecuteNonQuery(l_ddc_comando, p_trn)
            Else
                l_int_filas_actualizadas = m_db.ExecuteNonQuery(l_ddc_comando)
            End If
        Catch ex As Exception
            l_str_mensaje = ex.Message
        End Try

        Return l_str_mensaje

    End Function

    ''' <summary>
    ''' Guarda un nuevo registro
    ''' </summary>
    ''' <param name="p_str_uid">identificador unico de usuario</param>
    ''' <param name="p_str_eid">identificador unico de registro</param>
    ''' <param name="p_trn">Transacción</param>
    ''' <returns>Cadena vacia o el mensaje de error</returns>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Recreate the data access object when it is Nothing, as it is after deserialization.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim l_dtr_pro_rol As SqlClient.SqlDataReader = Nothing
        Dim l_dbc_comando As DbCommand

        Dim l_str_mensaje As String = ""

        ' The uid and eid are kept on the object even when the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        l_dbc_comando = m_db.GetSqlStringCommand("ins_pro_rol")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(l_dbc_comando, "@p_rol", DbType.String, a_str_rol)
        m_db.AddInParameter(l_dbc_comando, "@p_rol_codigo", DbType.String, a_str_rol_codigo)
        ' The same user is recorded as creator and as last modifier of the new record.
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                l_dtr_pro_rol = m_db.ExecuteReader(l_dbc_comando, p_trn)
            Else
                l_dtr_pro_rol = m_db.ExecuteReader(l_dbc_comando)
            End If
            ' The insert procedure must return the new row's id as a result set; when it returns
            ' no row, that is reported as a message instead of an error.
            If l_dtr_pro_rol.Read Then
                a_int_id = l_dtr_pro_rol("id")
            Else
                l_str_mensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            l_str_mensaje = ex.Message
        Finally
            If l_dtr_pro_rol IsNot Nothing Then
                If Not l_dtr_pro_rol.IsClosed Then l_dtr_pro_rol.Close()
            End If
        End Try

        Return l_str_mensaje

    End Function

    ''' <summary>
    ''' actualiza el campo activo
    ''' </summary>
    ''' <param name="p_trn">Transacción</param>
    ''' <returns>Cadena vacia o el mensaje de error</returns>
    ''' <remarks>Actualiza el registro</remarks>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim l_str_mensaje As String = ""
        Dim l_int_filas_actualizadas As Integer
        Dim l_ddc_comando As DbCommand 'Objeto que representa parámetro a pasar a procedimiento almacenado en base de datos
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        l_ddc_comando = m_db.GetSqlStringCommand("act_pro_rol")
        l_ddc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_ddc_comando, "@p_id", DbType.Int32, a_int_id)
        ' The current value is sent whether or not it changed since loading.
        m_db.AddInParameter(l_ddc_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_ddc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                l_int_filas_actualizadas = m_db.ExecuteNonQuery(l_ddc_comando, p_trn)
            Else
                l_int_filas_actualizadas = m_db.ExecuteNonQuery(l_ddc_comando)
            End If
        Catch ex As Exception
            ' The message is prefixed with the class and method name so the caller can tell which
            ' save failed.
            l_str_mensaje = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try

        Return l_str_mensaje

    End Function

    ''' <summary>
    ''' Activa o desactiva un registro
    ''' </summary>
    ''' <param name="p_int_id">identificador unico de registro</param>
    ''' <param name="p_bol_active">valor del estado</param>
    ''' <param name="p_int_idUsuario">identificador del usuario</param>
    ''' <param name="p_trn">Transacccion de datos</param>
    ''' <returns>Mensaje de error</returns>
    ''' <remarks>Activa o desactiva el registro</remarks>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim l_str_mensaje As String = ""
        Dim l_int_filas_actualizadas As Integer
        Dim l_ddc_comando As DbCommand
        Dim l_database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        l_ddc_comando = l_database.GetSqlStringCommand("act_pro_rol")
        l_ddc_comando.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try block, so an id that is not numeric throws here instead of
        ' coming back as a message.
        l_database.AddInParameter(l_ddc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the string "0" gives False; any other value, including "", "false" or Nothing,
        ' sends True.
        l_database.AddInParameter(l_ddc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_database.AddInParameter(l_ddc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                l_int_filas_actualizadas = l_database.ExecuteNonQuery(l_ddc_comando, p_trn)
            Else
                l_int_filas_actualizadas = l_database.ExecuteNonQuery(l_ddc_comando)
            End If
        Catch ex As Exception
            l_str_mensaje = " - f_strActivarXID : " + ex.Message
        End Try

        Return l_str_mensaje
    End Function

    ''' <summary>
    ''' Devuelve una tabla de objetos con todos sus
    ''' atributos que cumplen con las condiciones del filtro
    ''' </summary>
    ''' <param name="p_str_filtro">filtro de la consulta</param>
    ''' <param name="p_str_orden">campo por el cual se ordena la consulta</param>
    ''' <param name="p_str_campos">campos a mostrar</param>
    ''' <param name="p_str_eid">identificador unico de la entidad</param>
    ''' <returns>Tabla con todas las instancias de la clase</returns>
    ''' <remarks>Devuelve una tabla con todos los registros</remarks>
    Public Shared Function f_dttpro_roles(ByVal p_str_filtro As String, _
                                          ByVal p_str_orden As String, _
                                          ByVal p_str_campos As String, _
                                          ByVal p_str_eid As String) As DataTable

        Dim l_dts_pro_rol As New DataSet
        Dim l_dbc_sentencia As DbCommand
        Dim l_database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' Nothing compares equal to "" in Visual Basic, so a missing entity id also selects the
        ' procedure without @p_eid.
        If p_str_eid = "" Then
            l_dbc_sentencia = l_database.GetSqlStringCommand("sel_pro_roles")
        Else
            l_dbc_sentencia = l_database.GetSqlStringCommand("sel_pro_roles_m")
            l_database.AddInParameter(l_dbc_sentencia, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_sentencia.CommandType = CommandType.StoredProcedure

        ' Empty filter, order and column arguments are left out of the call instead of being sent
        ' as empty strings.
        If p_str_filtro <> "" Then
            l_database.AddInParameter(l_dbc_sentencia, "@p_filtro", DbType.String, p_str_filtro)
        End If

        If p_str_orden <> "" Then
            l_database.AddInParameter(l_dbc_sentencia, "@p_orden", DbType.String, p_str_orden)
        End If

        If p_str_campos <> "" Then
            l_database.AddInParameter(l_dbc_sentencia, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            l_dts_pro_rol = l_database.ExecuteDataSet(l_dbc_sentencia)
            ' The first result table is renamed "pro_rol"; a call that returns no result set fails
            ' here and is rethrown with the method name.
            l_dts_pro_rol.Tables(0).TableName = "pro_rol"
            Return l_dts_pro_rol.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttpro_roles : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Se establece la coneccion de la base de datos para obtener todos los registros por eid
    ''' </summary>
    ''' <param name="p_str_eid">identoficador de la entidaad</param>
    ''' <returns>Tabla de la consulta</returns>
    ''' <remarks>Devuelve una tabla con todos los registros</remarks>
    Public Shared Function f_dttListapro_roles(ByVal p_str_eid As String) As DataTable

        Dim l_dts_pro_rol As New DataSet
        Dim l_dbc_sentencia As DbCommand
        Dim l_database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' An empty entity id selects the procedure without @p_eid; otherwise the _m procedure
        ' receives it.
        If p_str_eid = "" Then
            l_dbc_sentencia = l_database.GetSqlStringCommand("lis_pro_roles")
        Else
            l_dbc_sentencia = l_database.GetSqlStringCommand("lis_pro_roles_m")
            l_database.AddInParameter(l_dbc_sentencia, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_sentencia.CommandType = CommandType.StoredProcedure

        Try
            l_dts_pro_rol = l_database.ExecuteDataSet(l_dbc_sentencia)
            l_dts_pro_rol.Tables(0).TableName = "pro_rol"
            Return l_dts_pro_rol.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListapro_roles : " + ex.Message)
        End Try

    End Function
    Public Sub f_str_enlazarAuxiliares()

        Dim l_dts_pro_rol As New DataSet
        Dim l_dbc_comando As DbCommand

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        l_dbc_comando = m_db.GetSqlStringCommand("reg_pro_rol_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id)
        Try
            l_dts_pro_rol = m_db.ExecuteDataSet(l_dbc_comando)
            If (l_dts_pro_rol.Tables.Count = 1) AndAlso (l_dts_pro_rol.Tables(0).Rows.Count = 1) Then

            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub
End Class
End Namespace
#End Region
