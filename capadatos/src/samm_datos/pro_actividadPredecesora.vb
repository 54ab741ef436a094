' Maps one link between an origin activity and a destination activity to an object, and moves it
' to and from SQL Server through stored procedures using the Enterprise Library Database wrapper.
' The id constructor fills both the public a_ fields and the private m_ snapshot. f_strActualizar
' later sends only the a_ values that differ from that snapshot. Insert, update and activate
' report failure as a returned message, empty on success, and accept an optional transaction.
' Loading, listing and f_str_enlazarAuxiliares throw wrapped exceptions instead, and the Shared
' methods build their own Database on each call.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data
Imports System.Data.sqlclient
Imports System.Data.Common

Namespace capadatos.samm_datos
<Serializable()> _
Public Class pro_actividadPredecesora


    ''' <summary>
    ''' Public values that callers read and edit, and that insert, update and activate send. The
    ''' _aux strings hold display text set only by f_str_enlazarAuxiliares and are not sent by any
    ''' write here.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_actividadPredecesora As String = ""
    Public a_str_actividadPredecesora_codigo As String = ""
    Public a_int_id_actividad_origen As Integer = 0
    Public a_str_actividad_origen_aux As String = ""
    Public a_int_id_actividad_destino As Integer = 0
    Public a_str_actividad_destino_aux As String = ""

    ''' <summary>
    ''' Snapshot of the values as loaded by the id constructor; f_strActualizar compares each a_
    ''' field with its m_ twin to decide what to send. Only that constructor writes the snapshot.
    ''' After an insert it still holds defaults, so a later update sends every field that differs
    ''' from them: an origin id of 7 is sent because the snapshot holds 0.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_actividadPredecesora As String = ""
    Private m_str_actividadPredecesora_codigo As String = ""
    Private m_int_id_actividad_origen As Integer = 0
    Private m_str_actividad_origen_aux As String = ""
    Private m_int_id_actividad_destino As Integer = 0
    Private m_str_actividad_destino_aux As String = ""
    ''' <summary>
    ''' uid and eid are exposed only through the getters below and are set only on load or by
    ''' f_strInsertar.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id passed to every write: as modifier on update and activate, and as both creator and
    ''' modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not serialized. A deserialized instance keeps m_db as Nothing until a method that uses it
    ''' rebuilds it.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

    Public Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return Me.m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Prepares an empty record for f_strInsertar; fields keep their declared defaults (id 0,
    ''' active True, empty strings).
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        Dim o_conexion As New conexion
        Me.m_db = conexion.CrearBaseDatos(o_conexion.f_str_cadenaConexion())
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record with id p_id through reg_pro_actividadPredecesora. If no row comes back, no
    ''' field changes, so a_int_id stays 0. Each column is copied only when its runtime type name is
    ''' not System.DBNull. A null column leaves the default in both the a_ and m_ copies, so they
    ''' still match and a later update will not send it.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)
        Dim o_conexion As New conexion
        Me.m_db = conexion.CrearBaseDatos(o_conexion.f_str_cadenaConexion())

        Dim o_dataReader As SqlDataReader = Nothing
        Dim sql As DbCommand = Me.m_db.GetSqlStringCommand("reg_pro_actividadPredecesora")
        sql.CommandType = CommandType.StoredProcedure
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        Me.m_db.AddInParameter(sql, "@p_id", DbType.Int32, p_id)
        Try
            o_dataReader = Me.m_db.ExecuteReader(sql)
            If o_dataReader.Read() Then

                If (o_dataReader.Item("id").GetType.ToString <> "System.DBNull") Then
                    Me.a_int_id = o_dataReader.Item("id")
                    Me.m_int_id = Me.a_int_id
                End If
                If (o_dataReader.Item("uid").GetType.ToString <> "System.DBNull") Then
                    Me.m_str_uid = o_dataReader.Item("uid")
                End If
                If (o_dataReader.Item("eid").GetType.ToString <> "System.DBNull") Then
                    Me.m_str_eid = o_dataReader.Item("eid")
                End If
                If (o_dataReader.Item("active").GetType.ToString <> "System.DBNull") Then
                    Me.a_bol_active = o_dataReader.Item("active")
                    Me.m_bol_active = Me.a_bol_active
                End If
                If (o_dataReader.Item("actividadPredecesora").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_actividadPredecesora = o_dataReader.Item("actividadPredecesora")
                    Me.m_str_actividadPredecesora = Me.a_str_actividadPredecesora
                End If
                If (o_dataReader.Item("actividadPredecesora_codigo").GetType.ToString <> "System.DBNull") Then
                    Me.a_str_actividadPredecesora_codigo = o_dataReader.Item("actividadPredecesora_codigo")
                    Me.m_str_actividadPredecesora_codigo = Me.a_str_actividadPredecesora_codigo
                End If
                If (o_dataReader.Item("id_actividad_origen").GetType.ToString <> "System.DBNull") Then
                    Me.a_int_id_actividad_origen = o_dataReader.Item("id_actividad_origen")
                    Me.m_int_id_actividad_origen = Me.a_int_id_actividad_origen
                End If
                If (o_dataReader.Item("id_actividad_destino").GetType.ToString <> "System.DBNull") Then
                    Me.a_int_id_actividad_destino = o_dataReader.Item("id_actividad_destino")
                    Me.m_int_id_actividad_destino = Me.a_int_id_actividad_destino
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, and the Finally block checks IsClosed so it
            ' is not closed twice. The new exception keeps only the message text, prefixed with
            ' the class name.
            If (o_dataReader IsNot Nothing) Then
                If (Not o_dataReader.IsClosed) Then
                    o_dataReader.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If (o_dataReader IsNot Nothing) Then
                If (Not o_dataReader.IsClosed) Then
                    o_dataReader.Close()
                End If
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim n_registrosAfectados As Integer
        Dim v_mensaje As String = ""
        If (Me.m_db Is Nothing) Then
            Dim o_conexion As New conexion
            Me.m_db = conexion.CrearBaseDatos(o_conexion.f_str_cadenaConexion())
        End If
        Dim sql As DbCommand = Me.m_db.GetSqlStringCommand("upd_pro_actividadPredecesora")
        sql.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(sql, "@p_id", DbType.Int32, Me.a_int_id)
        ' The snapshot is not updated after this call, so calling again resends the same changes.
        If (Me.a_bol_active <> Me.m_bol_active) Then
            Me.m_db.AddInParameter(sql, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If (Me.a_str_actividadPredecesora <> Me.m_str_actividadPredecesora) Then
            Me.m_db.AddInParameter(sql, "@p_actividadPredecesora", DbType.String, Me.a_str_actividadPredecesora)
        End If
        If (Me.a_str_actividadPredecesora_codigo <> Me.m_str_actividadPredecesora_codigo) Then
            Me.m_db.AddInParameter(sql, "@p_actividadPredecesora_codigo", DbType.String, Me.a_str_actividadPredecesora_codigo)
        End If
        If (Me.a_int_id_actividad_origen <> Me.m_int_id_actividad_origen) Then
            Me.m_db.AddInParameter(sql, "@p_id_actividad_origen", DbType.Int32, Me.a_int_id_actividad_origen)
        End If
        If (Me.a_int_id_actividad_destino <> Me.m_int_id_actividad_destino) Then
            Me.m_db.AddInParameter(sql, "@p_id_actividad_destino", DbType.Int32, Me.a_int_id_actividad_destino)
        End If
        Me.m_db.AddInParameter(sql, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs on that transaction's connection; without one
            ' the Database opens and closes its own connection.
            If (p_trn IsNot Nothing) Then
                n_registrosAfectados = Me.m_db.ExecuteNonQuery(sql, p_trn)
            Else
                n_registrosAfectados = Me.m_db.ExecuteNonQuery(sql)
            End If
        Catch ex As Exception
            v_mensaje = ex.Message
        End Try
        Return v_mensaje
    End Function
    ''' <summary>
    ''' Stores uid and eid on the object and sends every a_ field regardless of the snapshot. It
    ''' then reads the new id into a_int_id from the first row the procedure returns. active is not
    ''' passed here. Returns "", a fixed message when no row comes back, or the exception text.
    ''' </summary>
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If (Me.m_db Is Nothing) Then
            Dim o_conexion As New conexion
            Me.m_db = conexion.CrearBaseDatos(o_conexion.f_str_cadenaConexion())
        End If
        Dim o_dataReader As SqlDataReader = Nothing
        Dim sql As DbCommand = Me.m_db.GetSqlStringCommand("ins_pro_actividadPredecesora")
        Dim v_mensaje As String = ""
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid
        sql.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(sql, "@p_uid", DbType.String, Me.m_str_uid)
        Me.m_db.AddInParameter(sql, "@p_eid", DbType.String, Me.m_str_eid)
        Me.m_db.AddInParameter(sql, "@p_actividadPredecesora", DbType.String, Me.a_str_actividadPredecesora)
        Me.m_db.AddInParameter(sql, "@p_actividadPredecesora_codigo", DbType.String, Me.a_str_actividadPredecesora_codigo)
        Me.m_db.AddInParameter(sql, "@p_id_actividad_origen", DbType.Int32, Me.a_int_id_actividad_origen)
        Me.m_db.AddInParameter(sql, "@p_id_actividad_destino", DbType.Int32, Me.a_int_id_actividad_destino)
        Me.m_db.AddInParameter(sql, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        Me.m_db.AddInParameter(sql, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If (p_trn IsNot Nothing) Then
            o_dataReader = Me.m_db.ExecuteReader(sql, p_trn)
            Else
            o_dataReader = Me.m_db.ExecuteReader(sql)
            End If
            ' The procedure must return a row with an id column; otherwise a_int_id keeps its
            ' previous value and the fixed message signals the failure.
            If o_dataReader.Read() Then
                Me.a_int_id = o_dataReader.Item("id")
            Else
                v_mensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_mensaje = ex.Message
        Finally
            If (o_dataReader IsNot Nothing) Then
                If (Not o_dataReader.IsClosed) Then
                    o_dataReader.Close()
                End If
            End If
        End Try
        Return v_mensaje
    End Function

    ''' <summary>
    ''' Sends a_bol_active every time, whereas f_strActualizar omits an active flag equal to its
    ''' loaded value. Error text is prefixed with the class and method names.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim n_registrosAfectados As Integer
        Dim v_mensaje As String = ""
        If (Me.m_db Is Nothing) Then
            Dim o_conexion As New conexion
            Me.m_db = conexion.CrearBaseDatos(o_conexion.f_str_cadenaConexion())
        End If
        Dim sql As DbCommand = Me.m_db.GetSqlStringCommand("act_pro_actividadPredecesora")
        sql.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(sql, "@p_id", DbType.Int32, Me.a_int_id)
        Me.m_db.AddInParameter(sql, "@p_active", DbType.Boolean, Me.a_bol_active)
        Me.m_db.AddInParameter(sql, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If (p_trn IsNot Nothing) Then
                n_registrosAfectados = Me.m_db.ExecuteNonQuery(sql, p_trn)
            Else
                n_registrosAfectados = Me.m_db.ExecuteNonQuery(sql)
            End If
        Catch ex As Exception
            v_mensaje = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return v_mensaje
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar taking the id and flag as text. CInt(p_int_id) runs before the
    ''' Try, so non-numeric text throws instead of returning a message. p_bol_active "0" gives
    ''' False; any other text, including "1" or "", gives True. p_trn must be supplied but may be
    ''' Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim n_registrosAfectados As Integer
        Dim v_mensaje As String = ""
        Dim o_conexion As New conexion
        Dim o_db As Database = conexion.CrearBaseDatos(o_conexion.f_str_cadenaConexion())
        Dim sql As DbCommand = o_db.GetSqlStringCommand("act_pro_actividadPredecesora")
        sql.CommandType = CommandType.StoredProcedure
        o_db.AddInParameter(sql, "@p_id", DbType.Int32, CInt(p_int_id))
        o_db.AddInParameter(sql, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        o_db.AddInParameter(sql, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If (p_trn IsNot Nothing) Then
                n_registrosAfectados = o_db.ExecuteNonQuery(sql, p_trn)
            Else
                n_registrosAfectados = o_db.ExecuteNonQuery(sql)
            End If
        Catch ex As Exception
            v_mensaje = " - f_strActivarXID : " + ex.Message
        End Try
        Return v_mensaje
    End Function

    Public Shared Function f_dttpro_actividadPredecesoras(ByVal p_str_filtro As String, p_str_orden As String, p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ods_tabla As New DataSet
        Dim o_db As Database
        Dim o_conexion As New conexion
        Dim sql As DbCommand
        o_db = conexion.CrearBaseDatos(o_conexion.f_str_cadenaConexion())
        If p_str_eid = "" Then
            sql = o_db.GetSqlStringCommand("sel_pro_actividadPredecesoras")
        Else
            sql = o_db.GetSqlStringCommand("sel_pro_actividadPredecesoras_m")
            o_db.AddInParameter(sql, "@p_eid", DbType.String, p_str_eid)
        End If
        sql.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            o_db.AddInParameter(sql, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            o_db.AddInParameter(sql, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            o_db.AddInParameter(sql, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ods_tabla = o_db.ExecuteDataSet(sql)
            ods_tabla.Tables(0).TableName = "pro_actividadPredecesora"
            Return ods_tabla.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttpro_actividadPredecesoras : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same eid-based choice between lis_pro_actividadPredecesoras and its _m variant,
    ''' with no filter, order or field arguments.
    ''' </summary>
    Public Shared Function f_dttListapro_actividadPredecesoras(ByVal p_str_eid As String) As DataTable
        Dim ods_tabla As New DataSet
        Dim o_db As Database
        Dim o_conexion As New conexion
        Dim sql As DbCommand
        o_db = conexion.CrearBaseDatos(o_conexion.f_str_cadenaConexion())

        If p_str_eid = "" Then
            sql = o_db.GetSqlStringCommand("lis_pro_actividadPredecesoras")
        Else
            sql = o_db.GetSqlStringCommand("lis_pro_actividadPredecesoras_m")
            o_db.AddInParameter(sql, "@p_eid", DbType.String, p_str_eid)
        End If
        sql.CommandType = CommandType.StoredProcedure

        Try
            ods_tabla = o_db.ExecuteDataSet(sql)
            ods_tabla.Tables(0).TableName = "pro_actividadPredecesora"
            Return ods_tabla.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListapro_actividadPredecesoras : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fetches the origin and destination display names for a_int_id, so it needs a loaded or
    ''' inserted record. The _aux fields change only when the result has exactly one table with
    ''' exactly one row; otherwise they keep their previous values.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ods_datosAuxiliares As New DataSet
        If (Me.m_db Is Nothing) Then
            Dim o_conexion As New conexion
            Me.m_db = conexion.CrearBaseDatos(o_conexion.f_str_cadenaConexion())
        End If
        Dim sql As DbCommand = Me.m_db.GetSqlStringCommand("reg_pro_actividadPredecesora_aux")
        sql.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(sql, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            ods_datosAuxiliares = Me.m_db.ExecuteDataSet(sql)
            If ods_datosAuxiliares.Tables.Count = 1 AndAlso ods_datosAuxiliares.Tables(0).Rows.Count = 1 Then

                ' A DBNull in either column fails the conversion to String and surfaces as the
                ' wrapped exception.
                Me.a_str_actividad_origen_aux = ods_datosAuxiliares.Tables(0).Rows(0).Item("actividad_origen")
                Me.a_str_actividad_destino_aux = ods_datosAuxiliares.Tables(0).Rows(0).Item("actividad_destino")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub


End Class
End Namespace
