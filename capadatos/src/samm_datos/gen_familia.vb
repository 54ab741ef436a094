' Loads, inserts, updates and activates a single family record through stored procedures, and
' lists family rows and the catalogs, tariffs, families and failures linked to one family. An
' instance is built either with only the modifying user's id, as a blank record to fill and pass
' to f_strInsertar, or with a row id, which reads that row at once into the paired a_ and m_
' fields. Instance methods share the m_db object and key their procedures on a_int_id, so that id
' must come from loading or from an insert before updating, activating or listing linked rows.
' f_strActualizar, f_strInsertar and the activate methods return an error message that is empty on
' success, while the read methods wrap failures in a new exception. Shared methods open their own
' Database and need no instance.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient


Namespace capadatos.samm_datos
''' <summary>
''' Data-access record for one family row. Each public a_ field has a private m_ twin that holds the
''' value last read from the database. Updates compare the two so that only edited fields are sent.
''' The m_ copies are refreshed after a successful update but not after an insert.
''' </summary>
<Serializable()>
Public Class gen_familia
    'Inicio Campos Públicos 
    Public a_int_id As Int32 = 0
    Public a_bol_active As Boolean = True
    Public a_str_familia As String = ""
    Public a_str_familia_codigo As String = ""
    Public a_int_id_familia As Integer = 0
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares from the reg_gen_familia_aux result; no insert or
    ''' update sends it.
    ''' </summary>
    Public a_str_familia_aux As String = ""
    'Fin  Campos Públicos 

    'Inicio Campos Privados 
    Private m_int_id As Int32 = 0
    ''' <summary>
    ''' Changing an m_ field by hand changes what f_strActualizar treats as edited, because it sends
    ''' only the fields whose a_ and m_ values differ.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_familia As String = ""
    Private m_str_familia_codigo As String = ""
    Private m_int_id_familia As Integer = 0
    Private m_str_familia_aux As String = ""
    'Fin Campos Privados 

    Private m_str_uid As String = ""
    ''' <summary>
    ''' uid and eid are set only from the row read by the constructor or from the arguments of
    ''' f_strInsertar, and no update sends them.
    ''' </summary>
    Private m_str_eid As String = ""

    Public Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function

    ''' <summary>
    ''' Returns the user id given to either constructor; the insert records it as both creator and
    ''' modifier, and the update and activate calls record it as modifier.
    ''' </summary>
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return Me.m_int_id_usuario_modifico
    End Function
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Field initializers do not run when the binary formatter restores a Serializable object, so
    ''' after deserialization this is Nothing; that is why several methods rebuild it before use.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

    'Constructor 
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' No database call is made here; the instance keeps its declared defaults until it is
        ' filled and inserted.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    'Constructor 
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        '**********************
        '******* Busca los datos del ID 
        '******* Pasados en el parametros 
        '**********************

        Dim l_dtr_reader As SqlClient.SqlDataReader = Nothing
        Dim l_cmd_comando As DbCommand
        ' GetSqlStringCommand only supplies the procedure name here; setting CommandType on the
        ' next line makes it run as a stored procedure.
        l_cmd_comando = m_db.GetSqlStringCommand("reg_gen_familia")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_id)
        Try
            ' Only the first row is read; if the id matches no row, no error is raised and every
            ' field keeps its default, so a_int_id stays 0.
            l_dtr_reader = m_db.ExecuteReader(l_cmd_comando)
            If l_dtr_reader.Read Then
                'Asignación de los campos 
                If l_dtr_reader("id").GetType.ToString <> "System.DBNull" Then a_int_id = l_dtr_reader("id") : m_int_id = a_int_id
                ' uid and eid go only to private fields, which are read back through f_str_getUid
                ' and f_str_getEid.
                If l_dtr_reader("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = l_dtr_reader("uid")
                If l_dtr_reader("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = l_dtr_reader("eid")
                If l_dtr_reader("active").GetType.ToString <> "System.DBNull" Then a_bol_active = l_dtr_reader("active") : m_bol_active = a_bol_active
                If l_dtr_reader("familia").GetType.ToString <> "System.DBNull" Then a_str_familia = l_dtr_reader("familia") : m_str_familia = a_str_familia
                If l_dtr_reader("familia_codigo").GetType.ToString <> "System.DBNull" Then a_str_familia_codigo = l_dtr_reader("familia_codigo") : m_str_familia_codigo = a_str_familia_codigo
                If l_dtr_reader("id_familia").GetType.ToString <> "System.DBNull" Then a_int_id_familia = l_dtr_reader("id_familia") : m_int_id_familia = a_int_id_familia
            End If
        Catch mi_excepcion As Exception
            If Not l_dtr_reader Is Nothing Then
                If Not l_dtr_reader.IsClosed Then l_dtr_reader.Close()
            End If
            ' Only the inner message is kept, prefixed with the class name, as in "gen_familia-
            ' New   : <message>"; the original exception is not attached.
            Throw New Exception(Me.GetType.Name + "- New   : " + mi_excepcion.Message)
        Finally
            ' Runs after success and after the Catch; the IsClosed check keeps a reader already
            ' closed in the Catch from being closed again.
            If Not l_dtr_reader Is Nothing Then
                If Not l_dtr_reader.IsClosed Then l_dtr_reader.Close()
            End If
        End Try
    End Sub

    '*****************************************************************************************************************
    '****************** Retorna un String con información del posible error del Update   
    '****************** Si se actualiza el registro devuelve un String Vacio "" 
    '****************** Información utilizada gen_familia
    '*****************************************************************************************************************
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim l_str_error As String, l_int_retorno As Int32
        l_str_error = ""
        ' Rebuilds the Database object when it was lost through deserialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_cmd_comando = m_db.GetSqlStringCommand("upd_gen_familia")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        ' a_int_id selects the row and is always sent; whether the data fields below are sent
        ' depends on the comparison.
        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        ' Only fields whose a_ value differs from the m_ value loaded by the constructor or sent
        ' by the last successful update are passed. Procedure parameters left out keep whatever default the procedure gives them. On
        ' an instance made with the user-only constructor, both sides start at the same defaults,
        ' so nothing but the id and user is sent.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_familia <> m_str_familia Then m_db.AddInParameter(l_cmd_comando, "@p_familia", DbType.String, a_str_familia)
        If a_str_familia_codigo <> m_str_familia_codigo Then m_db.AddInParameter(l_cmd_comando, "@p_familia_codigo", DbType.String, a_str_familia_codigo)
        If a_int_id_familia <> m_int_id_familia Then m_db.AddInParameter(l_cmd_comando, "@p_id_familia", DbType.Int32, a_int_id_familia)
        ' The user id is always sent, so an update with no changed fields still reaches the
        ' procedure.
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' Without a transaction the call runs on its own. With one, it joins the caller's
            ' transaction, which the caller must commit or roll back.
            If p_trn Is Nothing Then
                l_int_retorno = m_db.ExecuteNonQuery(l_cmd_comando)

            Else
                l_int_retorno = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
            End If
            ' The m_ copies are refreshed only after the call returns without error, so on failure
            ' the same fields still count as changed and are resent on a retry. For example, if
            ' familia changes from "A" to "B" and the update fails, a second call sends @p_familia
            ' = "B" again.
            m_bol_active = a_bol_active : m_str_familia = a_str_familia : m_str_familia_codigo = a_str_familia_codigo : m_int_id_familia = a_int_id_familia
        Catch mc_excepcion As Exception
            ' Errors are returned, not thrown; the caller checks for a non-empty string.
            l_str_error = mc_excepcion.Message
        End Try

        Return l_str_error
    End Function

    '*****************************************************************************************************************
    '****************** Retorna un String con información del posible error del Insert   
    '****************** Si se crea el registro devuelve un String Vacio "" 
    '****************** Se le debe de haber cargado los campos del registro menos el ID 
    '****************** Información utilizada gen_familia
    '*****************************************************************************************************************
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_dtr_reader As SqlClient.SqlDataReader = Nothing
        Dim l_cmd_comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_familia")

        Dim l_str_error As String = ""

        ' uid and eid are stored before the call runs, so the getters return them even if the
        ' insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(l_cmd_comando, "@p_familia", DbType.String, a_str_familia)
        m_db.AddInParameter(l_cmd_comando, "@p_familia_codigo", DbType.String, a_str_familia_codigo)
        m_db.AddInParameter(l_cmd_comando, "@p_id_familia", DbType.Int32, a_int_id_familia)

        ' The same user id is recorded as creator and as last modifier.
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)

        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try

            If p_trn Is Nothing Then
                ' ExecuteReader is used rather than ExecuteNonQuery because the procedure returns
                ' the new row's id as a result set.
                l_dtr_reader = m_db.ExecuteReader(l_cmd_comando)
            Else
                l_dtr_reader = m_db.ExecuteReader(l_cmd_comando, p_trn)
            End If
            If l_dtr_reader.Read Then
                a_int_id = l_dtr_reader("id")

            Else
                ' A missing result row is reported as an error even when no exception occurred,
                ' and a_int_id then keeps its previous value.
                l_str_error = "No se insertó el registro"
            End If
        Catch mc_excepcion As Exception
            l_str_error = mc_excepcion.Message
        Finally
            If Not l_dtr_reader Is Nothing Then
                If Not l_dtr_reader.IsClosed Then l_dtr_reader.Close()
            End If
        End Try
        Return l_str_error
    End Function

    '*****************************************************************************************************************
    '****************** Retorna un String con información del posible error del Update   
    '****************** Si se Actualiza el registro devuelve un String Vacio ""   
    '****************** Se le debe de haber cargado los campos del registro entre ellos el ID 
    '****************** Información utilizada gen_familia
    '*****************************************************************************************************************
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim l_str_error As String, l_int_retorno As Int32
        l_str_error = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_cmd_comando = m_db.GetSqlStringCommand("act_gen_familia")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn Is Nothing Then
                l_int_retorno = m_db.ExecuteNonQuery(l_cmd_comando)
            Else
                l_int_retorno = m_db.ExecuteNonQuery(l_cmd_comando, p_trn)
            End If
        Catch mi_excepcion As Exception
            ' Unlike f_strActualizar, the returned message is prefixed with the class and method
            ' name.
            l_str_error = Me.GetType.Name + " - f_strActivar : " + mi_excepcion.Message
        End Try
        Return l_str_error
    End Function

    '*****************************************************************************************************************
    '****************** Retorna un String con información del posible error del Update   
    '****************** Si se actualiza el registro devuelve un String Vacio ""  
    '****************** Se le pasa el parametro del ID 
    '****************** Información utilizada gen_familia
    '*****************************************************************************************************************
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim l_str_error As String, l_int_retorno As Int32
        l_str_error = ""
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_cmd_comando = l_db.GetSqlStringCommand("act_gen_familia")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so an id such as "abc" throws to the caller instead of being
        ' returned as text; "42" becomes 42.
        l_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive; "1", "" or "False" all send True.
        l_db.AddInParameter(l_cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            ' p_trn isn't optional here, so callers pass Nothing explicitly to run outside a
            ' transaction.
            If p_trn Is Nothing Then
                l_int_retorno = l_db.ExecuteNonQuery(l_cmd_comando)
            Else
                l_int_retorno = l_db.ExecuteNonQuery(l_cmd_comando, p_trn)
            End If

        Catch mi_excepcion As Exception
            ' Being Shared, the method has no instance type name to add, so the message starts
            ' with " - f_strActivarXID : ".
            l_str_error = " - f_strActivarXID : " + mi_excepcion.Message
        End Try
        Return l_str_error
    End Function


    Public Shared Function f_dttgen_familias(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_dst_data As New DataSet
        Dim l_cmd_comando As DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_cmd_comando = l_db.GetSqlStringCommand("sel_gen_familias")
        Else
            l_cmd_comando = l_db.GetSqlStringCommand("sel_gen_familias_m")
            l_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_campos", DbType.String, p_str_campos)
        Try
            l_dst_data = l_db.ExecuteDataSet(l_cmd_comando)
            ' The first result table is renamed gen_familia whatever the procedure called it. If
            ' no result set comes back, Tables(0) fails and the error is rethrown with the method
            ' name.
            l_dst_data.Tables(0).TableName = "gen_familia"
            Return l_dst_data.Tables(0)
        Catch mi_excepcion As Exception
            Throw New Exception("f_dttgen_familias : " + mi_excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same eid-based choice between lis_gen_familias and its _m variant, with no filter,
    ''' order or field arguments.
    ''' </summary>
    Public Shared Function f_dttListagen_familias(ByVal p_str_eid As String) As DataTable
        Dim l_dst_data As New DataSet
        Dim l_cmd_comando As DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_cmd_comando = l_db.GetSqlStringCommand("lis_gen_familias")
        Else
            l_cmd_comando = l_db.GetSqlStringCommand("lis_gen_familias_m")
            l_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        Try
            l_dst_data = l_db.ExecuteDataSet(l_cmd_comando)
            l_dst_data.Tables(0).TableName = "gen_familia"
            Return l_dst_data.Tables(0)
        Catch mi_excepcion As Exception
            Throw New Exception(" - f_dttListagen_familias : " + mi_excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills a_str_familia_aux for the row in a_int_id. The value is copied only when the result
    ''' has exactly one table with exactly one row; with zero rows or several rows the previous
    ''' value stays.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dst_data As New DataSet
        Dim l_cmd_comando As DbCommand
        l_cmd_comando = m_db.GetSqlStringCommand("reg_gen_familia_aux")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, a_int_id)
        Try
            l_dst_data = m_db.ExecuteDataSet(l_cmd_comando)
            If l_dst_data.Tables.Count = 1 AndAlso l_dst_data.Tables(0).Rows.Count = 1 Then
                a_str_familia_aux = l_dst_data.Tables(0).Rows(0).Item("familia")
            End If

        Catch mi_excepcion As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + mi_excepcion.Message)
        End Try
    End Sub

    '*****************************************************************************************************************
    '****************** Retorna un DataTable con los registros de catalogos asociados 
    '****************** a la familia  
    '****************** información utilizada gen_familia CON FK id_gen_familia
    '*****************************************************************************************************************
    Public Function f_dtt_catalogos(ByVal p_str_eid As String) As DataTable
        Dim l_dst_data As New DataSet
        Dim l_cmd_comando As DbCommand
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_cmd_comando = m_db.GetSqlStringCommand("sel_cat_catalogosXfamilia")
        Else
            l_cmd_comando = m_db.GetSqlStringCommand("sel_cat_catalogosXfamilia_m")
            m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_id_familia", DbType.Int32, Me.a_int_id)
        Try
            l_dst_data = m_db.ExecuteDataSet(l_cmd_comando)
            ' The table is named gen_familia here too, even though its rows come from the catalog
            ' procedure.
            l_dst_data.Tables(0).TableName = "gen_familia"
            Return l_dst_data.Tables(0)
        Catch mi_excepcion As Exception
            ' Errors are wrapped with the class name and the label f_dttcatalogo.
            Throw New Exception(Me.GetType.Name + " - f_dttcatalogo : " + mi_excepcion.Message)
        End Try
    End Function

    '*****************************************************************************************************************
    '****************** Retorna un DataTable con los registros de tarifas asociados 
    '****************** a la familia  
    '****************** información utilizada gen_familia CON FK id_gen_familia
    '*****************************************************************************************************************
    Public Function f_dtt_tarifas(ByVal p_str_eid As String) As DataTable
        Dim l_dst_data As New DataSet
        Dim l_cmd_comando As DbCommand
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_cmd_comando = m_db.GetSqlStringCommand("sel_cat_tarifasXfamilia")
        Else
            l_cmd_comando = m_db.GetSqlStringCommand("sel_cat_tarifasXfamilia_m")
            m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_id_familia", DbType.Int32, Me.a_int_id)
        Try
            l_dst_data = m_db.ExecuteDataSet(l_cmd_comando)
            l_dst_data.Tables(0).TableName = "gen_familia"
            Return l_dst_data.Tables(0)
        Catch mi_excepcion As Exception
            Throw New Exception(Me.GetType.Name + " - f_dtttarifa : " + mi_excepcion.Message)
        End Try
    End Function

    '*****************************************************************************************************************
    '****************** Retorna un DataTable con los registros de familias asociados 
    '****************** a la familia  
    '****************** información utilizada gen_familia CON FK id_gen_familia
    '*****************************************************************************************************************
    Public Function f_dtt_familias(ByVal p_str_eid As String) As DataTable
        Dim l_dst_data As New DataSet
        Dim l_cmd_comando As DbCommand
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_cmd_comando = m_db.GetSqlStringCommand("sel_gen_familiasXfamilia")
        Else
            l_cmd_comando = m_db.GetSqlStringCommand("sel_gen_familiasXfamilia_m")
            m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_id_familia", DbType.Int32, Me.a_int_id)

        Try
            l_dst_data = m_db.ExecuteDataSet(l_cmd_comando)
            l_dst_data.Tables(0).TableName = "gen_familia"
            Return l_dst_data.Tables(0)
        Catch mi_excepcion As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttfamilia : " + mi_excepcion.Message)
        End Try
    End Function
    '*****************************************************************************************************************
    '****************** Retorna un DataTable con los registros de fallas asociados 
    '****************** a la familia  
    '****************** información utilizada gen_familia CON FK id_gen_familia
    '*****************************************************************************************************************
    Public Function f_dtt_familia_fallas(ByVal p_str_eid As String) As DataTable
        Dim l_dst_data As New DataSet
        Dim l_cmd_comando As DbCommand
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_cmd_comando = m_db.GetSqlStringCommand("sel_equ_familia_fallasXfamilia")
        Else
            l_cmd_comando = m_db.GetSqlStringCommand("sel_equ_familia_fallasXfamilia_m")
            m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_id_familia", DbType.Int32, Me.a_int_id)

        Try
            l_dst_data = m_db.ExecuteDataSet(l_cmd_comando)
            l_dst_data.Tables(0).TableName = "gen_familia"
            Return l_dst_data.Tables(0)
        Catch mi_excepcion As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttfamilia_falla : " + mi_excepcion.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs ins_gen_familia_aux with the given uid, family text and code, and returns the v_count
    ''' column of the first row of the last result table as text, so a count of 1 returns "1". On an
    ''' exception the message is returned instead, so callers must tell a count from an error by its
    ''' content rather than by an empty string.
    ''' </summary>
    Public Function f_strActualizar_gen_familia_aux(ByVal p_str_uid As String, ByVal p_str_familia As String, ByVal p_str_familia_codigo As String) As String
        Dim l_dst_data As New DataSet
        Dim l_str_error As String = ""

        Dim l_cmd_comando = m_db.GetSqlStringCommand("ins_gen_familia_aux")
        l_cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd_comando, "@p_familia", DbType.String, p_str_familia)
        m_db.AddInParameter(l_cmd_comando, "@p_familia_codigo", DbType.String, p_str_familia_codigo)

        Try
            l_dst_data = m_db.ExecuteDataSet(l_cmd_comando)

            ' Taking the last table means earlier result sets from the procedure are skipped. If
            ' that table has no rows, Rows(0) throws and that message becomes the return value.
            l_str_error = l_dst_data.Tables(l_dst_data.Tables.Count - 1).Rows(0)("v_count")
            l_dst_data.Dispose()

        Catch mc_excepcion As Exception
            l_str_error = mc_excepcion.Message
        End Try
        Return l_str_error
    End Function

    '*****************************************************************************************************************
    '****************** Retorna un String con información del posible error del Insert   
    '****************** Información utilizada gen_familia
    '*****************************************************************************************************************
    Public Function f_strInsertar_gen_familia_aux(ByVal p_str_uid As String, ByVal p_str_familia As String, ByVal p_str_familia_codigo As String) As String
        Dim l_dst_data As New DataSet
        Dim l_str_error As String = ""

        Dim l_cmd_comando = m_db.GetSqlStringCommand("ins_gen_familia_aux")
        l_cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd_comando, "@p_familia", DbType.String, p_str_familia)
        m_db.AddInParameter(l_cmd_comando, "@p_familia_codigo", DbType.String, p_str_familia_codigo)

        Try
            l_dst_data = m_db.ExecuteDataSet(l_cmd_comando)

            ' v_count is converted to String implicitly; a DBNull value there would throw, and
            ' that message would be returned.
            l_str_error = l_dst_data.Tables(l_dst_data.Tables.Count - 1).Rows(0)("v_count")
            l_dst_data.Dispose()

        Catch mc_excepcion As Exception
            l_str_error = mc_excepcion.Message
        End Try

        Return l_str_error
    End Function

End Class
End Namespace
