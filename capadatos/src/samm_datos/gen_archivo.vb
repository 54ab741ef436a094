Imports System.Data.SqlClient
Imports System.Data.Common
Namespace capadatos.samm_datos
''' <summary>
''' Archivo adjunto de un registro: el archivo vive en {ubicacionSitioPrincipal}/archivos/{tabla}/{idObjeto}/
''' (el principal en su subcarpeta principal/) y la fila guarda su nombre (archivo), su descripción
''' y su tamaño en bytes.
''' </summary>
<Serializable()> _
Public Class gen_archivo
    ''' <summary>
    ''' Public a_ fields hold the current values that insert and update send.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_archivo As String = ""
    Public a_str_descripcion As String = ""
    Public a_str_tabla As String = ""
    Public a_int_idObjeto As Integer = 0
    Public a_bol_principal As Boolean = False
    Public a_int_id_tipoArchivo As Integer = 0
    Public a_lng_tamano As Long = 0

    ''' <summary>
    ''' The m_ copies keep the values read by the loading constructor. f_strActualizar compares
    ''' against them to send only the fields that changed.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_archivo As String = ""
    Private m_str_descripcion As String = ""
    Private m_str_tabla As String = ""
    Private m_int_idObjeto As Integer = 0
    Private m_bol_principal As Boolean = False
    Private m_int_id_tipoArchivo As Integer = 0
    Private m_lng_tamano As Long = 0
    ''' <summary>
    ''' The uid and eid are read from the row on load, or taken from f_strInsertar's arguments. They
    ''' are never sent on update.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not serialized, so after deserialization only f_strInsertar rebuilds it. f_strActualizar
    ''' uses it as is.
    ''' </summary>
    <NonSerialized()> Private m_db As Database = Nothing

    ''' <summary>
    ''' Builds an empty record for insertion. The m_ snapshot stays at the field defaults.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row by id through reg_gen_archivo and fills both the a_ fields and the m_ snapshot
    ''' from it.
    ''' </summary>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim objReader As SqlDataReader = Nothing
        Dim dbcmd As DbCommand = m_db.GetSqlStringCommand("reg_gen_archivo")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, p_id)
        Try
            objReader = m_db.ExecuteReader(dbcmd)
            ' When no row matches p_id, no error is raised and every field keeps its default, so
            ' a_int_id stays 0.
            If objReader.Read Then
                ' Each column is copied only when it is not DBNull. A null column leaves the
                ' default: "", 0 or False.
                If Not IsDBNull(objReader.Item("id")) Then Me.a_int_id = objReader.Item("id")
                If Not IsDBNull(objReader.Item("uid")) Then m_str_uid = objReader.Item("uid")
                If Not IsDBNull(objReader.Item("eid")) Then m_str_eid = objReader.Item("eid")
                ' The colon puts both assignments inside the single-line If, so the snapshot is
                ' set only when the column is not null. Both values then start out equal.
                If Not IsDBNull(objReader.Item("active")) Then Me.a_bol_active = objReader.Item("active") : m_bol_active = Me.a_bol_active
                If Not IsDBNull(objReader.Item("archivo")) Then Me.a_str_archivo = objReader.Item("archivo") : m_str_archivo = Me.a_str_archivo
                If Not IsDBNull(objReader.Item("descripcion")) Then Me.a_str_descripcion = objReader.Item("descripcion") : m_str_descripcion = Me.a_str_descripcion
                If Not IsDBNull(objReader.Item("tabla")) Then Me.a_str_tabla = objReader.Item("tabla") : m_str_tabla = Me.a_str_tabla
                If Not IsDBNull(objReader.Item("idObjeto")) Then Me.a_int_idObjeto = objReader.Item("idObjeto") : m_int_idObjeto = Me.a_int_idObjeto
                If Not IsDBNull(objReader.Item("principal")) Then Me.a_bol_principal = objReader.Item("principal") : m_bol_principal = Me.a_bol_principal
                If Not IsDBNull(objReader.Item("id_tipoArchivo")) Then Me.a_int_id_tipoArchivo = objReader.Item("id_tipoArchivo") : m_int_id_tipoArchivo = Me.a_int_id_tipoArchivo
                If Not IsDBNull(objReader.Item("tamano")) Then Me.a_lng_tamano = objReader.Item("tamano") : m_lng_tamano = Me.a_lng_tamano
            End If
        Catch ex As Exception
            ' Any load failure is rethrown with the class name and "- New" before the original
            ' message.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            ' The reader is closed even when reading fails, which frees the connection the library
            ' opened for it.
            If Not objReader Is Nothing AndAlso Not objReader.IsClosed Then objReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Devuelve "" o el mensaje de error; solo envía los campos que cambiaron desde la carga.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Returns "" on success or the exception message. Errors are not rethrown.
        Dim strError As String = ""
        Dim dbcmd As DbCommand = m_db.GetSqlStringCommand("upd_gen_archivo")
        dbcmd.CommandType = CommandType.StoredProcedure
        ' The id is always sent, because it selects the row to update.
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, Me.a_int_id)
        ' A field goes only when it differs from the snapshot. For example, if a row loaded with
        ' descripcion "A" is changed to "B", the call sends only @p_id, @p_descripcion and the
        ' user. Setting the field back to "A" sends nothing for it.
        If Me.a_bol_active <> m_bol_active Then m_db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        If Me.a_str_archivo <> m_str_archivo Then m_db.AddInParameter(dbcmd, "@p_archivo", DbType.String, Me.a_str_archivo)
        If Me.a_str_descripcion <> m_str_descripcion Then m_db.AddInParameter(dbcmd, "@p_descripcion", DbType.String, Me.a_str_descripcion)
        If Me.a_str_tabla <> m_str_tabla Then m_db.AddInParameter(dbcmd, "@p_tabla", DbType.String, Me.a_str_tabla)
        If Me.a_int_idObjeto <> m_int_idObjeto Then m_db.AddInParameter(dbcmd, "@p_idObjeto", DbType.Int32, Me.a_int_idObjeto)
        If Me.a_bol_principal <> m_bol_principal Then m_db.AddInParameter(dbcmd, "@p_principal", DbType.Boolean, Me.a_bol_principal)
        If Me.a_int_id_tipoArchivo <> m_int_id_tipoArchivo Then m_db.AddInParameter(dbcmd, "@p_id_tipoArchivo", DbType.Int32, Me.a_int_id_tipoArchivo)
        If Me.a_lng_tamano <> m_lng_tamano Then m_db.AddInParameter(dbcmd, "@p_tamano", DbType.Int64, Me.a_lng_tamano)
        ' The modifying user is sent on every update, even when no field changed.
        m_db.AddInParameter(dbcmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ' The affected row count is ignored, so an id that matches no row still returns
                ' "".
                m_db.ExecuteNonQuery(dbcmd, p_trn)
            Else
                m_db.ExecuteNonQuery(dbcmd)
            End If
        Catch ex As Exception
            ' The snapshot is not refreshed after an update. A second call compares against the
            ' loaded values again and resends the same changed fields.
            strError = ex.Message
        End Try
        Return strError
    End Function

    ''' <summary>
    ''' Inserta y deja el id nuevo en a_int_id; devuelve "" o el mensaje de error.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the Database after deserialization, so an object sent across a serialization
        ' boundary can still be inserted.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dr As SqlDataReader = Nothing
        Dim strError As String = ""
        Dim dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_gen_archivo")
        m_str_uid = p_str_uid
        m_str_eid = p_str_eid
        dbcmd.CommandType = CommandType.StoredProcedure
        ' Every field is sent regardless of the snapshot. The m_ copies are not updated
        ' afterwards, so a later f_strActualizar on the same object treats every non-default field
        ' as changed.
        m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbcmd, "@p_archivo", DbType.String, Me.a_str_archivo)
        m_db.AddInParameter(dbcmd, "@p_descripcion", DbType.String, Me.a_str_descripcion)
        m_db.AddInParameter(dbcmd, "@p_tabla", DbType.String, Me.a_str_tabla)
        m_db.AddInParameter(dbcmd, "@p_idObjeto", DbType.Int32, Me.a_int_idObjeto)
        m_db.AddInParameter(dbcmd, "@p_principal", DbType.Boolean, Me.a_bol_principal)
        m_db.AddInParameter(dbcmd, "@p_id_tipoArchivo", DbType.Int32, Me.a_int_id_tipoArchivo)
        m_db.AddInParameter(dbcmd, "@p_tamano", DbType.Int64, Me.a_lng_tamano)
        ' One user id fills both the creator and the modifier of the new row.
        m_db.AddInParameter(dbcmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ' With a transaction, the insert joins the caller's transaction, and the caller
                ' commits or rolls it back.
                dr = m_db.ExecuteReader(dbcmd, p_trn)
            Else
                dr = m_db.ExecuteReader(dbcmd)
            End If
            ' Only the first row's id column is read as the new key. No row at all counts as a
            ' failed insert.
            If dr.Read = True Then
                Me.a_int_id = dr("id")
            Else
                strError = "No se insertó el registro"
            End If
        Catch ex As Exception
            strError = ex.Message
        Finally
            ' The reader is closed in every case, which releases the connection when no
            ' transaction was passed.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
        Return strError
    End Function

    ''' <summary>
    ''' Un eid vacío usa el procedimiento sin _m; si no, el _m con el eid.
    ''' </summary>
    Public Shared Function f_dttgen_archivos(ByVal p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        ' Optional parts are added only when non-empty, and an empty eid picks the procedure
        ' without _m. The first table is returned as gen_archivo.
        Dim ds As New DataSet
        Dim dbcmd As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcmd = db.GetSqlStringCommand("sel_gen_archivos")
        Else
            dbcmd = db.GetSqlStringCommand("sel_gen_archivos_m")
            db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then db.AddInParameter(dbcmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbcmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbcmd, "@p_campos", DbType.String, p_str_campos)
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ds.Tables(0).TableName = "gen_archivo"
            Return ds.Tables(0)
        Catch ex As Exception
            ' Any failure, including a result with no table, is rethrown prefixed with the method
            ' name.
            Throw New Exception("f_dttgen_archivos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Archivos de la orden p_int_idDocumento que se envían cuando el documento está en el estado
    ''' p_str_estadoTipoDocumento_codigo, con su ruta relativa al sitio principal en la columna ruta.
    ''' </summary>
    Public Shared Function f_dtt_obtenerArchivosXEstadoDocumento(ByVal p_int_idDocumento As Integer, ByVal p_str_estadoTipoDocumento_codigo As String, ByVal p_int_idUsuario As Integer) As DataTable
        ' All three parameters are always sent to a single procedure. The result table is also
        ' named gen_archivo, like the one from f_dttgen_archivos.
        Dim ds As New DataSet
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcmd As DbCommand = db.GetSqlStringCommand("sel_gen_archivosXEstadoDocumento")
        dbcmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(dbcmd, "@p_id_documento", DbType.Int32, p_int_idDocumento)
        db.AddInParameter(dbcmd, "@p_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_codigo)
        db.AddInParameter(dbcmd, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ds.Tables(0).TableName = "gen_archivo"
            Return ds.Tables(0)
        Catch ex As Exception
            ' Failures are wrapped the same way as in the list method, prefixed with this method's
            ' name.
            Throw New Exception("f_dtt_obtenerArchivosXEstadoDocumento : " + ex.Message)
        End Try
    End Function
End Class
End Namespace
