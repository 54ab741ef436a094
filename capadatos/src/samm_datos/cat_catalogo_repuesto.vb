' Reads and writes cat_catalogo_repuesto records through stored procedures, using the Enterprise
' Library Database API over a connection string from conexion. Instance members work on one
' record. The id constructor loads it into paired fields: public a_ fields that callers edit, and
' private m_ twins that keep the loaded values. f_strActualizar sends a field of this class only
' when its two copies differ, but always sends the fields inherited from cat_catalogo. Shared
' members each build their own Database object and run standalone queries or updates. Write
' methods report failure by returning the exception message, with an empty string meaning success,
' while query methods throw a new exception prefixed with their own name.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
<Serializable()>
Public Class cat_catalogo_repuesto
    Inherits cat_catalogo
    ''' <summary>
    ''' Public a_ fields hold the current, caller-editable values; each field of this class except
    ''' a_str_marca_aux has an m_ twin below that keeps the value as read by the loading
    ''' constructor.
    ''' </summary>
    Public a_str_catalogo_repuesto As String = ""
    Public a_int_garantiaDias As Integer = 0
    Public a_int_garantiaHoras As Integer = 0
    Public a_bol_vigente As Boolean = True
    Public a_int_id_marca As Integer = 0
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares; neither f_strActualizar nor f_strInsertar sends it.
    ''' </summary>
    Public a_str_marca_aux As String = ""
    Public a_dbl_peso As Double = 0
    ''' <summary>
    ''' The m_ twins are assigned only in the id constructor, so f_strActualizar always compares
    ''' against the values as loaded, not as last saved by this instance.
    ''' </summary>
    Private m_str_catalogo_repuesto As String = ""
    Private m_int_garantiaDias As Integer = 0
    Private m_int_garantiaHoras As Integer = 0
    Private m_bol_vigente As Boolean = True
    Private m_int_id_marca As Integer = 0
    Private m_str_marca_aux As String = ""
    Private m_dbl_peso As Double = 0
    ''' <summary>
    ''' Set by the loading constructor or by f_strInsertar and exposed through the getters below;
    ''' f_strActualizar neither compares nor sends it.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set by both constructors and sent as the modifying user on update and activation, and as
    ''' both creating and modifying user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Excluded from serialization, so a deserialized instance has m_db = Nothing; f_strActualizar
    ''' and f_strInsertar rebuild it, but the other instance methods use it directly and need an
    ''' instance created by a constructor.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database

    ''' <summary>
    ''' Calls a_upd_cat_detalleRepuestoXSupercedidos with eid, origin id and destination id. No
    ''' return type is declared, so under Option Strict Off it returns an Object holding the error
    ''' message, or an empty string on success; the affected-row count is discarded.
    ''' </summary>
    Public Shared Function f_str_actualizardetalleRepuestoXSupercedidos(ByVal p_int_idRepuestoOrigen As Integer, ByVal p_int_id_repuestoDestino As Integer, ByVal p_str_eid As String)
        Dim p_ret As String = ""
        Dim v_int_filas_afectadas As Integer
        Dim v_cmd As Common.DbCommand

        Dim v_data As New conexion
        Dim v_db As Database = v_data.CrearBaseDatos(v_data.f_str_cadenaConexion())
        v_cmd = v_db.GetSqlStringCommand("a_upd_cat_detalleRepuestoXSupercedidos")
        v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        ' Integer ids are widened to Int64 parameters; any Integer value fits, so no overflow can
        ' occur here.
        v_db.AddInParameter(v_cmd, "@p_id_origen", DbType.Int64, p_int_idRepuestoOrigen)
        v_db.AddInParameter(v_cmd, "@p_id_destino", DbType.Int64, p_int_id_repuestoDestino)
        v_cmd.CommandType = CommandType.StoredProcedure

        Try
            v_int_filas_afectadas = v_db.ExecuteNonQuery(v_cmd)
        Catch ex As Exception
            p_ret = ex.Message
        End Try
        Return p_ret
    End Function
    ''' <summary>
    ''' Same pattern and return convention as the previous function, run against
    ''' a_upd_cat_detalleTempariosXSupercedidos with the same three parameters.
    ''' </summary>
    Public Shared Function f_str_actualizardetalleTempariosXSupercedidos(ByVal p_int_idRepuestoOrigen As Integer, ByVal p_int_id_repuestoDestino As Integer, ByVal p_str_eid As String)
        Dim p_ret As String = ""
        Dim v_int_filas_afectadas As Integer
        Dim v_cmd As Common.DbCommand

        Dim v_data As New conexion
        Dim v_db As Database = v_data.CrearBaseDatos(v_data.f_str_cadenaConexion())
        v_cmd = v_db.GetSqlStringCommand("a_upd_cat_detalleTempariosXSupercedidos")
        v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        v_db.AddInParameter(v_cmd, "@p_id_origen", DbType.Int64, p_int_idRepuestoOrigen)
        v_db.AddInParameter(v_cmd, "@p_id_destino", DbType.Int64, p_int_id_repuestoDestino)
        v_cmd.CommandType = CommandType.StoredProcedure

        Try
            v_int_filas_afectadas = v_db.ExecuteNonQuery(v_cmd)
        Catch ex As Exception
            p_ret = ex.Message
        End Try
        Return p_ret
    End Function
    ''' <summary>
    ''' Returns every result set of the summary procedure for one catalog id, folded into a single
    ''' table by f_dtt_combinarTablas.
    ''' </summary>
    Public Shared Function f_dtt_resumenRepuesto(ByVal p_int_idcatalogo As Integer, ByVal p_str_eid As String) As DataTable
        Dim v_dataSet As New DataSet
        Dim v_cmd As Common.DbCommand
        Dim v_data As New conexion
        Dim v_db As Database = v_data.CrearBaseDatos(v_data.f_str_cadenaConexion())

        ' An empty eid selects the procedure without the _m suffix and sends no @p_eid; any other
        ' value selects the _m variant and passes @p_eid. The listing methods below use the same
        ' switch.
        If p_str_eid = "" Then
            v_cmd = v_db.GetSqlStringCommand("a_sel_cat_resumenRepuesto")
        Else
            v_cmd = v_db.GetSqlStringCommand("a_sel_cat_resumenRepuesto_m")
            v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd.CommandType = CommandType.StoredProcedure
        v_db.AddInParameter(v_cmd, "@p_id_catalogo", DbType.Int32, p_int_idcatalogo)

        Try
            v_dataSet = v_db.ExecuteDataSet(v_cmd)
            Return f_dtt_combinarTablas(v_dataSet)
        Catch ex As Exception
            ' Only the message of the original exception is carried into the new one.
            Throw New Exception("f_dtt_resumenRepuesto : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DataTable.Merge adds columns it has not seen yet, so result sets with different shapes
    ''' combine. For example, sets with columns (A,B) and (A,C) give one table with A, B and C,
    ''' where each row holds DBNull in the column its source lacked. Without a primary key, rows are
    ''' appended rather than matched. An empty DataSet gives an empty table with no columns.
    ''' </summary>
    Private Shared Function f_dtt_combinarTablas(ByVal p_dts As DataSet) As DataTable
        Dim v_dtt As New DataTable
        For Each v_dtt_provicional As DataTable In p_dts.Tables
            v_dtt.Merge(v_dtt_provicional, True)
        Next
        Return v_dtt
    End Function

    ''' <summary>
    ''' Runs a_upd_actualizarExistencias for one eid only; the return convention is the same as the
    ''' functions above, an Object holding the message or an empty string.
    ''' </summary>
    Public Shared Function f_str_actualizarExistencias(ByVal p_str_eid As String)
        Dim p_ret As String = ""
        Dim v_int_filas_afectadas As Integer
        Dim v_cmd As Common.DbCommand
        Dim v_data As New conexion
        Dim v_db As Database = v_data.CrearBaseDatos(v_data.f_str_cadenaConexion())
        v_cmd = v_db.GetSqlStringCommand("a_upd_actualizarExistencias")
        v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        v_cmd.CommandType = CommandType.StoredProcedure

        Try
            v_int_filas_afectadas = v_db.ExecuteNonQuery(v_cmd)
        Catch ex As Exception
            p_ret = ex.Message
        End Try
        Return p_ret
    End Function
    ''' <summary>
    ''' Lists rows from mob_repuestos, optionally limited by creation and modification dates; each
    ''' optional date defaults to the sentinel in the signature.
    ''' </summary>
    Public Shared Function f_dtt_repuestosApp(Optional p_dat_creacion As Date = #1/1/1900#, Optional p_dat_modificacion As Date = #1/1/1900#) As DataTable
        Dim v_dataSet As New DataSet
        Dim v_cmd As Common.DbCommand
        Dim v_data As New conexion
        Dim v_db As Database = v_data.CrearBaseDatos(v_data.f_str_cadenaConexion())

        v_cmd = v_db.GetSqlStringCommand("mob_repuestos")
        ' eid is fixed in code rather than taken from the caller, so this method queries that
        ' single value only.
        v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, "01")
        v_cmd.CommandType = CommandType.StoredProcedure
        ' A date is sent only when it is later than the sentinel. Leaving either argument at its
        ' default therefore omits that parameter entirely instead of sending the sentinel date.
        If p_dat_creacion > #1/1/1900# Then
            v_db.AddInParameter(v_cmd, "@p_creacion", DbType.DateTime, p_dat_creacion)
        End If
        If p_dat_modificacion > #1/1/1900# Then
            v_db.AddInParameter(v_cmd, "@p_modificacion", DbType.DateTime, p_dat_modificacion)
        End If

        Try
            v_dataSet = v_db.ExecuteDataSet(v_cmd)
            ' Only the first result set is returned, renamed so callers can find it by table name.
            v_dataSet.Tables(0).TableName = "cat_catalogo.repuesto"
            Return v_dataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_repuestosApp : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The three getters expose values that have no public field: uid, eid and the user id passed
    ''' to the constructor.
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

    ''' <summary>
    ''' Constructor for a new record that is not yet stored; nothing is read, and the a_ and m_
    ''' twins keep matching defaults until the caller edits them and calls f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        MyBase.New(p_int_idUsuarioModifico)
        m_db = (New conexion).CrearBaseDatos((New conexion).f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads record p_id through reg_cat_catalogo_repuesto after the base constructor has run with
    ''' the same id.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        MyBase.New(p_id, p_int_idUsuarioModifico)
        m_db = (New conexion).CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim v_dtrd_datos As SqlDataReader = Nothing
        Dim v_cmd As Common.DbCommand
        v_cmd = m_db.GetSqlStringCommand("reg_cat_catalogo_repuesto")
        v_cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, p_id)
        Try
            v_dtrd_datos = m_db.ExecuteReader(v_cmd)
            ' Only the first row is read. If none is returned, no field here is assigned and no
            ' error is raised, so the object keeps its defaults.
            If v_dtrd_datos.Read Then
                ' Null columns are detected by type name; a null is skipped, so both twins keep
                ' the default. For example, a null peso leaves a_dbl_peso and m_dbl_peso at 0, and
                ' f_strActualizar will not send @p_peso unless the caller changes it.
                If Not v_dtrd_datos("id").GetType().ToString = "System.DBNull" Then
                    a_int_id = v_dtrd_datos("id")
                    m_int_id = a_int_id
                End If
                ' uid and eid are stored only in private fields, with no a_ twin, so callers
                ' cannot edit them through this object.
                If Not v_dtrd_datos("uid").GetType().ToString = "System.DBNull" Then
                    m_str_uid = v_dtrd_datos("uid")
                End If
                If Not v_dtrd_datos("eid").GetType().ToString = "System.DBNull" Then
                    m_str_eid = v_dtrd_datos("eid")
                End If
                If Not v_dtrd_datos("active").GetType().ToString = "System.DBNull" Then
                    a_bol_active = v_dtrd_datos("active")
                    m_bol_active = a_bol_active
                End If
                ' The column name contains a dot, so it must be read by this exact string.
                If Not v_dtrd_datos("catalogo.repuesto").GetType().ToString = "System.DBNull" Then
                    a_str_catalogo_repuesto = v_dtrd_datos("catalogo.repuesto")
                    m_str_catalogo_repuesto = a_str_catalogo_repuesto
                End If
                If Not v_dtrd_datos("garantiaDias").GetType().ToString = "System.DBNull" Then
                    a_int_garantiaDias = v_dtrd_datos("garantiaDias")
                    m_int_garantiaDias = a_int_garantiaDias
                End If
                If Not v_dtrd_datos("garantiaHoras").GetType().ToString = "System.DBNull" Then
                    a_int_garantiaHoras = v_dtrd_datos("garantiaHoras")
                    m_int_garantiaHoras = a_int_garantiaHoras
                End If
                If Not v_dtrd_datos("vigente").GetType().ToString = "System.DBNull" Then
                    a_bol_vigente = v_dtrd_datos("vigente")
                    m_bol_vigente = a_bol_vigente
                End If
                If Not v_dtrd_datos("id_marca").GetType().ToString = "System.DBNull" Then
                    a_int_id_marca = v_dtrd_datos("id_marca")
                    m_int_id_marca = a_int_id_marca
                End If
                If Not v_dtrd_datos("peso").GetType().ToString = "System.DBNull" Then
                    a_dbl_peso = v_dtrd_datos("peso")
                    m_dbl_peso = a_dbl_peso
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here and again in Finally; the IsClosed check keeps the second
            ' close from running on an already closed reader.
            If v_dtrd_datos IsNot Nothing Then
                If Not v_dtrd_datos.IsClosed Then
                    v_dtrd_datos.Close()
                End If
            End If
            ' The type name is put in front of the original message; the original exception object
            ' is not kept.
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            If v_dtrd_datos IsNot Nothing Then
                If Not v_dtrd_datos.IsClosed Then
                    v_dtrd_datos.Close()
                End If
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional p_trn As Common.DbTransaction = Nothing) As String
        Dim p_ret As String = ""
        Dim v_int_filas_afectadas As Integer
        Dim v_cmd As Common.DbCommand
        ' Rebuilds the connection if it was lost through deserialization.
        If m_db Is Nothing Then
            m_db = (New conexion).CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        v_cmd = m_db.GetSqlStringCommand("upd_cat_catalogo_repuesto")
        v_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(v_cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_catalogo_repuesto <> m_str_catalogo_repuesto Then
            m_db.AddInParameter(v_cmd, "@p_catalogo_repuesto", DbType.String, a_str_catalogo_repuesto)
        End If
        If a_int_garantiaDias <> m_int_garantiaDias Then
            m_db.AddInParameter(v_cmd, "@p_garantiaDias", DbType.Int32, a_int_garantiaDias)
        End If
        If a_int_garantiaHoras <> m_int_garantiaHoras Then
            m_db.AddInParameter(v_cmd, "@p_garantiaHoras", DbType.Int32, a_int_garantiaHoras)
        End If
        If a_bol_vigente <> m_bol_vigente Then
            m_db.AddInParameter(v_cmd, "@p_vigente", DbType.Boolean, a_bol_vigente)
        End If
        If a_int_id_marca <> m_int_id_marca Then
            m_db.AddInParameter(v_cmd, "@p_id_marca", DbType.Int32, a_int_id_marca)
        End If
        If a_dbl_peso <> m_dbl_peso Then
            m_db.AddInParameter(v_cmd, "@p_peso", DbType.Double, a_dbl_peso)
        End If
        ' The user id and all fields from cat_catalogo below are sent on every call, changed or
        ' not.
        m_db.AddInParameter(v_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        m_db.AddInParameter(v_cmd, "@p_catalogo_codigo", DbType.String, a_str_catalogo_codigo)
        m_db.AddInParameter(v_cmd, "@p_codigoInventario", DbType.String, a_str_codigoInventario)
        m_db.AddInParameter(v_cmd, "@p_precioVenta", DbType.Double, a_dbl_precioVenta)
        m_db.AddInParameter(v_cmd, "@p_tiempoConsecucion", DbType.Int32, a_int_tiempoConsecucion)
        m_db.AddInParameter(v_cmd, "@p_esNacional", DbType.Boolean, a_bol_esNacional)
        m_db.AddInParameter(v_cmd, "@p_id_familia", DbType.Int32, a_int_id_familia)
        m_db.AddInParameter(v_cmd, "@p_id_subTipoCatalogo", DbType.Int32, a_int_id_subTipoCatalogo)
        m_db.AddInParameter(v_cmd, "@p_id_unidad", DbType.Int32, a_int_id_unidad)
        m_db.AddInParameter(v_cmd, "@p_id_impuesto", DbType.Int32, a_int_id_impuesto)
        m_db.AddInParameter(v_cmd, "@p_descripcion", DbType.String, a_str_descripcion)
        m_db.AddInParameter(v_cmd, "@p_bloquearCostear", DbType.Boolean, a_bol_bloquearCostear)
        Try
            ' With a transaction the command joins it and the caller owns commit or rollback;
            ' without one it runs on its own connection.
            If p_trn IsNot Nothing Then
                v_int_filas_afectadas = m_db.ExecuteNonQuery(v_cmd, p_trn)
            Else
                v_int_filas_afectadas = m_db.ExecuteNonQuery(v_cmd)
            End If
        Catch ex As Exception
            p_ret = ex.Message
        End Try
        Return p_ret
    End Function
    ''' <summary>
    ''' Inserts a new record and stores the new id in a_int_id. uid and eid are taken as arguments
    ''' and kept in the private fields, so the getters return them afterward. Every field is sent
    ''' regardless of the m_ twins, which stay as they were.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = (New conexion).CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim v_read_datos As SqlDataReader = Nothing
        Dim v_cmd As Common.DbCommand
        v_cmd = m_db.GetSqlStringCommand("ins_cat_catalogo_repuesto")
        Dim p_return As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        v_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(v_cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(v_cmd, "@p_catalogo_repuesto", DbType.String, a_str_catalogo_repuesto)
        m_db.AddInParameter(v_cmd, "@p_garantiaDias", DbType.Int32, a_int_garantiaDias)
        m_db.AddInParameter(v_cmd, "@p_garantiaHoras", DbType.Int32, a_int_garantiaHoras)
        m_db.AddInParameter(v_cmd, "@p_vigente", DbType.Boolean, a_bol_vigente)
        m_db.AddInParameter(v_cmd, "@p_id_marca", DbType.Int32, a_int_id_marca)
        m_db.AddInParameter(v_cmd, "@p_peso", DbType.Double, a_dbl_peso)

        m_db.AddInParameter(v_cmd, "@p_catalogo_codigo", DbType.String, a_str_catalogo_codigo)
        m_db.AddInParameter(v_cmd, "@p_codigoInventario", DbType.String, a_str_codigoInventario)
        m_db.AddInParameter(v_cmd, "@p_precioVenta", DbType.Double, a_dbl_precioVenta)
        m_db.AddInParameter(v_cmd, "@p_tiempoConsecucion", DbType.Int32, a_int_tiempoConsecucion)
        m_db.AddInParameter(v_cmd, "@p_esNacional", DbType.Boolean, a_bol_esNacional)
        m_db.AddInParameter(v_cmd, "@p_id_familia", DbType.Int32, a_int_id_familia)
        m_db.AddInParameter(v_cmd, "@p_id_subTipoCatalogo", DbType.Int32, a_int_id_subTipoCatalogo)
        m_db.AddInParameter(v_cmd, "@p_id_unidad", DbType.Int32, a_int_id_unidad)
        m_db.AddInParameter(v_cmd, "@p_id_impuesto", DbType.Int32, a_int_id_impuesto)
        m_db.AddInParameter(v_cmd, "@p_descripcion", DbType.String, a_str_descripcion)
        m_db.AddInParameter(v_cmd, "@p_bloquearCostear", DbType.Boolean, a_bol_bloquearCostear)

        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(v_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(v_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                v_read_datos = m_db.ExecuteReader(v_cmd, p_trn)
            Else
                v_read_datos = m_db.ExecuteReader(v_cmd)
            End If
            ' The procedure must return a row with an id column; only a_int_id is set from it.
            If v_read_datos.Read Then
                a_int_id = v_read_datos("id")
            Else
                ' No returned row counts as a failure, and this fixed message is returned instead
                ' of an empty string.
                p_return = "No se insertó el registro"
            End If
        Catch ex As Exception
            p_return = ex.Message
        Finally
            If v_read_datos IsNot Nothing Then
                If Not v_read_datos.IsClosed Then
                    v_read_datos.Close()
                End If
            End If
        End Try
        Return p_return
    End Function

    ''' <summary>
    ''' Sends a_bol_active for a_int_id as the new active state. Unlike update and insert, m_db is
    ''' not rebuilt here, so it fails on a deserialized instance and the caught message is returned
    ''' with the type name in front.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As Common.DbTransaction = Nothing) As String
        Dim p_ret As String = ""
        Dim v_int_filas_afectadas As Integer
        Dim v_cmd As Common.DbCommand
        v_cmd = m_db.GetSqlStringCommand("act_cat_catalogo_repuesto")
        v_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(v_cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(v_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                v_int_filas_afectadas = m_db.ExecuteNonQuery(v_cmd, p_trn)
            Else
                v_int_filas_afectadas = m_db.ExecuteNonQuery(v_cmd)
            End If
        Catch ex As Exception
            p_ret = Me.GetType().Name & " - f_strActivar : " & ex.Message
        End Try
        Return p_ret
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar that takes id and active flag as strings; p_trn is required but
    ''' may be Nothing, in which case the command runs without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        Dim p_ret As String = ""
        Dim v_int_filas_afectadas As Integer
        Dim v_cmd As Common.DbCommand

        Dim v_data As New conexion
        Dim v_db As Database = v_data.CrearBaseDatos(v_data.f_str_cadenaConexion())
        v_cmd = v_db.GetSqlStringCommand("act_cat_catalogo_repuesto")
        v_cmd.CommandType = CommandType.StoredProcedure
        ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of being
        ' returned as a message.
        v_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" deactivates; any other value, including an empty string or
        ' "false", sets active to True.
        v_db.AddInParameter(v_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        v_db.AddInParameter(v_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                v_int_filas_afectadas = v_db.ExecuteNonQuery(v_cmd, p_trn)
            Else
                v_int_filas_afectadas = v_db.ExecuteNonQuery(v_cmd)
            End If
        Catch ex As Exception
            p_ret = " - f_strActivarXID : " & ex.Message
        End Try
        Return p_ret
    End Function

    ''' <summary>
    ''' Lists records, with optional filter, sort and column-list strings passed to the procedure as
    ''' given.
    ''' </summary>
    Public Shared Function f_dttcat_catalogo_repuestos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim v_dataSet As New DataSet
        Dim v_cmd As Common.DbCommand
        Dim v_data As New conexion
        Dim v_db As Database = v_data.CrearBaseDatos(v_data.f_str_cadenaConexion())

        If p_str_eid = "" Then
            v_cmd = v_db.GetSqlStringCommand("sel_cat_catalogo_repuestos")
        Else
            v_cmd = v_db.GetSqlStringCommand("sel_cat_catalogo_repuestos_m")
            v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd.CommandType = CommandType.StoredProcedure
        ' Empty strings are treated as "not given" and their parameters are omitted, the same as
        ' with eid.
        If p_str_filtro <> "" Then
            v_db.AddInParameter(v_cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            v_db.AddInParameter(v_cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            v_db.AddInParameter(v_cmd, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            v_dataSet = v_db.ExecuteDataSet(v_cmd)
            ' The table name set here differs from the one in f_dttListacat_catalogo_repuestos
            ' just below; callers that look tables up by name depend on each.
            v_dataSet.Tables(0).TableName = "cat_catalogo.repuesto"
            Return v_dataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_catalogo.repuestos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Plain listing with no filter parameters; only the eid switch applies.
    ''' </summary>
    Public Shared Function f_dttListacat_catalogo_repuestos(ByVal p_str_eid As String) As DataTable
        Dim v_dataSet As New DataSet
        Dim v_cmd As Common.DbCommand
        Dim v_data As New conexion
        Dim v_db As Database = v_data.CrearBaseDatos(v_data.f_str_cadenaConexion())

        If p_str_eid = "" Then
            v_cmd = v_db.GetSqlStringCommand("lis_cat_catalogo_repuestos")
        Else
            v_cmd = v_db.GetSqlStringCommand("lis_cat_catalogo_repuestos_m")
            v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd.CommandType = CommandType.StoredProcedure
        Try
            v_dataSet = v_db.ExecuteDataSet(v_cmd)
            v_dataSet.Tables(0).TableName = "cat_catalogo_repuesto"
            Return v_dataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_catalogo.repuestos : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Loads the brand name for a_int_id into a_str_marca_aux, despite being a Sub; it returns
    ''' nothing and throws on failure.
    ''' </summary>
    Sub f_str_enlazarAuxiliares()
        Dim v_dts_datos As New DataSet
        Dim v_cmd As Common.DbCommand
        v_cmd = m_db.GetSqlStringCommand("reg_cat_catalogo_repuesto_aux")
        v_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd)
            ' The field is assigned only when exactly one table with exactly one row comes back;
            ' any other shape leaves a_str_marca_aux unchanged without error.
            If v_dts_datos.Tables.Count = 1 Then
                If v_dts_datos.Tables(0).Rows.Count = 1 Then
                    ' A DBNull marca cannot be converted to String, so it throws and is rethrown
                    ' as the wrapped exception below.
                    a_str_marca_aux = v_dts_datos.Tables(0).Rows(0)("marca")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists detail rows linked to this record's a_int_id, so it needs a loaded or inserted
    ''' instance; with a_int_id at 0 the query runs with id 0.
    ''' </summary>
    Public Function f_dtt_detalleRepuestos(ByVal p_str_eid As String) As DataTable
        Dim v_dataSet As New DataSet
        Dim v_cmd As Common.DbCommand

        If p_str_eid = "" Then
            v_cmd = m_db.GetSqlStringCommand("sel_cat_detalleRepuestosXcatalogo_repuesto")
        Else
            v_cmd = m_db.GetSqlStringCommand("sel_cat_detalleRepuestosXcatalogo_repuesto_m")
            m_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd.CommandType = CommandType.StoredProcedure
        ' Added after the eid branch so both procedure variants receive the record id.
        m_db.AddInParameter(v_cmd, "@p_id_catalogo_repuesto", DbType.Int32, a_int_id)

        Try
            v_dataSet = m_db.ExecuteDataSet(v_cmd)
            v_dataSet.Tables(0).TableName = "cat_catalogo_repuesto"
            Return v_dataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdetalleRepuesto : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same shape as f_dtt_detalleRepuestos, run against the reemplazos procedures for a_int_id.
    ''' </summary>
    Public Function f_dtt_reemplazos(ByVal p_str_eid As String) As DataTable
        Dim v_dataSet As New DataSet
        Dim v_cmd As Common.DbCommand

        If p_str_eid = "" Then
            v_cmd = m_db.GetSqlStringCommand("sel_cat_reemplazosXcatalogo_repuesto")
        Else
            v_cmd = m_db.GetSqlStringCommand("sel_cat_reemplazosXcatalogo_repuesto_m")
            m_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd, "@p_id_catalogo_repuesto", DbType.Int32, a_int_id)

        Try
            v_dataSet = m_db.ExecuteDataSet(v_cmd)
            v_dataSet.Tables(0).TableName = "cat_catalogo_repuesto"
            Return v_dataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttreemplazo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs ins_cat_catalogo_repuesto_aux with the four string arguments and returns v_count from
    ''' the first row of the last result set, converted to String. On failure the exception message
    ''' is returned instead, so callers must tell the two apart by content.
    ''' </summary>
    Public Function f_strActualizar_cat_catalogo_repuesto_aux(ByVal p_str_uid As String,
                                                     ByVal p_str_catalogo_repuesto As String,
                                                     ByVal p_str_catalogo_repuesto_marca_marca As String,
                                                     ByVal p_str_catalogo_repuesto_marca_marca_codigo As String) As String
        Dim v_dataSet As New DataSet

        Dim p_codret As String = ""
        Dim v_cmd As Common.DbCommand

        v_cmd = m_db.GetSqlStringCommand("ins_cat_catalogo_repuesto_aux")
        v_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd, "@p_catalogo_repuesto", DbType.String, p_str_catalogo_repuesto)
        m_db.AddInParameter(v_cmd, "@p_catalogo_repuesto_marca_marca", DbType.String, p_str_catalogo_repuesto_marca_marca)
        m_db.AddInParameter(v_cmd, "@p_catalogo_repuesto_marca_marca_codigo", DbType.String, p_str_catalogo_repuesto_marca_marca_codigo)
        Try
            v_dataSet = m_db.ExecuteDataSet(v_cmd)
            ' An empty last result set makes Rows(0) throw, which the Catch turns into the
            ' returned message; Dispose is reached only on success.
            p_codret = v_dataSet.Tables(v_dataSet.Tables.Count - 1).Rows(0)("v_count")
            v_dataSet.Dispose()
        Catch ex As Exception
            p_codret = ex.Message
        End Try

        Return p_codret
    End Function

    ''' <summary>
    ''' Runs the same procedure with the same parameters and return handling as
    ''' f_strActualizar_cat_catalogo_repuesto_aux, so the two methods give identical results for
    ''' identical input.
    ''' </summary>
    Public Function f_strInsertar_cat_catalogo_repuesto_aux(ByVal p_str_uid As String,
                                                     ByVal p_str_catalogo_repuesto As String,
                                                     ByVal p_str_catalogo_repuesto_marca_marca As String,
                                                     ByVal p_str_catalogo_repuesto_marca_marca_codigo As String) As String
        Dim v_dataSet As New DataSet

        Dim p_codret As String = ""
        Dim v_cmd As Common.DbCommand

        v_cmd = m_db.GetSqlStringCommand("ins_cat_catalogo_repuesto_aux")
        v_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd, "@p_catalogo_repuesto", DbType.String, p_str_catalogo_repuesto)
        m_db.AddInParameter(v_cmd, "@p_catalogo_repuesto_marca_marca", DbType.String, p_str_catalogo_repuesto_marca_marca)
        m_db.AddInParameter(v_cmd, "@p_catalogo_repuesto_marca_marca_codigo", DbType.String, p_str_catalogo_repuesto_marca_marca_codigo)
        Try
            v_dataSet = m_db.ExecuteDataSet(v_cmd)
            p_codret = v_dataSet.Tables(v_dataSet.Tables.Count - 1).Rows(0)("v_count")
            v_dataSet.Dispose()
        Catch ex As Exception
            p_codret = ex.Message
        End Try

        Return p_codret
    End Function

End Class
End Namespace
