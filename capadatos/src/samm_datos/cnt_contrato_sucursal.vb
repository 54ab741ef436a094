' Reads, inserts, updates and activates contract-to-branch link rows through stored procedures,
' using an Enterprise Library Database built from the capadatos.conexion connection string. An
' instance is loaded by the id constructor and edited through its public fields. It is then
' written back by f_strActualizar, which compares those fields with the private snapshot;
' f_strInsertar writes a whole new row and f_strActivar writes only the active flag. The shared
' methods build their own Database and need no instance. The two batch methods deactivate every
' link of one contract or branch, then reactivate or insert the requested links inside one
' transaction, using the instance's public fields as working state. Most write methods report
' failure as a returned message, empty on success, rather than throwing.
Imports System.Web
Namespace capadatos.samm_datos
''' <summary>
''' Data-access object for one contract-to-branch link. The public a_ fields hold the values to
''' write, and the private m_ fields keep the values as loaded or last updated so that
''' f_strActualizar can send only what changed.
''' </summary>
<Serializable()> _
Public Class cnt_contrato_sucursal
    ''' <summary>
    ''' Key of the row: update, activate and the aux lookup all target it. The loading constructor
    ''' and f_strInsertar (from the id the procedure returns) set it.
    ''' </summary>
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Starts True. f_strActivar sends it unconditionally, and the batch methods overwrite it while
    ''' they run.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_contrato_sucursal As String = ""
    Public a_dbl_precioVisita As Double = 0
    Public a_dbl_precioServicio As Double = 0
    Public a_int_id_contrato As Integer = 0
    ''' <summary>
    ''' The aux text fields are filled only by f_str_enlazarAuxiliares and are never sent to the
    ''' database by this class.
    ''' </summary>
    Public a_str_contrato_aux As String = ""
    Public a_int_id_sucursal As Integer = 0
    Public a_str_sucursal_aux As String = ""
    Public a_dbl_presupuesto As Double = 0
    ''' <summary>
    ''' Snapshot of the row as read by the loading constructor. A successful f_strActualizar
    ''' refreshes it, so a later call sends only the fields changed since then.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_contrato_sucursal As String = ""
    Private m_dbl_precioVisita As Double = 0
    Private m_dbl_precioServicio As Double = 0
    Private m_int_id_contrato As Integer = 0
    Private m_str_contrato_aux As String = ""
    Private m_int_id_sucursal As Integer = 0
    Private m_str_sucursal_aux As String = ""
    Private m_dbl_presupuesto As Double = 0
    ''' <summary>
    ''' uid and eid come from the loaded row or from the arguments of f_strInsertar; no public field
    ''' can change them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given to the constructor. It is sent as the modifier on every write and also as the
    ''' creator on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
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
    ''' Not serialized, so it is Nothing after deserialization. The instance members rebuild it
    ''' before use.
    ''' </summary>
    <NonSerialized()> Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
    ''' <summary>
    ''' Builds m_db only when it is Nothing, so repeated calls reuse the same Database object.
    ''' </summary>
    Private Sub p_asegurarBaseDatos()
        If (m_db Is Nothing) Then
            Dim a_cnx_conexion As New capadatos.conexion
            m_db = capadatos.conexion.CrearBaseDatos(a_cnx_conexion.f_str_cadenaConexion())
        End If
    End Sub
    ''' <summary>
    ''' Constructor for a row not yet stored. All public fields and the snapshot keep their
    ''' defaults, so the first f_strActualizar sends only fields that differ from those defaults.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        Dim a_cnx_conexion As New capadatos.conexion
        m_db = capadatos.conexion.CrearBaseDatos(a_cnx_conexion.f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one row by id through reg_cnt_contrato_sucursal and copies each column into both the
    ''' public field and its snapshot, so nothing counts as changed right after loading.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim a_cnx_conexion As New capadatos.conexion
        m_db = capadatos.conexion.CrearBaseDatos(a_cnx_conexion.f_str_cadenaConexion())

        Dim a_drd_Leer As SqlClient.SqlDataReader = Nothing
        Dim a_dbc_Comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_cnt_contrato_sucursal")
        a_dbc_Comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(a_dbc_Comando, "@p_id", DbType.Int32, p_id)
        Try
            a_drd_Leer = m_db.ExecuteReader(a_dbc_Comando)
            ' When no row matches the id, no error is raised and every field keeps its default,
            ' including a_int_id = 0.
            If a_drd_Leer.Read() Then
                ' A null column leaves the field and its snapshot at the same default, so it still
                ' compares equal in f_strActualizar.
                If a_drd_Leer("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = CType(a_drd_Leer("id"), Integer)
                    m_int_id = a_int_id
                End If
                ' uid and eid go only to private fields; there are no public copies for callers to
                ' edit.
                If a_drd_Leer("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = CType(a_drd_Leer("uid"), String)
                End If
                If a_drd_Leer("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = CType(a_drd_Leer("eid"), String)
                End If
                If a_drd_Leer("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = CType(a_drd_Leer("active"), Boolean)
                    m_bol_active = a_bol_active
                End If

                If a_drd_Leer("contrato_sucursal").GetType().ToString <> "System.DBNull" Then
                    a_str_contrato_sucursal = CType(a_drd_Leer("contrato_sucursal"), String)
                    m_str_contrato_sucursal = a_str_contrato_sucursal
                End If

                If a_drd_Leer("precioVisita").GetType().ToString <> "System.DBNull" Then
                    a_dbl_precioVisita = CType(a_drd_Leer("precioVisita"), Double)
                    m_dbl_precioVisita = a_dbl_precioVisita
                End If

                If a_drd_Leer("precioServicio").GetType().ToString <> "System.DBNull" Then
                    a_dbl_precioServicio = CType(a_drd_Leer("precioServicio"), Double)
                    m_dbl_precioServicio = a_dbl_precioServicio
                End If

                If a_drd_Leer("id_contrato").GetType().ToString <> "System.DBNull" Then
                    a_int_id_contrato = CType(a_drd_Leer("id_contrato"), Integer)
                    m_int_id_contrato = a_int_id_contrato
                End If

                If a_drd_Leer("id_sucursal").GetType().ToString <> "System.DBNull" Then
                    a_int_id_sucursal = CType(a_drd_Leer("id_sucursal"), Integer)
                    m_int_id_sucursal = a_int_id_sucursal
                End If

                If a_drd_Leer("presupuesto").GetType().ToString <> "System.DBNull" Then
                    a_dbl_presupuesto = CType(a_drd_Leer("presupuesto"), Double)
                    m_dbl_presupuesto = a_dbl_presupuesto
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, and the message is prefixed with the class
            ' name and "New". The Finally block checks IsClosed, so it does not close the reader
            ' twice.
            If (a_drd_Leer IsNot Nothing) Then
                If (a_drd_Leer.IsClosed = False) Then
                    a_drd_Leer.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If (a_drd_Leer IsNot Nothing) Then
                If (a_drd_Leer.IsClosed = False) Then
                    a_drd_Leer.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Updates the row identified by a_int_id, sending only the fields that differ from the
    ''' snapshot. It returns an empty string on success or the exception message on failure.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim a_int_registrosActualizados As Integer
        Dim a_str_Error As String = ""
        p_asegurarBaseDatos()
        Dim a_dbc_Comando As Common.DbCommand = m_db.GetSqlStringCommand("upd_cnt_contrato_sucursal")
        a_dbc_Comando.CommandType = CommandType.StoredProcedure

        ' The id is always sent because it selects the row to update.
        m_db.AddInParameter(a_dbc_Comando, "@p_id", DbType.Int32, a_int_id)

        ' Change detection compares exact values. For example, after loading precioVisita 100 and
        ' setting it to 120, only @p_precioVisita is added; setting it back to 100 before the call
        ' adds nothing.
        If (a_bol_active <> m_bol_active) Then
            m_db.AddInParameter(a_dbc_Comando, "@p_active", DbType.Boolean, a_bol_active)
        End If

        If (a_str_contrato_sucursal <> m_str_contrato_sucursal) Then
            m_db.AddInParameter(a_dbc_Comando, "@p_contrato_sucursal", DbType.String, a_str_contrato_sucursal)
        End If

        If (a_dbl_precioVisita <> m_dbl_precioVisita) Then
            m_db.AddInParameter(a_dbc_Comando, "@p_precioVisita", DbType.Double, a_dbl_precioVisita)
        End If

        If (a_dbl_precioServicio <> m_dbl_precioServicio) Then
            m_db.AddInParameter(a_dbc_Comando, "@p_precioServicio", DbType.Double, a_dbl_precioServicio)
        End If

        If (a_int_id_contrato <> m_int_id_contrato) Then
            m_db.AddInParameter(a_dbc_Comando, "@p_id_contrato", DbType.Int32, a_int_id_contrato)
        End If

        If (a_int_id_sucursal <> m_int_id_sucursal) Then
            m_db.AddInParameter(a_dbc_Comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        End If

        If (a_dbl_presupuesto <> m_dbl_presupuesto) Then
            m_db.AddInParameter(a_dbc_Comando, "@p_presupuesto", DbType.Double, a_dbl_presupuesto)
        End If

        ' The modifying user is always sent, even when no data field changed.
        m_db.AddInParameter(a_dbc_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                ' With a transaction the command runs on that transaction's connection. The
                ' affected-row count is stored but never checked, so an update that touches no row
                ' still returns "".
                a_int_registrosActualizados = m_db.ExecuteNonQuery(a_dbc_Comando, p_trn)
            Else
                a_int_registrosActualizados = m_db.ExecuteNonQuery(a_dbc_Comando)
            End If
            ' The snapshot is refreshed only when the command did not throw. After a failure, a
            ' retry sends the same changed set.
            m_int_id = a_int_id
            m_bol_active = a_bol_active
            m_str_contrato_sucursal = a_str_contrato_sucursal
            m_dbl_precioVisita = a_dbl_precioVisita
            m_dbl_precioServicio = a_dbl_precioServicio
            m_int_id_contrato = a_int_id_contrato
            m_int_id_sucursal = a_int_id_sucursal
            m_dbl_presupuesto = a_dbl_presupuesto
        Catch ex As Exception
            ' The message is returned without the class-name prefix used by f_strActivar.
            a_str_Error = ex.Message
        End Try

        Return a_str_Error
    End Function
    ''' <summary>
    ''' Inserts a new link from all public fields and stores the returned id in a_int_id. It returns
    ''' "" on success, a fixed message when no row comes back, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        If (m_db Is Nothing) Then
            Dim a_cnx_conexion As New capadatos.conexion
            m_db = capadatos.conexion.CrearBaseDatos(a_cnx_conexion.f_str_cadenaConexion())
        End If
        Dim a_drd_Leer As SqlClient.SqlDataReader = Nothing
        Dim a_dbc_Comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_cnt_contrato_sucursal")
        Dim a_str_Error As String = ""
        ' uid and eid are stored before the call, so they stay set even when the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        a_dbc_Comando.CommandType = CommandType.StoredProcedure

        ' Every field is sent regardless of the snapshot. The active flag is not among the
        ' parameters.
        m_db.AddInParameter(a_dbc_Comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(a_dbc_Comando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(a_dbc_Comando, "@p_contrato_sucursal", DbType.String, a_str_contrato_sucursal)

        m_db.AddInParameter(a_dbc_Comando, "@p_precioVisita", DbType.Double, a_dbl_precioVisita)

        m_db.AddInParameter(a_dbc_Comando, "@p_precioServicio", DbType.Double, a_dbl_precioServicio)

        m_db.AddInParameter(a_dbc_Comando, "@p_id_contrato", DbType.Int32, a_int_id_contrato)

        m_db.AddInParameter(a_dbc_Comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)

        ' The same user id fills both the creator and the modifier parameters.
        m_db.AddInParameter(a_dbc_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(a_dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        m_db.AddInParameter(a_dbc_Comando, "@p_presupuesto", DbType.Double, a_dbl_presupuesto)
        Try
            If p_trn IsNot Nothing Then
                a_drd_Leer = m_db.ExecuteReader(a_dbc_Comando, p_trn)
            Else
                a_drd_Leer = m_db.ExecuteReader(a_dbc_Comando)
            End If
            ' The procedure is expected to return a row with an "id" column. If no row comes back,
            ' the insert counts as failed.
            If a_drd_Leer.Read() Then
                ' Only a_int_id is updated and the snapshot fields stay as they were, so a later
                ' f_strActualizar still compares against the values held before the insert.
                a_int_id = CType(a_drd_Leer("id"), Integer)
            Else
                a_str_Error = "No se insertó el registro"
            End If
        Catch ex As Exception
            a_str_Error = ex.Message
        Finally
            If (a_drd_Leer IsNot Nothing) Then
                If (a_drd_Leer.IsClosed = False) Then
                    a_drd_Leer.Close()
                End If
            End If
        End Try
        Return a_str_Error
    End Function
    ''' <summary>
    ''' Sets the active flag of the row a_int_id to a_bol_active, with no snapshot comparison, and
    ''' leaves m_bol_active unchanged.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim a_int_registrosActualizados As Integer
        Dim a_str_Error As String = ""
        p_asegurarBaseDatos()
        Dim a_dbc_Comando As Common.DbCommand = m_db.GetSqlStringCommand("act_cnt_contrato_sucursal")
        a_dbc_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(a_dbc_Comando, "@p_id", DbType.Int32, a_int_id)

        m_db.AddInParameter(a_dbc_Comando, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(a_dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                a_int_registrosActualizados = m_db.ExecuteNonQuery(a_dbc_Comando, p_trn)
            Else
                a_int_registrosActualizados = m_db.ExecuteNonQuery(a_dbc_Comando)
            End If
        Catch ex As Exception
            ' Errors are returned prefixed with the class and method name rather than thrown.
            a_str_Error = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return a_str_Error
    End Function
    ''' <summary>
    ''' Shared variant of f_strActivar that takes the id and the flag as strings and builds its own
    ''' Database. Nothing may be passed as p_trn to run outside a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        Dim a_str_Error As String = ""

        Dim a_cnx_conexion As New capadatos.conexion
        Dim a_dbd_baseDatos As Microsoft.Practices.EnterpriseLibrary.Data.Database
        a_dbd_baseDatos = capadatos.conexion.CrearBaseDatos(a_cnx_conexion.f_str_cadenaConexion())
        Dim a_dbc_Comando As Common.DbCommand = a_dbd_baseDatos.GetSqlStringCommand("act_cnt_contrato_sucursal")
        a_dbc_Comando.CommandType = CommandType.StoredProcedure
        Dim a_int_registrosActualizados As Integer
        ' The string-to-integer conversion happens before the Try, so a non-numeric id throws to
        ' the caller instead of returning error text.
        a_dbd_baseDatos.AddInParameter(a_dbc_Comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" deactivates. Any other value, such as "1", "false" or "",
        ' activates.
        a_dbd_baseDatos.AddInParameter(a_dbc_Comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        a_dbd_baseDatos.AddInParameter(a_dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If (p_trn IsNot Nothing) Then
                a_int_registrosActualizados = a_dbd_baseDatos.ExecuteNonQuery(a_dbc_Comando, p_trn)
            Else
                a_int_registrosActualizados = a_dbd_baseDatos.ExecuteNonQuery(a_dbc_Comando)
            End If
        Catch ex As Exception
            ' The returned message carries the method name but not the class name.
            a_str_Error = " - f_strActivarXID : " + ex.Message
        End Try
        Return a_str_Error
    End Function
    ''' <summary>
    ''' Returns the link rows as a DataTable and passes the filter, order and column list to the
    ''' procedure as text. An empty eid selects the plain procedure; any other eid selects the _m
    ''' variant and passes eid to it.
    ''' </summary>
    Public Shared Function f_dttcnt_contrato_sucursales(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim a_cnx_conexion As New capadatos.conexion
        Dim a_dts_datosFacturacion As New DataSet
        Dim a_dbd_baseDatos As Microsoft.Practices.EnterpriseLibrary.Data.Database
        a_dbd_baseDatos = capadatos.conexion.CrearBaseDatos(a_cnx_conexion.f_str_cadenaConexion())

        Dim a_dbc_Comando As Common.DbCommand

        If (p_str_eid = "") Then
            a_dbc_Comando = a_dbd_baseDatos.GetSqlStringCommand("sel_cnt_contrato_sucursales")
        Else
            a_dbc_Comando = a_dbd_baseDatos.GetSqlStringCommand("sel_cnt_contrato_sucursales_m")
            a_dbd_baseDatos.AddInParameter(a_dbc_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        a_dbc_Comando.CommandType = CommandType.StoredProcedure

        ' Empty strings are simply not sent, so the procedure's own defaults apply to filter,
        ' order and columns.
        If (p_str_filtro <> "") Then
            a_dbd_baseDatos.AddInParameter(a_dbc_Comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If (p_str_orden <> "") Then
            a_dbd_baseDatos.AddInParameter(a_dbc_Comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If (p_str_campos <> "") Then
            a_dbd_baseDatos.AddInParameter(a_dbc_Comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ' Only the first result table is returned, renamed to cnt_contrato_sucursal; any
            ' further tables are dropped.
            a_dts_datosFacturacion = a_dbd_baseDatos.ExecuteDataSet(a_dbc_Comando)
            a_dts_datosFacturacion.Tables(0).TableName = "cnt_contrato_sucursal"
            Return a_dts_datosFacturacion.Tables(0)
        Catch ex As Exception
            ' Failures are rethrown with the method name prefixed, unlike the write methods, which
            ' return text.
            Throw New Exception("f_dttcnt_contrato_sucursales : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same procedure choice by eid as f_dttcnt_contrato_sucursales, but with no filter, order or
    ''' column parameters.
    ''' </summary>
    Public Shared Function f_dttListacnt_contrato_sucursales(ByVal p_str_eid As String) As DataTable
        Dim a_cnx_conexion As New capadatos.conexion
        Dim a_dts_datosFacturacion As New DataSet
        Dim a_dbd_baseDatos As Microsoft.Practices.EnterpriseLibrary.Data.Database
        a_dbd_baseDatos = capadatos.conexion.CrearBaseDatos(a_cnx_conexion.f_str_cadenaConexion())

        Dim a_dbc_Comando As Common.DbCommand

        If (p_str_eid = "") Then
            a_dbc_Comando = a_dbd_baseDatos.GetSqlStringCommand("lis_cnt_contrato_sucursales")
        Else
            a_dbc_Comando = a_dbd_baseDatos.GetSqlStringCommand("lis_cnt_contrato_sucursales_m")
            a_dbd_baseDatos.AddInParameter(a_dbc_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        a_dbc_Comando.CommandType = CommandType.StoredProcedure

        Try
            a_dts_datosFacturacion = a_dbd_baseDatos.ExecuteDataSet(a_dbc_Comando)
            a_dts_datosFacturacion.Tables(0).TableName = "cnt_contrato_sucursal"
            Return a_dts_datosFacturacion.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacnt_contrato_sucursales : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills the two aux text fields for a_int_id from reg_cnt_contrato_sucursal_aux, using the
    ''' contrato and sucursal columns.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim a_dts_datosResultantes As New DataSet
        p_asegurarBaseDatos()
        Dim a_dbc_Comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_cnt_contrato_sucursal_aux")
        a_dbc_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(a_dbc_Comando, "@p_id", DbType.Int32, a_int_id)
        Try
            a_dts_datosResultantes = m_db.ExecuteDataSet(a_dbc_Comando)
            ' Only a result of exactly one table with exactly one row is used. Any other shape
            ' leaves both aux fields unchanged, with no error.
            If (a_dts_datosResultantes.Tables.Count = 1) Then
                If (a_dts_datosResultantes.Tables(0).Rows.Count = 1) Then
                    ' Implicit conversion to String throws on a null column, and that exception is
                    ' rethrown with the class and method name.
                    a_str_Contrato_aux = a_dts_datosResultantes.Tables(0).Rows(0)("contrato")
                    a_str_Sucursal_aux = a_dts_datosResultantes.Tables(0).Rows(0)("sucursal")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Calls ins_cnt_contrato_sucursal_aux with the given uid and text values. It returns the
    ''' v_count value on success or the exception message on failure, so the two outcomes differ
    ''' only by content.
    ''' </summary>
    Public Function f_strActualizar_cnt_contrato_sucursal_aux(ByVal p_str_uid As String, ByVal p_str_contrato_sucursal_contrato_contrato As String, ByVal p_str_contrato_sucursal_contrato_contrato_codigo As String, ByVal p_str_contrato_sucursal_sucursal_sucursal As String, ByVal p_str_contrato_sucursal_sucursal_sucursal_codigo As String) As String
        p_asegurarBaseDatos()
        Dim a_dts_datos As New DataSet
        Dim a_str_Error As String = ""
        Dim a_dbc_Comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_cnt_contrato_sucursal_aux")
        a_dbc_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(a_dbc_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(a_dbc_Comando, "@p_contrato_sucursal_contrato_contrato", DbType.String, p_str_contrato_sucursal_contrato_contrato)

        m_db.AddInParameter(a_dbc_Comando, "@p_contrato_sucursal_contrato_contrato_codigo", DbType.String, p_str_contrato_sucursal_contrato_contrato_codigo)
        m_db.AddInParameter(a_dbc_Comando, "@p_contrato_sucursal_sucursal_sucursal", DbType.String, p_str_contrato_sucursal_sucursal_sucursal)

        m_db.AddInParameter(a_dbc_Comando, "@p_contrato_sucursal_sucursal_sucursal_codigo", DbType.String, p_str_contrato_sucursal_sucursal_sucursal_codigo)
        Try
            a_dts_datos = m_db.ExecuteDataSet(a_dbc_Comando)
            ' Reads v_count from the first row of the last result table. A result with no rows
            ' throws and ends up as the returned message.
            a_str_Error = a_dts_datos.Tables(a_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            a_dts_datos.Dispose()
        Catch ex As Exception
            a_str_Error = ex.Message
        End Try
        Return a_str_Error
    End Function

    ''' <summary>
    ''' Builds the same command and handles the result the same way as
    ''' f_strActualizar_cnt_contrato_sucursal_aux.
    ''' </summary>
    Public Function f_strInsertar_cnt_contrato_sucursal_aux(ByVal p_str_uid As String, ByVal p_str_contrato_sucursal_contrato_contrato As String, ByVal p_str_contrato_sucursal_contrato_contrato_codigo As String, ByVal p_str_contrato_sucursal_sucursal_sucursal As String, ByVal p_str_contrato_sucursal_sucursal_sucursal_codigo As String) As String
        p_asegurarBaseDatos()
        Dim a_dts_datos As New DataSet
        Dim a_str_Error As String = ""
        Dim a_dbc_Comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_cnt_contrato_sucursal_aux")
        a_dbc_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(a_dbc_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(a_dbc_Comando, "@p_contrato_sucursal_contrato_contrato", DbType.String, p_str_contrato_sucursal_contrato_contrato)

        m_db.AddInParameter(a_dbc_Comando, "@p_contrato_sucursal_contrato_contrato_codigo", DbType.String, p_str_contrato_sucursal_contrato_contrato_codigo)
        m_db.AddInParameter(a_dbc_Comando, "@p_contrato_sucursal_sucursal_sucursal", DbType.String, p_str_contrato_sucursal_sucursal_sucursal)

        m_db.AddInParameter(a_dbc_Comando, "@p_contrato_sucursal_sucursal_sucursal_codigo", DbType.String, p_str_contrato_sucursal_sucursal_sucursal_codigo)
        Try
            a_dts_datos = m_db.ExecuteDataSet(a_dbc_Comando)
            a_str_Error = a_dts_datos.Tables(a_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            a_dts_datos.Dispose()
        Catch ex As Exception
            a_str_Error = ex.Message
        End Try
        Return a_str_Error
    End Function

    ''' <summary>
    ''' Makes the contract's active links match the given branch ids inside one transaction: it
    ''' deactivates all, reactivates those present, and inserts links for missing branches. It
    ''' returns "" after a commit, or the collected messages after a rollback.
    ''' </summary>
    Public Function f_str_actualizarXcontrato(ByVal sucursal() As Integer, ByVal p_int_idcontrato As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        p_asegurarBaseDatos()
        Dim a_str_error As String = ""


        ' The Using block disposes the connection even if the Finally is skipped by an exception
        ' thrown from Open or BeginTransaction.
        Using conn As Common.DbConnection = m_db.CreateConnection()
            Dim trn As Common.DbTransaction
            'Open connection and begin transaction.
            conn.Open()
            trn = conn.BeginTransaction()

            'Run transacted commands and handle errors.
            Try
                ' For contract 12 the filter becomes "[id_contrato]=12". This read goes through
                ' its own Database call, not through trn.
                Dim a_dtt_contactos As DataTable = f_dttcnt_contrato_sucursales("[id_contrato]=" & p_int_idcontrato, "", "id,[id_sucursal],active", p_str_eid)
                ' Assigning the integer 0 makes the flag False. Every existing link of the
                ' contract is then deactivated first.
                Me.a_bol_active = 0
                For Each fila As DataRow In a_dtt_contactos.Rows
                    Me.a_int_id = fila("id")
                    ' Step errors come back as strings and are appended here. Any returned
                    ' message rolls the transaction back instead of committing it.
                    a_str_error &= Me.f_strActivar(trn)
                Next
                ' Example: the contract has links to branches 3 and 5 and sucursal is {5, 7}. Both
                ' links are deactivated, then 5 is reactivated and 7 is inserted; 3 stays
                ' inactive. An empty array leaves every link inactive.
                For Each sucursal_actual In sucursal
                    ' Here a_bol_active also serves as the found flag: it is set True only when an
                    ' existing link for the branch is reactivated.
                    Me.a_bol_active = 0
                    For Each fila As DataRow In a_dtt_contactos.Rows
                        If sucursal_actual = fila("id_sucursal") Then
                            Me.a_bol_active = 1
                            Me.a_int_id = fila("id")
                            a_str_error &= Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' A branch with no existing link is inserted. The table is not reloaded, so a
                    ' missing branch that appears twice in the array is inserted twice.
                    If Me.a_bol_active = 0 Then
                        Me.a_int_id_contrato = p_int_idcontrato
                        Me.a_int_id_sucursal = sucursal_actual
                        a_str_error &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next

                'commit the transaction
                If a_str_error = "" Then
                    ' The transaction is committed only when every step returned an empty message.
                    trn.Commit()
                Else
                    trn.Rollback()
                End If


            Catch ex As Exception
                'handle exception
                Try

                    ' Exceptions from the read or the loop roll back, and their message is
                    ' appended to any step messages already collected.
                    trn.Rollback()
                    a_str_error &= ex.Message

                Catch exRollback As Exception
                    a_str_error &= "Rollback Exception Type: " & exRollback.GetType().ToString()
                    a_str_error &= " - Message: " & exRollback.Message

                End Try
            Finally
                ' The connection is closed whether the work committed, rolled back or failed
                ' during rollback. Afterwards the instance's a_ fields hold the values of the last
                ' processed link.
                conn.Close()
            End Try

        End Using
        Return a_str_error
    End Function
    ''' <summary>
    ''' Mirror of f_str_actualizarXcontrato with the roles swapped: it makes the branch's active
    ''' links match the given contract ids inside one transaction.
    ''' </summary>
    Public Function f_str_actualizarXsucursal(ByVal contrato() As Integer, ByVal p_int_idsucursal As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        p_asegurarBaseDatos()
        Dim a_str_error As String = ""


        Using conn As Common.DbConnection = m_db.CreateConnection()
            Dim trn As Common.DbTransaction
            'Open connection and begin transaction.
            conn.Open()
            trn = conn.BeginTransaction()

            'Run transacted commands and handle errors.
            Try
                ' For branch 4 the filter becomes "[id_sucursal]=4". As in the contract version,
                ' this read does not use trn.
                Dim a_dtt_contactos As DataTable = f_dttcnt_contrato_sucursales("[id_sucursal]=" & p_int_idsucursal, "", "id,[id_contrato],active", p_str_eid)
                Me.a_bol_active = 0
                For Each fila As DataRow In a_dtt_contactos.Rows
                    Me.a_int_id = fila("id")
                    ' Step errors are returned as strings, and any of them rolls the transaction back.
                    a_str_error &= Me.f_strActivar(trn)
                Next
                ' Example: the branch links contracts 2 and 8 and contrato is {8, 9}. Both links
                ' are deactivated, then 8 is reactivated and a link to 9 is inserted.
                For Each contrato_actual In contrato
                    Me.a_bol_active = 0
                    For Each fila As DataRow In a_dtt_contactos.Rows
                        If contrato_actual = fila("id_contrato") Then
                            Me.a_bol_active = 1
                            Me.a_int_id = fila("id")
                            a_str_error &= Me.f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    ' When no existing link was reactivated, a new link is inserted for this
                    ' branch and contract. Repeated missing contract ids are inserted once per
                    ' occurrence.
                    If Me.a_bol_active = 0 Then
                        Me.a_int_id_sucursal = p_int_idsucursal
                        Me.a_int_id_contrato = contrato_actual
                        a_str_error &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next

                'commit the transaction
                If a_str_error = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If


            Catch ex As Exception
                'handle exception
                Try

                    ' Any step message or exception leads to a rollback, and a failure of the
                    ' rollback itself is appended as text rather than thrown.
                    trn.Rollback()
                    a_str_error &= ex.Message

                Catch exRollback As Exception
                    a_str_error &= "Rollback Exception Type: " & exRollback.GetType().ToString()
                    a_str_error &= " - Message: " & exRollback.Message

                End Try
            Finally
                conn.Close()
            End Try

        End Using
        ' Returns "" only after a commit; otherwise it returns the concatenated messages from the
        ' steps and the rollback.
        Return a_str_error
    End Function
End Class
End Namespace
