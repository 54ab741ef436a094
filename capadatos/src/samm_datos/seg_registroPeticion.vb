' Reads and writes one request-log record through stored procedures, using the Enterprise Library
' Database object built from the connection string. The loading constructor fills two parallel
' sets of fields: the public a_ fields that callers edit and the private m_ snapshot of what was
' read. f_strActualizar sends only the a_ values that differ from that snapshot, while
' f_strInsertar sends every a_ value and reads back the new id. Instance writes return an empty
' string on success and the exception text on failure. Loading, listing and auxiliary lookup throw
' a wrapped exception instead. The shared methods open their own Database object, so they need no
' instance.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data


Namespace capadatos.samm_datos

''' <summary>
''' Binary serialization copies every field except m_db, which is excluded below and is Nothing
''' after deserialization.
''' </summary>
<System.Serializable()>
Public Class seg_registroPeticion

    'atributos

    Public a_int_id As Integer = 0
    ''' <summary>
    ''' These a_ fields, together with a_int_id above, are what callers read and change; insert
    ''' sends all of them, while update compares each one with its m_ twin and sends only those that
    ''' differ.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_registroPeticion As String = ""
    Public a_str_registroPeticion_codigo As String = ""
    Public a_str_urlServicio As String = "0"
    Public a_str_modulo As String = "0"
    Public a_str_aplicacion As String = "0"
    Public a_bol_esExitosa As Boolean = False
    Public a_str_mensajeRespuesta As String = "0"
    Public a_int_id_usuario As Integer = 0
    ''' <summary>
    ''' Has no m_ twin and is never sent by insert or update; only f_str_enlazarAuxiliares fills it.
    ''' </summary>
    Public a_str_usuario_aux As String = ""
    Public a_dbl_tamanoPeticion As Double = 0

    'Propiedades
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' The m_ snapshot starts with the same defaults as the a_ fields, so on an object built with
    ''' the one-argument constructor, update sends only the fields the caller moved away from those
    ''' defaults.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_registroPeticion As String = ""
    Private m_str_registroPeticion_codigo As String = ""
    Private m_str_urlServicio As String = "0"
    Private m_str_modulo As String = "0"
    Private m_str_aplicacion As String = "0"
    Private m_bol_esExitosa As Boolean = False
    Private m_str_mensajeRespuesta As String = "0"
    Private m_int_id_usuario As Integer = 0
    Private m_str_usuario_aux As String = ""
    Private m_dbl_tamanoPeticion As Double = 0
    ''' <summary>
    ''' Set only by the loading constructor or by f_strInsertar, and readable only through the
    ''' getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Comes from the constructor and is sent as the modifying user by update and activate, and as
    ''' both the creating and modifying user by insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Excluded from serialization; f_strInsertar rebuilds it when it is Nothing, but the other
    ''' instance methods use it as it stands.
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

    '/*-------------------------------------------------------------------------------------------------------*/
    '/* nombre    : New 
    '/* proposito : Constructor de la clase
    '/*-------------------------------------------------------------------------------------------------------*/
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Builds an empty record with no database read, for later insertion.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    '/*-------------------------------------------------------------------------------------------------------*/
    '/* proposito: Cargar de la base los datos de un registroPeticion y retornar un objeto registroPeticion
    '/*-------------------------------------------------------------------------------------------------------*/
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        ' Loads one record by id, filling both the a_ fields and the m_ snapshot so a following
        ' update sends nothing but what the caller then changes.
        Dim dtrDatos As SqlClient.SqlDataReader = Nothing
        Dim cmmComando As DbCommand
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        cmmComando = m_db.GetSqlStringCommand("reg_seg_registroPeticion")
        cmmComando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        ' Only the id is passed; the procedure is expected to return columns named exactly as read
        ' below.
        m_db.AddInParameter(cmmComando, "@p_id", DbType.Int32, p_id)

        Try
            dtrDatos = m_db.ExecuteReader(cmmComando)
            ' When no row comes back, no error is raised and every field keeps its default, so
            ' a_int_id stays 0.
            If dtrDatos.Read() Then
                ' A NULL column is detected by its runtime type name and skipped, which leaves the
                ' default value in place for that field.
                If dtrDatos.Item("id").GetType.ToString <> "System.DBNull" Then
                    ' The Object from the reader is assigned with implicit conversion, so a column
                    ' whose type does not convert to the field type throws and ends in the Catch
                    ' below.
                    a_int_id = dtrDatos.Item("id")
                    ' Copying into the m_ field marks this value as unchanged for f_strActualizar.
                    m_int_id = a_int_id
                End If
                If dtrDatos.Item("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = dtrDatos.Item("uid")
                End If
                If dtrDatos.Item("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = dtrDatos.Item("eid")
                End If
                If dtrDatos.Item("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = dtrDatos.Item("active")
                    m_bol_active = a_bol_active
                End If
                If dtrDatos.Item("registroPeticion").GetType.ToString <> "System.DBNull" Then
                    a_str_registroPeticion = dtrDatos.Item("registroPeticion")
                    m_str_registroPeticion = a_str_registroPeticion
                End If
                If dtrDatos.Item("registroPeticion_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_registroPeticion_codigo = dtrDatos.Item("registroPeticion_codigo")
                    m_str_registroPeticion_codigo = a_str_registroPeticion_codigo
                End If
                If dtrDatos.Item("urlServicio").GetType.ToString <> "System.DBNull" Then
                    a_str_urlServicio = dtrDatos.Item("urlServicio")
                    m_str_urlServicio = a_str_urlServicio
                End If
                If dtrDatos.Item("modulo").GetType.ToString <> "System.DBNull" Then
                    a_str_modulo = dtrDatos.Item("modulo")
                    m_str_modulo = a_str_modulo
                End If
                If dtrDatos.Item("aplicacion").GetType.ToString <> "System.DBNull" Then
                    a_str_aplicacion = dtrDatos.Item("aplicacion")
                    m_str_aplicacion = a_str_aplicacion
                End If
                If dtrDatos.Item("esExitosa").GetType.ToString <> "System.DBNull" Then
                    a_bol_esExitosa = dtrDatos.Item("esExitosa")
                    m_bol_esExitosa = a_bol_esExitosa
                End If
                If dtrDatos.Item("mensajeRespuesta").GetType.ToString <> "System.DBNull" Then
                    a_str_mensajeRespuesta = dtrDatos.Item("mensajeRespuesta")
                    m_str_mensajeRespuesta = a_str_mensajeRespuesta
                End If
                If dtrDatos.Item("id_usuario").GetType.ToString <> "System.DBNull" Then
                    a_int_id_usuario = dtrDatos.Item("id_usuario")
                    m_int_id_usuario = a_int_id_usuario
                End If
                If dtrDatos.Item("tamanoPeticion").GetType.ToString <> "System.DBNull" Then
                    a_dbl_tamanoPeticion = dtrDatos.Item("tamanoPeticion")
                    m_dbl_tamanoPeticion = a_dbl_tamanoPeticion
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here and again in Finally; the IsClosed check makes the second
            ' close a no-op.
            If Not dtrDatos Is Nothing Then
                If Not dtrDatos.IsClosed Then dtrDatos.Close()
            End If
            ' Only the message is carried into the new exception, prefixed with the class name.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not dtrDatos Is Nothing Then
                If Not dtrDatos.IsClosed Then dtrDatos.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Updates the record whose id is a_int_id, sending only the changed columns. Leaving an
    ''' optional parameter out lets the procedure treat the column as not supplied. The m_ snapshot
    ''' is not refreshed afterwards, so a second call sends the same differences again.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim cmmComando As DbCommand
        Dim ret_int As Integer
        Dim ret_str As String = ""

        cmmComando = m_db.GetSqlStringCommand("upd_seg_registroPeticion")
        cmmComando.CommandType = CommandType.StoredProcedure

        ' The id is always sent because it selects the row to update.
        m_db.AddInParameter(cmmComando, "@p_id", DbType.Int32, a_int_id)
        ' For example, if modulo was loaded as "A" and the caller sets a_str_modulo to "B", only
        ' @p_modulo is added besides the id and user; setting it back to "A" adds nothing for that
        ' column.
        If Not a_bol_active = m_bol_active Then m_db.AddInParameter(cmmComando, "@p_active", DbType.Boolean, a_bol_active)
        If Not a_str_registroPeticion = m_str_registroPeticion Then m_db.AddInParameter(cmmComando, "@p_registroPeticion", DbType.String, a_str_registroPeticion)
        If Not a_str_registroPeticion_codigo = m_str_registroPeticion_codigo Then m_db.AddInParameter(cmmComando, "@p_registroPeticion_codigo", DbType.String, a_str_registroPeticion_codigo)
        If Not a_str_urlServicio = m_str_urlServicio Then m_db.AddInParameter(cmmComando, "@p_urlServicio", DbType.String, a_str_urlServicio)
        If Not a_str_modulo = m_str_modulo Then m_db.AddInParameter(cmmComando, "@p_modulo", DbType.String, a_str_modulo)
        If Not a_str_aplicacion = m_str_aplicacion Then m_db.AddInParameter(cmmComando, "@p_aplicacion", DbType.String, a_str_aplicacion)
        If Not a_bol_esExitosa = m_bol_esExitosa Then m_db.AddInParameter(cmmComando, "@p_esExitosa", DbType.Boolean, a_bol_esExitosa)
        If Not a_str_mensajeRespuesta = m_str_mensajeRespuesta Then m_db.AddInParameter(cmmComando, "@p_mensajeRespuesta", DbType.String, a_str_mensajeRespuesta)
        If Not a_int_id_usuario = m_int_id_usuario Then m_db.AddInParameter(cmmComando, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
        If Not a_dbl_tamanoPeticion = m_dbl_tamanoPeticion Then m_db.AddInParameter(cmmComando, "@p_tamanoPeticion", DbType.Double, a_dbl_tamanoPeticion)

        ' The modifying user is sent on every update, even when no column changed.
        m_db.AddInParameter(cmmComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command joins it and commit or rollback stays with the
            ' caller; without one it runs on its own connection.
            If Not p_trn Is Nothing Then
                ret_int = m_db.ExecuteNonQuery(cmmComando, p_trn)
            Else
                ret_int = m_db.ExecuteNonQuery(cmmComando)
            End If
        Catch ex As Exception
            ' The affected-row count is not checked, so an update that matches no row still
            ' returns an empty string.
            ret_str = ex.Message
        End Try

        Return ret_str
    End Function


    ''' <summary>
    ''' Inserts a new record from the current a_ values plus the given uid and eid, and stores the
    ''' generated id in a_int_id. The m_ snapshot is left as it was, so a later update compares
    ''' against the defaults rather than the inserted values.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Rebuilds the connection object after deserialization, when the NonSerialized field is
        ' Nothing.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim dtrDatos As SqlClient.SqlDataReader = Nothing
        Dim cmmComando As DbCommand
        Dim ret_str As String = ""

        ' The uid and eid are kept on the object before the procedure runs, so they stay set even
        ' when the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmmComando = m_db.GetSqlStringCommand("ins_seg_registroPeticion")
        cmmComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmmComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmmComando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmmComando, "@p_registroPeticion", DbType.String, a_str_registroPeticion)
        m_db.AddInParameter(cmmComando, "@p_registroPeticion_codigo", DbType.String, a_str_registroPeticion_codigo)
        m_db.AddInParameter(cmmComando, "@p_urlServicio", DbType.String, a_str_urlServicio)
        m_db.AddInParameter(cmmComando, "@p_modulo", DbType.String, a_str_modulo)
        m_db.AddInParameter(cmmComando, "@p_aplicacion", DbType.String, a_str_aplicacion)
        m_db.AddInParameter(cmmComando, "@p_esExitosa", DbType.Boolean, a_bol_esExitosa)
        m_db.AddInParameter(cmmComando, "@p_mensajeRespuesta", DbType.String, a_str_mensajeRespuesta)
        m_db.AddInParameter(cmmComando, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
        m_db.AddInParameter(cmmComando, "@p_tamanoPeticion", DbType.Double, a_dbl_tamanoPeticion)
        ' The same user id fills both the creator and the modifier of the new row.
        m_db.AddInParameter(cmmComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmmComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                dtrDatos = m_db.ExecuteReader(cmmComando, p_trn)
            Else
                dtrDatos = m_db.ExecuteReader(cmmComando)
            End If
            ' The procedure must return a row containing the new id; an empty result is reported
            ' as a failure message rather than an exception.
            If dtrDatos.Read Then
                a_int_id = dtrDatos.Item("id")
            Else
                ret_str = "No se insertó el registro"
            End If
        Catch ex As Exception
            ret_str = ex.Message
        Finally
            ' The reader is closed whether or not the insert succeeded, including when it runs
            ' inside the caller's transaction.
            If Not dtrDatos Is Nothing Then
                If Not dtrDatos.IsClosed Then dtrDatos.Close()
            End If
        End Try

        Return ret_str
    End Function


    ''' <summary>
    ''' Sets the active flag of record a_int_id to a_bol_active; m_bol_active is not updated, so a
    ''' later f_strActualizar still sees the flag as changed.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim cmmComando As DbCommand
        Dim ret_int As Integer
        Dim ret_str As String = ""

        cmmComando = m_db.GetSqlStringCommand("act_seg_registroPeticion")
        cmmComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmmComando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmmComando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmmComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                ret_int = m_db.ExecuteNonQuery(cmmComando, p_trn)
            Else
                ret_int = m_db.ExecuteNonQuery(cmmComando)
            End If
        Catch ex As Exception
            ' The message is prefixed with the class and method name, unlike f_strActualizar,
            ' which returns the bare message.
            ret_str = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try

        Return ret_str
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and flag as text, so it needs no loaded
    ''' object.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        Dim db As Database
        Dim cmmComando As DbCommand
        Dim ret_int As Integer
        Dim ret_str As String = ""

        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        cmmComando = db.GetSqlStringCommand("act_seg_registroPeticion")
        cmmComando.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so an id that is not numeric raises its exception to the
        ' caller instead of coming back as a message.
        db.AddInParameter(cmmComando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" means inactive; any other value, including "" or "false", is
        ' sent as True.
        db.AddInParameter(cmmComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmmComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                ret_int = db.ExecuteNonQuery(cmmComando, p_trn)
            Else
                ret_int = db.ExecuteNonQuery(cmmComando)
            End If
        Catch ex As Exception
            ' The message carries only the method name, because a shared method has no instance
            ' type to report.
            ret_str = " - f_strActivarXID : " + ex.Message
        End Try

        Return ret_str
    End Function

    ''' <summary>
    ''' Returns the list of records as a DataTable. An empty eid selects the base procedure; any
    ''' other eid selects the _m variant and passes the eid to it.
    ''' </summary>
    Public Shared Function f_dttseg_registroPeticiones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim dtsDatos As DataSet = New DataSet
        Dim cmmComando As DbCommand
        Dim db As Database
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmmComando = db.GetSqlStringCommand("sel_seg_registroPeticiones")
        Else
            cmmComando = db.GetSqlStringCommand("sel_seg_registroPeticiones_m")
            db.AddInParameter(cmmComando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmmComando.CommandType = CommandType.StoredProcedure
        ' Empty filter, order or field strings are left out entirely, so the procedure's own
        ' defaults apply instead of an empty value.
        If p_str_filtro <> "" Then db.AddInParameter(cmmComando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(cmmComando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(cmmComando, "@p_campos", DbType.String, p_str_campos)

        Try
            dtsDatos = db.ExecuteDataSet(cmmComando)
            ' Only the first result set is returned, renamed so that callers and serialized data
            ' see a fixed table name.
            dtsDatos.Tables(0).TableName = "seg_registroPeticion"
            Return dtsDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttseg_registroPeticiones : " + ex.Message)
        End Try

    End Function

    '/*-------------------------------------------------------------------------------------------------------*/
    '/* proposito: Lista Tabla
    '/*-------------------------------------------------------------------------------------------------------*/
    Public Shared Function f_dttListaseg_registroPeticiones(ByVal p_str_eid As String) As DataTable

        Dim dtsDatos As DataSet = New DataSet
        Dim cmmComando As DbCommand
        Dim db As Database
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmmComando = db.GetSqlStringCommand("lis_seg_registroPeticiones")
        Else
            cmmComando = db.GetSqlStringCommand("lis_seg_registroPeticiones_m")
            db.AddInParameter(cmmComando, "@p_eid", DbType.String, p_str_eid)
        End If
        cmmComando.CommandType = CommandType.StoredProcedure
        Try
            dtsDatos = db.ExecuteDataSet(cmmComando)
            dtsDatos.Tables(0).TableName = "seg_registroPeticion"
            Return dtsDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaseg_registroPeticiones : " + ex.Message)
        End Try

    End Function

    '/*-------------------------------------------------------------------------------------------------------*/
    '/* nombre    : f_str_enlazarAuxiliares
    '/* proposito: Enlaza los objetos auxiliares, y les asigna un valor. 
    '/*-------------------------------------------------------------------------------------------------------*/
    Public Sub f_str_enlazarAuxiliares()

        Dim dtsDatos As DataSet = New DataSet
        Dim cmmComando As DbCommand


        cmmComando = m_db.GetSqlStringCommand("reg_seg_registroPeticion_aux")
        cmmComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmmComando, "@p_id", DbType.Int32, a_int_id)

        Try
            dtsDatos = m_db.ExecuteDataSet(cmmComando)

            If dtsDatos.Tables.Count = 1 Then
                If dtsDatos.Tables(0).Rows.Count = 1 Then
                    a_str_usuario_aux = dtsDatos.Tables(0).Rows(0).Item("usuario")
                End If
            End If
        Catch ex As Exception
            ' Failures are thrown, not returned as text as the write methods do.
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the auxiliary procedure with the five given strings and returns the v_count value as
    ''' text. On failure it returns the exception message instead, so the caller tells the two apart
    ''' only by the content of the string.
    ''' </summary>
    Public Function f_strActualizar_seg_registroPeticion_aux(ByVal p_str_uid As String, _
                                       ByVal p_str_registroPeticion As String, _
                                       ByVal p_str_registroPeticion_codigo As String, _
                                       ByVal p_str_registroPeticion_usuario_usuario As String, _
                                       ByVal p_str_registroPeticion_usuario_usuario_codigo As String
                                       ) As String

        Dim dtsDatos As DataSet = New DataSet
        Dim cmmComando As DbCommand
        Dim ret_str As String = ""
        cmmComando = m_db.GetSqlStringCommand("ins_seg_registroPeticion_aux")
        cmmComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmmComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmmComando, "@p_registroPeticion", DbType.String, p_str_registroPeticion)
        m_db.AddInParameter(cmmComando, "@p_registroPeticion_codigo", DbType.String, p_str_registroPeticion_codigo)
        m_db.AddInParameter(cmmComando, "@p_registroPeticion_usuario_usuario", DbType.String, p_str_registroPeticion_usuario_usuario)
        m_db.AddInParameter(cmmComando, "@p_registroPeticion_usuario_usuario_codigo", DbType.String, p_str_registroPeticion_usuario_usuario_codigo)

        Try
            dtsDatos = m_db.ExecuteDataSet(cmmComando)
            ' The count is taken from the first row of the last result set; if that set has no
            ' rows, the exception text is returned instead.
            ret_str = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
            ' The DataSet is disposed only on success, because an exception skips this line.
            dtsDatos.Dispose()
        Catch ex As Exception
            ret_str = ex.Message
        End Try

        Return ret_str
    End Function

    ''' <summary>
    ''' Calls the auxiliary procedure with the five strings and returns v_count from the last result
    ''' set as text, or the exception message on failure.
    ''' </summary>
    Public Function f_strInsertar_seg_registroPeticion_aux(ByVal p_str_uid As String, _
                                       ByVal p_str_registroPeticion As String, _
                                       ByVal p_str_registroPeticion_codigo As String, _
                                       ByVal p_str_registroPeticion_usuario_usuario As String, _
                                       ByVal p_str_registroPeticion_usuario_usuario_codigo As String
                                       ) As String

        Dim dtsDatos As DataSet = New DataSet
        Dim cmmComando As DbCommand
        Dim ret_str As String = ""

        cmmComando = m_db.GetSqlStringCommand("ins_seg_registroPeticion_aux")
        cmmComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmmComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmmComando, "@p_registroPeticion", DbType.String, p_str_registroPeticion)
        m_db.AddInParameter(cmmComando, "@p_registroPeticion_codigo", DbType.String, p_str_registroPeticion_codigo)
        m_db.AddInParameter(cmmComando, "@p_registroPeticion_usuario_usuario", DbType.String, p_str_registroPeticion_usuario_usuario)
        m_db.AddInParameter(cmmComando, "@p_registroPeticion_usuario_usuario_codigo", DbType.String, p_str_registroPeticion_usuario_usuario_codigo)

        Try
            dtsDatos = m_db.ExecuteDataSet(cmmComando)
            ' Tables.Count - 1 picks the last result set, so any earlier sets the procedure
            ' returns are ignored.
            ret_str = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
            dtsDatos.Dispose()
        Catch ex As Exception
            ret_str = ex.Message
        End Try

        ' An empty string is returned only when the procedure ran but the v_count value itself is
        ' empty.
        Return ret_str
    End Function

End Class
End Namespace
