' Maps one contract-equipment row to a serializable object and moves it between the program and
' SQL Server through Enterprise Library calls. A caller either loads an existing row with the
' two-argument constructor or starts blank with the one-argument one, edits the public fields,
' then calls f_strInsertar or f_strActualizar. f_strActivar and the shared f_strActivarXID set the
' active flag, and f_str_enlazarAuxiliares fills display text for the linked keys. The write
' methods report failure by returning the exception message, with an empty string meaning success.
' The constructor and the list and lookup methods throw instead. The shared methods build their
' own Database on each call, while instance methods use the m_db field.
Imports System.Transactions
Imports System.Data.SqlClient
Imports capadatos.conexion
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Math
Imports System.Security.Cryptography


Namespace capadatos.samm_datos
''' <summary>
''' Data access for one contract equipment record. The public a_ fields hold the working values. The
''' private m_ fields keep the values last read from or written to the database, and f_strActualizar compares the
''' two to decide which columns to send. Every operation runs a stored procedure.
''' </summary>
<Serializable()> Public Class cnt_contratoEquipo
    ''' <summary>
    ''' Key of the row. The loading constructor sets it, or f_strInsertar sets it from the id the
    ''' procedure returns. Update, activate and the visit and auxiliary lookups send it as the key.
    ''' It stays 0 when the load finds no row.
    ''' </summary>
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' f_strActivar always sends this flag. f_strActualizar sends it only when it differs from
    ''' m_bol_active, and f_strInsertar does not send it at all.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_contratoEquipo As String = ""
    Public a_str_contratoEquipo_codigo As String = ""
    ''' <summary>
    ''' f_strActualizar compares doubles with exact equality, so 12 against 12.0 counts as
    ''' unchanged, while any fractional difference makes the column go out.
    ''' </summary>
    Public a_dbl_precioVisita As Double = 0
    Public a_dbl_precioServicio As Double = 0
    ''' <summary>
    ''' Starts as the construction time, and a row whose fecha_ff is NULL keeps this value after
    ''' loading rather than staying empty.
    ''' </summary>
    Public a_dat_fecha_ff As DateTime = Now()
    Public a_dbl_promedio As Double = 0
    Public a_int_id_equipo As Integer = 0
    ''' <summary>
    ''' The three _aux strings are display text filled only by f_str_enlazarAuxiliares, and no
    ''' insert or update sends them.
    ''' </summary>
    Public a_str_equipo_aux As String = ""
    Public a_int_id_contrato As Integer = 0
    Public a_str_contrato_aux As String = ""
    Public a_int_id_contratoDetalleVisita As Integer = 0
    Public a_str_contratoDetalleVisita_aux As String = ""
    ''' <summary>
    ''' The loading constructor writes these copies, and a successful update copies the sent values
    ''' into them. Insert leaves them as they are.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_contratoEquipo As String = ""
    Private m_str_contratoEquipo_codigo As String = ""
    Private m_dbl_precioVisita As Double = 0
    Private m_dbl_precioServicio As Double = 0
    Private m_dat_fecha_ff As DateTime = Now()
    Private m_dbl_promedio As Double = 0
    Private m_int_id_equipo As Integer = 0
    Private m_str_equipo_aux As String = ""
    Private m_int_id_contrato As Integer = 0
    Private m_str_contrato_aux As String = ""
    Private m_int_id_contratoDetalleVisita As Integer = 0
    Private m_str_contratoDetalleVisita_aux As String = ""
    ''' <summary>
    ''' The loading constructor and f_strInsertar set m_str_uid and m_str_eid, and they are read
    ''' only through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Fixed at construction. Update and activate send it as the modifying user, and insert sends
    ''' it as both the creating and the modifying user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' This is excluded from serialization, so after deserialization it is Nothing. Of the instance
    ''' methods, f_strInsertar, f_strActualizar, f_strActivar and f_dtt_visitaFijas rebuild it
    ''' before use.
    ''' </summary>
    <NonSerialized()> Private m_db As Database = CrearBaseDatos(New conexion().f_str_cadenaConexion)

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
    ''' Inicializa los atributos con los ultimos valores de un registro nuevo
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        ' Leaves all working and stored values at their defaults, so the object is ready for
        ' f_strInsertar. Calling f_strActualizar on it instead would send every field that differs
        ' from those defaults, against key 0.
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Cargar los atributos con valores de la base de datos
    ''' </summary>
    ''' <param name="p_id">Identificador de registro</param>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        Dim v_drd_reader As SqlClient.SqlDataReader = Nothing
        Dim v_cmd_transaccion As Common.DbCommand
        ' Uses the m_db built by the field initializer, which has already run when the constructor
        ' body starts.
        v_cmd_transaccion = Me.m_db.GetSqlStringCommand("reg_cnt_contratoEquipo")
        v_cmd_transaccion.CommandType = CommandType.StoredProcedure
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        ' @p_id is the only parameter, and the reader's columns are matched by name, so a column
        ' missing from the result makes Item throw and the load fails.
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id", DbType.Int32, p_id)
        Try
            v_drd_reader = Me.m_db.ExecuteReader(v_cmd_transaccion)
            ' Only the first row is read. If the procedure returns none, every field keeps its
            ' default and a_int_id stays 0, with no error raised.
            If v_drd_reader.Read() Then
                ' Each column is copied only when its runtime type name is not System.DBNull, so a
                ' NULL column leaves both the a_ and m_ value at the default. Copying into both
                ' sides makes them start out equal, so a following f_strActualizar sends only the
                ' key and user until a value changes.
                If v_drd_reader.Item("id").GetType.ToString <> "System.DBNull" Then Me.a_int_id = v_drd_reader.Item("id") : Me.m_int_id = Me.a_int_id
                ' uid and eid go only to the private copies, because there are no public fields
                ' for them.
                If v_drd_reader.Item("uid").GetType.ToString <> "System.DBNull" Then Me.m_str_uid = v_drd_reader.Item("uid")
                If v_drd_reader.Item("eid").GetType.ToString <> "System.DBNull" Then Me.m_str_eid = v_drd_reader.Item("eid")
                If v_drd_reader.Item("active").GetType.ToString <> "System.DBNull" Then Me.a_bol_active = v_drd_reader.Item("active") : Me.m_bol_active = Me.a_bol_active
                If v_drd_reader.Item("contratoEquipo").GetType.ToString <> "System.DBNull" Then Me.a_str_contratoEquipo = v_drd_reader.Item("contratoEquipo") : Me.m_str_contratoEquipo = Me.a_str_contratoEquipo
                If v_drd_reader.Item("contratoEquipo_codigo").GetType.ToString <> "System.DBNull" Then Me.a_str_contratoEquipo_codigo = v_drd_reader.Item("contratoEquipo_codigo") : Me.m_str_contratoEquipo_codigo = Me.a_str_contratoEquipo_codigo
                If v_drd_reader.Item("precioVisita").GetType.ToString <> "System.DBNull" Then Me.a_dbl_precioVisita = v_drd_reader.Item("precioVisita") : Me.m_dbl_precioVisita = Me.a_dbl_precioVisita
                If v_drd_reader.Item("precioServicio").GetType.ToString <> "System.DBNull" Then Me.a_dbl_precioServicio = v_drd_reader.Item("precioServicio") : Me.m_dbl_precioServicio = Me.a_dbl_precioServicio
                If v_drd_reader.Item("fecha_ff").GetType.ToString <> "System.DBNull" Then Me.a_dat_fecha_ff = v_drd_reader.Item("fecha_ff") : Me.m_dat_fecha_ff = Me.a_dat_fecha_ff
                If v_drd_reader.Item("promedio").GetType.ToString <> "System.DBNull" Then Me.a_dbl_promedio = v_drd_reader.Item("promedio") : Me.m_dbl_promedio = Me.a_dbl_promedio
                If v_drd_reader.Item("id_equipo").GetType.ToString <> "System.DBNull" Then Me.a_int_id_equipo = v_drd_reader.Item("id_equipo") : Me.m_int_id_equipo = Me.a_int_id_equipo
                If v_drd_reader.Item("id_contrato").GetType.ToString <> "System.DBNull" Then Me.a_int_id_contrato = v_drd_reader.Item("id_contrato") : Me.m_int_id_contrato = Me.a_int_id_contrato
                If v_drd_reader.Item("id_contratoDetalleVisita").GetType.ToString <> "System.DBNull" Then Me.a_int_id_contratoDetalleVisita = v_drd_reader.Item("id_contratoDetalleVisita") : Me.m_int_id_contratoDetalleVisita = Me.a_int_id_contratoDetalleVisita
            End If
        Catch ex As Exception
            ' The reader is closed here and again in Finally, and the IsClosed test stops the
            ' second close from running on a reader that is already closed.
            If v_drd_reader IsNot Nothing Then If Not v_drd_reader.IsClosed Then v_drd_reader.Close()
            ' Rethrown as a new Exception carrying the class name and the original message text
            ' only.
            Throw New Exception(Me.GetType().Name() & "- New   : " & ex.Message)
        Finally
            If v_drd_reader IsNot Nothing Then If Not v_drd_reader.IsClosed Then v_drd_reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Actualizar los valores de un registro
    ''' </summary>
    ''' <param name="p_trn">Transaccion a usar para atomizar con otros procesos</param>
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        ' Sends only the columns whose working value differs from its stored copy, plus the key
        ' and the user, so the procedure receives no parameter for an unchanged column. Example:
        ' after loading a row with precioVisita 10, setting a_dbl_precioVisita to 12 and nothing
        ' else sends @p_id, @p_precioVisita = 12 and @p_id_usuario_Modifico.
        Dim v_int_res As Integer
        Dim v_str_result As String = ""
        Dim v_cmd_transaccion As System.Data.Common.DbCommand

        If Me.m_db Is Nothing Then Me.m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        v_cmd_transaccion = Me.m_db.GetSqlStringCommand("upd_cnt_contratoEquipo")
        v_cmd_transaccion.CommandType = System.Data.CommandType.StoredProcedure
        ' The key is always sent from a_int_id, and m_int_id plays no part in the comparison.
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id", DbType.Int32, Me.a_int_id)
        If Me.a_bol_active <> Me.m_bol_active Then Me.m_db.AddInParameter(v_cmd_transaccion, "@p_active", DbType.Boolean, Me.a_bol_active)
        If Me.a_str_contratoEquipo <> Me.m_str_contratoEquipo Then Me.m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo", DbType.String, Me.a_str_contratoEquipo)
        If Me.a_str_contratoEquipo_codigo <> Me.m_str_contratoEquipo_codigo Then Me.m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_codigo", DbType.String, Me.a_str_contratoEquipo_codigo)
        If Me.a_dbl_precioVisita <> Me.m_dbl_precioVisita Then Me.m_db.AddInParameter(v_cmd_transaccion, "@p_precioVisita", DbType.Double, Me.a_dbl_precioVisita)
        If Me.a_dbl_precioServicio <> Me.m_dbl_precioServicio Then Me.m_db.AddInParameter(v_cmd_transaccion, "@p_precioServicio", DbType.Double, Me.a_dbl_precioServicio)
        If Me.a_dat_fecha_ff <> Me.m_dat_fecha_ff Then Me.m_db.AddInParameter(v_cmd_transaccion, "@p_fecha_ff", DbType.DateTime, Me.a_dat_fecha_ff)
        If Me.a_dbl_promedio <> Me.m_dbl_promedio Then Me.m_db.AddInParameter(v_cmd_transaccion, "@p_promedio", DbType.Double, Me.a_dbl_promedio)
        If Me.a_int_id_equipo <> Me.m_int_id_equipo Then Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_equipo", DbType.Int32, Me.a_int_id_equipo)
        If Me.a_int_id_contrato <> Me.m_int_id_contrato Then Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_contrato", DbType.Int32, Me.a_int_id_contrato)
        If Me.a_int_id_contratoDetalleVisita <> Me.m_int_id_contratoDetalleVisita Then Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_contratoDetalleVisita", DbType.Int32, Me.a_int_id_contratoDetalleVisita)
        ' Sent on every call, so an update with no edits still reaches the procedure with just the
        ' key and the user.
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            ' With a caller's transaction the command joins it. Otherwise the Database runs it on
            ' its own connection.
            If Not p_trn Is Nothing Then
                v_int_res = Me.m_db.ExecuteNonQuery(v_cmd_transaccion, p_trn)
            Else
                v_int_res = Me.m_db.ExecuteNonQuery(v_cmd_transaccion)
            End If
            ' The stored copies are refreshed only after the call returns without error, so
            ' repeating f_strActualizar sends nothing new. If the call throws, the copies keep
            ' their old values and the same changes are sent again next time. m_int_id is not
            ' refreshed here.
            Me.m_bol_active = Me.a_bol_active
            Me.m_str_contratoEquipo = Me.a_str_contratoEquipo
            Me.m_str_contratoEquipo_codigo = Me.a_str_contratoEquipo_codigo
            Me.m_dbl_precioVisita = Me.a_dbl_precioVisita
            Me.m_dbl_precioServicio = Me.a_dbl_precioServicio
            Me.m_dat_fecha_ff = Me.a_dat_fecha_ff
            Me.m_dbl_promedio = Me.a_dbl_promedio
            Me.m_int_id_equipo = Me.a_int_id_equipo
            Me.m_int_id_contrato = Me.a_int_id_contrato
            Me.m_int_id_contratoDetalleVisita = Me.a_int_id_contratoDetalleVisita
        Catch ex As Exception
            ' Failures are returned, not thrown: an empty string means the procedure ran, and
            ' anything else is the exception message.
            v_str_result = ex.Message()
        End Try
        Return v_str_result
    End Function
    ''' <summary>
    ''' Funcion que inserta un nuevo registro
    ''' </summary>
    ''' <param name="p_str_eid">Codigo de auditoria</param>
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        ' Sends every field whatever the stored copies hold, together with the given uid and eid.
        ' It expects the procedure to return a row whose id column holds the new key. The active
        ' flag is not sent.
        Dim v_drd_reader As SqlClient.SqlDataReader = Nothing
        If Me.m_db Is Nothing Then Me.m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_cmd_transaccion As Common.DbCommand = m_db.GetSqlStringCommand("ins_cnt_contratoEquipo")
        Dim v_str_resultado As String = ""
        ' uid and eid are stored before the call, so they stay on the object even if the insert
        ' fails.
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid
        v_cmd_transaccion.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_uid", DbType.String, Me.m_str_uid)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_eid", DbType.String, Me.m_str_eid)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo", DbType.String, Me.a_str_contratoEquipo)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_codigo", DbType.String, Me.a_str_contratoEquipo_codigo)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_precioVisita", DbType.Double, Me.a_dbl_precioVisita)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_precioServicio", DbType.Double, Me.a_dbl_precioServicio)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_fecha_ff", DbType.DateTime, Me.a_dat_fecha_ff)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_promedio", DbType.Double, Me.a_dbl_promedio)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_equipo", DbType.Int32, Me.a_int_id_equipo)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_contrato", DbType.Int32, Me.a_int_id_contrato)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_contratoDetalleVisita", DbType.Int32, Me.a_int_id_contratoDetalleVisita)
        ' The same user id fills both the creating and the modifying user.
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                v_drd_reader = Me.m_db.ExecuteReader(v_cmd_transaccion, p_trn)
            Else
                v_drd_reader = Me.m_db.ExecuteReader(v_cmd_transaccion)
            End If
            If v_drd_reader.Read() Then
                ' Only a_int_id gets the new key. The m_ copies, m_int_id included, keep their
                ' earlier values, so a later f_strActualizar compares against those.
                Me.a_int_id = v_drd_reader.Item("id")
            Else
                ' A call that runs but returns no row is reported with this message rather than an
                ' exception.
                v_str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_str_resultado = ex.Message()
        Finally
            If v_drd_reader IsNot Nothing Then If Not v_drd_reader.IsClosed Then v_drd_reader.Close()
        End Try
        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Activa o elimina (lógicamente) un registro
    ''' </summary>
    ''' <param name="p_trn">Transaccion a usar para atomizar con otros procesos</param>
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        ' Always sends the key and a_bol_active. m_bol_active is not updated here, so if it
        ' differed before the call, a later f_strActualizar sends @p_active again.
        Dim v_int_res As Integer
        Dim v_str_result As String = ""
        Dim v_cmd_transaccion As System.Data.Common.DbCommand

        If Me.m_db Is Nothing Then Me.m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        v_cmd_transaccion = Me.m_db.GetSqlStringCommand("act_cnt_contratoEquipo")
        v_cmd_transaccion.CommandType = System.Data.CommandType.StoredProcedure
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id", DbType.Int32, Me.a_int_id)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_active", DbType.Boolean, Me.a_bol_active)
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                v_int_res = Me.m_db.ExecuteNonQuery(v_cmd_transaccion, p_trn)
            Else
                v_int_res = Me.m_db.ExecuteNonQuery(v_cmd_transaccion)
            End If
        Catch ex As Exception
            ' The error text puts the class and method names before the exception message, and an
            ' empty string means success.
            v_str_result = Me.GetType().Name & " - f_strActivar : " & ex.Message
        End Try
        Return v_str_result
    End Function

    ''' <summary>
    ''' Activa o elimina (lógicamente) un registro
    ''' </summary>
    ''' <param name="p_trn">Transaccion a usar para atomizar con otros procesos</param>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As System.Data.Common.DbTransaction) As String
        ' Shared form that needs no loaded object: it creates its own Database and takes the key
        ' and the flag as strings.
        Dim v_int_res As Integer
        Dim v_str_result As String = ""
        Dim v_db As Database = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_cmd_transaccion As System.Data.Common.DbCommand

        v_cmd_transaccion = v_db.GetSqlStringCommand("act_cnt_contratoEquipo")
        v_cmd_transaccion.CommandType = System.Data.CommandType.StoredProcedure
        ' CInt runs before the Try, so a key string that cannot be converted throws instead of
        ' being returned as a message. Example: "15" becomes 15.
        v_db.AddInParameter(v_cmd_transaccion, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" clears the flag. "1", "", "false" or any other text sets it to
        ' True.
        v_db.AddInParameter(v_cmd_transaccion, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        v_db.AddInParameter(v_cmd_transaccion, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            ' p_trn must be passed but may be Nothing, and then the command runs on its own.
            If Not p_trn Is Nothing Then
                v_int_res = v_db.ExecuteNonQuery(v_cmd_transaccion, p_trn)
            Else
                v_int_res = v_db.ExecuteNonQuery(v_cmd_transaccion)
            End If
        Catch ex As Exception
            v_str_result = " - f_strActivarXID : " & ex.Message
        End Try
        Return v_str_result
    End Function

    ''' <summary>
    ''' Listado de objetos de la clase contrato equipo
    ''' </summary>
    ''' <param name="p_str_filtro">Filtro de datos</param>
    ''' <param name="p_str_orden">Orden de datos</param>
    ''' <param name="p_str_campos">Campos separados por coma</param>
    ''' <param name="p_str_eid">codigo de auditoria</param>
    Public Shared Function f_dttcnt_contratoEquipos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        ' Builds a fresh Database on every call and returns the first result table, renamed to
        ' cnt_contratoEquipo.
        Dim v_dst_Datos As New DataSet
        Dim v_cmd_transaccion As Common.DbCommand
        Dim v_db As Database = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' An empty eid selects the plain listing procedure. Any other value selects the _m
        ' procedure and passes the eid to it.
        If p_str_eid = "" Then
            v_cmd_transaccion = v_db.GetSqlStringCommand("sel_cnt_contratoEquipos")
        Else
            v_cmd_transaccion = v_db.GetSqlStringCommand("sel_cnt_contratoEquipos_m")
            v_db.AddInParameter(v_cmd_transaccion, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd_transaccion.CommandType = CommandType.StoredProcedure
        ' An empty filter, order or field-list string is left out entirely rather than sent as an
        ' empty parameter.
        If p_str_filtro <> "" Then v_db.AddInParameter(v_cmd_transaccion, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then v_db.AddInParameter(v_cmd_transaccion, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then v_db.AddInParameter(v_cmd_transaccion, "@p_campos", DbType.String, p_str_campos)
        Try
            v_dst_Datos = v_db.ExecuteDataSet(v_cmd_transaccion)
            ' A result with no tables makes Tables(0) throw, and that error is rethrown below with
            ' the method name in front.
            v_dst_Datos.Tables(0).TableName = "cnt_contratoEquipo"
            Return v_dst_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcnt_contratoEquipos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Listado simple de objetos de la clase contrato equipo
    ''' </summary>
    ''' <param name="p_str_eid">codigo de auditoria</param>
    Public Shared Function f_dttListacnt_contratoEquipos(p_str_eid As String) As DataTable
        Dim v_dst_Datos As New DataSet
        Dim v_cmd_transaccion As Common.DbCommand
        Dim v_db As Database = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' Makes the same eid-driven choice between the plain and _m procedure as the filtered
        ' listing, with no filter, order or field parameters.
        If p_str_eid = "" Then
            v_cmd_transaccion = v_db.GetSqlStringCommand("lis_cnt_contratoEquipos")
        Else
            v_cmd_transaccion = v_db.GetSqlStringCommand("lis_cnt_contratoEquipos_m")
            v_db.AddInParameter(v_cmd_transaccion, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd_transaccion.CommandType = CommandType.StoredProcedure
        Try
            v_dst_Datos = v_db.ExecuteDataSet(v_cmd_transaccion)
            v_dst_Datos.Tables(0).TableName = "cnt_contratoEquipo"
            Return v_dst_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacnt_contratoEquipos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Funcion para traer el valor de campos auxiliares de contrato equipo
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        ' Looks up display text for the equipment, contract and visit-detail keys of the row whose
        ' key is a_int_id. It reads m_db as it stands, without the rebuild the write methods do.
        Dim v_dst_Datos As New DataSet
        Dim v_cmd_transaccion As Common.DbCommand
        v_cmd_transaccion = Me.m_db.GetSqlStringCommand("reg_cnt_contratoEquipo_aux")
        v_cmd_transaccion.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            v_dst_Datos = m_db.ExecuteDataSet(v_cmd_transaccion)
            ' The fields are filled only when exactly one table with exactly one row comes back.
            ' Otherwise the three _aux strings keep what they held before and no error is raised.
            If v_dst_Datos.Tables.Count = 1 AndAlso v_dst_Datos.Tables(0).Rows.Count = 1 Then
                ' CStr on a DBNull column throws, and that error surfaces as the wrapped exception
                ' below.
                Me.a_str_equipo_aux = CStr(v_dst_Datos.Tables(0).Rows(0).Item("equipo"))
                Me.a_str_contrato_aux = CStr(v_dst_Datos.Tables(0).Rows(0).Item("contrato"))
                Me.a_str_contratoDetalleVisita_aux = CStr(v_dst_Datos.Tables(0).Rows(0).Item("contratoDetalleVisita"))
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name() & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Funcion para traer el listado de visitas fijas por contrato equipo
    ''' </summary>
    Public Function f_dtt_visitaFijas(p_str_eid As String) As DataTable
        ' Returns the fixed visits linked to this object's key a_int_id as the first result table.
        Dim v_dst_Datos As New DataSet
        Dim v_cmd_transaccion As Common.DbCommand
        If Me.m_db Is Nothing Then Me.m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' An empty eid picks the plain procedure. A non-empty one picks the _m procedure and adds
        ' @p_eid.
        If p_str_eid = "" Then
            v_cmd_transaccion = Me.m_db.GetSqlStringCommand("sel_cnt_visitaFijasXcontratoEquipo")
        Else
            v_cmd_transaccion = Me.m_db.GetSqlStringCommand("sel_cnt_visitaFijasXcontratoEquipo_m")
            Me.m_db.AddInParameter(v_cmd_transaccion, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd_transaccion.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(v_cmd_transaccion, "@p_id_contratoEquipo", DbType.Int32, Me.a_int_id)
        Try
            v_dst_Datos = m_db.ExecuteDataSet(v_cmd_transaccion)
            ' The returned table gets the name cnt_contratoEquipo, the same name the listing
            ' methods use.
            v_dst_Datos.Tables(0).TableName = "cnt_contratoEquipo"
            Return v_dst_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name() & " - f_dttvisitaFija : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Este metodo actualiza todos los datos
    ''' </summary>
    ''' <param name="p_str_uid">Codigo de auditoria</param>
    Public Function f_strActualizar_cnt_contratoEquipo_aux(p_str_uid As String, _
       p_str_contratoEquipo As String,
       p_str_contratoEquipo_codigo As String,
       p_str_contratoEquipo_equipo_equipo As String,
       p_str_contratoEquipo_equipo_equipo_codigo As String,
       p_str_contratoEquipo_equipo_equipo_serial As String,
       p_str_contratoEquipo_contrato_contrato As String,
       p_str_contratoEquipo_contrato_contrato_codigo As String,
       p_str_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita As String,
       p_str_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita_codigo As String) As String
        ' Passes all ten strings straight to ins_cnt_contratoEquipo_aux without reading or
        ' changing the object's fields. It returns the v_count value from the first row of the
        ' last result table as a string.
        Dim v_dst_Datos As New DataSet
        Dim v_cmd_transaccion As System.Data.Common.DbCommand
        Dim v_str_resultado As String = ""
        v_cmd_transaccion = m_db.GetSqlStringCommand("ins_cnt_contratoEquipo_aux")
        v_cmd_transaccion.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_transaccion, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo", DbType.String, p_str_contratoEquipo)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_codigo", DbType.String, p_str_contratoEquipo_codigo)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_equipo_equipo", DbType.String, p_str_contratoEquipo_equipo_equipo)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_equipo_equipo_codigo", DbType.String, p_str_contratoEquipo_equipo_equipo_codigo)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_equipo_equipo_serial", DbType.String, p_str_contratoEquipo_equipo_equipo_serial)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_contrato_contrato", DbType.String, p_str_contratoEquipo_contrato_contrato)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_contrato_contrato_codigo", DbType.String, p_str_contratoEquipo_contrato_contrato_codigo)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita", DbType.String, p_str_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita_codigo", DbType.String, p_str_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita_codigo)
        Try
            v_dst_Datos = m_db.ExecuteDataSet(v_cmd_transaccion)
            ' The last table is used, so any earlier result sets are ignored. An empty last table
            ' or a missing v_count column throws, and the message is returned in place of the
            ' count.
            v_str_resultado = v_dst_Datos.Tables(v_dst_Datos.Tables.Count - 1).Rows(0).Item("v_count")
            v_dst_Datos.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message()
        End Try
        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Este metodo registra todos los datos
    ''' </summary>
    ''' <param name="p_str_uid">Codigo de auditoria</param>
    Public Function f_strInsertar_cnt_contratoEquipo_aux(p_str_uid As String, _
       p_str_contratoEquipo As String,
       p_str_contratoEquipo_codigo As String,
       p_str_contratoEquipo_equipo_equipo As String,
       p_str_contratoEquipo_equipo_equipo_codigo As String,
       p_str_contratoEquipo_equipo_equipo_serial As String,
       p_str_contratoEquipo_contrato_contrato As String,
       p_str_contratoEquipo_contrato_contrato_codigo As String,
       p_str_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita As String,
       p_str_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita_codigo As String) As String
        ' Uses the same procedure, parameters and result handling as
        ' f_strActualizar_cnt_contratoEquipo_aux, returning v_count as text.
        Dim v_dst_Datos As New DataSet
        Dim v_cmd_transaccion As System.Data.Common.DbCommand
        Dim v_str_resultado As String = ""
        v_cmd_transaccion = m_db.GetSqlStringCommand("ins_cnt_contratoEquipo_aux")
        v_cmd_transaccion.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_transaccion, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo", DbType.String, p_str_contratoEquipo)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_codigo", DbType.String, p_str_contratoEquipo_codigo)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_equipo_equipo", DbType.String, p_str_contratoEquipo_equipo_equipo)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_equipo_equipo_codigo", DbType.String, p_str_contratoEquipo_equipo_equipo_codigo)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_equipo_equipo_serial", DbType.String, p_str_contratoEquipo_equipo_equipo_serial)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_contrato_contrato", DbType.String, p_str_contratoEquipo_contrato_contrato)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_contrato_contrato_codigo", DbType.String, p_str_contratoEquipo_contrato_contrato_codigo)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita", DbType.String, p_str_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita)
        m_db.AddInParameter(v_cmd_transaccion, "@p_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita_codigo", DbType.String, p_str_contratoEquipo_contratoDetalleVisita_contratoDetalleVisita_codigo)
        Try
            v_dst_Datos = m_db.ExecuteDataSet(v_cmd_transaccion)
            v_str_resultado = v_dst_Datos.Tables(v_dst_Datos.Tables.Count - 1).Rows(0).Item("v_count")
            v_dst_Datos.Dispose()
        Catch ex As Exception
            ' On failure the exception message is returned in place of the count, and both come
            ' back as plain strings.
            v_str_resultado = ex.Message()
        End Try
        Return v_str_resultado
    End Function


End Class

End Namespace
