' Reads and writes rows that link document subtypes to attributes, all through stored procedures
' run by the Enterprise Library Database object. Each instance holds editable public fields next
' to private copies of the values last loaded. An update sends only the columns whose public value
' differs from its copy, so the constructor that loads by id should run first. Shared functions
' return DataTables, and the bulk functions turn a list of ids into deactivate, reactivate and
' insert calls. Write methods report failure as returned text, with an empty string meaning
' success, while the DataTable readers rethrow with the method name in front.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Namespace capadatos.samm_datos

<Serializable()> _
Public Class doc_subtipoDocumento_atributo

    ''' <summary>
    ''' Syncs the links of one attribute with a list of subtypes. Each non-empty item in atributo
    ''' must read "idSubtipo,orden" with at least two comma-separated parts, or the index (1)
    ''' lookups below throw. Rows that already exist are activated and then updated, and missing
    ''' ones are inserted. The returned string is empty on success and otherwise holds the first
    ''' error text returned.
    ''' </summary>
    Public Shared Function f_str_actualizarXsubtipo(atributo As ArrayList, p_int_idAtributo As Integer, p_int_usuario As Integer,
            p_str_eid As String, p_str_uid As String) As String
        Dim subtipoDocumento_atributo As doc_subtipoDocumento_atributo = Nothing
        Dim dtt As DataTable
        Dim resultado As String = ""
        Dim band As Boolean

        ' Builds the IN list from every integer piece of every item, the order part included. For
        ' example, items "12,3" and "15,1" give "12,3,15,1,". Non-numeric pieces are skipped by
        ' TryParse, and Nothing items are skipped entirely.
        For Each item As String In atributo
            '-- Formando los subtipoDocumento enviadas
            If item IsNot Nothing Then
                For Each parte As String In item.Split(","c)
                    Dim valor As Integer
                    If Integer.TryParse(parte.Trim(), valor) Then resultado &= valor & ","
                Next
            End If
        Next

        '--Eliminando la última coma del último subtipoDocumento del @
        If resultado <> "" Then
            ' Drops only the trailing comma, so "12,3,15,1," becomes "12,3,15,1".
            resultado = resultado.Remove(resultado.LastIndexOf(","), 1)
        Else
            ' With no usable ids the filter becomes "in(NULL )", which under SQL rules matches no
            ' row, so every item falls through to an insert.
            resultado = "NULL"
        End If

        ' The filter and field list are passed to the procedure as plain text. resultado is reused
        ' from here on to collect error messages.
        dtt = f_dttdoc_subtipoDocumento_atributos("[id_subtipodocumento] in(" & resultado & " ) and id_atributo=" & p_int_idAtributo, "", "id,[id_subtipodocumento],active", p_str_eid)
        band = False
        resultado = ""
        ' In VB a Nothing string equals "", so the item <> "" checks below also skip Nothing
        ' entries.
        For Each item As String In atributo
            band = False
            For Each eachrow As DataRow In dtt.Rows
                If item <> "" Then
                    ' The row value is an Object, so this comparison is late-bound against the
                    ' integer parsed from the item's first part.
                    If CInt(item.Split(",")(0)) = eachrow("id_subtipodocumento") Then 'si ya estaba registrado
                        ' Loading by id fills the private copies. Because of that, f_strActualizar
                        ' later sends only the orden, and the active flag if it changes. For
                        ' example, a stored orden of 3 with item "12,5" sends @p_orden=5.
                        subtipoDocumento_atributo = New doc_subtipoDocumento_atributo(CType(eachrow("id"), Integer), p_int_usuario)
                        subtipoDocumento_atributo.a_bol_active = True
                        subtipoDocumento_atributo.a_int_orden = CInt(item.Split(",")(1))
                        band = True
                        ' Calls are made only while no error text has gathered yet. Once a message
                        ' exists, this inner loop is left, band stays True, and no insert is
                        ' attempted for the item.
                        If resultado = "" Then
                            resultado &= subtipoDocumento_atributo.f_strActivar()
                            resultado &= subtipoDocumento_atributo.f_strActualizar()
                        Else
                            ' Leaves only the row loop. The outer loop moves on to the next item.
                            Exit For
                        End If
                    End If
                End If
            Next
            If band = False Then 'no esta registrado
                If item <> "" Then
                    ' A fresh instance keeps its default field values, so mostrarAPI is inserted
                    ' as False and the link name as "".
                    subtipoDocumento_atributo = New doc_subtipoDocumento_atributo(p_int_usuario)
                    subtipoDocumento_atributo.a_int_id_subtipoDocumento = CInt(item.Split(",")(0))
                    subtipoDocumento_atributo.a_int_id_atributo = p_int_idAtributo
                    subtipoDocumento_atributo.a_int_orden = CInt(item.Split(",")(1))

                    If resultado = "" Then
                        resultado &= subtipoDocumento_atributo.f_strInsertar(p_str_uid, p_str_eid)
                    Else
                        ' Unlike the Exit For above, this one leaves the outer item loop, so no
                        ' later items are processed after an error.
                        Exit For
                    End If
                End If
            End If
        Next

        Return resultado
    End Function

    ''' <summary>
    ''' Calls the stored procedure with a team id and an option code and returns its first result
    ''' set. Any failure is rethrown as a plain Exception whose message starts with the method name.
    ''' The original exception object is not kept.
    ''' </summary>
    Public Shared Function f_dtt_atributosSubtipoDoc(ByVal p_int_idEquipo As Integer, p_str_codOpcionAtributo As String) As DataTable
        Dim mdts_datasetError As New DataSet
        Dim mdtt_datatError As DataTable
        Dim lco_comandoSQL As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        ' GetSqlStringCommand only builds the command. Setting CommandType to StoredProcedure
        ' makes the text act as a procedure name.
        lco_comandoSQL = db.GetSqlStringCommand("_asb_atributosOtCall")
        lco_comandoSQL.CommandType = CommandType.StoredProcedure

        ' añade los parámetros
        db.AddInParameter(lco_comandoSQL, "@p_idEquipo", DbType.Int32, p_int_idEquipo)
        db.AddInParameter(lco_comandoSQL, "@p_codOpcionAtributo", DbType.String, p_str_codOpcionAtributo)

        Try
            ' Ejecuta dataset
            mdts_datasetError = db.ExecuteDataSet(lco_comandoSQL)
            ' Toma el primer datatable
            mdtt_datatError = mdts_datasetError.Tables(0)
            ' Retorna la tabla de datos
            Return mdtt_datatError
        Catch ex As Exception
            Throw New Exception("f_dtt_atributosSubtipoDoc: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first result set of the default-values procedure for one subtype id. It follows
    ''' the same rethrow pattern as f_dtt_atributosSubtipoDoc.
    ''' </summary>
    Public Shared Function f_dtt_ValoresXDefectoAtributo(ByVal p_int_idSubtipo As Integer) As DataTable
        Dim mdts_datasetError As New DataSet
        Dim mdtt_datatError As DataTable
        Dim lco_comandoSQL As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        lco_comandoSQL = db.GetSqlStringCommand("a_sel_valoresXDefectoAtributo")
        lco_comandoSQL.CommandType = CommandType.StoredProcedure

        ' añade los parámetros
        db.AddInParameter(lco_comandoSQL, "@p_idSubtipoDocumento", DbType.Int32, p_int_idSubtipo)

        Try
            ' Ejecuta dataset
            mdts_datasetError = db.ExecuteDataSet(lco_comandoSQL)
            ' Toma el primer datatable
            mdtt_datatError = mdts_datasetError.Tables(0)
            ' Retorna la tabla de datos
            Return mdtt_datatError
        Catch ex As Exception
            Throw New Exception("f_dtt_ValoresXDefectoAtributo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The public a_ fields hold the values callers edit. The private m_ fields below keep the
    ''' values read by the id constructor, and f_strActualizar compares the two sets to choose which
    ''' parameters to send.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_subtipoDocumento_atributo As String = ""
    Public a_int_id_subtipoDocumento As Integer = 0
    Public a_str_subtipoDocumento_aux As String = ""
    Public a_int_id_atributo As Integer = 0
    Public a_str_atributo_aux As String = ""
    Public a_int_orden As Integer = 0
    Public a_bol_mostrarAPI As Boolean = False
    ''' <summary>
    ''' The m_ copies are set only by the id constructor and are not refreshed after an update. A
    ''' second f_strActualizar call therefore sends the same changed columns again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_subtipoDocumento_atributo As String = ""
    Private m_int_id_subtipoDocumento As Integer = 0
    Private m_str_subtipoDocumento_aux As String = ""
    Private m_int_id_atributo As Integer = 0
    Private m_str_atributo_aux As String = ""
    Private m_int_orden As Integer = 0
    Private m_bol_mostrarAPI As Boolean = False
    ''' <summary>
    ''' uid and eid come either from the loaded row or from the values passed to f_strInsertar.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on every write. f_strInsertar also sends it as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' The Database is left out of serialization. After deserialization m_db is Nothing, and
    ''' f_strInsertar is the only member that rebuilds it.
    ''' </summary>
    <NonSerialized()> _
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
    ''' Opens no record. All fields keep their defaults, which suits f_strInsertar or the bulk
    ''' methods that set a_int_id themselves.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one link row by id into both the public fields and their private copies. If no row is
    ''' found, the fields stay at their defaults and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim mdr_datareader As SqlDataReader = Nothing
        Dim mco_comando As System.Data.Common.DbCommand
        mco_comando = m_db.GetSqlStringCommand("reg_doc_subtipoDocumento_atributo")
        mco_comando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        '-- Parámetros
        m_db.AddInParameter(mco_comando, "@p_id", DbType.Int32, p_id)

        Try
            mdr_datareader = CType(m_db.ExecuteReader(mco_comando), SqlDataReader)
            ' Only the first row is read. Each column is copied only when its runtime type is not
            ' DBNull, so a null column keeps the field default.
            If mdr_datareader.Read Then
                '-- Propiedades 
                If mdr_datareader("id").GetType().ToString() <> "System.DBNull" Then a_int_id = CType(mdr_datareader("id"), Integer) : m_int_id = a_int_id
                If mdr_datareader("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CType(mdr_datareader("uid"), String)
                If mdr_datareader("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CType(mdr_datareader("eid"), String)
                If mdr_datareader("active").GetType().ToString() <> "System.DBNull" Then a_bol_active = CType(mdr_datareader("active"), Boolean) : m_bol_active = a_bol_active
                If mdr_datareader("subtipoDocumento_atributo").GetType().ToString() <> "System.DBNull" Then a_str_subtipoDocumento_atributo = CType(mdr_datareader("subtipoDocumento_atributo"), String) : m_str_subtipoDocumento_atributo = a_str_subtipoDocumento_atributo
                If mdr_datareader("id_subtipoDocumento").GetType().ToString() <> "System.DBNull" Then a_int_id_subtipoDocumento = CType(mdr_datareader("id_subtipoDocumento"), Integer) : m_int_id_subtipoDocumento = a_int_id_subtipoDocumento
                If mdr_datareader("id_atributo").GetType().ToString() <> "System.DBNull" Then a_int_id_atributo = CType(mdr_datareader("id_atributo"), Integer) : m_int_id_atributo = a_int_id_atributo
                If mdr_datareader("orden").GetType().ToString() <> "System.DBNull" Then a_int_orden = CType(mdr_datareader("orden"), Integer) : m_int_orden = a_int_orden
                If mdr_datareader("mostrarAPI").GetType().ToString() <> "System.DBNull" Then a_bol_mostrarAPI = CType(mdr_datareader("mostrarAPI"), Boolean) : m_bol_mostrarAPI = a_bol_mostrarAPI

            End If
        Catch ex As Exception
            ' Closes the reader before wrapping the error. The Finally block checks IsClosed, so
            ' the second close is skipped.
            If Not mdr_datareader Is Nothing Then
                If Not mdr_datareader.IsClosed Then mdr_datareader.Close()
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not mdr_datareader Is Nothing Then
                If Not mdr_datareader.IsClosed Then mdr_datareader.Close()
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim mco_comando As System.Data.Common.DbCommand
        Dim msg As String = ""
        Dim intResultado As Integer
        mco_comando = m_db.GetSqlStringCommand("upd_doc_subtipoDocumento_atributo")
        mco_comando.CommandType = CommandType.StoredProcedure

        '-- Se añaden los parámetros
        m_db.AddInParameter(mco_comando, "@p_id", DbType.Int32, a_int_id)

        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(mco_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If

        If a_str_subtipoDocumento_atributo <> m_str_subtipoDocumento_atributo Then
            m_db.AddInParameter(mco_comando, "@p_subtipoDocumento_atributo", DbType.String, a_str_subtipoDocumento_atributo)
        End If

        If a_int_id_subtipoDocumento <> m_int_id_subtipoDocumento Then
            m_db.AddInParameter(mco_comando, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
        End If

        If a_int_id_atributo <> m_int_id_atributo Then
            m_db.AddInParameter(mco_comando, "@p_id_atributo", DbType.Int32, a_int_id_atributo)
        End If

        If a_int_orden <> m_int_orden Then
            m_db.AddInParameter(mco_comando, "@p_orden", DbType.Int32, a_int_orden)
        End If

        If a_bol_mostrarAPI <> m_bol_mostrarAPI Then
            m_db.AddInParameter(mco_comando, "@p_mostrarAPI", DbType.Boolean, a_bol_mostrarAPI)
        End If

        ' usuario modificó
        m_db.AddInParameter(mco_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command runs on that transaction's connection. Otherwise the
            ' Database opens and closes its own.
            If p_trn IsNot Nothing Then
                intResultado = m_db.ExecuteNonQuery(mco_comando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(mco_comando)
            End If
        Catch mexc_error As Exception
            msg = mexc_error.Message
        End Try
        Return msg
    End Function

    ''' <summary>
    ''' Inserts a new link using every public field, with no change detection, and stores the given
    ''' uid and eid on the instance. The new id is read from the first row the procedure returns
    ''' into a_int_id. Returns "" on success, a fixed message when no row comes back, or the
    ''' exception text.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim mdr_datareader As SqlDataReader = Nothing
        ' Rebuilds the Database when it is missing, for example after deserialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim mco_comando As System.Data.Common.DbCommand
        mco_comando = m_db.GetSqlStringCommand("ins_doc_subtipoDocumento_atributo")
        Dim msg As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        mco_comando.CommandType = CommandType.StoredProcedure

        '-- Se añaden los parámetros
        m_db.AddInParameter(mco_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(mco_comando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(mco_comando, "@p_subtipoDocumento_atributo", DbType.String, a_str_subtipoDocumento_atributo)

        m_db.AddInParameter(mco_comando, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)

        m_db.AddInParameter(mco_comando, "@p_id_atributo", DbType.Int32, a_int_id_atributo)

        m_db.AddInParameter(mco_comando, "@p_orden", DbType.Int32, a_int_orden)

        m_db.AddInParameter(mco_comando, "@p_mostrarAPI", DbType.Boolean, a_bol_mostrarAPI)

        ' usuario que creó
        m_db.AddInParameter(mco_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        ' usuario que modificó
        m_db.AddInParameter(mco_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                mdr_datareader = CType(m_db.ExecuteReader(mco_comando, p_trn), SqlDataReader)
            Else
                mdr_datareader = CType(m_db.ExecuteReader(mco_comando), SqlDataReader)
            End If

            If mdr_datareader.Read Then
                ' Callers such as the bulk methods may rely on a_int_id now holding the new row's
                ' id.
                a_int_id = CType(mdr_datareader("id"), Integer)
            Else
                msg = "No se insertó el registro"
            End If
        Catch mexc_error As Exception
            msg = mexc_error.Message
        Finally
            If Not mdr_datareader Is Nothing Then
                If Not mdr_datareader.IsClosed Then mdr_datareader.Close()
            End If
        End Try
        Return msg
    End Function

    ''' <summary>
    ''' Sets only the active flag of the row a_int_id to a_bol_active and records the modifying
    ''' user. Errors come back as text prefixed with the type and method name, and "" means success.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim mco_comando As System.Data.Common.DbCommand
        Dim msg As String = ""
        Dim intResultado As Integer
        mco_comando = m_db.GetSqlStringCommand("act_doc_subtipoDocumento_atributo")
        mco_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(mco_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(mco_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(mco_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                intResultado = m_db.ExecuteNonQuery(mco_comando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(mco_comando)
            End If
        Catch mexc_error As Exception
            msg = Me.GetType.Name + " - f_strActivar : " + mexc_error.Message
        End Try
        Return msg
    End Function

    ''' <summary>
    ''' A shared variant of f_strActivar that takes the id and flag as strings. The conversion of
    ''' p_int_id sits outside the Try, so non-numeric text throws instead of returning a message.
    ''' p_trn must be passed but may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        Dim mco_comando As System.Data.Common.DbCommand
        Dim msg As String = ""
        Dim intResultado As Integer
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        mco_comando = db.GetSqlStringCommand("act_doc_subtipoDocumento_atributo")
        mco_comando.CommandType = CommandType.StoredProcedure

        db.AddInParameter(mco_comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" means inactive. Any other value, "" included, activates the
        ' row.
        db.AddInParameter(mco_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(mco_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                intResultado = db.ExecuteNonQuery(mco_comando, p_trn)
            Else
                intResultado = db.ExecuteNonQuery(mco_comando)
            End If
        Catch mexc_error As Exception
            msg = " - f_strActivarXID : " + mexc_error.Message
        End Try
        Return msg
    End Function

    ''' <summary>
    ''' Reads link rows through a text filter, sort and field list. Each empty argument is left out
    ''' so the procedure gets no value for it. The result table is renamed after the class.
    ''' </summary>
    Public Shared Function f_dttdoc_subtipoDocumento_atributos( _
    ByVal p_str_filtro As String, _
    ByVal p_str_orden As String, _
    ByVal p_str_campos As String, _
    ByVal p_str_eid As String) As DataTable

        Dim mdts_datasetError As New DataSet
        Dim mdtt_datatError As DataTable
        Dim lco_comandoSQL As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' An empty eid picks the procedure without the _m suffix and sends no @p_eid. Otherwise
        ' the _m procedure receives it.
        If p_str_eid = "" Then
            lco_comandoSQL = db.GetSqlStringCommand("sel_doc_subtipoDocumento_atributos")
        Else
            lco_comandoSQL = db.GetSqlStringCommand("sel_doc_subtipoDocumento_atributos_m")
            db.AddInParameter(lco_comandoSQL, "@p_eid", DbType.String, p_str_eid)
        End If
        lco_comandoSQL.CommandType = CommandType.StoredProcedure

        ' añade los parámetros
        If p_str_filtro <> "" Then db.AddInParameter(lco_comandoSQL, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(lco_comandoSQL, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(lco_comandoSQL, "@p_campos", DbType.String, p_str_campos)

        Try
            ' Ejecuta dataset
            mdts_datasetError = db.ExecuteDataSet(lco_comandoSQL)
            '-- Datatable Name
            mdts_datasetError.Tables(0).TableName = "doc_subtipoDocumento_atributo"
            ' Toma el primer datatable
            mdtt_datatError = mdts_datasetError.Tables(0)
            ' Retorna la tabla de datos
            Return mdtt_datatError
        Catch ex As Exception
            Throw New Exception("f_dttdoc_subtipoDocumento_atributos : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Lists link rows with no filter, switching procedures on eid as
    ''' f_dttdoc_subtipoDocumento_atributos does.
    ''' </summary>
    Public Shared Function f_dttListadoc_subtipoDocumento_atributos( _
    ByVal p_str_eid As String) As DataTable
        Dim mdts_datasetError As New DataSet
        Dim mdtt_datatError As DataTable
        Dim lco_comandoSQL As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            lco_comandoSQL = db.GetSqlStringCommand("lis_doc_subtipoDocumento_atributos")
        Else
            lco_comandoSQL = db.GetSqlStringCommand("lis_doc_subtipoDocumento_atributos_m")
            db.AddInParameter(lco_comandoSQL, "@p_eid", DbType.String, p_str_eid)
        End If
        lco_comandoSQL.CommandType = CommandType.StoredProcedure


        Try
            ' Ejecuta dataset
            mdts_datasetError = db.ExecuteDataSet(lco_comandoSQL)
            '-- Datatable Name
            mdts_datasetError.Tables(0).TableName = "doc_subtipoDocumento_atributo"
            ' Toma el primer datatable
            mdtt_datatError = mdts_datasetError.Tables(0)
            ' Retorna la tabla de datos
            Return mdtt_datatError
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_subtipoDocumento_atributos : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Loads the subtype and attribute display names for a_int_id. They are set only when exactly
    ''' one table with exactly one row comes back, and otherwise the aux fields keep their old
    ''' values.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim mdts_datasetError As New DataSet
        Dim mco_comando As System.Data.Common.DbCommand
        mco_comando = m_db.GetSqlStringCommand("reg_doc_subtipoDocumento_atributo_aux")
        mco_comando.CommandType = CommandType.StoredProcedure

        '-- Parámetros
        m_db.AddInParameter(mco_comando, "@p_id", DbType.Int32, a_int_id)

        Try
            mdts_datasetError = m_db.ExecuteDataSet(mco_comando)
            If mdts_datasetError.Tables.Count = 1 AndAlso mdts_datasetError.Tables(0).Rows.Count = 1 Then
                a_str_subtipoDocumento_aux = CType(mdts_datasetError.Tables(0).Rows(0)("subtipoDocumento"), String)
                a_str_atributo_aux = CType(mdts_datasetError.Tables(0).Rows(0)("atributo"), String)
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the aux insert procedure with the uid and four name and code values. Returns the
    ''' v_count column of the first row of the last result table as text, or the exception message,
    ''' so one string carries either outcome.
    ''' </summary>
    Public Function f_strActualizar_doc_subtipoDocumento_atributo_aux(ByVal p_str_uid As String, ByVal p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento As String, ByVal p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo As String, ByVal p_str_subtipoDocumento_atributo_atributo_atributo As String, ByVal p_str_subtipoDocumento_atributo_atributo_atributo_codigo As String) As String
        Dim mdts_datasetError As New DataSet
        Dim mco_comando As System.Data.Common.DbCommand
        Dim msg As String = ""
        mco_comando = m_db.GetSqlStringCommand("ins_doc_subtipoDocumento_atributo_aux")
        mco_comando.CommandType = CommandType.StoredProcedure
        '-- Parámetros
        m_db.AddInParameter(mco_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(mco_comando, "@p_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento", DbType.String, p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento)
        m_db.AddInParameter(mco_comando, "@p_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo)
        m_db.AddInParameter(mco_comando, "@p_subtipoDocumento_atributo_atributo_atributo", DbType.String, p_str_subtipoDocumento_atributo_atributo_atributo)
        m_db.AddInParameter(mco_comando, "@p_subtipoDocumento_atributo_atributo_atributo_codigo", DbType.String, p_str_subtipoDocumento_atributo_atributo_atributo_codigo)

        Try
            mdts_datasetError = m_db.ExecuteDataSet(mco_comando)
            ' Reading Rows(0) throws when the last table is empty. The Catch then returns that
            ' error text instead.
            msg = CType(mdts_datasetError.Tables(mdts_datasetError.Tables.Count - 1).Rows(0)("v_count"), String)
            mdts_datasetError.Dispose()
        Catch mexc_error As Exception
            msg = mexc_error.Message
        End Try
        Return msg
    End Function

    ''' <summary>
    ''' Has the same body and procedure as f_strActualizar_doc_subtipoDocumento_atributo_aux, so
    ''' both methods behave the same.
    ''' </summary>
    Public Function f_strInsertar_doc_subtipoDocumento_atributo_aux(ByVal p_str_uid As String, ByVal p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento As String, ByVal p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo As String, ByVal p_str_subtipoDocumento_atributo_atributo_atributo As String, ByVal p_str_subtipoDocumento_atributo_atributo_atributo_codigo As String) As String
        Dim mdts_datasetError As New DataSet
        Dim mco_comando As System.Data.Common.DbCommand
        Dim msg As String = ""
        mco_comando = m_db.GetSqlStringCommand("ins_doc_subtipoDocumento_atributo_aux") 'NO MODIFICADO
        mco_comando.CommandType = CommandType.StoredProcedure
        '-- Parámetros
        m_db.AddInParameter(mco_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(mco_comando, "@p_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento", DbType.String, p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento)
        m_db.AddInParameter(mco_comando, "@p_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo)
        m_db.AddInParameter(mco_comando, "@p_subtipoDocumento_atributo_atributo_atributo", DbType.String, p_str_subtipoDocumento_atributo_atributo_atributo)
        m_db.AddInParameter(mco_comando, "@p_subtipoDocumento_atributo_atributo_atributo_codigo", DbType.String, p_str_subtipoDocumento_atributo_atributo_atributo_codigo)

        Try
            mdts_datasetError = m_db.ExecuteDataSet(mco_comando)
            msg = CType(mdts_datasetError.Tables(mdts_datasetError.Tables.Count - 1).Rows(0)("v_count"), String)
            mdts_datasetError.Dispose()
        Catch mexc_error As Exception
            msg = mexc_error.Message
        End Try
        Return msg
    End Function

    ''' <summary>
    ''' In one transaction, makes the active attributes of a subtype match the given array. It
    ''' deactivates all existing rows, reactivates those whose id_atributo is in the array and
    ''' inserts the rest. Inserts take their orden, name and mostrarAPI from the current instance
    ''' fields. The instance must have m_db, so it must not come from deserialization.
    ''' </summary>
    Public Function f_str_actualizarXsubtipoDocumento(atributo() As Integer,
            p_int_idsubtipoDocumento As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim msg As String = ""
        Dim conn As DbConnection = m_db.CreateConnection()
        Dim Trn As DbTransaction

        Using conn
            conn.Open()
            Trn = conn.BeginTransaction()

            Try
                ' This read uses its own connection, outside the transaction. It happens once, so
                ' a value repeated in the array with no row is inserted once per occurrence.
                Dim dt_atributosSubtipoDoc As DataTable = f_dttdoc_subtipoDocumento_atributos("[id_subtipoDocumento]=" & p_int_idsubtipoDocumento, "", "id,[id_atributo],active", p_str_eid)

                ' Setting a_bol_active to False first turns every existing row off. The loop below
                ' then switches back on those still requested.
                a_bol_active = False
                For Each eachrow As DataRow In dt_atributosSubtipoDoc.Rows
                    a_int_id = CType(eachrow("id"), Integer)
                    msg &= f_strActivar(Trn)
                Next
                '- Insertar o activar
                For Each subtipoDocumento As Integer In atributo
                    ' a_bol_active doubles as the "found" flag for this id. It is reset for each
                    ' array value.
                    a_bol_active = False
                    ' For example, with rows id 10 (atributo 4) and id 11 (atributo 7) and the
                    ' array {7, 9}: both rows are deactivated, row 11 is reactivated, and atributo
                    ' 9 is inserted.
                    For Each eachrow As DataRow In dt_atributosSubtipoDoc.Rows
                        If subtipoDocumento = eachrow("id_atributo") Then 'si ya estaba registrado
                            a_bol_active = True
                            a_int_id = CType(eachrow("id"), Integer)
                            msg &= f_strActivar(Trn)
                            Exit For
                        End If
                    Next
                    If Not a_bol_active Then 'no esta registrado
                        a_int_id_subtipoDocumento = p_int_idsubtipoDocumento
                        a_int_id_atributo = subtipoDocumento
                        ' Each insert overwrites a_int_id with the new row id, so the instance
                        ' ends pointing at the last row inserted or activated.
                        msg &= f_strInsertar(p_str_uid, p_str_eid, Trn)
                    End If
                Next
                ' f_strActivar and f_strInsertar return error text instead of throwing, so the
                ' transaction is committed only when msg is still empty and rolled back otherwise.
                If msg = "" Then
                    Trn.Commit()
                Else
                    Trn.Rollback()
                End If
            Catch ex As Exception
                ' A failed rollback is reported by appending its type and message to the returned
                ' text rather than throwing.
                Try
                    Trn.Rollback()
                    msg &= ex.Message
                Catch exRollback As Exception
                    msg &= "Rollback Exception Type: " & exRollback.GetType().ToString()
                    msg &= " - Message: " & exRollback.Message
                End Try
            Finally
                ' Using also disposes the connection, and Close on an already closed connection is
                ' allowed.
                conn.Close()
            End Try
        End Using
        Return msg
    End Function

    ''' <summary>
    ''' The mirror of f_str_actualizarXsubtipoDocumento for one attribute. It deactivates every
    ''' subtype link of p_int_idatributo, reactivates those whose id_subtipoDocumento is in the
    ''' array and inserts the rest, all in one transaction. The transaction is committed only if no
    ''' call returned error text.
    ''' </summary>
    Public Function f_str_actualizarXatributo(subtipoDocumento() As Integer,
            p_int_idatributo As Integer, p_str_eid As String, p_str_uid As String) As String
        Dim msg As String = ""
        Dim conn As DbConnection = m_db.CreateConnection()
        Dim Trn As DbTransaction

        Using conn
            conn.Open()
            Trn = conn.BeginTransaction()

            Try
                ' Read once and outside the transaction. Repeated array values with no existing
                ' row are each inserted.
                Dim dt_subtipoDocumentoAtributos As DataTable = f_dttdoc_subtipoDocumento_atributos("[id_atributo]=" & p_int_idatributo, "", "id,[id_subtipoDocumento],active", p_str_eid)
                a_bol_active = False
                For Each eachrow As DataRow In dt_subtipoDocumentoAtributos.Rows
                    a_int_id = CType(eachrow("id"), Integer)
                    msg &= f_strActivar(Trn)
                Next
                '- Insertar o activar
                For Each idSubtipoDocumento As Integer In subtipoDocumento
                    a_bol_active = False
                    For Each eachrow As DataRow In dt_subtipoDocumentoAtributos.Rows
                        ' The row value is an Object, so this comparison is late-bound.
                        If idSubtipoDocumento = eachrow("id_subtipoDocumento") Then 'si ya estaba registrado
                            a_bol_active = True
                            a_int_id = CType(eachrow("id"), Integer)
                            msg &= f_strActivar(Trn)
                            Exit For
                        End If
                    Next
                    If Not a_bol_active Then 'no esta registrado
                        a_int_id_atributo = p_int_idatributo
                        a_int_id_subtipoDocumento = idSubtipoDocumento
                        ' The inserted row takes orden, mostrarAPI and the link name from whatever
                        ' the instance currently holds.
                        msg &= f_strInsertar(p_str_uid, p_str_eid, Trn)
                    End If
                Next
                ' Any error text returned by f_strActivar or f_strInsertar rolls back every change
                ' made in this call.
                If msg = "" Then
                    Trn.Commit()
                Else
                    Trn.Rollback()
                End If
            Catch ex As Exception
                Try
                    Trn.Rollback()
                    msg &= ex.Message
                Catch exRollback As Exception
                    msg &= "Rollback Exception Type: " & exRollback.GetType().ToString()
                    msg &= " - Message: " & exRollback.Message
                End Try
            Finally
                conn.Close()
            End Try
        End Using
        Return msg
    End Function

End Class
End Namespace
