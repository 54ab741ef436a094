' Reads and writes one project schedule record through stored procedures, using the Enterprise
' Library Database object created from the connection string in capadatos.conexion. Each column
' has two copies: the public a_ fields hold the values callers edit, and the private m_ fields
' hold the values as loaded by the constructor that takes an id. f_strActualizar compares the two
' copies and sends only the columns that changed, while f_strInsertar sends every a_ value and
' stores the new id. The shared methods toggle activation by id and return list tables without
' needing an instance.
Imports System.Data.SqlTypes
Imports System.Data.Common

Namespace capadatos.samm_datos
<Serializable()>
Public Class pro_horarioProyecto

    ''' <summary>
    ''' Caller-editable values. Insert sends all of them except a_bol_active. Update sends each one
    ''' only when it differs from its m_ twin.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_horarioProyecto As String = ""
    Public a_str_horarioProyecto_codigo As String = ""
    Public a_int_id_documento_proyecto As Integer = 0
    Public a_str_documento_proyecto_aux As String = ""
    Public a_str_lunes As String = ""
    Public a_str_martes As String = ""
    Public a_str_miercoles As String = ""
    Public a_str_jueves As String = ""
    Public a_str_viernes As String = ""
    Public a_str_sabado As String = ""
    Public a_str_domingo As String = ""
    Public a_str_festivos As String = ""

    ''' <summary>
    ''' Values as read by the loading constructor, used by f_strActualizar to detect changes. After
    ''' the one-argument constructor they keep these defaults, so setting a_str_lunes to "8-17"
    ''' makes it differ from "" and it is sent, while a field left at "" is not.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_horarioProyecto As String = ""
    Private m_str_horarioProyecto_codigo As String = ""
    Private m_int_id_documento_proyecto As Integer = 0
    Private m_str_documento_proyecto_aux As String = ""
    Private m_str_lunes As String = ""
    Private m_str_martes As String = ""
    Private m_str_miercoles As String = ""
    Private m_str_jueves As String = ""
    Private m_str_viernes As String = ""
    Private m_str_sabado As String = ""
    Private m_str_domingo As String = ""
    Private m_str_festivos As String = ""

    ''' <summary>
    ''' uid and eid come from the loading constructor or from f_strInsertar, and are readable only
    ''' through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so after deserialization m_db is Nothing. f_strActualizar and f_strInsertar
    ''' recreate it before use.
    ''' </summary>
    <NonSerialized()> Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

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
    ''' Builds an empty instance for insertion. The user id is later sent as both creator and
    ''' modifier.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with the given id through reg_pro_horarioProyecto. If no row comes back, every
    ''' field keeps its default, a_int_id stays 0 and no error is raised.
    ''' </summary>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim lector As SqlClient.SqlDataReader = Nothing

        Dim com As Common.DbCommand
        com = m_db.GetSqlStringCommand("reg_pro_horarioProyecto")
        com.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(com, "@p_id", DbType.Int32, p_id)
        Try
            lector = m_db.ExecuteReader(com)
            If lector.Read() Then
                ' Null columns are detected by their runtime type name. A DBNull leaves both
                ' copies of the field at their defaults.
                If lector.Item("id").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id = CType(lector.Item("id"), Integer)
                    ' Copying the loaded value into the m_ twin marks the field as unchanged. An
                    ' update made right after loading therefore sends only the id and the
                    ' modifying user.
                    m_int_id = Me.a_int_id
                End If

                If lector.Item("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = CType(lector.Item("uid"), String)
                End If

                If lector.Item("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = CType(lector.Item("eid"), String)
                End If

                If lector.Item("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = CType(lector.Item("active"), Boolean)
                    m_bol_active = Me.a_bol_active
                End If

                If lector.Item("horarioProyecto").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_horarioProyecto = CType(lector.Item("horarioProyecto"), String)
                    m_str_horarioProyecto = Me.a_str_horarioProyecto
                End If

                If lector.Item("horarioProyecto_codigo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_horarioProyecto_codigo = CType(lector.Item("horarioProyecto_codigo"), String)
                    m_str_horarioProyecto_codigo = Me.a_str_horarioProyecto_codigo
                End If

                ' The column is read as "id_documento.proyecto" with a dot, while the insert and
                ' update parameters use "@p_id_documento_proyecto" with an underscore.
                If lector.Item("id_documento.proyecto").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_documento_proyecto = CType(lector.Item("id_documento.proyecto"), Integer)
                    m_int_id_documento_proyecto = Me.a_int_id_documento_proyecto
                End If

                If lector.Item("lunes").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_lunes = CType(lector.Item("lunes"), String)
                    m_str_lunes = Me.a_str_lunes
                End If

                If lector.Item("martes").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_martes = CType(lector.Item("martes"), String)
                    m_str_martes = Me.a_str_martes
                End If

                If lector.Item("miercoles").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_miercoles = CType(lector.Item("miercoles"), String)
                    m_str_miercoles = Me.a_str_miercoles
                End If

                If lector.Item("jueves").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_jueves = CType(lector.Item("jueves"), String)
                    m_str_jueves = Me.a_str_jueves
                End If

                If lector.Item("viernes").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_viernes = CType(lector.Item("viernes"), String)
                    m_str_viernes = Me.a_str_viernes
                End If

                If lector.Item("sabado").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_sabado = CType(lector.Item("sabado"), String)
                    m_str_sabado = Me.a_str_sabado
                End If

                If lector.Item("domingo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_domingo = CType(lector.Item("domingo"), String)
                    m_str_domingo = Me.a_str_domingo
                End If

                If lector.Item("festivos").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_festivos = CType(lector.Item("festivos"), String)
                    m_str_festivos = Me.a_str_festivos
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before the error is rethrown with the class name as a prefix.
            ' The Finally block repeats the check and closes it only if it is still open.
            If Not lector Is Nothing Then
                If Not lector.IsClosed Then
                    lector.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not lector Is Nothing Then
                If Not lector.IsClosed Then
                    lector.Close()
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" on success or the exception message on failure. The affected-row count is stored
    ''' but never checked, so an id that matches no row still returns "".
    ''' </summary>
    Public Function f_strActualizar(Optional p_trn As Common.DbTransaction = Nothing) As String
        Dim lint_filasAfectadas As Integer
        Dim str_mensaje As String = ""
        ' Rebuilds the connection object when it was lost through serialization.
        If (m_db Is Nothing) Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        End If
        Dim com As Common.DbCommand
        com = m_db.GetSqlStringCommand("upd_pro_horarioProyecto")
        com.CommandType = CommandType.StoredProcedure

        ' The id is always sent because it identifies the row to change. With the one-argument
        ' constructor it is 0 unless a caller or f_strInsertar has set it.
        m_db.AddInParameter(com, "@p_id", DbType.Int32, Me.a_int_id)

        ' Each optional parameter is added only when the edited value differs from the loaded
        ' value, so unchanged columns are not passed to the procedure.
        If (m_bol_active <> a_bol_active) Then
            m_db.AddInParameter(com, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If

        If (m_str_horarioProyecto <> a_str_horarioProyecto) Then
            m_db.AddInParameter(com, "@p_horarioProyecto", DbType.String, Me.a_str_horarioProyecto)
        End If

        If (m_str_horarioProyecto_codigo <> a_str_horarioProyecto_codigo) Then
            m_db.AddInParameter(com, "@p_horarioProyecto_codigo", DbType.String, Me.a_str_horarioProyecto_codigo)
        End If

        If (m_int_id_documento_proyecto <> a_int_id_documento_proyecto) Then
            m_db.AddInParameter(com, "@p_id_documento_proyecto", DbType.Int32, Me.a_int_id_documento_proyecto)
        End If

        If (m_str_lunes <> a_str_lunes) Then
            m_db.AddInParameter(com, "@p_lunes", DbType.String, Me.a_str_lunes)
        End If

        If (m_str_martes <> a_str_martes) Then
            m_db.AddInParameter(com, "@p_martes", DbType.String, Me.a_str_martes)
        End If

        If (m_str_miercoles <> a_str_miercoles) Then
            m_db.AddInParameter(com, "@p_miercoles", DbType.String, Me.a_str_miercoles)
        End If

        If (m_str_jueves <> a_str_jueves) Then
            m_db.AddInParameter(com, "@p_jueves", DbType.String, Me.a_str_jueves)
        End If

        If (m_str_viernes <> a_str_viernes) Then
            m_db.AddInParameter(com, "@p_viernes", DbType.String, Me.a_str_viernes)
        End If

        If (m_str_sabado <> a_str_sabado) Then
            m_db.AddInParameter(com, "@p_sabado", DbType.String, Me.a_str_sabado)
        End If

        If (m_str_domingo <> a_str_domingo) Then
            m_db.AddInParameter(com, "@p_domingo", DbType.String, Me.a_str_domingo)
        End If

        If (m_str_festivos <> a_str_festivos) Then
            m_db.AddInParameter(com, "@p_festivos", DbType.String, Me.a_str_festivos)
        End If

        ' The modifying user is sent on every update, whether or not any column changed.
        m_db.AddInParameter(com, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' When a transaction is given, the command runs inside it and the caller owns the
            ' commit or rollback.
            If Not (p_trn Is Nothing) Then
                lint_filasAfectadas = m_db.ExecuteNonQuery(com, p_trn)
            Else
                lint_filasAfectadas = m_db.ExecuteNonQuery(com)
            End If
        Catch ex As Exception
            str_mensaje = ex.Message
        End Try

        Return str_mensaje
    End Function

    ''' <summary>
    ''' Stores uid and eid, then sends every a_ value regardless of the m_ copies. It reads the
    ''' generated "id" from the first returned row into a_int_id. It returns "", "No se insertó el
    ''' registro" when no row comes back, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As Common.DbTransaction = Nothing) As String

        If (m_db Is Nothing) Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        End If
        Dim lector As SqlClient.SqlDataReader = Nothing

        Dim com As Common.DbCommand
        com = m_db.GetSqlStringCommand("ins_pro_horarioProyecto")

        Dim tip_mensajeError As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(com, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(com, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(com, "@p_horarioProyecto", DbType.String, Me.a_str_horarioProyecto)
        m_db.AddInParameter(com, "@p_horarioProyecto_codigo", DbType.String, Me.a_str_horarioProyecto_codigo)
        m_db.AddInParameter(com, "@p_id_documento_proyecto", DbType.Int32, Me.a_int_id_documento_proyecto)
        m_db.AddInParameter(com, "@p_lunes", DbType.String, Me.a_str_lunes)
        m_db.AddInParameter(com, "@p_martes", DbType.String, Me.a_str_martes)
        m_db.AddInParameter(com, "@p_miercoles", DbType.String, Me.a_str_miercoles)
        m_db.AddInParameter(com, "@p_jueves", DbType.String, Me.a_str_jueves)
        m_db.AddInParameter(com, "@p_viernes", DbType.String, Me.a_str_viernes)
        m_db.AddInParameter(com, "@p_sabado", DbType.String, Me.a_str_sabado)
        m_db.AddInParameter(com, "@p_domingo", DbType.String, Me.a_str_domingo)
        m_db.AddInParameter(com, "@p_festivos", DbType.String, Me.a_str_festivos)
        ' The same user id fills both the creator and the modifier parameters.
        m_db.AddInParameter(com, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(com, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not (p_trn Is Nothing) Then
                lector = m_db.ExecuteReader(com, p_trn)
            Else
                lector = m_db.ExecuteReader(com)
            End If
            If lector.Read() Then
                ' Only a_int_id is updated here; the m_ copies keep their defaults. A later
                ' f_strActualizar on this object therefore still sends every field that differs
                ' from those defaults.
                Me.a_int_id = CType(lector.Item("id"), Integer)
            Else
                tip_mensajeError = "No se insertó el registro"
            End If
        Catch ex As Exception
            tip_mensajeError = ex.Message
        Finally
            If Not lector Is Nothing Then
                If Not lector.IsClosed Then
                    lector.Close()
                End If
            End If
        End Try

        Return tip_mensajeError
    End Function

    ''' <summary>
    ''' Sends the current a_bol_active unconditionally, with no change check. It relies on m_db
    ''' having been set by a constructor, because unlike update and insert it does not create it
    ''' here.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As Common.DbTransaction = Nothing) As String
        Dim lint_filasAfectadas As Integer
        Dim str_mensaje As String = ""

        Dim com As Common.DbCommand
        com = m_db.GetSqlStringCommand("act_pro_horarioProyecto")

        com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(com, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(com, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(com, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            'Ejecuta el query que actualiza 
            If Not (p_trn Is Nothing) Then
                lint_filasAfectadas = m_db.ExecuteNonQuery(com, p_trn)
            Else
                lint_filasAfectadas = m_db.ExecuteNonQuery(com)
            End If
        Catch ex As Exception
            ' Errors are returned, not thrown, prefixed with the class and method name.
            str_mensaje = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return str_mensaje


    End Function

    ''' <summary>
    ''' Shared variant that takes the id and flag as strings. A non-numeric p_int_id fails in CType
    ''' before the Try block, so that error propagates as an exception instead of being returned as
    ''' a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As Common.DbTransaction) As String
        Dim l_str_mensaje As String = ""
        Dim lint_filasAfectadas As Integer

        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)

        Dim com As Common.DbCommand
        com = m_db.GetSqlStringCommand("act_pro_horarioProyecto")
        com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(com, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" deactivates. "1", "", "false" or any other text all become
        ' True.
        m_db.AddInParameter(com, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(com, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            'Ejecuta el query que actualiza 
            If Not (p_trn Is Nothing) Then
                lint_filasAfectadas = m_db.ExecuteNonQuery(com, p_trn)
            Else
                lint_filasAfectadas = m_db.ExecuteNonQuery(com)
            End If
        Catch ex As Exception
            ' Unlike f_strActivar, the message carries only the method name and not the class
            ' name.
            l_str_mensaje = " - f_strActivarXID : " + ex.Message
        End Try

        Return l_str_mensaje

    End Function

    ''' <summary>
    ''' An empty p_str_eid selects sel_pro_horarioProyectos. Any other value selects the "_m"
    ''' variant and passes the eid. Filter, order and field list are added only when non-empty, and
    ''' the first result table is returned renamed to "pro_horarioProyecto".
    ''' </summary>
    Public Shared Function f_dttpro_horarioProyectos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
        Dim l_dts_Datos As New DataSet

        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)

        Dim com As Common.DbCommand
        If (p_str_eid = "") Then
            com = m_db.GetSqlStringCommand("sel_pro_horarioProyectos")
        Else
            com = m_db.GetSqlStringCommand("sel_pro_horarioProyectos_m")
            m_db.AddInParameter(com, "@p_eid", DbType.String, p_str_eid)
        End If

        com.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then
            m_db.AddInParameter(com, "@p_filtro", DbType.String, p_str_filtro)
        End If

        If p_str_orden <> "" Then
            m_db.AddInParameter(com, "@p_orden", DbType.String, p_str_orden)
        End If

        If p_str_campos <> "" Then
            m_db.AddInParameter(com, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            l_dts_Datos = m_db.ExecuteDataSet(com)
            l_dts_Datos.Tables(0).TableName = "pro_horarioProyecto"
            Return l_dts_Datos.Tables(0)
        Catch ex As Exception
            ' Any database error is rethrown with the method name as a prefix, so callers must
            ' catch exceptions here rather than check a returned string.
            Throw New Exception("f_dttpro_horarioProyectos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid-based choice between lis_pro_horarioProyectos and its "_m" variant, with no filter,
    ''' order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListapro_horarioProyectos(p_str_eid As String) As DataTable
        Dim l_dts_Datos As New DataSet

        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)

        Dim com As Common.DbCommand
        If (p_str_eid = "") Then
            com = m_db.GetSqlStringCommand("lis_pro_horarioProyectos")
        Else
            com = m_db.GetSqlStringCommand("lis_pro_horarioProyectos_m")
            m_db.AddInParameter(com, "@p_eid", DbType.String, p_str_eid)
        End If

        com.CommandType = CommandType.StoredProcedure

        Try
            l_dts_Datos = m_db.ExecuteDataSet(com)
            ' The first table is renamed before returning; any further tables in the result set
            ' are dropped.
            l_dts_Datos.Tables(0).TableName = "pro_horarioProyecto"
            Return l_dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListapro_horarioProyectos : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills a_str_documento_proyecto_aux from reg_pro_horarioProyecto_aux for the current
    ''' a_int_id, so a_int_id must already be set. It uses m_db without creating it.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim l_dts_datosAux As New DataSet

        Dim com As Common.DbCommand
        com = m_db.GetSqlStringCommand("reg_pro_horarioProyecto_aux")
        com.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(com, "@p_id", DbType.Int32, Me.a_int_id)

        Try
            l_dts_datosAux = m_db.ExecuteDataSet(com)
            ' The value is assigned only when exactly one table with exactly one row comes back.
            ' Zero or several rows leave the field unchanged.
            If l_dts_datosAux.Tables.Count = 1 Then
                If l_dts_datosAux.Tables(0).Rows.Count = 1 Then
                    ' A DBNull in "documento_proyecto" fails this cast, and the failure is
                    ' rethrown below with the class and method prefix.
                    Me.a_str_documento_proyecto_aux = CType(l_dts_datosAux.Tables(0).Rows(0).Item("documento_proyecto"), String)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message())
        End Try

    End Sub

End Class
End Namespace
