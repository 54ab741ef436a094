' Maps one alq_tipoTarifa row to an object and runs the stored procedures that read, insert,
' update and switch the active flag of such rows, plus shared queries that return lists as
' DataTables. The constructor with an id loads a row into both the public working fields and the
' private snapshot. f_strInsertar and f_strActualizar send the working values and then copy them
' into the snapshot, so later updates send only newer changes. Instance write methods return an
' empty string on success and the error text otherwise, while the constructors and the table
' queries throw. The user id given at construction is sent as the modifying user on every instance
' write.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql


Namespace capadatos.samm_datos

''' <summary>
''' Serializable, so instances can be copied by serialization; only m_db is excluded, and the user
''' id, uid and eid travel with the object.
''' </summary>
<Serializable()> _
Public Class alq_tipoTarifa

    ''' <summary>
    ''' Public working values that callers edit. The matching private m_ fields keep the values as
    ''' last loaded or saved, and updates compare the two.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_tipoTarifa As String = ""
    Public a_str_tipoTarifa_codigo As String = ""
    ''' <summary>
    ''' The value is kept and sent as text, not a number, so f_strActualizar compares strings: "0.0"
    ''' and "0" count as different and would be sent.
    ''' </summary>
    Public a_str_valor As String = "0.0"

    
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_tipoTarifa As String = ""
    Private m_str_tipoTarifa_codigo As String = ""
    Private m_str_valor As String = "0.0"


    ''' <summary>
    ''' uid and eid have no public working copy; they are set only by loading a row or by
    ''' f_strInsertar, and are read through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Function f_str_getEid() As String
        Return m_str_eid
    End Function
    
    ''' <summary>
    ''' Set once by either constructor; sent as the modifying user and, on insert, also as the
    ''' creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' The connection is not serialized, so after deserialization m_db is Nothing. f_strInsertar,
    ''' f_strActualizar, f_strActivar and f_dtt_tarifas rebuild it when needed.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
  
    ''' <summary>
    ''' Creates an empty object for insertion; a_int_id stays 0 until f_strInsertar reads the new
    ''' id.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads row p_id through reg_alq_tipoTarifa. If no row comes back, no exception is raised and
    ''' every field keeps its default, so a_int_id stays 0, which callers can test.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim w_dtrDatos As SqlClient.SqlDataReader = Nothing
        Dim w_cmd As DbCommand = m_db.GetSqlStringCommand("reg_alq_tipoTarifa")
        w_cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        
        m_db.AddInParameter(w_cmd, "@p_id", DbType.Int32, p_id)
        Try
            w_dtrDatos = m_db.ExecuteReader(w_cmd)

            If w_dtrDatos.Read Then


                ' Null columns are detected by the runtime type name and skipped, leaving the
                ' default in place; a null valor, for example, leaves both a_str_valor and
                ' m_str_valor at "0.0".
                If w_dtrDatos("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = w_dtrDatos("id")
                    m_int_id = a_int_id
                End If

                If w_dtrDatos("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = w_dtrDatos("uid")
                End If
                If w_dtrDatos("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = w_dtrDatos("eid")
                End If

                If w_dtrDatos("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = w_dtrDatos("active")
                    m_bol_active = a_bol_active
                End If
                
                If w_dtrDatos("tipoTarifa").GetType().ToString <> "System.DBNull" Then
                    a_str_tipoTarifa = w_dtrDatos("tipoTarifa")
                    m_str_tipoTarifa = a_str_tipoTarifa
                End If
                If w_dtrDatos("tipoTarifa_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_tipoTarifa_codigo = w_dtrDatos("tipoTarifa_codigo")
                    m_str_tipoTarifa_codigo = a_str_tipoTarifa_codigo
                End If
                If w_dtrDatos("valor").GetType().ToString <> "System.DBNull" Then
                    a_str_valor = w_dtrDatos("valor")
                    m_str_valor = a_str_valor
                End If
            End If
        Catch ex As Exception
            If Not w_dtrDatos Is Nothing Then
                If Not w_dtrDatos.IsClosed Then w_dtrDatos.Close()
            End If
            ' Any failure is rethrown as a new exception carrying the type name and the original
            ' message only.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not w_dtrDatos Is Nothing Then
                If Not w_dtrDatos.IsClosed Then w_dtrDatos.Close()
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim w_int_return As Integer
        Dim w_str_msg As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim w_cmd As DbCommand = m_db.GetSqlStringCommand("upd_alq_tipoTarifa")
        w_cmd.CommandType = CommandType.StoredProcedure
        ' a_int_id selects the row to change; on an object that was never loaded or inserted it is
        ' 0.
        m_db.AddInParameter(w_cmd, "@p_id", DbType.Int32, a_int_id)
        ' Only fields whose working value differs from the snapshot taken at load or last save are sent, so the
        ' procedure can leave the others untouched. With the constructor that takes only the user,
        ' the snapshot holds the defaults, so only fields changed from those defaults are sent.
        If Not a_bol_active = m_bol_active Then m_db.AddInParameter(w_cmd, "@p_active", DbType.Boolean, a_bol_active)
        If Not a_str_tipoTarifa = m_str_tipoTarifa Then m_db.AddInParameter(w_cmd, "@p_tipoTarifa", DbType.String, a_str_tipoTarifa)
        If Not a_str_tipoTarifa_codigo = m_str_tipoTarifa_codigo Then m_db.AddInParameter(w_cmd, "@p_tipoTarifa_codigo", DbType.String, a_str_tipoTarifa_codigo)
        If Not a_str_valor = m_str_valor Then m_db.AddInParameter(w_cmd, "@p_valor", DbType.String, a_str_valor)
        ' The user id is always sent, so even a call with no changed fields still runs the
        ' procedure.
        m_db.AddInParameter(w_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                w_int_return = m_db.ExecuteNonQuery(w_cmd, p_trn)
            Else
                w_int_return = m_db.ExecuteNonQuery(w_cmd)
            End If
            ' The snapshot is refreshed only after the procedure returns without an exception; on
            ' failure it keeps the old values, so a retry sends the same changed fields again.
            m_bol_active = a_bol_active
            m_str_tipoTarifa = a_str_tipoTarifa
            m_str_tipoTarifa_codigo = a_str_tipoTarifa_codigo
            m_str_valor = a_str_valor
        Catch ex As Exception
            ' Errors are returned rather than thrown, and an empty string means success. The
            ' affected-row count in w_int_return is not examined, so an id that matches no row
            ' still returns an empty string.
            w_str_msg = ex.Message
        End Try
        Return w_str_msg
    End Function
    ''' <summary>
    ''' Inserts the working values with the given uid and eid and reads the new id from the first
    ''' row the procedure returns. The active flag is not sent, so the new row's active value is
    ''' left to the procedure.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String

        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

        Dim w_dtrDatos As SqlClient.SqlDataReader = Nothing

        Dim w_cmd As DbCommand = m_db.GetSqlStringCommand("ins_alq_tipoTarifa")
        Dim w_msg As String = ""

        ' uid and eid are stored before the call, so they remain on the object even if the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        w_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(w_cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(w_cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(w_cmd, "@p_tipoTarifa", DbType.String, a_str_tipoTarifa)
        m_db.AddInParameter(w_cmd, "@p_tipoTarifa_codigo", DbType.String, a_str_tipoTarifa_codigo)
        m_db.AddInParameter(w_cmd, "@p_valor", DbType.String, a_str_valor)

        m_db.AddInParameter(w_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(w_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If Not p_trn Is Nothing Then
                w_dtrDatos = m_db.ExecuteReader(w_cmd, p_trn)
            Else
                w_dtrDatos = m_db.ExecuteReader(w_cmd)
            End If

            ' Success is judged by a returned row. Copying into the snapshot afterwards means a
            ' following f_strActualizar sends only later edits; m_bol_active is not copied here.
            If w_dtrDatos.Read Then
                a_int_id = w_dtrDatos("id")
                m_int_id = a_int_id
                m_str_tipoTarifa = a_str_tipoTarifa
                m_str_tipoTarifa_codigo = a_str_tipoTarifa_codigo
                m_str_valor = a_str_valor
            Else
                ' A call that returns no row is reported with this fixed message instead of an
                ' exception.
                w_msg = "No se insertó el registro"
            End If
        Catch ex As Exception
            w_msg = ex.Message
        Finally
            If Not w_dtrDatos Is Nothing Then
                If Not w_dtrDatos.IsClosed Then w_dtrDatos.Close()
            End If
        End Try
        Return w_msg
    End Function
    Public Function f_strActivar(Optional p_trn As System.Data.Common.DbTransaction = Nothing) As String

        Dim w_int_return As Integer
        Dim w_str_msg As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim w_cmd As DbCommand = m_db.GetSqlStringCommand("act_alq_tipoTarifa")
        w_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(w_cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(w_cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(w_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                w_int_return = m_db.ExecuteNonQuery(w_cmd, p_trn)
            Else
                w_int_return = m_db.ExecuteNonQuery(w_cmd)
            End If

        Catch ex As Exception
            w_str_msg = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return w_str_msg
    End Function

    ''' <summary>
    ''' Shared variant that needs no loaded object. The id arrives as text and is converted with
    ''' CInt before the Try, so non-numeric text such as "abc" throws instead of returning a
    ''' message. Pass Nothing as p_trn to run without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, p_int_idUsuario As Integer, p_trn As System.Data.Common.DbTransaction) As String
        Dim w_int_return As Integer
        Dim w_str_msg As String = ""
        Dim w_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

        Dim w_cmd As DbCommand = w_db.GetSqlStringCommand("act_alq_tipoTarifa")
        w_cmd.CommandType = CommandType.StoredProcedure
        w_db.AddInParameter(w_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" means inactive; "1", "false" and "" all become True.
        w_db.AddInParameter(w_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        w_db.AddInParameter(w_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                w_int_return = w_db.ExecuteNonQuery(w_cmd, p_trn)
            Else
                w_int_return = w_db.ExecuteNonQuery(w_cmd)
            End If

        Catch ex As Exception
            w_str_msg = " - f_strActivarXID : " + ex.Message
        End Try
        Return w_str_msg
    End Function

    Public Shared Function f_dttalq_tipoTarifas(ByVal p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        Dim w_dts_datos As DataSet = New DataSet
        Dim w_cmd As DbCommand
        Dim w_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

        If p_str_eid = "" Then
            w_cmd = w_db.GetSqlStringCommand("sel_alq_tipoTarifas")
        Else
            w_cmd = w_db.GetSqlStringCommand("sel_alq_tipoTarifas_m")
            w_db.AddInParameter(w_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        w_cmd.CommandType = CommandType.StoredProcedure

        ' An empty filter, order or field list is left out entirely, so the procedure receives no
        ' parameter for it rather than an empty string.
        If p_str_filtro <> "" Then w_db.AddInParameter(w_cmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then w_db.AddInParameter(w_cmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then w_db.AddInParameter(w_cmd, "@p_campos", DbType.String, p_str_campos)

        Try
            w_dts_datos = w_db.ExecuteDataSet(w_cmd)
            ' Only the first result table is returned, renamed to alq_tipoTarifa; any further
            ' tables in the DataSet are discarded.
            w_dts_datos.Tables(0).TableName = "alq_tipoTarifa"
            Return w_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttalq_tipoTarifas : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same eid switch as f_dttalq_tipoTarifas but takes no filter, order or field
    ''' options.
    ''' </summary>
    Public Shared Function f_dttListaalq_tipoTarifas(ByVal p_str_eid As String) As DataTable
        Dim w_dts_datos As DataSet = New DataSet
        Dim w_cmd As DbCommand
        Dim w_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

        If p_str_eid = "" Then
            w_cmd = w_db.GetSqlStringCommand("lis_alq_tipoTarifas")
        Else
            w_cmd = w_db.GetSqlStringCommand("lis_alq_tipoTarifas_m")
            w_db.AddInParameter(w_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        w_cmd.CommandType = CommandType.StoredProcedure

        Try
            w_dts_datos = w_db.ExecuteDataSet(w_cmd)
            w_dts_datos.Tables(0).TableName = "alq_tipoTarifa"
            Return w_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaalq_tipoTarifas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs reg_alq_tipoTarifa_aux for the current a_int_id and rethrows failures with the type
    ''' name. It uses m_db as it is, without the rebuild the other instance methods do, so it relies
    ''' on a constructor having set m_db during this object's lifetime.
    ''' </summary>
    Sub f_str_enlazarAuxiliares()
        Dim w_dts_datos As New DataSet
        Dim w_cmd As DbCommand = m_db.GetSqlStringCommand("reg_alq_tipoTarifa_aux")
        w_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(w_cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            w_dts_datos = m_db.ExecuteDataSet(w_cmd)

            If w_dts_datos.Tables.Count = 1 AndAlso w_dts_datos.Tables(0).Rows.Count = 1 Then

            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + (ex.Message))
        End Try
    End Sub
    Public Function f_dtt_tarifas(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim w_dts_datos As New DataSet
        Dim w_cmd As DbCommand
        If p_str_eid = "" Then
            w_cmd = m_db.GetSqlStringCommand("sel_alq_tarifasXtipoTarifa")
        Else
            w_cmd = m_db.GetSqlStringCommand("sel_alq_tarifasXtipoTarifa_m")
            m_db.AddInParameter(w_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        w_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(w_cmd, "@p_id_tipoTarifa", DbType.Int32, a_int_id)
        Try
            w_dts_datos = m_db.ExecuteDataSet(w_cmd)
            w_dts_datos.Tables(0).TableName = "alq_tipoTarifa"
            Return w_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dtttarifa : " + ex.Message)
        End Try
    End Function

End Class
End Namespace
