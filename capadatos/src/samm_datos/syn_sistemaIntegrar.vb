' Maps one row of the syn_sistemaIntegrar table onto public fields and moves it to and from the
' database through stored procedures called via the Enterprise Library Data block. The loading
' constructor fills each public field and its private snapshot together. f_strActualizar sends
' only the fields that differ from those snapshots and refreshes them after success. f_strInsertar
' sends every field and reads back the new id. Shared functions list rows or toggle active without
' needing an instance. Write methods report failure as a returned message (empty string on
' success), while read methods throw an exception whose message names the failing method.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos


    ''' <summary>
    ''' Serializable lets the whole record, snapshots included, travel with the object; only m_db is
    ''' excluded from serialization.
    ''' </summary>
    <Serializable()> _
Public Class syn_sistemaIntegrar
    '****************************************************************************************************
    ' Descripcion: Clase de acceso a datos para la tabla syn_sistemaIntegrar
    ' Fecha      : Martes, 13 de Octubre de 2020
    '****************************************************************************************************


    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Defaults to True, and f_strInsertar never sends active, so on a new row this value only
    ''' matters if it is later changed and saved with f_strActualizar or f_strActivar.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_sistemaIntegrar As String = ""
    Public a_str_sistemaIntegrar_codigo As String = ""
    Public a_str_usuario As String = ""
    Public a_str_clave As String = ""
    Public a_str_urlAutenticar As String = ""
    Public a_int_id_tipoAutenticacion As Integer = 0
    ''' <summary>
    ''' Not persisted: it has no snapshot, insert and update never send it, and only
    ''' f_str_enlazarAuxiliares fills it.
    ''' </summary>
    Public a_str_tipoAutenticacion_aux As String = ""
    Public a_str_token As String = ""
    Public a_str_metodoAutenticar As String = ""
    Public a_str_estructuraResponseAutenticar As String = ""


    ''' <summary>
    ''' These private copies hold the values as last read from the database. f_strActualizar
    ''' compares each public field against its copy to decide what to send, so they are assigned
    ''' when loading and after a successful insert or update.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_sistemaIntegrar As String = ""
    Private m_str_sistemaIntegrar_codigo As String = ""
    Private m_str_usuario As String = ""
    Private m_str_clave As String = ""
    Private m_str_urlAutenticar As String = ""
    Private m_int_id_tipoAutenticacion As Integer = 0
    Private m_str_tipoAutenticacion_aux As String = ""
    Private m_str_token As String = ""
    Private m_str_metodoAutenticar As String = ""
    Private m_str_estructuraResponseAutenticar As String = ""
    ''' <summary>
    ''' Filled only from the loaded row or from the f_strInsertar arguments, exposed through
    ''' f_str_getUid, and never sent by f_strActualizar.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set once by the constructor and sent as the acting user by every instance write, and as both
    ''' creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' NonSerialized, so after deserialization this is Nothing; only f_strInsertar re-creates it,
    ''' and the other instance methods use it directly.
    ''' </summary>
    <NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

    ' FUNCIÓN: f_str_getUid
    ' OBJETIVO: Retorna el uid
    Public Function f_str_getUid() As String
        f_str_getUid = m_str_uid
    End Function

    ' FUNCIÓN: f_str_getEid
    ' OBJETIVO: Retorna el eid
    Public Function f_str_getEid() As String
        f_str_getEid = m_str_eid
    End Function

    ' FUNCIÓN: f_int_getIdUsuarioModifico
    ' OBJETIVO: Retorna el id del usuario que modifico
    Public Function f_int_getIdUsuarioModifico() As Integer
        f_int_getIdUsuarioModifico = m_int_id_usuario_modifico
    End Function


    ' CONSTRUCTOR: Nuevo
    ' OBJETIVO: Inicializa la clase con el usuario que modifica
    Public Sub New(p_int_idUsuarioModifico As Integer)

        ' An object built this way has a_int_id 0 and snapshots equal to the public defaults, so a
        ' later f_strActualizar would send only the fields changed since construction.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub

    ' CONSTRUCTOR: Nuevo
    ' OBJETIVO: Llena la clase con la consulta de SELECT usando el Llave primaria
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim rdr As SqlDataReader = Nothing
        Dim dbc As System.Data.Common.DbCommand
        ' The procedure name goes through GetSqlStringCommand, and switching CommandType makes it
        ' run as a stored procedure rather than as SQL text; every query in the class uses this
        ' pattern.
        dbc = m_db.GetSqlStringCommand("reg_syn_sistemaIntegrar")
        dbc.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_id)


        Try
            rdr = m_db.ExecuteReader(dbc)

            ' Only the first row is read. If no row comes back, no error is raised: every field
            ' keeps its default and a_int_id stays 0, which callers can test to detect a missing
            ' id.
            If rdr.Read() Then


                ' A NULL column leaves both the public field and its snapshot at the declared
                ' default. For example, a NULL usuario keeps "" in both, so f_strActualizar sees
                ' no change for it.
                If rdr.Item("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = CInt(rdr.Item("id"))
                    m_int_id = a_int_id
                End If

                ' uid and eid go only to private fields, since nothing lets the caller edit them
                ' after load.
                If rdr.Item("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = CStr(rdr.Item("uid"))
                End If


                If rdr.Item("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = CStr(rdr.Item("eid"))
                End If


                If rdr.Item("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = CBool(rdr.Item("active"))
                    m_bol_active = a_bol_active
                End If

                If rdr.Item("sistemaIntegrar").GetType().ToString <> "System.DBNull" Then
                    a_str_sistemaIntegrar = CStr(rdr.Item("sistemaIntegrar"))
                    m_str_sistemaIntegrar = a_str_sistemaIntegrar
                End If

                If rdr.Item("sistemaIntegrar_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_sistemaIntegrar_codigo = CStr(rdr.Item("sistemaIntegrar_codigo"))
                    m_str_sistemaIntegrar_codigo = a_str_sistemaIntegrar_codigo
                End If

                If rdr.Item("usuario").GetType().ToString <> "System.DBNull" Then
                    a_str_usuario = CStr(rdr.Item("usuario"))
                    m_str_usuario = a_str_usuario
                End If

                If rdr.Item("clave").GetType().ToString <> "System.DBNull" Then
                    a_str_clave = CStr(rdr.Item("clave"))
                    m_str_clave = a_str_clave
                End If

                If rdr.Item("urlAutenticar").GetType().ToString <> "System.DBNull" Then
                    a_str_urlAutenticar = CStr(rdr.Item("urlAutenticar"))
                    m_str_urlAutenticar = a_str_urlAutenticar
                End If

                If rdr.Item("id_tipoAutenticacion").GetType().ToString <> "System.DBNull" Then
                    a_int_id_tipoAutenticacion = CInt(rdr.Item("id_tipoAutenticacion"))
                    m_int_id_tipoAutenticacion = a_int_id_tipoAutenticacion
                End If

                If rdr.Item("token").GetType().ToString <> "System.DBNull" Then
                    a_str_token = CStr(rdr.Item("token"))
                    m_str_token = a_str_token
                End If

                If rdr.Item("metodoAutenticar").GetType().ToString <> "System.DBNull" Then
                    a_str_metodoAutenticar = CStr(rdr.Item("metodoAutenticar"))
                    m_str_metodoAutenticar = a_str_metodoAutenticar
                End If

                If rdr.Item("estructuraResponseAutenticar").GetType().ToString <> "System.DBNull" Then
                    a_str_estructuraResponseAutenticar = CStr(rdr.Item("estructuraResponseAutenticar"))
                    m_str_estructuraResponseAutenticar = a_str_estructuraResponseAutenticar
                End If

            End If

        Catch ex As Exception
            ' The reader is closed here before rethrowing and again in Finally; the IsClosed
            ' checks make the second close a no-op. The rethrown message is prefixed with the
            ' class name and "- New".
            If (Not rdr Is Nothing) Then
                If Not rdr.IsClosed Then
                    rdr.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If (Not rdr Is Nothing) Then
                If Not rdr.IsClosed Then
                    rdr.Close()
                End If
            End If
        End Try
    End Sub

    ' FUNCION: f_strActualizar
    ' OBJETIVO: Actualiza un registro de syn_sistemaIntegrar
    Public Function f_strActualizar(Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String

        Dim result As Integer
        Dim rst As String = ""
        Dim dbc As System.Data.Common.DbCommand
        dbc = m_db.GetSqlStringCommand("upd_syn_sistemaIntegrar")
        dbc.CommandType = CommandType.StoredProcedure

        ' The target row is chosen by a_int_id, so the object must have been loaded or inserted
        ' first for this to address a real row.
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)

        ' Only fields whose public value differs from the snapshot taken at load or last save are sent, so
        ' unchanged columns never get a parameter and the procedure receives just @p_id, the
        ' changed fields and the modifying user.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, a_bol_active)
        End If

        If a_str_sistemaIntegrar <> m_str_sistemaIntegrar Then
            m_db.AddInParameter(dbc, "@p_sistemaIntegrar", DbType.String, a_str_sistemaIntegrar)
        End If

        If a_str_sistemaIntegrar_codigo <> m_str_sistemaIntegrar_codigo Then
            m_db.AddInParameter(dbc, "@p_sistemaIntegrar_codigo", DbType.String, a_str_sistemaIntegrar_codigo)
        End If

        If a_str_usuario <> m_str_usuario Then
            m_db.AddInParameter(dbc, "@p_usuario", DbType.String, a_str_usuario)
        End If

        If a_str_clave <> m_str_clave Then
            m_db.AddInParameter(dbc, "@p_clave", DbType.String, a_str_clave)
        End If

        If a_str_urlAutenticar <> m_str_urlAutenticar Then
            m_db.AddInParameter(dbc, "@p_urlAutenticar", DbType.String, a_str_urlAutenticar)
        End If

        If a_int_id_tipoAutenticacion <> m_int_id_tipoAutenticacion Then
            m_db.AddInParameter(dbc, "@p_id_tipoAutenticacion", DbType.Int32, a_int_id_tipoAutenticacion)
        End If

        If a_str_token <> m_str_token Then
            m_db.AddInParameter(dbc, "@p_token", DbType.String, a_str_token)
        End If

        If a_str_metodoAutenticar <> m_str_metodoAutenticar Then
            m_db.AddInParameter(dbc, "@p_metodoAutenticar", DbType.String, a_str_metodoAutenticar)
        End If

        If a_str_estructuraResponseAutenticar <> m_str_estructuraResponseAutenticar Then
            m_db.AddInParameter(dbc, "@p_estructuraResponseAutenticar", DbType.String, a_str_estructuraResponseAutenticar)
        End If


        ' The acting user is always added, so a call with no changed fields still runs the
        ' procedure with just @p_id and this parameter.
        m_db.AddInParameter(dbc, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                result = m_db.ExecuteNonQuery(dbc, p_trn)
            Else
                result = m_db.ExecuteNonQuery(dbc)
            End If
            ' active is refreshed here because p_refrescarCopias leaves it out. Both steps run
            ' only when ExecuteNonQuery did not throw, so after a failure the differences remain
            ' and a retry sends the same parameters. Example: load usuario "a", set it to "b", and
            ' the update sends @p_usuario. Calling again with no further change sends no field
            ' parameters.
            m_bol_active = a_bol_active
            p_refrescarCopias()

        Catch ex As Exception
            ' Failures come back as the bare exception message and the snapshots stay untouched;
            ' an empty return means success.
            rst = ex.Message
        End Try

        Return rst

    End Function

    ' FUNCIÓN: f_strInsertar
    ' OBJETIVO: Inserta un registro de syn_sistemaIntegrar
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String

        ' Needed when the object was deserialized, since m_db is not serialized.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim rdr As SqlDataReader = Nothing
        Dim dbc As System.Data.Common.DbCommand
        dbc = m_db.GetSqlStringCommand("ins_syn_sistemaIntegrar")
        Dim rst As String = ""

        ' uid and eid are stored before executing, so they stay on the object even if the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, m_str_eid)

        ' Unlike the update, every field is sent regardless of the snapshots, and active is not
        ' sent at all.
        m_db.AddInParameter(dbc, "@p_sistemaIntegrar", DbType.String, a_str_sistemaIntegrar)
        m_db.AddInParameter(dbc, "@p_sistemaIntegrar_codigo", DbType.String, a_str_sistemaIntegrar_codigo)
        m_db.AddInParameter(dbc, "@p_usuario", DbType.String, a_str_usuario)
        m_db.AddInParameter(dbc, "@p_clave", DbType.String, a_str_clave)
        m_db.AddInParameter(dbc, "@p_urlAutenticar", DbType.String, a_str_urlAutenticar)
        m_db.AddInParameter(dbc, "@p_id_tipoAutenticacion", DbType.Int32, a_int_id_tipoAutenticacion)
        m_db.AddInParameter(dbc, "@p_token", DbType.String, a_str_token)
        m_db.AddInParameter(dbc, "@p_metodoAutenticar", DbType.String, a_str_metodoAutenticar)
        m_db.AddInParameter(dbc, "@p_estructuraResponseAutenticar", DbType.String, a_str_estructuraResponseAutenticar)

        ' The same user id is recorded as both creator and modifier.
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try

            If Not p_trn Is Nothing Then
                rdr = m_db.ExecuteReader(dbc, p_trn)
            Else
                rdr = m_db.ExecuteReader(dbc)
            End If

            ' The procedure must return a row with an id column. The new id is stored and the
            ' snapshots are refreshed so that a following f_strActualizar sends only the changes
            ' made after the insert. With no row, the method returns a message and a_int_id keeps
            ' its previous value.
            If rdr.Read Then
                a_int_id = CInt(rdr.Item("id"))
                ' m_bol_active is not touched here, so it keeps whatever value it had before the
                ' insert.
                p_refrescarCopias()
            Else
                rst = "No se insertó el registro"
            End If
        Catch ex As Exception
            rst = ex.Message
        Finally
            If (Not rdr Is Nothing) Then
                If Not rdr.IsClosed Then
                    rdr.Close()
                End If
            End If
        End Try
        Return rst

    End Function

    ' Copia los valores publicos guardados a las copias privadas (excepto active)
    Private Sub p_refrescarCopias()
        m_int_id = a_int_id
        m_str_sistemaIntegrar = a_str_sistemaIntegrar
        m_str_sistemaIntegrar_codigo = a_str_sistemaIntegrar_codigo
        m_str_usuario = a_str_usuario
        m_str_clave = a_str_clave
        m_str_urlAutenticar = a_str_urlAutenticar
        m_int_id_tipoAutenticacion = a_int_id_tipoAutenticacion
        m_str_token = a_str_token
        m_str_metodoAutenticar = a_str_metodoAutenticar
        m_str_estructuraResponseAutenticar = a_str_estructuraResponseAutenticar
    End Sub

    ' FUNCION: f_strActivar
    ' OBJETIVO: Activa o desactiva un registro de syn_sistemaIntegrar
    Public Function f_strActivar(Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String

        Dim result As Integer
        Dim rst As String = ""
        Dim dbc As System.Data.Common.DbCommand
        dbc = m_db.GetSqlStringCommand("act_syn_sistemaIntegrar")
        dbc.CommandType = CommandType.StoredProcedure

        ' Sends a_bol_active unconditionally without comparing it to the snapshot. m_bol_active is
        ' not updated here, so a later f_strActualizar still sends @p_active if the value differs
        ' from the snapshot taken at load.
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)

        m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                result = m_db.ExecuteNonQuery(dbc, p_trn)
            Else
                result = m_db.ExecuteNonQuery(dbc)
            End If

        Catch ex As Exception
            ' The error message is prefixed with the class name and method, unlike
            ' f_strActualizar, which returns the bare message.
            rst = Me.GetType().Name & " - f_strActivar : " & ex.Message
        End Try

        Return rst

    End Function

    ' FUNCION: f_strActivarXID
    ' OBJETIVO: Activa o desactiva un registro de syn_sistemaIntegrar por su id
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As System.Data.Common.DbTransaction) As String

        ' Works without an instance by opening its own Database object, so it can toggle a row
        ' known only by id, for example from a grid.
        Dim result As Integer
        Dim rst As String = ""
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbc As System.Data.Common.DbCommand
        dbc = m_db.GetSqlStringCommand("act_syn_sistemaIntegrar")
        dbc.CommandType = CommandType.StoredProcedure

        ' The conversion runs outside the Try, so a non-numeric id such as "abc" throws instead of
        ' returning a message; "12" becomes 12.
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" deactivates. Any other value, including "1", "", or "false",
        ' activates.
        m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            ' p_trn has no default, but Nothing is accepted and runs the command outside any
            ' transaction.
            If Not p_trn Is Nothing Then
                result = m_db.ExecuteNonQuery(dbc, p_trn)
            Else
                result = m_db.ExecuteNonQuery(dbc)
            End If
        Catch ex As Exception
            ' No class name in the prefix because a Shared method has no Me.
            rst = " - f_strActivarXID : " & ex.Message
        End Try

        Return rst

    End Function

    ' FUNCION: f_dttsyn_sistemaIntegrares
    ' OBJETIVO: Trae los registros de syn_sistemaIntegrar dependiendo de los filtros pasados
    Public Shared Function f_dttsyn_sistemaIntegrares(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable

        Dim dts As New DataSet
        Dim dbc As System.Data.Common.DbCommand
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' An empty eid, or Nothing, which VB compares equal to "", selects the procedure without
        ' the _m suffix. Any other value selects the _m variant and passes @p_eid.
        If p_str_eid = "" Then
            dbc = m_db.GetSqlStringCommand("sel_syn_sistemaIntegrares")
        Else
            dbc = m_db.GetSqlStringCommand("sel_syn_sistemaIntegrares_m")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc.CommandType = CommandType.StoredProcedure


        ' Filter, order and field list are each omitted when empty rather than sent as empty
        ' strings.
        If p_str_filtro <> "" Then
            m_db.AddInParameter(dbc, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            m_db.AddInParameter(dbc, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            m_db.AddInParameter(dbc, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            dts = m_db.ExecuteDataSet(dbc)
            ' Only the first result table is returned, renamed to syn_sistemaIntegrar; any further
            ' tables in the DataSet are discarded.
            dts.Tables(0).TableName = "syn_sistemaIntegrar"
            Return dts.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttsyn_sistemaIntegrares : " & ex.Message)
        End Try

    End Function

    ' FUNCION: f_dttListasyn_sistemaIntegrares
    ' OBJETIVO: Trae la lista de registros de syn_sistemaIntegrar
    Public Shared Function f_dttListasyn_sistemaIntegrares(p_str_eid As String) As DataTable

        Dim dts As New DataSet
        Dim dbc As System.Data.Common.DbCommand
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' Same eid rule as f_dttsyn_sistemaIntegrares: empty selects the plain procedure,
        ' otherwise the _m variant with @p_eid.
        If p_str_eid = "" Then
            dbc = m_db.GetSqlStringCommand("lis_syn_sistemaIntegrares")
        Else
            dbc = m_db.GetSqlStringCommand("lis_syn_sistemaIntegrares_m")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc.CommandType = CommandType.StoredProcedure

        Try
            dts = m_db.ExecuteDataSet(dbc)
            dts.Tables(0).TableName = "syn_sistemaIntegrar"
            Return dts.Tables(0)
        Catch ex As Exception

            Throw New Exception(" - f_dttListasyn_sistemaIntegrares : " & ex.Message)
        End Try

    End Function

    ' FUNCION: f_str_enlazarAuxiliares
    ' OBJETIVO: obtener datos auxiliares
    Public Sub f_str_enlazarAuxiliares()

        Dim dts As New DataSet
        Dim dbc As System.Data.Common.DbCommand
        ' Looks up by a_int_id, so it is only meaningful after a load or insert.
        dbc = m_db.GetSqlStringCommand("reg_syn_sistemaIntegrar_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)

        Try
            dts = m_db.ExecuteDataSet(dbc)
            ' a_str_tipoAutenticacion_aux is set only when exactly one table with exactly one row
            ' comes back. Otherwise it keeps its previous value and no error is raised.
            If dts.Tables.Count = 1 Then
                If dts.Tables(0).Rows.Count = 1 Then
                    a_str_tipoAutenticacion_aux = CStr(dts.Tables(0).Rows(0).Item("tipoAutenticacion"))
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Returns the integration-point rows linked to this record through a_int_id, choosing the
    ''' plain or _m procedure by eid as the shared list functions do. The returned table is named
    ''' syn_sistemaIntegrar, and failures throw with the class name and method in the message.
    ''' </summary>
    Public Function f_dtt_puntoIntegraciones(p_str_eid As String) As DataTable

        Dim dts As New DataSet
        Dim dbc As System.Data.Common.DbCommand

        If p_str_eid = "" Then
            dbc = m_db.GetSqlStringCommand("sel_syn_puntoIntegracionesXsistemaIntegrar")
        Else
            dbc = m_db.GetSqlStringCommand("sel_syn_puntoIntegracionesXsistemaIntegrar_m")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If


        dbc.CommandType = CommandType.StoredProcedure

        ' The link parameter comes from a_int_id, so an unsaved object with id 0 queries
        ' integration points for id 0.
        m_db.AddInParameter(dbc, "@p_id_sistemaIntegrar", DbType.Int32, a_int_id)

        Try
            dts = m_db.ExecuteDataSet(dbc)
            dts.Tables(0).TableName = "syn_sistemaIntegrar"
            Return dts.Tables(0)
        Catch ex As Exception

            Throw New Exception(Me.GetType().Name & " - f_dttpuntoIntegracion : " & ex.Message)
        End Try

    End Function

End Class

End Namespace
