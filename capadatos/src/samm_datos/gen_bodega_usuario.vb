Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
''' <summary>
''' Acceso a datos de la relación entre bodegas y usuarios.
''' </summary>
<Serializable()> _
Public Class gen_bodega_usuario
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_bodega_usuario As String = ""
    Public a_int_id_usuario As Integer = 0
    Public a_str_usuario_aux As String = ""
    Public a_int_id_bodega As Integer = 0
    Public a_str_bodega_aux As String = ""
    Public a_bol_sugerir As Boolean = False
    ''' <summary>
    ''' The m_ fields keep the values as read from the database and act as the baseline for
    ''' f_strActualizar. They are not refreshed after an update, so a second f_strActualizar on the
    ''' same instance sends the same changed fields again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_bodega_usuario As String = ""
    Private m_int_id_usuario As Integer = 0
    Private m_str_usuario_aux As String = ""
    Private m_int_id_bodega As Integer = 0
    Private m_str_bodega_aux As String = ""
    Private m_bol_sugerir As Boolean = False
    ''' <summary>
    ''' uid and eid are set only by loading a row or by f_strInsertar, and are read through the
    ''' getters.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' NonSerialized keeps the Database object out of the serialized instance. After
    ''' deserialization it is Nothing until f_strInsertar, f_strActualizar, f_strActivar, the _aux
    ''' methods or the sync methods f_str_actualizarXbodega and f_str_actualizarXusuario rebuild it.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
#Region "CODIGO PARA CONSIDERERAR EN LA COMPILACION."
    ''' <summary>
    ''' Método constructor que crea una nueva instancia de la clase gen_bodega_usuario.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Stores only the modifying user; all fields stay at their defaults. Used for inserts and
        ' for the sync methods.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Método constructor para un registro que crea una instancia de la clase gen_bodega_usuario.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        Dim registro As SqlDataReader = Nothing
        Dim cmdSelect As DbCommand = m_db.GetSqlStringCommand("reg_gen_bodega_usuario")
        cmdSelect.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmdSelect, "@p_id", DbType.Int32, p_id)

        ' If the id matches no row, every field keeps its default and a_int_id stays 0.
        Try
            ' Ejecutar la consulta de SQL. Dejar la conexión abierta para lectura adicional.
            registro = CType(m_db.ExecuteReader(cmdSelect), SqlDataReader)

            ' Leer primera (y única) fila y asignar valores a las variables miembro.
            If registro.Read() Then

                ' A column that is NULL is skipped, so its a_ and m_ fields stay at the defaults
                ' (0, "", True for active, False for sugerir) and still compare equal in
                ' f_strActualizar.
                If registro("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CInt(registro("id"))
                    m_int_id = a_int_id
                    'Campo tabla: gen_bodega_usuario  
                    'Tipo de Campo: int 
                End If
                If registro("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = CStr(registro("uid"))
                    'Campo tabla: gen_bodega_usuario  
                    'Tipo de Campo: nvarchar 
                End If
                If registro("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = CStr(registro("eid"))
                    'Campo tabla: gen_bodega_usuario  
                    'Tipo de Campo: nvarchar 
                End If
                If registro("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CBool(registro("active"))
                    m_bol_active = a_bol_active
                    'Campo tabla: gen_bodega_usuario  
                    'Tipo de Campo: bit 
                End If
                If registro("bodega_usuario").GetType().ToString() <> "System.DBNull" Then
                    a_str_bodega_usuario = CStr(registro("bodega_usuario"))
                    m_str_bodega_usuario = a_str_bodega_usuario
                    'Campo tabla: gen_bodega_usuario  
                    'Tipo de Campo: nvarchar 
                End If
                If registro("id_usuario").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_usuario = CInt(registro("id_usuario"))
                    m_int_id_usuario = a_int_id_usuario
                    'Campo tabla: gen_bodega_usuario  
                    'Tipo de Campo: int 
                End If
                If registro("id_bodega").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_bodega = CInt(registro("id_bodega"))
                    m_int_id_bodega = a_int_id_bodega
                    'Campo tabla: gen_bodega_usuario  
                    'Tipo de Campo: int 
                End If
                If registro("sugerir").GetType().ToString() <> "System.DBNull" Then
                    a_bol_sugerir = CBool(registro("sugerir"))
                    m_bol_sugerir = a_bol_sugerir
                    'Campo tabla: gen_bodega_usuario  
                    'Tipo de Campo: bit 
                End If
                
            End If ' If registro.Read()

        Catch excepcion As Exception   ' Cacha excepciones, alternativamente puede capturar excepciones específicas en vez de todas.
            ' The reader is closed before rethrowing. Finally checks IsClosed too, so the second
            ' close attempt is skipped.
            If Not registro Is Nothing Then
                If Not registro.IsClosed Then
                    registro.Close()
                End If
            End If
            ' Only the message of the original exception is kept, prefixed with the class name.
            Throw New Exception(MyClass.GetType().Name + "- New   : " & excepcion.Message)
        Finally
            ' Cerrar la conexión a la base de datos.
            If Not registro Is Nothing Then
                If Not registro.IsClosed Then
                    registro.Close()
                End If
            End If
        End Try 'Fin del bloque Try/Catch

    End Sub ' New

#End Region 'CODIGO PARA CONSIDERERAR EN LA COMPILACION
#Region "ActualizarCamposGenerados"
    ''' <summary>
    ''' Método utilizado para Editar.
    ''' </summary>
    ''' <returns>String con el mensaje.</returns>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Crear una instancia de la clase que se usará para llamar a los métodos 
        ' del item ExecuteNonQuery.
        Dim v_int_registrosAfectados As Integer 'Almacena el número de registros afectados
        Dim v_str_mensaje As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim cmdUpdate As DbCommand = m_db.GetSqlStringCommand("upd_gen_bodega_usuario")
        cmdUpdate.CommandType = CommandType.StoredProcedure


        ' @p_id is always sent and identifies the row to update.
        m_db.AddInParameter(cmdUpdate, "@p_id", DbType.Int32, a_int_id)

        ' Only fields whose public value differs from the snapshot taken at load are sent, so the
        ' procedure receives just the changed columns. For example, after loading a row with
        ' active True and setting a_bol_active to False, @p_active is sent while @p_id_bodega is
        ' not. On an instance built with the one-argument constructor, the snapshot holds the
        ' defaults, so only values that differ from those defaults go out.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmdUpdate, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_bodega_usuario <> m_str_bodega_usuario Then
            m_db.AddInParameter(cmdUpdate, "@p_bodega_usuario", DbType.String, a_str_bodega_usuario)
        End If
        If a_int_id_usuario <> m_int_id_usuario Then
            m_db.AddInParameter(cmdUpdate, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
        End If
        If a_int_id_bodega <> m_int_id_bodega Then
            m_db.AddInParameter(cmdUpdate, "@p_id_bodega", DbType.Int32, a_int_id_bodega)
        End If
        If a_bol_sugerir <> m_bol_sugerir Then
            m_db.AddInParameter(cmdUpdate, "@p_sugerir", DbType.Boolean, a_bol_sugerir)
        End If

        ' The modifying user is always sent, even when no other field changed.
        m_db.AddInParameter(cmdUpdate, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If Not p_trn Is Nothing Then
                ' Ejecutar la orden SQL.
                v_int_registrosAfectados = m_db.ExecuteNonQuery(cmdUpdate, p_trn)
            Else
                ' Ejecutar la orden SQL.
                v_int_registrosAfectados = m_db.ExecuteNonQuery(cmdUpdate)
            End If

        Catch excepcion As Exception   ' Cacha excepciones, alternativamente puede capturar excepciones específicas en vez de todas.
            ' Errors come back as the returned text; an empty string means success.
            v_str_mensaje = excepcion.Message
        End Try 'Fin del bloque Try/Catch

        Return v_str_mensaje
    End Function 'f_strActualizar
#End Region 'FIN CODIGO COMPILACION.
#Region "INSERTAR CAMPOS GENERADOS"
    ''' <summary>
    ''' Método utilizado para insertar.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the Database object when it is Nothing, which is the case after
        ' deserialization.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        ' Crear una instancia de la clase que se usará para llamar a los métodos del Application Block.
        Dim registro As SqlDataReader = Nothing
        Dim cmdInsert As DbCommand = m_db.GetSqlStringCommand("ins_gen_bodega_usuario")
        Dim v_str_mensaje As String = ""
        'asignar el uid y el eid
        m_str_eid = p_str_eid
        ' uid and eid are stored before the call, so the getters return them even if the insert
        ' fails.
        m_str_uid = p_str_uid
        cmdInsert.CommandType = CommandType.StoredProcedure
        'Agregar parámetros de Input para el ADO.

        m_db.AddInParameter(cmdInsert, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmdInsert, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmdInsert, "@p_bodega_usuario", DbType.String, a_str_bodega_usuario)
        m_db.AddInParameter(cmdInsert, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
        m_db.AddInParameter(cmdInsert, "@p_id_bodega", DbType.Int32, a_int_id_bodega)
        m_db.AddInParameter(cmdInsert, "@p_sugerir", DbType.Boolean, a_bol_sugerir)
        'campos de auditoria
        m_db.AddInParameter(cmdInsert, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        ' On insert, creator and last modifier are the same user.
        m_db.AddInParameter(cmdInsert, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                ' Ejecutar la orden SQL.
                registro = CType(m_db.ExecuteReader(cmdInsert, p_trn), SqlDataReader)
            Else
                ' Ejecutar la orden SQL.
                registro = CType(m_db.ExecuteReader(cmdInsert), SqlDataReader)
            End If
            ' The procedure is expected to return the new id in column "id". If no row comes back,
            ' a_int_id keeps its previous value and the message is set.
            If registro.Read Then 'obtener id insertado
                a_int_id = CInt(registro("id"))
            Else
                v_str_mensaje = "No se insertó el registro"
            End If


        Catch excepcion As Exception   ' Cacha excepciones, alternativamente puede capturar excepciones específicas en vez de todas.
            v_str_mensaje = excepcion.Message
        Finally
            If Not registro Is Nothing Then
                If Not registro.IsClosed Then
                    registro.Close()
                End If
            End If
        End Try 'Fin del bloque Try/Catch
        ' Returns "" on success; otherwise the error text, never an exception.
        Return v_str_mensaje
    End Function 'f_strInsertar
#End Region 'FIN CODIGO COMPILACION DEL ITEM CREATEINSERT
#Region "Activar"
    ''' <summary>
    ''' Método utilizado activar/desactivar un registro
    ''' </summary>
    ''' <returns>String con el mensaje.</returns>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Crear una instancia de la clase que se usará para llamar a los métodos 
        ' del item ExecuteNonQuery.
        Dim v_int_registrosAfectados As Integer 'Almacena el número de registros afectados
        Dim v_str_mensaje As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim cmdUpdate As DbCommand = m_db.GetSqlStringCommand("act_gen_bodega_usuario")
        cmdUpdate.CommandType = CommandType.StoredProcedure


        m_db.AddInParameter(cmdUpdate, "@p_id", DbType.Int32, a_int_id)
        ' The current a_bol_active is always sent, so set it before calling: False deactivates,
        ' True activates.
        m_db.AddInParameter(cmdUpdate, "@p_active", DbType.Boolean, a_bol_active)

        'campos de auditoria
        m_db.AddInParameter(cmdUpdate, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If Not p_trn Is Nothing Then
                ' Ejecutar la orden SQL.
                v_int_registrosAfectados = m_db.ExecuteNonQuery(cmdUpdate, p_trn)
            Else
                ' Ejecutar la orden SQL.
                v_int_registrosAfectados = m_db.ExecuteNonQuery(cmdUpdate)
            End If

        Catch excepcion As Exception   ' Cacha excepciones, alternativamente puede capturar excepciones específicas en vez de todas.
            ' The message is prefixed with the class name so that concatenated sync messages show
            ' their source.
            v_str_mensaje = MyClass.GetType().Name + " - f_strActivar : " & excepcion.Message
        End Try 'Fin del bloque Try/Catch
        Return v_str_mensaje
    End Function 'f_strActivar
#End Region
#Region "ActivarXID"
    ''' <summary>
    ''' Método utilizado para cambiar estado
    ''' </summary>
    ''' <returns>String con el mensaje.</returns>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        ' Crear una instancia de la clase que se usará para llamar a los métodos 
        ' del item ExecuteNonQuery.
        Dim v_int_registrosAfectados As Integer 'Almacena el número de registros afectados
        Dim v_str_mensaje As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmdUpdate As DbCommand = db.GetSqlStringCommand("act_gen_bodega_usuario")
        cmdUpdate.CommandType = CommandType.StoredProcedure


        ' CInt runs before the Try, so a non-numeric id throws to the caller instead of coming
        ' back as a message.
        db.AddInParameter(cmdUpdate, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive. Any other text, including "" or "false",
        ' activates the row.
        db.AddInParameter(cmdUpdate, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        'campos de auditoria
        db.AddInParameter(cmdUpdate, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)


        Try
            ' With p_trn Nothing the call runs on its own connection with no transaction.
            If Not p_trn Is Nothing Then
                ' Ejecutar la orden SQL.
                v_int_registrosAfectados = db.ExecuteNonQuery(cmdUpdate, p_trn)
            Else
                ' Ejecutar la orden SQL.
                v_int_registrosAfectados = db.ExecuteNonQuery(cmdUpdate)
            End If

        Catch excepcion As Exception   ' Cacha excepciones, alternativamente puede capturar excepciones específicas en vez de todas.
            ' Unlike f_strActivar, the message carries no class name because this method is
            ' Shared.
            v_str_mensaje = " - f_strActivarXID : " & excepcion.Message
        End Try 'Fin del bloque Try/Catch

        Return v_str_mensaje
    End Function 'f_strActivarXID
#End Region 'Fin codigo compilación
#Region "SELECT CON FILTROS"
    ''' <summary>
    ''' Devuelve un DataTable resultado de la consulta.
    ''' </summary>
    Public Shared Function f_dttgen_bodega_usuarios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dtsResultado As New DataSet()
        Dim cmdSelect As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' Verificar que vienen valores.
        If p_str_eid = "" Then
            cmdSelect = db.GetSqlStringCommand("sel_gen_bodega_usuarios")
        Else

            cmdSelect = db.GetSqlStringCommand("sel_gen_bodega_usuarios_m")
            db.AddInParameter(cmdSelect, "@p_eid", DbType.String, p_str_eid)
        End If
        cmdSelect.CommandType = CommandType.StoredProcedure
        ' Agregar parámetros de Input para el ADO.
        If p_str_filtro <> "" Then
            db.AddInParameter(cmdSelect, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(cmdSelect, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(cmdSelect, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ' Ejecutar la orden SQL
            dtsResultado = db.ExecuteDataSet(cmdSelect)
            ' Especificar el nombre de la tabla para facilitar el acceso a éste.
            dtsResultado.Tables(0).TableName = "gen_bodega_usuario"
            ' Devolver el resultados de la consulta.
            Return dtsResultado.Tables(0)
        Catch excepcion As Exception
            Throw New Exception("f_dttgen_bodega_usuarios : " & excepcion.Message)
        End Try 'Fin del bloque Try/Catch

    End Function 'f_dttgen_bodega_usuarios

#End Region 'Fin codigo del select seleccionar con filtros
#Region "SELECT DE LISTA - COMPLETO"
    ''' <summary>
    ''' Devuelve un DataTable resultado de la consulta
    ''' </summary>
    Public Shared Function f_dttListagen_bodega_usuarios(ByVal p_str_eid As String) As DataTable
        Dim dtsResultado As New DataSet()
        Dim cmdSelect As DbCommand
        ' Crear una instancia de la clase que se usará para llamar a los métodos del Application Block.
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' Verificar que vienen valores.
        If p_str_eid = "" Then
            cmdSelect = db.GetSqlStringCommand("lis_gen_bodega_usuarios")
        Else
            cmdSelect = db.GetSqlStringCommand("lis_gen_bodega_usuarios_m")
            db.AddInParameter(cmdSelect, "@p_eid", DbType.String, p_str_eid)
        End If
        cmdSelect.CommandType = CommandType.StoredProcedure
        Try
            ' Ejecutar la orden SQL
            dtsResultado = db.ExecuteDataSet(cmdSelect)
            ' Especificar el nombre de la tabla para facilitar el acceso a éste.
            dtsResultado.Tables(0).TableName = "gen_bodega_usuario"
            ' Devolver el resultados de la consulta.
            Return dtsResultado.Tables(0)
        Catch excepcion As Exception
            Throw New Exception(" - f_dttListagen_bodega_usuarios : " & excepcion.Message)
        End Try 'Fin del bloque Try/Catch

    End Function 'f_dttListagen_bodega_usuarios
#End Region 'Fin codigo del select lista cmb
#Region "SELECT COMBO AUXILIAR"
    '''<summary>
    '''Metodo que modifica los valores de los atributos auxiliares
    '''</summary> 
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsResultado As New DataSet()
        ' Crear una instancia de la clase que se usará para llamar a los métodos del Application Block.
        Dim cmdSelect As DbCommand = m_db.GetSqlStringCommand("reg_gen_bodega_usuario_aux")
        cmdSelect.CommandType = CommandType.StoredProcedure
        ' Agregar parámetros de Input para el ADO.
        m_db.AddInParameter(cmdSelect, "@p_id", DbType.Int32, a_int_id)
        Try
            ' Ejecutar la orden SQL.
            dtsResultado = m_db.ExecuteDataSet(cmdSelect)

            ' The auxiliary names are filled only when exactly one table with one row comes back.
            ' Otherwise a_str_usuario_aux and a_str_bodega_aux keep their previous values.
            If dtsResultado.Tables.Count = 1 Then
                If dtsResultado.Tables(0).Rows.Count = 1 Then
                    a_str_usuario_aux = CStr(dtsResultado.Tables(0).Rows(0)("usuario")) 'ID
                    a_str_bodega_aux = CStr(dtsResultado.Tables(0).Rows(0)("bodega")) 'ID
                End If
            End If

        Catch excepcion As Exception

            Throw New Exception(MyClass.GetType().Name + " - f_str_enlazarAuxiliares : " & excepcion.Message)
        End Try 'Fin del bloque Try/Catch
    End Sub 'f_str_enlazarAuxiliares
#End Region 'FIN COMBOS AUXILIARES
#Region "ACTUALIZAR EN CASCADA AUXILIARES GEN_BODEGA_USUARIO_AUX"
    '''<summary>
    '''Metodo que elimina o inserta los registros auxiliares (masibidad en gen_bodega_usuario_aux)
    '''</summary>
    '''<returns>String con el mensaje</returns>
    Public Function f_strActualizar_gen_bodega_usuario_aux(ByVal p_str_uid As String, ByVal p_str_bodega_usuario_usuario_usuario As String, ByVal p_str_bodega_usuario_usuario_usuario_codigo As String, ByVal p_str_bodega_usuario_bodega_bodega As String, ByVal p_str_bodega_usuario_bodega_bodega_codigo As String) As String
        Dim dtsResultado As New DataSet()
        Dim v_str_mensaje As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        ' Crear una instancia de la clase que se usará para llamar a los métodos del Application Block.
        Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_gen_bodega_usuario_aux")
        cmdInsertar.CommandType = CommandType.StoredProcedure
        ' Agregar parámetros de Input para el ADO
        m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmdInsertar, "@p_bodega_usuario_usuario_usuario", DbType.String, p_str_bodega_usuario_usuario_usuario)
        m_db.AddInParameter(cmdInsertar, "@p_bodega_usuario_usuario_usuario_codigo", DbType.String, p_str_bodega_usuario_usuario_usuario_codigo)
        m_db.AddInParameter(cmdInsertar, "@p_bodega_usuario_bodega_bodega", DbType.String, p_str_bodega_usuario_bodega_bodega)
        m_db.AddInParameter(cmdInsertar, "@p_bodega_usuario_bodega_bodega_codigo", DbType.String, p_str_bodega_usuario_bodega_bodega_codigo)
        Try
            ' Ejecutar la orden SQL.
            dtsResultado = m_db.ExecuteDataSet(cmdInsertar)
            ' The count is taken from the first row of the last result set, because the procedure
            ' may return several. On failure the exception message is returned instead, so the
            ' caller receives either a count or error text.
            v_str_mensaje = CStr(dtsResultado.Tables(dtsResultado.Tables.Count - 1).Rows(0)("v_count"))
            dtsResultado.Dispose()
        Catch excepcion As Exception
            v_str_mensaje = excepcion.Message
        End Try 'Fin del bloque Try/Catch
        Return v_str_mensaje
    End Function
    '''<summary>
    '''Metodo que elimina o inserta los registros auxiliares (masibidad en gen_bodega_usuario_aux)
    '''</summary>
    '''<returns>String con el mensaje</returns>
    Public Function f_strInsertar_gen_bodega_usuario_aux(ByVal p_str_uid As String, ByVal p_str_bodega_usuario_usuario_usuario As String, ByVal p_str_bodega_usuario_usuario_usuario_codigo As String, ByVal p_str_bodega_usuario_bodega_bodega As String, ByVal p_str_bodega_usuario_bodega_bodega_codigo As String) As String
        Dim dtsResultado As New DataSet()
        Dim v_str_mensaje As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_gen_bodega_usuario_aux")
        cmdInsertar.CommandType = CommandType.StoredProcedure
        ' Agregar parámetros de Input para el ADO
        m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmdInsertar, "@p_bodega_usuario_usuario_usuario", DbType.String, p_str_bodega_usuario_usuario_usuario)
        m_db.AddInParameter(cmdInsertar, "@p_bodega_usuario_usuario_usuario_codigo", DbType.String, p_str_bodega_usuario_usuario_usuario_codigo)
        m_db.AddInParameter(cmdInsertar, "@p_bodega_usuario_bodega_bodega", DbType.String, p_str_bodega_usuario_bodega_bodega)
        m_db.AddInParameter(cmdInsertar, "@p_bodega_usuario_bodega_bodega_codigo", DbType.String, p_str_bodega_usuario_bodega_bodega_codigo)
        Try
            ' Ejecutar la orden SQL.
            dtsResultado = m_db.ExecuteDataSet(cmdInsertar)
            ' Reads "v_count" from the first row of the last result set. An error comes back as
            ' message text in place of the count.
            v_str_mensaje = CStr(dtsResultado.Tables(dtsResultado.Tables.Count - 1).Rows(0)("v_count"))
            dtsResultado.Dispose()
        Catch excepcion As Exception
            v_str_mensaje = excepcion.Message
        End Try 'Fin del bloque Try/Catch
        Return v_str_mensaje
    End Function
#End Region 'FIN ACTUALIZAR CASCADA AUXILIARES gen_bodega_usuario
#Region "ACTUALIZAR BODEGAS"

    Public Function f_str_actualizarXbodega(ByVal usuario() As Integer, ByVal p_int_idbodega As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim p_str_mensaje As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        ' CreateConnection: permite crear una conexión
        ' Crear la conexión para la transacción
        Dim dbConnection As DbConnection = m_db.CreateConnection()

        Using dbConnection
            ' Abrir la conexión y comenzar a trabajar con la BD
            dbConnection.Open()

            ' BeginTransaction: comenzar un pool de transacciones

            Dim dbTrn As DbTransaction = dbConnection.BeginTransaction()

            ' Sync rule: every current row for the warehouse is first deactivated, then each
            ' selected user's row is reactivated, or a new row is inserted when the user has none.
            ' With existing users {3,5} and a selection of {5,7}, rows 3 and 5 are deactivated,
            ' row 5 is reactivated and a row for 7 is inserted. An empty array leaves every
            ' existing row inactive.
            Try
                'obtino la tabla puente
                Dim dtt_bodegas_usurios_actuales As DataTable = f_dttgen_bodega_usuarios("[id_bodega]=" & p_int_idbodega, "", "id,[id_usuario],active", p_str_eid)

                ' Must be False before the loop, because f_strActivar sends a_bol_active as the
                ' new state.
                a_bol_active = False

                For Each v_dtr_row As DataRow In dtt_bodegas_usurios_actuales.Rows
                    a_int_id = CInt(v_dtr_row("id"))
                    ' The messages from each call are concatenated, so an empty return string
                    ' means no step reported an error.
                    p_str_mensaje = p_str_mensaje + f_strActivar(dbTrn)
                Next

                For Each v_int_idbodega As Integer In usuario
                    ' Reset for each element. After the inner loop it doubles as a found flag:
                    ' True means an existing row was reactivated, False means an insert is still
                    ' needed.
                    a_bol_active = False
                    ' Insertar los registros seleccionados
                    For Each v_dtr_row As DataRow In dtt_bodegas_usurios_actuales.Rows
                        If v_int_idbodega = v_dtr_row("id_usuario") Then
                            a_bol_active = True
                            a_int_id = CInt(v_dtr_row("id"))
                            p_str_mensaje = p_str_mensaje + f_strActivar(dbTrn)
                            Exit For
                        End If
                    Next
                    ' The table is not reread after an insert, so a value repeated in the array
                    ' that had no row is inserted once per repetition.
                    If a_bol_active = False Then
                        ' Only the two keys are set here. a_str_bodega_usuario and a_bol_sugerir
                        ' go in with whatever this instance already holds, and f_strInsertar
                        ' overwrites a_int_id with the new id.
                        a_int_id_bodega = p_int_idbodega
                        a_int_id_usuario = v_int_idbodega
                        p_str_mensaje = p_str_mensaje + f_strInsertar(p_str_uid, p_str_eid, dbTrn)
                    End If

                Next

                If p_str_mensaje <> "" Then
                    Dim v_str_error As String = p_str_mensaje
                    p_str_mensaje = ""
                    Throw New Exception(v_str_error)
                End If

                ' Aprobar la transacción
                dbTrn.Commit()
            Catch ex As Exception
                ' A rollback failure is appended with its exception type, so the caller still gets
                ' text rather than an exception.
                Try
                    ' Revocar la transacción
                    dbTrn.Rollback()
                    p_str_mensaje += ex.Message
                Catch exRollback As Exception
                    p_str_mensaje += "Rollback Exception Type: " & exRollback.GetType().ToString()
                    p_str_mensaje += " - Message: " & exRollback.Message
                End Try
            Finally
                dbConnection.Close()
            End Try
        End Using

        Return p_str_mensaje
    End Function
#End Region
#Region "ACTUALIZAR USUARIOS"

    Public Function f_str_actualizarXusuario(ByVal bodega() As Integer, ByVal p_int_idusuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim p_str_mensaje As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        ' CreateConnection: permite crear una conexión
        ' Crear la conexión para la transacción
        Dim dbConnection As DbConnection = m_db.CreateConnection()

        Using dbConnection
            ' Abrir la conexión y comenzar a trabajar con la BD
            dbConnection.Open()

            ' BeginTransaction: comenzar un pool de transacciones

            Dim dbTrn As DbTransaction = dbConnection.BeginTransaction()

            ' Same sync rule as f_str_actualizarXbodega with the roles swapped. All of the user's
            ' rows are deactivated, then each warehouse in the array is reactivated or inserted.
            ' For example, existing {2,4} and selected {4} leaves only 4 active.
            Try
                'obtino la tabla puente
                Dim dtt_bodegas_usuarios_actuales As DataTable = f_dttgen_bodega_usuarios("[id_usuario]=" & p_int_idusuario, "", "id,[id_bodega],active", p_str_eid)

                ' Must be False before the loop, because f_strActivar sends a_bol_active as the
                ' new state.
                a_bol_active = False

                For Each v_dtr_row As DataRow In dtt_bodegas_usuarios_actuales.Rows
                    a_int_id = CInt(v_dtr_row("id"))
                    p_str_mensaje = p_str_mensaje + f_strActivar(dbTrn)
                Next

                For Each v_int_idbodega As Integer In bodega
                    ' Reset for each warehouse; after the inner loop, False means no row existed
                    ' and one is inserted.
                    a_bol_active = False
                    ' Insertar los registros seleccionados
                    For Each v_dtr_row As DataRow In dtt_bodegas_usuarios_actuales.Rows
                        If v_int_idbodega = v_dtr_row("id_bodega") Then
                            a_bol_active = True
                            a_int_id = CInt(v_dtr_row("id"))
                            p_str_mensaje = p_str_mensaje + f_strActivar(dbTrn)
                            Exit For
                        End If
                    Next

                    If a_bol_active = False Then
                        ' Only the two keys are set. a_int_id is overwritten by the id of the
                        ' inserted row.
                        a_int_id_usuario = p_int_idusuario
                        a_int_id_bodega = v_int_idbodega
                        p_str_mensaje = p_str_mensaje + f_strInsertar(p_str_uid, p_str_eid, dbTrn)
                    End If

                Next

                If p_str_mensaje <> "" Then
                    Dim v_str_error As String = p_str_mensaje
                    p_str_mensaje = ""
                    Throw New Exception(v_str_error)
                End If

                ' Aprobar la transacción
                dbTrn.Commit()
            Catch ex As Exception
                Try
                    ' Revocar la transacción
                    dbTrn.Rollback()
                    p_str_mensaje += ex.Message
                Catch exRollback As Exception
                    p_str_mensaje += "Rollback Exception Type: " & exRollback.GetType().ToString()
                    p_str_mensaje += " - Message: " & exRollback.Message
                End Try
            Finally
                dbConnection.Close()
            End Try
        End Using

        Return p_str_mensaje
    End Function
#End Region
End Class 'gen_bodega_usuario
End Namespace
