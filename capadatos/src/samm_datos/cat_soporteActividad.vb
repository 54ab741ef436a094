' Maps one row of a support-activity catalog to an object and moves it to and from the database
' through stored procedures on an Enterprise Library Database. Each editable column has a public
' a_ field that callers change and a private m_ field that keeps the value last loaded, and the
' update sends only the columns whose pair differs. The id constructor loads the row; update,
' activate and the auxiliary lookup then act on a_int_id, while insert fills a_int_id from the row
' the procedure returns. Shared functions list or toggle rows without an instance, each opening
' its own Database. Write methods take an optional transaction and return an error text that is
' empty on success instead of throwing.
Imports capadatos.samm_datos
Namespace capadatos.samm_datos
<Serializable()>
Public Class cat_soporteActividad
    ''' <summary>
    ''' Public working values that callers read and edit; a new record starts as active, with
    ''' duration 1 and zero ids unless the caller sets them before f_strInsertar.
    ''' </summary>
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' The literal 1 converts to True, so new instances start active.
    ''' </summary>
    Public a_bol_active As Boolean = 1
    Public a_str_soporteActividad As String = ""
    Public a_str_soporteActividad_codigo As String = ""
    Public a_dbl_duracion As Double = 1
    Public a_int_id_detalleTempario As Integer = 0
    ''' <summary>
    ''' The two _aux text fields are filled only by f_str_enlazarAuxiliares; no constructor or write
    ''' method touches them.
    ''' </summary>
    Public a_str_detalleTempario_aux As String = ""
    Public a_int_id_cargo As Integer = 0
    Public a_str_cargo_aux As String = ""

    ''' <summary>
    ''' Snapshot of the values as loaded; f_strActualizar compares each a_ field with its m_ twin to
    ''' decide which parameters to send. No method refreshes this snapshot after a write.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = 1
    Private m_str_soporteActividad As String = ""
    Private m_str_soporteActividad_codigo As String = ""
    Private m_dbl_duracion As Double = 1
    Private m_int_id_detalleTempario As Integer = 0
    Private m_str_detalleTempario_aux As String = ""
    Private m_int_id_cargo As Integer = 0
    Private m_str_cargo_aux As String = ""

    ''' <summary>
    ''' uid and eid have no public field; they come from the loaded row or from the arguments to
    ''' f_strInsertar and are read through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The same user id is sent as modifier on every write and also as creator on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    <NonSerialized()>
    Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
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
    ''' Constructor for a record not yet stored: it opens the Database and records the user, loading
    ''' no row, so a_int_id stays 0 until f_strInsertar sets it.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        Dim l_conexion As New capadatos.conexion
        m_db = capadatos.conexion.CrearBaseDatos(l_conexion.f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row by id through reg_cat_soporteActividad and copies each non-null column into
    ''' both its a_ and m_ fields, so the pair starts equal and an immediate f_strActualizar sends
    ''' only id and user.
    ''' </summary>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        Dim l_conexion As New capadatos.conexion
        Dim dtr As SqlClient.SqlDataReader = Nothing
        m_db = capadatos.conexion.CrearBaseDatos(l_conexion.f_str_cadenaConexion)
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_cat_soporteActividad")
        comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(comando, "@p_id", DbType.Int32, p_id)
        Try
            dtr = m_db.ExecuteReader(comando)
            ' When the procedure returns no row nothing is copied and no error is raised; every
            ' field keeps its default, so a_int_id stays 0.
            If dtr.Read() Then
                ' Null columns are detected by the runtime type name and skipped, leaving the
                ' default in both fields; for example a null duracion keeps 1 in a_dbl_duracion
                ' and m_dbl_duracion.
                If dtr("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = dtr("id")
                    m_int_id = a_int_id
                End If
                If dtr("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = dtr("uid")
                If dtr("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = dtr("eid")
                If dtr("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = dtr("active")
                    m_bol_active = a_bol_active
                End If
                If dtr("soporteActividad").GetType().ToString() <> "System.DBNull" Then
                    a_str_soporteActividad = dtr("soporteActividad")
                    m_str_soporteActividad = a_str_soporteActividad
                End If
                If dtr("soporteActividad_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_soporteActividad_codigo = dtr("soporteActividad_codigo")
                    m_str_soporteActividad_codigo = a_str_soporteActividad_codigo
                End If
                If dtr("duracion").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_duracion = dtr("duracion")
                    m_dbl_duracion = a_dbl_duracion
                End If
                If dtr("id_detalleTempario").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_detalleTempario = dtr("id_detalleTempario")
                    m_int_id_detalleTempario = a_int_id_detalleTempario
                End If

                If dtr("id_cargo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_cargo = dtr("id_cargo")
                    m_int_id_cargo = a_int_id_cargo
                End If

            End If
        Catch Ex As Exception
            ' The reader is closed here and again in Finally; the IsClosed test makes the second
            ' close do nothing. The rethrown exception carries only the type name and the original
            ' message, not the original exception.
            If dtr IsNot Nothing Then If dtr.IsClosed = False Then dtr.Close()
            Throw New Exception(Me.GetType().Name + "- New   : " + Ex.Message)
        Finally
            If dtr IsNot Nothing Then If dtr.IsClosed = False Then dtr.Close()
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim intResultadoTrn As Integer
        Dim strMensajeError As String = ""
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("upd_cat_soporteActividad")
        comando.CommandType = CommandType.StoredProcedure
        ' The id is always sent; on an instance built without loading a row it is 0 unless
        ' a_int_id was set.
        m_db.AddInParameter(comando, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_soporteActividad <> m_str_soporteActividad Then
            m_db.AddInParameter(comando, "@p_soporteActividad", DbType.String, a_str_soporteActividad)
        End If
        If a_str_soporteActividad_codigo <> m_str_soporteActividad_codigo Then
            m_db.AddInParameter(comando, "@p_soporteActividad_codigo", DbType.String, a_str_soporteActividad_codigo)
        End If
        If a_dbl_duracion <> m_dbl_duracion Then
            m_db.AddInParameter(comando, "@p_duracion", DbType.Double, a_dbl_duracion)
        End If
        If a_int_id_detalleTempario <> m_int_id_detalleTempario Then
            m_db.AddInParameter(comando, "@p_id_detalleTempario", DbType.Int32, a_int_id_detalleTempario)
        End If
        If a_int_id_cargo <> m_int_id_cargo Then
            m_db.AddInParameter(comando, "@p_id_cargo", DbType.Int32, a_int_id_cargo)
        End If
        ' The modifier is added whatever changed, so a call with no changed columns still executes
        ' the procedure.
        m_db.AddInParameter(comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins it; without one the Database runs it on its own
            ' connection.
            If p_trn IsNot Nothing Then
                intResultadoTrn = m_db.ExecuteNonQuery(comando, p_trn)
            Else
                intResultadoTrn = m_db.ExecuteNonQuery(comando)
            End If
        Catch Ex As Exception
            ' Success is judged only by the absence of an exception; the affected-row count in
            ' intResultadoTrn is not inspected.
            strMensajeError = Ex.Message
        End Try
        Return strMensajeError
    End Function

    ''' <summary>
    ''' Inserts a row from the current a_ values and reads back the new id. It stores uid and eid
    ''' first, so they stay set on the instance even when the insert fails.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String,
                                  ByVal p_str_eid As String,
                                  Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        ' Recreates the Database when it is missing, as on a deserialized instance.
        If m_db Is Nothing Then
            Dim l_conexion As New capadatos.conexion
            m_db = capadatos.conexion.CrearBaseDatos(l_conexion.f_str_cadenaConexion)
        End If
        Dim dtr As SqlClient.SqlDataReader = Nothing
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_soporteActividad")
        Dim strMensajeError As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(comando, "@p_eid", DbType.String, m_str_eid)
        ' Every column is sent regardless of the m_ snapshot; active is not among the parameters.
        m_db.AddInParameter(comando, "@p_soporteActividad", DbType.String, a_str_soporteActividad)
        m_db.AddInParameter(comando, "@p_soporteActividad_codigo", DbType.String, a_str_soporteActividad_codigo)
        m_db.AddInParameter(comando, "@p_duracion", DbType.Double, a_dbl_duracion)
        m_db.AddInParameter(comando, "@p_id_detalleTempario", DbType.Int32, a_int_id_detalleTempario)

        m_db.AddInParameter(comando, "@p_id_cargo", DbType.Int32, a_int_id_cargo)
        m_db.AddInParameter(comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dtr = m_db.ExecuteReader(comando, p_trn)
            Else
                dtr = m_db.ExecuteReader(comando)
            End If
            ' The procedure must return a row whose id column is the new key; it is copied into
            ' a_int_id but not into m_int_id.
            If dtr.Read Then
                a_int_id = dtr("id")
            Else
                ' An empty result set is reported as this Spanish message rather than as an
                ' exception.
                strMensajeError = "No se insertó el registro"
            End If
        Catch Ex As Exception
            strMensajeError = Ex.Message
        Finally
            If dtr IsNot Nothing Then If dtr.IsClosed = False Then dtr.Close()
        End Try
        Return strMensajeError
    End Function

    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim intResultadoTrn As Integer
        Dim strMensajeError As String = ""
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("act_cat_soporteActividad")
        comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                intResultadoTrn = m_db.ExecuteNonQuery(comando, p_trn)
            Else
                intResultadoTrn = m_db.ExecuteNonQuery(comando)
            End If
        Catch Ex As Exception
            ' The message is prefixed with the type and method name so callers can tell where it
            ' came from.
            strMensajeError = Me.GetType().Name + " - f_strActivar : " + Ex.Message
        End Try
        Return strMensajeError
    End Function

    ''' <summary>
    ''' Shared variant that takes the id and flag as text and opens its own Database; p_trn is
    ''' required in the signature but may be Nothing to run outside a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer,
                                           ByVal p_trn As Common.DbTransaction) As String
        Dim intResultadoTrn As Integer
        Dim strMensajeError As String = ""
        Dim l_conexion As New capadatos.conexion
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        db = capadatos.conexion.CrearBaseDatos(l_conexion.f_str_cadenaConexion)
        Dim comando As Common.DbCommand = db.GetSqlStringCommand("act_cat_soporteActividad")
        comando.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id throws to the caller instead of coming
        ' back as error text.
        db.AddInParameter(comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" gives False; any other value, including "" or "false", gives
        ' True.
        db.AddInParameter(comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                intResultadoTrn = db.ExecuteNonQuery(comando, p_trn)
            Else
                intResultadoTrn = db.ExecuteNonQuery(comando)
            End If
        Catch Ex As Exception
            strMensajeError = " - f_strActivarXID : " + Ex.Message
        End Try
        Return strMensajeError
    End Function

    Public Shared Function f_dttcat_soporteActividades(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim l_conexion As New capadatos.conexion
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        db = conexion.CrearBaseDatos(l_conexion.f_str_cadenaConexion)
        Dim comando As Common.DbCommand
        If p_str_eid = "" Then
            comando = db.GetSqlStringCommand("sel_cat_soporteActividades")
        Else
            comando = db.GetSqlStringCommand("sel_cat_soporteActividades_m")
            db.AddInParameter(comando, "@p_eid", DbType.String, p_str_eid)
        End If
        comando.CommandType = CommandType.StoredProcedure
        ' Empty filter, order or field list is simply not sent, so the procedure receives only the
        ' options the caller gave.
        If p_str_filtro <> "" Then db.AddInParameter(comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(comando, "@p_campos", DbType.String, p_str_campos)
        Try
            ds = db.ExecuteDataSet(comando)
            ' The first result table is renamed so callers and bindings can find it by the catalog
            ' name.
            ds.Tables(0).TableName = "cat_soporteActividad"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_soporteActividades : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid-based choice as the listing above, but with the lis_ procedures and no filter,
    ''' order or field options.
    ''' </summary>
    Public Shared Function f_dttListacat_soporteActividades(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim l_conexion As New capadatos.conexion
        Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        db = conexion.CrearBaseDatos(l_conexion.f_str_cadenaConexion)
        Dim comando As Common.DbCommand
        If p_str_eid = "" Then
            comando = db.GetSqlStringCommand("lis_cat_soporteActividades")
        Else
            comando = db.GetSqlStringCommand("lis_cat_soporteActividades_m")
            db.AddInParameter(comando, "@p_eid", DbType.String, p_str_eid)
        End If
        comando.CommandType = CommandType.StoredProcedure
        Try
            ds = db.ExecuteDataSet(comando)
            ds.Tables(0).TableName = "cat_soporteActividad"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_soporteActividades : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the two auxiliary name fields for a_int_id. They are set only when the procedure
    ''' returns exactly one table with exactly one row; any other shape leaves them unchanged
    ''' without error.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_cat_soporteActividad_aux")
        comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(comando, "@p_id", DbType.Int32, a_int_id)
        Try
            ds = m_db.ExecuteDataSet(comando)
            If ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count = 1 Then
                ' Column values are converted to String implicitly; a failure here is wrapped into
                ' the exception thrown below.
                a_str_detalleTempario_aux = ds.Tables(0).Rows(0)("detalleTempario")
                a_str_cargo_aux = ds.Tables(0).Rows(0)("cargo")
            End If
        Catch Ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + Ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs ins_cat_soporteActividad_aux with the uid and six text values; its body matches
    ''' f_strInsertar_cat_soporteActividad_aux and it does not use the instance fields, only m_db.
    ''' </summary>
    Public Function f_strActualizar_cat_soporteActividad_aux(ByVal p_str_uid As String, p_str_soporteActividad As String,
                                                            p_str_soporteActividad_codigo As String,
                                                            p_str_soporteActividad_detalleTempario_detalleTempario As String,
                                                            p_str_soporteActividad_detalleTempario_detalleTempario_codigo As String,
                                                            p_str_soporteActividad_cargo_cargo As String,
                                                            p_str_soporteActividad_cargo_cargo_codigo As String) As String
        Dim ds As New DataSet
        Dim strMensajeError As String = ""
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_soporteActividad_aux")
        comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(comando, "@p_soporteActividad", DbType.String, p_str_soporteActividad)
        m_db.AddInParameter(comando, "@p_soporteActividad_codigo", DbType.String, p_str_soporteActividad_codigo)
        m_db.AddInParameter(comando, "@p_soporteActividad_detalleTempario_detalleTempario", DbType.String, p_str_soporteActividad_detalleTempario_detalleTempario)
        m_db.AddInParameter(comando, "@p_soporteActividad_detalleTempario_detalleTempario_codigo", DbType.String, p_str_soporteActividad_detalleTempario_detalleTempario_codigo)
        m_db.AddInParameter(comando, "@p_soporteActividad_cargo_cargo", DbType.String, p_str_soporteActividad_cargo_cargo)
        m_db.AddInParameter(comando, "@p_soporteActividad_cargo_cargo_codigo", DbType.String, p_str_soporteActividad_cargo_cargo_codigo)
        Try
            ds = m_db.ExecuteDataSet(comando)
            ' The result is the v_count value from the first row of the last table, converted to
            ' text; when that table is empty the Rows(0) access throws and the caught message is
            ' returned instead.
            strMensajeError = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ' The DataSet is disposed only on the success path; on an exception it is left to the
            ' garbage collector.
            ds.Dispose()
        Catch Ex As Exception
            strMensajeError = Ex.Message
        End Try
        Return strMensajeError
    End Function

    ''' <summary>
    ''' Sends the uid and the six text values to ins_cat_soporteActividad_aux using the instance
    ''' Database, ignoring the a_ fields.
    ''' </summary>
    Public Function f_strInsertar_cat_soporteActividad_aux(ByVal p_str_uid As String, p_str_soporteActividad As String,
                                                            p_str_soporteActividad_codigo As String,
                                                            p_str_soporteActividad_detalleTempario_detalleTempario As String,
                                                            p_str_soporteActividad_detalleTempario_detalleTempario_codigo As String,
                                                            p_str_soporteActividad_cargo_cargo As String,
                                                            p_str_soporteActividad_cargo_cargo_codigo As String) As String
        Dim ds As New DataSet
        Dim strMensajeError As String = ""
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_cat_soporteActividad_aux")
        comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(comando, "@p_soporteActividad", DbType.String, p_str_soporteActividad)
        m_db.AddInParameter(comando, "@p_soporteActividad_codigo", DbType.String, p_str_soporteActividad_codigo)
        m_db.AddInParameter(comando, "@p_soporteActividad_detalleTempario_detalleTempario", DbType.String, p_str_soporteActividad_detalleTempario_detalleTempario)
        m_db.AddInParameter(comando, "@p_soporteActividad_detalleTempario_detalleTempario_codigo", DbType.String, p_str_soporteActividad_detalleTempario_detalleTempario_codigo)
        m_db.AddInParameter(comando, "@p_soporteActividad_cargo_cargo", DbType.String, p_str_soporteActividad_cargo_cargo)
        m_db.AddInParameter(comando, "@p_soporteActividad_cargo_cargo_codigo", DbType.String, p_str_soporteActividad_cargo_cargo_codigo)
        Try
            ds = m_db.ExecuteDataSet(comando)
            ' On success the caller receives the v_count text, and on failure an exception
            ' message, so both come back through the same string and the caller must tell them
            ' apart.
            strMensajeError = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch Ex As Exception
            strMensajeError = Ex.Message
        End Try
        Return strMensajeError
    End Function
End Class
End Namespace
