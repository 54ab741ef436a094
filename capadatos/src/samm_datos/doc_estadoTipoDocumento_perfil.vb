' Reads and writes records that link an estadoTipoDocumento id to a perfil id, always through
' stored procedures run on an Enterprise Library Database built from the conexion connection
' string. An instance loads one record by id into public a_ fields and copies them into private m_
' fields. f_strActualizar then sends only the columns whose a_ value differs from that loaded
' copy. Writes report failure as returned text, with empty meaning success, while the id
' constructor, the list queries and f_str_enlazarAuxiliares throw. The two actualizarX methods
' rebuild every link for one side in a single transaction: they deactivate the existing links,
' reactivate the requested ones and insert the missing ones through f_strActivar and
' f_strInsertar.
Option Explicit On
Imports capadatos
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Instances serialize with their field values, but m_db is excluded, so a deserialized object has
''' no Database. f_strInsertar recreates it, while the other instance methods use m_db directly.
''' </summary>
<Serializable()> _
Public Class doc_estadoTipoDocumento_perfil

    ''' <summary>
    ''' The public a_ fields are the editable current values. Callers set them before
    ''' f_strActualizar, f_strInsertar or f_strActivar, which read them as the parameter source.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_estadoTipoDocumento_perfil As String = ""
    Public a_int_id_estadoTipoDocumento As Integer = 0
    ''' <summary>
    ''' Display text for the linked records, filled only by f_str_enlazarAuxiliares and never sent
    ''' by any write.
    ''' </summary>
    Public a_str_estadoTipoDocumento_aux As String = ""
    Public a_int_id_perfil As Integer = 0
    Public a_str_perfil_aux As String = ""

    ''' <summary>
    ''' The private m_ fields hold the values as read by the id constructor and are the baseline
    ''' that f_strActualizar compares against. No write refreshes them, so after a successful update
    ''' a second call resends the same changed columns.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_estadoTipoDocumento_perfil As String = ""
    Private m_int_id_estadoTipoDocumento As Integer = 0
    Private m_str_estadoTipoDocumento_aux As String = ""
    Private m_int_id_perfil As Integer = 0
    Private m_str_perfil_aux As String = ""

    ''' <summary>
    ''' Set from the reader in the id constructor or from the arguments of f_strInsertar; the
    ''' getters above expose them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' Id of the acting user, fixed at construction. It is sent as the modifier on every write and
    ''' also as the creator on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    <NonSerialized()>
    Private m_db As Database

    'UID de la tabla mas reciente
    Public Function f_str_getUid() As String
        Return (m_str_uid)
    End Function

    'EID de procesos mas reciente
    Public Function f_str_getEid() As String
        Return (m_str_eid)
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return (m_int_id_usuario_modifico)
    End Function

    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub

    'Consultar id
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        ' Loads the record whose id is p_id. Only the first returned row is read; if none comes
        ' back, every field keeps its default and a_int_id stays 0.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim lc_dtrdoc_estadoTipoDocumento_perfil As SqlClient.SqlDataReader = Nothing
        Dim lc_cmmdoc_estadoTipoDocumento_perfil As DbCommand = m_db.GetSqlStringCommand("reg_doc_estadoTipoDocumento_perfil")
        lc_cmmdoc_estadoTipoDocumento_perfil.CommandType = System.Data.CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id", DbType.Int32, p_id)

        Try

            lc_dtrdoc_estadoTipoDocumento_perfil = CType(m_db.ExecuteReader(lc_cmmdoc_estadoTipoDocumento_perfil), SqlClient.SqlDataReader)



            If lc_dtrdoc_estadoTipoDocumento_perfil.Read Then

                ' Each column is copied only when it is not DBNull, tested through its runtime
                ' type name, so a null column leaves both the a_ and m_ field at its default. uid
                ' and eid go only to private fields because they have no public counterpart.
                If lc_dtrdoc_estadoTipoDocumento_perfil("id").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id = CInt(lc_dtrdoc_estadoTipoDocumento_perfil("id"))
                    m_int_id = Me.a_int_id
                End If

                If lc_dtrdoc_estadoTipoDocumento_perfil("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = CStr(lc_dtrdoc_estadoTipoDocumento_perfil("uid"))
                End If

                If lc_dtrdoc_estadoTipoDocumento_perfil("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = CStr(lc_dtrdoc_estadoTipoDocumento_perfil("eid"))
                End If

                If lc_dtrdoc_estadoTipoDocumento_perfil("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = CBool(lc_dtrdoc_estadoTipoDocumento_perfil("active"))
                    m_bol_active = Me.a_bol_active
                End If

                If lc_dtrdoc_estadoTipoDocumento_perfil("estadoTipoDocumento_perfil").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_estadoTipoDocumento_perfil = CStr(lc_dtrdoc_estadoTipoDocumento_perfil("estadoTipoDocumento_perfil"))
                    m_str_estadoTipoDocumento_perfil = Me.a_str_estadoTipoDocumento_perfil
                End If

                If lc_dtrdoc_estadoTipoDocumento_perfil("id_estadoTipoDocumento").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_estadoTipoDocumento = CInt(lc_dtrdoc_estadoTipoDocumento_perfil("id_estadoTipoDocumento"))
                    m_int_id_estadoTipoDocumento = Me.a_int_id_estadoTipoDocumento
                End If

                If lc_dtrdoc_estadoTipoDocumento_perfil("id_perfil").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_perfil = CInt(lc_dtrdoc_estadoTipoDocumento_perfil("id_perfil"))
                    m_int_id_perfil = Me.a_int_id_perfil
                End If

            End If

        Catch ex As Exception

            ' The reader is closed before the wrapped exception is raised, and the Finally block
            ' runs afterwards as well; its IsClosed check skips the second close. The wrapper
            ' keeps only the message text, prefixed with the type name.
            If Not lc_dtrdoc_estadoTipoDocumento_perfil Is Nothing Then
                If Not lc_dtrdoc_estadoTipoDocumento_perfil.IsClosed Then
                    lc_dtrdoc_estadoTipoDocumento_perfil.Close()
                End If
            End If

            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)

        Finally
            If Not lc_dtrdoc_estadoTipoDocumento_perfil Is Nothing Then
                If Not lc_dtrdoc_estadoTipoDocumento_perfil.IsClosed Then
                    lc_dtrdoc_estadoTipoDocumento_perfil.Close()
                End If
            End If
        End Try

    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim i As Integer
        Dim lc_strError As String = ""

        Dim lc_cmmdoc_estadoTipoDocumento_perfil As DbCommand = m_db.GetSqlStringCommand("upd_doc_estadoTipoDocumento_perfil")
        lc_cmmdoc_estadoTipoDocumento_perfil.CommandType = System.Data.CommandType.StoredProcedure

        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id", DbType.Int32, Me.a_int_id)

        If Me.a_bol_active <> m_bol_active Then
            m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If

        If Me.a_str_estadoTipoDocumento_perfil <> m_str_estadoTipoDocumento_perfil Then
            m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_estadoTipoDocumento_perfil", DbType.String, Me.a_str_estadoTipoDocumento_perfil)
        End If

        If Me.a_int_id_estadoTipoDocumento <> m_int_id_estadoTipoDocumento Then
            m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id_estadoTipoDocumento)
        End If

        If Me.a_int_id_perfil <> m_int_id_perfil Then
            m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id_perfil", DbType.Int32, Me.a_int_id_perfil)
        End If

        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try

            If Not p_trn Is Nothing Then
                i = m_db.ExecuteNonQuery(lc_cmmdoc_estadoTipoDocumento_perfil, p_trn)
            Else
                i = m_db.ExecuteNonQuery(lc_cmmdoc_estadoTipoDocumento_perfil)

            End If

        Catch ex As Exception
            lc_strError = ex.Message
        End Try

        Return (lc_strError)
    End Function

    ''' <summary>
    ''' Inserts a new link from the a_ fields and stamps it with the given uid and eid, which are
    ''' also kept in m_str_uid and m_str_eid. a_bol_active is not sent. The id column of the first
    ''' returned row becomes a_int_id, while m_int_id is left unchanged. If no row comes back, the
    ''' fixed Spanish message is returned; if an exception occurs, its message is returned.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' m_db is Nothing after deserialization; recreating it here lets a deserialized object
        ' insert.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim lc_dtrdoc_estadoTipoDocumento_perfil As SqlClient.SqlDataReader = Nothing
        Dim lc_cmmdoc_estadoTipoDocumento_perfil As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_perfil")
        Dim lc_strError As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        lc_cmmdoc_estadoTipoDocumento_perfil.CommandType = System.Data.CommandType.StoredProcedure

        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_estadoTipoDocumento_perfil", DbType.String, Me.a_str_estadoTipoDocumento_perfil)
        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id_perfil", DbType.Int32, Me.a_int_id_perfil)
        ' The same user id is sent both as creator and as modifier.
        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try

            If Not p_trn Is Nothing Then
                lc_dtrdoc_estadoTipoDocumento_perfil = CType(m_db.ExecuteReader(lc_cmmdoc_estadoTipoDocumento_perfil, p_trn), SqlClient.SqlDataReader)
            Else
                lc_dtrdoc_estadoTipoDocumento_perfil = CType(m_db.ExecuteReader(lc_cmmdoc_estadoTipoDocumento_perfil), SqlClient.SqlDataReader)
            End If

            If lc_dtrdoc_estadoTipoDocumento_perfil.Read Then
                Me.a_int_id = CInt(lc_dtrdoc_estadoTipoDocumento_perfil("id"))
            Else
                lc_strError = "No se insertó el registro"
            End If

        Catch ex As Exception
            lc_strError = ex.Message

        Finally
            If Not lc_dtrdoc_estadoTipoDocumento_perfil Is Nothing Then
                If Not lc_dtrdoc_estadoTipoDocumento_perfil.IsClosed Then
                    lc_dtrdoc_estadoTipoDocumento_perfil.Close()
                End If
            End If
        End Try
        Return (lc_strError)
    End Function

    ''' <summary>
    ''' Writes a_bol_active as the active flag of record a_int_id, without consulting the m_
    ''' baseline. The actualizarX methods use this both to switch links off and to switch them back
    ''' on. The type-name prefix identifies this error text when it is concatenated with others.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim i As Integer
        Dim lc_strError As String = "" 'Activar desactivar
        Dim lc_cmmdoc_estadoTipoDocumento_perfil As DbCommand = m_db.GetSqlStringCommand("act_doc_estadoTipoDocumento_perfil")
        lc_cmmdoc_estadoTipoDocumento_perfil.CommandType = System.Data.CommandType.StoredProcedure
        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try

            If Not p_trn Is Nothing Then
                i = m_db.ExecuteNonQuery(lc_cmmdoc_estadoTipoDocumento_perfil, p_trn)
            Else
                i = m_db.ExecuteNonQuery(lc_cmmdoc_estadoTipoDocumento_perfil)
            End If

        Catch ex As Exception
            lc_strError = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return (lc_strError)
    End Function

    ''' <summary>
    ''' Static form of f_strActivar for callers that hold ids as strings; it builds its own
    ''' Database. The CInt of p_int_id runs before the Try, so a non-numeric id throws instead of
    ''' returning text. p_trn may be Nothing to run outside a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        Dim i As Integer
        Dim lc_strError As String = ""
        Dim lc_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lc_cmmdoc_estadoTipoDocumento_perfil As DbCommand = lc_db.GetSqlStringCommand("act_doc_estadoTipoDocumento_perfil")
        lc_cmmdoc_estadoTipoDocumento_perfil.CommandType = System.Data.CommandType.StoredProcedure
        lc_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" deactivates; any other value, including "" or "False",
        ' activates.
        lc_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        lc_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfil, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try

            If Not p_trn Is Nothing Then
                i = lc_db.ExecuteNonQuery(lc_cmmdoc_estadoTipoDocumento_perfil, p_trn)
            Else
                i = lc_db.ExecuteNonQuery(lc_cmmdoc_estadoTipoDocumento_perfil)
            End If

        Catch ex As Exception
            lc_strError = " - f_strActivarXID : " + ex.Message
        End Try

        Return (lc_strError)
    End Function

    Public Shared Function f_dttdoc_estadoTipoDocumento_perfiles(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim lc_dtsdoc_estadoTipoDocumento_perfiles As New DataSet()
        Dim lc_cmmdoc_estadoTipoDocumento_perfiles As DbCommand 'Comando a usar
        Dim lc_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            lc_cmmdoc_estadoTipoDocumento_perfiles = lc_db.GetSqlStringCommand("sel_doc_estadoTipoDocumento_perfiles")
        Else 'tabla master
            lc_cmmdoc_estadoTipoDocumento_perfiles = lc_db.GetSqlStringCommand("sel_doc_estadoTipoDocumento_perfiles_m")
            lc_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfiles, "@p_eid", DbType.String, p_str_eid)
        End If


        lc_cmmdoc_estadoTipoDocumento_perfiles.CommandType = System.Data.CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            lc_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfiles, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            lc_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfiles, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            lc_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfiles, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            lc_dtsdoc_estadoTipoDocumento_perfiles = lc_db.ExecuteDataSet(lc_cmmdoc_estadoTipoDocumento_perfiles)
            'Pasar el nombre de la única tabla
            lc_dtsdoc_estadoTipoDocumento_perfiles.Tables(0).TableName = "doc_estadoTipoDocumento_perfil"
            ' If the procedure returns no table, Tables(0) throws and the Catch wraps it.
            Return (lc_dtsdoc_estadoTipoDocumento_perfiles.Tables(0))
        Catch ex As Exception
            Throw New Exception("f_dttdoc_estadoTipoDocumento_perfiles : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same pattern with the listing procedures, which take no filter, order or fields;
    ''' only eid chooses between the plain and the _m procedure.
    ''' </summary>
    Public Shared Function f_dttListadoc_estadoTipoDocumento_perfiles(ByVal p_str_eid As String) As DataTable

        Dim lc_dtsdoc_estadoTipoDocumento_perfiles As New DataSet()
        Dim lc_cmmdoc_estadoTipoDocumento_perfiles As DbCommand 'Comando a usar
        Dim lc_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            lc_cmmdoc_estadoTipoDocumento_perfiles = lc_db.GetSqlStringCommand("lis_doc_estadoTipoDocumento_perfiles")
        Else 'tabla master
            lc_cmmdoc_estadoTipoDocumento_perfiles = lc_db.GetSqlStringCommand("lis_doc_estadoTipoDocumento_perfiles_m")
            lc_db.AddInParameter(lc_cmmdoc_estadoTipoDocumento_perfiles, "@p_eid", DbType.String, p_str_eid)
        End If

        lc_cmmdoc_estadoTipoDocumento_perfiles.CommandType = CommandType.StoredProcedure

        Try
            lc_dtsdoc_estadoTipoDocumento_perfiles = lc_db.ExecuteDataSet(lc_cmmdoc_estadoTipoDocumento_perfiles)
            'Pasar el nombre de la única tabla
            lc_dtsdoc_estadoTipoDocumento_perfiles.Tables(0).TableName = "doc_estadoTipoDocumento_perfil"

            Return (lc_dtsdoc_estadoTipoDocumento_perfiles.Tables(0))
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_estadoTipoDocumento_perfiles : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Fills the two display-name fields for a_int_id from the aux procedure. They are set only
    ''' when exactly one table with exactly one row comes back; otherwise they keep their previous
    ''' values. A DBNull in either column makes CStr throw, and that error is rethrown with the type
    ''' name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim lc_dtsResultado As New DataSet()
        Dim lc_cmmResultado As DbCommand = m_db.GetSqlStringCommand("reg_doc_estadoTipoDocumento_perfil_aux")
        lc_cmmResultado.CommandType = System.Data.CommandType.StoredProcedure

        m_db.AddInParameter(lc_cmmResultado, "@p_id", DbType.Int32, Me.a_int_id)

        Try
            lc_dtsResultado = m_db.ExecuteDataSet(lc_cmmResultado)

            If lc_dtsResultado.Tables.Count = 1 AndAlso lc_dtsResultado.Tables(0).Rows.Count = 1 Then
                Me.a_str_estadoTipoDocumento_aux = CStr(lc_dtsResultado.Tables(0).Rows(0)("estadoTipoDocumento"))
                Me.a_str_perfil_aux = CStr(lc_dtsResultado.Tables(0).Rows(0)("perfil"))
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    'Actualizar las llaves foráneas
    Public Function f_strActualizar_doc_estadoTipoDocumento_perfil_aux(ByVal p_str_uid As String, ByVal p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_perfil_perfil_perfil As String, ByVal p_str_estadoTipoDocumento_perfil_perfil_perfil_codigo As String) As String
        ' Runs the same ins_ aux procedure, with the same parameters, as
        ' f_strInsertar_doc_estadoTipoDocumento_perfil_aux, so both return identical results for
        ' identical arguments. Each linked side is described by a name and a code, plus the uid.
        Dim lc_dtsResultado As New DataSet()
        Dim lc_str_resultado As String = ""

        Dim lc_cmmResultado As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_perfil_aux")

        lc_cmmResultado.CommandType = System.Data.CommandType.StoredProcedure

        m_db.AddInParameter(lc_cmmResultado, "@p_uid", DbType.String, p_str_uid)

        m_db.AddInParameter(lc_cmmResultado, "@p_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento)

        m_db.AddInParameter(lc_cmmResultado, "@p_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo)

        m_db.AddInParameter(lc_cmmResultado, "@p_estadoTipoDocumento_perfil_perfil_perfil", DbType.String, p_str_estadoTipoDocumento_perfil_perfil_perfil)

        m_db.AddInParameter(lc_cmmResultado, "@p_estadoTipoDocumento_perfil_perfil_perfil_codigo", DbType.String, p_str_estadoTipoDocumento_perfil_perfil_perfil_codigo)

        Try
            lc_dtsResultado = m_db.ExecuteDataSet(lc_cmmResultado)

            ' The result is the v_count column of the first row of the last returned table,
            ' converted to text. Any failure, including no table or no row, returns the exception
            ' message instead, so a caller can only tell a count from an error by its content. The
            ' DataSet is disposed only on success.
            lc_str_resultado = lc_dtsResultado.Tables(lc_dtsResultado.Tables.Count - 1).Rows(0).Item("v_count")

            lc_dtsResultado.Dispose()
        Catch ex As Exception
            lc_str_resultado = ex.Message
        End Try
        Return (lc_str_resultado)
    End Function

    'Insertar las llaves foráneas
    Public Function f_strInsertar_doc_estadoTipoDocumento_perfil_aux(ByVal p_str_uid As String, ByVal p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_perfil_perfil_perfil As String, ByVal p_str_estadoTipoDocumento_perfil_perfil_perfil_codigo As String) As String
        ' Sends the uid and the name and code pairs of both linked sides to the aux procedure and
        ' returns v_count as text, or the exception message on failure.
        Dim lc_dtsResultado As New DataSet()
        Dim lc_str_resultado As String = ""

        Dim lc_cmmResultado As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_perfil_aux")

        lc_cmmResultado.CommandType = System.Data.CommandType.StoredProcedure

        m_db.AddInParameter(lc_cmmResultado, "@p_uid", DbType.String, p_str_uid)

        m_db.AddInParameter(lc_cmmResultado, "@p_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento)

        m_db.AddInParameter(lc_cmmResultado, "@p_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo)

        m_db.AddInParameter(lc_cmmResultado, "@p_estadoTipoDocumento_perfil_perfil_perfil", DbType.String, p_str_estadoTipoDocumento_perfil_perfil_perfil)

        m_db.AddInParameter(lc_cmmResultado, "@p_estadoTipoDocumento_perfil_perfil_perfil_codigo", DbType.String, p_str_estadoTipoDocumento_perfil_perfil_perfil_codigo)

        Try
            lc_dtsResultado = m_db.ExecuteDataSet(lc_cmmResultado)

            lc_str_resultado = lc_dtsResultado.Tables(lc_dtsResultado.Tables.Count - 1).Rows(0).Item("v_count")

            lc_dtsResultado.Dispose()
        Catch ex As Exception
            lc_str_resultado = ex.Message
        End Try
        Return (lc_str_resultado)
    End Function

    'Actualizar por un campo
    Public Function f_str_actualizarXestadoTipoDocumento(ByVal perfil() As Integer, ByVal p_int_idestadoTipoDocumento As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String

        ' Makes the active links of estadoTipoDocumento p_int_idestadoTipoDocumento match exactly
        ' the perfil ids in perfil(), on a connection and transaction of its own created from
        ' m_db. This instance serves as a scratch record: a_int_id, a_bol_active, a_int_id_perfil
        ' and a_int_id_estadoTipoDocumento are overwritten and afterwards hold the last processed
        ' link. The result is "" after a commit, otherwise the gathered error text.
        Dim lc_str_resultado As String = ""
        Dim lc_cnxPrincipal As DbConnection = m_db.CreateConnection
        Using lc_cnxPrincipal
            lc_cnxPrincipal.Open()
            Dim lc_trnPrincipal As DbTransaction = lc_cnxPrincipal.BeginTransaction
            Try
                ' The existing links are read through f_dttdoc_estadoTipoDocumento_perfiles, which
                ' creates its own Database, so this read is not part of lc_trnPrincipal. The
                ' filter is built by concatenating the id into the filter text.
                Dim lc_dtbHijos As DataTable = capadatos.samm_datos.doc_estadoTipoDocumento_perfil.f_dttdoc_estadoTipoDocumento_perfiles("[id_estadoTipoDocumento]=" + CStr(p_int_idestadoTipoDocumento), "", "id,[id_perfil],active", p_str_eid)
                ' Every existing link is switched off first, and the loop below switches back on
                ' those still requested, so links missing from perfil() end up inactive. An empty
                ' perfil() therefore deactivates every link of this estadoTipoDocumento and still
                ' commits.
                Me.a_bol_active = False
                'Desactivar todos los hijos
                For Each drw As DataRow In lc_dtbHijos.Rows
                    Me.a_int_id = CInt(drw("id"))
                    lc_str_resultado = lc_str_resultado + Me.f_strActivar(lc_trnPrincipal)
                Next

                ' a_bol_active doubles as a found flag: it is reset to False for each key and set
                ' to True when a row with that id_perfil exists. For example, with rows id 10
                ' (perfil 1) and id 11 (perfil 2) and perfil() = {2, 3}: 10 and 11 are
                ' deactivated, 11 is reactivated, a new link to perfil 3 is inserted, and perfil 1
                ' stays inactive.
                For Each llave As Integer In perfil
                    Me.a_bol_active = False
                    For Each drw As DataRow In lc_dtbHijos.Rows
                        If (llave = drw("id_perfil")) Then
                            Me.a_bol_active = True
                            Me.a_int_id = CInt(drw("id"))
                            lc_str_resultado = lc_str_resultado + Me.f_strActivar(lc_trnPrincipal)
                            Exit For
                        End If
                    Next

                    ' lc_dtbHijos is not refreshed after an insert, so a key that has no row and
                    ' is repeated in perfil() is inserted once per occurrence.
                    If Me.a_bol_active = False Then
                        Me.a_int_id_estadoTipoDocumento = p_int_idestadoTipoDocumento
                        Me.a_int_id_perfil = llave
                        lc_str_resultado = lc_str_resultado + Me.f_strInsertar(p_str_uid, p_str_eid, lc_trnPrincipal)
                    End If
                Next

                ' f_strActivar and f_strInsertar return errors as text instead of throwing. Any
                ' such text is raised here, so the Catch rolls back instead of committing; the
                ' text stays in the returned result.
                If lc_str_resultado <> "" Then Throw New Exception("")
                lc_trnPrincipal.Commit()

            Catch ex As Exception
                Try
                    lc_trnPrincipal.Rollback()
                    lc_str_resultado = lc_str_resultado + ex.Message
                Catch exc As Exception
                    lc_str_resultado = lc_str_resultado + "Rollback Exception Type: " & exc.GetType().ToString()
                    lc_str_resultado = lc_str_resultado + " - Message: " & exc.Message
                End Try
            Finally
                lc_cnxPrincipal.Close()
            End Try
        End Using 'Conexión Principal
        Return lc_str_resultado
    End Function

    'Actualizar por un campo
    Public Function f_str_actualizarXperfil(ByVal estadoTipoDocumento() As Integer, ByVal p_int_idperfil As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String

        ' Mirror of f_str_actualizarXestadoTipoDocumento with the sides swapped: it makes the
        ' active links of perfil p_int_idperfil match the ids in estadoTipoDocumento(). It uses
        ' the instance as a scratch record in the same way, reads the links outside the
        ' transaction, and inserts a repeated missing key once per occurrence.
        Dim lc_str_resultado As String = ""
        Dim lc_cnxPrincipal As DbConnection = m_db.CreateConnection
        Using lc_cnxPrincipal
            lc_cnxPrincipal.Open()
            Dim lc_trnPrincipal As DbTransaction = lc_cnxPrincipal.BeginTransaction
            Try
                Dim lc_dtbHijos As DataTable = capadatos.samm_datos.doc_estadoTipoDocumento_perfil.f_dttdoc_estadoTipoDocumento_perfiles("[id_perfil]=" + CStr(p_int_idperfil), "", "id,[id_estadoTipoDocumento],active", p_str_eid)
                Me.a_bol_active = False
                'Desactivar todos los hijos
                For Each drw As DataRow In lc_dtbHijos.Rows
                    Me.a_int_id = CInt(drw("id"))
                    lc_str_resultado = lc_str_resultado + Me.f_strActivar(lc_trnPrincipal)
                Next

                ' For example, with rows id 20 (estadoTipoDocumento 1) and id 21
                ' (estadoTipoDocumento 4) and estadoTipoDocumento() = {4, 6}: 20 and 21 are
                ' deactivated, 21 is reactivated, and a link to estadoTipoDocumento 6 for this
                ' perfil is inserted.
                For Each llave As Integer In estadoTipoDocumento
                    Me.a_bol_active = False
                    For Each drw As DataRow In lc_dtbHijos.Rows
                        If (llave = drw("id_estadoTipoDocumento")) Then
                            Me.a_bol_active = True
                            Me.a_int_id = CInt(drw("id"))
                            lc_str_resultado = lc_str_resultado + Me.f_strActivar(lc_trnPrincipal)
                            Exit For
                        End If
                    Next

                    If Me.a_bol_active = False Then
                        Me.a_int_id_perfil = p_int_idperfil
                        Me.a_int_id_estadoTipoDocumento = llave
                        lc_str_resultado = lc_str_resultado + Me.f_strInsertar(p_str_uid, p_str_eid, lc_trnPrincipal)
                    End If
                Next

                ' Text errors returned by the helper calls are raised here and stop this Commit.
                If lc_str_resultado <> "" Then Throw New Exception("")
                lc_trnPrincipal.Commit()

            Catch ex As Exception
                Try
                    lc_trnPrincipal.Rollback()
                    lc_str_resultado = lc_str_resultado + ex.Message
                Catch exc As Exception
                    lc_str_resultado = lc_str_resultado + "Rollback Exception Type: " & exc.GetType().ToString()
                    lc_str_resultado = lc_str_resultado + " - Message: " & exc.Message
                End Try
            Finally
                lc_cnxPrincipal.Close()
            End Try
        End Using 'Conexión Principal
        Return lc_str_resultado
    End Function


End Class
End Namespace
