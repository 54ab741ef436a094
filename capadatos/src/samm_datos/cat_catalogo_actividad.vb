' Maps one activity catalog row onto an object and runs the related stored procedures through an
' Enterprise Library Database built from conexion. The loading constructor fills the public a_
' fields and a private m_ snapshot. Callers edit the a_ fields and call f_strActualizar, which
' sends the tracked fields that differ from the snapshot along with every inherited catalog field,
' then refreshes the snapshot. f_strInsertar, f_strActualizar and f_strActivar report failure as a
' returned message, where an empty string means success. Most queries that take an eid run the
' base procedure when it is empty and the _m variant with @p_eid otherwise.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
''' <summary>
''' Instances serialize with both their a_ values and the m_ snapshot, so f_strActualizar's change
''' detection survives a round trip.
''' </summary>
<System.Serializable()> _
Public Class cat_catalogo_actividad
    Inherits cat_catalogo
    ''' <summary>
    ''' These are the values callers edit. For the five declared here, f_strActualizar compares each
    ''' one with its m_ twin and sends it only when the two differ.
    ''' </summary>
    Public a_str_catalogo_actividad As String = ""
    Public a_bol_esProductiva As Boolean = False
    Public a_dbl_duracionEstimada As Double = 0
    Public a_str_procedimiento As String = ""
    Public a_int_dias_garantia As Integer = 0


    ''' <summary>
    ''' The loading constructor sets these, and a successful f_strActualizar refreshes them.
    ''' Nothing here refreshes them after an insert.
    ''' </summary>
    Private m_str_catalogo_actividad As String = ""
    Private m_bol_esProductiva As Boolean = False
    Private m_dbl_duracionEstimada As Double = 0
    Private m_str_procedimiento As String = ""
    Private m_int_dias_garantia As Integer = 0

    ''' <summary>
    ''' Set from the row by the loading constructor, or from the arguments of f_strInsertar.
    ''' Otherwise they stay "", and the getters below return them unchanged.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' Taken from either constructor. Update and activate send it as the modifier, and insert sends
    ''' it as both creator and modifier.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so after deserialization m_db is Nothing. Only f_strInsertar,
    ''' f_strActualizar and f_strActivar recreate it; every other instance method here uses it
    ''' directly.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

    ''' <summary>
    ''' Returns the activity summary as a single table, because every result table the procedure
    ''' returns is merged by f_dtt_combinarTablas. Any failure is rethrown as a new Exception whose
    ''' message starts with the method name.
    ''' </summary>
    Public Shared Function f_dtt_resumenActividad(ByVal p_int_idcatalogo As Integer, ByVal p_str_eid As String) As DataTable
        Dim l_dts_DatosConsultados As New DataSet
        Dim l_dtt_DatosConsultados As DataTable
        Dim l_dbc_cmd As DbCommand
        Dim l_cnx_conexion As New conexion
        Dim l_str_cadenaConexion As String = l_cnx_conexion.f_str_cadenaConexion
        Dim l_dtb_manejador As Database
        l_dtb_manejador = l_cnx_conexion.CrearBaseDatos(l_str_cadenaConexion)

        ' In VB a Nothing string also compares equal to "", so a Nothing eid takes this branch and
        ' sends no @p_eid.
        If p_str_eid = "" Then
            l_dbc_cmd = l_dtb_manejador.GetSqlStringCommand("a_sel_cat_resumenActividad")
        Else
            l_dbc_cmd = l_dtb_manejador.GetSqlStringCommand("a_sel_cat_resumenActividad_m")
            l_dtb_manejador.AddInParameter(l_dbc_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_cmd.CommandType = CommandType.StoredProcedure

        l_dtb_manejador.AddInParameter(l_dbc_cmd, "@p_id_catalogo", DbType.Int32, p_int_idcatalogo)

        Try
            l_dts_DatosConsultados = l_dtb_manejador.ExecuteDataSet(l_dbc_cmd)
            l_dtt_DatosConsultados = f_dtt_combinarTablas(l_dts_DatosConsultados)
            Return l_dtt_DatosConsultados
        Catch ex As Exception
            Throw New Exception("f_dtt_resumenActividad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Merges each result table into one new table. Columns missing from dt are added as they
    ''' appear, so tables with columns A,B and A,C give a table with A,B,C, and each row leaves
    ''' unset the columns its source table lacked. A DataSet with no tables gives an empty table
    ''' with no columns.
    ''' </summary>
    Private Shared Function f_dtt_combinarTablas(ByVal p_dts As DataSet) As DataTable
        Dim dt As New DataTable
        For Each tbl As DataTable In p_dts.Tables
            dt.Merge(tbl, True)
        Next
        Return dt
    End Function


    ''' <summary>
    ''' Runs the stored procedure that the caller names and returns its last result table under the
    ''' name "_actividadesReporteUnificado". Unlike the other queries, it never throws from
    ''' execution: a failure comes back as a one-row table with a single "Exception" column, so
    ''' callers must check for that column.
    ''' </summary>
    Public Shared Function f_dtt_ejecutar_actividadesReporteUnificado(ByVal p_int_IdOT As Integer, ByVal p_int_idProgramacion As Integer, ByVal p_str_eid As String, ByVal p_int_IdUsuario As Integer, ByVal p_str_procedimiento As String) As DataTable
        Dim l_dts_DatosConsultados As New DataSet
        Dim l_dtt_DatosConsultados As DataTable
        Dim l_dbc_cmd As DbCommand
        Dim l_cnx_conexion As New conexion
        Dim l_str_cadenaConexion As String = l_cnx_conexion.f_str_cadenaConexion
        Dim l_dtb_manejador As Database
        l_dtb_manejador = l_cnx_conexion.CrearBaseDatos(l_str_cadenaConexion)

        ' Both branches use p_str_procedimiento. The eid only decides whether @p_eid is added.
        If p_str_eid = "" Then
            l_dbc_cmd = l_dtb_manejador.GetSqlStringCommand(p_str_procedimiento)
        Else
            l_dbc_cmd = l_dtb_manejador.GetSqlStringCommand(p_str_procedimiento)
            l_dtb_manejador.AddInParameter(l_dbc_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_cmd.CommandType = CommandType.StoredProcedure
        ' Ids of zero or less are left off the command. For example, IdOT 0, programacion 7 and
        ' usuario 3 send only @p_id_programacion and @p_id_usuario, plus @p_eid when it is
        ' non-empty.
        If p_int_IdOT > 0 Then
            l_dtb_manejador.AddInParameter(l_dbc_cmd, "@p_id_OT", DbType.Int32, p_int_IdOT)
        End If
        If p_int_idProgramacion > 0 Then
            l_dtb_manejador.AddInParameter(l_dbc_cmd, "@p_id_programacion", DbType.Int32, p_int_idProgramacion)
        End If
        If p_int_IdUsuario > 0 Then
            l_dtb_manejador.AddInParameter(l_dbc_cmd, "@p_id_usuario", DbType.Int32, p_int_IdUsuario)
        End If

        Try
            l_dts_DatosConsultados = l_dtb_manejador.ExecuteDataSet(l_dbc_cmd)
            ' The last table is taken because the procedure may return several. If it returns
            ' none, Count - 1 is -1, the indexer throws, and the catch below builds the error
            ' table.
            l_dts_DatosConsultados.Tables(l_dts_DatosConsultados.Tables.Count - 1).TableName = "_actividadesReporteUnificado"
            l_dtt_DatosConsultados = l_dts_DatosConsultados.Tables(l_dts_DatosConsultados.Tables.Count - 1)
            Return l_dtt_DatosConsultados
        Catch ex As Exception
            ' The error table has the same name as a normal result, so callers can only tell the
            ' two apart by the "Exception" column.
            Dim dtt_resultado As New DataTable("_actividadesReporteUnificado")
            dtt_resultado.Columns.Add(New DataColumn("Exception", Type.GetType("System.String")))
            Dim drr_nuevaFila As DataRow = dtt_resultado.NewRow
            drr_nuevaFila.Item("Exception") = "f_dtt_ejecutar_actividadesReporteUnificado : " & ex.Message
            dtt_resultado.Rows.Add(drr_nuevaFila)
            Return dtt_resultado
        End Try

    End Function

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
    ''' Constructor for a record that is not yet stored. No row is read, so the a_ fields keep their
    ''' defaults until the caller sets them, and m_db is ready for f_strInsertar.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        MyBase.New(p_int_idUsuarioModifico)
        m_db = (New conexion).CrearBaseDatos((New conexion).f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub


    ''' <summary>
    ''' Loading constructor. It reads the row for p_id and copies each non-null column into both the
    ''' a_ field and its m_ snapshot, so an f_strActualizar straight after loading sends none of the
    ''' tracked fields. If no row matches, everything keeps its default and no error is raised.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        MyBase.New(p_id, p_int_idUsuarioModifico)

        m_db = (New conexion).CrearBaseDatos((New conexion).f_str_cadenaConexion)

        Dim reg_log As SqlClient.SqlDataReader
        Dim l_cmd As DbCommand
        l_cmd = m_db.GetSqlStringCommand("reg_cat_catalogo_actividad")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, p_id)

        reg_log = Nothing
        Try
            reg_log = m_db.ExecuteReader(l_cmd)

            If reg_log.Read() Then
                ' The DBNull test is done by type name. A null column leaves its field at the
                ' default, so a null duracionEstimada stays 0.
                If reg_log("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = reg_log("id")
                    m_int_id = a_int_id
                End If
                If reg_log("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = reg_log("uid")
                End If
                If reg_log("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = reg_log("eid")
                End If
                If reg_log("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = reg_log("active")
                    m_bol_active = a_bol_active
                End If
                ' The column is read under the dotted name "catalogo.actividad", while the field
                ' and update parameter use an underscore.
                If reg_log("catalogo.actividad").GetType().ToString() <> "System.DBNull" Then
                    a_str_catalogo_actividad = reg_log("catalogo.actividad")
                    m_str_catalogo_actividad = a_str_catalogo_actividad
                End If
                If reg_log("esProductiva").GetType().ToString() <> "System.DBNull" Then
                    a_bol_esProductiva = reg_log("esProductiva")
                    m_bol_esProductiva = a_bol_esProductiva
                End If
                If reg_log("duracionEstimada").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_duracionEstimada = reg_log("duracionEstimada")
                    m_dbl_duracionEstimada = a_dbl_duracionEstimada
                End If
                If reg_log("procedimiento").GetType().ToString() <> "System.DBNull" Then
                    a_str_procedimiento = reg_log("procedimiento")
                    m_str_procedimiento = a_str_procedimiento
                End If
                If reg_log("dias_garantia").GetType().ToString() <> "System.DBNull" Then
                    a_int_dias_garantia = reg_log("dias_garantia")
                    m_int_dias_garantia = a_int_dias_garantia
                End If
            End If
        Catch f As Exception
            ' The reader is closed here before the rethrow, and the Finally block tries again. The
            ' IsClosed check makes that second close do nothing.
            If Not reg_log Is Nothing Then
                If Not reg_log.IsClosed Then
                    reg_log.Close()
                End If
            End If
            ' The original exception is not kept. Only its message survives, prefixed with the
            ' runtime type name and "- New".
            Throw New Exception(Me.GetType().Name + "- New   : " + f.Message)
        Finally
            If Not reg_log Is Nothing Then
                If Not reg_log.IsClosed Then
                    reg_log.Close()
                End If
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim l_int_registrosActualizados As Integer
        Dim l_str_ultimoError As String = ""
        Dim cmd As DbCommand
        If m_db Is Nothing Then
            m_db = (New conexion).CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("upd_cat_catalogo_actividad")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        ' @p_active follows the same rule, using the inherited a_bol_active and m_bol_active pair.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_catalogo_actividad <> m_str_catalogo_actividad Then
            m_db.AddInParameter(cmd, "@p_catalogo_actividad", DbType.String, a_str_catalogo_actividad)
        End If
        If a_bol_esProductiva <> m_bol_esProductiva Then
            m_db.AddInParameter(cmd, "@p_esProductiva", DbType.Boolean, a_bol_esProductiva)
        End If
        If a_dbl_duracionEstimada <> m_dbl_duracionEstimada Then
            m_db.AddInParameter(cmd, "@p_duracionEstimada", DbType.Double, a_dbl_duracionEstimada)
        End If
        If a_str_procedimiento <> m_str_procedimiento Then
            m_db.AddInParameter(cmd, "@p_procedimiento", DbType.String, a_str_procedimiento)
        End If
        If a_int_dias_garantia <> m_int_dias_garantia Then
            m_db.AddInParameter(cmd, "@p_dias_garantia", DbType.Int32, a_int_dias_garantia)
        End If
        ' These parameters are sent on every call, whether or not their values changed.
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_catalogo_codigo", DbType.String, a_str_catalogo_codigo)
        m_db.AddInParameter(cmd, "@p_codigoInventario", DbType.String, a_str_codigoInventario)
        m_db.AddInParameter(cmd, "@p_precioVenta", DbType.Double, a_dbl_precioVenta)
        m_db.AddInParameter(cmd, "@p_tiempoConsecucion", DbType.Int32, a_int_tiempoConsecucion)
        m_db.AddInParameter(cmd, "@p_esNacional", DbType.Boolean, a_bol_esNacional)
        m_db.AddInParameter(cmd, "@p_id_familia", DbType.Int32, a_int_id_familia)
        m_db.AddInParameter(cmd, "@p_id_subtipoCatalogo", DbType.Int32, a_int_id_subTipoCatalogo)
        m_db.AddInParameter(cmd, "@p_id_unidad", DbType.Int32, a_int_id_unidad)
        m_db.AddInParameter(cmd, "@p_id_impuesto", DbType.Int32, a_int_id_impuesto)
        m_db.AddInParameter(cmd, "@p_descripcion", DbType.String, a_str_descripcion)
        m_db.AddInParameter(cmd, "@p_bloquearCostear", DbType.Boolean, a_bol_bloquearCostear)
        Try
            ' With p_trn the command runs on that transaction, and commit or rollback is left to
            ' the caller.
            If Not p_trn Is Nothing Then
                l_int_registrosActualizados = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                l_int_registrosActualizados = m_db.ExecuteNonQuery(cmd)
            End If
            ' The snapshot is refreshed only after the command succeeds, so a failed call leaves
            ' the differences in place to be sent again. The affected row count is not checked, so
            ' an update matching no row still returns "".
            m_bol_active = a_bol_active
            m_str_catalogo_actividad = a_str_catalogo_actividad
            m_bol_esProductiva = a_bol_esProductiva
            m_dbl_duracionEstimada = a_dbl_duracionEstimada
            m_str_procedimiento = a_str_procedimiento
            m_int_dias_garantia = a_int_dias_garantia
        Catch ex As Exception
            l_str_ultimoError = ex.Message
        End Try
        Return l_str_ultimoError

    End Function

    ''' <summary>
    ''' Stores the uid and eid on the instance, sends every field, and reads the new key from the
    ''' "id" column of the first returned row into a_int_id. Because m_int_id and the m_ snapshot
    ''' stay as they were, a later f_strActualizar on this instance resends any tracked value that
    ''' differs from its default.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim reg_dtr As SqlClient.SqlDataReader
        Dim l_cmd As DbCommand
        Dim l_str_ultimoError As String = ""

        If m_db Is Nothing Then
            m_db = (New conexion).CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If

        reg_dtr = Nothing
        l_cmd = m_db.GetSqlStringCommand("ins_cat_catalogo_actividad")

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(l_cmd, "@p_catalogo_actividad", DbType.String, Me.a_str_catalogo_actividad)
        m_db.AddInParameter(l_cmd, "@p_esProductiva", DbType.Boolean, Me.a_bol_esProductiva)
        m_db.AddInParameter(l_cmd, "@p_duracionEstimada", DbType.Double, Me.a_dbl_duracionEstimada)
        m_db.AddInParameter(l_cmd, "@p_procedimiento", DbType.String, Me.a_str_procedimiento)
        m_db.AddInParameter(l_cmd, "@p_dias_garantia", DbType.Int32, Me.a_int_dias_garantia)
        m_db.AddInParameter(l_cmd, "@p_catalogo_codigo", DbType.String, a_str_catalogo_codigo)
        m_db.AddInParameter(l_cmd, "@p_codigoInventario", DbType.String, a_str_codigoInventario)
        m_db.AddInParameter(l_cmd, "@p_precioVenta", DbType.Double, a_dbl_precioVenta)
        m_db.AddInParameter(l_cmd, "@p_tiempoConsecucion", DbType.Int32, a_int_tiempoConsecucion)
        m_db.AddInParameter(l_cmd, "@p_esNacional", DbType.Boolean, a_bol_esNacional)
        m_db.AddInParameter(l_cmd, "@p_id_familia", DbType.Int32, a_int_id_familia)
        m_db.AddInParameter(l_cmd, "@p_id_subtipoCatalogo", DbType.Int32, a_int_id_subTipoCatalogo)
        m_db.AddInParameter(l_cmd, "@p_id_unidad", DbType.Int32, a_int_id_unidad)
        m_db.AddInParameter(l_cmd, "@p_id_impuesto", DbType.Int32, a_int_id_impuesto)
        m_db.AddInParameter(l_cmd, "@p_descripcion", DbType.String, a_str_descripcion)
        m_db.AddInParameter(l_cmd, "@p_bloquearCostear", DbType.Boolean, a_bol_bloquearCostear)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                reg_dtr = m_db.ExecuteReader(l_cmd, p_trn)
            Else
                reg_dtr = m_db.ExecuteReader(l_cmd)
            End If
            ' If the procedure returns no row, a fixed Spanish message is returned and a_int_id
            ' keeps its previous value.
            If reg_dtr.Read Then
                a_int_id = reg_dtr("id")
            Else
                l_str_ultimoError = "No se insertó el registro"
            End If
        Catch e As Exception
            ' Exceptions become the returned message. The Finally block closes the reader in
            ' either case.
            l_str_ultimoError = e.Message
        Finally
            If Not reg_dtr Is Nothing Then
                If Not reg_dtr.IsClosed Then
                    reg_dtr.Close()
                End If
            End If
        End Try

        Return l_str_ultimoError
    End Function

    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim l_int_registrosActualizados As Integer
        Dim l_str_ultimoError As String = ""
        Dim cmd As DbCommand
        If m_db Is Nothing Then
            m_db = (New conexion).CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("act_cat_catalogo_actividad")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                l_int_registrosActualizados = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                l_int_registrosActualizados = m_db.ExecuteNonQuery(cmd)
            End If
        Catch e2 As Exception
            l_str_ultimoError = Me.GetType().Name & " - f_strActivar : " + e2.Message
        End Try
        Return l_str_ultimoError
    End Function


    ''' <summary>
    ''' Shared version of f_strActivar. It opens its own Database, takes the id and flag as strings,
    ''' and returns "" or a prefixed message. p_trn must be passed, but Nothing runs the command
    ''' without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
        Dim l_int_registrosActualizados As Integer
        Dim l_str_ultimoError As String = ""
        Dim cmd As DbCommand
        Dim l_cnx As New conexion
        Dim strConexion As String
        strConexion = l_cnx.f_str_cadenaConexion
        Dim l_dtb_manejadorSQL As Database = l_cnx.CrearBaseDatos(strConexion)

        cmd = l_dtb_manejadorSQL.GetSqlStringCommand("act_cat_catalogo_actividad")
        cmd.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id throws to the caller instead of being
        ' returned as a message.
        l_dtb_manejadorSQL.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only "0" gives False. Every other string, including "", "false" and "1", gives True.
        l_dtb_manejadorSQL.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_dtb_manejadorSQL.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                l_int_registrosActualizados = l_dtb_manejadorSQL.ExecuteNonQuery(cmd, p_trn)
            Else
                l_int_registrosActualizados = l_dtb_manejadorSQL.ExecuteNonQuery(cmd)
            End If
        Catch e2 As Exception
            l_str_ultimoError = " - f_strActivarXID : " + e2.Message
        End Try
        Return l_str_ultimoError
    End Function


    ''' <summary>
    ''' Returns the first result table, renamed "cat_catalogo.actividad". Filter, order and field
    ''' list are each sent only when non-empty. Failures are rethrown with the method name in the
    ''' message.
    ''' </summary>
    Public Shared Function f_dttcat_catalogo_actividades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_dts_DatosConsultados As New DataSet
        Dim l_dbc_cmd As DbCommand

        Dim l_cnx As New conexion
        Dim strConexion As String
        strConexion = l_cnx.f_str_cadenaConexion
        Dim l_dtb_manejadorSQL As Database = l_cnx.CrearBaseDatos(strConexion)

        If p_str_eid = "" Then
            l_dbc_cmd = l_dtb_manejadorSQL.GetSqlStringCommand("sel_cat_catalogo_actividades")
        Else
            l_dbc_cmd = l_dtb_manejadorSQL.GetSqlStringCommand("sel_cat_catalogo_actividades_m")
            l_dtb_manejadorSQL.AddInParameter(l_dbc_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_cmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            l_dtb_manejadorSQL.AddInParameter(l_dbc_cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            l_dtb_manejadorSQL.AddInParameter(l_dbc_cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            l_dtb_manejadorSQL.AddInParameter(l_dbc_cmd, "@p_campos", DbType.String, p_str_campos)
        End If


        Try
            l_dts_DatosConsultados = l_dtb_manejadorSQL.ExecuteDataSet(l_dbc_cmd)
            ' A procedure that returns no table makes Tables(0) throw, and that is reported
            ' through the catch below.
            l_dts_DatosConsultados.Tables(0).TableName = "cat_catalogo.actividad"
            Return l_dts_DatosConsultados.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_catalogo.actividades : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Lists the activities without filters. Its first table is named "cat_catalogo_actividad" with
    ''' an underscore, which differs from the dotted name used by f_dttcat_catalogo_actividades.
    ''' </summary>
    Public Shared Function f_dttListacat_catalogo_actividades(ByVal p_str_eid As String) As DataTable
        Dim l_dts_DatosConsultados As New DataSet
        Dim l_dbc_cmd As DbCommand

        Dim l_cnx As New conexion
        Dim strConexion As String
        strConexion = l_cnx.f_str_cadenaConexion
        Dim l_dtb_manejadorSQL As Database = l_cnx.CrearBaseDatos(strConexion)

        If p_str_eid = "" Then
            l_dbc_cmd = l_dtb_manejadorSQL.GetSqlStringCommand("lis_cat_catalogo_actividades")
        Else
            l_dbc_cmd = l_dtb_manejadorSQL.GetSqlStringCommand("lis_cat_catalogo_actividades_m")
            l_dtb_manejadorSQL.AddInParameter(l_dbc_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_cmd.CommandType = CommandType.StoredProcedure
        Try
            l_dts_DatosConsultados = l_dtb_manejadorSQL.ExecuteDataSet(l_dbc_cmd)
            l_dts_DatosConsultados.Tables(0).TableName = "cat_catalogo_actividad"
            Return l_dts_DatosConsultados.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_catalogo.actividades : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Executes reg_cat_catalogo_actividad_aux for the current a_int_id. Any failure is rethrown
    ''' with the runtime type name as a prefix.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim reg_log As New DataSet
        Dim l_cmd As DbCommand
        l_cmd = m_db.GetSqlStringCommand("reg_cat_catalogo_actividad_aux")
        l_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, Me.a_int_id)

        Try
            reg_log = m_db.ExecuteDataSet(l_cmd)
            If reg_log.Tables.Count = 1 Then
                If reg_log.Tables(0).Rows.Count = 1 Then

                End If
            End If
        Catch E As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " & E.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the programaciones linked to this activity's a_int_id as the first result table,
    ''' named "cat_catalogo_actividad". The eid picks the procedure variant, and failures are
    ''' rethrown with a prefixed message.
    ''' </summary>
    Public Function f_dtt_programaciones(ByVal p_str_eid As String) As DataTable
        Dim reg_dts As New DataSet
        Dim l_cmd As DbCommand
        If p_str_eid = "" Then
            l_cmd = m_db.GetSqlStringCommand("sel_ort_programacionesXcatalogo_actividad")
        Else
            l_cmd = m_db.GetSqlStringCommand("sel_ort_programacionesXcatalogo_actividad_m")
            m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        l_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_cmd, "@p_id_catalogo_actividad", DbType.Int32, Me.a_int_id)

        Try
            reg_dts = m_db.ExecuteDataSet(l_cmd)
            reg_dts.Tables(0).TableName = "cat_catalogo_actividad"
            Return reg_dts.Tables(0)
        Catch E As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttprogramacion : " & E.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns the cargo activities linked to this activity's a_int_id. Naming, eid handling and
    ''' error wrapping are the same as in f_dtt_programaciones.
    ''' </summary>
    Public Function f_dtt_cargo_actividades(ByVal p_str_eid As String) As DataTable
        Dim reg_dts As New DataSet
        Dim l_cmd As DbCommand
        If p_str_eid = "" Then
            l_cmd = m_db.GetSqlStringCommand("sel_seg_cargo_actividadesXcatalogo_actividad")
        Else
            l_cmd = m_db.GetSqlStringCommand("sel_seg_cargo_actividadesXcatalogo_actividad_m")
            m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_cmd, "@p_id_catalogo_actividad", DbType.Int32, Me.a_int_id)

        Try
            reg_dts = m_db.ExecuteDataSet(l_cmd)
            reg_dts.Tables(0).TableName = "cat_catalogo_actividad"
            Return reg_dts.Tables(0)
        Catch E As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttcargo_actividad : " & E.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs ins_cat_catalogo_actividad_aux with the given uid and name. On success it returns the
    ''' v_count value from the first row of the last result table, converted to text. On failure it
    ''' returns the exception message, so a non-empty result does not by itself mean failure.
    ''' </summary>
    Public Function f_strActualizar_cat_catalogo_actividad_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_actividad As String) As String
        Dim dts_auxiliar As DataSet = New DataSet
        Dim l_str_ultimoError As String = ""
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("ins_cat_catalogo_actividad_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_catalogo_actividad", DbType.String, p_str_catalogo_actividad)

        Try
            dts_auxiliar = m_db.ExecuteDataSet(cmd)
            ' If the last table has no rows, Rows(0) throws, and the caller receives the exception
            ' message rather than a count.
            l_str_ultimoError = dts_auxiliar.Tables(dts_auxiliar.Tables.Count - 1).Rows(0).Item("v_count")
            ' Dispose runs only on the success path.
            dts_auxiliar.Dispose()
        Catch ex As Exception
            l_str_ultimoError = ex.Message
        End Try
        Return l_str_ultimoError

    End Function


    ''' <summary>
    ''' Uses the same procedure, parameters and return convention as
    ''' f_strActualizar_cat_catalogo_actividad_aux.
    ''' </summary>
    Public Function f_strInsertar_cat_catalogo_actividad_aux(ByVal p_str_uid As String, ByVal p_str_catalogo_actividad As String) As String
        Dim dts_auxiliar As DataSet = New DataSet
        Dim l_str_ultimoError As String = ""
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("ins_cat_catalogo_actividad_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_catalogo_actividad", DbType.String, p_str_catalogo_actividad)
        Try
            dts_auxiliar = m_db.ExecuteDataSet(cmd)
            l_str_ultimoError = dts_auxiliar.Tables(dts_auxiliar.Tables.Count - 1).Rows(0).Item("v_count")
            dts_auxiliar.Dispose()
        Catch ex As Exception
            l_str_ultimoError = ex.Message
        End Try
        Return l_str_ultimoError

    End Function

End Class
End Namespace
