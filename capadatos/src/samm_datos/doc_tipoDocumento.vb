' Maps one document-type row to a serializable object and runs all of its reads and writes through
' stored procedures. The public a_ fields hold values that a caller edits. The private m_ fields
' keep the values as they were last loaded, so the loading constructor fills both sets and the
' update sends only the fields where the two differ. Methods that work on one row use a_int_id as
' the key and the user id given at construction, while the shared methods build their own database
' handle and need no instance. Write methods return failures as a message, empty on success, while
' loads and list queries throw a wrapped exception.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
''' <summary>
''' Every field except m_db goes into a serialized copy, including the m_ snapshot, so change
''' detection in f_strActualizar still works on a deserialized instance.
''' </summary>
<System.Serializable()>
Public Class doc_tipoDocumento
    ''' <summary>
    ''' These are the values the caller edits, with defaults equal to what a new record would
    ''' insert. The loading constructor overwrites each one whose column is not NULL.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_tipoDocumento As String = ""
    Public a_str_tipoDocumento_codigo As String = ""
    Public a_bol_esSalida As Boolean = False
    Public a_bol_mostrarBodega As Boolean = False
    Public a_bol_mostrarCentroCosto As Boolean = False
    Public a_bol_mostrarIncoterm As Boolean = False
    Public a_bol_puedeSerMayor As Boolean = True
    Public a_bol_puedeSerMenor As Boolean = True
    Public a_bol_esUrgente As Boolean = True
    ''' <summary>
    ''' These fields hold the loaded values. f_strActualizar compares each a_ field with its m_
    ''' twin. On a fresh instance the two start equal, so fields the caller has not edited are left
    ''' out of the update.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_tipoDocumento As String = ""
    Private m_str_tipoDocumento_codigo As String = ""
    Private m_bol_esSalida As Boolean = False
    Private m_bol_mostrarBodega As Boolean = False
    Private m_bol_mostrarCentroCosto As Boolean = False
    Private m_bol_mostrarIncoterm As Boolean = False
    Private m_bol_puedeSerMayor As Boolean = True
    Private m_bol_puedeSerMenor As Boolean = True
    Private m_bol_esUrgente As Boolean = True
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' This user id goes into every write: as the modifier on update and activation, and as both
    ''' creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' This field is not serialized, so a deserialized instance has no database until one is
    ''' created. Only f_strInsertar and f_strActualizar recreate it; every other instance method uses it as it is.
    ''' </summary>
    <NonSerialized>
    Dim m_db As Database

    ''' <summary>
    ''' Uid and eid are set only by the loading constructor or by f_strInsertar, and stay empty
    ''' otherwise.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid ' Uid del registro recuperado
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid ' Eid del registro recuperado
    End Function
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico ' id del Usuario que modifico por ultima vez
    End Function
    ''' <summary>
    ''' Creates an empty record bound to a database, ready for f_strInsertar or for writes on fields
    ''' set by hand. No row is read.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with the given id through reg_doc_tipoDocumento. If no row comes back, every
    ''' field keeps its default and a_int_id stays 0, and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim drd_lector As SqlDataReader = Nothing
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_tipoDocumento")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, p_id)
        Try
            drd_lector = m_db.ExecuteReader(dbc_comando)
            If drd_lector.Read() Then
                ' A NULL column is detected by the type name of its value. When a column is NULL
                ' the field keeps its default, so a NULL active still reads as True. Each non-NULL
                ' value goes into both the a_ and the m_ field, which leaves them equal right
                ' after loading. The assignments rely on implicit conversion from Object, so a
                ' column of an unexpected type raises an error that the Catch wraps.
                If drd_lector("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = drd_lector("id")
                    m_int_id = a_int_id
                End If
                ' Uid and eid have no a_ twin and can be read only through the getters.
                If drd_lector("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = drd_lector("uid")
                End If
                If drd_lector("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = drd_lector("eid")
                End If
                If drd_lector("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = drd_lector("active")
                    m_bol_active = a_bol_active
                End If
                If drd_lector("tipoDocumento").GetType().ToString() <> "System.DBNull" Then
                    a_str_tipoDocumento = drd_lector("tipoDocumento")
                    m_str_tipoDocumento = a_str_tipoDocumento
                End If
                If drd_lector("tipoDocumento_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_tipoDocumento_codigo = drd_lector("tipoDocumento_codigo")
                    m_str_tipoDocumento_codigo = a_str_tipoDocumento_codigo
                End If
                If drd_lector("esSalida").GetType().ToString() <> "System.DBNull" Then
                    a_bol_esSalida = drd_lector("esSalida")
                    m_bol_esSalida = a_bol_esSalida
                End If
                If drd_lector("mostrarBodega").GetType().ToString() <> "System.DBNull" Then
                    a_bol_mostrarBodega = drd_lector("mostrarBodega")
                    m_bol_mostrarBodega = a_bol_mostrarBodega
                End If
                If drd_lector("mostrarCentroCosto").GetType().ToString() <> "System.DBNull" Then
                    a_bol_mostrarCentroCosto = drd_lector("mostrarCentroCosto")
                    m_bol_mostrarCentroCosto = a_bol_mostrarCentroCosto
                End If
                If drd_lector("mostrarIncoterm").GetType().ToString() <> "System.DBNull" Then
                    a_bol_mostrarIncoterm = drd_lector("mostrarIncoterm")
                    m_bol_mostrarIncoterm = a_bol_mostrarIncoterm
                End If
                If drd_lector("puedeSerMayor").GetType().ToString() <> "System.DBNull" Then
                    a_bol_puedeSerMayor = drd_lector("puedeSerMayor")
                    m_bol_puedeSerMayor = a_bol_puedeSerMayor
                End If
                If drd_lector("puedeSerMenor").GetType().ToString() <> "System.DBNull" Then
                    a_bol_puedeSerMenor = drd_lector("puedeSerMenor")
                    m_bol_puedeSerMenor = a_bol_puedeSerMenor
                End If
                If drd_lector("esUrgente").GetType().ToString() <> "System.DBNull" Then
                    a_bol_esUrgente = drd_lector("esUrgente")
                    m_bol_esUrgente = a_bol_esUrgente
                End If

            End If
        Catch ex As Exception

            ' The reader is closed here before the rethrow. The Finally block then sees IsClosed
            ' and skips a second Close.
            If drd_lector IsNot Nothing Then
                If drd_lector.IsClosed = False Then
                    drd_lector.Close()
                End If
            End If
            ' Only the original message text is carried into the new exception, prefixed with the
            ' class name.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If drd_lector IsNot Nothing Then
                If drd_lector.IsClosed = False Then
                    drd_lector.Close()
                End If
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim dbc_comando As DbCommand
        Dim int_retorno As Integer
        Dim str_error As String = ""

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        dbc_comando = m_db.GetSqlStringCommand("upd_doc_tipoDocumento")
        dbc_comando.CommandType = CommandType.StoredProcedure
        ' a_int_id selects the row. On an instance from the one-argument constructor it is 0
        ' unless the caller or f_strInsertar has set it.
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)

        End If

        ' VB string equality treats Nothing and "" as equal, so a field changed between those two
        ' values is not sent.
        If a_str_tipoDocumento <> m_str_tipoDocumento Then
            m_db.AddInParameter(dbc_comando, "@p_tipoDocumento", DbType.String, a_str_tipoDocumento)
        End If

        If a_str_tipoDocumento_codigo <> m_str_tipoDocumento_codigo Then
            m_db.AddInParameter(dbc_comando, "@p_tipoDocumento_codigo", DbType.String, a_str_tipoDocumento_codigo)
        End If

        If a_bol_esSalida <> m_bol_esSalida Then
            m_db.AddInParameter(dbc_comando, "@p_esSalida", DbType.Boolean, a_bol_esSalida)
        End If

        If a_bol_mostrarBodega <> m_bol_mostrarBodega Then
            m_db.AddInParameter(dbc_comando, "@p_mostrarBodega", DbType.Boolean, a_bol_mostrarBodega)
        End If

        If a_bol_mostrarCentroCosto <> m_bol_mostrarCentroCosto Then
            m_db.AddInParameter(dbc_comando, "@p_mostrarCentroCosto", DbType.Boolean, a_bol_mostrarCentroCosto)
        End If

        If a_bol_mostrarIncoterm <> m_bol_mostrarIncoterm Then
            m_db.AddInParameter(dbc_comando, "@p_mostrarIncoterm", DbType.Boolean, a_bol_mostrarIncoterm)
        End If

        If a_bol_puedeSerMayor <> m_bol_puedeSerMayor Then
            m_db.AddInParameter(dbc_comando, "@p_puedeSerMayor", DbType.Boolean, a_bol_puedeSerMayor)
        End If

        If a_bol_puedeSerMenor <> m_bol_puedeSerMenor Then
            m_db.AddInParameter(dbc_comando, "@p_puedeSerMenor", DbType.Boolean, a_bol_puedeSerMenor)
        End If

        If a_bol_esUrgente <> m_bol_esUrgente Then
            m_db.AddInParameter(dbc_comando, "@p_esUrgente", DbType.Boolean, a_bol_esUrgente)
        End If

        ' The m_ snapshot is not refreshed after the call, so a second call on the same instance
        ' sends the same changed fields again.
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' Success is judged only by the absence of an exception. The row count held in int_retorno
        ' is not checked, so zero affected rows still returns an empty string.
        Try
            ' When a transaction is given the command runs inside it, so the write commits or
            ' rolls back with the caller's other work.
            If p_trn IsNot Nothing Then
                int_retorno = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                int_retorno = m_db.ExecuteNonQuery(dbc_comando)
            End If

        Catch ex As Exception
            str_error = ex.Message
        End Try
        Return str_error
    End Function

    ''' <summary>
    ''' Inserts a new row from the a_ fields through ins_doc_tipoDocumento, which returns the new id
    ''' in a result row. Unlike the update, every field is sent whatever the snapshot holds, and
    ''' a_bol_active is not sent. The uid and eid passed in are stored on the instance before the
    ''' call, even if the insert then fails.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim drd_lector As SqlDataReader = Nothing
        Dim dbc_comando As DbCommand
        Dim str_retorno As String = ""
        dbc_comando = m_db.GetSqlStringCommand("ins_doc_tipoDocumento")
        m_str_eid = p_str_eid 'Codigo de la aplicacion, es enviado del sistema
        m_str_uid = p_str_uid 'Codigo de usuario que inserta el registro actual

        dbc_comando.CommandType = CommandType.StoredProcedure


        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbc_comando, "@p_tipoDocumento", DbType.String, a_str_tipoDocumento)
        m_db.AddInParameter(dbc_comando, "@p_tipoDocumento_codigo", DbType.String, a_str_tipoDocumento_codigo)
        m_db.AddInParameter(dbc_comando, "@p_esSalida", DbType.Boolean, a_bol_esSalida)
        m_db.AddInParameter(dbc_comando, "@p_mostrarBodega", DbType.Boolean, a_bol_mostrarBodega)
        m_db.AddInParameter(dbc_comando, "@p_mostrarCentroCosto", DbType.Boolean, a_bol_mostrarCentroCosto)
        m_db.AddInParameter(dbc_comando, "@p_mostrarIncoterm", DbType.Boolean, a_bol_mostrarIncoterm)
        m_db.AddInParameter(dbc_comando, "@p_puedeSerMayor", DbType.Boolean, a_bol_puedeSerMayor)
        m_db.AddInParameter(dbc_comando, "@p_puedeSerMenor", DbType.Boolean, a_bol_puedeSerMenor)
        m_db.AddInParameter(dbc_comando, "@p_esUrgente", DbType.Boolean, a_bol_esUrgente)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                drd_lector = m_db.ExecuteReader(dbc_comando, p_trn)
            Else
                drd_lector = m_db.ExecuteReader(dbc_comando)
            End If
            ' Only the first row is read. Its id becomes a_int_id, so later calls to
            ' f_strActualizar or f_strActivar target the new row. m_int_id and the other m_ fields
            ' stay as they were.
            If drd_lector.Read Then
                a_int_id = drd_lector.Item("id")
            Else
                ' A missing result row is reported as a returned message, not an exception, in
                ' line with this method's error-string convention.
                str_retorno = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_retorno = ex.Message
        Finally
            ' The reader is closed on success and on failure, and the IsClosed check avoids
            ' closing it twice.
            If drd_lector IsNot Nothing Then
                If drd_lector.IsClosed = False Then
                    drd_lector.Close()
                End If
            End If
        End Try
        Return str_retorno
    End Function
    ''' <summary>
    ''' Writes a_bol_active for row a_int_id through act_doc_tipoDocumento, whatever the m_ snapshot
    ''' holds. This method uses m_db as it is. Errors come back as a message prefixed with the class
    ''' and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim dbc_comando As DbCommand
        Dim int_retorno As Integer
        Dim str_error As String = ""

        dbc_comando = m_db.GetSqlStringCommand("act_doc_tipoDocumento")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                int_retorno = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                int_retorno = m_db.ExecuteNonQuery(dbc_comando)
            End If

        Catch ex As Exception

            str_error = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return str_error
    End Function

    ''' <summary>
    ''' Shared version of the activation for callers that hold the id and flag as text. It builds
    ''' its own database handle.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbc_comando As DbCommand
        Dim int_retorno As Integer
        Dim str_error As String = ""

        dbc_comando = db.GetSqlStringCommand("act_doc_tipoDocumento")
        dbc_comando.CommandType = CommandType.StoredProcedure
        ' The id conversion runs before the Try, so text that is not a number, such as "abc",
        ' throws instead of returning a message.
        db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" deactivates. "1", "false" and an empty string all give True.
        db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                int_retorno = db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                int_retorno = db.ExecuteNonQuery(dbc_comando)
            End If
        Catch ex As Exception
            ' Unlike the instance method, this message carries only the method name and no class
            ' name.
            str_error = " - f_strActivarXID : " + ex.Message
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Queries rows through sel_doc_tipoDocumentos, or through the _m variant scoped by eid when an
    ''' eid is given. The filter, order and field list are passed as raw strings, each only when it
    ''' is non-empty. The first result table is renamed doc_tipoDocumento and returned. Any failure,
    ''' including a result with no table, is rethrown with the method name.
    ''' </summary>
    Public Shared Function f_dttdoc_tipoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbc_comando As DbCommand
        Dim dta_docs As New DataSet
        If p_str_eid = "" Then
            dbc_comando = db.GetSqlStringCommand("sel_doc_tipoDocumentos")
        Else
            dbc_comando = db.GetSqlStringCommand("sel_doc_tipoDocumentos_m")
            db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then db.AddInParameter(dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbc_comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbc_comando, "@p_campos", DbType.String, p_str_campos)
        Try
            dta_docs = db.ExecuteDataSet(dbc_comando)
            dta_docs.Tables(0).TableName = "doc_tipoDocumento"
            Return dta_docs.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_tipoDocumentos : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same eid switch as f_dttdoc_tipoDocumentos, but calls the lis_ procedures and sends
    ''' no filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListadoc_tipoDocumentos(ByVal p_str_eid As String) As DataTable
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbc_comando As DbCommand
        Dim dta_docs As New DataSet
        If p_str_eid = "" Then
            dbc_comando = db.GetSqlStringCommand("lis_doc_tipoDocumentos")
        Else
            dbc_comando = db.GetSqlStringCommand("lis_doc_tipoDocumentos_m")
            db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure
        Try
            dta_docs = db.ExecuteDataSet(dbc_comando)
            dta_docs.Tables(0).TableName = "doc_tipoDocumento"
            Return dta_docs.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_tipoDocumentos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs reg_doc_tipoDocumento_aux for a_int_id, and a failure is rethrown with the class and
    ''' method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dbc_comando As DbCommand
        Dim dta_listas As New DataSet

        dbc_comando = m_db.GetSqlStringCommand("reg_doc_tipoDocumento_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        Try
            dta_listas = m_db.ExecuteDataSet(dbc_comando)
            If dta_listas.Tables.Count = 1 Then
                If dta_listas.Tables(0).Rows.Count = 1 Then
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the pending documents tied to this document type, keyed by a_int_id, and uses the _m
    ''' procedure when eid is non-empty. The three methods that follow share this pattern, with only
    ''' the procedure names and the error labels differing.
    ''' </summary>
    Public Function f_dtt_pendienteDocumentos(ByVal p_str_eid As String) As DataTable
        Dim dbc_comando As DbCommand

        Dim dta_listas As New DataSet
        If p_str_eid = "" Then
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_pendienteDocumentosXtipoDocumento")
        Else
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_pendienteDocumentosXtipoDocumento_m")
            m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc_comando.CommandType = CommandType.StoredProcedure
        ' This parameter is added after the eid branch, so it is sent on both paths. On an
        ' instance that was never loaded or inserted its value is 0.
        m_db.AddInParameter(dbc_comando, "@p_id_tipoDocumento", DbType.Int32, a_int_id)

        Try
            dta_listas = m_db.ExecuteDataSet(dbc_comando)
            ' The returned table is named doc_tipoDocumento, like the results of the list queries,
            ' even though its rows come from another procedure.
            dta_listas.Tables(0).TableName = "doc_tipoDocumento"
            Return dta_listas.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttpendienteDocumento : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the priorities tied to this document type, following the same flow as
    ''' f_dtt_pendienteDocumentos.
    ''' </summary>
    Public Function f_dtt_prioridadDocumentos(ByVal p_str_eid As String) As DataTable
        Dim dbc_comando As DbCommand

        Dim dta_listas As New DataSet
        If p_str_eid = "" Then
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_prioridadDocumentosXtipoDocumento")
        Else
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_prioridadDocumentosXtipoDocumento_m")
            m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id_tipoDocumento", DbType.Int32, a_int_id)

        Try
            dta_listas = m_db.ExecuteDataSet(dbc_comando)
            dta_listas.Tables(0).TableName = "doc_tipoDocumento"
            Return dta_listas.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttprioridadDocumento : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the subtypes tied to this document type, following the same eid switch and a_int_id
    ''' key.
    ''' </summary>
    Public Function f_dtt_subtipoDocumentos(ByVal p_str_eid As String) As DataTable
        Dim dbc_comando As DbCommand

        Dim dta_listas As New DataSet
        If p_str_eid = "" Then
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_subtipoDocumentosXtipoDocumento")
        Else
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_subtipoDocumentosXtipoDocumento_m")
            m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id_tipoDocumento", DbType.Int32, a_int_id)

        Try
            dta_listas = m_db.ExecuteDataSet(dbc_comando)
            dta_listas.Tables(0).TableName = "doc_tipoDocumento"
            Return dta_listas.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttsubtipoDocumento : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the states tied to this document type, following the same eid switch and a_int_id
    ''' key.
    ''' </summary>
    Public Function f_dtt_estadoTipoDocumentos(ByVal p_str_eid As String) As DataTable
        Dim dbc_comando As DbCommand

        Dim dta_listas As New DataSet
        If p_str_eid = "" Then
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_estadoTipoDocumentosXtipoDocumento")
        Else
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_estadoTipoDocumentosXtipoDocumento_m")
            m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id_tipoDocumento", DbType.Int32, a_int_id)

        Try
            dta_listas = m_db.ExecuteDataSet(dbc_comando)
            dta_listas.Tables(0).TableName = "doc_tipoDocumento"
            Return dta_listas.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttestadoTipoDocumento : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calls ins_doc_tipoDocumento_aux with the uid, name and code taken from the parameters, not
    ''' from the instance fields. It returns the v_count value of the first row of the last result
    ''' table as text.
    ''' </summary>
    Public Function f_strActualizar_doc_tipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_tipoDocumento As String, ByVal p_str_tipoDocumento_codigo As String) As String
        Dim dbc_comando As DbCommand
        Dim dta_datos As New DataSet
        Dim str_resultado As String = ""
        dbc_comando = m_db.GetSqlStringCommand("ins_doc_tipoDocumento_aux")

        dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_tipoDocumento", DbType.String, p_str_tipoDocumento)
        m_db.AddInParameter(dbc_comando, "@p_tipoDocumento_codigo", DbType.String, p_str_tipoDocumento_codigo)
        Try
            dta_datos = m_db.ExecuteDataSet(dbc_comando)
            ' The last table is read, so any earlier result sets are ignored. With no rows,
            ' Rows(0) throws and the exception message is returned instead. The count and the
            ' error text come back in the same string, so a caller must tell them apart by
            ' content.
            str_resultado = dta_datos.Tables(dta_datos.Tables.Count - 1).Rows(0).Item("v_count")
            dta_datos.Dispose()
        Catch ex As Exception
            str_resultado = ex.Message
        End Try
        Return str_resultado
    End Function
    ''' <summary>
    ''' Runs ins_doc_tipoDocumento_aux with the given uid, name and code, and returns v_count from
    ''' the first row of the last result table as text, or the exception message.
    ''' </summary>
    Public Function f_strInsertar_doc_tipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_tipoDocumento As String, ByVal p_str_tipoDocumento_codigo As String) As String
        Dim dbc_comando As DbCommand
        Dim dta_datos As New DataSet
        Dim str_resultado As String = ""

        dbc_comando = m_db.GetSqlStringCommand("ins_doc_tipoDocumento_aux")

        dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_tipoDocumento", DbType.String, p_str_tipoDocumento)
        m_db.AddInParameter(dbc_comando, "@p_tipoDocumento_codigo", DbType.String, p_str_tipoDocumento_codigo)
        Try
            dta_datos = m_db.ExecuteDataSet(dbc_comando)
            ' If v_count is NULL, the conversion to String fails and the exception message is
            ' returned instead.
            str_resultado = dta_datos.Tables(dta_datos.Tables.Count - 1).Rows(0).Item("v_count")
            dta_datos.Dispose()
        Catch ex As Exception
            str_resultado = ex.Message
        End Try
        Return str_resultado
    End Function
End Class
End Namespace
