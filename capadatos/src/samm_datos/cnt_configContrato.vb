' Data access for one contract configuration record, built on stored procedures through an
' Enterprise Library Database handle. Each column is held twice: a public field that callers edit,
' and a private copy taken when the record is loaded by id. The update method compares the two
' copies and sends only the columns that differ. Insert sends every column and reads back the new
' id. Shared functions list rows, inactivate by id and date, or toggle the active flag without
' loading an instance. Some methods report failure by returning the exception text and others
' throw a wrapped exception, so callers must handle both styles.
Namespace capadatos.samm_datos
' clase usada en datos, para retornar todas las propiedades (columnas)
<System.Serializable()> Public Class cnt_configContrato
    'estos son los atributos obligatorios
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Public fields are the working values that callers read and edit. The id-loading constructor
    ''' fills them, and the insert, update and activate calls send them.
    ''' </summary>
    Public a_bol_active As Boolean = True
    ' COLUMNAS
    ' COLUMNAS DE apoyo
    Public a_str_configContrato As String = ""
    ''' <summary>
    ''' Each id field that has an _aux partner gets its display text only from
    ''' f_str_enlazarAuxiliares. The loading constructor never sets the _aux strings.
    ''' </summary>
    Public a_int_id_contratoEquipo As Integer = 0
    Public a_str_contratoEquipo_aux As String = ""
    Public a_int_id_catalogo_tempario As Integer = 0
    Public a_str_catalogo_tempario_aux As String = ""
    Public a_int_id_tercero_proveedor As Integer = 0
    Public a_str_tercero_proveedor_aux As String = ""
    Public a_int_frecuencia As Integer = 0
    Public a_dbl_cadaN As Double = 0
    Public a_int_dia As Integer = 0
    Public a_int_estrategia As Integer = 0
    Public a_bol_porTrabajo As Boolean = False
    Public a_bol_incluirMenores As Boolean = False
    Public a_int_aproximarA As Integer = 0
    ''' <summary>
    ''' Date fields default to Now when the object is created, so a row loaded with a NULL fecha_ff
    ''' keeps its creation time rather than an empty date.
    ''' </summary>
    Public a_dat_fecha_ff As Date = Now
    Public a_int_diaHabil As Integer = 0

    'estos son los atributos obligatorios
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' Private copies keep the values last read from the database. f_strActualizar compares each
    ''' public field with its copy here to decide which parameters to send. A new object starts with
    ''' both copies at the same defaults.
    ''' </summary>
    Private m_bol_active As Boolean = True
    ' COLUMNAS
    ' COLUMNAS DE apoyo
    Private m_str_configContrato As String = ""
    Private m_int_id_contratoEquipo As Integer = 0
    Private m_str_contratoEquipo_aux As String = ""
    Private m_int_id_catalogo_tempario As Integer = 0
    Private m_str_catalogo_tempario_aux As String = ""
    Private m_int_id_tercero_proveedor As Integer = 0
    Private m_str_tercero_proveedor_aux As String = ""
    Private m_int_frecuencia As Integer = 0
    Private m_dbl_cadaN As Double = 0
    Private m_int_dia As Integer = 0
    Private m_int_estrategia As Integer = 0
    Private m_bol_porTrabajo As Boolean = False
    Private m_bol_incluirMenores As Boolean = False
    Private m_int_aproximarA As Integer = 0
    Private m_dat_fecha_ff As Date = Now
    Private m_int_diaHabil As Integer = 0

    ''' <summary>
    ''' uid and eid are filled by the loading constructor or by f_strInsertar and can only be read
    ''' through the getter functions.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id comes from the constructors. It is sent as the modifying user on update and
    ''' activate, and as both creator and modifier on insert. The parameterless constructor leaves
    ''' it at 0.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' The connection handle is excluded from serialization, so a deserialized object holds Nothing
    ''' here. f_strInsertar re-creates it in that case, while the other instance methods use it as
    ''' it is.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

    ''' <summary>
    ''' Creates an empty record for a later insert. It only opens the connection handle and leaves
    ''' every field at its default.
    ''' </summary>
    Sub New()
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
    End Sub
    '----------------------------------------------------------------------
    Public Shared Function f_str_inactivarConfigContrato(ByVal p_int_idConfigContrato As Integer, ByVal p_dat_fechaInicial As Date) As DataTable
        Dim q_dst_Table As New DataSet
        Dim q_cmd_comando As Data.Common.DbCommand
        Dim q_con_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database
        q_con_conexion = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' GetSqlStringCommand builds a text command, and setting CommandType to StoredProcedure
        ' afterward makes the text be treated as a procedure name. Every command in this class
        ' follows the same pattern.
        q_cmd_comando = q_con_conexion.GetSqlStringCommand("_inactivarConfigContrato")
        q_cmd_comando.CommandType = CommandType.StoredProcedure

        q_con_conexion.AddInParameter(q_cmd_comando, "@p_idConfigContrato", DbType.Int32, p_int_idConfigContrato)
        q_con_conexion.AddInParameter(q_cmd_comando, "@p_fechaInicial", DbType.Date, p_dat_fechaInicial)

        Try
            q_dst_Table = q_con_conexion.ExecuteDataSet(q_cmd_comando)
            Return q_dst_Table.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_str_inactivarConfigContrato : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The getters return the uid/eid read by the loading constructor or passed to f_strInsertar,
    ''' or "" when neither has run.
    ''' </summary>
    Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Creates an empty record that remembers which user will appear as creator or modifier on
    ''' later writes.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one record by id through reg_cnt_configContrato. If no row comes back, every field
    ''' keeps its default and a_int_id stays 0, which callers can test to detect a missing record.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim q_dr_Registro As SqlClient.SqlDataReader = Nothing
        Dim q_com_comando As Data.Common.DbCommand
        q_com_comando = m_db.GetSqlStringCommand("reg_cnt_configContrato")
        q_com_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(q_com_comando, "@p_id", DbType.Int32, p_id)

        Try
            q_dr_Registro = m_db.ExecuteReader(q_com_comando)

            ' Only the first row is read; any further rows are ignored.
            If q_dr_Registro.Read() Then
                ' A NULL column is detected by comparing the value's type name with System.DBNull.
                ' In that case the assignment is skipped and both copies keep their defaults.
                ' Otherwise the public field is set first and then copied into the private field,
                ' so the object starts unchanged.
                If q_dr_Registro("id").GetType().ToString <> "System.DBNull" Then a_int_id = q_dr_Registro("id") : m_int_id = a_int_id
                If q_dr_Registro("uid").GetType().ToString <> "System.DBNull" Then m_str_uid = q_dr_Registro("uid")
                If q_dr_Registro("eid").GetType().ToString <> "System.DBNull" Then m_str_eid = q_dr_Registro("eid")
                If q_dr_Registro("active").GetType().ToString <> "System.DBNull" Then a_bol_active = q_dr_Registro("active") : m_bol_active = a_bol_active

                ' COLUMNAS
                If q_dr_Registro("configContrato").GetType().ToString <> "System.DBNull" Then a_str_configContrato = q_dr_Registro("configContrato") : m_str_configContrato = a_str_configContrato
                If q_dr_Registro("id_contratoEquipo").GetType().ToString <> "System.DBNull" Then a_int_id_contratoEquipo = q_dr_Registro("id_contratoEquipo") : m_int_id_contratoEquipo = a_int_id_contratoEquipo

                ' COLUMNAS DE apoyo
                If q_dr_Registro("id_catalogo.tempario").GetType().ToString <> "System.DBNull" Then a_int_id_catalogo_tempario = q_dr_Registro("id_catalogo.tempario") : m_int_id_catalogo_tempario = a_int_id_catalogo_tempario
                If q_dr_Registro("id_tercero_proveedor").GetType().ToString <> "System.DBNull" Then a_int_id_tercero_proveedor = q_dr_Registro("id_tercero_proveedor") : m_int_id_tercero_proveedor = a_int_id_tercero_proveedor
                If q_dr_Registro("frecuencia").GetType().ToString <> "System.DBNull" Then a_int_frecuencia = q_dr_Registro("frecuencia") : m_int_frecuencia = a_int_frecuencia
                If q_dr_Registro("cadaN").GetType().ToString <> "System.DBNull" Then a_dbl_cadaN = q_dr_Registro("cadaN") : m_dbl_cadaN = a_dbl_cadaN
                If q_dr_Registro("dia").GetType().ToString <> "System.DBNull" Then a_int_dia = q_dr_Registro("dia") : m_int_dia = a_int_dia
                If q_dr_Registro("estrategia").GetType().ToString <> "System.DBNull" Then a_int_estrategia = q_dr_Registro("estrategia") : m_int_estrategia = a_int_estrategia
                If q_dr_Registro("porTrabajo").GetType().ToString <> "System.DBNull" Then a_bol_porTrabajo = q_dr_Registro("porTrabajo") : m_bol_porTrabajo = a_bol_porTrabajo
                If q_dr_Registro("incluirMenores").GetType().ToString <> "System.DBNull" Then a_bol_incluirMenores = q_dr_Registro("incluirMenores") : m_bol_incluirMenores = a_bol_incluirMenores
                If q_dr_Registro("aproximarA").GetType().ToString <> "System.DBNull" Then a_int_aproximarA = q_dr_Registro("aproximarA") : m_int_aproximarA = a_int_aproximarA
                If q_dr_Registro("fecha_ff").GetType().ToString <> "System.DBNull" Then a_dat_fecha_ff = q_dr_Registro("fecha_ff") : m_dat_fecha_ff = a_dat_fecha_ff
                If q_dr_Registro("diaHabil").GetType().ToString <> "System.DBNull" Then a_int_diaHabil = q_dr_Registro("diaHabil") : m_int_diaHabil = a_int_diaHabil

            End If

        Catch ex As Exception
            ' The reader is closed before rethrowing. The Finally block then runs as well, and the
            ' IsClosed test turns that second close into a no-op.
            If Not q_dr_Registro Is Nothing Then If Not q_dr_Registro.IsClosed Then q_dr_Registro.Close()
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            ' Finally closes the reader on the success path and the no-row path too, because
            ' ExecuteReader leaves it open.
            If Not q_dr_Registro Is Nothing Then If Not q_dr_Registro.IsClosed Then q_dr_Registro.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Updates through upd_cnt_configContrato. It returns "" on success or the raw exception
    ''' message on failure. The affected-row count is not checked, so an id that matches no row
    ''' still returns "".
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
        Dim q_cmd_Comando As Data.Common.DbCommand
        Dim q_int_regAfectados As Integer
        Dim q_str_retorno As String = ""

        q_cmd_Comando = m_db.GetSqlStringCommand("upd_cnt_configContrato")
        q_cmd_Comando.CommandType = CommandType.StoredProcedure

        ' The id and the modifying user are always sent. Every other column is sent only when its
        ' public value differs from the loaded copy.
        m_db.AddInParameter(q_cmd_Comando, "@p_id", DbType.Int32, a_int_id)

        ' Example: a record loaded with frecuencia 3, after a_int_frecuencia is set to 5, sends
        ' @p_frecuencia = 5, and no other changed-column parameters are added. The private copies
        ' are not updated afterward, so a second call sends the same changes again.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(q_cmd_Comando, "@p_active", DbType.Boolean, a_bol_active)

        ' COLUMNAS
        If a_str_configContrato <> m_str_configContrato Then m_db.AddInParameter(q_cmd_Comando, "@p_configContrato", DbType.String, a_str_configContrato)
        If a_int_id_contratoEquipo <> m_int_id_contratoEquipo Then m_db.AddInParameter(q_cmd_Comando, "@p_id_contratoEquipo", DbType.Int32, a_int_id_contratoEquipo)

        ' COLUMNAS DE apoyo
        If a_int_id_catalogo_tempario <> m_int_id_catalogo_tempario Then m_db.AddInParameter(q_cmd_Comando, "@p_id_catalogo_tempario", DbType.Int32, a_int_id_catalogo_tempario)
        If a_int_id_tercero_proveedor <> m_int_id_tercero_proveedor Then m_db.AddInParameter(q_cmd_Comando, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
        If a_int_frecuencia <> m_int_frecuencia Then m_db.AddInParameter(q_cmd_Comando, "@p_frecuencia", DbType.Int32, a_int_frecuencia)
        If a_dbl_cadaN <> m_dbl_cadaN Then m_db.AddInParameter(q_cmd_Comando, "@p_cadaN", DbType.Double, a_dbl_cadaN)
        If a_int_dia <> m_int_dia Then m_db.AddInParameter(q_cmd_Comando, "@p_dia", DbType.Int32, a_int_dia)
        If a_int_estrategia <> m_int_estrategia Then m_db.AddInParameter(q_cmd_Comando, "@p_estrategia", DbType.Int32, a_int_estrategia)
        If a_bol_porTrabajo <> m_bol_porTrabajo Then m_db.AddInParameter(q_cmd_Comando, "@p_porTrabajo", DbType.Boolean, a_bol_porTrabajo)
        If a_bol_incluirMenores <> m_bol_incluirMenores Then m_db.AddInParameter(q_cmd_Comando, "@p_incluirMenores", DbType.Boolean, a_bol_incluirMenores)
        If a_int_aproximarA <> m_int_aproximarA Then m_db.AddInParameter(q_cmd_Comando, "@p_aproximarA", DbType.Int32, a_int_aproximarA)
        ' Dates are compared to the tick, so a change only in the time of day still counts as a
        ' change.
        If a_dat_fecha_ff <> m_dat_fecha_ff Then m_db.AddInParameter(q_cmd_Comando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
        If a_int_diaHabil <> m_int_diaHabil Then m_db.AddInParameter(q_cmd_Comando, "@p_diaHabil", DbType.Int32, a_int_diaHabil)

        m_db.AddInParameter(q_cmd_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command joins the caller's connection and transaction.
            ' Without one, Enterprise Library opens and closes its own connection.
            If p_trn IsNot Nothing Then
                q_int_regAfectados = m_db.ExecuteNonQuery(q_cmd_Comando, p_trn)
            Else
                q_int_regAfectados = m_db.ExecuteNonQuery(q_cmd_Comando)
            End If
        Catch ex As Exception
            q_str_retorno = ex.Message
        End Try
        Return q_str_retorno
    End Function
    '----------------------------------------------------------------------
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
        ' Inserts through ins_cnt_configContrato, sending every public column whether or not it
        ' changed. The connection handle is re-created first when it is Nothing, as after
        ' deserialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim q_dr_Resultado As SqlClient.SqlDataReader = Nothing
        Dim q_cmd_Comando As Data.Common.DbCommand
        Dim q_str_retorno As String = ""
        ' The given uid/eid are stored before the call, so the getters return them even if the
        ' insert then fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        q_cmd_Comando = m_db.GetSqlStringCommand("ins_cnt_configContrato")
        q_cmd_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(q_cmd_Comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(q_cmd_Comando, "@p_eid", DbType.String, m_str_eid)

        ' COLUMNAS
        m_db.AddInParameter(q_cmd_Comando, "@p_configContrato", DbType.String, a_str_configContrato)
        m_db.AddInParameter(q_cmd_Comando, "@p_id_contratoEquipo", DbType.Int32, a_int_id_contratoEquipo)

        ' COLUMNAS DE apoyo
        m_db.AddInParameter(q_cmd_Comando, "@p_id_catalogo_tempario", DbType.Int32, a_int_id_catalogo_tempario)
        m_db.AddInParameter(q_cmd_Comando, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
        m_db.AddInParameter(q_cmd_Comando, "@p_frecuencia", DbType.Int32, a_int_frecuencia)
        m_db.AddInParameter(q_cmd_Comando, "@p_cadaN", DbType.Double, a_dbl_cadaN)
        m_db.AddInParameter(q_cmd_Comando, "@p_dia", DbType.Int32, a_int_dia)
        m_db.AddInParameter(q_cmd_Comando, "@p_estrategia", DbType.Int32, a_int_estrategia)
        m_db.AddInParameter(q_cmd_Comando, "@p_porTrabajo", DbType.Boolean, a_bol_porTrabajo)
        m_db.AddInParameter(q_cmd_Comando, "@p_incluirMenores", DbType.Boolean, a_bol_incluirMenores)
        m_db.AddInParameter(q_cmd_Comando, "@p_aproximarA", DbType.Int32, a_int_aproximarA)
        m_db.AddInParameter(q_cmd_Comando, "@p_fecha_ff", DbType.DateTime, a_dat_fecha_ff)
        m_db.AddInParameter(q_cmd_Comando, "@p_diaHabil", DbType.Int32, a_int_diaHabil)

        ' The same user id goes in as both creator and modifier of the new row.
        m_db.AddInParameter(q_cmd_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(q_cmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                q_dr_Resultado = m_db.ExecuteReader(q_cmd_Comando, p_trn)
            Else
                q_dr_Resultado = m_db.ExecuteReader(q_cmd_Comando)
            End If

            ' The procedure must return a row with an id column. Writing it into a_int_id makes
            ' later f_strActualizar, f_strActivar and f_str_enlazarAuxiliares calls on this object
            ' target the new row. Example: if the procedure returns id 42, a_int_id becomes 42.
            If q_dr_Resultado.Read Then
                a_int_id = q_dr_Resultado("id")
            Else
                ' A result with no rows is reported as a failure message, even though no exception
                ' occurred.
                q_str_retorno = "No se insertó el registro"
            End If
        Catch ex As Exception
            q_str_retorno = ex.Message
        Finally
            If Not q_dr_Resultado Is Nothing Then If Not q_dr_Resultado.IsClosed Then q_dr_Resultado.Close()
        End Try
        Return q_str_retorno
    End Function
    '----------------------------------------------------------------------

    Public Function f_strActivar(Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
        ' Sets the active flag through act_cnt_configContrato. Unlike the update, it always sends
        ' a_bol_active as it stands, with no comparison against the loaded copy. Failures return
        ' the message prefixed with the class and method name.
        Dim q_cmd_Comando As Data.Common.DbCommand
        Dim q_int_regAfectados As Integer
        Dim q_str_retorno As String = ""

        q_cmd_Comando = m_db.GetSqlStringCommand("act_cnt_configContrato")
        q_cmd_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(q_cmd_Comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(q_cmd_Comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(q_cmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                q_int_regAfectados = m_db.ExecuteNonQuery(q_cmd_Comando, p_trn)
            Else
                q_int_regAfectados = m_db.ExecuteNonQuery(q_cmd_Comando)
            End If
        Catch ex As Exception
            q_str_retorno = Me.GetType().Name & " - f_strActivar : " & ex.Message
        End Try
        Return q_str_retorno
    End Function
    '----------------------------------------------------------------------
    '----------------------------------------------------------------------
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Data.Common.DbTransaction) As String
        ' A shared counterpart of f_strActivar for callers that only have the id and flag as
        ' strings. p_trn must be passed, but Nothing runs the command without a transaction.
        Dim q_cmd_Comando As Data.Common.DbCommand
        Dim q_int_regAfectados As Integer
        Dim q_str_retorno As String = ""
        Dim q_caa_acceso As Microsoft.Practices.EnterpriseLibrary.Data.Database
        q_caa_acceso = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)


        q_cmd_Comando = q_caa_acceso.GetSqlStringCommand("act_cnt_configContrato")
        q_cmd_Comando.CommandType = CommandType.StoredProcedure

        ' The string-to-integer conversion runs outside the Try. A non-numeric id therefore raises
        ' an exception instead of returning a message.
        q_caa_acceso.AddInParameter(q_cmd_Comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only "0" means inactive. Any other text, including "" or "False", is sent as True.
        q_caa_acceso.AddInParameter(q_cmd_Comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        q_caa_acceso.AddInParameter(q_cmd_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                q_int_regAfectados = q_caa_acceso.ExecuteNonQuery(q_cmd_Comando, p_trn)
            Else
                q_int_regAfectados = q_caa_acceso.ExecuteNonQuery(q_cmd_Comando)
            End If
        Catch ex As Exception
            q_str_retorno = " - f_strActivarXID : " & ex.Message
        End Try
        Return q_str_retorno
    End Function
    '----------------------------------------------------------------------
    '----------------------------------------------------------------------

    Public Shared Function f_dttcnt_configContratos(ByVal p_str_filtro As String, ByVal p_str_orden As String,
                                                 ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        ' Returns rows from the select procedure. Filter, order and field list are passed as
        ' strings to the procedure.
        Dim q_dst_Table As New DataSet
        Dim q_cmd_comando As Data.Common.DbCommand
        Dim q_con_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database
        q_con_conexion = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' An empty eid uses the unscoped procedure. Otherwise the _m variant is called and
        ' receives @p_eid.
        If p_str_eid = "" Then
            q_cmd_comando = q_con_conexion.GetSqlStringCommand("sel_cnt_configContratos")
        Else
            q_cmd_comando = q_con_conexion.GetSqlStringCommand("sel_cnt_configContratos_m")
            q_con_conexion.AddInParameter(q_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        q_cmd_comando.CommandType = CommandType.StoredProcedure

        ' Empty filter, order or field strings are not sent as parameters at all, rather than sent
        ' as empty values.
        If p_str_filtro <> "" Then q_con_conexion.AddInParameter(q_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then q_con_conexion.AddInParameter(q_cmd_comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then q_con_conexion.AddInParameter(q_cmd_comando, "@p_campos", DbType.String, p_str_campos)

        Try
            q_dst_Table = q_con_conexion.ExecuteDataSet(q_cmd_comando)
            ' The table is renamed to cnt_configContrato so callers and bindings can find it under
            ' a fixed name.
            q_dst_Table.Tables(0).TableName = "cnt_configContrato"
            Return q_dst_Table.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcnt_configContratos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the list from the lis_ procedures, choosing the eid-scoped _m variant the same way
    ''' as f_dttcnt_configContratos.
    ''' </summary>
    Public Shared Function f_dttListacnt_configContratos(ByVal p_str_eid As String) As DataTable
        Dim q_dst_Table As New DataSet
        Dim q_cmd_comando As Data.Common.DbCommand
        Dim q_con_conexion As Microsoft.Practices.EnterpriseLibrary.Data.Database
        q_con_conexion = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            q_cmd_comando = q_con_conexion.GetSqlStringCommand("lis_cnt_configContratos")
        Else
            q_cmd_comando = q_con_conexion.GetSqlStringCommand("lis_cnt_configContratos_m")
            q_con_conexion.AddInParameter(q_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        q_cmd_comando.CommandType = CommandType.StoredProcedure

        Try
            q_dst_Table = q_con_conexion.ExecuteDataSet(q_cmd_comando)
            q_dst_Table.Tables(0).TableName = "cnt_configContrato"
            Return q_dst_Table.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacnt_configContratos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the three _aux display strings for the current a_int_id. It needs a loaded or inserted
    ''' id, and with the default 0 the procedure is queried for id 0.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim q_cmd_Comando As Data.Common.DbCommand
        Dim q_dst_resultado As New DataSet

        q_cmd_Comando = m_db.GetSqlStringCommand("reg_cnt_configContrato_aux")
        q_cmd_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(q_cmd_Comando, "@p_id", DbType.Int32, a_int_id)

        Try
            q_dst_resultado = m_db.ExecuteDataSet(q_cmd_Comando)
            ' The strings are copied only when the result is exactly one table with exactly one
            ' row. Any other shape leaves the _aux fields unchanged without raising an error.
            If q_dst_resultado.Tables.Count = 1 AndAlso q_dst_resultado.Tables(0).Rows.Count = 1 Then
                ' COLUMNAS DE apoyo
                a_str_contratoEquipo_aux = q_dst_resultado.Tables(0).Rows(0)("contratoEquipo")
                a_str_catalogo_tempario_aux = q_dst_resultado.Tables(0).Rows(0)("catalogo_tempario")
                a_str_tercero_proveedor_aux = q_dst_resultado.Tables(0).Rows(0)("tercero_proveedor")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
