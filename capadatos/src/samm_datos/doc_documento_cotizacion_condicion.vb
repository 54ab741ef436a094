' Maps one row that links a quotation document to a condition: it is loaded through a stored
' procedure, edits are tracked, and it is written back through insert, update and activate
' procedures using Enterprise Library Database commands. Public a_ fields hold the values callers
' edit, and private m_ fields keep the values read by the loading constructor, so the update sends
' only the fields where the two differ. Shared functions list rows and toggle activation without
' an instance. Two sync methods use one instance as a cursor inside a single transaction. Each one
' deactivates every existing link for a document or a condition, then reactivates or inserts one
' link per requested id. Write methods report failure as returned text, while the loading
' constructor, the list functions and the aux-link method throw wrapped exceptions.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
<Serializable()> _
Public Class doc_documento_cotizacion_condicion

    ''' <summary>
    ''' Public a_ fields are the editable values. The loading constructor copies each value it reads
    ''' into both the a_ field and its m_ twin, so a freshly loaded instance has no pending changes
    ''' for f_strActualizar.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_documento_cotizacion_condicion As String = ""
    Public a_bol_imprimir As Boolean = True
    Public a_int_id_opcionCondicion As Integer = 0
    ''' <summary>
    ''' The _aux strings are display texts for the linked records. Only f_str_enlazarAuxiliares
    ''' fills them, and no write method sends them.
    ''' </summary>
    Public a_str_opcionCondicion_aux As String = ""
    Public a_int_id_documento_cotizacion As Integer = 0
    Public a_str_documento_cotizacion_aux As String = ""
    Public a_int_id_condicion As Integer = 0
    Public a_str_condicion_aux As String = ""

    ''' <summary>
    ''' The m_ fields are the baseline for change detection. In the shown code only the loading
    ''' constructor sets them, so after a successful f_strActualizar they still hold the loaded
    ''' values, and a later call sends the same differences again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documento_cotizacion_condicion As String = ""
    Private m_bol_imprimir As Boolean = True
    Private m_int_id_opcionCondicion As Integer = 0
    Private m_str_opcionCondicion_aux As String = ""
    Private m_int_id_documento_cotizacion As Integer = 0
    Private m_str_documento_cotizacion_aux As String = ""
    Private m_int_id_condicion As Integer = 0
    Private m_str_condicion_aux As String = ""
    ''' <summary>
    ''' Set by the loading constructor or by f_strInsertar, and exposed only through the getters
    ''' below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id passed to every constructor. It is sent as the modifying user on update and
    ''' activate, and as both the creating and the modifying user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not serialized, so a deserialized instance has m_db = Nothing. f_strInsertar and the update,
    ''' activate, aux-link and sync methods recreate it when they find it empty.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

    Public Function f_str_getUid() As String
        f_str_getUid = m_str_uid
    End Function

    Public Function f_str_getEid() As String
        f_str_getEid = m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        f_int_getIdUsuarioModifico = m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Creates an instance for a new row: a_int_id stays 0 until f_strInsertar stores the id
    ''' returned by the insert procedure.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub


    ''' <summary>
    ''' Loads the row with id p_id. If the procedure returns no row, every field keeps its default
    ''' (id 0, active and imprimir True), so callers must check a_int_id to detect a missing record.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim lsdr_reader As SqlClient.SqlDataReader = Nothing

        Dim lcmd_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_cotizacion_condicion")
        ' The command text is the procedure name; setting CommandType to StoredProcedure makes the
        ' provider call it as a procedure rather than run it as SQL text.
        lcmd_comando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(lcmd_comando, "@p_id", DbType.Int32, p_id)
        Try
            ' Ejecuto el DbCommand obteniendo un DataReader.
            lsdr_reader = m_db.ExecuteReader(lcmd_comando)
            If lsdr_reader.Read Then

                ' Each column is copied only when its value is not DBNull, detected by the value's
                ' type name; a null column leaves the default. The column names containing a dot
                ' (documento.cotizacion_condicion, id_documento.cotizacion) must match the
                ' procedure's result exactly.
                If lsdr_reader("id").GetType.ToString <> "System.DBNull" Then a_int_id = lsdr_reader("id") : m_int_id = a_int_id
                If lsdr_reader("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = lsdr_reader("uid")
                If lsdr_reader("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = lsdr_reader("eid")
                If lsdr_reader("active").GetType.ToString <> "System.DBNull" Then a_bol_active = lsdr_reader("active") : m_bol_active = a_bol_active
                If lsdr_reader("documento.cotizacion_condicion").GetType.ToString <> "System.DBNull" Then a_str_documento_cotizacion_condicion = lsdr_reader("documento.cotizacion_condicion") : m_str_documento_cotizacion_condicion = a_str_documento_cotizacion_condicion
                If lsdr_reader("imprimir").GetType.ToString <> "System.DBNull" Then a_bol_imprimir = lsdr_reader("imprimir") : m_bol_imprimir = a_bol_imprimir
                If lsdr_reader("id_opcionCondicion").GetType.ToString <> "System.DBNull" Then a_int_id_opcionCondicion = lsdr_reader("id_opcionCondicion") : m_int_id_opcionCondicion = a_int_id_opcionCondicion
                If lsdr_reader("id_documento.cotizacion").GetType.ToString <> "System.DBNull" Then a_int_id_documento_cotizacion = lsdr_reader("id_documento.cotizacion") : m_int_id_documento_cotizacion = a_int_id_documento_cotizacion
                If lsdr_reader("id_condicion").GetType.ToString <> "System.DBNull" Then a_int_id_condicion = lsdr_reader("id_condicion") : m_int_id_condicion = a_int_id_condicion

            End If

        Catch lex_exception As Exception
            ' The reader is closed before the wrapped exception is thrown, and the IsClosed guard
            ' makes the second close in Finally do nothing.
            If Not lsdr_reader Is Nothing Then If Not lsdr_reader.IsClosed Then lsdr_reader.Close()
            ' The new exception keeps only the class name, a label and the original message, not
            ' the original exception object.
            Throw New System.Exception(Me.GetType.Name + "- New   : " + lex_exception.Message)

        Finally
            If Not lsdr_reader Is Nothing Then If Not lsdr_reader.IsClosed Then lsdr_reader.Close()
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lint_resultado_intcommand As Integer
        Dim lstr_resultado_strcommand As String = ""

        'sentencia sql
        Dim lcmd_comando As DbCommand = m_db.GetSqlStringCommand("upd_doc_documento_cotizacion_condicion")
        lcmd_comando.CommandType = CommandType.StoredProcedure


        'parametros y argumentos
        m_db.AddInParameter(lcmd_comando, "@p_id", DbType.Int32, a_int_id)
        ' For an instance made with the user-only constructor, both a_ and m_ start at the same
        ' defaults, so only the fields changed from those defaults are sent.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(lcmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_documento_cotizacion_condicion <> m_str_documento_cotizacion_condicion Then m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion", DbType.String, a_str_documento_cotizacion_condicion)
        If a_bol_imprimir <> m_bol_imprimir Then m_db.AddInParameter(lcmd_comando, "@p_imprimir", DbType.Boolean, a_bol_imprimir)
        If a_int_id_opcionCondicion <> m_int_id_opcionCondicion Then m_db.AddInParameter(lcmd_comando, "@p_id_opcionCondicion", DbType.Int32, a_int_id_opcionCondicion)
        If a_int_id_documento_cotizacion <> m_int_id_documento_cotizacion Then m_db.AddInParameter(lcmd_comando, "@p_id_documento_cotizacion", DbType.Int32, a_int_id_documento_cotizacion)
        If a_int_id_condicion <> m_int_id_condicion Then m_db.AddInParameter(lcmd_comando, "@p_id_condicion", DbType.Int32, a_int_id_condicion)

        m_db.AddInParameter(lcmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)


        ' Generamos la consulta
        Try
            ' With a transaction, the command runs on that transaction and its connection. Without
            ' one, the Database object opens and closes its own connection for the call.
            If p_trn IsNot Nothing Then
                lint_resultado_intcommand = m_db.ExecuteNonQuery(lcmd_comando, p_trn)
            Else
                lint_resultado_intcommand = m_db.ExecuteNonQuery(lcmd_comando)
            End If

        Catch lex_exception As Exception
            lstr_resultado_strcommand = lex_exception.Message
        End Try

        f_strActualizar = lstr_resultado_strcommand
    End Function

    ' Devuelve si id esta llenado, el código de error si es que lo hay si no hay error devuelve ""
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_sdr_reader As SqlClient.SqlDataReader = Nothing
        Dim lcmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_cotizacion_condicion")
        Dim lstr_resultado_strcommand As String = ""

        ' uid and eid are stored before the command runs, so they remain set on the instance even
        ' when the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        lcmd_comando.CommandType = CommandType.StoredProcedure

        'parametros y argumentos
        m_db.AddInParameter(lcmd_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(lcmd_comando, "@p_eid", DbType.String, m_str_eid)
        ' Every column value is sent from the a_ fields whether or not it changed. a_bol_active is
        ' not among the parameters.
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion", DbType.String, a_str_documento_cotizacion_condicion)
        m_db.AddInParameter(lcmd_comando, "@p_imprimir", DbType.Boolean, a_bol_imprimir)
        m_db.AddInParameter(lcmd_comando, "@p_id_opcionCondicion", DbType.Int32, a_int_id_opcionCondicion)
        m_db.AddInParameter(lcmd_comando, "@p_id_documento_cotizacion", DbType.Int32, a_int_id_documento_cotizacion)
        m_db.AddInParameter(lcmd_comando, "@p_id_condicion", DbType.Int32, a_int_id_condicion)

        ' The same user id fills both the creating and the modifying user parameters.
        m_db.AddInParameter(lcmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(lcmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If p_trn IsNot Nothing Then
                l_sdr_reader = m_db.ExecuteReader(lcmd_comando, p_trn)
            Else
                l_sdr_reader = m_db.ExecuteReader(lcmd_comando)
            End If
            ' The new id is read from the id column of the first result row and stored in
            ' a_int_id, so a following f_strActivar or f_strActualizar targets the inserted row.
            ' An empty result returns the fixed message and leaves a_int_id unchanged.
            If l_sdr_reader.Read Then
                a_int_id = l_sdr_reader("id")
            Else
                lstr_resultado_strcommand = "No se insertó el registro"
            End If
        Catch lex_exception As Exception
            lstr_resultado_strcommand = lex_exception.Message
        Finally
            If l_sdr_reader IsNot Nothing Then
                If Not l_sdr_reader.IsClosed Then l_sdr_reader.Close()
            End If
        End Try

        Return lstr_resultado_strcommand

    End Function
    ''' <summary>
    ''' Writes only the id, the active flag and the user through the activate procedure. It
    ''' therefore serves both to deactivate (a_bol_active False) and to reactivate (True) the row in
    ''' a_int_id, and any other edited a_ fields are not sent. Errors come back as text prefixed
    ''' with the class and method name, which the sync methods append to their result.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lint_resultado_intcommand As Integer
        Dim lstr_resultado_strcommand As String = ""

        'sentencia sql
        Dim lcmd_comando As DbCommand = m_db.GetSqlStringCommand("act_doc_documento_cotizacion_condicion")
        lcmd_comando.CommandType = CommandType.StoredProcedure


        'parametros y argumentos
        m_db.AddInParameter(lcmd_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(lcmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(lcmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        ' Generamos la consulta
        Try
            If p_trn IsNot Nothing Then
                lint_resultado_intcommand = m_db.ExecuteNonQuery(lcmd_comando, p_trn)
            Else
                lint_resultado_intcommand = m_db.ExecuteNonQuery(lcmd_comando)
            End If
        Catch lex_exception As Exception
            lstr_resultado_strcommand = Me.GetType.Name + " - f_strActivar : " + lex_exception.Message
        End Try

        f_strActivar = lstr_resultado_strcommand
    End Function

    ''' <summary>
    ''' Shared variant for callers that hold the id and flag as strings. CInt runs before the Try,
    ''' so a non-numeric id throws to the caller instead of being returned as text. p_trn must be
    ''' passed but may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim lint_resultado_intcommand As Integer
        Dim lstr_resultado_strcommand As String = ""

        ' A new Database object is built on every call. When p_trn is given, the command runs on
        ' the transaction's connection instead of a connection of its own.
        Dim ldb_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lcmd_comando As DbCommand = ldb_db.GetSqlStringCommand("act_doc_documento_cotizacion_condicion")
        lcmd_comando.CommandType = CommandType.StoredProcedure

        'asigna parametros que intervienen en el procedimiento
        ldb_db.AddInParameter(lcmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' The flag is False only for exactly "0"; any other string, including "" or "false",
        ' activates. Example: ("15", "0", 3, Nothing) deactivates row 15 as user 3.
        ldb_db.AddInParameter(lcmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        ldb_db.AddInParameter(lcmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                lint_resultado_intcommand = ldb_db.ExecuteNonQuery(lcmd_comando, p_trn)
            Else
                lint_resultado_intcommand = ldb_db.ExecuteNonQuery(lcmd_comando)
            End If
        Catch lex_exception As Exception
            lstr_resultado_strcommand = " - f_strActivarXID : " + lex_exception.Message
        End Try
        Return lstr_resultado_strcommand
    End Function

    Public Shared Function f_dttdoc_documento_cotizacion_condiciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim lds_dataset As New DataSet
        Dim lcmd_comando As DbCommand
        Dim ldb_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            lcmd_comando = ldb_db.GetSqlStringCommand("sel_doc_documento_cotizacion_condiciones")
        Else
            lcmd_comando = ldb_db.GetSqlStringCommand("sel_doc_documento_cotizacion_condiciones_m")
            ldb_db.AddInParameter(lcmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_comando.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then ldb_db.AddInParameter(lcmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then ldb_db.AddInParameter(lcmd_comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then ldb_db.AddInParameter(lcmd_comando, "@p_campos", DbType.String, p_str_campos)

        Try
            lds_dataset = ldb_db.ExecuteDataSet(lcmd_comando)
            ' The returned table is named doc_documento.cotizacion_condicion, with a dot, unlike
            ' the list function below; code that looks up tables by name must use this spelling.
            lds_dataset.Tables(0).TableName = "doc_documento.cotizacion_condicion"
            f_dttdoc_documento_cotizacion_condiciones = lds_dataset.Tables(0)
        Catch lex_exception As Exception
            ' Any failure is rethrown with the function label and the original message, including
            ' a result with no table at Tables(0).
            Throw New System.Exception("f_dttdoc_documento.cotizacion_condiciones : " + lex_exception.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same eid-based choice between the plain and _m procedures as the function above,
    ''' but sends no filter, order or field parameters. The table name uses underscores only.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_cotizacion_condiciones(ByVal p_str_eid As String) As DataTable
        Dim lds_dataset As New DataSet
        Dim lcmd_comando As DbCommand
        Dim ldb_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            lcmd_comando = ldb_db.GetSqlStringCommand("lis_doc_documento_cotizacion_condiciones")
        Else
            lcmd_comando = ldb_db.GetSqlStringCommand("lis_doc_documento_cotizacion_condiciones_m")
            ldb_db.AddInParameter(lcmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        lcmd_comando.CommandType = CommandType.StoredProcedure

        Try
            lds_dataset = ldb_db.ExecuteDataSet(lcmd_comando)
            lds_dataset.Tables(0).TableName = "doc_documento_cotizacion_condicion"
            f_dttListadoc_documento_cotizacion_condiciones = lds_dataset.Tables(0)
        Catch lex_exception As Exception
            Throw New System.Exception(" - f_dttListadoc_documento.cotizacion_condiciones : " + lex_exception.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the three _aux display strings for the row in a_int_id. They change only when the
    ''' procedure returns exactly one table with exactly one row; otherwise they keep their previous
    ''' values. A DBNull in any of the three columns fails the conversion to String and surfaces as
    ''' the wrapped exception.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lds_dataset As New DataSet
        Dim lcmd_comando As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_cotizacion_condicion_aux")
        lcmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(lcmd_comando, "@p_id", DbType.Int32, a_int_id)
        Try
            lds_dataset = m_db.ExecuteDataSet(lcmd_comando)
            If lds_dataset.Tables.Count = 1 Then
                If lds_dataset.Tables(0).Rows.Count = 1 Then
                    a_str_opcionCondicion_aux = lds_dataset.Tables(0).Rows(0).Item("opcionCondicion")
                    a_str_documento_cotizacion_aux = lds_dataset.Tables(0).Rows(0).Item("documento_cotizacion")
                    a_str_condicion_aux = lds_dataset.Tables(0).Rows(0).Item("condicion")
                End If
            End If
        Catch lex_exception As Exception
            Throw New System.Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + lex_exception.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the _aux insert procedure with the uid and the display and code texts for the option,
    ''' document and condition. It returns the v_count value as text, or the exception message on
    ''' any failure, including a result with no rows. Callers can tell a count from an error only by
    ''' the text's content.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_cotizacion_condicion_aux( _
                                                 ByVal p_str_uid As String, _
                                                 ByVal p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion As String, _
                                                 ByVal p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo As String, _
                                                 ByVal p_str_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion As String, _
                                                 ByVal p_str_documento_cotizacion_condicion_condicion_condicion As String, _
                                                 ByVal p_str_documento_cotizacion_condicion_condicion_condicion_codigo As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim lds_dataset As New DataSet
        Dim lstr_id As String = ""

        'sentencia sql
        Dim lcmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_cotizacion_condicion_aux")
        lcmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(lcmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion_opcionCondicion_opcionCondicion", DbType.String, p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion)
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo", DbType.String, p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo)
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion", DbType.String, p_str_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion)
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion_condicion_condicion", DbType.String, p_str_documento_cotizacion_condicion_condicion_condicion)
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion_condicion_condicion_codigo", DbType.String, p_str_documento_cotizacion_condicion_condicion_condicion_codigo)

        Try
            lds_dataset = m_db.ExecuteDataSet(lcmd_comando)
            ' Tables.Count - 1 picks the last result set, so any earlier result sets from the
            ' procedure are ignored.
            lstr_id = lds_dataset.Tables(lds_dataset.Tables.Count - 1).Rows(0).Item("v_count")
            lds_dataset.Dispose()
        Catch lex_exception As Exception
            lstr_id = lex_exception.Message
        End Try
        f_strActualizar_doc_documento_cotizacion_condicion_aux = lstr_id

    End Function

    ''' <summary>
    ''' Runs the same procedure with the same parameters as
    ''' f_strActualizar_doc_documento_cotizacion_condicion_aux and returns its result the same way.
    ''' It uses only its parameters, not the instance's a_ fields.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_cotizacion_condicion_aux( _
                                                ByVal p_str_uid As String, _
                                                ByVal p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion As String, _
                                                ByVal p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo As String, _
                                                ByVal p_str_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion As String, _
                                                ByVal p_str_documento_cotizacion_condicion_condicion_condicion As String, _
                                                ByVal p_str_documento_cotizacion_condicion_condicion_condicion_codigo As String) As String

        Dim lds_dataset As New DataSet
        Dim lstr_id As String = ""

        'sentencia sql
        Dim lcmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_cotizacion_condicion_aux")
        lcmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(lcmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion_opcionCondicion_opcionCondicion", DbType.String, p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion)
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo", DbType.String, p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo)
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion", DbType.String, p_str_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion)
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion_condicion_condicion", DbType.String, p_str_documento_cotizacion_condicion_condicion_condicion)
        m_db.AddInParameter(lcmd_comando, "@p_documento_cotizacion_condicion_condicion_condicion_codigo", DbType.String, p_str_documento_cotizacion_condicion_condicion_condicion_codigo)

        Try
            lds_dataset = m_db.ExecuteDataSet(lcmd_comando)
            lstr_id = lds_dataset.Tables(lds_dataset.Tables.Count - 1).Rows(0).Item("v_count")
            lds_dataset.Dispose()
        Catch lex_exception As Exception
            lstr_id = lex_exception.Message
        End Try
        f_strInsertar_doc_documento_cotizacion_condicion_aux = lstr_id

    End Function

    ''' <summary>
    ''' Makes the active links of document p_int_iddocumento_cotizacion match the condition ids in
    ''' condicion, inside one transaction on a connection opened here. Every existing link for the
    ''' document is first deactivated; then each requested id reactivates its existing row or, if
    ''' there is none, inserts a new row. Example: rows for conditions 1 and 2 with input {2, 3}
    ''' leave 1 inactive, 2 active and a new row for 3. An empty array leaves every row inactive.
    ''' The instance's a_ fields are overwritten along the way.
    ''' </summary>
    Public Function f_str_actualizarXdocumento_cotizacion(ByVal condicion() As Integer, ByVal p_int_iddocumento_cotizacion As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lcnx_conexion As DbConnection
        Dim ltrn_transaccion As DbTransaction
        Dim lstr_resultado As String = ""

        'Creamos conexion
        lcnx_conexion = m_db.CreateConnection
        Using lcnx_conexion
            'Abrimos conexión
            lcnx_conexion.Open()
            'Iniciamos transacción
            ltrn_transaccion = lcnx_conexion.BeginTransaction
            Try
                ' The listing runs through a separate Database call outside ltrn_transaccion and
                ' is read only once, so rows inserted during this call are not in it. A condition
                ' id that appears twice in the input and had no row before is inserted once for
                ' each occurrence.
                Dim ldt_documento_cotizacion_condicions As DataTable = doc_documento_cotizacion_condicion.f_dttdoc_documento_cotizacion_condiciones("[id_documento.cotizacion]=" & p_int_iddocumento_cotizacion, "", "id,[id_condicion],active", p_str_eid)

                'inactivar todos los atributos
                a_bol_active = False
                ' Every row is deactivated first, including rows that will be reactivated below;
                ' a_bol_active is set to False just above for all of these calls.
                For Each ldrw_documento_cotizacion_condicion As DataRow In ldt_documento_cotizacion_condicions.Rows
                    Me.a_int_id = ldrw_documento_cotizacion_condicion.Item("id")
                    ' f_strActivar and f_strInsertar report failures as text instead of throwing,
                    ' so their messages are appended to the result and never reach the Catch; the
                    ' transaction is committed only when every step succeeded, and rolled back
                    ' otherwise. The result is "" only when every step succeeded.
                    lstr_resultado += Me.f_strActivar(ltrn_transaccion)
                Next

                'insertar o reactivar
                For Each ll_condicion As Integer In condicion
                    ' a_bol_active also serves as the found flag. It stays False when no row
                    ' matches, which selects the insert branch, and becomes True when a matched
                    ' row is reactivated.
                    a_bol_active = False
                    'register = reactivar
                    'buscar
                    For Each ldrw_documento_cotizacion_condicion As DataRow In ldt_documento_cotizacion_condicions.Rows
                        ' The first row with a matching condition id is used, and Exit For stops
                        ' the search there, so any further rows with the same id stay inactive.
                        If ll_condicion = ldrw_documento_cotizacion_condicion.Item("id_condicion") Then
                            a_bol_active = True
                            a_int_id = ldrw_documento_cotizacion_condicion.Item("id")
                            lstr_resultado += Me.f_strActivar(ltrn_transaccion)
                            Exit For
                        End If
                    Next


                    'insert
                    If a_bol_active = False Then
                        ' The insert also sends the instance's other a_ values, so imprimir,
                        ' id_opcionCondicion and the text field carry whatever the instance held
                        ' before this call.
                        a_int_id_documento_cotizacion = p_int_iddocumento_cotizacion
                        a_int_id_condicion = ll_condicion
                        lstr_resultado += Me.f_strInsertar(p_str_uid, p_str_eid, ltrn_transaccion)
                    End If

                Next

                'aceptamos los cambios en la base de datos
                If lstr_resultado = "" Then
                    ltrn_transaccion.Commit()
                Else
                    ltrn_transaccion.Rollback()
                End If
            Catch lex_exception As System.Exception
                ' Rollback here runs for exceptions raised in this method, such as from the
                ' listing query or Commit. If Rollback itself throws, only the rollback error is
                ' appended, not the original message.
                Try
                    ltrn_transaccion.Rollback()
                    lstr_resultado += lex_exception.Message
                Catch lex_exception_rollback As Exception
                    lstr_resultado += "Rollback Exception Type: " & lex_exception_rollback.GetType().ToString() & _
                    " - Message: " & lex_exception_rollback.Message
                End Try
            Finally
                lcnx_conexion.Close()
            End Try
        End Using

        Return lstr_resultado
    End Function

    ''' <summary>
    ''' Mirrors f_str_actualizarXdocumento_cotizacion with the roles swapped. Every link for
    ''' condition p_int_idcondicion is deactivated, then each document id in documento_cotizacion
    ''' reactivates its first matching row or inserts a new link. Failed steps append text to the
    ''' result, and the transaction is committed only when the result stays "".
    ''' </summary>
    Public Function f_str_actualizarXcondicion(ByVal documento_cotizacion() As Integer, ByVal p_int_idcondicion As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim lcnx_conexion As DbConnection
        Dim ltrn_transaccion As DbTransaction
        Dim lstr_resultado As String = ""

        'Creamos conexion
        lcnx_conexion = m_db.CreateConnection
        Using lcnx_conexion
            'Abrimos conexión
            lcnx_conexion.Open()
            'Iniciamos transacción
            ltrn_transaccion = lcnx_conexion.BeginTransaction
            Try
                ' The filter and field list name the dotted id_documento.cotizacion column in
                ' brackets, and the matching loop below reads the column under that same name.
                Dim ldt_documento_cotizacion_condicions As DataTable = doc_documento_cotizacion_condicion.f_dttdoc_documento_cotizacion_condiciones("[id_condicion]=" & p_int_idcondicion, "", "id,[id_documento.cotizacion],active", p_str_eid)

                'inactivar todos los atributos
                a_bol_active = False
                For Each ldrw_documento_cotizacion_condicion As DataRow In ldt_documento_cotizacion_condicions.Rows
                    Me.a_int_id = ldrw_documento_cotizacion_condicion.Item("id")
                    lstr_resultado += Me.f_strActivar(ltrn_transaccion)
                Next

                'insertar o reactivar
                For Each ll_documento_cotizacion As Integer In documento_cotizacion
                    a_bol_active = False
                    'register = reactivar
                    'buscar
                    For Each ldrw_documento_cotizacion_condicion As DataRow In ldt_documento_cotizacion_condicions.Rows
                        If ll_documento_cotizacion = ldrw_documento_cotizacion_condicion.Item("id_documento.cotizacion") Then
                            a_bol_active = True
                            a_int_id = ldrw_documento_cotizacion_condicion.Item("id")
                            lstr_resultado += Me.f_strActivar(ltrn_transaccion)
                            Exit For
                        End If
                    Next


                    'insert
                    If a_bol_active = False Then
                        ' The condition id comes from the parameter and the document id from the
                        ' loop; the other a_ fields keep whatever the instance held.
                        a_int_id_condicion = p_int_idcondicion
                        a_int_id_documento_cotizacion = ll_documento_cotizacion
                        lstr_resultado += Me.f_strInsertar(p_str_uid, p_str_eid, ltrn_transaccion)
                    End If

                Next

                'aceptamos los cambios en la base de datos
                If lstr_resultado = "" Then
                    ltrn_transaccion.Commit()
                Else
                    ltrn_transaccion.Rollback()
                End If
            Catch lex_exception As System.Exception
                Try
                    ltrn_transaccion.Rollback()
                    lstr_resultado += lex_exception.Message
                Catch lex_exception_rollback As Exception
                    lstr_resultado += "Rollback Exception Type: " & lex_exception_rollback.GetType().ToString() & _
                    " - Message: " & lex_exception_rollback.Message
                End Try
            Finally
                lcnx_conexion.Close()
            End Try
        End Using

        Return lstr_resultado
    End Function
End Class
End Namespace
