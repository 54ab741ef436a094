' Loads, inserts, updates and activates rows for one kind of report field through stored
' procedures, and runs lookup and list queries for those fields. The public a_ fields hold the
' values the caller edits. The private m_ fields keep the values as loaded by the id constructor,
' and f_strActualizar sends only the fields whose a_ value differs from its m_ copy. Instance
' methods share one Database object in m_db and re-create it when it is missing. The Shared
' methods each build their own Database and need no instance.
Imports capadatos.conexion
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
<Serializable> Public Class rep_campoReporte
    ''' <summary>
    ''' Editable values. The id constructor fills these and their m_ copies from the same row, so a
    ''' freshly loaded object has no pending changes until a caller assigns a different value here.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_campoReporte As String = ""
    Public a_str_campoReporte_codigo As String = ""
    Public a_int_id_reporte As Integer = 0
    Public a_str_reporte_aux As String = ""
    Public a_int_id_tipoCampoReporte As Integer = 0
    Public a_str_tipoCampoReporte_aux As String = ""
    Public a_str_tabla As String = ""
    Public a_str_valorDefecto As String = ""
    Public a_bol_esParametro As Boolean = True
    Public a_bol_esSerie As Boolean = False
    Public a_bol_parametroTotal As Boolean = True
    Public a_str_condicion As String = ""

    ''' <summary>
    ''' Holds the field's current value. The three-argument constructor stores a Date for date-type
    ''' fields and the raw string for every other type; the setter accepts any object.
    ''' </summary>
    Private a_valor As Object

    Public Sub setA_str_valor(p_obj As Object)
        a_valor = p_obj
    End Sub
    Public Function getA_str_valor() As Object
        Return a_valor
    End Function

    ''' <summary>
    ''' Only fecha is referenced, in the three-argument constructor; the numbers are compared
    ''' against a_int_id_tipoCampoReporte as loaded from the row.
    ''' </summary>
    Private Enum enu_tipoCampoReporte
        texto = 1
        numero = 2
        fecha = 3
        lista = 4
    End Enum

    ''' <summary>
    ''' Runs a lookup procedure against the given table and returns its first result set, reporting
    ''' the procedure's total row count through p_int_totalRows. The keyword and row limit are sent
    ''' only when they carry a value, so the procedure sees them as absent otherwise.
    ''' </summary>
    Public Shared Function f_obj_consultarCampoReporteValores(p_str_tabla As String, _
                                                       p_str_palabraClave As String, _
                                                       p_int_maximoRegistros As Integer, _
                                                       p_dtt_dependencias As DataTable, _
                                                       ByRef p_int_totalRows As Integer, _
                                                       p_int_idUsuario As Integer, _
                                                       p_str_eid As String, _
                                                      Optional p_str_spPersonalizado As String = "") As DataTable

        Dim db As Database = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim dbCommand As DbCommand
        Dim tbsDatos As DataSet = New DataSet()
        Dim dttDatos As DataTable
        ' A blank, whitespace-only or Nothing custom name falls back to the default procedure
        ' name; any other text is used as the procedure name as given.
        Dim l_str_storePdure = If(String.IsNullOrWhiteSpace(p_str_spPersonalizado), "_GetBasicEntityInfo", p_str_spPersonalizado)
        Dim l_spr_strDependencies As System.Data.SqlClient.SqlParameter
        Dim l_spr_intTotalRows As System.Data.SqlClient.SqlParameter
        Dim l_bol_tieneKeyWord As Boolean = Not String.IsNullOrWhiteSpace(p_str_palabraClave)
        Dim l_dtt_dependencias = p_dtt_dependencias

        ' The structured parameter needs a table whose columns match typ_keyValue, so when the
        ' caller passes Nothing an empty two-column Key/Value table is sent in its place rather
        ' than a null value.
        If l_dtt_dependencias Is Nothing Then
            l_dtt_dependencias = New DataTable
            l_dtt_dependencias.Columns.Add("Key", GetType(String))
            l_dtt_dependencias.Columns.Add("Value", GetType(String))
        End If

        ' GetSqlStringCommand only wraps the name; setting CommandType to StoredProcedure on the
        ' next line is what makes the name run as a procedure.
        dbCommand = db.GetSqlStringCommand(l_str_storePdure)
        dbCommand.CommandType = CommandType.StoredProcedure
        db.AddInParameter(dbCommand, "@TableName", DbType.String, p_str_tabla)

        If Not String.IsNullOrWhiteSpace(p_str_palabraClave) Then db.AddInParameter(dbCommand, "@KeyWord", DbType.String, p_str_palabraClave)

        ' The table-valued parameter is built as a SqlParameter directly, because the generic
        ' AddInParameter helper takes no TypeName for a structured type.
        l_spr_strDependencies = New System.Data.SqlClient.SqlParameter("@Dependencies", SqlDbType.Structured)
        l_spr_strDependencies.TypeName = "typ_keyValue"
        l_spr_strDependencies.Value = l_dtt_dependencias
        dbCommand.Parameters.Add(l_spr_strDependencies)

        ' A limit of zero or less sends no @NumRows parameter at all, e.g. 0 means the procedure's
        ' own default applies while 50 sends 50.
        If p_int_maximoRegistros > 0 Then db.AddInParameter(dbCommand, "@NumRows", DbType.Int32, p_int_maximoRegistros)
        db.AddInParameter(dbCommand, "@IdUser", DbType.Int32, p_int_idUsuario)
        db.AddInParameter(dbCommand, "@Eid", DbType.String, p_str_eid)

        ' The output parameter is added last and read only after ExecuteDataSet has consumed every
        ' result set, which is when ADO.NET fills output values.
        l_spr_intTotalRows = New System.Data.SqlClient.SqlParameter("@TotalRows_output", SqlDbType.Int)
        l_spr_intTotalRows.Direction = ParameterDirection.Output
        dbCommand.Parameters.Add(l_spr_intTotalRows)

        Try
            tbsDatos = db.ExecuteDataSet(dbCommand)
            ' A procedure that returns no result set yields an empty DataTable instead of an index
            ' error.
            If tbsDatos.Tables.Count > 0 Then
                dttDatos = tbsDatos.Tables(0)
            Else
                dttDatos = New DataTable
            End If

            ' A total the procedure never set comes back as DBNull and is reported as 0.
            If dbCommand.Parameters("@TotalRows_output").Value Is DBNull.Value Then
                p_int_totalRows = 0
            Else
                p_int_totalRows = Convert.ToInt32(dbCommand.Parameters("@TotalRows_output").Value)
            End If

            Return dttDatos
        Catch ex As Exception
            ' Any failure, including from execution or conversion, is rethrown as a plain
            ' Exception carrying only the method name and the original message; the original
            ' exception type is not kept.
            Throw New Exception("f_obj_consultarCampoReporteValores : " & ex.Message())
        End Try
    End Function

#Region "property get"
    ''' <summary>
    ''' Set from the loaded row by the id constructor and from the arguments of f_strInsertar; read
    ''' through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    ''' <summary>
    ''' The user id given to every constructor; it is sent as the modifying user on update,
    ''' activation and insert, and also as the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
#End Region

    ''' <summary>
    ''' Snapshot of the values as loaded from the database. f_strActualizar compares each a_ field
    ''' with its m_ copy; no method shown here refreshes these after an update or insert.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_campoReporte As String = ""
    Private m_str_campoReporte_codigo As String = ""
    Private m_int_id_reporte As Integer = 0
    Private m_str_reporte_aux As String = ""
    Private m_int_id_tipoCampoReporte As Integer = 0
    Private m_str_tipoCampoReporte_aux As String = ""
    Private m_str_tabla As String = ""
    Private m_str_valorDefecto As String = ""
    Private m_bol_esParametro As Boolean = True
    Private m_bol_esSerie As Boolean = False
    Private m_bol_parametroTotal As Boolean = True
    Private m_str_condicion As String = ""
    ''' <summary>
    ''' After deserialization this member is Nothing. Each instance method re-creates it when it
    ''' is Nothing.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

    ''' <summary>
    ''' Creates an empty object with default values and no database read. Since a_ and m_ start
    ''' equal, a later f_strActualizar on it sends only fields changed from those defaults.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record first and then sets the value, so the type check below sees the loaded type
    ''' id.
    ''' </summary>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer, p_str_valor As String)
        Me.New(p_id, p_int_idUsuarioModifico)

        If a_int_id_tipoCampoReporte = enu_tipoCampoReporte.fecha Then
            ' Date values are expected as day/month/year text: the third slash-separated piece is
            ' passed as the year, the second as the month and the first as the day. Text with
            ' fewer than three pieces throws an index error, and pieces that do not convert to
            ' numbers throw a conversion error.
            a_valor = New Date(p_str_valor.Split("/")(2), p_str_valor.Split("/")(1), p_str_valor.Split("/")(0))
        Else
            a_valor = p_str_valor
        End If
    End Sub

    ''' <summary>
    ''' Reads one record by id into both the a_ fields and their m_ copies. If the procedure returns
    ''' no row, every field keeps its default and no error is raised.
    ''' </summary>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim l_drd_reader As SqlClient.SqlDataReader = Nothing
        Dim l_dbc_command As DbCommand

        l_dbc_command = m_db.GetSqlStringCommand("reg_rep_campoReporte")
        l_dbc_command.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_dbc_command, "@p_id", DbType.Int32, p_id)

        Try
            l_drd_reader = m_db.ExecuteReader(l_dbc_command)
            If l_drd_reader.Read Then

                ' Each column is copied only when it is not DBNull, so null columns leave the
                ' field default in place; the same check repeats for every column below.
                If l_drd_reader("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = l_drd_reader("id")
                    m_int_id = a_int_id
                End If

                If l_drd_reader("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = l_drd_reader("uid")
                End If

                If l_drd_reader("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = l_drd_reader("eid")
                End If

                If l_drd_reader("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = l_drd_reader("active")
                    m_bol_active = a_bol_active
                End If

                If l_drd_reader("campoReporte").GetType.ToString <> "System.DBNull" Then
                    a_str_campoReporte = l_drd_reader("campoReporte")
                    m_str_campoReporte = a_str_campoReporte
                End If

                If l_drd_reader("campoReporte_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_campoReporte_codigo = l_drd_reader("campoReporte_codigo")
                    m_str_campoReporte_codigo = a_str_campoReporte_codigo
                End If

                If l_drd_reader("id_reporte").GetType.ToString <> "System.DBNull" Then
                    a_int_id_reporte = l_drd_reader("id_reporte")
                    m_int_id_reporte = a_int_id_reporte
                End If

                If l_drd_reader("id_tipoCampoReporte").GetType.ToString <> "System.DBNull" Then
                    a_int_id_tipoCampoReporte = l_drd_reader("id_tipoCampoReporte")
                    m_int_id_tipoCampoReporte = a_int_id_tipoCampoReporte
                End If

                If l_drd_reader("tabla").GetType.ToString <> "System.DBNull" Then
                    a_str_tabla = l_drd_reader("tabla")
                    m_str_tabla = a_str_tabla
                End If

                If l_drd_reader("valorDefecto").GetType.ToString <> "System.DBNull" Then
                    a_str_valorDefecto = l_drd_reader("valorDefecto")
                    m_str_valorDefecto = a_str_valorDefecto
                End If

                If l_drd_reader("esParametro").GetType.ToString <> "System.DBNull" Then
                    a_bol_esParametro = l_drd_reader("esParametro")
                    m_bol_esParametro = a_bol_esParametro
                End If

                If l_drd_reader("esSerie").GetType.ToString <> "System.DBNull" Then
                    a_bol_esSerie = l_drd_reader("esSerie")
                    m_bol_esSerie = a_bol_esSerie
                End If

                If l_drd_reader("parametroTotal").GetType.ToString <> "System.DBNull" Then
                    a_bol_parametroTotal = l_drd_reader("parametroTotal")
                    m_bol_parametroTotal = a_bol_parametroTotal
                End If

                If l_drd_reader("condicion").GetType.ToString <> "System.DBNull" Then
                    a_str_condicion = l_drd_reader("condicion")
                    m_str_condicion = a_str_condicion
                End If

            End If
        Catch ex As Exception
            ' The reader is closed here before rethrowing, and the Finally block checks IsClosed
            ' so it does not close it a second time.
            If Not l_drd_reader Is Nothing Then If Not l_drd_reader.IsClosed Then l_drd_reader.Close()
            ' The rethrown exception keeps only the type name and the original message.
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)

        Finally
            If Not l_drd_reader Is Nothing Then
                If Not l_drd_reader.IsClosed Then l_drd_reader.Close()
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim l_str_msg As String = ""
        Dim l_dbc_command As DbCommand
        Dim l_int_filasAfectadas As Integer

        l_dbc_command = m_db.GetSqlStringCommand("upd_rep_campoReporte")
        l_dbc_command.CommandType = CommandType.StoredProcedure

        ' The id and the modifying user are always sent; every other parameter depends on a change
        ' being detected.
        m_db.AddInParameter(l_dbc_command, "@p_id", DbType.Int32, a_int_id)

        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(l_dbc_command, "@p_active", DbType.Boolean, a_bol_active)
        End If

        If a_str_campoReporte <> m_str_campoReporte Then
            m_db.AddInParameter(l_dbc_command, "@p_campoReporte", DbType.String, a_str_campoReporte)
        End If

        If a_str_campoReporte_codigo <> m_str_campoReporte_codigo Then
            m_db.AddInParameter(l_dbc_command, "@p_campoReporte_codigo", DbType.String, a_str_campoReporte_codigo)
        End If

        If a_int_id_reporte <> m_int_id_reporte Then
            m_db.AddInParameter(l_dbc_command, "@p_id_reporte", DbType.Int32, a_int_id_reporte)
        End If

        If a_int_id_tipoCampoReporte <> m_int_id_tipoCampoReporte Then
            m_db.AddInParameter(l_dbc_command, "@p_id_tipoCampoReporte", DbType.Int32, a_int_id_tipoCampoReporte)
        End If

        If a_str_tabla <> m_str_tabla Then
            m_db.AddInParameter(l_dbc_command, "@p_tabla", DbType.String, a_str_tabla)
        End If

        If a_str_valorDefecto <> m_str_valorDefecto Then
            m_db.AddInParameter(l_dbc_command, "@p_valorDefecto", DbType.String, a_str_valorDefecto)
        End If

        If a_bol_esParametro <> m_bol_esParametro Then
            m_db.AddInParameter(l_dbc_command, "@p_esParametro", DbType.Boolean, a_bol_esParametro)
        End If

        If a_bol_esSerie <> m_bol_esSerie Then
            m_db.AddInParameter(l_dbc_command, "@p_esSerie", DbType.Boolean, a_bol_esSerie)
        End If

        If a_bol_parametroTotal <> m_bol_parametroTotal Then
            m_db.AddInParameter(l_dbc_command, "@p_parametroTotal", DbType.Boolean, a_bol_parametroTotal)
        End If

        If a_str_condicion <> m_str_condicion Then
            m_db.AddInParameter(l_dbc_command, "@p_condicion", DbType.String, a_str_condicion)
        End If

        m_db.AddInParameter(l_dbc_command, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' With a transaction the command runs on that transaction's connection; otherwise it runs
        ' on its own connection. The affected-row count is not checked.
        Try
            If p_trn IsNot Nothing Then
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc_command, p_trn)
            Else
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc_command)
            End If
        Catch ex As Exception
            ' Returns an empty string on success and the exception message on failure; errors are
            ' not thrown to the caller.
            l_str_msg = ex.Message
        End Try

        Return l_str_msg
    End Function

    ''' <summary>
    ''' Inserts a new record from the a_ values and stores the returned id in a_int_id. The uid and
    ''' eid are kept on the instance before the call, so they remain set even if the insert fails.
    ''' </summary>
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim l_drd_reader As SqlClient.SqlDataReader = Nothing
        Dim l_dbc_command As DbCommand
        Dim l_str_msg As String = ""

        m_str_eid = p_str_eid

        m_str_uid = p_str_uid

        l_dbc_command = m_db.GetSqlStringCommand("ins_rep_campoReporte")
        l_dbc_command.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_command, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_dbc_command, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(l_dbc_command, "@p_campoReporte", DbType.String, a_str_campoReporte)
        m_db.AddInParameter(l_dbc_command, "@p_campoReporte_codigo", DbType.String, a_str_campoReporte_codigo)
        m_db.AddInParameter(l_dbc_command, "@p_id_reporte", DbType.Int32, a_int_id_reporte)
        m_db.AddInParameter(l_dbc_command, "@p_id_tipoCampoReporte", DbType.Int32, a_int_id_tipoCampoReporte)
        m_db.AddInParameter(l_dbc_command, "@p_tabla", DbType.String, a_str_tabla)
        m_db.AddInParameter(l_dbc_command, "@p_valorDefecto", DbType.String, a_str_valorDefecto)
        m_db.AddInParameter(l_dbc_command, "@p_esParametro", DbType.Boolean, a_bol_esParametro)
        m_db.AddInParameter(l_dbc_command, "@p_esSerie", DbType.Boolean, a_bol_esSerie)
        m_db.AddInParameter(l_dbc_command, "@p_parametroTotal", DbType.Boolean, a_bol_parametroTotal)
        m_db.AddInParameter(l_dbc_command, "@p_condicion", DbType.String, a_str_condicion)
        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(l_dbc_command, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_command, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                l_drd_reader = m_db.ExecuteReader(l_dbc_command, p_trn)
            Else
                l_drd_reader = m_db.ExecuteReader(l_dbc_command)
            End If

            ' The procedure is expected to return the new id in an "id" column of its first row;
            ' no row produces the fixed not-inserted message instead of an id.
            If l_drd_reader.Read Then
                a_int_id = l_drd_reader("id")
            Else
                l_str_msg = "No se insertó el registro"
            End If
        Catch ex As Exception
            ' Errors are returned as text, so callers must check for an empty string to know the
            ' insert succeeded.
            l_str_msg = ex.Message
        Finally
            If Not l_drd_reader Is Nothing Then
                If Not l_drd_reader.IsClosed Then l_drd_reader.Close()
            End If
        End Try

        Return l_str_msg
    End Function

    ''' <summary>
    ''' Sends the current a_bol_active for a_int_id unconditionally, unlike f_strActualizar, so it
    ''' writes the flag even when it matches the loaded value.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim l_str_msg As String = ""
        Dim l_dbc_command As DbCommand
        Dim l_intFilasAfectadas As Integer

        l_dbc_command = m_db.GetSqlStringCommand("act_rep_campoReporte")
        l_dbc_command.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_command, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_dbc_command, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_dbc_command, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                l_intFilasAfectadas = m_db.ExecuteNonQuery(l_dbc_command, p_trn)
            Else
                l_intFilasAfectadas = m_db.ExecuteNonQuery(l_dbc_command)
            End If
        Catch ex As Exception
            ' The returned message is prefixed with the type and method name; an empty string
            ' means success.
            l_str_msg = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try

        Return l_str_msg
    End Function

    ''' <summary>
    ''' Shared version of f_strActivar that takes the id and flag as text. CInt runs before the Try
    ''' block, so a non-numeric id throws to the caller instead of being returned as a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, _
                                           p_bol_active As String, _
                                           p_int_idUsuario As Integer, _
                                           p_trn As DbTransaction) As String
        Dim l_str_msg As String = ""
        Dim l_dbc_command As DbCommand
        Dim l_intFilasAfectadas As Integer
        Dim db As Database = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())

        l_dbc_command = db.GetSqlStringCommand("act_rep_campoReporte")
        l_dbc_command.CommandType = CommandType.StoredProcedure

        db.AddInParameter(l_dbc_command, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the text "0" deactivates; any other text, such as "1" or "false", is sent as True.
        db.AddInParameter(l_dbc_command, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(l_dbc_command, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                l_intFilasAfectadas = db.ExecuteNonQuery(l_dbc_command, p_trn)
            Else
                l_intFilasAfectadas = db.ExecuteNonQuery(l_dbc_command)
            End If
        Catch ex As Exception
            l_str_msg = " - f_strActivarXID : " & ex.Message
        End Try

        Return l_str_msg

    End Function

    ''' <summary>
    ''' Returns the selected rows as a table named "rep_campoReporte". Filter, order and column list
    ''' are sent only when not empty.
    ''' </summary>
    Public Shared Function f_dttrep_campoReportes(p_str_filtro As String, _
                                                  p_str_orden As String, _
                                                  p_str_campos As String, _
                                                  p_str_eid As String) As DataTable
        Dim l_dst_dataset As DataSet = New DataSet()
        Dim l_dbc_command As DbCommand
        Dim db As Database = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())

        ' In VB an empty string and Nothing compare equal here, so both choose the procedure
        ' without the eid parameter; any other eid chooses the _m procedure and passes it.
        If p_str_eid = "" Then
            l_dbc_command = db.GetSqlStringCommand("sel_rep_campoReportes")
        Else
            l_dbc_command = db.GetSqlStringCommand("sel_rep_campoReportes_m")
            db.AddInParameter(l_dbc_command, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_command.CommandType = CommandType.StoredProcedure

        If Not p_str_filtro = "" Then db.AddInParameter(l_dbc_command, "@p_filtro", DbType.String, p_str_filtro)
        If Not p_str_orden = "" Then db.AddInParameter(l_dbc_command, "@p_orden", DbType.String, p_str_orden)
        If Not p_str_campos = "" Then db.AddInParameter(l_dbc_command, "@p_campos", DbType.String, p_str_campos)

        Try
            l_dst_dataset = db.ExecuteDataSet(l_dbc_command)
            ' A procedure that returns no table makes Tables(0) fail, and that error is rethrown
            ' with the method name prefix.
            l_dst_dataset.Tables(0).TableName = "rep_campoReporte"
            Return l_dst_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttrep_campoReportes : " & ex.Message)
        End Try
    End Function

    Public Shared Function f_dttListarep_campoReportes(p_str_eid As String) As DataTable
        Dim l_dst_dataset As DataSet = New DataSet()
        Dim db As Database = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim l_dbc_command As DbCommand

        If p_str_eid = "" Then
            l_dbc_command = db.GetSqlStringCommand("lis_rep_campoReportes")
        Else
            l_dbc_command = db.GetSqlStringCommand("lis_rep_campoReportes_m")
            db.AddInParameter(l_dbc_command, "@p_eid", DbType.String, p_str_eid)
        End If

        l_dbc_command.CommandType = CommandType.StoredProcedure
        Try
            l_dst_dataset = db.ExecuteDataSet(l_dbc_command)
            l_dst_dataset.Tables(0).TableName = "rep_campoReporte"
            Return l_dst_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListarep_campoReportes : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the two descriptive _aux fields for a_int_id from a lookup procedure, so it needs an
    ''' id already set by loading or inserting.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        If m_db Is Nothing Then m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim l_dst_dataSet As New DataSet
        Dim dbCommand As DbCommand

        dbCommand = m_db.GetSqlStringCommand("reg_rep_campoReporte_aux")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)

        Try
            l_dst_dataSet = m_db.ExecuteDataSet(dbCommand)
            ' The fields are set only when exactly one table with exactly one row comes back; any
            ' other shape leaves their current values unchanged.
            If l_dst_dataSet.Tables.Count = 1 Then
                If l_dst_dataSet.Tables(0).Rows.Count = 1 Then
                    Me.a_str_reporte_aux = l_dst_dataSet.Tables(0).Rows(0)("reporte")
                    Me.a_str_tipoCampoReporte_aux = l_dst_dataSet.Tables(0).Rows(0)("tipoCampoReporte")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the aux insert procedure with the given descriptive values and returns the "v_count"
    ''' value from the first row of the last result set as text.
    ''' </summary>
    Public Function f_strActualizar_rep_campoReporte_aux(p_str_uid As String, _
                                                         p_str_campoReporte As String, _
                                                         p_str_campoReporte_codigo As String, _
                                                         p_str_campoReporte_reporte_reporte As String, _
                                                         p_str_campoReporte_reporte_reporte_codigo As String, _
                                                         p_str_campoReporte_tipoCampoReporte_tipoCampoReporte As String, _
                                                         p_str_campoReporte_tipoCampoReporte_tipoCampoReporte_codigo As String
                                                         ) As String
        If m_db Is Nothing Then m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim l_dst_dataSet As New DataSet
        Dim l_str_msg As String = ""
        Dim dbCommand As DbCommand

        dbCommand = m_db.GetSqlStringCommand("ins_rep_campoReporte_aux")
        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbCommand, "@p_campoReporte", DbType.String, p_str_campoReporte)
        m_db.AddInParameter(dbCommand, "@p_campoReporte_codigo", DbType.String, p_str_campoReporte_codigo)
        m_db.AddInParameter(dbCommand, "@p_campoReporte_reporte_reporte", DbType.String, p_str_campoReporte_reporte_reporte)
        m_db.AddInParameter(dbCommand, "@p_campoReporte_reporte_reporte_codigo", DbType.String, p_str_campoReporte_reporte_reporte_codigo)
        m_db.AddInParameter(dbCommand, "@p_campoReporte_tipoCampoReporte_tipoCampoReporte", DbType.String, p_str_campoReporte_tipoCampoReporte_tipoCampoReporte)
        m_db.AddInParameter(dbCommand, "@p_campoReporte_tipoCampoReporte_tipoCampoReporte_codigo", DbType.String, p_str_campoReporte_tipoCampoReporte_tipoCampoReporte_codigo)

        Try
            l_dst_dataSet = m_db.ExecuteDataSet(dbCommand)

            ' The last table is used so that any earlier result sets from the procedure are
            ' skipped. A last table with no rows raises an error that becomes the returned
            ' message.
            l_str_msg = l_dst_dataSet.Tables(l_dst_dataSet.Tables.Count - 1).Rows(0)("v_count")

            l_dst_dataSet.Dispose()
        Catch ex As Exception
            ' On failure the exception message is returned, so the result is either the count text
            ' or error text, with no separate success flag.
            l_str_msg = ex.Message
        End Try

        Return l_str_msg
    End Function
    ''' <summary>
    ''' Runs the same aux insert procedure with the same parameters as
    ''' f_strActualizar_rep_campoReporte_aux and returns its "v_count" value in the same way.
    ''' </summary>
    Public Function f_strInsertar_rep_campoReporte_aux(p_str_uid As String, _
                                                       p_str_campoReporte As String, _
                                                       p_str_campoReporte_codigo As String, _
                                                       p_str_campoReporte_reporte_reporte As String, _
                                                       p_str_campoReporte_reporte_reporte_codigo As String, _
                                                       p_str_campoReporte_tipoCampoReporte_tipoCampoReporte As String, _
                                                       p_str_campoReporte_tipoCampoReporte_tipoCampoReporte_codigo As String
                                                       ) As String
        If m_db Is Nothing Then m_db = CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim l_dst_dataSet As New DataSet
        Dim l_str_msg As String = ""
        Dim dbCommand As DbCommand

        dbCommand = m_db.GetSqlStringCommand("ins_rep_campoReporte_aux")
        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbCommand, "@p_campoReporte", DbType.String, p_str_campoReporte)
        m_db.AddInParameter(dbCommand, "@p_campoReporte_codigo", DbType.String, p_str_campoReporte_codigo)
        m_db.AddInParameter(dbCommand, "@p_campoReporte_reporte_reporte", DbType.String, p_str_campoReporte_reporte_reporte)
        m_db.AddInParameter(dbCommand, "@p_campoReporte_reporte_reporte_codigo", DbType.String, p_str_campoReporte_reporte_reporte_codigo)
        m_db.AddInParameter(dbCommand, "@p_campoReporte_tipoCampoReporte_tipoCampoReporte", DbType.String, p_str_campoReporte_tipoCampoReporte_tipoCampoReporte)
        m_db.AddInParameter(dbCommand, "@p_campoReporte_tipoCampoReporte_tipoCampoReporte_codigo", DbType.String, p_str_campoReporte_tipoCampoReporte_tipoCampoReporte_codigo)

        Try
            l_dst_dataSet = m_db.ExecuteDataSet(dbCommand)

            ' As in the previous method, the count is read from the first row of the last result
            ' set. The DataSet is disposed only on this success path.
            l_str_msg = l_dst_dataSet.Tables(l_dst_dataSet.Tables.Count - 1).Rows(0)("v_count")

            l_dst_dataSet.Dispose()
        Catch ex As Exception
            l_str_msg = ex.Message
        End Try

        Return l_str_msg
    End Function
End Class

End Namespace
