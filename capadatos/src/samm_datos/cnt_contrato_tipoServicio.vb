Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
<Serializable()> _
Public Class cnt_contrato_tipoServicio
    ''' <summary>
    ''' Public a_ fields hold the current values that callers read and edit. They default to 0, True
    ''' or "", so a new instance describes an empty, active record.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_contrato_tipoServicio As String = ""
    Public a_int_id_contrato As Integer = 0
    Public a_str_contrato_aux As String = ""
    Public a_int_id_tipoServicio As Integer = 0
    Public a_str_tipoServicio_aux As String = ""
    Public a_int_id_listaPrecio As Integer = 0
    Public a_str_listaPrecio_aux As String = ""


    ''' <summary>
    ''' The m_ fields keep the values as last loaded by the id constructor. f_strActualizar compares
    ''' each a_ field with its m_ twin and sends only the columns that differ. The *_aux strings
    ''' also have m_ twins, but no code here compares them.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_contrato_tipoServicio As String = ""
    Private m_int_id_contrato As Integer = 0
    Private m_str_contrato_aux As String = ""
    Private m_int_id_tipoServicio As Integer = 0
    Private m_str_tipoServicio_aux As String = ""
    Private m_int_id_listaPrecio As Integer = 0
    Private m_str_listaPrecio_aux As String = ""


    ''' <summary>
    ''' uid and eid are set only by the loading constructor or by f_strInsertar, and callers can
    ''' read them only through these getters.
    ''' </summary>
    Private m_str_uid As String = ""
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Private m_str_eid As String = ""
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    ''' <summary>
    ''' Id of the user recorded as modifier, and as creator on insert. It is set once, by either
    ''' constructor.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function


    ''' <summary>
    ''' Marked NonSerialized so the Database object is not written out with the instance. After
    ''' deserialization it is Nothing, which is why each instance method recreates it before use.
    ''' The initializer builds a Database through conexion on every construction.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

    ''' <summary>
    ''' Builds an unloaded instance in which every a_ and m_ field keeps its default. It is ready
    ''' for f_strInsertar or for the bulk methods, which set ids themselves.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub

    ''' <summary>
    ''' Loads one record by id through reg_cnt_contrato_tipoServicio and copies each column into
    ''' both its a_ and m_ field, so right after loading no field counts as changed. If no row comes
    ''' back, every field keeps its default and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim ds_data As SqlDataReader = Nothing
        Dim cmd_Comando As DbCommand
        cmd_Comando = m_db.GetSqlStringCommand("reg_cnt_contrato_tipoServicio")
        cmd_Comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd_Comando, "@p_id", DbType.Int32, p_id)

        Try

            ds_data = m_db.ExecuteReader(cmd_Comando)

            If ds_data.Read() Then
                ' Each column is copied only when it is not DBNull, checked by type name. A null
                ' column therefore leaves the default in place; for example, a null id_listaPrecio
                ' stays 0.
                If ds_data.Item("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CInt(ds_data.Item("id"))
                    m_int_id = a_int_id
                End If
                If ds_data.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = CStr(ds_data.Item("uid"))
                End If
                If ds_data.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = CStr(ds_data.Item("eid"))
                End If
                If ds_data.Item("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CBool(ds_data.Item("active"))
                    m_bol_active = a_bol_active
                End If
                If ds_data.Item("contrato_tipoServicio").GetType().ToString() <> "System.DBNull" Then
                    a_str_contrato_tipoServicio = CStr(ds_data.Item("contrato_tipoServicio"))
                    m_str_contrato_tipoServicio = a_str_contrato_tipoServicio
                End If
                If ds_data.Item("id_contrato").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_contrato = CInt(ds_data.Item("id_contrato"))
                    m_int_id_contrato = a_int_id_contrato
                End If

                If ds_data.Item("id_tipoServicio").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_tipoServicio = CInt(ds_data.Item("id_tipoServicio"))
                    m_int_id_tipoServicio = a_int_id_tipoServicio
                End If

                If ds_data.Item("id_listaPrecio").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_listaPrecio = CInt(ds_data.Item("id_listaPrecio"))
                    m_int_id_listaPrecio = a_int_id_listaPrecio
                End If

            End If

        Catch exc As Exception
            ' The reader is closed before rethrowing. The Finally block repeats the check, and the
            ' IsClosed test stops a second close on a reader that is already closed.
            If ds_data IsNot Nothing Then
                If Not ds_data.IsClosed Then
                    ds_data.Close()
                End If
            End If
            ' Any failure, including a missing column, surfaces as a new Exception whose message
            ' starts with the class name.
            Throw New Exception(Me.GetType().Name + "- New   : " + exc.Message)
        Finally
            If ds_data IsNot Nothing Then
                If Not ds_data.IsClosed Then
                    ds_data.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Updates the record whose id is in a_int_id and returns "" on success or the exception
    ''' message on failure; the execute step never throws out of this method. Rows affected are
    ''' counted but not checked, so an id that matches no row still returns "".
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim int_registros_afectados As Integer
        Dim str_resultado As String = ""
        Dim cmd_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        cmd_comando = m_db.GetSqlStringCommand("upd_cnt_contrato_tipoServicio")
        cmd_comando.CommandType = CommandType.StoredProcedure

        ' Id and modifying user are always sent; every other column is sent only when its a_ value
        ' differs from the loaded m_ value. Example: loaded with active True and id_contrato 7,
        ' the caller sets a_bol_active to False, so only @p_active=False is added and id_contrato
        ' is left out. The m_ fields are not refreshed afterwards, so a second call sends the same
        ' parameters again.
        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_contrato_tipoServicio <> m_str_contrato_tipoServicio Then
            m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio", DbType.String, a_str_contrato_tipoServicio)
        End If
        If a_int_id_contrato <> m_int_id_contrato Then
            m_db.AddInParameter(cmd_comando, "@p_id_contrato", DbType.Int32, a_int_id_contrato)
        End If

        If a_int_id_tipoServicio <> m_int_id_tipoServicio Then
            m_db.AddInParameter(cmd_comando, "@p_id_tipoServicio", DbType.Int32, a_int_id_tipoServicio)
        End If

        If a_int_id_listaPrecio <> m_int_id_listaPrecio Then
            m_db.AddInParameter(cmd_comando, "@p_id_listaPrecio", DbType.Int32, a_int_id_listaPrecio)
        End If

        m_db.AddInParameter(cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction, the command runs on that transaction's connection. Without one,
            ' the library opens its own connection.
            If p_trn IsNot Nothing Then
                int_registros_afectados = m_db.ExecuteNonQuery(cmd_comando, p_trn)
            Else
                int_registros_afectados = m_db.ExecuteNonQuery(cmd_comando)
            End If

        Catch exc As Exception
            str_resultado = exc.Message
        End Try
        Return str_resultado
    End Function

    ''' <summary>
    ''' Inserts a new record from the current a_ values plus the given uid and eid, then stores the
    ''' generated id in a_int_id. Returns "" on success, a fixed message when the procedure returns
    ''' no row, or the exception message. The active flag is not sent.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim ds_data As SqlDataReader = Nothing
        Dim cmd_Comando As DbCommand = m_db.GetSqlStringCommand("ins_cnt_contrato_tipoServicio")
        Dim str_resultado As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmd_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_Comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd_Comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd_Comando, "@p_contrato_tipoServicio", DbType.String, a_str_contrato_tipoServicio)
        m_db.AddInParameter(cmd_Comando, "@p_id_contrato", DbType.Int32, a_int_id_contrato)

        m_db.AddInParameter(cmd_Comando, "@p_id_tipoServicio", DbType.Int32, a_int_id_tipoServicio)

        m_db.AddInParameter(cmd_Comando, "@p_id_listaPrecio", DbType.Int32, a_int_id_listaPrecio)

        ' Creator and modifier are both set to the user id passed to the constructor.
        m_db.AddInParameter(cmd_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                ds_data = m_db.ExecuteReader(cmd_Comando, p_trn)
            Else
                ds_data = m_db.ExecuteReader(cmd_Comando)
            End If
            ' The procedure must return the new id in the first row's id column. Reading it here
            ' is what lets the bulk methods, and later calls such as f_strActivar, address the new
            ' record.
            If ds_data.Read() Then
                a_int_id = CInt(ds_data.Item("id")) '' se obtiene el identificador generado en la base de datos
            Else
                str_resultado = "No se insertó el registro"
            End If

        Catch exc As Exception
            str_resultado = exc.Message
        Finally
            If ds_data IsNot Nothing Then
                If Not ds_data.IsClosed Then
                    ds_data.Close()
                End If
            End If
        End Try
        Return str_resultado
    End Function
    ''' <summary>
    ''' Sets the active flag of the record in a_int_id to a_bol_active, always sending both values,
    ''' unlike f_strActualizar, which sends only changes. Returns "" or the error message prefixed
    ''' with the class name; the bulk methods rely on this to choose between commit and rollback.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim int_registros_afectados As Integer
        Dim str_resultado As String = ""
        Dim cmd_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        cmd_comando = m_db.GetSqlStringCommand("act_cnt_contrato_tipoServicio")
        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If p_trn IsNot Nothing Then
                int_registros_afectados = m_db.ExecuteNonQuery(cmd_comando, p_trn)
            Else
                int_registros_afectados = m_db.ExecuteNonQuery(cmd_comando)
            End If

        Catch exc As Exception
            str_resultado = Me.GetType().Name + " - f_strActivar : " + exc.Message
        End Try

        Return str_resultado

    End Function
    ''' <summary>
    ''' Shared variant that takes id and flag as strings and needs no instance. CInt on the id runs
    ''' before the Try, so a non-numeric id throws instead of returning a message. The flag is False
    ''' only for exactly "0"; any other string, including "" or "false", becomes True. A Nothing
    ''' transaction runs the command on its own connection.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim int_registros_afectados As Integer
        Dim str_resultado As String = ""
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim cmd_comando As DbCommand
        cmd_comando = m_db.GetSqlStringCommand("act_cnt_contrato_tipoServicio")
        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                int_registros_afectados = m_db.ExecuteNonQuery(cmd_comando, p_trn)
            Else
                int_registros_afectados = m_db.ExecuteNonQuery(cmd_comando)
            End If


        Catch exc As Exception
            str_resultado = " - f_strActivarXID : " + exc.Message
        End Try

        Return str_resultado

    End Function

    ''' <summary>
    ''' Returns the first result table of a selection procedure, renamed cnt_contrato_tipoServicio.
    ''' An empty eid picks the plain procedure; a non-empty one picks the _m procedure and passes
    ''' the eid. Filter, order and field list are passed as raw text and only when non-empty, so
    ''' otherwise the procedure's own defaults apply; the bulk methods pass filters such as
    ''' "[id_contrato]=5". Errors are rethrown with the method name.
    ''' </summary>
    Public Shared Function f_dttcnt_contrato_tipoServicios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds_data As New DataSet
        Dim cmd_Comando As DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            cmd_Comando = m_db.GetSqlStringCommand("sel_cnt_contrato_tipoServicios")
        Else
            cmd_Comando = m_db.GetSqlStringCommand("sel_cnt_contrato_tipoServicios_m")
            m_db.AddInParameter(cmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd_Comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            m_db.AddInParameter(cmd_Comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            m_db.AddInParameter(cmd_Comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            m_db.AddInParameter(cmd_Comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ds_data = m_db.ExecuteDataSet(cmd_Comando)
            ds_data.Tables(0).TableName = "cnt_contrato_tipoServicio"
            Return ds_data.Tables(0)
        Catch exc As Exception
            Throw New Exception("f_dttcnt_contrato_tipoServicios : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses the procedure by eid in the same way as the filtered query, but sends no filter,
    ''' order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListacnt_contrato_tipoServicios(ByVal p_str_eid As String) As DataTable
        Dim ds_data As New DataSet
        Dim cmd_Comando As DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            cmd_Comando = m_db.GetSqlStringCommand("lis_cnt_contrato_tipoServicios")
        Else
            cmd_Comando = m_db.GetSqlStringCommand("lis_cnt_contrato_tipoServicios_m")
            m_db.AddInParameter(cmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd_Comando.CommandType = CommandType.StoredProcedure

        Try
            ds_data = m_db.ExecuteDataSet(cmd_Comando)
            ds_data.Tables(0).TableName = "cnt_contrato_tipoServicio"
            Return ds_data.Tables(0)
        Catch exc As Exception
            Throw New Exception(" - f_dttListacnt_contrato_tipoServicios : " + exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the three *_aux display strings for the record in a_int_id. They change only when the
    ''' procedure returns exactly one table with exactly one row; any other shape leaves them as
    ''' they were. A DBNull in any of the three columns makes CStr throw, and that error is rethrown
    ''' with the class name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds_data As New DataSet
        Dim cmd_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        cmd_comando = m_db.GetSqlStringCommand("reg_cnt_contrato_tipoServicio_aux")
        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)

        Try
            ds_data = m_db.ExecuteDataSet(cmd_comando)
            If ds_data.Tables.Count = 1 Then
                If ds_data.Tables(0).Rows.Count = 1 Then
                    a_str_contrato_aux = CStr(ds_data.Tables(0).Rows(0).Item("contrato"))
                    a_str_tipoServicio_aux = CStr(ds_data.Tables(0).Rows(0).Item("tipoServicio"))
                    a_str_listaPrecio_aux = CStr(ds_data.Tables(0).Rows(0).Item("listaPrecio"))
                End If
            End If
        Catch exc As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs ins_cnt_contrato_tipoServicio_aux with the given uid and the descriptive and code
    ''' strings. It returns, in one string, either the v_count value from the first row of the last
    ''' result table or the exception message. Apart from the database, it uses no field of the
    ''' instance.
    ''' </summary>
    Public Function f_strActualizar_cnt_contrato_tipoServicio_aux(ByVal p_str_uid As String, _
                                        ByVal p_str_contrato_tipoServicio_contrato_contrato As String, _
                                        ByVal p_str_contrato_tipoServicio_contrato_contrato_codigo As String, _
                                        ByVal p_str_contrato_tipoServicio_tipoServicio_tipoServicio As String, _
                                        ByVal p_str_contrato_tipoServicio_tipoServicio_tipoServicio_codigo As String, _
                                        ByVal p_str_contrato_tipoServicio_listaPrecio_listaPrecio As String, _
                                        ByVal p_str_contrato_tipoServicio_listaPrecio_listaPrecio_codigo As String) As String
        Dim ds_data As New DataSet
        Dim str_resultado As String = ""
        Dim cmd_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        cmd_comando = m_db.GetSqlStringCommand("ins_cnt_contrato_tipoServicio_aux")
        cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_contrato_contrato", DbType.String, p_str_contrato_tipoServicio_contrato_contrato)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_contrato_contrato_codigo", DbType.String, p_str_contrato_tipoServicio_contrato_contrato_codigo)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_tipoServicio_tipoServicio", DbType.String, p_str_contrato_tipoServicio_tipoServicio_tipoServicio)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_tipoServicio_tipoServicio_codigo", DbType.String, p_str_contrato_tipoServicio_tipoServicio_tipoServicio_codigo)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_listaPrecio_listaPrecio", DbType.String, p_str_contrato_tipoServicio_listaPrecio_listaPrecio)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_listaPrecio_listaPrecio_codigo", DbType.String, p_str_contrato_tipoServicio_listaPrecio_listaPrecio_codigo)
        Try
            ds_data = m_db.ExecuteDataSet(cmd_comando)
            ' Reading the last table lets the procedure return earlier result sets before the one
            ' holding v_count. If that last table is empty, Rows(0) throws and its message is
            ' returned.
            str_resultado = CStr(ds_data.Tables(ds_data.Tables.Count - 1).Rows(0).Item("v_count"))
            ds_data.Dispose()
        Catch exc As Exception
            str_resultado = exc.Message
        End Try
        Return str_resultado
    End Function

    ''' <summary>
    ''' Sends the same procedure and parameters as f_strActualizar_cnt_contrato_tipoServicio_aux and
    ''' returns the result in the same way.
    ''' </summary>
    Public Function f_strInsertar_cnt_contrato_tipoServicio_aux(ByVal p_str_uid As String, _
                                        ByVal p_str_contrato_tipoServicio_contrato_contrato As String, _
                                        ByVal p_str_contrato_tipoServicio_contrato_contrato_codigo As String, _
                                        ByVal p_str_contrato_tipoServicio_tipoServicio_tipoServicio As String, _
                                        ByVal p_str_contrato_tipoServicio_tipoServicio_tipoServicio_codigo As String, _
                                        ByVal p_str_contrato_tipoServicio_listaPrecio_listaPrecio As String, _
                                        ByVal p_str_contrato_tipoServicio_listaPrecio_listaPrecio_codigo As String) As String
        Dim ds_data As New DataSet
        Dim str_resultado As String = ""
        Dim cmd_comando As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        cmd_comando = m_db.GetSqlStringCommand("ins_cnt_contrato_tipoServicio_aux")
        cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_contrato_contrato", DbType.String, p_str_contrato_tipoServicio_contrato_contrato)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_contrato_contrato_codigo", DbType.String, p_str_contrato_tipoServicio_contrato_contrato_codigo)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_tipoServicio_tipoServicio", DbType.String, p_str_contrato_tipoServicio_tipoServicio_tipoServicio)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_tipoServicio_tipoServicio_codigo", DbType.String, p_str_contrato_tipoServicio_tipoServicio_tipoServicio_codigo)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_listaPrecio_listaPrecio", DbType.String, p_str_contrato_tipoServicio_listaPrecio_listaPrecio)
        m_db.AddInParameter(cmd_comando, "@p_contrato_tipoServicio_listaPrecio_listaPrecio_codigo", DbType.String, p_str_contrato_tipoServicio_listaPrecio_listaPrecio_codigo)
        Try
            ds_data = m_db.ExecuteDataSet(cmd_comando)
            str_resultado = CStr(ds_data.Tables(ds_data.Tables.Count - 1).Rows(0).Item("v_count"))
            ds_data.Dispose()
        Catch exc As Exception
            str_resultado = exc.Message
        End Try
        Return str_resultado
    End Function

    ''' <summary>
    ''' Makes the given service-type ids the active set for one contract, inside one transaction.
    ''' Every existing row of the contract is deactivated, then each requested type either
    ''' reactivates its existing row or gets a new one. Example: with rows for types 1 and 2 and the
    ''' array {2,3}, rows 1 and 2 are deactivated, row 2 is reactivated and a row for type 3 is
    ''' inserted, leaving type 1 inactive. Returns "" after commit, otherwise the joined error text.
    ''' </summary>
    Public Function f_str_actualizarXcontrato(tipoServicio As Integer(), _
                                              ByVal p_int_idcontrato As Integer, _
                                              ByVal p_str_eid As String, _
                                              ByVal p_str_uid As String) As String
        Dim str_resultado As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        ' The transaction begun on this connection is handed to every write below, so they commit
        ' or roll back together. Using disposes the connection once the Finally close has run.
        Using dbConn = m_db.CreateConnection()

            Dim dbTrans As DbTransaction
            dbConn.Open()
            dbTrans = dbConn.BeginTransaction


            Try
                Dim dt_cnt_contrato_tipoServicio As DataTable
                ' The existing rows are read through the shared query, which opens its own
                ' connection outside the transaction. The table is never reread, so a type
                ' repeated in the array with no existing row is inserted once per repetition.
                dt_cnt_contrato_tipoServicio = f_dttcnt_contrato_tipoServicios("[id_contrato]=" & p_int_idcontrato, "", "id,[id_tipoServicio],active", p_str_eid)
                ' a_bol_active is both the value f_strActivar sends and the found flag used below.
                ' It must be False before this loop so that every row is deactivated.
                a_bol_active = False
                For Each dr_cnt_contrato_tipoServicio As DataRow In dt_cnt_contrato_tipoServicio.Rows() 'desactivar tipoServicio
                    a_int_id = dr_cnt_contrato_tipoServicio.Item("id")
                    str_resultado += f_strActivar(dbTrans)
                Next
                'Actualizar_contrato
                For Each listProductos As Integer In tipoServicio
                    ' Reset for each requested type. It becomes True only when a matching row is
                    ' found, and that True is also the value f_strActivar sends to reactivate the
                    ' row.
                    a_bol_active = False
                    For Each dr_cnt_contrato_tipoServicio As DataRow In dt_cnt_contrato_tipoServicio.Rows()
                        If listProductos = dr_cnt_contrato_tipoServicio.Item("id_tipoServicio") Then
                            a_bol_active = True
                            a_int_id = dr_cnt_contrato_tipoServicio.Item("id")
                            str_resultado += f_strActivar(dbTrans)
                            Exit For
                        End If
                    Next

                    ' No existing row matched, so a new one is inserted. id_listaPrecio and
                    ' contrato_tipoServicio come from whatever the instance currently holds.
                    ' Afterwards the instance's a_ fields are left set from the last row
                    ' processed.
                    If a_bol_active = False Then
                        a_int_id_contrato = p_int_idcontrato
                        a_int_id_tipoServicio = listProductos

                        str_resultado += f_strInsertar(p_str_uid, p_str_eid, dbTrans)
                    End If

                Next


                ' Each write returns "" on success, so any accumulated text means at least one
                ' write failed, and the whole batch is undone.
                If str_resultado <> "" Then
                    dbTrans.Rollback()
                Else
                    dbTrans.Commit()
                End If

            Catch ex As Exception
                ' The rollback is guarded because it can fail itself. Its error type and message
                ' are appended to the result instead of escaping.
                Try
                    dbTrans.Rollback()
                    str_resultado += ex.Message
                Catch exRollback As Exception
                    ' Throws an InvalidOperationException if the connection 
                    ' is closed or the transaction has already been rolled 
                    ' back on the server.
                    str_resultado += "Rollback Exception Type: " & _
                        exRollback.GetType().ToString()
                    str_resultado += " - Message: " + exRollback.Message
                End Try
            Finally
                dbConn.Close()
            End Try

        End Using
        Return str_resultado
    End Function

    ''' <summary>
    ''' Mirrors f_str_actualizarXcontrato with the roles swapped: it makes the given contract ids
    ''' the active set for one service type. It deactivates all rows of that type, reactivates the
    ''' matches and inserts the rest in one transaction, with the same result and rollback rules.
    ''' </summary>
    Public Function f_str_actualizarXtipoServicio(contrato As Integer(), _
                                              ByVal p_int_idtipoServicio As Integer, _
                                              ByVal p_str_eid As String, _
                                              ByVal p_str_uid As String) As String
        Dim str_resultado As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Using dbConn = m_db.CreateConnection()

            Dim dbTrans As DbTransaction
            dbConn.Open()
            dbTrans = dbConn.BeginTransaction


            Try
                Dim dt_cnt_contrato_tipoServicio As DataTable
                dt_cnt_contrato_tipoServicio = f_dttcnt_contrato_tipoServicios("[id_tipoServicio]=" & p_int_idtipoServicio, "", "id,[id_contrato],active", p_str_eid)
                a_bol_active = False
                For Each dr_cnt_contrato_tipoServicio As DataRow In dt_cnt_contrato_tipoServicio.Rows() 'desactivar contrato
                    a_int_id = dr_cnt_contrato_tipoServicio.Item("id")
                    str_resultado += f_strActivar(dbTrans)
                Next
                'Actualizar_tipoServicio
                For Each listProductos As Integer In contrato
                    a_bol_active = False
                    For Each dr_cnt_contrato_tipoServicio As DataRow In dt_cnt_contrato_tipoServicio.Rows()
                        If listProductos = dr_cnt_contrato_tipoServicio.Item("id_contrato") Then
                            a_bol_active = True
                            a_int_id = dr_cnt_contrato_tipoServicio.Item("id")
                            str_resultado += f_strActivar(dbTrans)
                            Exit For
                        End If
                    Next

                    ' No row of this service type matched the contract id, so both foreign keys
                    ' are set on the instance and a row pairing them is inserted. The new id then
                    ' replaces a_int_id.
                    If a_bol_active = False Then

                        a_int_id_tipoServicio = p_int_idtipoServicio
                        a_int_id_contrato = listProductos
                        str_resultado += f_strInsertar(p_str_uid, p_str_eid, dbTrans)
                    End If

                Next

                If str_resultado <> "" Then
                    dbTrans.Rollback()
                Else
                    dbTrans.Commit()
                End If

            Catch ex As Exception
                Try
                    dbTrans.Rollback()
                    str_resultado += ex.Message
                Catch exRollback As Exception
                    ' Throws an InvalidOperationException if the connection 
                    ' is closed or the transaction has already been rolled 
                    ' back on the server.
                    str_resultado += "Rollback Exception Type: " & _
                        exRollback.GetType().ToString()
                    str_resultado += " - Message: " + exRollback.Message
                End Try
            Finally
                dbConn.Close()
            End Try

        End Using
        Return str_resultado
    End Function

End Class
End Namespace
