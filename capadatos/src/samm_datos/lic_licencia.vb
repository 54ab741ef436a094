' Maps a licence record and its related parameter and auxiliary rows to stored procedures through
' the Enterprise Library Database object. Each instance keeps two copies of every column: public
' a_ fields that callers read and edit, and private m_ fields holding what the loading constructor
' read, so that f_strActualizar sends only the columns whose a_ value now differs. One of the two
' constructors must run first because it creates the Database in m_db that the instance methods
' use, and m_db is marked NonSerialized, so it is Nothing again after deserialization. Shared
' functions open their own connection and need no instance. Read methods rethrow errors with the
' method name prepended, while write methods catch them and return the message text instead.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Serializable so instances can be copied between tiers or stored in session. Only the field
''' values travel; the Database object does not, and of the instance methods only f_strInsertar
''' rebuilds it when it is missing.
''' </summary>
<Serializable()> Public Class lic_licencia

    'atributos
    Public a_int_id As Int32 = 0
    Public a_bol_active As Boolean = True
    Public a_str_licencia As String = ""
    Public a_str_licencia_codigo As String = ""
    Public a_str_serial As String = ""
    Public a_str_clave As String = ""
    Public a_dat_fechaInicio_ff As Date = #1/1/1900#
    Public a_dat_fechaFin_ff As Date = #1/1/1900#
    Public a_int_id_tercero As Int32 = 0
    Public a_str_tercero_aux As String = ""
    Public a_int_id_catalogo As Int32 = 0
    Public a_str_catalogo_aux As String = ""
    '/////////////////////////////////

    Dim m_int_id As Int32 = 0
    Dim m_bol_active As Boolean = True
    Dim m_str_licencia As String = ""
    Dim m_str_licencia_codigo As String = ""
    Dim m_str_serial As String = ""
    Dim m_str_clave As String = ""
    Dim m_dat_fechaInicio_ff As Date = #1/1/1900#
    Dim m_dat_fechaFin_ff As Date = #1/1/1900#
    Dim m_int_id_tercero As Int32 = 0
    Dim m_str_tercero_aux As String = ""
    Dim m_int_id_catalogo As Int32 = 0
    Dim m_str_catalogo_aux As String = ""

    'se adicionó esto
    Dim m_str_uid As String = ""
    Dim m_str_eid As String = ""
    ''' <summary>
    ''' User id supplied to either constructor. It is sent as the modifying user by every instance
    ''' write, and f_strInsertar also sends it as the creating user.
    ''' </summary>
    Dim m_int_id_usuario_modifico As Int32 = 0

    '/////////////////////////////////

    <NonSerialized()>
    Dim m_db As Database

    ''' <summary>
    ''' Runs _empresasXApp with p_str_apps passed through unchanged and returns the first result
    ''' table. Errors during execution are rethrown with the method name prepended. Errors while
    ''' creating the connection or the command happen before the Try and surface unwrapped.
    ''' </summary>
    Shared Function f_dtt_listarEmpresasXApp(p_str_apps As String) As DataTable
        '-----------------------------------------
        ' retorna los datos de las empresas que tiene una app
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As DbCommand
        Dim db As Database

        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' GetSqlStringCommand only builds the command object. Setting CommandType to
        ' StoredProcedure on the next line makes the text be executed as a procedure name.
        dbc_Comando = db.GetSqlStringCommand("_empresasXApp")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        db.AddInParameter(dbc_Comando, "@p_apps", DbType.String, p_str_apps)

        Try
            dts_Datos = db.ExecuteDataSet(dbc_Comando)
            Return dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_listarEmpresasXApp: " & ex.Message)
        End Try

    End Function

    Public Function f_str_getUid() As String
        '-----------------------------------------
        'Retorna el valor del campo uid
        '-----------------------------------------
        Return m_str_uid
    End Function

    Public Function f_str_getEid() As String
        '-----------------------------------------
        'Retorna el valor del campo eid
        '-----------------------------------------
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Int32
        '-----------------------------------------
        'Retorna el valor del campo id_usuario_modifico
        '-----------------------------------------
        Return m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Builds an empty instance: every a_ and m_ field keeps its initial value, so a_int_id is 0
    ''' and the dates are 1/1/1900. Use this form before filling the a_ fields and calling
    ''' f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
        '-----------------------------------------
        'Constructor de la clase cargando datos por defecto
        '-----------------------------------------

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub


    ''' <summary>
    ''' Loads the licence whose id is p_id through reg_lic_licencia and copies each non-null column
    ''' into both the a_ and m_ fields. If the procedure returns no row, no error is raised and the
    ''' object keeps its initial values with a_int_id = 0, so callers must check the id themselves.
    ''' </summary>
    Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Int32)
        '-----------------------------------------
        'Constructor de la clase cargando datos de la base de datos
        '-----------------------------------------

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' The CType requires the Database to return a SqlClient reader, which ties this
        ' constructor to SQL Server.
        Dim dtr_Datos As SqlClient.SqlDataReader = Nothing
        Dim dbc_Comando As DbCommand = m_db.GetSqlStringCommand("reg_lic_licencia")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        ' Set before the query runs, so the user id is kept even on a path that later throws.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbc_Comando, "@p_id", DbType.Int32, p_id)


        Try
            dtr_Datos = CType(m_db.ExecuteReader(dbc_Comando), SqlClient.SqlDataReader)
            ' Only the first row is read; any further rows are ignored.
            If dtr_Datos.Read() Then
                ' A column holding DBNull is detected by the runtime type name and skipped,
                ' leaving both copies at their initial value. For example, a null fechaFin_ff
                ' leaves a_dat_fechaFin_ff and m_dat_fechaFin_ff both at 1/1/1900, so
                ' f_strActualizar will not see a change there.
                If dtr_Datos.Item("id").GetType().ToString() <> "System.DBNull" Then
                    ' Assigning the same value to a_ and then to m_ makes the two copies start
                    ' equal. An immediate f_strActualizar therefore sends only the id and the
                    ' user.
                    a_int_id = dtr_Datos.Item("id")
                    m_int_id = a_int_id
                End If
                ' uid and eid go only to their private fields because they have no public a_
                ' counterpart.
                If dtr_Datos.Item("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = dtr_Datos.Item("uid")
                If dtr_Datos.Item("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = dtr_Datos.Item("eid")
                If dtr_Datos.Item("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = dtr_Datos.Item("active")
                    m_bol_active = a_bol_active
                End If
                If dtr_Datos.Item("licencia").GetType().ToString() <> "System.DBNull" Then
                    a_str_licencia = dtr_Datos.Item("licencia")
                    m_str_licencia = a_str_licencia
                End If
                If dtr_Datos.Item("licencia_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_licencia_codigo = dtr_Datos.Item("licencia_codigo")
                    m_str_licencia_codigo = a_str_licencia_codigo
                End If
                If dtr_Datos.Item("serial").GetType().ToString() <> "System.DBNull" Then
                    a_str_serial = dtr_Datos.Item("serial")
                    m_str_serial = a_str_serial
                End If
                If dtr_Datos.Item("clave").GetType().ToString() <> "System.DBNull" Then
                    a_str_clave = dtr_Datos.Item("clave")
                    m_str_clave = a_str_clave
                End If
                If dtr_Datos.Item("fechaInicio_ff").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fechaInicio_ff = dtr_Datos.Item("fechaInicio_ff")
                    m_dat_fechaInicio_ff = a_dat_fechaInicio_ff
                End If
                If dtr_Datos.Item("fechaFin_ff").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fechaFin_ff = dtr_Datos.Item("fechaFin_ff")
                    m_dat_fechaFin_ff = a_dat_fechaFin_ff
                End If
                If dtr_Datos.Item("id_tercero").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_tercero = dtr_Datos.Item("id_tercero")
                    m_int_id_tercero = a_int_id_tercero
                End If
                ' tercero_aux and catalogo_aux are not part of this row. They stay empty until
                ' f_str_enlazarAuxiliares is called.
                If dtr_Datos.Item("id_catalogo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_catalogo = dtr_Datos.Item("id_catalogo")
                    m_int_id_catalogo = a_int_id_catalogo
                End If

            End If

        Catch ex As Exception
            ' Closes the reader before rethrowing. The Finally block runs too, and its IsClosed
            ' check stops a second Close.
            If dtr_Datos IsNot Nothing Then If Not dtr_Datos.IsClosed Then dtr_Datos.Close()
            ' The wrapped message starts with the class name, for example "lic_licencia- New   : "
            ' followed by the original text. The original exception is not kept as the inner
            ' exception.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If dtr_Datos IsNot Nothing Then If Not dtr_Datos.IsClosed Then dtr_Datos.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Sends an update through upd_lic_licencia and returns an empty string on success or the
    ''' exception message on failure. The affected row count is stored but never checked, so an
    ''' update that matched no row still returns an empty string.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        '-----------------------------------------
        'Actualiza el registro en la base de datos
        '-----------------------------------------

        Dim int_res As Integer
        Dim str_mensaje As String = ""

        Dim dbc_Comando As DbCommand
        dbc_Comando = m_db.GetSqlStringCommand("upd_lic_licencia")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        ' The id and the modifying user are always sent. The other columns are added only when the
        ' a_ field differs from its m_ snapshot, so the procedure needs defaults for any parameter
        ' that can be left out.
        m_db.AddInParameter(dbc_Comando, "@p_id", DbType.Int32, a_int_id)
        ' For example, if the loaded serial was "A" and the caller set a_str_serial to "B", only
        ' @p_serial joins @p_id and the user. After the one-argument constructor, m_ still holds
        ' the initial values, so every a_ field set to something other than them is sent.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbc_Comando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_licencia <> m_str_licencia Then m_db.AddInParameter(dbc_Comando, "@p_licencia", DbType.String, a_str_licencia)
        If a_str_licencia_codigo <> m_str_licencia_codigo Then m_db.AddInParameter(dbc_Comando, "@p_licencia_codigo", DbType.String, a_str_licencia_codigo)
        If a_str_serial <> m_str_serial Then m_db.AddInParameter(dbc_Comando, "@p_serial", DbType.String, a_str_serial)
        If a_str_clave <> m_str_clave Then m_db.AddInParameter(dbc_Comando, "@p_clave", DbType.String, a_str_clave)
        If a_dat_fechaInicio_ff <> m_dat_fechaInicio_ff Then m_db.AddInParameter(dbc_Comando, "@p_fechaInicio_ff", DbType.DateTime, a_dat_fechaInicio_ff)
        If a_dat_fechaFin_ff <> m_dat_fechaFin_ff Then m_db.AddInParameter(dbc_Comando, "@p_fechaFin_ff", DbType.DateTime, a_dat_fechaFin_ff)
        If a_int_id_tercero <> m_int_id_tercero Then m_db.AddInParameter(dbc_Comando, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
        If a_int_id_catalogo <> m_int_id_catalogo Then m_db.AddInParameter(dbc_Comando, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        m_db.AddInParameter(dbc_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction, the command runs on that transaction's connection, and
            ' committing or rolling back stays with the caller. Without one, the Database opens
            ' and closes its own connection.
            If p_trn IsNot Nothing Then
                int_res = m_db.ExecuteNonQuery(dbc_Comando, p_trn)
            Else
                int_res = m_db.ExecuteNonQuery(dbc_Comando)
            End If

        Catch ex As Exception
            ' The raw exception message is returned without the method name, unlike f_strActivar.
            str_mensaje = ex.Message

        End Try

        Return str_mensaje

    End Function
    ''' <summary>
    ''' Inserts a new licence through ins_lic_licencia and writes the id it returns into a_int_id.
    ''' It first rebuilds m_db if it is Nothing, which covers a deserialized instance. The return
    ''' value is an empty string on success, "No se insertó el registro" when no row comes back, or
    ''' the exception message.
    ''' </summary>
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        '-----------------------------------------
        'Almacena un nuevo registro
        '-----------------------------------------
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim dr_res As SqlClient.SqlDataReader = Nothing

        Dim dbc_Comando As DbCommand = m_db.GetSqlStringCommand("ins_lic_licencia")
        Dim str_mensaje As String = ""

        ' uid and eid are stored on the instance before the call runs, so they stay set even if
        ' the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        dbc_Comando.CommandType = CommandType.StoredProcedure

        ' Every column is sent whether or not it was set. Unset fields go as empty strings, 0 or
        ' 1/1/1900. a_bol_active is not sent, so the new row's active value is decided by the
        ' procedure.
        m_db.AddInParameter(dbc_Comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbc_Comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbc_Comando, "@p_licencia", DbType.String, a_str_licencia)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_codigo", DbType.String, a_str_licencia_codigo)
        m_db.AddInParameter(dbc_Comando, "@p_serial", DbType.String, a_str_serial)
        m_db.AddInParameter(dbc_Comando, "@p_clave", DbType.String, a_str_clave)
        m_db.AddInParameter(dbc_Comando, "@p_fechaInicio_ff", DbType.DateTime, a_dat_fechaInicio_ff)
        m_db.AddInParameter(dbc_Comando, "@p_fechaFin_ff", DbType.DateTime, a_dat_fechaFin_ff)
        m_db.AddInParameter(dbc_Comando, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
        m_db.AddInParameter(dbc_Comando, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(dbc_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If p_trn IsNot Nothing Then
                ' Reads the insert's result as a reader, because the new id comes back as a result
                ' row rather than an output parameter.
                dr_res = CType(m_db.ExecuteReader(dbc_Comando, p_trn), SqlClient.SqlDataReader)
            Else
                dr_res = CType(m_db.ExecuteReader(dbc_Comando), SqlClient.SqlDataReader)
            End If

            ' The first row must contain a column named "id".
            If dr_res.Read Then
                ' Only a_int_id receives the new id; m_int_id and the other m_ fields stay at
                ' their initial values. A following f_strActualizar therefore targets the new row
                ' and resends every field that differs from those initial values.
                a_int_id = dr_res.Item("id")
            Else
                str_mensaje = "No se insertó el registro"
            End If

        Catch de As Exception
            ' Any failure, including the reader cast, becomes the returned message instead of an
            ' exception.
            str_mensaje = de.Message

        Finally
            ' The reader is closed whether the insert succeeded or not, which frees the connection
            ' the reader was holding.
            If dr_res IsNot Nothing Then
                If Not dr_res.IsClosed Then dr_res.Close()
            End If
        End Try

        Return str_mensaje

    End Function

    ''' <summary>
    ''' Sets the active flag of row a_int_id through act_lic_licencia. a_bol_active is always sent,
    ''' with no comparison to m_bol_active. The result is an empty string on success or
    ''' "lic_licencia - f_strActivar : " plus the exception message.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        '-----------------------------------------
        'Activa o Desactiva el registro
        'segun la propiedad a_bol_active
        '-----------------------------------------

        Dim int_res As Integer
        Dim str_mensaje As String = ""

        Dim dbc_Comando As DbCommand
        dbc_Comando = m_db.GetSqlStringCommand("act_lic_licencia")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_Comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbc_Comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                int_res = m_db.ExecuteNonQuery(dbc_Comando, p_trn)
            Else
                int_res = m_db.ExecuteNonQuery(dbc_Comando)
            End If

        Catch ex As Exception
            str_mensaje = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return str_mensaje

    End Function

    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and flag as strings and opens its own
    ''' connection. p_trn must be passed but may be Nothing, in which case the command runs without
    ''' a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Int32, p_trn As DbTransaction) As String
        '-----------------------------------------
        'Activa o Desactiva el registro
        'segun el parametro p_bol_active
        '-----------------------------------------

        Dim int_res As Integer
        Dim str_mensaje As String = ""

        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim dbc_Comando As DbCommand
        dbc_Comando = db.GetSqlStringCommand("act_lic_licencia")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        ' The string-to-Int32 conversion runs before the Try. A non-numeric id such as "abc"
        ' therefore throws to the caller instead of being returned as a message.
        db.AddInParameter(dbc_Comando, "@p_id", DbType.Int32, CType(p_int_id, Int32))
        ' Only the exact string "0" means inactive. "1", "false", "" or any other text all
        ' activate the row.
        db.AddInParameter(dbc_Comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                int_res = db.ExecuteNonQuery(dbc_Comando, p_trn)
            Else
                int_res = db.ExecuteNonQuery(dbc_Comando)
            End If

        Catch ex As Exception
            ' Unlike the instance version, the message carries no class name, only the method
            ' label.
            str_mensaje = " - f_strActivarXID : " + ex.Message
        End Try

        Return str_mensaje

    End Function

    Public Shared Function f_dttlic_licencias(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        '-----------------------------------------
        'Retorna un datatable con los datos de la BD
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As DbCommand
        Dim db As Database

        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' An empty eid chooses the procedure without the eid parameter, so the two cases call
        ' different procedures rather than one procedure with an optional argument.
        If p_str_eid = "" Then
            dbc_Comando = db.GetSqlStringCommand("sel_lic_licencias")
        Else
            dbc_Comando = db.GetSqlStringCommand("sel_lic_licencias_m")
            db.AddInParameter(dbc_Comando, "@p_eid", DbType.String, p_str_eid)
        End If


        dbc_Comando.CommandType = CommandType.StoredProcedure

        ' Filter, order and column list are passed as plain strings and only when not empty, so an
        ' empty argument leaves that parameter out and the procedure's default applies. How the
        ' procedure uses these strings is decided in the database.
        If p_str_filtro <> "" Then db.AddInParameter(dbc_Comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbc_Comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbc_Comando, "@p_campos", DbType.String, p_str_campos)

        Try
            dts_Datos = db.ExecuteDataSet(dbc_Comando)
            ' Renaming the first table gives callers a fixed name, for example when it is added to
            ' another DataSet or serialized.
            dts_Datos.Tables(0).TableName = "lic_licencia"
            Return dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttlic_licencias : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same eid-based choice between lis_lic_licencias and lis_lic_licencias_m as
    ''' f_dttlic_licencias, but with no filter, order or column arguments.
    ''' </summary>
    Shared Function f_dttListalic_licencias(p_str_eid As String) As DataTable
        '-----------------------------------------
        'Retorna un datatable con los datos de la BD
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As DbCommand
        Dim db As Database

        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            dbc_Comando = db.GetSqlStringCommand("lis_lic_licencias")
        Else
            dbc_Comando = db.GetSqlStringCommand("lis_lic_licencias_m")
            db.AddInParameter(dbc_Comando, "@p_eid", DbType.String, p_str_eid)
        End If


        dbc_Comando.CommandType = CommandType.StoredProcedure

        Try
            dts_Datos = db.ExecuteDataSet(dbc_Comando)
            dts_Datos.Tables(0).TableName = "lic_licencia"
            Return dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListalic_licencias : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills a_str_tercero_aux and a_str_catalogo_aux for the licence in a_int_id from
    ''' reg_lic_licencia_aux. It needs m_db, so it must be called on a constructed instance after
    ''' the id is known, for example after the loading constructor or after f_strInsertar.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        '-----------------------------------------
        'Busca, asigna los datos de los objetos relacionados
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As Common.DbCommand

        dbc_Comando = m_db.GetSqlStringCommand("reg_lic_licencia_aux")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_Comando, "@p_id", DbType.Int32, a_int_id)

        Try
            dts_Datos = m_db.ExecuteDataSet(dbc_Comando)
            ' The fields change only when exactly one table with exactly one row comes back. Any
            ' other shape leaves the previous values in place and raises no error.
            If dts_Datos.Tables.Count = 1 Then
                If dts_Datos.Tables(0).Rows.Count = 1 Then
                    ' A DBNull in "tercero" or "catalogo" cannot be converted to String. The
                    ' conversion error is caught and rethrown with the method label.
                    a_str_tercero_aux = dts_Datos.Tables(0).Rows(0).Item("tercero")
                    a_str_catalogo_aux = dts_Datos.Tables(0).Rows(0).Item("catalogo")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub

    Public Function f_dtt_licencia_parametros(p_str_eid As String) As DataTable
        '-----------------------------------------
        'Retorna un datatable con los parametros de la licencia
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As DbCommand


        If p_str_eid = "" Then
            dbc_Comando = m_db.GetSqlStringCommand("sel_lic_licencia_parametrosXlicencia")
        Else
            dbc_Comando = m_db.GetSqlStringCommand("sel_lic_licencia_parametrosXlicencia_m")
            m_db.AddInParameter(dbc_Comando, "@p_eid", DbType.String, p_str_eid)
        End If


        dbc_Comando.CommandType = CommandType.StoredProcedure

        ' The licence id comes from the instance, so the instance must already hold an id; with
        ' the initial value 0 the procedure is simply called with 0.
        m_db.AddInParameter(dbc_Comando, "@p_id_licencia", DbType.Int32, a_int_id)

        Try
            dts_Datos = m_db.ExecuteDataSet(dbc_Comando)
            dts_Datos.Tables(0).TableName = "lic_licencia"
            Return dts_Datos.Tables(0)
        Catch ex As Exception
            ' The label in this error message is "f_dttlicencia_parametro", not the method's own
            ' name, so search logs for that text.
            Throw New Exception(Me.GetType().Name + " - f_dttlicencia_parametro : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Calls ins_lic_licencia_aux with the given strings and returns the v_count value from the
    ''' result. It sends exactly the same procedure and parameters as
    ''' f_strInsertar_lic_licencia_aux, so the two methods behave the same. No instance field is
    ''' read except m_db.
    ''' </summary>
    Public Function f_strActualizar_lic_licencia_aux(p_str_uid As String, p_str_licencia As String, p_str_licencia_codigo As String, p_str_licencia_tercero_tercero As String, p_str_licencia_tercero_tercero_codigo As String, p_str_licencia_tercero_tercero_nit As String, p_str_licencia_tercero_tercero_nombreCorto As String, p_str_licencia_catalogo_catalogo As String, p_str_licencia_catalogo_catalogo_codigo As String) As String
        '-----------------------------------------
        'Actualiza el registro en la base de datos
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As DbCommand
        Dim str_res As String = ""

        dbc_Comando = m_db.GetSqlStringCommand("ins_lic_licencia_aux")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_Comando, "@p_licencia", DbType.String, p_str_licencia)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_codigo", DbType.String, p_str_licencia_codigo)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_tercero_tercero", DbType.String, p_str_licencia_tercero_tercero)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_tercero_tercero_codigo", DbType.String, p_str_licencia_tercero_tercero_codigo)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_tercero_tercero_nit", DbType.String, p_str_licencia_tercero_tercero_nit)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_tercero_tercero_nombreCorto", DbType.String, p_str_licencia_tercero_tercero_nombreCorto)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_catalogo_catalogo", DbType.String, p_str_licencia_catalogo_catalogo)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_catalogo_catalogo_codigo", DbType.String, p_str_licencia_catalogo_catalogo_codigo)

        Try

            dts_Datos = m_db.ExecuteDataSet(dbc_Comando)
            ' v_count is read from the first row of the last result set. For example, if the
            ' procedure returns two result sets, Tables(1).Rows(0) is used. With no result set or
            ' no rows the indexing throws, and that message is returned instead, so the returned
            ' string is either a count or an error text.
            str_res = dts_Datos.Tables(dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
            ' The DataSet is disposed only on the success path.
            dts_Datos.Dispose()

        Catch ex As Exception
            str_res = ex.Message
        End Try

        Return str_res

    End Function

    ''' <summary>
    ''' Identical to f_strActualizar_lic_licencia_aux: the same procedure, the same parameters and
    ''' the same v_count-or-message result.
    ''' </summary>
    Public Function f_strInsertar_lic_licencia_aux(p_str_uid As String, p_str_licencia As String, p_str_licencia_codigo As String, p_str_licencia_tercero_tercero As String, p_str_licencia_tercero_tercero_codigo As String, p_str_licencia_tercero_tercero_nit As String, p_str_licencia_tercero_tercero_nombreCorto As String, p_str_licencia_catalogo_catalogo As String, p_str_licencia_catalogo_catalogo_codigo As String) As String
        '-----------------------------------------
        'Inserta un registro directamente en la base de datos
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As DbCommand
        Dim str_res As String = ""

        dbc_Comando = m_db.GetSqlStringCommand("ins_lic_licencia_aux")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_Comando, "@p_licencia", DbType.String, p_str_licencia)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_codigo", DbType.String, p_str_licencia_codigo)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_tercero_tercero", DbType.String, p_str_licencia_tercero_tercero)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_tercero_tercero_codigo", DbType.String, p_str_licencia_tercero_tercero_codigo)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_tercero_tercero_nit", DbType.String, p_str_licencia_tercero_tercero_nit)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_tercero_tercero_nombreCorto", DbType.String, p_str_licencia_tercero_tercero_nombreCorto)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_catalogo_catalogo", DbType.String, p_str_licencia_catalogo_catalogo)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_catalogo_catalogo_codigo", DbType.String, p_str_licencia_catalogo_catalogo_codigo)

        Try

            dts_Datos = m_db.ExecuteDataSet(dbc_Comando)
            str_res = dts_Datos.Tables(dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
            dts_Datos.Dispose()

        Catch ex As Exception
            str_res = ex.Message
        End Try

        Return str_res

    End Function

    ''' <summary>
    ''' Writes one licence parameter row through ins_lic_licencia_parameter with every value taken
    ''' from the arguments, none from the instance. It returns v_count from the last result set or
    ''' the exception message, and sends exactly what f_strInsertar_lic_licencia_parametro sends.
    ''' </summary>
    Public Function f_strActualizar_lic_licencia_parametro(p_int_id As Int32, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Int32, p_int_id_usuario_creo As Int32, p_str_fechaCreacion As String, p_str_licencia_parametro As String, p_int_id_licencia As Int32, p_int_id_parametro As Int32, p_str_valor As String, p_bol_esParteSerial As Boolean) As String
        '-----------------------------------------
        'Actualiza el registro en la base de datos
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As DbCommand
        Dim str_res As String = ""

        dbc_Comando = m_db.GetSqlStringCommand("ins_lic_licencia_parametro")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_Comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_Comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc_Comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date is sent as a string, so its format must be one the procedure can
        ' convert.
        m_db.AddInParameter(dbc_Comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_parametro", DbType.String, p_str_licencia_parametro)
        m_db.AddInParameter(dbc_Comando, "@p_id_licencia", DbType.Int32, p_int_id_licencia)
        m_db.AddInParameter(dbc_Comando, "@p_id_parametro", DbType.Int32, p_int_id_parametro)
        m_db.AddInParameter(dbc_Comando, "@p_valor", DbType.String, p_str_valor)
        ' esParteSerial is passed as a boolean flag for the procedure to store with the parameter
        ' value.
        m_db.AddInParameter(dbc_Comando, "@p_esParteSerial", DbType.Boolean, p_bol_esParteSerial)


        Try

            dts_Datos = m_db.ExecuteDataSet(dbc_Comando)
            ' Same last-result-set rule as the other _aux writes. An empty result turns into the
            ' returned exception message.
            str_res = dts_Datos.Tables(dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
            dts_Datos.Dispose()

        Catch ex As Exception
            str_res = ex.Message
        End Try

        Return str_res

    End Function

    ''' <summary>
    ''' Same procedure, parameters and result as f_strActualizar_lic_licencia_parametro.
    ''' </summary>
    Public Function f_strInsertar_lic_licencia_parametro(p_int_id As Int32, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Int32, p_int_id_usuario_creo As Int32, p_str_fechaCreacion As String, p_str_licencia_parametro As String, p_int_id_licencia As Int32, p_int_id_parametro As Int32, p_str_valor As String, p_bol_esParteSerial As Boolean) As String
        '-----------------------------------------
        'Inserta un registro directamente en la base de datos
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As DbCommand
        Dim str_res As String = ""

        dbc_Comando = m_db.GetSqlStringCommand("ins_lic_licencia_parametro")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_Comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbc_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_Comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbc_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbc_Comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(dbc_Comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_parametro", DbType.String, p_str_licencia_parametro)
        m_db.AddInParameter(dbc_Comando, "@p_id_licencia", DbType.Int32, p_int_id_licencia)
        m_db.AddInParameter(dbc_Comando, "@p_id_parametro", DbType.Int32, p_int_id_parametro)
        m_db.AddInParameter(dbc_Comando, "@p_valor", DbType.String, p_str_valor)
        m_db.AddInParameter(dbc_Comando, "@p_esParteSerial", DbType.Boolean, p_bol_esParteSerial)

        Try

            dts_Datos = m_db.ExecuteDataSet(dbc_Comando)
            str_res = dts_Datos.Tables(dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
            dts_Datos.Dispose()

        Catch ex As Exception
            str_res = ex.Message
        End Try

        Return str_res

    End Function

    ''' <summary>
    ''' Calls ins_lic_licencia_parametro_aux with the uid and the licence and parameter names and
    ''' codes given as strings. It returns v_count from the first row of the last result set, or the
    ''' exception message. This is the same call as f_strInsertar_lic_licencia_parametro_aux.
    ''' </summary>
    Public Function f_strActualizar_lic_licencia_parametro_aux(p_str_uid As String, p_str_licencia_parametro_licencia_licencia As String, p_str_licencia_parametro_licencia_licencia_codigo As String, p_str_licencia_parametro_parametro_parametro As String, p_str_licencia_parametro_parametro_parametro_codigo As String) As String
        '-----------------------------------------
        'Actualiza el registro en la base de datos
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As DbCommand
        Dim str_res As String = ""

        dbc_Comando = m_db.GetSqlStringCommand("ins_lic_licencia_parametro_aux")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_parametro_licencia_licencia", DbType.String, p_str_licencia_parametro_licencia_licencia)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_parametro_licencia_licencia_codigo", DbType.String, p_str_licencia_parametro_licencia_licencia_codigo)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_parametro_parametro_parametro", DbType.String, p_str_licencia_parametro_parametro_parametro)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_parametro_parametro_parametro_codigo", DbType.String, p_str_licencia_parametro_parametro_parametro_codigo)

        Try

            dts_Datos = m_db.ExecuteDataSet(dbc_Comando)
            ' If the procedure ends with an empty result set, Rows(0) throws, and the error text
            ' becomes the return value.
            str_res = dts_Datos.Tables(dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
            dts_Datos.Dispose()

        Catch ex As Exception
            str_res = ex.Message
        End Try

        Return str_res

    End Function

    ''' <summary>
    ''' Same procedure, parameters and v_count-or-message result as
    ''' f_strActualizar_lic_licencia_parametro_aux.
    ''' </summary>
    Public Function f_strInsertar_lic_licencia_parametro_aux(p_str_uid As String, p_str_licencia_parametro_licencia_licencia As String, p_str_licencia_parametro_licencia_licencia_codigo As String, p_str_licencia_parametro_parametro_parametro As String, p_str_licencia_parametro_parametro_parametro_codigo As String) As String
        '-----------------------------------------
        'Inserta un registro directamente en la base de datos
        '-----------------------------------------

        Dim dts_Datos As New DataSet
        Dim dbc_Comando As DbCommand
        Dim str_res As String = ""

        dbc_Comando = m_db.GetSqlStringCommand("ins_lic_licencia_parametro_aux")
        dbc_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_parametro_licencia_licencia", DbType.String, p_str_licencia_parametro_licencia_licencia)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_parametro_licencia_licencia_codigo", DbType.String, p_str_licencia_parametro_licencia_licencia_codigo)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_parametro_parametro_parametro", DbType.String, p_str_licencia_parametro_parametro_parametro)
        m_db.AddInParameter(dbc_Comando, "@p_licencia_parametro_parametro_parametro_codigo", DbType.String, p_str_licencia_parametro_parametro_parametro_codigo)

        Try

            dts_Datos = m_db.ExecuteDataSet(dbc_Comando)
            ' The value is converted to String implicitly, so a numeric v_count comes back as its
            ' text form, such as "1".
            str_res = dts_Datos.Tables(dts_Datos.Tables.Count - 1).Rows(0).Item("v_count")
            dts_Datos.Dispose()

        Catch ex As Exception
            str_res = ex.Message
        End Try

        Return str_res

    End Function

End Class
End Namespace
