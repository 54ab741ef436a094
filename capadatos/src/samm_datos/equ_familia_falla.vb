' Reads, inserts, updates and switches on or off the rows that link an equipment family to a
' fault, always through stored procedures run by an Enterprise Library Database. The loading
' constructor copies each column into a public a_ field and its private m_ twin, and
' f_strActualizar sends only the fields whose two copies differ. m_db is created by both
' constructors, but it is marked NonSerialized, so after deserialization it is Nothing; only
' f_strInsertar recreates it. The bulk methods f_str_actualizarXfamilia and f_str_actualizarXfalla
' reuse this one instance inside a single transaction: they switch every link off, then switch
' back on or insert one link per given id. Write methods return error text, with "" meaning
' success, while the loaders and f_str_enlazarAuxiliares throw wrapped exceptions.
Imports capadatos.samm_datos
Imports Microsoft.Practices.EnterpriseLibrary.Data


Namespace capadatos.samm_datos

''' <summary>
''' Data-access object for one equipment family to fault link. The public a_ fields hold the values
''' to write, and the private m_ fields hold the values as they were last read from or updated in the database.
''' </summary>
<System.Serializable()> _
Public Class equ_familia_falla
    ''' <summary>
    ''' Key used by f_strActualizar, f_strActivar and f_str_enlazarAuxiliares; it is set by the
    ''' loading constructor or by the id that f_strInsertar reads back, and the bulk methods
    ''' overwrite it once per processed row.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_familia_falla As String = ""
    Public a_int_id_familia As Integer = 0
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares and never sent by any write; a_str_falla_aux below
    ''' works the same way.
    ''' </summary>
    Public a_str_familia_aux As String = ""
    Public a_int_id_falla As Integer = 0
    Public a_str_falla_aux As String = ""
    ''' <summary>
    ''' f_strActualizar compares against these fields. They change in the loading constructor and
    ''' after a successful f_strActualizar, so after an insert they still hold the loaded or default values.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_familia_falla As String = ""
    Private m_int_id_familia As Integer = 0
    Private m_str_familia_aux As String = ""
    Private m_int_id_falla As Integer = 0
    Private m_str_falla_aux As String = ""
    ''' <summary>
    ''' uid and eid come from the loaded row or from the f_strInsertar arguments, and they are
    ''' exposed only through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user by every write and as the creating user by f_strInsertar.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Not serialized, so a deserialized copy holds Nothing here, and every method except
    ''' f_strInsertar would then fail on its first m_db call.
    ''' </summary>
    <System.NonSerialized()> _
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


    '**********************
    'CONSTRUCTOR GENERICO
    '**********************
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' No row is read, so the m_ snapshot keeps its defaults (True, "", 0), and a later
        ' f_strActualizar compares against those defaults.
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    '*******************************************
    'CONSTRUCTOR QUE CARGA EL REGISTRO POR ID
    '*******************************************
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim v_drr_Lector As SqlClient.SqlDataReader = Nothing
        Dim v_dbcComando As Common.DbCommand
        ' The command is created as text and then switched to StoredProcedure, so the string is
        ' run as a procedure name.
        v_dbcComando = m_db.GetSqlStringCommand("reg_equ_familia_falla")
        v_dbcComando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(v_dbcComando, "@p_id", DbType.Int32, p_id)

        Try
            v_drr_Lector = m_db.ExecuteReader(v_dbcComando)
            ' When no row matches p_id, every field keeps its default and no error is raised, so
            ' a_int_id stays 0.
            If v_drr_Lector.Read Then
                ' A NULL column is detected by the type name of the value, and it leaves both the
                ' a_ field and its m_ twin at their defaults, so they still compare equal.
                If v_drr_Lector.Item("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = v_drr_Lector.Item("id")
                    m_int_id = Me.a_int_id
                End If
                ' uid and eid go only to private fields, because no public field holds them.
                If v_drr_Lector.Item("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = v_drr_Lector.Item("uid")
                End If
                If v_drr_Lector.Item("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = v_drr_Lector.Item("eid")
                End If
                If v_drr_Lector.Item("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = v_drr_Lector.Item("active")
                    m_bol_active = Me.a_bol_active
                End If
                If v_drr_Lector.Item("familia_falla").GetType.ToString <> "System.DBNull" Then
                    a_str_familia_falla = v_drr_Lector.Item("familia_falla")
                    m_str_familia_falla = Me.a_str_familia_falla
                End If
                If v_drr_Lector.Item("id_familia").GetType.ToString <> "System.DBNull" Then
                    a_int_id_familia = v_drr_Lector.Item("id_familia")
                    m_int_id_familia = Me.a_int_id_familia
                End If
                If v_drr_Lector.Item("id_falla").GetType.ToString <> "System.DBNull" Then
                    a_int_id_falla = v_drr_Lector.Item("id_falla")
                    m_int_id_falla = Me.a_int_id_falla
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here and again in Finally, and the IsClosed check turns the
            ' second close into a no-op. Only the message of the original exception, prefixed with
            ' the class name, reaches the caller.
            If Not v_drr_Lector Is Nothing Then
                If Not v_drr_Lector.IsClosed Then v_drr_Lector.Close()
            End If
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If Not v_drr_Lector Is Nothing Then
                If Not v_drr_Lector.IsClosed Then v_drr_Lector.Close()
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""

        '/*COMANDO QUE EJECUTA EN LA BASE DE DATOS*/
        Dim l_dbcComando As Common.DbCommand
        l_dbcComando = m_db.GetSqlStringCommand("upd_equ_familia_falla")
        l_dbcComando.CommandType = CommandType.StoredProcedure

        '/*PARAMETROS DEL COMANDO*/
        m_db.AddInParameter(l_dbcComando, "@p_id", DbType.Int32, Me.a_int_id)

        If Not Me.a_bol_active = Me.m_bol_active Then
            m_db.AddInParameter(l_dbcComando, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If

        If Not Me.a_str_familia_falla = Me.m_str_familia_falla Then
            m_db.AddInParameter(l_dbcComando, "@p_familia_falla", DbType.String, Me.a_str_familia_falla)
        End If

        If Not Me.a_int_id_familia = Me.m_int_id_familia Then
            m_db.AddInParameter(l_dbcComando, "@p_id_familia", DbType.Int32, Me.a_int_id_familia)
        End If

        If Not Me.a_int_id_falla = Me.m_int_id_falla Then
            m_db.AddInParameter(l_dbcComando, "@p_id_falla", DbType.Int32, Me.a_int_id_falla)
        End If

        m_db.AddInParameter(l_dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        '/*EJECUTANDO COMANDO*/
        Try
            If Not p_trn Is Nothing Then
                v_int_resultado = m_db.ExecuteNonQuery(l_dbcComando, p_trn)
            Else
                v_int_resultado = m_db.ExecuteNonQuery(l_dbcComando)
            End If
            ' The snapshot is refreshed only after the command succeeds, so a failed update leaves
            ' the fields marked as changed and a retry sends them again.
            m_bol_active = Me.a_bol_active
            m_str_familia_falla = Me.a_str_familia_falla
            m_int_id_familia = Me.a_int_id_familia
            m_int_id_falla = Me.a_int_id_falla
        Catch ex As Exception
            ' Errors become the return text instead of being thrown, so callers must check for "".
            v_str_resultado = ex.Message
        End Try

        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Inserts the current a_ values and, on success, stores the id that the procedure returns in
    ''' a_int_id. It returns "", a fixed message when no row comes back, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        ' This is the only place that recreates m_db, which covers an instance whose connection
        ' field was lost to serialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim l_drr_Lector As SqlClient.SqlDataReader = Nothing
        Dim l_dbcComando As Common.DbCommand
        l_dbcComando = m_db.GetSqlStringCommand("ins_equ_familia_falla")
        Dim v_str_resultado As String = ""
        ' uid and eid are stored before the insert runs, so they change even if the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        l_dbcComando.CommandType = CommandType.StoredProcedure

        'PARÁMETROS DEL COMANDO
        m_db.AddInParameter(l_dbcComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_dbcComando, "@p_eid", DbType.String, m_str_eid)

        ' a_bol_active is not among the insert parameters, so the active flag of a new row is left
        ' to the procedure.
        m_db.AddInParameter(l_dbcComando, "@p_familia_falla", DbType.String, Me.a_str_familia_falla)

        m_db.AddInParameter(l_dbcComando, "@p_id_familia", DbType.Int32, Me.a_int_id_familia)

        m_db.AddInParameter(l_dbcComando, "@p_id_falla", DbType.Int32, Me.a_int_id_falla)

        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(l_dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                l_drr_Lector = m_db.ExecuteReader(l_dbcComando, p_trn)
            Else
                l_drr_Lector = m_db.ExecuteReader(l_dbcComando)
            End If

            ' Only the first row is read, and its id column becomes the new key.
            If l_drr_Lector.Read Then
                Me.a_int_id = l_drr_Lector.Item("id")
            Else
                v_str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            v_str_resultado = ex.Message
        Finally
            If Not l_drr_Lector Is Nothing Then
                If Not l_drr_Lector.IsClosed Then l_drr_Lector.Close()
            End If
        End Try
        Return v_str_resultado
    End Function
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""

        '/*COMANDO QUE EJECUTA EN LA BASE DE DATOS*/
        Dim l_dbcComando As Common.DbCommand
        l_dbcComando = m_db.GetSqlStringCommand("act_equ_familia_falla")
        l_dbcComando.CommandType = CommandType.StoredProcedure

        '/*PARAMETROS DEL COMANDO*/
        m_db.AddInParameter(l_dbcComando, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(l_dbcComando, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(l_dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        '/*EJECUTANDO COMANDO*/
        Try
            If Not p_trn Is Nothing Then
                v_int_resultado = m_db.ExecuteNonQuery(l_dbcComando, p_trn)
            Else
                v_int_resultado = m_db.ExecuteNonQuery(l_dbcComando)
            End If
        Catch ex As Exception
            v_str_resultado = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try

        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Shared variant taking id and flag as strings, with its own Database built from the
    ''' connection string. p_trn may be Nothing, in which case the command runs without a
    ''' transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As System.Data.Common.DbTransaction) As String
        Dim v_int_resultado As Integer
        Dim v_str_resultado As String = ""

        '/*SE CREA BASE DE DATOS Y COMANDO*/
        Dim l_bd_base As Database
        l_bd_base = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim l_dbcComando As Common.DbCommand
        l_dbcComando = l_bd_base.GetSqlStringCommand("act_equ_familia_falla")
        l_dbcComando.CommandType = CommandType.StoredProcedure

        '/*PARAMETROS DEL COMANDO*/
        l_bd_base.AddInParameter(l_dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only "0" means False. Any other text, such as "1", "false" or "", means True.
        l_bd_base.AddInParameter(l_dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_bd_base.AddInParameter(l_dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        '/*EJECUTANDO COMANDO*/
        Try
            If Not p_trn Is Nothing Then
                v_int_resultado = l_bd_base.ExecuteNonQuery(l_dbcComando, p_trn)
            Else
                v_int_resultado = l_bd_base.ExecuteNonQuery(l_dbcComando)
            End If
        Catch ex As Exception
            v_str_resultado = " - f_strActivarXID : " & ex.Message
        End Try
        Return v_str_resultado
    End Function
    Public Shared Function f_dttequ_familia_fallas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim v_dts_Datos As New DataSet
        Dim l_dbcComando As Common.DbCommand
        Dim l_bd_Base As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            '/*COMANDO A EJECUTAR EN LA BASE DE DATOS*/
            l_dbcComando = l_bd_Base.GetSqlStringCommand("sel_equ_familia_fallas")
        Else
            '/*COMANDO A EJECUTAR EN LA BASE DE DATOS*/
            l_dbcComando = l_bd_Base.GetSqlStringCommand("sel_equ_familia_fallas_m")
            l_bd_Base.AddInParameter(l_dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbcComando.CommandType = CommandType.StoredProcedure

        '/*PARAMETROS DEL COMANDO*/
        If p_str_filtro <> "" Then
            l_bd_Base.AddInParameter(l_dbcComando, "@p_filtro", DbType.String, p_str_filtro)
        End If

        '/*PARAMETROS DEL COMANDO*/
        If p_str_orden <> "" Then
            l_bd_Base.AddInParameter(l_dbcComando, "@p_orden", DbType.String, p_str_orden)
        End If

        '/*PARAMETROS DEL COMANDO*/
        If p_str_campos <> "" Then
            l_bd_Base.AddInParameter(l_dbcComando, "@p_campos", DbType.String, p_str_campos)
        End If

        '/*EJECUTANDO COMANDO*/
        Try
            ' If the procedure returns no result set, Tables(0) throws here and the error is
            ' rethrown with the method name.
            v_dts_Datos = l_bd_Base.ExecuteDataSet(l_dbcComando)
            v_dts_Datos.Tables(0).TableName = "equ_familia_falla"
            Return v_dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttequ_familia_fallas : " & ex.Message)
        End Try
    End Function


    '******************************************************
    'METODO QUE RETORNA LA LISTA DE FAMILIAS FALLA
    '******************************************************
    Public Shared Function f_dttListaequ_familia_fallas(ByVal p_str_eid As String) As DataTable
        Dim v_dts_Datos As New DataSet
        Dim l_dbcComando As Common.DbCommand
        Dim l_bd_Base As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            '/*COMANDO A EJECUTAR EN LA BASE DE DATOS*/
            l_dbcComando = l_bd_Base.GetSqlStringCommand("lis_equ_familia_fallas")
        Else
            '/*COMANDO A EJECUTAR EN LA BASE DE DATOS*/
            l_dbcComando = l_bd_Base.GetSqlStringCommand("lis_equ_familia_fallas_m")
            l_bd_Base.AddInParameter(l_dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbcComando.CommandType = CommandType.StoredProcedure

        '/*EJECUTANDO COMANDO*/
        Try
            v_dts_Datos = l_bd_Base.ExecuteDataSet(l_dbcComando)
            v_dts_Datos.Tables(0).TableName = "equ_familia_falla"
            Return v_dts_Datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaequ_familia_fallas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Loads the family and fault names for a_int_id into the aux fields. When there is not exactly
    ''' one table with exactly one row, the fields are left as they were and no error is raised.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim v_dts_Datos As New DataSet

        '/*SE CREA COMANDO PARA LA BASE DE DATOS*/
        Dim l_dbcComando As Common.DbCommand
        l_dbcComando = m_db.GetSqlStringCommand("reg_equ_familia_falla_aux")
        l_dbcComando.CommandType = CommandType.StoredProcedure

        '/*PARAMETROS DEL COMANDO*/
        m_db.AddInParameter(l_dbcComando, "@p_id", DbType.Int32, Me.a_int_id)

        '/*EJECUTANDO COMANDO*/
        Try
            v_dts_Datos = m_db.ExecuteDataSet(l_dbcComando)

            '/*SE OBTIENEN LOS DATOS AUXILIARES DESDE EL DATASET*/
            If v_dts_Datos.Tables.Count = 1 Then
                If v_dts_Datos.Tables(0).Rows.Count = 1 Then
                    ' A NULL name cannot convert to String, so it throws here and the error is
                    ' rewrapped with the class name.
                    Me.a_str_familia_aux = v_dts_Datos.Tables(0).Rows(0)("familia")
                    Me.a_str_falla_aux = v_dts_Datos.Tables(0).Rows(0)("falla")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same procedure with the same parameters as f_strInsertar_equ_familia_falla_aux, so
    ''' the two behave the same. The return value is either the v_count text or an exception
    ''' message, and the caller cannot tell them apart by type.
    ''' </summary>
    Public Function f_strActualizar_equ_familia_falla_aux( _
    ByVal p_str_uid As String, _
    ByVal p_str_familia_falla_familia_familia As String, _
    ByVal p_str_familia_falla_familia_familia_codigo As String, _
    ByVal p_str_familia_falla_falla_falla As String, _
    ByVal p_str_familia_falla_falla_falla_codigo As String _
    ) As String
        Dim v_dts_Datos As New DataSet
        Dim v_str_resultado As String = ""

        Dim l_dbcComando As Common.DbCommand
        l_dbcComando = m_db.GetSqlStringCommand("ins_equ_familia_falla_aux")
        l_dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbcComando, "@p_familia_falla_familia_familia", DbType.String, p_str_familia_falla_familia_familia)
        m_db.AddInParameter(l_dbcComando, "@p_familia_falla_familia_familia_codigo", DbType.String, p_str_familia_falla_familia_familia_codigo)
        m_db.AddInParameter(l_dbcComando, "@p_familia_falla_falla_falla", DbType.String, p_str_familia_falla_falla_falla)
        m_db.AddInParameter(l_dbcComando, "@p_familia_falla_falla_falla_codigo", DbType.String, p_str_familia_falla_falla_falla_codigo)

        Try
            v_dts_Datos = m_db.ExecuteDataSet(l_dbcComando)
            ' v_count is read from the first row of the last result set. An empty last table
            ' throws, and that error is returned as its message.
            v_str_resultado = v_dts_Datos.Tables(v_dts_Datos.Tables.Count - 1).Rows(0)("v_count")
            ' The DataSet is disposed only on the success path.
            v_dts_Datos.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Same procedure and same result handling as f_strActualizar_equ_familia_falla_aux.
    ''' </summary>
    Public Function f_strInsertar_equ_familia_falla_aux( _
    ByVal p_str_uid As String, _
    ByVal p_str_familia_falla_familia_familia As String, _
    ByVal p_str_familia_falla_familia_familia_codigo As String, _
    ByVal p_str_familia_falla_falla_falla As String, _
    ByVal p_str_familia_falla_falla_falla_codigo As String _
    ) As String
        Dim v_dts_Datos As New DataSet
        Dim v_str_resultado As String = ""

        Dim l_dbcComando As Common.DbCommand
        l_dbcComando = m_db.GetSqlStringCommand("ins_equ_familia_falla_aux")
        l_dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbcComando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbcComando, "@p_familia_falla_familia_familia", DbType.String, p_str_familia_falla_familia_familia)
        m_db.AddInParameter(l_dbcComando, "@p_familia_falla_familia_familia_codigo", DbType.String, p_str_familia_falla_familia_familia_codigo)
        m_db.AddInParameter(l_dbcComando, "@p_familia_falla_falla_falla", DbType.String, p_str_familia_falla_falla_falla)
        m_db.AddInParameter(l_dbcComando, "@p_familia_falla_falla_falla_codigo", DbType.String, p_str_familia_falla_falla_falla_codigo)

        Try
            v_dts_Datos = m_db.ExecuteDataSet(l_dbcComando)
            v_str_resultado = v_dts_Datos.Tables(v_dts_Datos.Tables.Count - 1).Rows(0)("v_count")
            v_dts_Datos.Dispose()
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try
        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Makes the given faults the active set for one family. For example, with existing links to
    ''' fault 3 (id 10) and fault 7 (id 11) and falla = {3, 9}, ids 10 and 11 are switched off, id
    ''' 10 is switched back on, and a new link to fault 9 is inserted. An empty array leaves every
    ''' link off. A repeated fault id is processed each time it appears.
    ''' </summary>
    Public Function f_str_actualizarXfamilia(ByVal falla() As Integer, ByVal p_int_idfamilia As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_str_resultado As String = ""
        ' The connection is created from m_db and owned by Using. The transaction is taken from it
        ' and passed to every write.
        Dim dbConn As Common.DbConnection = m_db.CreateConnection
        Using dbConn
            dbConn.Open()
            Dim trn As System.Data.Common.DbTransaction = dbConn.BeginTransaction
            Try
                ' The existing links are read without trn, through the separate Database that
                ' f_dttequ_familia_fallas creates.
                Dim v_dtt_orderen_fallas As DataTable = f_dttequ_familia_fallas("[id_familia]=" & p_int_idfamilia, "", "id,[id_falla],active", p_str_eid)
                ' Setting False first makes each f_strActivar call in the loop below switch its
                ' row off.
                Me.a_bol_active = False
                '*************INACTIVAR TODOS*************
                For Each orden_ As DataRow In v_dtt_orderen_fallas.Rows
                    ' a_int_id is overwritten per row, so afterwards the instance describes the
                    ' last processed link, not the record it was loaded with.
                    Me.a_int_id = orden_.Item("id")
                    v_str_resultado &= f_strActivar(trn)
                Next
                '*************ACTIVAR O INSERTAR SI NO EXISTIA*************
                For Each falla_ As Integer In falla
                    ' a_bol_active serves as the found flag as well as the value sent: it is True
                    ' only if a matching existing row was switched back on.
                    Me.a_bol_active = False
                    For Each orden_ As DataRow In v_dtt_orderen_fallas.Rows
                        ' The column value is an Object compared to an Integer, which relies on
                        ' late-bound comparison.
                        If falla_ = orden_.Item("id_falla") Then
                            Me.a_bol_active = True
                            Me.a_int_id = orden_.Item("id")
                            v_str_resultado &= f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If Not Me.a_bol_active Then
                        ' Only the insert path sets the family and fault fields. f_strInsertar
                        ' then stores the new id in a_int_id and does not send the active flag.
                        Me.a_int_id_familia = p_int_idfamilia
                        Me.a_int_id_falla = falla_
                        v_str_resultado &= f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' An exception thrown inside this Try causes a rollback. f_strActivar and
                ' f_strInsertar catch their own errors and return them as text, which is appended
                ' here, and any such text also rolls the transaction back.
                If v_str_resultado = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' When the rollback itself throws, only its type and message are appended, and the
                ' original exception message is not.
                Try
                    trn.Rollback()
                    v_str_resultado &= ex.Message
                Catch exRollback As Exception
                    v_str_resultado &= "Rollback Exception Type: " & exRollback.GetType.ToString()
                    v_str_resultado &= " - Message: " & exRollback.Message
                End Try
            Finally
                ' The connection is closed here and disposed again when Using ends.
                dbConn.Close()
            End Try
        End Using
        Return v_str_resultado
    End Function
    ''' <summary>
    ''' Mirror of f_str_actualizarXfamilia with the roles swapped: it makes the given families the
    ''' active set for one fault, matching existing rows on id_familia.
    ''' </summary>
    Public Function f_str_actualizarXfalla(ByVal familia() As Integer, ByVal p_int_idfalla As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_str_resultado As String = ""
        Dim dbConn As Common.DbConnection = m_db.CreateConnection
        Using dbConn
            dbConn.Open()
            Dim trn As System.Data.Common.DbTransaction = dbConn.BeginTransaction
            Try
                ' As in the family version, this read runs outside trn and returns each link to
                ' the fault with its id, family and active flag.
                Dim v_dtt_orderen_fallas As DataTable = f_dttequ_familia_fallas("[id_falla]=" & p_int_idfalla, "", "id,[id_familia],active", p_str_eid)
                Me.a_bol_active = False
                '*************INACTIVAR TODOS*************
                For Each orden_ As DataRow In v_dtt_orderen_fallas.Rows
                    Me.a_int_id = orden_.Item("id")
                    v_str_resultado &= f_strActivar(trn)
                Next
                '*************ACTIVAR O INSERTAR SI NO EXISTIA*************
                For Each fam_ As Integer In familia
                    ' The flag is reset for each family, so a family with no matching row falls
                    ' through to the insert below.
                    Me.a_bol_active = False
                    For Each orden_ As DataRow In v_dtt_orderen_fallas.Rows
                        If fam_ = orden_.Item("id_familia") Then
                            Me.a_bol_active = True
                            Me.a_int_id = orden_.Item("id")
                            v_str_resultado &= f_strActivar(trn)
                            Exit For
                        End If
                    Next
                    If Not Me.a_bol_active Then
                        ' The fault stays fixed and the family varies per insert. a_int_id is
                        ' replaced with each new id.
                        Me.a_int_id_falla = p_int_idfalla
                        Me.a_int_id_familia = fam_
                        v_str_resultado &= f_strInsertar(p_str_uid, p_str_eid, trn)
                    End If
                Next
                ' Commits only when every f_strActivar and f_strInsertar call returned ""; any
                ' error text rolls back all the deactivations and inserts together.
                If v_str_resultado = "" Then
                    trn.Commit()
                Else
                    trn.Rollback()
                End If
            Catch ex As Exception
                ' As above, a failed rollback replaces the original exception message with the
                ' rollback error details.
                Try
                    trn.Rollback()
                    v_str_resultado &= ex.Message
                Catch exRollback As Exception
                    v_str_resultado &= "Rollback Exception Type: " & exRollback.GetType.ToString()
                    v_str_resultado &= " - Message: " & exRollback.Message
                End Try
            Finally
                dbConn.Close()
            End Try
        End Using
        Return v_str_resultado
    End Function
End Class

End Namespace
