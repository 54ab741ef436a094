Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Linq
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' The class is Serializable, but the database object is excluded; the instance methods recreate
''' it before use.
''' </summary>
<Serializable()> Public Class gen_firmaContacto
    'atributos que se componen de la tabla y campos solicitados
    'los atributos son accesados por las propiedades
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_firmaContacto As String = ""
    Public a_str_firmaContacto_codigo As String = ""
    Public a_int_id_contacto As Integer = 0
    Public a_str_contacto_aux As String = ""
    Public a_str_codigoacceso As String = ""
    Public a_str_archivobinario() As Byte
    'se crean variables para almacenar los valores que se tienen al momento de crear
    'y que son las llaves primarias a veces denominadas globales
    'para luego ser usados en el proceso de modificación ya que si se modifica la llave
    'primaria nunca se podra hacer la actualizacion.
    'el único campo que no sificarà será el identity.
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_firmaContacto As String = ""
    Private m_str_firmaContacto_codigo As String = ""
    Private m_int_id_contacto As Integer = 0
    Private m_str_contacto_aux As String = ""
    Private m_str_codigoacceso As String = ""
    Private m_str_archivobinario() As Byte
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0
    'se crea una variable de tipo base de datos que se usará para las diferentes transacionales
    <NonSerialized()> Private m_db As Database
    ''' <summary>
    ''' Filled when a record is loaded by id or on insert; otherwise it stays empty.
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
    'se crea el metodo constructor para ser usado cuando se este creando
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        'se crea la instancia para proceso transacionales con referencia a la base de datos
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' Here the copies stay at their defaults, since nothing is loaded.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    'metodo constructor para nueva instancia casos lectura y actualización
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        'se crea la instancia para proceso transacionales con referencia a la base de datos
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        'se crean las variables necesarias para la ejecución de las tareas
        Dim dtrReader As SqlClient.SqlDataReader = Nothing
        ' The command text is the procedure name because the command type is set to
        ' StoredProcedure below.
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("reg_gen_firmaContacto")

        'se identifica el procedimiento como un store procedure
        dbcComando.CommandType = CommandType.StoredProcedure

        'se almacenan las variables de bitácora para poder ser usadas si se modifica el registro
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        'se crean los diferentes parámetros

        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)

        Try
            'se ejecuta el proceso con la lectura de un registro
            dtrReader = m_db.ExecuteReader(dbcComando)
            ' When no row matches, no error is raised and every field keeps its default, for
            ' example an id of 0.
            If dtrReader.Read Then
                'se almacenan los valores de la consulta
                If dtrReader("id").GetType().ToString() <> "System.DBNull" Then a_int_id = dtrReader("id")
                ' The copy is taken after the DBNull check, so a null column leaves both the field
                ' and its copy at the declared default.
                m_int_id = a_int_id
                If dtrReader("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = dtrReader("uid")
                If dtrReader("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = dtrReader("eid")
                If dtrReader("active").GetType().ToString() <> "System.DBNull" Then a_bol_active = dtrReader("active")
                m_bol_active = a_bol_active
                If dtrReader("firmaContacto").GetType().ToString() <> "System.DBNull" Then a_str_firmaContacto = dtrReader("firmaContacto")
                m_str_firmaContacto = a_str_firmaContacto
                If dtrReader("firmaContacto_codigo").GetType().ToString() <> "System.DBNull" Then a_str_firmaContacto_codigo = dtrReader("firmaContacto_codigo")
                m_str_firmaContacto_codigo = a_str_firmaContacto_codigo
                If dtrReader("id_contacto").GetType().ToString() <> "System.DBNull" Then a_int_id_contacto = dtrReader("id_contacto")
                m_int_id_contacto = a_int_id_contacto
                If dtrReader("codigoacceso").GetType().ToString() <> "System.DBNull" Then a_str_codigoacceso = dtrReader("codigoacceso")
                m_str_codigoacceso = a_str_codigoacceso
                If dtrReader("archivobinario").GetType().ToString() <> "System.DBNull" Then a_str_archivobinario = dtrReader("archivoBinario")
                m_str_archivobinario = a_str_archivobinario
            End If
        Catch ex As Exception
            'en caso de error se cierra el datareader y se eleva el error
            If dtrReader IsNot Nothing Then If Not dtrReader.IsClosed Then dtrReader.Close()
            ' The error is rethrown with the class name in front, and the reader is closed first.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            'finalmente se verifica que el datareader este cerrado
            If dtrReader IsNot Nothing Then If Not dtrReader.IsClosed Then dtrReader.Close()
        End Try
    End Sub
    'metodo para actualizar el registro
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        'se crean las variables necesarias para la ejecución de las tareas
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("upd_gen_firmaContacto")
        'se crea la variables que almacena al número de registros afectados por la consulta
        Dim intRegistrosAfectados As Integer
        Dim strMensaje As String = ""

        'se identifica el procedimiento como un store procedure
        dbcComando.CommandType = CommandType.StoredProcedure

        'se crean los diferentes parámetros
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)

        ' Each field is compared with the copy taken when the record was loaded or last updated,
        ' and only differing fields become parameters. A successful update refreshes the copies.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_firmaContacto <> m_str_firmaContacto Then m_db.AddInParameter(dbcComando, "@p_firmaContacto", DbType.String, a_str_firmaContacto)
        If a_str_firmaContacto_codigo <> m_str_firmaContacto_codigo Then m_db.AddInParameter(dbcComando, "@p_firmaContacto_codigo", DbType.String, a_str_firmaContacto_codigo)
        If a_int_id_contacto <> m_int_id_contacto Then m_db.AddInParameter(dbcComando, "@p_id_contacto", DbType.Int32, a_int_id_contacto)
        If a_str_codigoacceso <> m_str_codigoacceso Then m_db.AddInParameter(dbcComando, "@p_codigoacceso", DbType.String, a_str_codigoacceso)
        ' The parameter is sent unless both arrays are the same one, both Nothing, or hold the
        ' same bytes, so new content of the loaded length is sent too.
        If Not (a_str_archivobinario Is m_str_archivobinario OrElse (a_str_archivobinario IsNot Nothing AndAlso m_str_archivobinario IsNot Nothing AndAlso a_str_archivobinario.SequenceEqual(m_str_archivobinario))) Then m_db.AddInParameter(dbcComando, "@p_archivobinario", DbType.Binary, a_str_archivobinario)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            'si hubiese una transacción abierta se usa. 
            If p_trn IsNot Nothing Then intRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando, p_trn) Else intRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando)
            m_bol_active = a_bol_active
            m_str_firmaContacto = a_str_firmaContacto
            m_str_firmaContacto_codigo = a_str_firmaContacto_codigo
            m_int_id_contacto = a_int_id_contacto
            m_str_codigoacceso = a_str_codigoacceso
            m_str_archivobinario = a_str_archivobinario
        Catch ex As Exception
            strMensaje = ex.Message
        End Try

        ' An empty string means no exception was raised. Any failure is returned as text and is
        ' not thrown.
        Return strMensaje
    End Function
    'metodo para insertar un nuevo usuario al final del archivo ya que este es procesado directamente por el store
    'procedure
    'se deben enviar las variables par insertar y bitacorizar que 
    'no son incluidas en la clase
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        'se crean las variables necesarias para la ejecución de las tareas
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dtrReader As SqlClient.SqlDataReader = Nothing
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("ins_gen_firmaContacto")
        Dim strMensaje As String = ""
        ' uid and eid are stored before execution, so the getters return them even when the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        dbcComando.CommandType = CommandType.StoredProcedure

        'se crean los diferentes parámetros
        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(dbcComando, "@p_firmaContacto", DbType.String, a_str_firmaContacto)
        m_db.AddInParameter(dbcComando, "@p_firmaContacto_codigo", DbType.String, a_str_firmaContacto_codigo)
        m_db.AddInParameter(dbcComando, "@p_id_contacto", DbType.Int32, a_int_id_contacto)

        m_db.AddInParameter(dbcComando, "@p_codigoacceso", DbType.String, a_str_codigoacceso)
        m_db.AddInParameter(dbcComando, "@p_archivobinario", DbType.Binary, a_str_archivobinario)

        ' The same user is recorded as both creator and modifier.
        m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)

        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            'si hubiese una transacción abierta se usa
            If p_trn IsNot Nothing Then dtrReader = m_db.ExecuteReader(dbcComando, p_trn) Else dtrReader = m_db.ExecuteReader(dbcComando)

            'se lee la respuesta de la ejecución del proceso
            If dtrReader.Read Then a_int_id = dtrReader("id") Else strMensaje = "No se insertó el registro"
        Catch ex As Exception
            strMensaje = ex.Message
        Finally
            If dtrReader IsNot Nothing Then If Not dtrReader.IsClosed Then dtrReader.Close()
        End Try
        Return strMensaje
    End Function
    'metodo para activar al usuario esta dada de baja o habilitarla
    'para usar esta bitácora siempre se desactivan los registros no se borran no se afectará
    'para esto la llave primaria de la base se debe sustituir por un identity
    'que se incluye para esto.
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("act_gen_firmaContacto")
        Dim intRegistrosAfectados As Integer
        Dim strMensaje As String = ""

        dbcComando.CommandType = CommandType.StoredProcedure

        'se crean los diferentes parámetros
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        ' The current a_bol_active is sent, so it must be set to the desired state before the
        ' call.
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            'si hubiese una transacción abierta se usa. 
            If p_trn IsNot Nothing Then intRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando, p_trn) Else intRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando)
        Catch ex As Exception
            strMensaje = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return strMensaje
    End Function
    'metodo para desactivar al usuario
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        ' This shared method builds its own Database instance and does not use any instance state.
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("act_gen_firmaContacto")
        Dim intRegistrosAfectados As Integer
        Dim strMensaje As String = ""

        dbcComando.CommandType = CommandType.StoredProcedure

        'se crean los diferentes parámetros
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Any text other than "0" counts as active, so "1", "false" and "" all send True.
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            'si hubiese una transacción abierta se usa. 
            If p_trn IsNot Nothing Then intRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando, p_trn) Else intRegistrosAfectados = m_db.ExecuteNonQuery(dbcComando)
        Catch ex As Exception
            strMensaje = " - f_strActivarXID : " + ex.Message
        End Try

        Return strMensaje
    End Function
    'metodo para devolver la lista de usuarios y usar inclusive como recurso en VISTAS WEB
    Public Shared Function f_dttgen_firmaContactos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts As New DataSet
        Dim dbcComando As Common.DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' An empty or Nothing eid uses the unscoped procedure. Any other value uses the _m
        ' procedure and passes @p_eid.
        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("sel_gen_firmaContactos")
        Else
            dbcComando = m_db.GetSqlStringCommand("sel_gen_firmaContactos_m") : m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcComando.CommandType = CommandType.StoredProcedure
        'si se envia algún criterio de filtro
        If p_str_filtro <> "" Then m_db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
        Try
            dts = m_db.ExecuteDataSet(dbcComando)
            ' The table is renamed so callers always see the same name, whatever the procedure
            ' returns.
            dts.Tables(0).TableName = "gen_firmaContacto" 'se le cambia el nombre a la tabla
            Return dts.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttgen_firmaContactos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the list table, scoped by eid when one is given.
    ''' </summary>
    Public Shared Function f_dttListagen_firmaContactos(ByVal p_str_eid As String) As DataTable
        Dim dts As New DataSet
        Dim dbcComando As Common.DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            dbcComando = m_db.GetSqlStringCommand("lis_gen_firmaContactos")
        Else
            dbcComando = m_db.GetSqlStringCommand("lis_gen_firmaContactos_m") : m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        Try
            dts = m_db.ExecuteDataSet(dbcComando)
            dts.Tables(0).TableName = "gen_firmaContacto" 'se le cambia el nombre a la tabla
            Return dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListagen_firmaContactos : " + ex.Message)
        End Try
    End Function
    'metodo para enlazar los valores auxiliares del registro
    Public Sub f_str_enlazarAuxiliares()
        'se crean las variables necesarias para la ejecución de las tareas
        Dim dts As New DataSet
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbcComando As Common.DbCommand = m_db.GetSqlStringCommand("reg_gen_firmaContacto_aux")

        dbcComando.CommandType = CommandType.StoredProcedure
        'se crean los diferentes parámetros envio para cada uno un valor y se hacen iguales
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)

        Try
            dts = m_db.ExecuteDataSet(dbcComando)
            ' The value is taken only for exactly one table with one row; otherwise
            ' a_str_contacto_aux keeps its previous value.
            If dts.Tables.Count = 1 AndAlso dts.Tables(0).Rows.Count = 1 Then
                ' A null "contacto" value fails the string conversion and is rethrown with the
                ' method name.
                a_str_contacto_aux = dts.Tables(0).Rows(0).Item("contacto")
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
End Class
End Namespace
