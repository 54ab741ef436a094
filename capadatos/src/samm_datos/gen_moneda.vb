' Reads and writes currency records through stored procedures, using an Enterprise Library
' Database that the conexion class builds from its connection string. Callers edit the public a_
' fields. The private m_ fields keep what the loading constructor read, so f_strActualizar sends
' only the columns that changed. A record is loaded with the id constructor, or built with the
' one-argument constructor and then saved with f_strInsertar, which stores the new id for later
' update and activate calls. The update, insert and activate methods return an empty string on
' success and the exception message on failure, while the loading and listing methods throw
' wrapped exceptions.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Namespace capadatos.samm_datos
''' <summary>
''' Serializable so an instance can be stored or passed by value; the Database handle is excluded
''' from serialization.
''' </summary>
<Serializable()> Public Class gen_moneda

    ''' <summary>
    ''' Caller-editable current values. Insert sends them, and update compares them with the
    ''' matching m_ fields. a_int_id identifies the row for update, activate, auxiliary and document
    ''' calls.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_moneda As String = ""
    Public a_str_moneda_codigo As String = ""
    Public a_str_abreviatura As String = ""
    Public a_dbl_cambio As Double = 0

    '=================================================
    'Variables Privadas
    '=================================================

    Private m_int_id As Integer = 0
    ''' <summary>
    ''' Snapshot of the loaded row. Only the id constructor sets these fields, so on an instance
    ''' from the one-argument constructor they keep their defaults, and update sends a field only
    ''' when it differs from that default. They are not refreshed after an update, so a second
    ''' f_strActualizar call sends the same changed columns again.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_moneda As String = ""
    Private m_str_moneda_codigo As String = ""
    Private m_str_abreviatura As String = ""
    Private m_dbl_cambio As Double = 0
    ''' <summary>
    ''' Set from the loaded row or by f_strInsertar, and exposed only through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' The user id given to either constructor. It is sent as the modifier on update and activate,
    ''' and as both creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0


    ''' <summary>
    ''' Created in both constructors.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
    '=================================================
    'Constructor
    '=================================================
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
    ''' Builds an empty record with default field values and no database read; use it before
    ''' f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico


    End Sub

    ''' <summary>
    ''' Loads a record by running reg_gen_moneda with p_id and reading only the first returned row.
    ''' Each non-null column is copied into both its a_ and m_ field, so update starts with no
    ''' differences.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim drd_registro As SqlClient.SqlDataReader = Nothing
        Dim dbc_comando As DbCommand

        dbc_comando = m_db.GetSqlStringCommand("reg_gen_moneda")
        dbc_comando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, p_id)
        Try
            drd_registro = m_db.ExecuteReader(dbc_comando)
            ' When no row comes back, no error is raised: all fields keep their defaults and
            ' a_int_id stays 0.
            If drd_registro.Read Then

                ' A null column is detected by its runtime type name and skipped. Both fields then
                ' keep the same default, so update will not send that column unless the caller
                ' changes it.
                If drd_registro.Item("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = drd_registro.Item("id")
                    m_int_id = a_int_id
                End If
                If drd_registro.Item("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = drd_registro.Item("uid")
                End If
                If drd_registro.Item("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = drd_registro.Item("eid")
                End If
                If drd_registro.Item("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = drd_registro.Item("active")
                    m_bol_active = a_bol_active
                End If
                If drd_registro.Item("moneda").GetType().ToString <> "System.DBNull" Then
                    a_str_moneda = drd_registro.Item("moneda")
                    m_str_moneda = a_str_moneda
                End If
                If drd_registro.Item("moneda_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_moneda_codigo = drd_registro.Item("moneda_codigo")
                    m_str_moneda_codigo = a_str_moneda_codigo
                End If
                If drd_registro.Item("abreviatura").GetType().ToString <> "System.DBNull" Then
                    a_str_abreviatura = drd_registro.Item("abreviatura")
                    m_str_abreviatura = a_str_abreviatura
                End If
                If drd_registro.Item("cambio").GetType().ToString <> "System.DBNull" Then
                    a_dbl_cambio = drd_registro.Item("cambio")
                    m_dbl_cambio = a_dbl_cambio
                End If

            End If
        Catch ex As Exception
            ' The reader is closed here, before the rethrow, and again in Finally; the IsClosed
            ' check keeps the second close from running on an already closed reader. The rethrown
            ' message is prefixed with the class name.
            If Not drd_registro Is Nothing Then
                If Not drd_registro.IsClosed Then
                    drd_registro.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not drd_registro Is Nothing Then
                If Not drd_registro.IsClosed Then
                    drd_registro.Close()
                End If
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim dbc_comando As DbCommand
        Dim int_filasAfectadas As Integer
        Dim str_error As String = ""

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        dbc_comando = m_db.GetSqlStringCommand("upd_gen_moneda")
        dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_moneda <> m_str_moneda Then
            m_db.AddInParameter(dbc_comando, "@p_moneda", DbType.String, a_str_moneda)
        End If
        If a_str_moneda_codigo <> m_str_moneda_codigo Then
            m_db.AddInParameter(dbc_comando, "@p_moneda_codigo", DbType.String, a_str_moneda_codigo)
        End If
        If a_str_abreviatura <> m_str_abreviatura Then
            m_db.AddInParameter(dbc_comando, "@p_abreviatura", DbType.String, a_str_abreviatura)
        End If
        If a_dbl_cambio <> m_dbl_cambio Then
            m_db.AddInParameter(dbc_comando, "@p_cambio", DbType.Double, a_dbl_cambio)
        End If
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        ' With no transaction the command runs on its own connection; otherwise it runs inside the
        ' caller's transaction. The affected-row count is not checked, so zero rows updated still
        ' returns an empty string.
        Try
            If p_trn Is Nothing Then
                int_filasAfectadas = m_db.ExecuteNonQuery(dbc_comando)
            Else
                int_filasAfectadas = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            End If
        Catch ex As Exception
            str_error = ex.Message
        End Try
        Return str_error
    End Function

    ''' <summary>
    ''' Stores uid and eid on the instance, then runs ins_gen_moneda with every a_ value except id
    ''' and active. The new id is read from the first returned row into a_int_id. The m_ snapshot is
    ''' left unchanged.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' m_db is NonSerialized, so it is Nothing after deserialization. Only this method and
        ' f_strActualizar recreate it. The other instance methods need an object that still has its
        ' handle from a constructor.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim drd_regitro As SqlClient.SqlDataReader = Nothing
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_moneda")

        Dim str_error As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        dbc_comando.CommandType = CommandType.StoredProcedure


        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(dbc_comando, "@p_moneda", DbType.String, a_str_moneda)
        m_db.AddInParameter(dbc_comando, "@p_moneda_codigo", DbType.String, a_str_moneda_codigo)
        m_db.AddInParameter(dbc_comando, "@p_abreviatura", DbType.String, a_str_abreviatura)
        m_db.AddInParameter(dbc_comando, "@p_cambio", DbType.Double, a_dbl_cambio)

        ' The same user id fills both the creator and the modifier parameters.
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing Then
                drd_regitro = m_db.ExecuteReader(dbc_comando)
            Else
                drd_regitro = m_db.ExecuteReader(dbc_comando, p_trn)
            End If
            ' The procedure must return a row with an id column; an empty result is reported with
            ' a fixed Spanish message instead of an exception.
            If drd_regitro.Read Then
                a_int_id = drd_regitro.Item("id")
            Else
                str_error = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_error = ex.Message
        Finally
            If Not drd_regitro Is Nothing Then
                If Not drd_regitro.IsClosed Then
                    drd_regitro.Close()
                End If
            End If
        End Try
        Return str_error
    End Function

    ''' <summary>
    ''' Runs act_gen_moneda to set the active flag of a_int_id to a_bol_active. Unlike insert and
    ''' update it does not recreate m_db. Its error text is prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim dbc_comando As DbCommand
        Dim int_filasAfectadas As Integer
        Dim str_error As String = ""

        dbc_comando = m_db.GetSqlStringCommand("act_gen_moneda")
        dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing Then
                int_filasAfectadas = m_db.ExecuteNonQuery(dbc_comando)
            Else
                int_filasAfectadas = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            End If
        Catch ex As Exception
            str_error = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return str_error
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar for callers that hold only string values. p_trn is required but
    ''' may be Nothing, in which case the command runs on its own connection.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim dbc_comando As DbCommand
        Dim int_filasAfectadas As Integer
        Dim str_error As String = ""

        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        dbc_comando = db.GetSqlStringCommand("act_gen_moneda")
        dbc_comando.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try, so a non-numeric id throws to the caller instead of being
        ' returned as a message.
        db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive; any other value, including "" or "false",
        ' sends True.
        db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn Is Nothing Then
                int_filasAfectadas = db.ExecuteNonQuery(dbc_comando)
            Else
                int_filasAfectadas = db.ExecuteNonQuery(dbc_comando, p_trn)
            End If
        Catch ex As Exception
            str_error = " - f_strActivarXID : " + ex.Message
        End Try
        Return str_error
    End Function
    '=================================================
    'f_dttgen_monedas
    '-------------------------------------------------
    'Devuelve DataTable
    '=================================================

    Public Shared Function f_dttgen_monedas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        ' Returns all matching currencies. A non-empty eid switches to the _m procedure and passes
        ' it along.
        Dim dts_dataSet As New DataSet
        Dim dbc_comando As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            dbc_comando = db.GetSqlStringCommand("sel_gen_monedas")
        Else
            dbc_comando = db.GetSqlStringCommand("sel_gen_monedas_m")
            db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure

        ' Empty filter, order or field-list strings are left out as parameters rather than sent as
        ' empty values.
        If p_str_filtro <> "" Then db.AddInParameter(dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbc_comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbc_comando, "@p_campos", DbType.String, p_str_campos)

        Try
            dts_dataSet = db.ExecuteDataSet(dbc_comando)
            ' Only the first result table is returned, and it is renamed gen_moneda so callers can
            ' refer to it by that name.
            dts_dataSet.Tables(0).TableName = "gen_moneda"
            Return dts_dataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttgen_monedas : " + ex.Message)
        End Try
    End Function

    '=================================================
    'f_dttListagen_monedas
    '-------------------------------------------------
    'Devuelve DataTable
    '=================================================

    Public Shared Function f_dttListagen_monedas(ByVal p_str_eid As String) As DataTable
        ' Same choice between the plain and _m procedures as f_dttgen_monedas, but with no filter,
        ' order or field parameters.
        Dim dts_dataSet As New DataSet
        Dim dbc_comando As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            dbc_comando = db.GetSqlStringCommand("lis_gen_monedas")
        Else
            dbc_comando = db.GetSqlStringCommand("lis_gen_monedas_m")
            db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure

        Try
            dts_dataSet = db.ExecuteDataSet(dbc_comando)
            dts_dataSet.Tables(0).TableName = "gen_moneda"
            Return dts_dataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListagen_monedas : " + ex.Message)
        End Try
    End Function

    '=================================================
    'enlazarAuxiliares
    '-------------------------------------------------
    'Devuelve listado de Auxiliares
    '=================================================
    Public Sub f_str_enlazarAuxiliares()
        Dim dts_dataSet As New DataSet
        ' Runs reg_gen_moneda_aux for the current a_int_id using the constructor-created m_db. A
        ' failure is rethrown with the class and method name.
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_gen_moneda_aux")

        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)

        Try
            dts_dataSet = m_db.ExecuteDataSet(dbc_comando)

            If dts_dataSet.Tables.Count = 1 AndAlso dts_dataSet.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    '=================================================
    'f_dttDocumento
    '-------------------------------------------------
    'Devuelve listado de Documentos
    '=================================================
    Public Function f_dtt_documentos(ByVal p_str_eid As String) As DataTable
        ' Returns the documents whose currency is this instance's a_int_id, using the _m procedure
        ' when an eid is given. The returned table is named gen_moneda even though its rows come
        ' from the document procedure.
        Dim dts_dataSet As New DataSet
        Dim dbc_comando As DbCommand

        If p_str_eid = "" Then
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_documentosXmoneda")
        Else
            dbc_comando = m_db.GetSqlStringCommand("sel_doc_documentosXmoneda_m")
            m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc_comando, "@p_id_moneda", DbType.Int32, Me.a_int_id)

        Try
            dts_dataSet = m_db.ExecuteDataSet(dbc_comando)
            dts_dataSet.Tables(0).TableName = "gen_moneda"
            Return dts_dataSet.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttdocumento : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs ins_gen_moneda_aux with the given arguments instead of the instance fields and returns
    ''' the v_count value it reports. A failure returns the exception message instead, so an empty
    ''' string is not a success signal here.
    ''' </summary>
    Public Function f_strActualizar_gen_moneda_aux(ByVal p_str_uid As String, ByVal p_str_moneda As String, ByVal p_str_moneda_codigo As String) As String
        Dim dts_DataSet As New DataSet
        Dim str_Count As String = ""
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_moneda_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_moneda", DbType.String, p_str_moneda)
        m_db.AddInParameter(dbc_comando, "@p_moneda_codigo", DbType.String, p_str_moneda_codigo)
        Try
            dts_DataSet = m_db.ExecuteDataSet(dbc_comando)
            ' v_count is read from the first row of the last result table. Example: with two
            ' result tables it reads Tables(1).Rows(0). If that table has no rows the lookup
            ' throws, and the exception message is returned.
            str_Count = dts_DataSet.Tables(dts_DataSet.Tables.Count - 1).Rows(0).Item("v_count")
            dts_DataSet.Dispose()
        Catch ex As Exception
            str_Count = ex.Message
        End Try
        Return str_Count
    End Function
    ''' <summary>
    ''' Same body as f_strActualizar_gen_moneda_aux: it runs the same procedure with the same three
    ''' parameters and returns v_count or the exception message.
    ''' </summary>
    Public Function f_strInsertar_gen_moneda_aux(ByVal p_str_uid As String, ByVal p_str_moneda As String, ByVal p_str_moneda_codigo As String) As String
        Dim dts_DataSet As New DataSet
        Dim str_Count As String = ""
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_gen_moneda_aux")
        dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_moneda", DbType.String, p_str_moneda)
        m_db.AddInParameter(dbc_comando, "@p_moneda_codigo", DbType.String, p_str_moneda_codigo)
        Try
            dts_DataSet = m_db.ExecuteDataSet(dbc_comando)
            str_Count = dts_DataSet.Tables(dts_DataSet.Tables.Count - 1).Rows(0).Item("v_count")
            dts_DataSet.Dispose()
        Catch ex As Exception
            str_Count = ex.Message
        End Try
        Return str_Count
    End Function

End Class
End Namespace
