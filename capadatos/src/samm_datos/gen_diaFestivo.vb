' Wraps one holiday row together with the stored procedures that read, insert, update and activate
' it, plus shared queries that return holiday tables. An instance is either built empty for a
' later f_strInsertar, or loaded by id through reg_gen_diaFestivo. After loading, f_strActualizar
' compares each edited a_ field with its m_ snapshot and sends only the ones that differ. Every
' instance method that runs a command first recreates its Database through conexion.CrearBaseDatos
' when m_db is Nothing, so a deserialized object can still write. The update, insert and
' activation methods report failure as a returned message string, where an empty string means
' success; the loading constructor and the table queries throw instead.
Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
''' <summary>
''' One holiday record. The a_ fields are the values the caller edits. The m_ fields keep the last
''' loaded or updated values so f_strActualizar can send only what changed. m_db is not serialized,
''' so after deserialization it is Nothing.
''' </summary>
<Serializable()> Public Class gen_diaFestivo
    'Propiedades Basicas
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' f_strInsertar never sends this field. It reaches the database only through f_strActualizar,
    ''' when it differs from m_bol_active, or through f_strActivar.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_diaFestivo As String = ""
    Public a_str_diaFestivo_codigo As String = ""
    ''' <summary>
    ''' Stays at 1/1/1900 when the loaded fecha_ff column is DBNull or no row is found, and
    ''' f_strInsertar sends whatever value is here, including that default.
    ''' </summary>
    Public a_dat_fecha_ff As DateTime = #1/1/1900#

    'Propiedades relacionadas con otras clases
    'Propiedades relacionadas con las llaves externas de relacion con otras tablas del sistema (o extrenas)
    'Propiedades Adicionales
    'Propiedades internas de control basico
    Dim m_int_id As Integer = 0
    ''' <summary>
    ''' Snapshot copies are set only by the loading constructor and after a successful
    ''' f_strActualizar. f_strInsertar and f_strActivar leave them alone, so after an insert the
    ''' next f_strActualizar resends every field that differs from these defaults.
    ''' </summary>
    Dim m_bol_active As Boolean = True
    Dim m_str_diaFestivo As String = ""
    Dim m_str_diaFestivo_codigo As String = ""
    Dim m_dat_fecha_ff As DateTime = #1/1/1900#
    ''' <summary>
    ''' Filled only by the loading constructor or by f_strInsertar, and exposed read-only through
    ''' f_str_getUid and f_str_getEid.
    ''' </summary>
    Dim m_str_uid As String = ""
    Dim m_str_eid As String = ""
    ''' <summary>
    ''' Set once by either constructor. Every write sends it as the modifying user, and
    ''' f_strInsertar also sends it as the creating user.
    ''' </summary>
    Dim m_int_id_usuario_modifico As Integer = 0
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    'Inicialización de propiedades basicas

    'Inicialización de propiedades relacionadas
    'Inicializacion de propiedades adicionales
    <NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

    ''' <summary>
    ''' Builds an unsaved record without reading the database; fill the a_ fields and call
    ''' f_strInsertar to store it.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        'Inicializacion de la conexión con la base de datos
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row by id. If the procedure returns no row, every field keeps its default, so
    ''' a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        'Inicializacion de la conexión con la base de datos
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim r_DTReader As SqlDataReader = Nothing
        Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("reg_gen_diaFestivo")
        Cmd_Comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(Cmd_Comando, "@p_id", DbType.Int32, p_id)
        Try
            r_DTReader = m_db.ExecuteReader(Cmd_Comando)
            If r_DTReader.Read Then
                ' Each column is copied only when its runtime type is not DBNull, so a NULL column
                ' keeps the field default. Loaded values go to both the a_ field and its m_
                ' snapshot, so f_strActualizar starts with nothing marked as changed.
                If r_DTReader("id").GetType.ToString() <> "System.DBNull" Then a_int_id = CType(r_DTReader("id"), Integer) : m_int_id = a_int_id
                ' uid and eid have no editable a_ counterpart; apart from this load they change
                ' only through f_strInsertar.
                If r_DTReader("uid").GetType.ToString() <> "System.DBNull" Then m_str_uid = CType(r_DTReader("uid"), String)
                If r_DTReader("eid").GetType.ToString() <> "System.DBNull" Then m_str_eid = CType(r_DTReader("eid"), String)
                If r_DTReader("active").GetType.ToString() <> "System.DBNull" Then a_bol_active = CType(r_DTReader("active"), Boolean) : m_bol_active = a_bol_active
                If r_DTReader("diaFestivo").GetType.ToString() <> "System.DBNull" Then a_str_diaFestivo = CType(r_DTReader("diaFestivo"), String) : m_str_diaFestivo = a_str_diaFestivo
                If r_DTReader("diaFestivo_codigo").GetType.ToString() <> "System.DBNull" Then a_str_diaFestivo_codigo = CType(r_DTReader("diaFestivo_codigo"), String) : m_str_diaFestivo_codigo = a_str_diaFestivo_codigo
                If r_DTReader("fecha_ff").GetType.ToString() <> "System.DBNull" Then a_dat_fecha_ff = CType(r_DTReader("fecha_ff"), DateTime) : m_dat_fecha_ff = a_dat_fecha_ff
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, and the Finally block checks IsClosed so it
            ' does not close it a second time. The new exception carries only the original message
            ' prefixed with the class name, not the original exception itself.
            If Not (r_DTReader Is Nothing) Then
                If Not r_DTReader.IsClosed() Then r_DTReader.Close()
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not (r_DTReader Is Nothing) Then
                If Not r_DTReader.IsClosed() Then r_DTReader.Close()
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim lint_rows As Integer                               'Filas afectadas en la actualizacion 
        Dim Str_Mensaje As String = ""
        Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("upd_gen_diaFestivo")
        Cmd_Comando.CommandType = CommandType.StoredProcedure

        ' a_int_id is sent every time and is never compared with m_int_id, so editing it changes
        ' which id the procedure receives.
        m_db.AddInParameter(Cmd_Comando, "@p_id", DbType.Int32, Me.a_int_id)
        'No se si se trata de una llave externa (foranea)
        'No es el campo Uid
        'No es el campo eid
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(Cmd_Comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        If a_str_diaFestivo <> m_str_diaFestivo Then m_db.AddInParameter(Cmd_Comando, "@p_diaFestivo", DbType.String, Me.a_str_diaFestivo)
        If a_str_diaFestivo_codigo <> m_str_diaFestivo_codigo Then m_db.AddInParameter(Cmd_Comando, "@p_diaFestivo_codigo", DbType.String, Me.a_str_diaFestivo_codigo)
        If a_dat_fecha_ff <> m_dat_fecha_ff Then m_db.AddInParameter(Cmd_Comando, "@p_fecha_ff", DbType.DateTime, Me.a_dat_fecha_ff)
        m_db.AddInParameter(Cmd_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing Then
                lint_rows = m_db.ExecuteNonQuery(Cmd_Comando)
            Else
                lint_rows = m_db.ExecuteNonQuery(Cmd_Comando, p_trn)
            End If
            ' The snapshot advances only after ExecuteNonQuery returns without error. A failed
            ' update therefore leaves the differences in place, and a retry sends the same
            ' parameters.
            m_bol_active = a_bol_active
            m_str_diaFestivo = a_str_diaFestivo
            m_str_diaFestivo_codigo = a_str_diaFestivo_codigo
            m_dat_fecha_ff = a_dat_fecha_ff
        Catch ex As Exception
            ' Only the exception message is returned, so callers must treat any non-empty string
            ' as failure.
            Str_Mensaje = ex.Message
        End Try
        Return Str_Mensaje

    End Function

    ''' <summary>
    ''' Inserts the a_ fields with the given uid and eid, sending the current user id as both
    ''' creator and modifier. uid and eid are stored in m_str_uid and m_str_eid before the command
    ''' runs, so they remain set even if the insert fails.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim r_DTReader As SqlDataReader = Nothing
        Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_diaFestivo")
        Dim Str_Mensaje As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        Cmd_Comando.CommandType = CommandType.StoredProcedure


        m_db.AddInParameter(Cmd_Comando, "@p_uid", DbType.String, Me.m_str_uid)
        m_db.AddInParameter(Cmd_Comando, "@p_eid", DbType.String, Me.m_str_eid)
        m_db.AddInParameter(Cmd_Comando, "@p_diaFestivo", DbType.String, Me.a_str_diaFestivo)
        m_db.AddInParameter(Cmd_Comando, "@p_diaFestivo_codigo", DbType.String, Me.a_str_diaFestivo_codigo)
        m_db.AddInParameter(Cmd_Comando, "@p_fecha_ff", DbType.DateTime, Me.a_dat_fecha_ff)
        m_db.AddInParameter(Cmd_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(Cmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing Then
                r_DTReader = m_db.ExecuteReader(Cmd_Comando)
            Else
                r_DTReader = m_db.ExecuteReader(Cmd_Comando, p_trn)
            End If

            ' The new key is read from the id column of the first returned row, and m_int_id is
            ' not touched. With no row the method returns "No se insertó el registro" and a_int_id
            ' keeps its previous value.
            If (r_DTReader).Read Then
                a_int_id = CType(r_DTReader("id"), Integer)

            Else
                Str_Mensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            Str_Mensaje = ex.Message
        Finally
            If Not (r_DTReader Is Nothing) Then
                If Not r_DTReader.IsClosed() Then r_DTReader.Close()
            End If
        End Try

        Return Str_Mensaje
    End Function

    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim lint_rows As Integer                               'Filas afectadas en la actualizacion 
        Dim Str_Mensaje As String = ""
        Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("act_gen_diaFestivo")
        Cmd_Comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(Cmd_Comando, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(Cmd_Comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(Cmd_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If p_trn Is Nothing Then
                lint_rows = m_db.ExecuteNonQuery(Cmd_Comando)
            Else
                lint_rows = m_db.ExecuteNonQuery(Cmd_Comando, p_trn)
            End If
        Catch ex As Exception
            Str_Mensaje = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return Str_Mensaje
    End Function
    ''' <summary>
    ''' Shared form of f_strActivar for callers that hold only string values; it creates its own
    ''' Database. p_trn must be passed, but Nothing runs the command without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim lint_rows As Integer                               'Filas afectadas en la actualizacion 
        Dim Str_Mensaje As String = ""
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("act_gen_diaFestivo")
        Cmd_Comando.CommandType = CommandType.StoredProcedure

        ' The id string is converted before the Try block, so a non-numeric value such as "abc"
        ' throws to the caller instead of coming back as a message.
        m_db.AddInParameter(Cmd_Comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" means inactive; "1", "", "false" and any other text all become
        ' True.
        m_db.AddInParameter(Cmd_Comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(Cmd_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn Is Nothing Then
                lint_rows = m_db.ExecuteNonQuery(Cmd_Comando)
            Else
                lint_rows = m_db.ExecuteNonQuery(Cmd_Comando, p_trn)
            End If
        Catch ex As Exception
            Str_Mensaje = " - f_strActivarXID : " + ex.Message
        End Try
        Return Str_Mensaje
    End Function
    ''' <summary>
    ''' Returns holiday rows as a DataTable. An empty p_str_eid selects sel_gen_diaFestivos; any
    ''' other value selects sel_gen_diaFestivos_m and passes the eid. Filter, order and field list
    ''' are each added only when non-empty, so an empty string leaves that parameter out entirely
    ''' rather than sending "". Errors are rethrown with the function name in the message.
    ''' </summary>
    Public Shared Function f_dttgen_diaFestivos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim mdst_dataset As New DataSet         'Declaracion de variables de datos
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim Cmd_Comando As DbCommand
        If p_str_eid = "" Then 'Indica que la información se requiere ya sea global o sin rastros de contexto
            Cmd_Comando = m_db.GetSqlStringCommand("sel_gen_diaFestivos")
        Else 'indica que la informacion es de carácter multiempresa
            Cmd_Comando = m_db.GetSqlStringCommand("sel_gen_diaFestivos_m")
            m_db.AddInParameter(Cmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        Cmd_Comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then m_db.AddInParameter(Cmd_Comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(Cmd_Comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(Cmd_Comando, "@p_campos", DbType.String, p_str_campos)

        Try
            mdst_dataset = m_db.ExecuteDataSet(Cmd_Comando)
            ' Only the first result table is returned. It is renamed so callers see the same table
            ' name whichever procedure ran.
            mdst_dataset.Tables(0).TableName = "gen_diaFestivo"
            Return mdst_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttgen_diaFestivos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same eid rule as f_dttgen_diaFestivos, but uses the lis_ procedures and takes no
    ''' filter, order or field parameters.
    ''' </summary>
    Public Shared Function f_dttListagen_diaFestivos(ByVal p_str_eid As String) As DataTable
        Dim mdst_dataset As New DataSet         'Declaracion de variables de datos
        Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim Cmd_Comando As DbCommand
        If p_str_eid = "" Then 'Indica que la información se requiere ya sea global o sin rastros de contexto
            Cmd_Comando = m_db.GetSqlStringCommand("lis_gen_diaFestivos")
        Else 'indica que la informacion es de carácter multiempresa
            Cmd_Comando = m_db.GetSqlStringCommand("lis_gen_diaFestivos_m")
            m_db.AddInParameter(Cmd_Comando, "@p_eid", DbType.String, p_str_eid)
        End If
        Cmd_Comando.CommandType = CommandType.StoredProcedure

        Try
            mdst_dataset = m_db.ExecuteDataSet(Cmd_Comando)
            mdst_dataset.Tables(0).TableName = "gen_diaFestivo"
            Return mdst_dataset.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListagen_diaFestivos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs reg_gen_diaFestivo_aux for the current a_int_id and rethrows any failure with the class
    ''' and method name prefixed.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim mdst_dataset As New DataSet         'Declaracion de variables de datos
        Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("reg_gen_diaFestivo_aux")
        Cmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(Cmd_Comando, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            mdst_dataset = m_db.ExecuteDataSet(Cmd_Comando)
            If mdst_dataset.Tables.Count = 1 Then
                If mdst_dataset.Tables(0).Rows.Count = 1 Then
                    'existe
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Runs ins_gen_diaFestivo_aux with the given uid, name and code, and returns the v_count value
    ''' from the first row of the last result table as a string. If that table has no rows, Rows(0)
    ''' throws and the exception message is returned instead. The caller therefore gets either the
    ''' count text or an error text in the same string.
    ''' </summary>
    Public Function f_strActualizar_gen_diaFestivo_aux(ByVal p_str_uid As String, ByVal p_str_diaFestivo As String, ByVal p_str_diaFestivo_codigo As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim mdst_dataset As New DataSet     'Declaracion de variables de datos
        Dim Str_mensaje As String = ""
        Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_diaFestivo_aux") 'Recibe el comando del SP
        Cmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(Cmd_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(Cmd_Comando, "@p_diaFestivo", DbType.String, p_str_diaFestivo)
        m_db.AddInParameter(Cmd_Comando, "@p_diaFestivo_codigo", DbType.String, p_str_diaFestivo_codigo)
        Try
            mdst_dataset = m_db.ExecuteDataSet(Cmd_Comando) 'Ejecutar el comando
            ' Tables.Count - 1 picks the last result set, so with a single result set it is
            ' Tables(0). With no tables the index is -1 and the call falls into the Catch.
            Str_mensaje = mdst_dataset.Tables(mdst_dataset.Tables.Count - 1).Rows(0).Item("v_count") 'Tablas filas conteo
            mdst_dataset.Dispose()
        Catch ex As Exception
            Str_mensaje = ex.Message
        End Try
        Return Str_mensaje
    End Function
    ''' <summary>
    ''' Runs the same procedure with the same parameters as f_strActualizar_gen_diaFestivo_aux and
    ''' returns the same kind of value.
    ''' </summary>
    Public Function f_strInsertar_gen_diaFestivo_aux(ByVal p_str_uid As String, ByVal p_str_diaFestivo As String, ByVal p_str_diaFestivo_codigo As String) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim mdst_dataset As New DataSet     'Declaracion de variables de datos
        Dim Str_mensaje As String = ""
        Dim Cmd_Comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_diaFestivo_aux") 'Recibe el comando del SP
        Cmd_Comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(Cmd_Comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(Cmd_Comando, "@p_diaFestivo", DbType.String, p_str_diaFestivo)
        m_db.AddInParameter(Cmd_Comando, "@p_diaFestivo_codigo", DbType.String, p_str_diaFestivo_codigo)
        Try
            mdst_dataset = m_db.ExecuteDataSet(Cmd_Comando) 'Ejecutar el comando
            ' As in f_strActualizar_gen_diaFestivo_aux, an empty last table or no tables at all
            ' ends in the Catch, and the exception message becomes the return value.
            Str_mensaje = mdst_dataset.Tables(mdst_dataset.Tables.Count - 1).Rows(0).Item("v_count") 'Tablas filas conteo
            mdst_dataset.Dispose()
        Catch ex As Exception
            Str_mensaje = ex.Message
        End Try
        Return Str_mensaje
    End Function

End Class
End Namespace
