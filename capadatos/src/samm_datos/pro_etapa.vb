' Maps one stage record to a serializable object and moves it to and from the database through
' stored procedures, using the Enterprise Library Database wrapper. The public a_ fields hold the
' values callers edit, and the private m_ fields hold the last values known to be stored. The
' update compares the two sets and sends only the columns that differ. The loading constructor
' fills both sets from one reader row; the insert sends every a_ field and reads back the new id;
' activation and the shared list methods each call their own procedure. Insert, update and
' activation return errors as strings, while the loading constructor and the table-returning
' methods rethrow them wrapped with the method name.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports capadatos.nucleo
Namespace capadatos.samm_datos
''' <summary>
''' Serialization carries every field except m_db, so the m_ baseline and the user id travel with
''' the object and the change detection still works after a round trip.
''' </summary>
<Serializable()>
Public Class pro_etapa
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_etapa As String = ""
    Public a_str_etapa_codigo As String = ""
    ''' <summary>
    ''' Defaults to "0", the same as m_str_descripcion, so the two agree on a fresh object and
    ''' update leaves descripcion out unless a caller changes it.
    ''' </summary>
    Public a_str_descripcion As String = "0"
    Public a_int_orden As Integer = 0
    Public a_int_completado As Integer = 0
    Public a_dbl_porcentajePresupuesto As Double = 0
    Public a_dbl_valorPresupuesto As Double = 0
    ''' <summary>
    ''' Dates default to 1/1/1900. A NULL column in the loaded row leaves this default in place, and
    ''' f_strInsertar sends it unchanged when no date was set.
    ''' </summary>
    Public a_dat_fechaInicioPlaneada_ff As Date = #1/1/1900#
    Public a_dat_fechaInicioProyectada_ff As Date = #1/1/1900#
    Public a_dat_fechaInicioReal_ff As Date = #1/1/1900#
    Public a_dat_fechaFinPlaneada_ff As Date = #1/1/1900#
    Public a_dat_fechaFinProyectada_ff As Date = #1/1/1900#
    Public a_dat_fechaFinReal_ff As Date = #1/1/1900#

    ''' <summary>
    ''' m_ values are set by the loading constructor and refreshed by a successful f_strActualizar.
    ''' f_strInsertar does not refresh them, so after an insert, a_str_etapa = "Obra" against
    ''' m_str_etapa = "" makes the next update resend etapa.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_etapa As String = ""
    Private m_str_etapa_codigo As String = ""
    Private m_str_descripcion As String = "0"
    Private m_int_orden As Integer = 0
    Private m_int_completado As Integer = 0
    Private m_dbl_porcentajePresupuesto As Double = 0
    Private m_dbl_valorPresupuesto As Double = 0
    Private m_dat_fechaInicioPlaneada_ff As Date = #1/1/1900#
    Private m_dat_fechaInicioProyectada_ff As Date = #1/1/1900#
    Private m_dat_fechaInicioReal_ff As Date = #1/1/1900#
    Private m_dat_fechaFinPlaneada_ff As Date = #1/1/1900#
    Private m_dat_fechaFinProyectada_ff As Date = #1/1/1900#
    Private m_dat_fechaFinReal_ff As Date = #1/1/1900#
    ''' <summary>
    ''' uid and eid come only from the loaded row or from the f_strInsertar arguments. They are
    ''' exposed through the getters below and never sent by f_strActualizar.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so a deserialized object has m_db = Nothing. f_strInsertar, f_strActualizar
    ''' and f_strActivar rebuild it; the other instance methods use it as it is.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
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
    ''' Blank object for a new record. Nothing is read, so every field keeps its default until the
    ''' caller fills the a_ fields and calls f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim dtr_pro_etapa As SqlDataReader = Nothing

        Dim cmdTransaccionSQL As DbCommand = m_db.GetSqlStringCommand("reg_pro_etapa")
        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmdTransaccionSQL, "@p_id", DbType.Int32, p_id)
        Try
            dtr_pro_etapa = m_db.ExecuteReader(cmdTransaccionSQL)
            If dtr_pro_etapa.Read Then

                ' The null test compares the runtime type name with "System.DBNull". A NULL column
                ' skips the copy, so, for example, a NULL fechaFinReal_ff reads back as 1/1/1900.
                ' uid and eid below have no a_ counterpart and go only into m_.
                If dtr_pro_etapa("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = dtr_pro_etapa("id")
                    m_int_id = a_int_id
                End If
                If dtr_pro_etapa("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = dtr_pro_etapa("uid")
                End If
                If dtr_pro_etapa("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = dtr_pro_etapa("eid")
                End If
                If dtr_pro_etapa("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = dtr_pro_etapa("active")
                    m_bol_active = a_bol_active
                End If

                If dtr_pro_etapa("etapa").GetType.ToString <> "System.DBNull" Then
                    a_str_etapa = dtr_pro_etapa("etapa")
                    m_str_etapa = a_str_etapa
                End If
                If dtr_pro_etapa("etapa_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_etapa_codigo = dtr_pro_etapa("etapa_codigo")
                    m_str_etapa_codigo = a_str_etapa_codigo
                End If
                If dtr_pro_etapa("descripcion").GetType.ToString <> "System.DBNull" Then
                    a_str_descripcion = dtr_pro_etapa("descripcion")
                    m_str_descripcion = a_str_descripcion
                End If
                If dtr_pro_etapa("orden").GetType.ToString <> "System.DBNull" Then
                    a_int_orden = dtr_pro_etapa("orden")
                    m_int_orden = a_int_orden
                End If
                If dtr_pro_etapa("completado").GetType.ToString <> "System.DBNull" Then
                    a_int_completado = dtr_pro_etapa("completado")
                    m_int_completado = a_int_completado
                End If
                If dtr_pro_etapa("porcentajePresupuesto").GetType.ToString <> "System.DBNull" Then
                    a_dbl_porcentajePresupuesto = dtr_pro_etapa("porcentajePresupuesto")
                    m_dbl_porcentajePresupuesto = a_dbl_porcentajePresupuesto
                End If
                If dtr_pro_etapa("valorPresupuesto").GetType.ToString <> "System.DBNull" Then
                    a_dbl_valorPresupuesto = dtr_pro_etapa("valorPresupuesto")
                    m_dbl_valorPresupuesto = a_dbl_valorPresupuesto
                End If
                If dtr_pro_etapa("fechaInicioPlaneada_ff").GetType.ToString <> "System.DBNull" Then
                    a_dat_fechaInicioPlaneada_ff = dtr_pro_etapa("fechaInicioPlaneada_ff")
                    m_dat_fechaInicioPlaneada_ff = a_dat_fechaInicioPlaneada_ff
                End If
                If dtr_pro_etapa("fechaInicioProyectada_ff").GetType.ToString <> "System.DBNull" Then
                    a_dat_fechaInicioProyectada_ff = dtr_pro_etapa("fechaInicioProyectada_ff")
                    m_dat_fechaInicioProyectada_ff = a_dat_fechaInicioProyectada_ff
                End If
                If dtr_pro_etapa("fechaInicioReal_ff").GetType.ToString <> "System.DBNull" Then
                    a_dat_fechaInicioReal_ff = dtr_pro_etapa("fechaInicioReal_ff")
                    m_dat_fechaInicioReal_ff = a_dat_fechaInicioReal_ff
                End If
                If dtr_pro_etapa("fechaFinPlaneada_ff").GetType.ToString <> "System.DBNull" Then
                    a_dat_fechaFinPlaneada_ff = dtr_pro_etapa("fechaFinPlaneada_ff")
                    m_dat_fechaFinPlaneada_ff = a_dat_fechaFinPlaneada_ff
                End If
                If dtr_pro_etapa("fechaFinProyectada_ff").GetType.ToString <> "System.DBNull" Then
                    a_dat_fechaFinProyectada_ff = dtr_pro_etapa("fechaFinProyectada_ff")
                    m_dat_fechaFinProyectada_ff = a_dat_fechaFinProyectada_ff
                End If
                If dtr_pro_etapa("fechaFinReal_ff").GetType.ToString <> "System.DBNull" Then
                    a_dat_fechaFinReal_ff = dtr_pro_etapa("fechaFinReal_ff")
                    m_dat_fechaFinReal_ff = a_dat_fechaFinReal_ff
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here and again in Finally. The IsClosed check lets the second
            ' block pass over a reader that is already closed.
            If (dtr_pro_etapa Is Nothing) = False Then
                If dtr_pro_etapa.IsClosed = False Then
                    dtr_pro_etapa.Close()
                End If
            End If
            ' Construction fails with the class name and "New" prefixed to the message, so the
            ' caller gets no partly loaded object.
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If (dtr_pro_etapa Is Nothing) = False Then
                If dtr_pro_etapa.IsClosed = False Then
                    dtr_pro_etapa.Close()
                End If
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim v_int_filas As Integer
        Dim v_str_error As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim cmdTransaccionSQL As DbCommand = m_db.GetSqlStringCommand("upd_pro_etapa")
        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdTransaccionSQL, "@p_id", DbType.Int32, a_int_id)
        ' Booleans, integers and doubles are compared exactly, so any change in a double, however
        ' small, adds the parameter.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_etapa <> m_str_etapa Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_etapa", DbType.String, a_str_etapa)
        End If
        If a_str_etapa_codigo <> m_str_etapa_codigo Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_etapa_codigo", DbType.String, a_str_etapa_codigo)
        End If
        If a_str_descripcion <> m_str_descripcion Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_descripcion", DbType.String, a_str_descripcion)
        End If
        If a_int_orden <> m_int_orden Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_orden", DbType.Int32, a_int_orden)
        End If
        If a_int_completado <> m_int_completado Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_completado", DbType.Int32, a_int_completado)
        End If
        If a_dbl_porcentajePresupuesto <> m_dbl_porcentajePresupuesto Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_porcentajePresupuesto", DbType.Double, a_dbl_porcentajePresupuesto)
        End If
        If a_dbl_valorPresupuesto <> m_dbl_valorPresupuesto Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_valorPresupuesto", DbType.Double, a_dbl_valorPresupuesto)
        End If
        ' Date.Compare looks at the full date and time, so a change in time of day alone also
        ' counts as a change and is sent.
        If Date.Compare(a_dat_fechaInicioPlaneada_ff, m_dat_fechaInicioPlaneada_ff) <> 0 Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaInicioPlaneada_ff", DbType.DateTime, a_dat_fechaInicioPlaneada_ff)
        End If
        If Date.Compare(a_dat_fechaInicioProyectada_ff, m_dat_fechaInicioProyectada_ff) <> 0 Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaInicioProyectada_ff", DbType.DateTime, a_dat_fechaInicioProyectada_ff)
        End If
        If Date.Compare(a_dat_fechaInicioReal_ff, m_dat_fechaInicioReal_ff) <> 0 Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaInicioReal_ff", DbType.DateTime, a_dat_fechaInicioReal_ff)
        End If
        If Date.Compare(a_dat_fechaFinPlaneada_ff, m_dat_fechaFinPlaneada_ff) <> 0 Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaFinPlaneada_ff", DbType.DateTime, a_dat_fechaFinPlaneada_ff)
        End If
        If Date.Compare(a_dat_fechaFinProyectada_ff, m_dat_fechaFinProyectada_ff) <> 0 Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaFinProyectada_ff", DbType.DateTime, a_dat_fechaFinProyectada_ff)
        End If
        If Date.Compare(a_dat_fechaFinReal_ff, m_dat_fechaFinReal_ff) <> 0 Then
            m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaFinReal_ff", DbType.DateTime, a_dat_fechaFinReal_ff)
        End If

        m_db.AddInParameter(cmdTransaccionSQL, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction, the command runs on the caller's connection inside that
            ' transaction, and the caller keeps the commit or rollback.
            If p_trn Is Nothing = False Then
                v_int_filas = m_db.ExecuteNonQuery(cmdTransaccionSQL, p_trn)
            Else
                v_int_filas = m_db.ExecuteNonQuery(cmdTransaccionSQL)
            End If
            ' The baseline moves only after ExecuteNonQuery returns without throwing. A failed
            ' update therefore keeps the differences, and a retry sends the same parameters. The
            ' affected row count is not checked, so an update that touches no row still refreshes
            ' the baseline.
            m_bol_active = a_bol_active
            m_str_etapa = a_str_etapa
            m_str_etapa_codigo = a_str_etapa_codigo
            m_str_descripcion = a_str_descripcion
            m_int_orden = a_int_orden
            m_int_completado = a_int_completado
            m_dbl_porcentajePresupuesto = a_dbl_porcentajePresupuesto
            m_dbl_valorPresupuesto = a_dbl_valorPresupuesto
            m_dat_fechaInicioPlaneada_ff = a_dat_fechaInicioPlaneada_ff
            m_dat_fechaInicioProyectada_ff = a_dat_fechaInicioProyectada_ff
            m_dat_fechaInicioReal_ff = a_dat_fechaInicioReal_ff
            m_dat_fechaFinPlaneada_ff = a_dat_fechaFinPlaneada_ff
            m_dat_fechaFinProyectada_ff = a_dat_fechaFinProyectada_ff
            m_dat_fechaFinReal_ff = a_dat_fechaFinReal_ff
        Catch ex As Exception
            ' The error is returned, not thrown, so callers must test for a non-empty string.
            v_str_error = ex.Message
        Finally
        End Try
        Return v_str_error
    End Function

    ''' <summary>
    ''' Sends every field whatever the m_ baseline. uid and eid are stored in m_ before the call
    ''' runs, so they keep the new values even when the insert fails. Returns an empty string when a
    ''' row with "id" comes back, "No se insertó el registro" when the procedure returns no row, or
    ''' the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim dtr_pro_etapa As SqlDataReader = Nothing

        Dim cmdTransaccionSQL As DbCommand = m_db.GetSqlStringCommand("ins_pro_etapa")
        Dim v_str_resultado As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmdTransaccionSQL, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_etapa", DbType.String, a_str_etapa)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_etapa_codigo", DbType.String, a_str_etapa_codigo)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_descripcion", DbType.String, a_str_descripcion)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_orden", DbType.Int32, a_int_orden)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_completado", DbType.Int32, a_int_completado)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_porcentajePresupuesto", DbType.Double, a_dbl_porcentajePresupuesto)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_valorPresupuesto", DbType.Double, a_dbl_valorPresupuesto)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaInicioPlaneada_ff", DbType.DateTime, a_dat_fechaInicioPlaneada_ff)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaInicioProyectada_ff", DbType.DateTime, a_dat_fechaInicioProyectada_ff)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaInicioReal_ff", DbType.DateTime, a_dat_fechaInicioReal_ff)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaFinPlaneada_ff", DbType.DateTime, a_dat_fechaFinPlaneada_ff)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaFinProyectada_ff", DbType.DateTime, a_dat_fechaFinProyectada_ff)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_fechaFinReal_ff", DbType.DateTime, a_dat_fechaFinReal_ff)
        ' The same user id fills both the creator and the modifier parameters.
        m_db.AddInParameter(cmdTransaccionSQL, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn Is Nothing = False Then
                dtr_pro_etapa = m_db.ExecuteReader(cmdTransaccionSQL, p_trn)
            Else
                dtr_pro_etapa = m_db.ExecuteReader(cmdTransaccionSQL)
            End If
            If dtr_pro_etapa.Read Then
                ' Only a_int_id is taken from the result. Later update, activation and activity
                ' calls address the new row through it.
                a_int_id = dtr_pro_etapa("id")
            Else
                v_str_resultado = "No se insertó el registro"
            End If

        Catch ex As Exception
            v_str_resultado = ex.Message
        Finally
            If (dtr_pro_etapa Is Nothing) = False Then
                If dtr_pro_etapa.IsClosed = False Then
                    dtr_pro_etapa.Close()
                End If
            End If
        End Try
        Return v_str_resultado
    End Function

    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim v_int_filas As Integer
        Dim v_str_error As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim cmdTransaccionSQL As DbCommand = m_db.GetSqlStringCommand("act_pro_etapa")
        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdTransaccionSQL, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn Is Nothing = False Then
                v_int_filas = m_db.ExecuteNonQuery(cmdTransaccionSQL, p_trn)
            Else
                v_int_filas = m_db.ExecuteNonQuery(cmdTransaccionSQL)
            End If
        Catch ex As Exception
            ' The message is prefixed with the class and method name so the caller can tell where
            ' the failure came from.
            v_str_error = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        Return v_str_error
    End Function
    ''' <summary>
    ''' Shared form that takes the id and the flag as text and opens its own Database each call.
    ''' CInt(p_int_id) runs before the Try, so non-numeric text throws to the caller instead of
    ''' returning as a string.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
        Dim v_int_filas As Integer
        Dim v_str_error As String = ""
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim cmdTransaccionSQL As DbCommand = db.GetSqlStringCommand("act_pro_etapa")
        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmdTransaccionSQL, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" maps to False. Any other text, such as "1" or "false", maps to
        ' True.
        db.AddInParameter(cmdTransaccionSQL, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmdTransaccionSQL, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn Is Nothing = False Then
                v_int_filas = db.ExecuteNonQuery(cmdTransaccionSQL, p_trn)
            Else
                v_int_filas = db.ExecuteNonQuery(cmdTransaccionSQL)
            End If
        Catch ex As Exception
            v_str_error = " - f_strActivarXID : " & ex.Message
        End Try
        Return v_str_error
    End Function
    Public Shared Function f_dttpro_etapas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim cmdTransaccionSQL As DbCommand

        If p_str_eid = "" Then
            cmdTransaccionSQL = db.GetSqlStringCommand("sel_pro_etapas")
        Else
            cmdTransaccionSQL = db.GetSqlStringCommand("sel_pro_etapas_m")
            db.AddInParameter(cmdTransaccionSQL, "@p_eid", DbType.String, p_str_eid)

        End If
        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            db.AddInParameter(cmdTransaccionSQL, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(cmdTransaccionSQL, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(cmdTransaccionSQL, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ' No transaction is passed, so this read runs outside any transaction a caller holds.
            ' If the procedure returns no table, Tables(0) throws, and that error is wrapped and
            ' rethrown like any other.
            ds = db.ExecuteDataSet(cmdTransaccionSQL)
            ds.Tables(0).TableName = "pro_etapa"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttpro_etapas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same eid switch as f_dttpro_etapas, using the lis_ procedures with no filter, order or field
    ''' arguments. Returns the first table renamed "pro_etapa" and rethrows failures with the method
    ''' name.
    ''' </summary>
    Public Shared Function f_dttListapro_etapas(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim cmdTransaccionSQL As DbCommand
        If p_str_eid = "" Then
            cmdTransaccionSQL = db.GetSqlStringCommand("lis_pro_etapas")
        Else
            cmdTransaccionSQL = db.GetSqlStringCommand("lis_pro_etapas_m")
            db.AddInParameter(cmdTransaccionSQL, "@p_eid", DbType.String, p_str_eid)

        End If
        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure
        Try
            ds = db.ExecuteDataSet(cmdTransaccionSQL)
            ds.Tables(0).TableName = "pro_etapa"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListapro_etapas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs reg_pro_etapa_aux for a_int_id and looks for a single table holding a single row.
    ''' Failures are rethrown with the class and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds_auxiliares As New DataSet
        Dim cmdTransaccionSQL As DbCommand = m_db.GetSqlStringCommand("reg_pro_etapa_aux")
        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdTransaccionSQL, "@p_id", DbType.Int32, a_int_id)

        Try
            ds_auxiliares = m_db.ExecuteDataSet(cmdTransaccionSQL)
            If ds_auxiliares.Tables.Count = 1 Then
                If ds_auxiliares.Tables(0).Rows.Count = 1 Then

                End If
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        Finally
        End Try
    End Sub
    Public Overloads Function f_dtt_actividad_etapas(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmdTransaccionSQL As DbCommand
        If p_str_eid = "" Then
            cmdTransaccionSQL = m_db.GetSqlStringCommand("sel_pro_actividad_etapasXetapa")
        Else
            cmdTransaccionSQL = m_db.GetSqlStringCommand("sel_pro_actividad_etapasXetapa_m")
            m_db.AddInParameter(cmdTransaccionSQL, "@p_eid", DbType.String, p_str_eid)
        End If

        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdTransaccionSQL, "@p_id_etapa", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(cmdTransaccionSQL)
            ds.Tables(0).TableName = "pro_etapa"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttactividad_etapa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs ins_pro_etapa_aux with the given uid, etapa and code; no field of the object is read or
    ''' changed. Returns the "v_count" column from the first row of the last result table as a
    ''' string; for example, a count of 2 comes back as "2". With no table or no row, the indexing
    ''' throws and the message is returned instead.
    ''' </summary>
    Public Function f_strActualizar_pro_etapa_aux(ByVal p_str_uid As String, ByVal p_str_etapa As String, ByVal p_str_etapa_codigo As String) As String
        Dim ds As New DataSet
        Dim str_error As String = ""


        Dim cmdTransaccionSQL As DbCommand = m_db.GetSqlStringCommand("ins_pro_etapa_aux")
        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdTransaccionSQL, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_etapa", DbType.String, p_str_etapa)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_etapa_codigo", DbType.String, p_str_etapa_codigo)
        Try
            ds = m_db.ExecuteDataSet(cmdTransaccionSQL)
            ' The DataSet is disposed only on the success path; on an exception it is left for the
            ' garbage collector.
            str_error = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            str_error = ex.Message
        End Try
        Return str_error
    End Function
    ''' <summary>
    ''' Same procedure and parameters as f_strActualizar_pro_etapa_aux, so for the same arguments
    ''' both return the same v_count text or error message.
    ''' </summary>
    Public Function f_strInsertar_pro_etapa_aux(ByVal p_str_uid As String, ByVal p_str_etapa As String, ByVal p_str_etapa_codigo As String) As String
        Dim ds As New DataSet
        Dim str_error As String = ""


        Dim cmdTransaccionSQL As DbCommand = m_db.GetSqlStringCommand("ins_pro_etapa_aux")
        cmdTransaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmdTransaccionSQL, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_etapa", DbType.String, p_str_etapa)
        m_db.AddInParameter(cmdTransaccionSQL, "@p_etapa_codigo", DbType.String, p_str_etapa_codigo)
        Try
            ds = m_db.ExecuteDataSet(cmdTransaccionSQL)
            ' Tables.Count - 1 takes the last result set, so any tables the procedure returns
            ' before the count are skipped.
            str_error = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            str_error = ex.Message
        End Try
        Return str_error
    End Function
End Class
End Namespace
