' Maps one database record that links a document to a document-state type and a reason to a class,
' with stored procedures for each step. A constructor loads the record by id into paired editable
' and loaded fields. Update, insert and activate send those fields back, and shared functions
' return rows as a DataTable. The two actualizarX methods sync a set of links in one transaction
' by deactivating every current row for a key, reactivating matches and inserting the rest. These
' methods reuse the instance's a_int_id and a_bol_active, so a call changes whatever those fields
' held before.
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Public a_ fields hold the values callers edit. Private m_ fields keep the values as read from or last saved to
''' the database, so f_strActualizar can tell which fields changed. The write methods report errors
''' as returned text, with "" meaning success.
''' </summary>
<Serializable()> _
Public Class doc_documento_estadoTipoDocumento

    Public a_int_id As Integer = 0
    ''' <summary>
    ''' The state f_strActivar sends; the actualizarX methods set it to False or True before each
    ''' call they make.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_documento_estadoTipoDocumento As String = ""
    Public a_str_notas As String = ""
    Public a_int_id_documento As Integer = 0
    ''' <summary>
    ''' The _aux strings are filled only by f_str_enlazarAuxiliares; none of the write methods sends
    ''' them.
    ''' </summary>
    Public a_str_documento_aux As String = ""
    Public a_int_id_estadoTipoDocumento As Integer = 0
    Public a_str_estadoTipoDocumento_aux As String = ""
    Public a_int_id_motivoestado As Integer = 0
    Public a_str_motivoestado_aux As String = ""
    ''' <summary>
    ''' The constructor sets these copies together with the a_ fields, and f_strActualizar refreshes
    ''' them after a successful call; f_strInsertar leaves them as they were, so an update after an
    ''' insert on the same instance compares against those earlier values.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documento_estadoTipoDocumento As String = ""
    Private m_str_notas As String = ""
    Private m_int_id_documento As Integer = 0
    Private m_str_documento_aux As String = ""
    Private m_int_id_estadoTipoDocumento As Integer = 0
    Private m_str_estadoTipoDocumento_aux As String = ""
    Private m_int_id_motivoestado As Integer = 0
    Private m_str_motivoestado_aux As String = ""
    ''' <summary>
    ''' uid and eid have no editable copy; they come from the loaded row or from the arguments of
    ''' f_strInsertar.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set by both constructors and sent as the modifying user by update, activate and insert,
    ''' which also sends it as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0


    ''' <summary>
    ''' Not serialized, so an instance rebuilt from serialization has no database object.
    ''' f_strInsertar, f_strActualizar, f_strActivar and the two f_str_actualizarX methods
    ''' recreate it before use.
    ''' </summary>
    <NonSerialized()> Private m_db As Database


    ''' <summary>
    ''' uid and eid stay empty until a load finds non-null values or f_strInsertar sets them.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    '''<summary>
    ''' Constructor de la clase Doc Documento Estado Tipo Documento
    '''</summary>  
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Builds the database object and keeps every field at its default, which makes this the
        ' starting point for a new record before f_strInsertar.
        Dim l_cnx_conexion As New conexion
        m_db = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim l_cnx_conexion As New conexion
        m_db = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        Dim command As System.Data.Common.DbCommand

        Dim dr As SqlClient.SqlDataReader = Nothing


        command = m_db.GetSqlStringCommand("reg_doc_documento_estadoTipoDocumento")
        command.CommandType = System.Data.CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(command, "@p_id", DbType.Int32, p_id)

        Try

            dr = m_db.ExecuteReader(command)

            If dr.Read() Then
                ' Each column is tested by its runtime type name; a null column leaves both copies
                ' at their default, e.g. a null notas gives "" on both sides, so an update will
                ' not send notas until it is edited.
                If Not dr("id").GetType().ToString() = "System.DBNull" Then
                    ' The reader returns Object, and the assignment depends on Visual Basic
                    ' converting it to the field's type.
                    a_int_id = dr("id")
                    m_int_id = a_int_id
                End If
                ' uid and eid are kept only in the private fields, so callers can read them
                ' through the getters but cannot edit them.
                If Not dr("uid").GetType().ToString() = "System.DBNull" Then
                    m_str_uid = dr("uid")
                End If
                If Not dr("eid").GetType().ToString() = "System.DBNull" Then
                    m_str_eid = dr("eid")
                End If
                If Not dr("active").GetType().ToString() = "System.DBNull" Then
                    a_bol_active = dr("active")
                    m_bol_active = a_bol_active
                End If
                If Not dr("documento_estadoTipoDocumento").GetType().ToString() = "System.DBNull" Then
                    a_str_documento_estadoTipoDocumento = dr("documento_estadoTipoDocumento")
                    m_str_documento_estadoTipoDocumento = a_str_documento_estadoTipoDocumento
                End If
                If Not dr("notas").GetType().ToString() = "System.DBNull" Then
                    a_str_notas = dr("notas")
                    m_str_notas = a_str_notas
                End If
                If Not dr("id_documento").GetType().ToString() = "System.DBNull" Then
                    a_int_id_documento = dr("id_documento")
                    m_int_id_documento = a_int_id_documento
                End If
                If Not dr("id_estadoTipoDocumento").GetType().ToString() = "System.DBNull" Then
                    a_int_id_estadoTipoDocumento = dr("id_estadoTipoDocumento")
                    m_int_id_estadoTipoDocumento = a_int_id_estadoTipoDocumento
                End If
                If Not dr("id_motivoestado").GetType().ToString() = "System.DBNull" Then
                    a_int_id_motivoestado = dr("id_motivoestado")
                    m_int_id_motivoestado = a_int_id_motivoestado
                End If

            End If
        Catch ex As Exception
            ' The reader is closed before the error is rethrown with the class name prefixed; the
            ' Finally block runs as well, and the IsClosed test makes that second close do
            ' nothing.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)

        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Actualizar Doc Documento Estado Tipo Documento
    ''' </summary>
    ''' <param name="p_trn">Transaccion de base de datos </param>
    ''' <returns>string</returns>
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        'Declaración de variables

        Dim obj_resultado As Integer
        ' Stays "" on success; on failure it gets the exception message, and because the loaded
        ' copies are then not refreshed, the changed fields still differ and a retry sends them
        ' again.
        Dim str_resultado As String = ""

        Dim command As System.Data.Common.DbCommand


        ' Recreated here when the instance came from serialization without a database object.
        If m_db Is Nothing Then
            Dim str_cn As New conexion
            m_db = conexion.CrearBaseDatos(str_cn.f_str_cadenaConexion())
        End If
        command = m_db.GetSqlStringCommand("upd_doc_documento_estadoTipoDocumento")
        command.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(command, "@p_id", DbType.Int32, a_int_id)

        ' Only fields whose editable value differs from the value held since load are sent. The
        ' procedure then receives @p_id, the changed values and the user. The loaded copies are
        ' refreshed after a successful call, so a later call compares against the values last
        ' saved.
        If Not a_bol_active = m_bol_active Then m_db.AddInParameter(command, "@p_active", DbType.Boolean, a_bol_active)
        If Not a_str_documento_estadoTipoDocumento = m_str_documento_estadoTipoDocumento Then m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento", DbType.String, a_str_documento_estadoTipoDocumento)
        If Not a_str_notas = m_str_notas Then m_db.AddInParameter(command, "@p_notas", DbType.String, a_str_notas)
        If Not a_int_id_documento = m_int_id_documento Then m_db.AddInParameter(command, "@p_id_documento", DbType.Int32, a_int_id_documento)
        If Not a_int_id_estadoTipoDocumento = m_int_id_estadoTipoDocumento Then m_db.AddInParameter(command, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        If Not a_int_id_motivoestado = m_int_id_motivoestado Then m_db.AddInParameter(command, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)

        ' The user parameter is sent even when nothing changed, so the procedure still runs.
        ' Example: with only notas edited, it receives @p_id, @p_notas and @p_id_usuario_Modifico.
        m_db.AddInParameter(command, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                ' With a transaction, the command runs on the caller's connection and commits or
                ' rolls back with it; without one, the library runs it on a connection of its own.
                obj_resultado = m_db.ExecuteNonQuery(command, p_trn)
            Else
                obj_resultado = m_db.ExecuteNonQuery(command)
            End If
            ' Refreshed only after the call returned without an exception, so the copies match
            ' what was just saved.
            m_bol_active = a_bol_active
            m_str_documento_estadoTipoDocumento = a_str_documento_estadoTipoDocumento
            m_str_notas = a_str_notas
            m_int_id_documento = a_int_id_documento
            m_int_id_estadoTipoDocumento = a_int_id_estadoTipoDocumento
            m_int_id_motivoestado = a_int_id_motivoestado
        Catch ex As Exception
            str_resultado = ex.Message
        End Try
        Return str_resultado
    End Function
    '''<summary>
    ''' Método que inserta un(a) Doc Documento Estado Tipo Documento
    '''</summary>
    ''' <param name="p_trn">Transaccion</param> 
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String

        If m_db Is Nothing Then
            Dim l_cnx_conexion As New conexion
            m_db = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        End If
        'Declaración de variables 
        Dim command As System.Data.Common.DbCommand
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim str_resultado As String = ""
        ' Stored before the call, so the getters return these values even if the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        command = m_db.GetSqlStringCommand("ins_doc_documento_estadoTipoDocumento")
        command.CommandType = System.Data.CommandType.StoredProcedure
        ' The insert sends every editable field except active and id; the creating and modifying
        ' user are both the user given to the constructor.
        m_db.AddInParameter(command, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(command, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento", DbType.String, a_str_documento_estadoTipoDocumento)
        m_db.AddInParameter(command, "@p_notas", DbType.String, a_str_notas)
        m_db.AddInParameter(command, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(command, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(command, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
        m_db.AddInParameter(command, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(command, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                ' The procedure is read as returning a row whose "id" column holds the new key.
                dr = m_db.ExecuteReader(command, p_trn)
            Else
                dr = m_db.ExecuteReader(command)
            End If
            ' An empty result is reported as text and leaves a_int_id unchanged.
            If dr.Read() Then
                ' Only a_int_id is set; m_int_id keeps its earlier value.
                a_int_id = dr("id")
            Else
                str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_resultado = ex.Message
        Finally
            ' Closing the reader here matters inside a shared transaction: with SqlClient, an open
            ' reader on a connection stops the next command on it, as in the actualizarX loops.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try
        Return str_resultado
    End Function

    ''' <summary>
    ''' Activar Doc Documento Estado Tipo Documento
    ''' </summary>
    ''' <param name="p_trn">Transaccion de base de datos </param>
    ''' <returns>string</returns>
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        'Declaración de variables
        Dim command As System.Data.Common.DbCommand
        Dim obj_resultado As Integer
        Dim str_resultado As String = ""
        If m_db Is Nothing Then
            Dim l_cnx_conexion As New conexion
            m_db = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        End If
        ' Used both to activate and to deactivate; the new state is whatever a_bol_active holds at
        ' the call.
        command = m_db.GetSqlStringCommand("act_doc_documento_estadoTipoDocumento")
        command.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(command, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(command, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(command, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                obj_resultado = m_db.ExecuteNonQuery(command, p_trn)
            Else
                obj_resultado = m_db.ExecuteNonQuery(command)
            End If
        Catch ex As Exception
            ' The message is prefixed with the class and method name, unlike f_strActualizar,
            ' which returns the bare message.
            str_resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return str_resultado
    End Function
    ''' <summary>
    ''' Activar/Desactivar Doc Documento Estado Tipo Documento por id
    ''' </summary>   
    ''' <param name="p_int_id">Identificador único de Doc Documento Estado Tipo Documento </param>
    ''' <param name="p_bol_active">Estado del registro </param>
    ''' <param name="p_int_idUsuario">Identificador del usuario </param>
    ''' <param name="p_trn">Transacion </param>
    ''' <returns>string</returns>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
        'Declaración de variables
        Dim command As System.Data.Common.DbCommand
        Dim obj_resultado As Integer
        Dim str_resultado As String = ""

        Dim l_cnx_conexion As New conexion
        ' Shared, so it builds its own database object on each call; p_trn is required but may be
        ' Nothing to run without a transaction.
        Dim m_db As Database = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        command = m_db.GetSqlStringCommand("act_doc_documento_estadoTipoDocumento")
        command.CommandType = System.Data.CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id raises an exception to the caller instead
        ' of coming back as text.
        m_db.AddInParameter(command, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the string "0" gives False; any other value, e.g. "1" or "", gives True.
        m_db.AddInParameter(command, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(command, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                obj_resultado = m_db.ExecuteNonQuery(command, p_trn)
            Else
                obj_resultado = m_db.ExecuteNonQuery(command)
            End If
        Catch ex As Exception
            str_resultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return str_resultado
    End Function
    Public Shared Function f_dttdoc_documento_estadoTipoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim command As System.Data.Common.DbCommand

        Dim l_cnx_conexion As New conexion()
        Dim m_db As Database = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        If p_str_eid = "" Then
            command = m_db.GetSqlStringCommand("sel_doc_documento_estadoTipoDocumentos")
        Else
            command = m_db.GetSqlStringCommand("sel_doc_documento_estadoTipoDocumentos_m")
            m_db.AddInParameter(command, "@p_eid", DbType.String, p_str_eid)
        End If

        command.CommandType = System.Data.CommandType.StoredProcedure
        ' Empty filter, order or field strings are left out. Example: the actualizarX call passes
        ' "[id_documento]=5", "" and "id,[id_estadoTipoDocumento],active", so @p_filtro and
        ' @p_campos are sent and @p_orden is not.
        If Not p_str_filtro = "" Then m_db.AddInParameter(command, "@p_filtro", DbType.String, p_str_filtro)
        If Not p_str_orden = "" Then m_db.AddInParameter(command, "@p_orden", DbType.String, p_str_orden)
        If Not p_str_campos = "" Then m_db.AddInParameter(command, "@p_campos", DbType.String, p_str_campos)

        Try
            ds = m_db.ExecuteDataSet(command)
            ' Only the first result set is returned, renamed to the class name.
            ds.Tables(0).TableName = "doc_documento_estadoTipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_documento_estadoTipoDocumentos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lista Doc Documento Estado Tipo Documento 
    ''' </summary>
    ''' <returns>DataTable</returns>
    Public Shared Function f_dttListadoc_documento_estadoTipoDocumentos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim command As System.Data.Common.DbCommand

        Dim l_cnx_conexion As New conexion()
        Dim m_db As Database = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        ' Same eid choice as the filtered listing, but with no filter, order or field parameters.
        If p_str_eid = "" Then
            command = m_db.GetSqlStringCommand("lis_doc_documento_estadoTipoDocumentos")
        Else
            command = m_db.GetSqlStringCommand("lis_doc_documento_estadoTipoDocumentos_m")
            m_db.AddInParameter(command, "@p_eid", DbType.String, p_str_eid)
        End If


        command.CommandType = System.Data.CommandType.StoredProcedure

        Try
            ds = m_db.ExecuteDataSet(command)
            ds.Tables(0).TableName = "doc_documento_estadoTipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_documento_estadoTipoDocumentos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs on the instance's database object without recreating it. The _aux strings are set only
    ''' when the procedure returns exactly one table with exactly one row; otherwise they keep their
    ''' values.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        Dim command As System.Data.Common.DbCommand


        command = m_db.GetSqlStringCommand("reg_doc_documento_estadoTipoDocumento_aux")
        command.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(command, "@p_id", DbType.Int32, Me.a_int_id)

        Try
            ds = m_db.ExecuteDataSet(command)
            If ds.Tables.Count = 1 Then
                If ds.Tables(0).Rows.Count = 1 Then
                    ' A null in any of these columns fails the conversion to String, and the error
                    ' is rethrown wrapped with the method name.
                    Me.a_str_documento_aux = ds.Tables(0).Rows(0)("documento")
                    Me.a_str_estadoTipoDocumento_aux = ds.Tables(0).Rows(0)("estadoTipoDocumento")
                    Me.a_str_motivoestado_aux = ds.Tables(0).Rows(0)("motivoestado")
                End If
            End If
        Catch ex As Exception
            Throw New Exception((Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Sends uid and the descriptive strings to the ins_ aux procedure and returns the "v_count"
    ''' value from the first row of the last result table. A result with no table or no row raises
    ''' an error, which is caught and returned as its message.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_estadoTipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_documento_estadoTipoDocumento_documento_documento As String, ByVal p_str_documento_estadoTipoDocumento_documento_documento_codigo As String, ByVal p_int_documento_estadoTipoDocumento_documento_documento_numero As Integer, ByVal p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo As String, ByVal p_str_documento_estadoTipoDocumento_motivoestado_motivoestado As String, ByVal p_str_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo As String) As String
        'Declaración de variables
        Dim rs As New DataSet
        Dim str_resultado As String = ""
        Dim command As System.Data.Common.DbCommand
        command = m_db.GetSqlStringCommand("ins_doc_documento_estadoTipoDocumento_aux")
        command.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(command, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_documento_documento", DbType.String, p_str_documento_estadoTipoDocumento_documento_documento)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_documento_documento_codigo", DbType.String, p_str_documento_estadoTipoDocumento_documento_documento_codigo)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_documento_documento_numero", DbType.Int32, p_int_documento_estadoTipoDocumento_documento_documento_numero)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_motivoestado_motivoestado", DbType.String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo", DbType.String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo)
        Try
            rs = m_db.ExecuteDataSet(command)
            ' The Object value is converted to String, so on success the result is the count as
            ' text, not "".
            str_resultado = rs.Tables(rs.Tables.Count - 1).Rows(0).Item("v_count")
            rs.Dispose()

        Catch ex As Exception
            str_resultado = ex.Message
        End Try
        Return str_resultado
    End Function
    ''' <summary>
    ''' Builds the same command and reads the result the same way as
    ''' f_strActualizar_doc_documento_estadoTipoDocumento_aux.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_estadoTipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_documento_estadoTipoDocumento_documento_documento As String, ByVal p_str_documento_estadoTipoDocumento_documento_documento_codigo As String, ByVal p_int_documento_estadoTipoDocumento_documento_documento_numero As Integer, ByVal p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo As String, ByVal p_str_documento_estadoTipoDocumento_motivoestado_motivoestado As String, ByVal p_str_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo As String) As String
        'Declaración de variables
        Dim rs As New DataSet
        Dim command As System.Data.Common.DbCommand
        Dim str_resultado As String = ""


        command = m_db.GetSqlStringCommand("ins_doc_documento_estadoTipoDocumento_aux")
        command.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(command, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_documento_documento", DbType.String, p_str_documento_estadoTipoDocumento_documento_documento)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_documento_documento_codigo", DbType.String, p_str_documento_estadoTipoDocumento_documento_documento_codigo)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_documento_documento_numero", DbType.Int32, p_int_documento_estadoTipoDocumento_documento_documento_numero)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_motivoestado_motivoestado", DbType.String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado)
        m_db.AddInParameter(command, "@p_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo", DbType.String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo)
        Try
            rs = m_db.ExecuteDataSet(command)
            str_resultado = rs.Tables(rs.Tables.Count - 1).Rows(0).Item("v_count")
            rs.Dispose()

        Catch ex As Exception
            str_resultado = ex.Message
        End Try
        Return str_resultado
    End Function
    ''' <summary>
    ''' Makes the active state types of one document match the array. Example: rows id 10 with state
    ''' 1 and id 11 with state 2, and array {2,3}. Both rows are first deactivated, row 11 is
    ''' reactivated for 2, and a new row is inserted for 3. An empty array leaves every row
    ''' inactive. A repeated value, e.g. {3,3}, inserts twice, because dt is not reread.
    ''' </summary>
    Public Function f_str_actualizarXdocumento(ByVal estadoTipoDocumento() As Integer, ByVal p_int_iddocumento As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim str_resultado As String = ""

        If m_db Is Nothing Then
            Dim l_cnx_conexion As New conexion
            m_db = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        End If
        Using connection As System.Data.Common.DbConnection = Me.m_db.CreateConnection()
            connection.Open()
            Dim transaction As System.Data.Common.DbTransaction = connection.BeginTransaction()
            Try
                ' The listing runs through the shared method on its own connection, outside the
                ' transaction, before any write, so it shows the rows as they were before this
                ' call.
                Dim dt As System.Data.DataTable = Me.f_dttdoc_documento_estadoTipoDocumentos("[id_documento]=" & p_int_iddocumento, "", "id,[id_estadoTipoDocumento],active", p_str_eid)
                ' False here makes every f_strActivar in this loop a deactivation.
                Me.a_bol_active = False
                For Each dr As DataRow In dt.Rows
                    Me.a_int_id = dr("id")
                    str_resultado = str_resultado & Me.f_strActivar(transaction)
                Next

                For Each intid As Integer In estadoTipoDocumento
                    Me.a_bol_active = False
                    For Each dr As DataRow In dt.Rows
                        ' The stored state id is compared with each requested one; the first match
                        ' is reactivated and the search stops.
                        If intid = dr("id_estadoTipoDocumento") Then
                            Me.a_bol_active = True
                            Me.a_int_id = dr("id")
                            str_resultado = str_resultado & Me.f_strActivar(transaction)
                            Exit For
                        End If
                    Next
                    ' a_bol_active doubles as the found flag: it is still False only if no
                    ' existing row matched intid.
                    If Not Me.a_bol_active Then
                        ' The insert also sends the other a_ fields as the instance holds them
                        ' (notas, motivoestado, the text field), and a successful insert
                        ' overwrites a_int_id with the new key.
                        Me.a_int_id_documento = p_int_iddocumento
                        Me.a_int_id_estadoTipoDocumento = intid
                        str_resultado = str_resultado & Me.f_strInsertar(p_str_uid, p_str_eid, transaction)
                    End If
                Next

                ' f_strActivar and f_strInsertar report failures as returned text instead of
                ' throwing. Their messages are appended to the result, and any message causes a
                ' rollback instead of the commit.
                If str_resultado = "" Then
                    transaction.Commit()
                Else
                    transaction.Rollback()
                End If
            Catch ex As Exception
                ' The nested Try keeps a failing rollback from escaping; its type and message are
                ' appended to the result instead.
                Try
                    transaction.Rollback()
                    str_resultado = str_resultado & ex.Message
                Catch exRollback As Exception
                    str_resultado = str_resultado & "Rollback Exception Type: " & exRollback.GetType().ToString()
                    str_resultado = str_resultado & " - Message: " & exRollback.Message
                End Try
            Finally
                ' Closes the connection on every path; the Using block then disposes it.
                connection.Close()
            End Try
        End Using
        Return str_resultado
    End Function
    

    ''' <summary>
    ''' Same sync as f_str_actualizarXdocumento with the roles swapped: the fixed key is the state
    ''' type and the array holds document ids, e.g. array {7} for state 4 reactivates the row with
    ''' document 7 or inserts document 7 with state 4.
    ''' </summary>
    Public Function f_str_actualizarXestadoTipoDocumento(ByVal documento() As Integer, ByVal p_int_idestadoTipoDocumento As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim str_resultado As String = ""

        If m_db Is Nothing Then
            Dim l_cnx_conexion As New conexion
            m_db = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        End If
        Using connection As System.Data.Common.DbConnection = Me.m_db.CreateConnection()
            connection.Open()
            Dim transaction As System.Data.Common.DbTransaction = connection.BeginTransaction()
            Try

                ' Read outside the transaction before any write, so it lists the rows for this
                ' state type as they were before the call.
                Dim dt As System.Data.DataTable = Me.f_dttdoc_documento_estadoTipoDocumentos("[id_estadoTipoDocumento]=" & p_int_idestadoTipoDocumento, "", "id,[id_documento],active", p_str_eid)
                Me.a_bol_active = False
                For Each dr As DataRow In dt.Rows
                    Me.a_int_id = dr("id")
                    str_resultado = str_resultado & Me.f_strActivar(transaction)
                Next

                For Each intid As Integer In documento
                    Me.a_bol_active = False
                    For Each dr As DataRow In dt.Rows
                        ' The stored document id is compared with each requested one; on a match
                        ' the row is reactivated and the search stops, otherwise a_bol_active
                        ' stays False and a new row is inserted.
                        If intid = dr("id_documento") Then
                            Me.a_bol_active = True
                            Me.a_int_id = dr("id")
                            str_resultado = str_resultado & Me.f_strActivar(transaction)
                            Exit For
                        End If
                    Next
                    If Not Me.a_bol_active Then
                        Me.a_int_id_estadoTipoDocumento = p_int_idestadoTipoDocumento
                        Me.a_int_id_documento = intid
                        str_resultado = str_resultado & Me.f_strInsertar(p_str_uid, p_str_eid, transaction)
                    End If
                Next

                ' Inner failures come back as text and are appended; any of them causes a
                ' rollback instead of the commit.
                If str_resultado = "" Then
                    transaction.Commit()
                Else
                    transaction.Rollback()
                End If
            Catch ex As Exception
                Try
                    ' A failed rollback is caught here and its type and message are appended, so
                    ' the method still returns text.
                    transaction.Rollback()
                    str_resultado = str_resultado & ex.Message
                Catch exRollback As Exception
                    str_resultado = str_resultado & "Rollback Exception Type: " & exRollback.GetType().ToString()
                    str_resultado = str_resultado & " - Message: " & exRollback.Message
                End Try
            Finally
                connection.Close()
            End Try
        End Using
        Return str_resultado
    End Function
End Class
End Namespace
