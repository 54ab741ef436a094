' Reads, inserts, updates, activates and lists one kind of document-flow record through named
' stored procedures. The loading constructor copies each column into a public a_ field and its
' private m_ twin. Callers then edit the a_ fields, and the update sends only the columns whose a_
' value now differs from m_. Insert sends every a_ value and stores the returned id, while the
' shared functions build their own connection and need no instance. Most instance methods report
' failure as a returned message, but the loading constructor, the list functions and the label
' lookup throw wrapped exceptions.
Imports System.Data.Common


Namespace capadatos.samm_datos
''' <summary>
''' Marked Serializable, so every field except the connection travels with the object, including the
''' m_ snapshot that drives change detection in f_strActualizar.
''' </summary>
<System.Serializable()> Public Class doc_flujoDocumento

    ''' <summary>
    ''' Public a_ fields are the values callers read and edit. Their initial values are what a new
    ''' record is inserted with, and they remain in place for any column the loading constructor
    ''' finds null, or for all columns when no row is found.
    ''' </summary>
    Public a_int_id As Int32 = 0
    Public a_bol_active As [Boolean] = True
    Public a_str_flujoDocumento As String = ""
    Public a_str_flujoDocumento_codigo As String = ""
    Public a_bol_restrictivo As [Boolean] = False
    Public a_int_id_subtipoDocumento_origen As Int32 = 0
    ''' <summary>
    ''' The _aux label strings are not filled by either constructor and are not sent by insert or
    ''' update; only f_str_enlazarAuxiliares assigns them.
    ''' </summary>
    Public a_str_subtipoDocumento_origen_aux As String = ""
    Public a_int_id_subtipoDocumento_destino As Int32 = 0
    Public a_str_subtipoDocumento_destino_aux As String = ""
    Public a_int_id_estadoTipoDocumento_origen As Int32 = 0
    Public a_str_estadoTipoDocumento_origen_aux As String = ""
    Public a_int_id_estadoTipoDocumento_resultado As Int32 = 0
    Public a_str_estadoTipoDocumento_resultado_aux As String = ""
    Public a_int_replicarItems As Int32 = 0
    Public a_bol_replicarAtributos As [Boolean] = False
    Public a_int_replicarItemsActividades As Int32 = 0
    Public a_int_replicarComentario As Int32 = 0

    ''' <summary>
    ''' m_ fields hold each value as loaded, and f_strActualizar sends a column only when the a_
    ''' value differs from its m_ value. Only the loading constructor writes them, so on an object
    ''' built with just a user id they keep the defaults, and after an update or activation they
    ''' still hold the loaded values.
    ''' </summary>
    Private m_int_id As Int32 = 0
    Private m_bol_active As [Boolean] = True
    Private m_str_flujoDocumento As String = ""
    Private m_str_flujoDocumento_codigo As String = ""
    Private m_bol_restrictivo As [Boolean] = False
    Private m_int_id_subtipoDocumento_origen As Int32 = 0
    Private m_str_subtipoDocumento_origen_aux As String = ""
    Private m_int_id_subtipoDocumento_destino As Int32 = 0
    Private m_str_subtipoDocumento_destino_aux As String = ""
    Private m_int_id_estadoTipoDocumento_origen As Int32 = 0
    Private m_str_estadoTipoDocumento_origen_aux As String = ""
    Private m_int_id_estadoTipoDocumento_resultado As Int32 = 0
    Private m_str_estadoTipoDocumento_resultado_aux As String = ""
    Private m_int_replicarItems As Int32 = 0
    Private m_bol_replicarAtributos As [Boolean] = False
    Private m_int_replicarItemsActividades As Int32 = 0
    Private m_int_replicarComentario As Int32 = 0
    ''' <summary>
    ''' uid and eid have no public field. The loading constructor or f_strInsertar sets them, and
    ''' they are never sent by an update.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id taken from the constructor. It is sent as the modifying user on update and
    ''' activation, and as both creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Int32 = 0

    ''' <summary>
    ''' The connection object is not serialized, so it is Nothing after deserialization. Insert,
    ''' update, activation and label lookup recreate it, and the _aux methods call m_db directly.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

    ''' <summary>
    ''' These getters return empty strings until a row has been loaded or f_strInsertar has run.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Int32
        Return m_int_id_usuario_modifico
    End Function
    ''' <summary>
    ''' Builds an object for a new record without reading the database, so every a_ field equals its
    ''' m_ twin at its default and a_int_id is 0 until f_strInsertar stores the new id.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the row with id p_id. Each non-null column goes into both the a_ field and its m_
    ''' twin, so right after loading no field counts as changed. If the procedure returns no row,
    ''' nothing is assigned and a_int_id stays 0, with no error raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Int32)

        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim l_drd_doc_flujoDocumento As System.Data.SqlClient.SqlDataReader = Nothing
        ' GetSqlStringCommand receives only the procedure name; setting CommandType to
        ' StoredProcedure on the next line makes that text run as a procedure call rather than as
        ' SQL.
        Dim l_cmd_doc_flujoDocumento As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_flujoDocumento")
        l_cmd_doc_flujoDocumento.CommandType = System.Data.CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id", DbType.Int32, p_id)
        'somente conmandos de tipo alter, update y delete se agrega el campo  @p_id_usuario_modifico, para los request maestros
        Try
            ' No transaction is passed here, so the reader holds its own connection until it is
            ' closed in the Catch or Finally block.
            l_drd_doc_flujoDocumento = m_db.ExecuteReader(l_cmd_doc_flujoDocumento)
            If l_drd_doc_flujoDocumento.Read() Then
                'Estos son los campos que puede modificar el usuario final, por tanto se guardan en variables temporales
                'si son modificados se llenara la tabla de historicos
                If l_drd_doc_flujoDocumento.Item("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = CType(l_drd_doc_flujoDocumento.Item("id"), Int32)
                    m_int_id = a_int_id
                End If
                If l_drd_doc_flujoDocumento.Item("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = CType(l_drd_doc_flujoDocumento.Item("uid"), String)
                End If
                If l_drd_doc_flujoDocumento.Item("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = CType(l_drd_doc_flujoDocumento.Item("eid"), String)
                End If
                If l_drd_doc_flujoDocumento.Item("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = CType(l_drd_doc_flujoDocumento.Item("active"), [Boolean])
                    m_bol_active = a_bol_active
                End If
                If l_drd_doc_flujoDocumento.Item("flujoDocumento").GetType().ToString <> "System.DBNull" Then
                    a_str_flujoDocumento = CType(l_drd_doc_flujoDocumento.Item("flujoDocumento"), String)
                    m_str_flujoDocumento = a_str_flujoDocumento
                End If
                If l_drd_doc_flujoDocumento.Item("flujoDocumento_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_flujoDocumento_codigo = CType(l_drd_doc_flujoDocumento.Item("flujoDocumento_codigo"), String)
                    m_str_flujoDocumento_codigo = a_str_flujoDocumento_codigo
                End If
                If l_drd_doc_flujoDocumento.Item("restrictivo").GetType().ToString <> "System.DBNull" Then
                    a_bol_restrictivo = CType(l_drd_doc_flujoDocumento.Item("restrictivo"), [Boolean])
                    m_bol_restrictivo = a_bol_restrictivo
                End If
                If l_drd_doc_flujoDocumento.Item("id_subtipoDocumento_origen").GetType().ToString <> "System.DBNull" Then
                    a_int_id_subtipoDocumento_origen = CType(l_drd_doc_flujoDocumento.Item("id_subtipoDocumento_origen"), Int32)
                    m_int_id_subtipoDocumento_origen = a_int_id_subtipoDocumento_origen
                End If
                If l_drd_doc_flujoDocumento.Item("id_subtipoDocumento_destino").GetType().ToString <> "System.DBNull" Then
                    a_int_id_subtipoDocumento_destino = CType(l_drd_doc_flujoDocumento.Item("id_subtipoDocumento_destino"), Int32)
                    m_int_id_subtipoDocumento_destino = a_int_id_subtipoDocumento_destino
                End If
                If l_drd_doc_flujoDocumento.Item("id_estadoTipoDocumento_origen").GetType().ToString <> "System.DBNull" Then
                    a_int_id_estadoTipoDocumento_origen = CType(l_drd_doc_flujoDocumento.Item("id_estadoTipoDocumento_origen"), Int32)
                    m_int_id_estadoTipoDocumento_origen = a_int_id_estadoTipoDocumento_origen
                End If
                If l_drd_doc_flujoDocumento.Item("id_estadoTipoDocumento_resultado").GetType().ToString <> "System.DBNull" Then
                    a_int_id_estadoTipoDocumento_resultado = CType(l_drd_doc_flujoDocumento.Item("id_estadoTipoDocumento_resultado"), Int32)
                    m_int_id_estadoTipoDocumento_resultado = a_int_id_estadoTipoDocumento_resultado
                End If
                If l_drd_doc_flujoDocumento.Item("replicarItems").GetType().ToString <> "System.DBNull" Then
                    a_int_replicarItems = CType(l_drd_doc_flujoDocumento.Item("replicarItems"), Int32)
                    m_int_replicarItems = a_int_replicarItems
                End If
                If l_drd_doc_flujoDocumento.Item("replicarAtributos").GetType().ToString <> "System.DBNull" Then
                    a_bol_replicarAtributos = CType(l_drd_doc_flujoDocumento.Item("replicarAtributos"), [Boolean])
                    m_bol_replicarAtributos = a_bol_replicarAtributos
                End If
                If l_drd_doc_flujoDocumento.Item("replicarItemsActividades").GetType().ToString <> "System.DBNull" Then
                    a_int_replicarItemsActividades = CType(l_drd_doc_flujoDocumento.Item("replicarItemsActividades"), Int32)
                    m_int_replicarItemsActividades = a_int_replicarItemsActividades
                End If
                If l_drd_doc_flujoDocumento.Item("replicarComentario").GetType().ToString <> "System.DBNull" Then
                    a_int_replicarComentario = CType(l_drd_doc_flujoDocumento.Item("replicarComentario"), Int32)
                    m_int_replicarComentario = a_int_replicarComentario
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, and Finally checks IsClosed again so the
            ' second close is skipped. Because the constructor throws, a failed load never hands a
            ' partly filled object to the caller.
            If Not l_drd_doc_flujoDocumento Is Nothing Then
                If Not l_drd_doc_flujoDocumento.IsClosed Then
                    l_drd_doc_flujoDocumento.Close()
                End If
            End If
            ' The message is prefixed with the class name and "New", and only the text of the
            ' inner exception is kept.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not l_drd_doc_flujoDocumento Is Nothing Then
                If Not l_drd_doc_flujoDocumento.IsClosed Then
                    l_drd_doc_flujoDocumento.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Updates row a_int_id with only the changed fields. It returns an empty string whenever
    ''' ExecuteNonQuery does not throw, whatever number of rows was affected, and returns the
    ''' exception message otherwise.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        f_strActualizar = ""
        If m_db Is Nothing Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        End If
        Dim l_cmd_doc_flujoDocumento As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_doc_flujoDocumento")

        l_cmd_doc_flujoDocumento.CommandType = CommandType.StoredProcedure
        ' @p_id is always sent. On an object that was never loaded or inserted, a_int_id is 0, and
        ' that is what the procedure receives.
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id", DbType.Int32, a_int_id)

        ' Example: a row loaded with restrictivo False and replicarItems 2, where the caller sets
        ' only a_bol_restrictivo to True. The command then carries @p_id, @p_restrictivo = True
        ' and @p_id_usuario_Modifico, and no other parameter is added.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_flujoDocumento <> m_str_flujoDocumento Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento", DbType.String, a_str_flujoDocumento)
        End If
        If a_str_flujoDocumento_codigo <> m_str_flujoDocumento_codigo Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_codigo", DbType.String, a_str_flujoDocumento_codigo)
        End If
        If a_bol_restrictivo <> m_bol_restrictivo Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_restrictivo", DbType.Boolean, a_bol_restrictivo)
        End If
        If a_int_id_subtipoDocumento_origen <> m_int_id_subtipoDocumento_origen Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_subtipoDocumento_origen", DbType.Int32, a_int_id_subtipoDocumento_origen)
        End If
        If a_int_id_subtipoDocumento_destino <> m_int_id_subtipoDocumento_destino Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_subtipoDocumento_destino", DbType.Int32, a_int_id_subtipoDocumento_destino)
        End If
        If a_int_id_estadoTipoDocumento_origen <> m_int_id_estadoTipoDocumento_origen Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_estadoTipoDocumento_origen", DbType.Int32, a_int_id_estadoTipoDocumento_origen)
        End If
        If a_int_id_estadoTipoDocumento_resultado <> m_int_id_estadoTipoDocumento_resultado Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_estadoTipoDocumento_resultado", DbType.Int32, a_int_id_estadoTipoDocumento_resultado)
        End If
        If a_int_replicarItems <> m_int_replicarItems Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_replicarItems", DbType.Int32, a_int_replicarItems)
        End If
        If a_bol_replicarAtributos <> m_bol_replicarAtributos Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_replicarAtributos", DbType.Boolean, a_bol_replicarAtributos)
        End If
        If a_int_replicarItemsActividades <> m_int_replicarItemsActividades Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_replicarItemsActividades", DbType.Int32, a_int_replicarItemsActividades)
        End If
        If a_int_replicarComentario <> m_int_replicarComentario Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_replicarComentario", DbType.Int32, a_int_replicarComentario)
        End If
        ' The modifying user is added on every call, so an update with no edits still runs the
        ' procedure with just the id and the user.
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Dim l_int_resultado As Int32

        Try
            ' With p_trn, the command runs on the caller's transaction, so several saves can
            ' commit or roll back together; without it, the library opens and closes a connection
            ' for this one call.
            If Not p_trn Is Nothing Then
                l_int_resultado = m_db.ExecuteNonQuery(l_cmd_doc_flujoDocumento, p_trn)
            Else
                l_int_resultado = m_db.ExecuteNonQuery(l_cmd_doc_flujoDocumento)
            End If
        Catch ex As Exception
            ' Nothing is thrown, so callers must treat any non-empty return as a failure.
            f_strActualizar = ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Inserts a row from the a_ fields, with active not among them, and stores the returned id in
    ''' a_int_id; m_int_id is left unchanged. It returns an empty string on success, a fixed message
    ''' when no row comes back, or the exception text.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String

        ' This recreates the connection for an object restored from serialization, as update,
        ' activation and label lookup also do.
        If m_db Is Nothing Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        End If

        Dim l_drd_doc_flujoDocumento As System.Data.SqlClient.SqlDataReader = Nothing
        Dim l_cmd_doc_flujoDocumento As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_flujoDocumento")

        f_strInsertar = ""
        ' uid and eid are stored before the command runs and are kept even if the insert fails, so
        ' the getters then report values that were not saved.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        l_cmd_doc_flujoDocumento.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_eid", DbType.String, m_str_eid)
        ' Every field is sent whatever the m_ snapshot holds, unlike the update, which compares
        ' each field first.
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento", DbType.String, a_str_flujoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_codigo", DbType.String, a_str_flujoDocumento_codigo)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_restrictivo", DbType.Boolean, a_bol_restrictivo)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_subtipoDocumento_origen", DbType.Int32, a_int_id_subtipoDocumento_origen)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_subtipoDocumento_destino", DbType.Int32, a_int_id_subtipoDocumento_destino)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_estadoTipoDocumento_origen", DbType.Int32, a_int_id_estadoTipoDocumento_origen)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_estadoTipoDocumento_resultado", DbType.Int32, a_int_id_estadoTipoDocumento_resultado)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_replicarItems", DbType.Int32, a_int_replicarItems)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_replicarAtributos", DbType.Boolean, a_bol_replicarAtributos)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_replicarItemsActividades", DbType.Int32, a_int_replicarItemsActividades)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_replicarComentario", DbType.Int32, a_int_replicarComentario)
        ' The same constructor user id fills both the creator and the modifier parameters.
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If Not p_trn Is Nothing Then
                l_drd_doc_flujoDocumento = m_db.ExecuteReader(l_cmd_doc_flujoDocumento, p_trn)
            Else
                l_drd_doc_flujoDocumento = m_db.ExecuteReader(l_cmd_doc_flujoDocumento)
            End If
            ' The new id is read from the id column of the first row. If the result is empty,
            ' a_int_id keeps its previous value and a message is returned instead of an exception.
            If l_drd_doc_flujoDocumento.Read Then
                ' A null id cannot pass through CInt. The resulting error is caught below and
                ' returned as text, and a_int_id is left as it was.
                a_int_id = CInt(l_drd_doc_flujoDocumento.Item("id"))
            Else
                f_strInsertar = "No se insertó el registro"
            End If
        Catch ex As Exception
            f_strInsertar = ex.Message
        Finally
            If Not l_drd_doc_flujoDocumento Is Nothing Then
                If Not l_drd_doc_flujoDocumento.IsClosed Then
                    l_drd_doc_flujoDocumento.Close()
                End If
            End If
        End Try

    End Function
    ''' <summary>
    ''' Always writes a_bol_active for row a_int_id, whether or not it changed, and touches no other
    ''' column. m_bol_active is not refreshed afterwards, so a later f_strActualizar still sees
    ''' active as changed and sends it again.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        f_strActivar = ""
        If m_db Is Nothing Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        End If
        Dim l_cmd_doc_flujoDocumento As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_doc_flujoDocumento")

        l_cmd_doc_flujoDocumento.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Dim l_int_resultado As Int32

        Try
            If Not p_trn Is Nothing Then
                l_int_resultado = m_db.ExecuteNonQuery(l_cmd_doc_flujoDocumento, p_trn)
            Else
                l_int_resultado = m_db.ExecuteNonQuery(l_cmd_doc_flujoDocumento)
            End If
        Catch ex As Exception
            ' Unlike f_strActualizar, the returned error text carries the class and method name
            ' ahead of the exception message.
            f_strActivar = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try

    End Function
    ''' <summary>
    ''' Shared form of activation that takes the id and the flag as strings and builds its own
    ''' connection. p_trn may be Nothing, in which case the command runs on that connection alone.
    ''' Errors from execution are returned as text with the method name.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Int32, ByVal p_trn As System.Data.Common.DbTransaction) As String
        f_strActivarXID = ""
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim l_cmd_doc_flujoDocumento As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_doc_flujoDocumento")

        l_cmd_doc_flujoDocumento.CommandType = CommandType.StoredProcedure
        ' CInt runs outside the Try, so an empty or non-numeric p_int_id throws
        ' InvalidCastException to the caller instead of returning a message; "12" becomes 12.
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" yields False. Any other value, such as "1", "", "false" or
        ' "00", yields True.
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Dim l_int_resultado As Int32

        Try
            If Not p_trn Is Nothing Then
                l_int_resultado = m_db.ExecuteNonQuery(l_cmd_doc_flujoDocumento, p_trn)
            Else
                l_int_resultado = m_db.ExecuteNonQuery(l_cmd_doc_flujoDocumento)
            End If
        Catch ex As Exception
            f_strActivarXID = " - f_strActivarXID : " + ex.Message
        End Try

    End Function
    Public Shared Function f_dttdoc_flujoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim l_dts_doc_flujoDocumento = New DataSet()
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim l_cmd_doc_flujoDocumento As System.Data.Common.DbCommand
        If p_str_eid = "" Then
            l_cmd_doc_flujoDocumento = m_db.GetSqlStringCommand("sel_doc_flujoDocumentos")
        Else
            l_cmd_doc_flujoDocumento = m_db.GetSqlStringCommand("sel_doc_flujoDocumentos_m")
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_eid", DbType.String, p_str_eid)
        End If

        l_cmd_doc_flujoDocumento.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            l_dts_doc_flujoDocumento = m_db.ExecuteDataSet(l_cmd_doc_flujoDocumento)
            ' If the procedure returns no result set, Tables(0) throws, and the error is rethrown
            ' prefixed with the method name.
            l_dts_doc_flujoDocumento.Tables(0).TableName = "doc_flujoDocumento"

            Return l_dts_doc_flujoDocumento.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_flujoDocumentos : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same procedure choice by p_str_eid as f_dttdoc_flujoDocumentos, but it takes no filter,
    ''' order or field parameters, and it also returns only the first table, renamed.
    ''' </summary>
    Public Shared Function f_dttListadoc_flujoDocumentos(ByVal p_str_eid As String) As DataTable

        Dim l_dts_doc_flujoDocumento = New DataSet()
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim l_cmd_doc_flujoDocumento As System.Data.Common.DbCommand

        If p_str_eid = "" Then
            l_cmd_doc_flujoDocumento = m_db.GetSqlStringCommand("lis_doc_flujoDocumentos")
        Else
            l_cmd_doc_flujoDocumento = m_db.GetSqlStringCommand("lis_doc_flujoDocumentos_m")
            m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_eid", DbType.String, p_str_eid)
        End If


        l_cmd_doc_flujoDocumento.CommandType = CommandType.StoredProcedure
        Try
            l_dts_doc_flujoDocumento = m_db.ExecuteDataSet(l_cmd_doc_flujoDocumento)
            l_dts_doc_flujoDocumento.Tables(0).TableName = "doc_flujoDocumento"

            Return l_dts_doc_flujoDocumento.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_flujoDocumentos : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills the four _aux label fields for the current a_int_id, which must already be set by
    ''' loading or inserting. Values are assigned only when exactly one table with exactly one row
    ''' comes back; otherwise the labels keep their current values and no error is raised.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dts_doc_flujoDocumento = New DataSet()
        If m_db Is Nothing Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        End If
        Dim l_cmd_doc_flujoDocumento As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_flujoDocumento_aux")
        l_cmd_doc_flujoDocumento.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_id", DbType.Int32, a_int_id)
        Try
            l_dts_doc_flujoDocumento = m_db.ExecuteDataSet(l_cmd_doc_flujoDocumento)
            If l_dts_doc_flujoDocumento.Tables.Count = 1 AndAlso l_dts_doc_flujoDocumento.Tables(0).Rows.Count = 1 Then
                ' The Object cell is converted to String on assignment. A null label column fails
                ' that conversion, and the error is rethrown below wrapped with the class name.
                a_str_subtipoDocumento_origen_aux = l_dts_doc_flujoDocumento.Tables(0).Rows(0)("subtipoDocumento_origen")
                a_str_subtipoDocumento_destino_aux = l_dts_doc_flujoDocumento.Tables(0).Rows(0)("subtipoDocumento_destino")
                a_str_estadoTipoDocumento_origen_aux = l_dts_doc_flujoDocumento.Tables(0).Rows(0)("estadoTipoDocumento_origen")
                a_str_estadoTipoDocumento_resultado_aux = l_dts_doc_flujoDocumento.Tables(0).Rows(0)("estadoTipoDocumento_resultado")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs ins_doc_flujoDocumento_aux with eleven text values: uid, the flow name and code, and a
    ''' name and code for each of the origin and destination subtypes and the origin and result
    ''' states. It returns the v_count cell as text, or the exception message on any failure.
    ''' </summary>
    Public Function f_strActualizar_doc_flujoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_flujoDocumento As String, ByVal p_str_flujoDocumento_codigo As String, ByVal p_str_flujoDocumento_subtipoDocumento_origen_subtipoDocumento As String, ByVal p_str_flujoDocumento_subtipoDocumento_origen_subtipoDocumento_codigo As String, ByVal p_str_flujoDocumento_subtipoDocumento_destino_subtipoDocumento As String, ByVal p_str_flujoDocumento_subtipoDocumento_destino_subtipoDocumento_codigo As String, ByVal p_str_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento As String, ByVal p_str_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento_codigo As String, ByVal p_str_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento As String, ByVal p_str_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento_codigo As String) As String

        Dim l_dts_doc_flujoDocumento = New DataSet()
        f_strActualizar_doc_flujoDocumento_aux = ""
        Dim l_cmd_doc_flujoDocumento As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_flujoDocumento_aux")


        l_cmd_doc_flujoDocumento.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento", DbType.String, p_str_flujoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_codigo", DbType.String, p_str_flujoDocumento_codigo)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_subtipoDocumento_origen_subtipoDocumento", DbType.String, p_str_flujoDocumento_subtipoDocumento_origen_subtipoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_subtipoDocumento_origen_subtipoDocumento_codigo", DbType.String, p_str_flujoDocumento_subtipoDocumento_origen_subtipoDocumento_codigo)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_subtipoDocumento_destino_subtipoDocumento", DbType.String, p_str_flujoDocumento_subtipoDocumento_destino_subtipoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_subtipoDocumento_destino_subtipoDocumento_codigo", DbType.String, p_str_flujoDocumento_subtipoDocumento_destino_subtipoDocumento_codigo)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento", DbType.String, p_str_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento_codigo", DbType.String, p_str_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento_codigo)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento", DbType.String, p_str_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento_codigo", DbType.String, p_str_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento_codigo)

        Try
            l_dts_doc_flujoDocumento = m_db.ExecuteDataSet(l_cmd_doc_flujoDocumento)
            ' Tables.Count - 1 picks the last result set, so any earlier sets are ignored; with
            ' three tables, Tables(2).Rows(0)("v_count") is read. With no tables or an empty last
            ' table, the index throws and the message is returned instead.
            f_strActualizar_doc_flujoDocumento_aux = l_dts_doc_flujoDocumento.Tables(l_dts_doc_flujoDocumento.Tables.Count - 1).Rows(0)("v_count")
            ' The DataSet is disposed only on the success path; when an exception occurs, it is
            ' simply left to the garbage collector.
            l_dts_doc_flujoDocumento.Dispose()
        Catch ex As Exception
            f_strActualizar_doc_flujoDocumento_aux = ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Sends the same eleven text parameters to ins_doc_flujoDocumento_aux and returns v_count from
    ''' the first row of the last result table. Any failure comes back as the exception message
    ''' rather than being thrown.
    ''' </summary>
    Public Function f_strInsertar_doc_flujoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_flujoDocumento As String, ByVal p_str_flujoDocumento_codigo As String, ByVal p_str_flujoDocumento_subtipoDocumento_origen_subtipoDocumento As String, ByVal p_str_flujoDocumento_subtipoDocumento_origen_subtipoDocumento_codigo As String, ByVal p_str_flujoDocumento_subtipoDocumento_destino_subtipoDocumento As String, ByVal p_str_flujoDocumento_subtipoDocumento_destino_subtipoDocumento_codigo As String, ByVal p_str_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento As String, ByVal p_str_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento_codigo As String, ByVal p_str_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento As String, ByVal p_str_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento_codigo As String) As String

        Dim l_dts_doc_flujoDocumento = New DataSet()
        f_strInsertar_doc_flujoDocumento_aux = ""
        Dim l_cmd_doc_flujoDocumento As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_flujoDocumento_aux")

        l_cmd_doc_flujoDocumento.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento", DbType.String, p_str_flujoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_codigo", DbType.String, p_str_flujoDocumento_codigo)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_subtipoDocumento_origen_subtipoDocumento", DbType.String, p_str_flujoDocumento_subtipoDocumento_origen_subtipoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_subtipoDocumento_origen_subtipoDocumento_codigo", DbType.String, p_str_flujoDocumento_subtipoDocumento_origen_subtipoDocumento_codigo)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_subtipoDocumento_destino_subtipoDocumento", DbType.String, p_str_flujoDocumento_subtipoDocumento_destino_subtipoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_subtipoDocumento_destino_subtipoDocumento_codigo", DbType.String, p_str_flujoDocumento_subtipoDocumento_destino_subtipoDocumento_codigo)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento", DbType.String, p_str_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento_codigo", DbType.String, p_str_flujoDocumento_estadoTipoDocumento_origen_estadoTipoDocumento_codigo)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento", DbType.String, p_str_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento)
        m_db.AddInParameter(l_cmd_doc_flujoDocumento, "@p_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento_codigo", DbType.String, p_str_flujoDocumento_estadoTipoDocumento_resultado_estadoTipoDocumento_codigo)

        Try
            l_dts_doc_flujoDocumento = m_db.ExecuteDataSet(l_cmd_doc_flujoDocumento)
            ' Reading from the last table means trailing result sets determine the outcome; if
            ' that table has no rows, Rows(0) throws and the error text is returned in place of a
            ' count.
            f_strInsertar_doc_flujoDocumento_aux = l_dts_doc_flujoDocumento.Tables(l_dts_doc_flujoDocumento.Tables.Count - 1).Rows(0)("v_count")
            l_dts_doc_flujoDocumento.Dispose()
        Catch ex As Exception
            f_strInsertar_doc_flujoDocumento_aux = ex.Message
        End Try

    End Function

End Class
End Namespace
