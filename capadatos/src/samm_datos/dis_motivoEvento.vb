' Maps one record of a motive-event table to an object with paired fields: callers edit the public
' a_ fields, while the private m_ fields keep the values as last loaded, so an update sends only
' the columns that differ. Both constructors build a Database through conexion, and the id
' constructor also loads the row through the reg_dis_motivoEvento stored procedure. Insert, update
' and activation run stored procedures and return an error text, empty on success, instead of
' throwing. The shared listing functions and the load constructor throw wrapped exceptions. The
' write methods accept an optional DbTransaction so callers can group several writes.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
''' <summary>
''' Serializable with m_db excluded, so a deserialized instance has m_db Nothing; of the instance
''' methods only f_strInsertar recreates it before use.
''' </summary>
<Serializable()> _
Public Class dis_motivoEvento
    ''' <summary>
    ''' Caller-editable values; their defaults match the m_ defaults, so a fresh instance shows no
    ''' differences to f_strActualizar.
    ''' </summary>
    Public a_int_id As Int32 = 0
    Public a_bol_active As Boolean = True
    Public a_str_motivoEvento As String = ""
    Public a_str_motivoEvento_codigo As String = ""
    Public a_bol_responsableServicio As Boolean = False
    Public a_bol_VaradaProduccion As Boolean = False
    Public a_bol_esFalla As Boolean = False
    ''' <summary>
    ''' Snapshot of the loaded values compared by f_strActualizar; nothing after the load
    ''' constructor refreshes them, so calling f_strActualizar twice on one object resends the same
    ''' changed columns.
    ''' </summary>
    Private m_int_id As Int32 = 0
    Private m_bol_active As Boolean = True
    Private m_str_motivoEvento As String = ""
    Private m_str_motivoEvento_codigo As String = ""
    Private m_bol_responsableServicio As Boolean = False
    Private m_bol_VaradaProduccion As Boolean = False
    Private m_bol_esFalla As Boolean = False
    ''' <summary>
    ''' uid and eid are set only by the load constructor or f_strInsertar and are exposed read-only
    ''' through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id sent as modifier on every write and also as creator on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Int32 = 0
    <NonSerialized()>
    Private m_db As Database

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
    ''' Constructor for a new record: nothing is read, a_int_id stays 0 until f_strInsertar fills
    ''' it.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one row by id. If the procedure returns no row, every field keeps its default
    ''' (a_int_id stays 0) and no error is raised. Each a_ value is copied to its m_ twin so a
    ''' just-loaded object reports no changes.
    ''' </summary>
    Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim db_reader As SqlDataReader = Nothing
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("reg_dis_motivoEvento")
        dbc.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_id)

        Try
            db_reader = m_db.ExecuteReader(dbc)
            If db_reader.Read Then
                ' The type-name test detects DBNull.Value, so a null column leaves the field at
                ' its default instead of failing the cast.
                If db_reader("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = CType(db_reader("id"), Int32)
                    m_int_id = a_int_id
                End If
                If db_reader("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = CType(db_reader("uid"), String)
                End If
                If db_reader("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = CType(db_reader("eid"), String)
                End If
                If db_reader("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = CType(db_reader("active"), Boolean)
                    m_bol_active = a_bol_active
                End If
                If db_reader("motivoEvento").GetType().ToString <> "System.DBNull" Then
                    a_str_motivoEvento = CType(db_reader("motivoEvento"), String)
                    m_str_motivoEvento = a_str_motivoEvento
                End If
                If db_reader("motivoEvento_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_motivoEvento_codigo = CType(db_reader("motivoEvento_codigo"), String)
                    m_str_motivoEvento_codigo = a_str_motivoEvento_codigo
                End If
                If db_reader("responsableServicio").GetType().ToString <> "System.DBNull" Then
                    a_bol_responsableServicio = CType(db_reader("responsableServicio"), Boolean)
                    m_bol_responsableServicio = a_bol_responsableServicio
                End If
                If db_reader("VaradaProduccion").GetType().ToString <> "System.DBNull" Then
                    a_bol_VaradaProduccion = CType(db_reader("VaradaProduccion"), Boolean)
                    m_bol_VaradaProduccion = a_bol_VaradaProduccion
                End If
                If db_reader("esFalla").GetType().ToString <> "System.DBNull" Then
                    a_bol_esFalla = CType(db_reader("esFalla"), Boolean)
                    m_bol_esFalla = a_bol_esFalla
                End If
            End If
        Catch ex As Exception
            ' Closes the reader before rethrowing; the Finally block runs too, and the IsClosed
            ' check there skips a reader already closed here.
            If db_reader IsNot Nothing Then
                If db_reader.IsClosed = False Then
                    db_reader.Close()
                End If
            End If
            ' Only the message is kept, prefixed with the class name; the original exception is
            ' not attached as inner exception.
            Throw New System.Exception(Me.GetType().Name + "- New   : " + ex.Message())
        Finally
            If db_reader IsNot Nothing Then
                If db_reader.IsClosed = False Then
                    db_reader.Close()
                End If
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim int_Registros As Int32
        Dim str_Resultado As String = ""

        Dim dbc As DbCommand = m_db.GetSqlStringCommand("upd_dis_motivoEvento")
        dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)

        ' Not (x = y) on Booleans is the same test as x <> y used for the strings.
        If Not (a_bol_active = m_bol_active) Then
            m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_motivoEvento <> m_str_motivoEvento Then
            m_db.AddInParameter(dbc, "@p_motivoEvento", DbType.String, a_str_motivoEvento)
        End If
        If a_str_motivoEvento_codigo <> m_str_motivoEvento_codigo Then
            m_db.AddInParameter(dbc, "@p_motivoEvento_codigo", DbType.String, a_str_motivoEvento_codigo)
        End If
        If Not (a_bol_responsableServicio = m_bol_responsableServicio) Then
            m_db.AddInParameter(dbc, "@p_responsableServicio", DbType.Boolean, a_bol_responsableServicio)
        End If
        If Not (a_bol_VaradaProduccion = m_bol_VaradaProduccion) Then
            m_db.AddInParameter(dbc, "@p_VaradaProduccion", DbType.Boolean, a_bol_VaradaProduccion)
        End If
        If Not (a_bol_esFalla = m_bol_esFalla) Then
            m_db.AddInParameter(dbc, "@p_esFalla", DbType.Boolean, a_bol_esFalla)
        End If
        m_db.AddInParameter(dbc, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command joins it and the caller owns commit or rollback;
            ' without one it runs on its own connection.
            If p_trn IsNot Nothing Then
                int_Registros = m_db.ExecuteNonQuery(dbc, p_trn)
            Else
                int_Registros = m_db.ExecuteNonQuery(dbc)
            End If
        Catch ex As Exception
            str_Resultado = ex.Message()
        End Try
        Return str_Resultado
    End Function
    ''' <summary>
    ''' Sends every a_ value regardless of m_, but not a_bol_active. The new key is read from the
    ''' "id" column of the first returned row into a_int_id; a reader with no row gives "No se
    ''' insertó el registro". The m_ snapshot is not updated afterwards.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Recreates the connection when m_db is Nothing, as after deserialization.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim db_reader As SqlDataReader = Nothing

        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_dis_motivoEvento")
        Dim str_resultado As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbc, "@p_motivoEvento", DbType.String, a_str_motivoEvento)
        m_db.AddInParameter(dbc, "@p_motivoEvento_codigo", DbType.String, a_str_motivoEvento_codigo)
        m_db.AddInParameter(dbc, "@p_responsableServicio", DbType.Boolean, a_bol_responsableServicio)
        m_db.AddInParameter(dbc, "@p_VaradaProduccion", DbType.Boolean, a_bol_VaradaProduccion)
        m_db.AddInParameter(dbc, "@p_esFalla", DbType.Boolean, a_bol_esFalla)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                db_reader = m_db.ExecuteReader(dbc, p_trn)
            Else
                db_reader = m_db.ExecuteReader(dbc)
            End If

            If db_reader.Read Then
                a_int_id = CType(db_reader("id"), Int32)
            Else
                str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_resultado = ex.Message()
        Finally
            If db_reader IsNot Nothing Then
                If Not db_reader.IsClosed Then
                    db_reader.Close()
                End If
            End If
        End Try
        Return str_resultado
    End Function
    ''' <summary>
    ''' Sends a_bol_active unconditionally, unlike f_strActualizar, so it changes activation even
    ''' when m_bol_active already holds the same value.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim int_Registros As Int32
        Dim str_Resultado As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("act_dis_motivoEvento")
        dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                int_Registros = m_db.ExecuteNonQuery(dbc, p_trn)
            Else
                int_Registros = m_db.ExecuteNonQuery(dbc)
            End If
        Catch ex As Exception
            str_Resultado = Me.GetType().Name + " - f_strActivar : " + ex.Message()
        End Try
        Return str_Resultado
    End Function
    ''' <summary>
    ''' Shared form taking strings. p_int_id is converted outside the Try, so a non-numeric id
    ''' throws instead of returning a message. Only "0" maps to inactive: "1", "" and "false" all
    ''' become True.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim int_Registros As Int32
        Dim str_Resultado As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbc As DbCommand = db.GetSqlStringCommand("act_dis_motivoEvento")
        dbc.CommandType = CommandType.StoredProcedure
        db.AddInParameter(dbc, "@p_id", DbType.Int32, CType(p_int_id, Int32))
        ' IIf returns Object; both branches are plain constants, so evaluating both has no side
        ' effects.
        db.AddInParameter(dbc, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                int_Registros = db.ExecuteNonQuery(dbc, p_trn)
            Else
                int_Registros = db.ExecuteNonQuery(dbc)
            End If
        Catch ex As Exception
            str_Resultado = " - f_strActivarXID : " + ex.Message()
        End Try
        Return str_Resultado
    End Function
    Public Shared Function f_dttdis_motivoEventos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, p_str_eid As String) As DataTable
        Dim dts_Datos As New DataSet
        Dim dbc As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbc = db.GetSqlStringCommand("sel_dis_motivoEventos")
        Else
            dbc = db.GetSqlStringCommand("sel_dis_motivoEventos_m")
            db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc.CommandType = CommandType.StoredProcedure

        ' Example: filter "x", order "" and fields "" add only @p_filtro.
        If p_str_filtro <> "" Then db.AddInParameter(dbc, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbc, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbc, "@p_campos", DbType.String, p_str_campos)
        Try
            dts_Datos = db.ExecuteDataSet(dbc)
            dts_Datos.Tables(0).TableName = "dis_motivoEvento"
            Return dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New System.Exception("f_dttdis_motivoEventos : " + ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Same eid switch as f_dttdis_motivoEventos but with no filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListadis_motivoEventos(ByVal p_str_eid As String) As DataTable
        Dim dts_Datos As New DataSet
        Dim dbc As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbc = db.GetSqlStringCommand("lis_dis_motivoEventos")
        Else
            dbc = db.GetSqlStringCommand("lis_dis_motivoEventos_m")
            db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        Try
            dts_Datos = db.ExecuteDataSet(dbc)
            dts_Datos.Tables(0).TableName = "dis_motivoEvento"
            Return dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New System.Exception(" - f_dttListadis_motivoEventos : " + ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Runs reg_dis_motivoEvento_aux for the current a_int_id; any failure is rethrown with the
    ''' class name prefix.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim dts_Datos As New DataSet

        Dim dbc As DbCommand = m_db.GetSqlStringCommand("reg_dis_motivoEvento_aux")
        dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)

        Try
            dts_Datos = m_db.ExecuteDataSet(dbc)
            If dts_Datos.Tables.Count = 1 Then
                If dts_Datos.Tables(0).Rows.Count = 1 Then

                End If
            End If
        Catch ex As Exception
            Throw New System.Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message())
        End Try
    End Sub
    ''' <summary>
    ''' Lists the events linked to this motive through a_int_id, using the same eid switch as the
    ''' shared list functions. Needs m_db, so it works only on a constructed, not deserialized,
    ''' instance.
    ''' </summary>
    Public Function f_dtt_eventos(ByVal p_str_eid As String) As DataTable
        Dim dts_Datos As New DataSet
        Dim dbc As DbCommand
        If p_str_eid = "" Then
            dbc = m_db.GetSqlStringCommand("sel_dis_eventosXmotivoEvento")
        Else
            dbc = m_db.GetSqlStringCommand("sel_dis_eventosXmotivoEvento_m")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id_motivoEvento", DbType.Int32, a_int_id)
        Try
            dts_Datos = m_db.ExecuteDataSet(dbc)
            dts_Datos.Tables(0).TableName = "dis_motivoEvento"
            Return dts_Datos.Tables(0)
        Catch ex As Exception
            ' The prefix says f_dttevento, which is what appears in the thrown message.
            Throw New System.Exception(Me.GetType().Name + " - f_dttevento : " + ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Works only from its parameters, not the object's fields. Calls ins_dis_motivoEvento_aux and
    ''' returns v_count from the first row of the last result table, implicitly converted to String;
    ''' on failure the exception text comes back in the same string, so callers cannot tell a count
    ''' from an error by type.
    ''' </summary>
    Public Function f_strActualizar_dis_motivoEvento_aux(ByVal p_str_uid As String, _
                                       ByVal p_str_motivoEvento As String, ByVal p_str_motivoEvento_codigo As String) As String
        Dim dts_Datos As New DataSet
        Dim str_respuesa As String = ""

        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_dis_motivoEvento_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)

        m_db.AddInParameter(dbc, "@p_motivoEvento", DbType.String, p_str_motivoEvento)
        m_db.AddInParameter(dbc, "@p_motivoEvento_codigo", DbType.String, p_str_motivoEvento_codigo)

        Try
            dts_Datos = m_db.ExecuteDataSet(dbc)
            ' An empty last table makes Rows(0) throw, which the Catch turns into the returned
            ' message; Dispose runs only on success.
            str_respuesa = dts_Datos.Tables(dts_Datos.Tables.Count - 1).Rows(0)("v_count")
            dts_Datos.Dispose()
        Catch ex As Exception
            str_respuesa = ex.Message
        End Try
        Return str_respuesa
    End Function

    ''' <summary>
    ''' Same procedure, parameters and return handling as f_strActualizar_dis_motivoEvento_aux, so
    ''' both give the same result for the same input.
    ''' </summary>
    Public Function f_strInsertar_dis_motivoEvento_aux(ByVal p_str_uid As String, _
                                       ByVal p_str_motivoEvento As String, ByVal p_str_motivoEvento_codigo As String) As String
        Dim dts_Datos As New DataSet
        Dim str_respuesa As String = ""
        Dim dbc As DbCommand = m_db.GetSqlStringCommand("ins_dis_motivoEvento_aux")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_motivoEvento", DbType.String, p_str_motivoEvento)
        m_db.AddInParameter(dbc, "@p_motivoEvento_codigo", DbType.String, p_str_motivoEvento_codigo)
        Try
            dts_Datos = m_db.ExecuteDataSet(dbc)
            ' The last table is chosen through Tables.Count - 1 because the procedure may return
            ' several result sets before the one holding v_count.
            str_respuesa = dts_Datos.Tables(dts_Datos.Tables.Count - 1).Rows(0)("v_count")
            dts_Datos.Dispose()
        Catch ex As Exception
            str_respuesa = ex.Message
        End Try
        Return str_respuesa
    End Function
End Class
End Namespace
