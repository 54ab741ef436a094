' Maps one record of the detalle tempario catalogue to an object and reads and writes it through
' stored procedures on an Enterprise Library Database. The public a_ fields hold the values a
' caller edits. The private m_ fields hold the values as they were loaded, and f_strActualizar
' compares the two sets so it sends only the fields that changed. Loading by id fills both sets,
' and f_strInsertar writes a_int_id back once the row exists. The instance methods use the shared
' m_db handle, while the Shared functions create their own Database on each call. Insert, update
' and activate calls report failure as returned message text, with an empty string meaning
' success, whereas the list functions and the loading constructor throw.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
''' <summary>
''' Marked Serializable so the edited values, the loaded snapshot, uid, eid and the user id travel
''' with the object.
''' </summary>
<Serializable()>Public Class cat_detalleTempario
#Region " Propiedades Automaticas "

    ''' <summary>
    ''' Editable values a caller sets before calling f_strInsertar or f_strActualizar. The defaults
    ''' are what a new record is inserted with if the caller leaves them untouched.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_detalleTempario As String = ""
    Public a_str_detalleTempario_codigo As String = ""
    ''' <summary>
    ''' The quantities and orden default to 1, not 0, so a record inserted without setting them is
    ''' stored with 1.
    ''' </summary>
    Public a_dbl_cantidadEstandar As Double = 1
    Public a_int_orden As Integer = 1
    Public a_dbl_cantidadTropicalizada As Double = 1
    Public a_int_id_catalogo As Integer = 0
    ''' <summary>
    ''' The _aux strings are display text filled only by f_str_enlazarAuxiliares. No insert or
    ''' update call sends them.
    ''' </summary>
    Public a_str_catalogo_aux As String = ""
    Public a_int_id_catalogo_tempario As Integer = 0
    Public a_str_catalogo_tempario_aux As String = ""
    Public a_int_id_pruebaCheckList As Integer = 0
    Public a_str_pruebaCheckList_aux As String = ""
    Public a_int_id_Sistema As Integer = 0
    Public a_str_Sistema_aux As String = ""
    Public a_int_id_detalleTempario_padre As Integer = 0
    Public a_str_detalleTempario_padre_aux As String = ""

#End Region

#Region " Variables Miembro "

    ''' <summary>
    ''' Snapshot of each a_ field as last read by the loading constructor. f_strActualizar sends a
    ''' field only when its a_ value differs from this copy. Nothing here refreshes the snapshot
    ''' after an insert or update, so it still holds the loaded or default values.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_detalleTempario As String = ""
    Private m_str_detalleTempario_codigo As String = ""
    Private m_dbl_cantidadEstandar As Double = 1
    Private m_int_orden As Integer = 1
    Private m_dbl_cantidadTropicalizada As Double = 1
    Private m_int_id_catalogo As Integer = 0
    Private m_str_catalogo_aux As String = ""
    Private m_int_id_catalogo_tempario As Integer = 0
    Private m_str_catalogo_tempario_aux As String = ""
    Private m_int_id_pruebaCheckList As Integer = 0
    Private m_str_pruebaCheckList_aux As String = ""
    Private m_int_id_Sistema As Integer = 0
    Private m_str_Sistema_aux As String = ""
    Private m_int_id_detalleTempario_padre As Integer = 0
    Private m_str_detalleTempario_padre_aux As String = ""

    ''' <summary>
    ''' uid and eid are set either by the loading constructor or by f_strInsertar, and are exposed
    ''' only through f_str_getUid and f_str_getEid.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id sent as the modifying user on update and activate, and as both the creating and the
    ''' modifying user on insert. The parameterless constructor leaves it at 0.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' This field is not serialized, so it is Nothing after deserialization. Only f_strInsertar,
    ''' f_strActualizar and f_strActivar recreate it, and every other instance method uses it as it is.
    ''' </summary>
    <NonSerialized()> Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

#End Region

    ''' <summary>
    ''' Leaves every field at its default, including a user id of 0.
    ''' </summary>
    Public Sub New()

    End Sub

#Region " Objetos "

    ''' <summary>
    ''' Runs the stored procedure named by p_str_procedimiento and reduces its last result set to
    ''' one string. Both eid branches build the same command, and the eid parameter is added only
    ''' when eid is non-empty. The tempario and user ids are added only when they are greater than
    ''' 0. With one row and one column holding OK, it returns OK. With two rows, or two columns, it
    ''' returns a warning naming the procedure. With no rows, it returns an empty string.
    ''' </summary>
    Public Shared Function f_str_ejecutarResumenDetalleTempario(ByVal p_int_idTempario As Integer, ByVal p_str_procedimiento As String, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String

        Dim v_ds As New DataSet
        Dim v_cmd As DbCommand
        Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            v_cmd = v_db.GetSqlStringCommand(p_str_procedimiento)
        Else
            v_cmd = v_db.GetSqlStringCommand(p_str_procedimiento)
            v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        v_cmd.CommandType = CommandType.StoredProcedure
        If p_int_idTempario > 0 Then
            v_db.AddInParameter(v_cmd, "@p_id_tempario", DbType.Int32, p_int_idTempario)
        End If
        If p_int_idUsuario > 0 Then
            v_db.AddInParameter(v_cmd, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
        End If
        Try
            v_ds = v_db.ExecuteDataSet(v_cmd)

            ' The last table is the one inspected, so a procedure may emit earlier result sets
            ' before its final single-value answer.
            v_ds.Tables(v_ds.Tables.Count - 1).TableName = "cat_detalleTempario"

            With v_ds.Tables(v_ds.Tables.Count - 1)
                If .Rows.Count > 0 Then
                    If (.Columns.Count > 1) Or (.Rows.Count > 1) Then
                        Return "No se devolvio un String, revisar el SP " & p_str_procedimiento
                    End If
                    ' The cell is converted implicitly to String. A DBNull cell fails that
                    ' conversion, which lands in the Catch and comes back as prefixed error text.
                    Return .Rows(0).Item(0)
                End If
            End With
            Return ""
        Catch ex As Exception
            ' A missing procedure is matched by its Spanish or English server message and treated
            ' as having no summary, so it returns an empty string instead of error text.
            If ex.Message.Contains("No se encontró el procedimiento almacenado") Or ex.Message.Contains("Could not find stored procedure") Then
                Return ""
            Else
                Return "f_str_ejecutarResumenDetalleTempario : " & ex.Message
            End If

        End Try

    End Function

    ''' <summary>
    ''' Always sends all four parameters, eid included even when empty, and returns the first cell
    ''' of the first result set. An empty result raises an index error that the Catch turns into
    ''' text prefixed with the function name. A caller therefore cannot tell a result value from an
    ''' error except by inspecting the text.
    ''' </summary>
    Public Shared Function f_str_asignarPruebaChecklist(ByVal p_int_idTempario As Integer, ByVal p_int_idPruebaCheckList As Integer, ByVal p_str_eid As String, ByVal p_int_idUsuario As Integer) As String

        Dim v_ds As New DataSet
        Dim v_cmd As DbCommand
        Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        v_cmd = v_db.GetSqlStringCommand("_asignarPruebaChecklistADetalleTempario")
        v_cmd.CommandType = CommandType.StoredProcedure
        v_db.AddInParameter(v_cmd, "@p_idTempario", DbType.Int32, p_int_idTempario)
        v_db.AddInParameter(v_cmd, "@p_idPruebaCheckList", DbType.Int32, p_int_idPruebaCheckList)
        v_db.AddInParameter(v_cmd, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
        v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)

        Try
            v_ds = v_db.ExecuteDataSet(v_cmd)
            v_ds.Tables(0).TableName = "cat_detalleTempario"
            Return v_ds.Tables(0).Rows(0).Item(0)
        Catch ex As Exception
            Return "f_str_asignarPruebaChecklist : " & ex.Message
        End Try

    End Function

#End Region

#Region " Propiedades "

    ''' <summary>
    ''' uid and eid are private fields, so these getters are the only way to read them after loading
    ''' or inserting.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

#End Region
    ''' <summary>
    ''' Use this constructor for a record that is about to be inserted. Only the user id is set, and
    ''' every other field keeps its default.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        ' Acá va el código de inicialización. 
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
#Region " Métodos Generador "

    ''' <summary>
    ''' Loads the record with id p_id into both the a_ fields and the m_ snapshot, so a following
    ''' f_strActualizar sends nothing but id and user until fields are edited. m_db is already set
    ''' by its field initializer when this body runs. If no row comes back, the object keeps its
    ''' defaults, a_int_id stays 0, and no error is raised. The reader is cast implicitly to
    ''' SqlDataReader, so this path expects the SQL Server client provider.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        ' Acá va el código de inicialización. 
        Dim v_Rs As SqlClient.SqlDataReader = Nothing
        Dim v_cmd As DbCommand = m_db.GetSqlStringCommand("reg_cat_detalleTempario")
        v_cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, p_id)

        Try
            v_Rs = m_db.ExecuteReader(v_cmd)
            If v_Rs.Read Then
                ' A NULL column comes back as DBNull, whose type name is System.DBNull. Such a
                ' column is skipped and its field keeps the default.
                If v_Rs.Item("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = CType(v_Rs.Item("id"), Integer)
                    m_int_id = a_int_id
                End If
                If v_Rs.Item("uid").GetType.ToString <> "System.DBNull" Then
                    ' uid and eid have no public a_ counterpart, so only the private fields are
                    ' filled.
                    m_str_uid = CType(v_Rs.Item("uid"), String)
                End If
                If v_Rs.Item("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = CType(v_Rs.Item("eid"), String)
                End If
                If v_Rs.Item("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = CType(v_Rs.Item("active"), Boolean)
                    m_bol_active = a_bol_active
                End If
                If v_Rs.Item("detalleTempario").GetType.ToString <> "System.DBNull" Then
                    a_str_detalleTempario = CType(v_Rs.Item("detalleTempario"), String)
                    m_str_detalleTempario = a_str_detalleTempario
                End If
                If v_Rs.Item("detalleTempario_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_detalleTempario_codigo = CType(v_Rs.Item("detalleTempario_codigo"), String)
                    m_str_detalleTempario_codigo = a_str_detalleTempario_codigo
                End If
                If v_Rs.Item("cantidadEstandar").GetType.ToString <> "System.DBNull" Then
                    a_dbl_cantidadEstandar = CType(v_Rs.Item("cantidadEstandar"), Double)
                    m_dbl_cantidadEstandar = a_dbl_cantidadEstandar
                End If
                If v_Rs.Item("orden").GetType.ToString <> "System.DBNull" Then
                    a_int_orden = CType(v_Rs.Item("orden"), Integer)
                    m_int_orden = a_int_orden
                End If
                If v_Rs.Item("cantidadTropicalizada").GetType.ToString <> "System.DBNull" Then
                    a_dbl_cantidadTropicalizada = CType(v_Rs.Item("cantidadTropicalizada"), Double)
                    m_dbl_cantidadTropicalizada = a_dbl_cantidadTropicalizada
                End If
                If v_Rs.Item("id_catalogo").GetType.ToString <> "System.DBNull" Then
                    a_int_id_catalogo = CType(v_Rs.Item("id_catalogo"), Integer)
                    m_int_id_catalogo = a_int_id_catalogo
                End If
                ' The reader column is read under the name id_catalogo.tempario exactly as
                ' written, while the insert and update parameters use @p_id_catalogo_tempario.
                If v_Rs.Item("id_catalogo.tempario").GetType.ToString <> "System.DBNull" Then
                    a_int_id_catalogo_tempario = CType(v_Rs.Item("id_catalogo.tempario"), Integer)
                    m_int_id_catalogo_tempario = a_int_id_catalogo_tempario
                End If
                If v_Rs.Item("id_pruebaCheckList").GetType.ToString <> "System.DBNull" Then
                    a_int_id_pruebaCheckList = CType(v_Rs.Item("id_pruebaCheckList"), Integer)
                    m_int_id_pruebaCheckList = a_int_id_pruebaCheckList
                End If
                If v_Rs.Item("id_Sistema").GetType.ToString <> "System.DBNull" Then
                    a_int_id_Sistema = CType(v_Rs.Item("id_Sistema"), Integer)
                    m_int_id_Sistema = a_int_id_Sistema
                End If
                If v_Rs.Item("id_detalleTempario_padre").GetType.ToString <> "System.DBNull" Then
                    a_int_id_detalleTempario_padre = CType(v_Rs.Item("id_detalleTempario_padre"), Integer)
                    m_int_id_detalleTempario_padre = a_int_id_detalleTempario_padre
                End If

            End If
        Catch ex As Exception
            ' The reader is closed here before the exception is wrapped with the type name. The
            ' IsClosed check lets the Finally block run the same close without a second attempt.
            If Not v_Rs Is Nothing Then
                If v_Rs.IsClosed = False Then v_Rs.Close()
            End If
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            If Not v_Rs Is Nothing Then
                If v_Rs.IsClosed = False Then v_Rs.Close()
            End If
        End Try
    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Permite actualizar un elemento en la base de datos, recibe parámetros,
    ''' devuelve valor.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim v_int_retorno As Integer
        Dim v_strRetorno As String = ""

        ' After deserialization m_db is Nothing, so it is rebuilt here before any command is
        ' created.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("upd_cat_detalleTempario")

        dbCommand.CommandType = CommandType.StoredProcedure

        ' id is always sent because it identifies the row. Each following field goes only when its
        ' a_ value differs from its m_ snapshot. For example, if orden was loaded as 1 and set to
        ' 3, @p_orden=3 is sent, while unchanged fields are left out entirely.
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_detalleTempario <> m_str_detalleTempario Then m_db.AddInParameter(dbCommand, "@p_detalleTempario", DbType.String, a_str_detalleTempario)
        If a_str_detalleTempario_codigo <> m_str_detalleTempario_codigo Then m_db.AddInParameter(dbCommand, "@p_detalleTempario_codigo", DbType.String, a_str_detalleTempario_codigo)
        If a_dbl_cantidadEstandar <> m_dbl_cantidadEstandar Then m_db.AddInParameter(dbCommand, "@p_cantidadEstandar", DbType.Double, a_dbl_cantidadEstandar)
        If a_int_orden <> m_int_orden Then m_db.AddInParameter(dbCommand, "@p_orden", DbType.Int32, a_int_orden)
        If a_dbl_cantidadTropicalizada <> m_dbl_cantidadTropicalizada Then m_db.AddInParameter(dbCommand, "@p_cantidadTropicalizada", DbType.Double, a_dbl_cantidadTropicalizada)
        If a_int_id_catalogo <> m_int_id_catalogo Then m_db.AddInParameter(dbCommand, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        If a_int_id_catalogo_tempario <> m_int_id_catalogo_tempario Then m_db.AddInParameter(dbCommand, "@p_id_catalogo_tempario", DbType.Int32, a_int_id_catalogo_tempario)
        If a_int_id_pruebaCheckList <> m_int_id_pruebaCheckList Then m_db.AddInParameter(dbCommand, "@p_id_pruebaCheckList", DbType.Int32, a_int_id_pruebaCheckList)
        If a_int_id_Sistema <> m_int_id_Sistema Then m_db.AddInParameter(dbCommand, "@p_id_Sistema", DbType.Int32, a_int_id_Sistema)
        If a_int_id_detalleTempario_padre <> m_int_id_detalleTempario_padre Then m_db.AddInParameter(dbCommand, "@p_id_detalleTempario_padre", DbType.Int32, a_int_id_detalleTempario_padre)
        ' The modifying user is always sent, even when no data field changed.
        m_db.AddInParameter(dbCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' When a transaction is passed, the command runs inside it, so the caller controls
            ' commit or rollback together with other calls.
            If Not p_trn Is Nothing Then
                v_int_retorno = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                v_int_retorno = m_db.ExecuteNonQuery(dbCommand)
            End If
        Catch ex As Exception
            ' Returns the raw exception message with no method prefix. The affected-row count is
            ' not checked, so an update matching no row still returns an empty string.
            v_strRetorno = ex.Message
        End Try
        Return (v_strRetorno)
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Permite insertar un elemento en la base de datos con el objeto seleccionado,
    ''' recibe parámetros, devuelve valor.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Stores uid and eid in the members before running the insert, so the getters return them
        ' even when the insert fails.
        Dim v_Rs As SqlClient.SqlDataReader = Nothing

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim v_cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_detalleTempario")

        Dim v_ret As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        v_cmd.CommandType = CommandType.StoredProcedure

        ' Every editable field is sent regardless of the snapshot, except active, which this
        ' procedure does not receive. The same user id fills both the creator and the modifier.
        m_db.AddInParameter(v_cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(v_cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(v_cmd, "@p_detalleTempario", DbType.String, a_str_detalleTempario)
        m_db.AddInParameter(v_cmd, "@p_detalleTempario_codigo", DbType.String, a_str_detalleTempario_codigo)
        m_db.AddInParameter(v_cmd, "@p_cantidadEstandar", DbType.Double, a_dbl_cantidadEstandar)
        m_db.AddInParameter(v_cmd, "@p_orden", DbType.Int32, a_int_orden)
        m_db.AddInParameter(v_cmd, "@p_cantidadTropicalizada", DbType.Double, a_dbl_cantidadTropicalizada)
        m_db.AddInParameter(v_cmd, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        m_db.AddInParameter(v_cmd, "@p_id_catalogo_tempario", DbType.Int32, a_int_id_catalogo_tempario)
        m_db.AddInParameter(v_cmd, "@p_id_pruebaCheckList", DbType.Int32, a_int_id_pruebaCheckList)
        m_db.AddInParameter(v_cmd, "@p_id_Sistema", DbType.Int32, a_int_id_Sistema)
        m_db.AddInParameter(v_cmd, "@p_id_detalleTempario_padre", DbType.Int32, a_int_id_detalleTempario_padre)
        m_db.AddInParameter(v_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(v_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                v_Rs = m_db.ExecuteReader(v_cmd, p_trn)
            Else
                v_Rs = m_db.ExecuteReader(v_cmd)
            End If
            ' The procedure is expected to return the new id in an id column of its first row, and
            ' that value becomes a_int_id for later calls. m_int_id and the m_ snapshot are not
            ' updated here.
            If v_Rs.Read Then

                a_int_id = CType(v_Rs.Item("id"), Integer)
            Else
                ' No row means the procedure inserted nothing visible to this code, which is
                ' reported as a message rather than thrown.
                v_ret = "No se insertó el registro"
            End If
        Catch ex As Exception
            'manejo del error                 
            v_ret = ex.Message
        Finally
            If Not v_Rs Is Nothing Then
                If v_Rs.IsClosed = False Then v_Rs.Close()
            End If
        End Try

        Return (v_ret)
    End Function

    ''' <summary>
    ''' Sends only id, active and user, so a caller sets a_bol_active and then calls this method to
    ''' change the active flag without touching other columns. Failure text is prefixed with the
    ''' type name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim v_int_retorno As Integer
        Dim v_strRetorno As String = ""

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("act_cat_detalleTempario")

        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                v_int_retorno = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                v_int_retorno = m_db.ExecuteNonQuery(dbCommand)
            End If
        Catch ex As Exception
            v_strRetorno = Me.GetType().Name & " - f_strActivar : " & ex.Message
        End Try
        Return (v_strRetorno)
    End Function

    ''' <summary>
    ''' Shared variant for callers holding only an id and a flag as strings. It builds its own
    ''' Database, so any transaction passed must belong to a compatible connection. p_trn may be
    ''' Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim v_int_retorno As Integer
        Dim v_strRetorno As String = ""


        Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbCommand As DbCommand = v_db.GetSqlStringCommand("act_cat_detalleTempario")
        dbCommand.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id throws to the caller instead of coming
        ' back as text.
        v_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string 0 means inactive. For example, 0 gives False, while 1, an empty
        ' string or false all give True.
        v_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        v_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                v_int_retorno = v_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                v_int_retorno = v_db.ExecuteNonQuery(dbCommand)
            End If

        Catch ex As Exception
            v_strRetorno = " - f_strActivarXID : " & ex.Message
        End Try
        Return (v_strRetorno)

    End Function


#End Region

#Region " Métodos Públicos "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Trae un listado de cat_detalleTemparios filtrado y campos solicitado.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Shared Function f_dttcat_detalleTemparios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        ' An empty eid selects sel_cat_detalleTemparios. A non-empty eid selects the _m variant
        ' and passes eid to it. Filter, order and field list are each sent only when non-empty, so
        ' empty strings fall back to whatever the procedure does without them. The first result
        ' table is returned, renamed cat_detalleTempario. Errors are rethrown with the function
        ' name prefixed.
        Dim v_ds As New DataSet
        Dim v_cmd As DbCommand
        Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            v_cmd = v_db.GetSqlStringCommand("sel_cat_detalleTemparios")
        Else
            v_cmd = v_db.GetSqlStringCommand("sel_cat_detalleTemparios_m")
            v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        v_cmd.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then
            v_db.AddInParameter(v_cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            v_db.AddInParameter(v_cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            v_db.AddInParameter(v_cmd, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            v_ds = v_db.ExecuteDataSet(v_cmd)
            v_ds.Tables(0).TableName = "cat_detalleTempario"
            Return v_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_detalleTemparios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid switch as f_dttcat_detalleTemparios, but with no filter, order or fields. It
    ''' returns the first table and throws on error.
    ''' </summary>
    Public Shared Function f_dttListacat_detalleTemparios(ByVal p_str_eid As String) As DataTable
        Dim v_ds As New DataSet
        Dim v_cmd As DbCommand
        Dim v_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            v_cmd = v_db.GetSqlStringCommand("lis_cat_detalleTemparios")
        Else
            v_cmd = v_db.GetSqlStringCommand("lis_cat_detalleTemparios_m")
            v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        v_cmd.CommandType = CommandType.StoredProcedure
        Try
            v_ds = v_db.ExecuteDataSet(v_cmd)
            v_ds.Tables(0).TableName = "cat_detalleTempario"
            Return v_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_detalleTemparios : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Needs a_int_id set by loading or inserting, and a non-Nothing m_db. The _aux display strings
    ''' are filled only when exactly one table with exactly one row comes back. Otherwise they are
    ''' left as they were, without any error.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim v_ds As New DataSet
        Dim v_cmd As DbCommand = m_db.GetSqlStringCommand("reg_cat_detalleTempario_aux")
        v_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            v_ds = m_db.ExecuteDataSet(v_cmd)
            If v_ds.Tables.Count = 1 Then
                If v_ds.Tables(0).Rows.Count = 1 Then
                    ' Each cell is converted implicitly to String, so a NULL in any of these five
                    ' columns raises an error. That error is rethrown with the type name prefixed.
                    a_str_catalogo_aux = v_ds.Tables(0).Rows(0).Item("catalogo")
                    a_str_catalogo_tempario_aux = v_ds.Tables(0).Rows(0).Item("catalogo_tempario")
                    a_str_pruebaCheckList_aux = v_ds.Tables(0).Rows(0).Item("pruebaCheckList")
                    a_str_Sistema_aux = v_ds.Tables(0).Rows(0).Item("Sistema")
                    a_str_detalleTempario_padre_aux = v_ds.Tables(0).Rows(0).Item("detalleTempario_padre")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Permite listar los soportes de actividades asociados a este detalleTempario
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------

    Public Function f_dtt_soporteActividades(ByVal p_str_eid As String) As DataTable
        ' Lists the rows linked to this record by a_int_id, using the same eid switch as the list
        ' functions. The table is renamed cat_detalleTempario even though it holds linked rows.
        ' The error prefix reads f_dttsoporteActividad.
        Dim v_ds As New DataSet
        Dim v_cmd As DbCommand
        If p_str_eid = "" Then
            v_cmd = m_db.GetSqlStringCommand("sel_cat_soporteActividadesXdetalleTempario")
        Else
            v_cmd = m_db.GetSqlStringCommand("sel_cat_soporteActividadesXdetalleTempario_m")
            m_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        v_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd, "@p_id_detalleTempario", DbType.Int32, a_int_id)
        Try
            v_ds = m_db.ExecuteDataSet(v_cmd)
            v_ds.Tables(0).TableName = "cat_detalleTempario"
            Return v_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttsoporteActividad : " & ex.Message)
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Permite listar los versiones de equipos en detalleTemparios asociados a este
    ''' detalleTempario
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------

    Public Function f_dtt_versionEquipo_detalleTemparios(ByVal p_str_eid As String) As DataTable
        ' Same pattern as f_dtt_soporteActividades for the linked equipment version rows, keyed by
        ' a_int_id. The error prefix reads f_dttversionEquipo_detalleTempario.
        Dim v_ds As New DataSet
        Dim v_cmd As DbCommand
        If p_str_eid = "" Then
            v_cmd = m_db.GetSqlStringCommand("sel_cat_versionEquipo_detalleTempariosXdetalleTempario")
        Else
            v_cmd = m_db.GetSqlStringCommand("sel_cat_versionEquipo_detalleTempariosXdetalleTempario_m")
            m_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        v_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(v_cmd, "@p_id_detalleTempario", DbType.Int32, a_int_id)
        Try
            v_ds = m_db.ExecuteDataSet(v_cmd)
            v_ds.Tables(0).TableName = "cat_detalleTempario"
            Return v_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttversionEquipo_detalleTempario : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Calls ins_cat_detalleTempario_aux, the same procedure and the same parameters as
    ''' f_strInsertar_cat_detalleTempario_aux. Related records are passed by their text names and
    ''' codes rather than by ids.
    ''' </summary>
    Public Function f_strActualizar_cat_detalleTempario_aux(ByVal p_str_uid As String, _
                                                            ByVal p_str_detalleTempario As String, _
                                                            ByVal p_str_detalleTempario_codigo As String, _
                                                            ByVal p_str_detalleTempario_catalogo_catalogo As String, _
                                                            ByVal p_str_detalleTempario_catalogo_catalogo_codigo As String, _
                                                            ByVal p_str_detalleTempario_catalogo_tempario_catalogo_tempario As String, _
                                                            ByVal p_str_detalleTempario_pruebaCheckList_pruebaCheckList As String, _
                                                            ByVal p_str_detalleTempario_pruebaCheckList_pruebaCheckList_codigo As String, _
                                                            ByVal p_str_detalleTempario_sistema_sistema As String, _
                                                            ByVal p_str_detalleTempario_sistema_sistema_codigo As String) As String

        Dim v_ds As New DataSet
        Dim v_str_v_count As String = ""
        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("ins_cat_detalleTempario_aux")
        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)

        m_db.AddInParameter(dbCommand, "@p_detalleTempario", DbType.String, p_str_detalleTempario)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_codigo", DbType.String, p_str_detalleTempario_codigo)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_catalogo_catalogo", DbType.String, p_str_detalleTempario_catalogo_catalogo)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_catalogo_catalogo_codigo", DbType.String, p_str_detalleTempario_catalogo_catalogo_codigo)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_catalogo_tempario_catalogo_tempario", DbType.String, p_str_detalleTempario_catalogo_tempario_catalogo_tempario)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_pruebaCheckList_pruebaCheckList", DbType.String, p_str_detalleTempario_pruebaCheckList_pruebaCheckList)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_detalleTempario_pruebaCheckList_pruebaCheckList_codigo)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_sistema_sistema", DbType.String, p_str_detalleTempario_sistema_sistema)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_sistema_sistema_codigo", DbType.String, p_str_detalleTempario_sistema_sistema_codigo)

        Try
            v_ds = m_db.ExecuteDataSet(dbCommand)
            ' The result is the v_count column of the first row of the last table. On any failure
            ' the exception message is returned through the same string, so a caller must tell a
            ' count from an error text itself.
            v_str_v_count = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0).Item("v_count")
            ' The DataSet is disposed only on the success path, once v_count has been copied out.
            v_ds.Dispose()
        Catch ex As Exception
            v_str_v_count = ex.Message
        End Try

        Return v_str_v_count

    End Function

    ''' <summary>
    ''' Passes every related record as text and returns the v_count cell of the last result table,
    ''' or the exception message on failure. It uses the instance m_db, so after deserialization it
    ''' needs that handle rebuilt first, for example through f_strInsertar or f_strActualizar.
    ''' </summary>
    Public Function f_strInsertar_cat_detalleTempario_aux(ByVal p_str_uid As String, _
                                                        ByVal p_str_detalleTempario As String, _
                                                        ByVal p_str_detalleTempario_codigo As String, _
                                                        ByVal p_str_detalleTempario_catalogo_catalogo As String, _
                                                        ByVal p_str_detalleTempario_catalogo_catalogo_codigo As String, _
                                                        ByVal p_str_detalleTempario_catalogo_tempario_catalogo_tempario As String, _
                                                        ByVal p_str_detalleTempario_pruebaCheckList_pruebaCheckList As String, _
                                                        ByVal p_str_detalleTempario_pruebaCheckList_pruebaCheckList_codigo As String, _
                                                        ByVal p_str_detalleTempario_sistema_sistema As String, _
                                                        ByVal p_str_detalleTempario_sistema_sistema_codigo As String) As String
        Dim v_ds As New DataSet
        Dim v_str_v_count As String = ""
        Dim dbCommand As DbCommand = m_db.GetSqlStringCommand("ins_cat_detalleTempario_aux")
        dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)

        m_db.AddInParameter(dbCommand, "@p_detalleTempario", DbType.String, p_str_detalleTempario)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_codigo", DbType.String, p_str_detalleTempario_codigo)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_catalogo_catalogo", DbType.String, p_str_detalleTempario_catalogo_catalogo)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_catalogo_catalogo_codigo", DbType.String, p_str_detalleTempario_catalogo_catalogo_codigo)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_catalogo_tempario_catalogo_tempario", DbType.String, p_str_detalleTempario_catalogo_tempario_catalogo_tempario)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_pruebaCheckList_pruebaCheckList", DbType.String, p_str_detalleTempario_pruebaCheckList_pruebaCheckList)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_detalleTempario_pruebaCheckList_pruebaCheckList_codigo)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_sistema_sistema", DbType.String, p_str_detalleTempario_sistema_sistema)
        m_db.AddInParameter(dbCommand, "@p_detalleTempario_sistema_sistema_codigo", DbType.String, p_str_detalleTempario_sistema_sistema_codigo)
        Try
            v_ds = m_db.ExecuteDataSet(dbCommand)
            v_str_v_count = v_ds.Tables(v_ds.Tables.Count - 1).Rows(0).Item("v_count")
            v_ds.Dispose()
        Catch ex As Exception
            v_str_v_count = ex.Message
        End Try
        Return v_str_v_count
    End Function
End Class

End Namespace
