' Maps one row of the doc_pendienteDocumento table to an object, and reads, inserts, updates and
' activates it through stored procedures using the Enterprise Library Database object. A caller
' either builds an empty instance with a user id and calls f_strInsertar, or loads an existing row
' by id, edits the public a_ fields and calls f_strActualizar. f_strActualizar sends only the
' values that differ from the control copies, and both saves then refresh those copies through
' s_copiarControl. Write methods report failure by returning the exception text and return an
' empty string on success, while the loading constructor and the query methods throw a wrapped
' exception instead. Shared methods list rows or change the active flag by id without an instance,
' and the remaining instance methods read auxiliary display texts and write auxiliary and
' item-document link rows through their own procedures.
Imports capadatos.utilidades_datos
Imports capadatos.utilidades_datos.conexion
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
    <Serializable()> _
Public Class doc_pendienteDocumento

#Region "Atributos"
    ''' <summary>
    ''' The a_ fields hold the current values that callers read and edit. The matching m_ fields
    ''' keep the values as last loaded or saved, and f_strActualizar compares the two sets. The _aux strings are
    ''' display texts filled only by f_str_enlazarAuxiliares.
    ''' </summary>
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Defaults to True, so a new instance counts as active. f_strInsertar does not send this
    ''' value; only f_strActualizar (when it differs from m_bol_active) and f_strActivar write it.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_pendienteDocumento As String = ""
    Public a_str_pendienteDocumento_codigo As String = ""
    Public a_dbl_cantidad As Double = 0
    Public a_int_id_documento As Integer = 0
    Public a_str_documento_aux As String = ""
    Public a_int_id_catalogo As Integer = 0
    Public a_str_catalogo_aux As String = ""
    Public a_int_id_tipoDocumento As Integer = 0
    Public a_str_tipoDocumento_aux As String = ""
    Public a_bol_olvidar As Boolean = False
    Public a_int_id_reporteTecnico As Integer = 0
    Public a_str_reporteTecnico_aux As String = ""
    Public a_int_id_tipoPendiente As Integer = 0
    Public a_str_tipoPendiente_aux As String = ""
    ' campos de control
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_pendienteDocumento As String = ""
    Private m_str_pendienteDocumento_codigo As String = ""
    Private m_dbl_cantidad As Double = 0
    Private m_int_id_documento As Integer = 0
    Private m_str_documento_aux As String = ""
    Private m_int_id_catalogo As Integer = 0
    Private m_str_catalogo_aux As String = ""
    Private m_int_id_tipoDocumento As Integer = 0
    Private m_str_tipoDocumento_aux As String = ""
    Private m_bol_olvidar As Boolean = False
    Private m_int_id_reporteTecnico As Integer = 0
    Private m_str_reporteTecnico_aux As String = ""
    Private m_int_id_tipoPendiente As Integer = 0
    Private m_str_tipoPendiente_aux As String = ""
    ''' <summary>
    ''' Filled only by the loading constructor from the uid column and by f_strInsertar from its
    ''' argument. It is read through f_str_getUid, and no public field lets callers edit it;
    ''' m_str_eid below follows the same rule.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Fixed at construction. Update and activate send it as the modifying user, and f_strInsertar
    ''' sends it as both the creating and the modifying user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' NonSerialized, so a deserialized instance has m_db = Nothing. The instance methods
    ''' recreate it before use.
    ''' </summary>
    <NonSerialized()> Private m_db As Database    'objeto MSDAAB
#End Region

    'Funcion que retorna el uid de cierto doc_pendienteDocumento
    Public Function f_str_getUid() As String
        ' On an instance built with only a user id and never inserted, this is the empty string.
        Return m_str_uid
    End Function

    'Funcion que retorna el eid de cierto doc_pendienteDocumento
    Public Function f_str_getEid() As String
        ' Stays empty when the eid column was DBNull or no row was loaded, and nothing has been
        ' inserted since.
        Return m_str_eid
    End Function
    ''' <summary>
    ''' This is the same user id that every instance save method sends to its procedure.
    ''' </summary>
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return Me.m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Makes the control copies equal to the current values for the nine editable data fields, so
    ''' the next f_strActualizar sends none of them until they change again. It leaves out a_int_id,
    ''' the active flag and the _aux texts. Callers run it only after a save has returned without an
    ''' exception.
    ''' </summary>
    Private Sub s_copiarControl()
        m_str_pendienteDocumento = a_str_pendienteDocumento
        m_str_pendienteDocumento_codigo = a_str_pendienteDocumento_codigo
        m_dbl_cantidad = a_dbl_cantidad
        m_int_id_documento = a_int_id_documento
        m_int_id_catalogo = a_int_id_catalogo
        m_int_id_tipoDocumento = a_int_id_tipoDocumento
        m_bol_olvidar = a_bol_olvidar
        m_int_id_reporteTecnico = a_int_id_reporteTecnico
        m_int_id_tipoPendiente = a_int_id_tipoPendiente
    End Sub

    ''' <summary>
    ''' Builds an empty instance for a new row. It creates the Database object but reads nothing, so
    ''' a_int_id stays 0 and every field keeps its default until f_strInsertar assigns the new id.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        'sobrecarga de constructor
        m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one row by id through reg_doc_pendienteDocumento and sets each a_ field together with
    ''' its m_ copy, so a freshly loaded instance has no pending changes. If the procedure returns
    ''' no row, every field keeps its default, including a_int_id = 0, and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        'sobrecarga de constructor
        m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_drr_datosConsulta As SqlClient.SqlDataReader = Nothing
        Dim v_cmd_comando As Common.DbCommand
        ' GetSqlStringCommand receives the procedure name, and the command type is then switched
        ' to StoredProcedure. Every data method in the class builds its command this way.
        v_cmd_comando = m_db.GetSqlStringCommand("reg_doc_pendienteDocumento")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        ' asigna parametro
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, p_id)
        Try
            ' ExecuteReader leaves the connection in use until the reader is closed, which is why
            ' both the Catch and the Finally blocks close it.
            v_drr_datosConsulta = m_db.ExecuteReader(v_cmd_comando)
            ' Only the first row is read; any further rows the procedure returns are ignored.
            If v_drr_datosConsulta.Read Then
                ' Each column is tested by the name of its runtime type. A DBNull column leaves
                ' both the a_ field and its m_ copy at their defaults, e.g. a null cantidad stays
                ' 0. Non-null values are assigned through implicit conversion, so a value that
                ' cannot convert raises an exception that is handled below.
                If v_drr_datosConsulta.Item("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = v_drr_datosConsulta.Item("id")
                    m_int_id = a_int_id
                End If
                ' uid and eid have no a_ field and go straight into the private copies.
                If v_drr_datosConsulta.Item("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = v_drr_datosConsulta.Item("uid")
                End If
                If v_drr_datosConsulta.Item("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = v_drr_datosConsulta.Item("eid")
                End If
                If v_drr_datosConsulta.Item("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = v_drr_datosConsulta.Item("active")
                    m_bol_active = a_bol_active
                End If
                If v_drr_datosConsulta.Item("pendienteDocumento").GetType.ToString <> "System.DBNull" Then
                    a_str_pendienteDocumento = v_drr_datosConsulta.Item("pendienteDocumento")
                    m_str_pendienteDocumento = a_str_pendienteDocumento
                End If
                If v_drr_datosConsulta.Item("pendienteDocumento_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_pendienteDocumento_codigo = v_drr_datosConsulta.Item("pendienteDocumento_codigo")
                    m_str_pendienteDocumento_codigo = a_str_pendienteDocumento_codigo
                End If
                If v_drr_datosConsulta.Item("cantidad").GetType.ToString <> "System.DBNull" Then
                    a_dbl_cantidad = v_drr_datosConsulta.Item("cantidad")
                    m_dbl_cantidad = a_dbl_cantidad
                End If
                If v_drr_datosConsulta.Item("id_documento").GetType.ToString <> "System.DBNull" Then
                    a_int_id_documento = v_drr_datosConsulta.Item("id_documento")
                    m_int_id_documento = a_int_id_documento
                End If
                If v_drr_datosConsulta.Item("id_catalogo").GetType.ToString <> "System.DBNull" Then
                    a_int_id_catalogo = v_drr_datosConsulta.Item("id_catalogo")
                    m_int_id_catalogo = a_int_id_catalogo
                End If
                If v_drr_datosConsulta.Item("id_tipoDocumento").GetType.ToString <> "System.DBNull" Then
                    a_int_id_tipoDocumento = v_drr_datosConsulta.Item("id_tipoDocumento")
                    m_int_id_tipoDocumento = a_int_id_tipoDocumento
                End If
                If v_drr_datosConsulta.Item("olvidar").GetType.ToString <> "System.DBNull" Then
                    a_bol_olvidar = v_drr_datosConsulta.Item("olvidar")
                    m_bol_olvidar = a_bol_olvidar
                End If
                If v_drr_datosConsulta.Item("id_reporteTecnico").GetType.ToString <> "System.DBNull" Then
                    a_int_id_reporteTecnico = v_drr_datosConsulta.Item("id_reporteTecnico")
                    m_int_id_reporteTecnico = a_int_id_reporteTecnico
                End If
                If v_drr_datosConsulta.Item("id_tipoPendiente").GetType.ToString <> "System.DBNull" Then
                    a_int_id_tipoPendiente = v_drr_datosConsulta.Item("id_tipoPendiente")
                    m_int_id_tipoPendiente = a_int_id_tipoPendiente
                End If
            End If
        Catch ex As Exception
            ' The IsClosed test keeps the close in Finally from repeating the close done here.
            If (Not v_drr_datosConsulta Is Nothing) Then
                If Not v_drr_datosConsulta.IsClosed Then
                    v_drr_datosConsulta.Close()
                End If
            End If
            ' The original exception is replaced by a new one whose message carries the type name
            ' and "- New" as a prefix. Callers therefore get only the message text, not the inner
            ' exception.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If (Not v_drr_datosConsulta Is Nothing) Then
                If Not v_drr_datosConsulta.IsClosed Then
                    v_drr_datosConsulta.Close()
                End If
            End If
        End Try

    End Sub

#Region "Funciones Comunes"
    ''' <summary>
    ''' Sends the pending edits of an already stored row, identified by a_int_id, through
    ''' upd_doc_pendienteDocumento. It returns an empty string on success or the exception message
    ''' on failure.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        ' m_db is recreated here because a deserialized instance arrives without it; the same
        ' guard opens each instance method that talks to the database.
        If m_db Is Nothing Then
            m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        'Función que actualiza en la tabla doc_pendienteDocumento
        Dim v_strResultado As String = ""
        Dim v_cmd_comando As Common.DbCommand
        Dim v_int_retorno As Integer
        v_cmd_comando = m_db.GetSqlStringCommand("upd_doc_pendienteDocumento")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        ' asigna parametros
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        ' Only fields whose a_ value differs from its m_ copy are sent. The m_ copies are filled
        ' by the loading constructor and refreshed after a successful update or insert. Before any
        ' save with the one-argument constructor they keep their defaults, so a_str_pendienteDocumento = "x" is
        ' sent because it differs from "", while a_dbl_cantidad = 0 is not sent because it equals
        ' 0.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(v_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_pendienteDocumento <> m_str_pendienteDocumento Then
            m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento", DbType.String, a_str_pendienteDocumento)
        End If
        If a_str_pendienteDocumento_codigo <> m_str_pendienteDocumento_codigo Then
            m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_codigo", DbType.String, a_str_pendienteDocumento_codigo)
        End If
        ' Doubles are compared exactly: a loaded 1.5 set back to 1.5 sends nothing, while any
        ' difference, however small, sends @p_cantidad.
        If a_dbl_cantidad <> m_dbl_cantidad Then
            m_db.AddInParameter(v_cmd_comando, "@p_cantidad", DbType.Double, a_dbl_cantidad)
        End If
        If a_int_id_documento <> m_int_id_documento Then
            m_db.AddInParameter(v_cmd_comando, "@p_id_documento", DbType.Int32, a_int_id_documento)
        End If
        If a_int_id_catalogo <> m_int_id_catalogo Then
            m_db.AddInParameter(v_cmd_comando, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        End If
        If a_int_id_tipoDocumento <> m_int_id_tipoDocumento Then
            m_db.AddInParameter(v_cmd_comando, "@p_id_tipoDocumento", DbType.Int32, a_int_id_tipoDocumento)
        End If
        If a_bol_olvidar <> m_bol_olvidar Then
            m_db.AddInParameter(v_cmd_comando, "@p_olvidar", DbType.Boolean, a_bol_olvidar)
        End If
        If a_int_id_reporteTecnico <> m_int_id_reporteTecnico Then
            m_db.AddInParameter(v_cmd_comando, "@p_id_reporteTecnico", DbType.Int32, a_int_id_reporteTecnico)
        End If
        If a_int_id_tipoPendiente <> m_int_id_tipoPendiente Then
            m_db.AddInParameter(v_cmd_comando, "@p_id_tipoPendiente", DbType.Int32, a_int_id_tipoPendiente)
        End If
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a non-Nothing transaction the command runs inside it; otherwise it runs on its
            ' own connection.
            If p_trn IsNot Nothing Then
                v_int_retorno = m_db.ExecuteNonQuery(v_cmd_comando, p_trn)
            Else
                v_int_retorno = m_db.ExecuteNonQuery(v_cmd_comando)
            End If
            ' The control copies are refreshed only when ExecuteNonQuery returns without an
            ' exception, so after a failure the same changed fields are sent again on the next
            ' call. They are also refreshed at once when a passed transaction is still open and is
            ' settled later.
            m_bol_active = a_bol_active
            s_copiarControl()
        Catch ex As Exception
            ' Failure comes back as returned text, not as an exception, so callers have to check
            ' for a non-empty result.
            v_strResultado = ex.Message
        End Try
        Return v_strResultado
    End Function

    ''' <summary>
    ''' Inserts a new row through ins_doc_pendienteDocumento with every data field, whatever the
    ''' control copies hold, and reads the new id from a column named id in the returned row.
    ''' Returns an empty string on success, a fixed message when no row comes back, or the exception
    ''' message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        ' Función que inserta en la tabla doc_pendienteDocumento
        If m_db Is Nothing Then
            m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim v_drr_datosConsulta As SqlClient.SqlDataReader = Nothing
        Dim v_cmd_comando As Common.DbCommand
        v_cmd_comando = m_db.GetSqlStringCommand("ins_doc_pendienteDocumento")
        Dim v_strResultado As String = ""
        ' uid and eid are stored before the command runs, so they stay on the instance even when
        ' the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        'Asigna variables
        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento", DbType.String, Me.a_str_pendienteDocumento)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_codigo", DbType.String, Me.a_str_pendienteDocumento_codigo)
        m_db.AddInParameter(v_cmd_comando, "@p_cantidad", DbType.Double, Me.a_dbl_cantidad)
        m_db.AddInParameter(v_cmd_comando, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
        m_db.AddInParameter(v_cmd_comando, "@p_id_catalogo", DbType.Int32, Me.a_int_id_catalogo)
        m_db.AddInParameter(v_cmd_comando, "@p_id_tipoDocumento", DbType.Int32, Me.a_int_id_tipoDocumento)
        m_db.AddInParameter(v_cmd_comando, "@p_olvidar", DbType.Boolean, Me.a_bol_olvidar)
        m_db.AddInParameter(v_cmd_comando, "@p_id_reporteTecnico", DbType.Int32, Me.a_int_id_reporteTecnico)
        m_db.AddInParameter(v_cmd_comando, "@p_id_tipoPendiente", DbType.Int32, Me.a_int_id_tipoPendiente)
        ' The constructor's user id fills both the creator and the modifier parameters.
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                v_drr_datosConsulta = m_db.ExecuteReader(v_cmd_comando, p_trn)
            Else
                v_drr_datosConsulta = m_db.ExecuteReader(v_cmd_comando)
            End If
            ' After a successful read, a_int_id and m_int_id hold the new id and the control
            ' copies match the values just sent. An immediate f_strActualizar would then send only
            ' @p_id and the user id.
            If (v_drr_datosConsulta.Read) Then
                'Si logra leer el insert, quiere decir que si trajo el serial que inserto
                Me.a_int_id = v_drr_datosConsulta.Item("id")
                m_int_id = a_int_id
                s_copiarControl()
            Else
                v_strResultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_strResultado = ex.Message
        Finally
            ' The reader is closed in Finally on every path, including the no-row and exception
            ' paths.
            If (Not v_drr_datosConsulta Is Nothing) Then
                If Not v_drr_datosConsulta.IsClosed Then
                    v_drr_datosConsulta.Close()
                End If
            End If
        End Try
        Return v_strResultado
    End Function


    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        'Función que activa o desactiva en la tabla doc_pendienteDocumento
        Dim v_strResultado As String = ""
        Dim v_cmd_comando As Common.DbCommand
        Dim v_int_retorno As Integer
        v_cmd_comando = m_db.GetSqlStringCommand("act_doc_pendienteDocumento")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(v_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                v_int_retorno = m_db.ExecuteNonQuery(v_cmd_comando, p_trn)
            Else
                v_int_retorno = m_db.ExecuteNonQuery(v_cmd_comando)
            End If
        Catch ex As Exception
            ' Errors are returned as text prefixed with the type and method name; success returns
            ' an empty string.
            v_strResultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return v_strResultado

    End Function
    ''' <summary>
    ''' Shared counterpart of f_strActivar for callers that hold only an id, taking the id and the
    ''' flag as strings. p_trn has to be passed but may be Nothing, in which case the command runs
    ''' outside a transaction.
    ''' </summary>
    Public Overloads Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        'Función que activa o desactiva en la tabla doc_pendienteDocumento
        Dim v_strResultado As String = ""
        ' With no instance there is no m_db, so a new Database object is created for each call.
        Dim v_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim v_cmd_comando As Common.DbCommand
        Dim v_int_retorno As Integer
        v_cmd_comando = v_db.GetSqlStringCommand("act_doc_pendienteDocumento")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        ' CInt runs while the parameters are built, outside the Try, so a non-numeric id such as
        ' "abc" throws to the caller instead of coming back as returned text.
        v_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive; "1", "" or "False" all become True.
        v_db.AddInParameter(v_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        v_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                v_int_retorno = v_db.ExecuteNonQuery(v_cmd_comando, p_trn)
            Else
                v_int_retorno = v_db.ExecuteNonQuery(v_cmd_comando)
            End If
        Catch ex As Exception
            ' Unlike f_strActivar, the returned message carries no type name.
            v_strResultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return v_strResultado
    End Function
    Public Overloads Shared Function f_dttdoc_pendienteDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        ' Función que devuelve un datatable de la tabla doc_pendienteDocumento y filtrados de acuerdo a los parámetros enviados
        Dim v_dts_datos As New DataSet
        Dim v_cmd_comando As Common.DbCommand
        Dim v_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            v_cmd_comando = v_db.GetSqlStringCommand("sel_doc_pendienteDocumentos")
        Else
            v_cmd_comando = v_db.GetSqlStringCommand("sel_doc_pendienteDocumentos_m")
            v_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            v_db.AddInParameter(v_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            v_db.AddInParameter(v_cmd_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            v_db.AddInParameter(v_cmd_comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            v_dts_datos = v_db.ExecuteDataSet(v_cmd_comando)
            ' Only the first result table is returned, renamed doc_pendienteDocumento. A failure
            ' is rethrown with the method name as a prefix instead of being returned as text.
            v_dts_datos.Tables(0).TableName = "doc_pendienteDocumento"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_pendienteDocumentos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same eid switch as f_dttdoc_pendienteDocumentos but goes through the lis_
    ''' procedures, with no filter, order or field parameters. The first table is renamed and
    ''' returned in the same way.
    ''' </summary>
    Public Overloads Shared Function f_dttListadoc_pendienteDocumentos(ByVal p_str_eid As String) As DataTable
        ' Función que devuelve un datatable de la tabla doc_pendienteDocumento y filtrados de acuerdo a los parámetros enviados
        Dim v_dts_datos As New DataSet
        Dim v_cmd_comando As Common.DbCommand
        Dim v_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            v_cmd_comando = v_db.GetSqlStringCommand("lis_doc_pendienteDocumentos")
        Else
            v_cmd_comando = v_db.GetSqlStringCommand("lis_doc_pendienteDocumentos_m")
            v_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        Try
            v_dts_datos = v_db.ExecuteDataSet(v_cmd_comando)
            v_dts_datos.Tables(0).TableName = "doc_pendienteDocumento"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_pendienteDocumentos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills the five _aux display texts for the row a_int_id from reg_doc_pendienteDocumento_aux.
    ''' Call it after a_int_id is set by loading or inserting; with a_int_id = 0 it asks the
    ''' procedure for id 0.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        If m_db Is Nothing Then
            m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        'Funcion que enlaza la tabla doc_pendienteDocumento con sus auxiliares
        Dim v_dts_datos As New DataSet
        Dim v_cmd_comando As Common.DbCommand
        v_cmd_comando = m_db.GetSqlStringCommand("reg_doc_pendienteDocumento_aux")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd_comando)
            ' The texts are set only when exactly one table with exactly one row comes back; any
            ' other shape leaves the previous _aux values in place without an error. A DBNull in
            ' any of the five columns cannot convert to String and surfaces as the wrapped
            ' exception.
            If v_dts_datos.Tables.Count = 1 AndAlso v_dts_datos.Tables(0).Rows.Count = 1 Then
                a_str_documento_aux = v_dts_datos.Tables(0).Rows(0).Item("documento")
                a_str_catalogo_aux = v_dts_datos.Tables(0).Rows(0).Item("catalogo")
                a_str_tipoDocumento_aux = v_dts_datos.Tables(0).Rows(0).Item("tipoDocumento")
                a_str_reporteTecnico_aux = v_dts_datos.Tables(0).Rows(0).Item("reporteTecnico")
                a_str_tipoPendiente_aux = v_dts_datos.Tables(0).Rows(0).Item("tipoPendiente")

            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub
#End Region

#Region "Funciones Relaciones"
#Region "Funciones Padres"
    Public Function f_dtt_pendienteDocumento_doc_itemDocumentos(ByVal p_str_eid As String) As DataTable
        If m_db Is Nothing Then
            m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        ' Función que devuelve un datatable de la tabla doc_pendienteDocumento relacionado con doc_itemDocumento
        Dim v_dts_datos As New DataSet
        Dim v_cmd_comando As Common.DbCommand
        If p_str_eid = "" Then
            v_cmd_comando = m_db.GetSqlStringCommand("sel_doc_pendienteDocumento_doc_itemDocumentosXpendienteDocumento")
        Else
            v_cmd_comando = m_db.GetSqlStringCommand("sel_doc_pendienteDocumento_doc_itemDocumentosXpendienteDocumento_m")
            m_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id_pendienteDocumento", DbType.Int32, a_int_id)
        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd_comando)
            ' Callers that look the table up by name find it as doc_pendienteDocumento.
            v_dts_datos.Tables(0).TableName = "doc_pendienteDocumento"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttpendienteDocumento_doc_itemDocumento : " + ex.Message)
        End Try
    End Function

    'SP para la actualizacion de auxiliares
    Public Function f_strActualizar_doc_pendienteDocumento_aux(ByVal p_str_uid As String, ByVal p_str_pendienteDocumento As String, ByVal p_str_pendienteDocumento_codigo As String, ByVal p_str_pendienteDocumento_documento_documento As String, ByVal p_str_pendienteDocumento_documento_documento_codigo As String, ByVal p_int_pendienteDocumento_documento_documento_numero As Integer, ByVal p_str_pendienteDocumento_catalogo_catalogo As String, ByVal p_str_pendienteDocumento_catalogo_catalogo_codigo As String, ByVal p_str_pendienteDocumento_tipoDocumento_tipoDocumento As String, ByVal p_str_pendienteDocumento_tipoDocumento_tipoDocumento_codigo As String) As String
        ' Sends the given auxiliary texts, codes and number through
        ' ins_doc_pendienteDocumento_aux. No instance field is read or written, so the instance
        ' serves only as the holder of m_db.
        If m_db Is Nothing Then
            m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim v_dts_datos As New DataSet
        Dim v_str_resultado As String = ""
        Dim v_cmd_comando As Common.DbCommand

        v_cmd_comando = m_db.GetSqlStringCommand("ins_doc_pendienteDocumento_aux")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento", DbType.String, p_str_pendienteDocumento)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_codigo", DbType.String, p_str_pendienteDocumento_codigo)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_documento_documento", DbType.String, p_str_pendienteDocumento_documento_documento)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_documento_documento_codigo", DbType.String, p_str_pendienteDocumento_documento_documento_codigo)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_documento_documento_numero", DbType.Int32, p_int_pendienteDocumento_documento_documento_numero)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_catalogo_catalogo", DbType.String, p_str_pendienteDocumento_catalogo_catalogo)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_catalogo_catalogo_codigo", DbType.String, p_str_pendienteDocumento_catalogo_catalogo_codigo)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_tipoDocumento_tipoDocumento", DbType.String, p_str_pendienteDocumento_tipoDocumento_tipoDocumento)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_tipoDocumento_tipoDocumento_codigo", DbType.String, p_str_pendienteDocumento_tipoDocumento_tipoDocumento_codigo)

        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd_comando)
            ' The result is the v_count column from the first row of the last result table,
            ' converted to a string. If that table has no rows, Rows(0) throws and the returned
            ' text is the exception message instead, so a count and an error both arrive as plain
            ' strings.
            v_str_resultado = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            v_dts_datos.Dispose()

        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Builds the same command against the same procedure as
    ''' f_strActualizar_doc_pendienteDocumento_aux and returns the same kind of result.
    ''' </summary>
    Public Function f_strInsertar_doc_pendienteDocumento_aux(ByVal p_str_uid As String, ByVal p_str_pendienteDocumento As String, ByVal p_str_pendienteDocumento_codigo As String, ByVal p_str_pendienteDocumento_documento_documento As String, ByVal p_str_pendienteDocumento_documento_documento_codigo As String, ByVal p_int_pendienteDocumento_documento_documento_numero As Integer, ByVal p_str_pendienteDocumento_catalogo_catalogo As String, ByVal p_str_pendienteDocumento_catalogo_catalogo_codigo As String, ByVal p_str_pendienteDocumento_tipoDocumento_tipoDocumento As String, ByVal p_str_pendienteDocumento_tipoDocumento_tipoDocumento_codigo As String) As String
        If m_db Is Nothing Then
            m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim v_dts_datos As New DataSet
        Dim v_str_resultado As String = ""
        Dim v_cmd_comando As Common.DbCommand

        v_cmd_comando = m_db.GetSqlStringCommand("ins_doc_pendienteDocumento_aux")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento", DbType.String, p_str_pendienteDocumento)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_codigo", DbType.String, p_str_pendienteDocumento_codigo)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_documento_documento", DbType.String, p_str_pendienteDocumento_documento_documento)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_documento_documento_codigo", DbType.String, p_str_pendienteDocumento_documento_documento_codigo)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_documento_documento_numero", DbType.Int32, p_int_pendienteDocumento_documento_documento_numero)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_catalogo_catalogo", DbType.String, p_str_pendienteDocumento_catalogo_catalogo)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_catalogo_catalogo_codigo", DbType.String, p_str_pendienteDocumento_catalogo_catalogo_codigo)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_tipoDocumento_tipoDocumento", DbType.String, p_str_pendienteDocumento_tipoDocumento_tipoDocumento)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_tipoDocumento_tipoDocumento_codigo", DbType.String, p_str_pendienteDocumento_tipoDocumento_tipoDocumento_codigo)

        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd_comando)
            v_str_resultado = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            v_dts_datos.Dispose()

        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function
    'SP para la actualizacion de relaciones
    Public Function f_strActualizar_doc_pendienteDocumento_doc_itemDocumento(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_pendienteDocumento_doc_itemDocumento As String, ByVal p_int_id_pendienteDocumento As Integer, ByVal p_int_id_itemDocumento As Integer) As String
        ' Writes one link between a pending document and an item document through
        ' ins_doc_pendienteDocumento_doc_itemDocumento. Every value, including both ids, the users
        ' and the creation date as text, comes from the arguments rather than from the instance.
        If m_db Is Nothing Then
            m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim v_dts_datos As New DataSet
        Dim v_str_resultado As String = ""
        Dim v_cmd_comando As Common.DbCommand
        v_cmd_comando = m_db.GetSqlStringCommand("ins_doc_pendienteDocumento_doc_itemDocumento")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(v_cmd_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_doc_itemDocumento", DbType.String, p_str_pendienteDocumento_doc_itemDocumento)
        m_db.AddInParameter(v_cmd_comando, "@p_id_pendienteDocumento", DbType.Int32, p_int_id_pendienteDocumento)
        m_db.AddInParameter(v_cmd_comando, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)
        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd_comando)
            ' Returns v_count from the first row of the last result table, or the exception
            ' message when the call or that lookup fails.
            v_str_resultado = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            v_dts_datos.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Identical in parameters, procedure and result to
    ''' f_strActualizar_doc_pendienteDocumento_doc_itemDocumento.
    ''' </summary>
    Public Function f_strInsertar_doc_pendienteDocumento_doc_itemDocumento(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_pendienteDocumento_doc_itemDocumento As String, ByVal p_int_id_pendienteDocumento As Integer, ByVal p_int_id_itemDocumento As Integer) As String
        If m_db Is Nothing Then
            m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim v_dts_datos As New DataSet
        Dim v_str_resultado As String = ""
        Dim v_cmd_comando As Common.DbCommand
        v_cmd_comando = m_db.GetSqlStringCommand("ins_doc_pendienteDocumento_doc_itemDocumento")
        v_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(v_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(v_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(v_cmd_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(v_cmd_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(v_cmd_comando, "@p_pendienteDocumento_doc_itemDocumento", DbType.String, p_str_pendienteDocumento_doc_itemDocumento)
        m_db.AddInParameter(v_cmd_comando, "@p_id_pendienteDocumento", DbType.Int32, p_int_id_pendienteDocumento)
        m_db.AddInParameter(v_cmd_comando, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)
        Try
            v_dts_datos = m_db.ExecuteDataSet(v_cmd_comando)
            v_str_resultado = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            v_dts_datos.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function
#End Region

#End Region
End Class
End Namespace
