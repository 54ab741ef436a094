' Reads and writes one record of a replacement catalog, and the records linked to it, through
' stored procedures on a database object made by conexion. The constructor that takes an id loads
' a row and copies each column into two fields: a public a_ field that callers edit and a private
' m_ field that keeps the loaded value. f_strActualizar later compares the two and sends only what
' changed. Most write methods return an empty string on success and the exception text on failure.
' The shared list methods, the constructor that loads a row and the lookup methods throw a wrapped
' exception instead.
Imports System.Data.Common
Namespace capadatos.samm_datos
''' <summary>
''' Because m_db is marked NonSerialized, a deserialized instance has m_db = Nothing. Of the
''' instance methods, only f_strInsertar rebuilds it, so the others need an object built by a
''' constructor in the current process.
''' </summary>
<Serializable()> Public Class cat_reemplazo

    ''' <summary>
    ''' These public fields are the editable values that insert, update and activate send. The three
    ''' _aux strings are display values that only f_str_enlazarAuxiliares fills; none of the write
    ''' methods sends them.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_reemplazo As String = ""
    Public a_str_reemplazo_codigo As String = ""
    Public a_int_id_tipoReemplazo As Integer = 0
    Public a_str_tipoReemplazo_aux As String = ""
    Public a_int_id_catalogo_repuesto As Integer = 0
    Public a_str_catalogo_repuesto_aux As String = ""
    Public a_int_id_catalogo_repuesto_1 As Integer = 0
    Public a_str_catalogo_repuesto_1_aux As String = ""

    ''' <summary>
    ''' These hold the values as they were when loaded and serve only as the baseline for change
    ''' detection in f_strActualizar. Nothing in this class refreshes them after an insert or
    ''' update, so a second f_strActualizar on the same object compares against the original load
    ''' again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_reemplazo As String = ""
    Private m_str_reemplazo_codigo As String = ""
    Private m_int_id_tipoReemplazo As Integer = 0
    Private m_str_tipoReemplazo_aux As String = ""
    Private m_int_id_catalogo_repuesto As Integer = 0
    Private m_str_catalogo_repuesto_aux As String = ""
    Private m_int_id_catalogo_repuesto_1 As Integer = 0
    Private m_str_catalogo_repuesto_1_aux As String = ""
    ''' <summary>
    ''' These are filled either from the loaded row by the id constructor or from the arguments of
    ''' f_strInsertar, and callers read them through the getter functions below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' This is the user id given to every constructor. It is sent as the modifying user by update
    ''' and activate, and as both creator and modifier by f_strInsertar.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    <NonSerialized> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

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
    ''' Makes an object for a new record without reading the database, so every m_ field keeps its
    ''' default. If f_strActualizar is called on such an object, it sends only the a_ values that
    ''' differ from the defaults. For example, a_str_reemplazo = "X" is sent, while an
    ''' a_int_id_tipoReemplazo left at 0 is not.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record with id p_id. When the procedure returns no row, no exception is raised and
    ''' every field stays at its default, including a_int_id = 0. Callers can detect a missing
    ''' record by that zero id.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dtr As SqlClient.SqlDataReader = Nothing
        ' The procedure name goes in as command text, and the CommandType switch that follows
        ' makes the provider run it as a stored procedure rather than as SQL text.
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_cat_reemplazo")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

        Try
            dtr = m_db.ExecuteReader(cmd)
            ' Only the first row is read; any further rows the procedure returns are ignored.
            If dtr.Read Then
                ' Comparing the runtime type name against System.DBNull skips NULL columns, so
                ' each one keeps its default instead of failing the cast. Each non-null value goes
                ' into both the a_ and the m_ field, so right after loading no field counts as
                ' changed.
                If dtr("id").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id = dtr("id")
                    m_int_id = Me.a_int_id
                End If
                ' uid and eid have no public a_ counterpart, so loading them only affects what the
                ' getters return.
                If dtr("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = dtr("uid")
                End If
                If dtr("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = dtr("eid")
                End If
                If dtr("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = dtr("active")
                    m_bol_active = Me.a_bol_active
                End If
                If dtr("reemplazo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_reemplazo = dtr("reemplazo")
                    m_str_reemplazo = Me.a_str_reemplazo
                End If
                If dtr("reemplazo_codigo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_reemplazo_codigo = dtr("reemplazo_codigo")
                    m_str_reemplazo_codigo = Me.a_str_reemplazo_codigo
                End If
                If dtr("id_tipoReemplazo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_tipoReemplazo = dtr("id_tipoReemplazo")
                    m_int_id_tipoReemplazo = Me.a_int_id_tipoReemplazo
                End If
                ' These column names contain a dot, and the reader looks them up by that exact
                ' name, so the procedure's result set must use the same aliases.
                If dtr("id_catalogo.repuesto").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_catalogo_repuesto = dtr("id_catalogo.repuesto")
                    m_int_id_catalogo_repuesto = Me.a_int_id_catalogo_repuesto
                End If
                If dtr("id_catalogo.repuesto_1").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_catalogo_repuesto_1 = dtr("id_catalogo.repuesto_1")
                    m_int_id_catalogo_repuesto_1 = Me.a_int_id_catalogo_repuesto_1
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before the wrapped exception is thrown. The Finally block would
            ' also close it, and the IsClosed test stops a second Close call. The rethrown message
            ' is prefixed with the class name so the caller can tell where the failure came from.
            If dtr IsNot Nothing AndAlso Not dtr.IsClosed Then
                dtr.Close()
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If dtr IsNot Nothing AndAlso Not dtr.IsClosed Then
                dtr.Close()
            End If
        End Try

    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim i_int_filas_afectadas As Integer
        Dim i_str_retorno As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_cat_reemplazo")
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        ' Example: a row loaded with active = True and then set to a_bol_active = False adds
        ' @p_active = False. Fields that were not touched add no parameter at all, so the
        ' procedure receives only the changed columns.
        If Me.a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If Me.a_str_reemplazo <> m_str_reemplazo Then
            m_db.AddInParameter(cmd, "@p_reemplazo", DbType.String, Me.a_str_reemplazo)
        End If
        If Me.a_str_reemplazo_codigo <> m_str_reemplazo_codigo Then
            m_db.AddInParameter(cmd, "@p_reemplazo_codigo", DbType.String, Me.a_str_reemplazo_codigo)
        End If
        If Me.a_int_id_tipoReemplazo <> m_int_id_tipoReemplazo Then
            m_db.AddInParameter(cmd, "@p_id_tipoReemplazo", DbType.Int32, Me.a_int_id_tipoReemplazo)
        End If
        If Me.a_int_id_catalogo_repuesto <> m_int_id_catalogo_repuesto Then
            m_db.AddInParameter(cmd, "@p_id_catalogo_repuesto", DbType.Int32, Me.a_int_id_catalogo_repuesto)
        End If
        If Me.a_int_id_catalogo_repuesto_1 <> m_int_id_catalogo_repuesto_1 Then
            m_db.AddInParameter(cmd, "@p_id_catalogo_repuesto_1", DbType.Int32, Me.a_int_id_catalogo_repuesto_1)
        End If
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' When a transaction is passed, the command joins it and committing or rolling back is
            ' left to the caller. Without one, the command runs on its own.
            If p_trn IsNot Nothing Then
                i_int_filas_afectadas = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i_int_filas_afectadas = m_db.ExecuteNonQuery(cmd)
            End If

        Catch ex As Exception
            i_str_retorno = ex.Message
        End Try
        Return i_str_retorno
    End Function

    ''' <summary>
    ''' Inserts a new record from the current a_ values, with the same user recorded as creator and
    ''' modifier. The uid and eid arguments are also stored on the object. The procedure's first row
    ''' must carry an id column, which becomes a_int_id. m_int_id and the other m_ fields are not
    ''' updated, so a later f_strActualizar on this object sends every a_ value that differs from
    ''' the defaults.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' m_db is rebuilt here when it is missing, for example after deserialization, so an insert
        ' also works on such an object.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        Dim dtr As SqlClient.SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_reemplazo")
        Dim i_str_mensaje As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd, "@p_reemplazo", DbType.String, Me.a_str_reemplazo)
        m_db.AddInParameter(cmd, "@p_reemplazo_codigo", DbType.String, Me.a_str_reemplazo_codigo)
        m_db.AddInParameter(cmd, "@p_id_tipoReemplazo", DbType.Int32, Me.a_int_id_tipoReemplazo)
        m_db.AddInParameter(cmd, "@p_id_catalogo_repuesto", DbType.Int32, Me.a_int_id_catalogo_repuesto)
        m_db.AddInParameter(cmd, "@p_id_catalogo_repuesto_1", DbType.Int32, Me.a_int_id_catalogo_repuesto_1)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                dtr = m_db.ExecuteReader(cmd, p_trn)
            Else
                dtr = m_db.ExecuteReader(cmd)
            End If

            ' When the procedure returns no row, a fixed message is returned and a_int_id keeps
            ' its previous value.
            If dtr.Read Then
                ' A NULL id fails the conversion to Integer. The Catch block below turns that
                ' failure into the returned message.
                Me.a_int_id = dtr("id")

            Else
                i_str_mensaje = "No se insertó el registro"
            End If

        Catch ex As Exception
            i_str_mensaje = ex.Message
        Finally
            If dtr IsNot Nothing AndAlso Not dtr.IsClosed Then
                dtr.Close()
            End If
        End Try

        Return i_str_mensaje
    End Function

    ''' <summary>
    ''' Sends a_bol_active for a_int_id every time, whether or not it changed since loading. Error
    ''' messages are prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim i_int_filas_afectadas As Integer
        Dim i_str_retorno As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_cat_reemplazo")
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                i_int_filas_afectadas = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i_int_filas_afectadas = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            i_str_retorno = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return i_str_retorno
    End Function

    ''' <summary>
    ''' Shared variant that needs no loaded object. It builds its own database object, and p_trn may
    ''' be Nothing to run without a transaction. Both the id and the flag arrive as strings.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        Dim i_int_filas_afectadas As Integer
        Dim i_str_retorno As String = ""
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_cat_reemplazo")
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive. Any other value, such as "1", "" or "false",
        ' is sent as True.
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                i_int_filas_afectadas = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                i_int_filas_afectadas = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            i_str_retorno = " - f_strActivarXID : " + ex.Message
        End Try
        Return i_str_retorno
    End Function

    Public Shared Function f_dttcat_reemplazos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts_reembolso_institucion As New DataSet
        Dim cmd As System.Data.Common.DbCommand
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_cat_reemplazos")
        Else
            cmd = m_db.GetSqlStringCommand("sel_cat_reemplazos_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            m_db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            m_db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            m_db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            dts_reembolso_institucion = m_db.ExecuteDataSet(cmd)
            ' Only the first result set is returned, renamed to "cat_reemplazo". If the procedure
            ' returns no result set, Tables(0) throws, and the Catch below rethrows it with the
            ' method name.
            dts_reembolso_institucion.Tables(0).TableName = "cat_reemplazo"
            Return dts_reembolso_institucion.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_reemplazos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid-based choice between the plain and the _m procedure as f_dttcat_reemplazos, but
    ''' with no filter, order or field parameters. The first table is returned under the same name.
    ''' </summary>
    Public Shared Function f_dttListacat_reemplazos(ByVal p_str_eid As String) As DataTable
        Dim dts_reembolso_institucion As New DataSet
        Dim cmd As System.Data.Common.DbCommand
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("lis_cat_reemplazos")
        Else
            cmd = m_db.GetSqlStringCommand("lis_cat_reemplazos_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure

        Try
            dts_reembolso_institucion = m_db.ExecuteDataSet(cmd)
            dts_reembolso_institucion.Tables(0).TableName = "cat_reemplazo"
            Return dts_reembolso_institucion.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_reemplazos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the three display strings for a_int_id, so the id must be set first, through the
    ''' loading constructor or f_strInsertar. The fields are assigned only when the result is
    ''' exactly one table with exactly one row; otherwise they keep their earlier values. A NULL in
    ''' any of the three columns fails the conversion to String and is rethrown as a wrapped
    ''' exception.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds_datos As DataSet = New DataSet

        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_cat_reemplazo_aux")
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)

        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            If ds_datos.Tables.Count = 1 Then
                If ds_datos.Tables(0).Rows.Count = 1 Then
                    Me.a_str_tipoReemplazo_aux = ds_datos.Tables(0).Rows(0)("tipoReemplazo")
                    Me.a_str_catalogo_repuesto_aux = ds_datos.Tables(0).Rows(0)("catalogo_repuesto")
                    Me.a_str_catalogo_repuesto_1_aux = ds_datos.Tables(0).Rows(0)("catalogo_repuesto_1")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the equipment rows linked to this record, looked up by a_int_id, so the id must be
    ''' set before the call. As in the shared lists, an empty eid picks the plain procedure and any
    ''' other eid picks the _m one. The returned table is also named "cat_reemplazo".
    ''' </summary>
    Public Function f_dtt_reemplazo_catalogo_equipos(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As DataSet = New DataSet

        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_cat_reemplazo_catalogo.equiposXreemplazo")
        Else
            cmd = m_db.GetSqlStringCommand("sel_cat_reemplazo_catalogo.equiposXreemplazo_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        ' Setting CommandType after the eid parameter is added has no effect on the parameters, so
        ' the order of these steps does not matter.
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id_reemplazo", DbType.Int32, Me.a_int_id)

        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            ds_datos.Tables(0).TableName = "cat_reemplazo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dtt" + "reemplazo_catalogo.equipo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calls the same insert procedure as f_strInsertar_cat_reemplazo_aux, with the same
    ''' parameters, so both methods act the same way. Related values go in as text, such as names
    ''' and codes, instead of ids, and none of the object's fields are used apart from m_db.
    ''' </summary>
    Public Function f_strActualizar_cat_reemplazo_aux(ByVal p_str_uid As String, ByVal p_str_reemplazo As String, ByVal p_str_reemplazo_codigo As String, ByVal p_str_reemplazo_tipoReemplazo_tipoReemplazo As String, ByVal p_str_reemplazo_tipoReemplazo_tipoReemplazo_codigo As String, ByVal p_str_reemplazo_catalogo_repuesto_catalogo_repuesto As String, ByVal p_str_reemplazo_catalogo_repuesto_1_catalogo_repuesto As String) As String
        Dim ds_datos As New DataSet
        Dim l_str_mensaje As String = ""

        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_reemplazo_aux")
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)

        m_db.AddInParameter(cmd, "@p_reemplazo", DbType.String, p_str_reemplazo)
        m_db.AddInParameter(cmd, "@p_reemplazo_codigo", DbType.String, p_str_reemplazo_codigo)
        m_db.AddInParameter(cmd, "@p_reemplazo_tipoReemplazo_tipoReemplazo", DbType.String, p_str_reemplazo_tipoReemplazo_tipoReemplazo)
        m_db.AddInParameter(cmd, "@p_reemplazo_tipoReemplazo_tipoReemplazo_codigo", DbType.String, p_str_reemplazo_tipoReemplazo_tipoReemplazo_codigo)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_repuesto_catalogo_repuesto", DbType.String, p_str_reemplazo_catalogo_repuesto_catalogo_repuesto)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_repuesto_1_catalogo_repuesto", DbType.String, p_str_reemplazo_catalogo_repuesto_1_catalogo_repuesto)


        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            ' The v_count column is read from the first row of the last result set and returned as
            ' a string. If there is no table or no row, the indexing throws and the exception text
            ' is returned instead. A caller can tell a count from an error only by whether the
            ' string is numeric.
            l_str_mensaje = ds_datos.Tables(ds_datos.Tables.Count - 1).Rows(0)("v_count")
            ' The DataSet is disposed only on success. On the error path the Catch block returns
            ' without this call.
            ds_datos.Dispose()
        Catch ex As Exception
            l_str_mensaje = ex.Message
        End Try

        Return l_str_mensaje
    End Function

    ''' <summary>
    ''' Same as f_strActualizar_cat_reemplazo_aux: the same procedure, the same parameters, and the
    ''' same last-table v_count result or exception text.
    ''' </summary>
    Public Function f_strInsertar_cat_reemplazo_aux(ByVal p_str_uid As String, ByVal p_str_reemplazo As String, ByVal p_str_reemplazo_codigo As String, ByVal p_str_reemplazo_tipoReemplazo_tipoReemplazo As String, ByVal p_str_reemplazo_tipoReemplazo_tipoReemplazo_codigo As String, ByVal p_str_reemplazo_catalogo_repuesto_catalogo_repuesto As String, ByVal p_str_reemplazo_catalogo_repuesto_1_catalogo_repuesto As String) As String
        Dim ds_datos As New DataSet
        Dim l_str_mensaje As String = ""

        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_reemplazo_aux")
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)

        m_db.AddInParameter(cmd, "@p_reemplazo", DbType.String, p_str_reemplazo)
        m_db.AddInParameter(cmd, "@p_reemplazo_codigo", DbType.String, p_str_reemplazo_codigo)
        m_db.AddInParameter(cmd, "@p_reemplazo_tipoReemplazo_tipoReemplazo", DbType.String, p_str_reemplazo_tipoReemplazo_tipoReemplazo)
        m_db.AddInParameter(cmd, "@p_reemplazo_tipoReemplazo_tipoReemplazo_codigo", DbType.String, p_str_reemplazo_tipoReemplazo_tipoReemplazo_codigo)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_repuesto_catalogo_repuesto", DbType.String, p_str_reemplazo_catalogo_repuesto_catalogo_repuesto)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_repuesto_1_catalogo_repuesto", DbType.String, p_str_reemplazo_catalogo_repuesto_1_catalogo_repuesto)


        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            l_str_mensaje = ds_datos.Tables(ds_datos.Tables.Count - 1).Rows(0)("v_count")
            ds_datos.Dispose()
        Catch ex As Exception
            l_str_mensaje = ex.Message
        End Try

        Return l_str_mensaje
    End Function

    ''' <summary>
    ''' Writes one link between a replacement and a catalog equipment entry, with every value passed
    ''' in explicitly rather than taken from this object. It uses the same insert procedure as
    ''' f_strInsertar_cat_reemplazo_catalogo_equipo. The creation date is sent as a string as given,
    ''' with no parsing or format check here.
    ''' </summary>
    Public Function f_strActualizar_cat_reemplazo_catalogo_equipo(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_reemplazo_catalogo_equipo As String, ByVal p_int_id_reemplazo As Integer, ByVal p_int_id_versionEquipo As Integer, ByVal p_int_id_catalogo_equipo As Integer) As String
        Dim ds_datos As New DataSet
        Dim l_str_mensaje As String = ""

        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_reemplazo_catalogo_equipo")
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)

        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo", DbType.String, p_str_reemplazo_catalogo_equipo)
        m_db.AddInParameter(cmd, "@p_id_reemplazo", DbType.Int32, p_int_id_reemplazo)
        m_db.AddInParameter(cmd, "@p_id_versionEquipo", DbType.Int32, p_int_id_versionEquipo)
        m_db.AddInParameter(cmd, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)


        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            ' As in the other linked-record methods, the result is v_count from the last result
            ' set's first row, or the exception text if the call or the indexing fails.
            l_str_mensaje = ds_datos.Tables(ds_datos.Tables.Count - 1).Rows(0)("v_count")
            ds_datos.Dispose()
        Catch ex As Exception
            l_str_mensaje = ex.Message
        End Try

        Return l_str_mensaje
    End Function

    ''' <summary>
    ''' Same as f_strActualizar_cat_reemplazo_catalogo_equipo: the same procedure, the same
    ''' parameters, and the same way of building the result.
    ''' </summary>
    Public Function f_strInsertar_cat_reemplazo_catalogo_equipo(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_reemplazo_catalogo_equipo As String, ByVal p_int_id_reemplazo As Integer, ByVal p_int_id_versionEquipo As Integer, ByVal p_int_id_catalogo_equipo As Integer) As String
        Dim ds_datos As New DataSet
        Dim l_str_mensaje As String = ""

        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_reemplazo_catalogo_equipo")
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)

        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo", DbType.String, p_str_reemplazo_catalogo_equipo)
        m_db.AddInParameter(cmd, "@p_id_reemplazo", DbType.Int32, p_int_id_reemplazo)
        m_db.AddInParameter(cmd, "@p_id_versionEquipo", DbType.Int32, p_int_id_versionEquipo)
        m_db.AddInParameter(cmd, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)


        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            l_str_mensaje = ds_datos.Tables(ds_datos.Tables.Count - 1).Rows(0)("v_count")
            ds_datos.Dispose()
        Catch ex As Exception
            l_str_mensaje = ex.Message
        End Try

        Return l_str_mensaje
    End Function

    ''' <summary>
    ''' Sends an equipment link as text values, such as replacement name and code, equipment version
    ''' name and code, and catalog equipment name. Other tables are left to the procedure to
    ''' resolve. Only m_db is taken from this object.
    ''' </summary>
    Public Function f_strActualizar_cat_reemplazo_catalogo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo As String, ByVal p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo As String, ByVal p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo As String, ByVal p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo As String, ByVal p_str_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo As String) As String
        Dim ds_datos As New DataSet
        Dim l_str_mensaje As String = ""

        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_reemplazo_catalogo_equipo_aux")
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)

        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo_reemplazo_reemplazo", DbType.String, p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo", DbType.String, p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo_versionEquipo_versionEquipo", DbType.String, p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo", DbType.String, p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo)


        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            ' The count is taken from the last table's first row. If the procedure returns no
            ' rows, the indexing throws and the exception text comes back in place of a count.
            l_str_mensaje = ds_datos.Tables(ds_datos.Tables.Count - 1).Rows(0)("v_count")
            ds_datos.Dispose()
        Catch ex As Exception
            l_str_mensaje = ex.Message
        End Try

        Return l_str_mensaje
    End Function

    ''' <summary>
    ''' Same as f_strActualizar_cat_reemplazo_catalogo_equipo_aux: it calls the same procedure with
    ''' the same text parameters and returns v_count or the exception text.
    ''' </summary>
    Public Function f_strInsertar_cat_reemplazo_catalogo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo As String, ByVal p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo As String, ByVal p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo As String, ByVal p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo As String, ByVal p_str_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo As String) As String
        Dim ds_datos As New DataSet
        Dim l_str_mensaje As String = ""

        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_cat_reemplazo_catalogo_equipo_aux")
        cmd.CommandType = CommandType.StoredProcedure
        'Agregar los parámetros que ocupa el SP
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)

        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo_reemplazo_reemplazo", DbType.String, p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo", DbType.String, p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo_versionEquipo_versionEquipo", DbType.String, p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo", DbType.String, p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo)
        m_db.AddInParameter(cmd, "@p_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo)


        Try
            ds_datos = m_db.ExecuteDataSet(cmd)
            l_str_mensaje = ds_datos.Tables(ds_datos.Tables.Count - 1).Rows(0)("v_count")
            ds_datos.Dispose()
        Catch ex As Exception
            l_str_mensaje = ex.Message
        End Try

        Return l_str_mensaje
    End Function


End Class
End Namespace
