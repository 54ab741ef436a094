' Reads and writes one service-configuration record through stored procedures, using an Enterprise
' Library Database built from conexion. One constructor only records the acting user, for a new
' record. The other loads a row by id into the public a_ fields and a private snapshot. The caller
' then edits the a_ fields and calls f_strInsertar, f_strActualizar or f_strActivar. Update
' compares the two sets so that it sends only the changed columns. The transactional methods
' return an empty string on success or an error message, while the loading constructor, the
' selects and f_str_enlazarAuxiliares throw a new Exception whose message carries a prefix.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports System.Web.Security

Namespace capadatos.samm_datos
''' <summary>
''' Callers read and edit the public a_ fields; the private m_ fields hold the loaded values that
''' f_strActualizar compares against. Marked Serializable so an instance can be stored and restored
''' between requests.
''' </summary>
<Serializable()> _
Public Class gen_configuracionServicio
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_configuracionServicio As String = ""
    Public a_str_configuracionServicio_codigo As String = ""
    Public a_int_id_tercero As Integer = 0
    ''' <summary>
    ''' The three _aux strings are filled only by f_str_enlazarAuxiliares and are never sent to any
    ''' procedure.
    ''' </summary>
    Public a_str_tercero_aux As String = ""
    Public a_int_id_tipoServicio As Integer = 0
    Public a_str_tipoServicio_aux As String = ""
    Public a_int_id_catalogo As Integer = 0
    Public a_str_catalogo_aux As String = ""

    ''' <summary>
    ''' Snapshot of the values as loaded. The loading constructor sets these, and a successful
    ''' f_strActualizar copies the sent values into them. After f_strInsertar they keep their
    ''' earlier values.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_configuracionServicio As String = ""
    Private m_str_configuracionServicio_codigo As String = ""
    Private m_int_id_tercero As Integer = 0
    Private m_str_tercero_aux As String = ""
    Private m_int_id_tipoServicio As Integer = 0
    Private m_str_tipoServicio_aux As String = ""
    Private m_int_id_catalogo As Integer = 0
    Private m_str_catalogo_aux As String = ""

    ''' <summary>
    ''' uid and eid come from the loaded row or from f_strInsertar's arguments. No procedure call
    ''' other than the insert sends them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set by both constructors. Sent as the modifying user by update and activate, and as both
    ''' creator and modifier by insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not carried through serialization, so after deserialization this is Nothing. The
    ''' instance methods recreate it when it is Nothing.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

    Function f_str_getUid() As String
        Return Me.m_str_uid
    End Function

    Function f_str_getEid() As String
        Return Me.m_str_eid
    End Function

    Function f_int_getIdUsuarioModifico() As Integer
        Return Me.m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' For a new record: every field keeps its default, so the snapshot equals the defaults. A
    ''' later f_strActualizar would then send only the fields changed from those defaults.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row by id. If the procedure returns no row, nothing fails: every field keeps its
    ''' default and a_int_id stays 0, so callers cannot tell a missing record from an empty one
    ''' except by that id.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_drd_dataReader As SqlDataReader = Nothing
        ' The command is created from the procedure name and then marked StoredProcedure, so the
        ' added parameters bind as procedure arguments.
        Dim l_dbc_dbCommand As Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("reg_gen_configuracionServicio")


        l_dbc_dbCommand.CommandType = CommandType.StoredProcedure

        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        Me.m_db.AddInParameter(l_dbc_dbCommand, "@p_id", DbType.Int32, p_id)

        Try
            l_drd_dataReader = m_db.ExecuteReader(l_dbc_dbCommand)
            If l_drd_dataReader.Read() Then
                ' Each column is tested by comparing its runtime type name with "System.DBNull". A
                ' null column leaves both the a_ field and its m_ copy at the default, so the two
                ' stay equal and update will not resend it.
                If l_drd_dataReader("id").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id = CType(l_drd_dataReader("id"), Integer)
                    Me.m_int_id = Me.a_int_id
                End If
                ' uid and eid have no public counterpart; they are exposed only through
                ' f_str_getUid and f_str_getEid.
                If l_drd_dataReader("uid").GetType().ToString() <> "System.DBNull" Then
                    Me.m_str_uid = CType(l_drd_dataReader("uid"), String)
                End If
                If l_drd_dataReader("eid").GetType().ToString() <> "System.DBNull" Then
                    Me.m_str_eid = CType(l_drd_dataReader("eid"), String)
                End If
                If l_drd_dataReader("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = CType(l_drd_dataReader("active"), Boolean)
                    Me.m_bol_active = Me.a_bol_active
                End If
                If l_drd_dataReader("configuracionServicio").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_configuracionServicio = CType(l_drd_dataReader("configuracionServicio"), String)
                    Me.m_str_configuracionServicio = Me.a_str_configuracionServicio
                End If
                If l_drd_dataReader("configuracionServicio_codigo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_configuracionServicio_codigo = CType(l_drd_dataReader("configuracionServicio_codigo"), String)
                    Me.m_str_configuracionServicio_codigo = Me.a_str_configuracionServicio_codigo
                End If
                If l_drd_dataReader("id_tercero").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_tercero = CType(l_drd_dataReader("id_tercero"), Integer)
                    Me.m_int_id_tercero = Me.a_int_id_tercero
                End If
                If l_drd_dataReader("id_tipoServicio").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_tipoServicio = CType(l_drd_dataReader("id_tipoServicio"), Integer)
                    Me.m_int_id_tipoServicio = Me.a_int_id_tipoServicio
                End If
                If l_drd_dataReader("id_catalogo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_catalogo = CType(l_drd_dataReader("id_catalogo"), Integer)
                    Me.m_int_id_catalogo = Me.a_int_id_catalogo
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here before the rethrow, and again in Finally. The IsClosed
            ' checks keep the second close from running on an already closed reader.
            If l_drd_dataReader IsNot Nothing Then
                If Not l_drd_dataReader.IsClosed Then
                    l_drd_dataReader.Close()
                End If
            End If
            ' The original exception's type is lost and only its message survives. For example, a
            ' failure yields "gen_configuracionServicio- New   : " followed by that message.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If l_drd_dataReader IsNot Nothing Then
                If Not l_drd_dataReader.IsClosed Then
                    l_drd_dataReader.Close()
                End If
            End If
        End Try

    End Sub

#Region "Transaccionales (Update - Delete - Insert )"
    Public Function f_strActualizar(Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String

        Dim l_str_Msg As String = ""

        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim l_dbc_dbCommand As Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_gen_configuracionServicio")
        l_dbc_dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_dbCommand, "@p_id", DbType.Int32, Me.a_int_id)

        ' In Visual Basic a Nothing string compares equal to "", so clearing a string field to
        ' Nothing when it was loaded as "" is not treated as a change.
        If (Not (Me.a_bol_active = Me.m_bol_active)) Then
            m_db.AddInParameter(l_dbc_dbCommand, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        If (Not (Me.a_str_configuracionServicio = Me.m_str_configuracionServicio)) Then
            m_db.AddInParameter(l_dbc_dbCommand, "@p_configuracionServicio", DbType.String, Me.a_str_configuracionServicio)
        End If
        If (Not (Me.a_str_configuracionServicio_codigo = Me.m_str_configuracionServicio_codigo)) Then
            m_db.AddInParameter(l_dbc_dbCommand, "@p_configuracionServicio_codigo", DbType.String, Me.a_str_configuracionServicio_codigo)
        End If
        If (Not (Me.a_int_id_tercero = Me.m_int_id_tercero)) Then
            m_db.AddInParameter(l_dbc_dbCommand, "@p_id_tercero", DbType.Int32, Me.a_int_id_tercero)
        End If
            If (Not (Me.a_int_id_tipoServicio = Me.m_int_id_tipoServicio)) Then
                m_db.AddInParameter(l_dbc_dbCommand, "@p_id_tipoServicio", DbType.Int32, Me.a_int_id_tipoServicio)
            End If
            If (Not (Me.a_int_id_catalogo = Me.m_int_id_catalogo)) Then
                m_db.AddInParameter(l_dbc_dbCommand, "@p_id_catalogo", DbType.Int32, Me.a_int_id_catalogo)
            End If
        m_db.AddInParameter(l_dbc_dbCommand, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Dim l_intResultado As Integer
        Try
            ' With a transaction the command runs inside it, so a later rollback also undoes it.
            ' Without one it runs on its own.
            If p_trn IsNot Nothing Then
                l_intResultado = m_db.ExecuteNonQuery(l_dbc_dbCommand, p_trn)
            Else
                l_intResultado = m_db.ExecuteNonQuery(l_dbc_dbCommand)
            End If
            ' The snapshot is refreshed only when ExecuteNonQuery returns without throwing. After
            ' a failure the differences remain, and the next call sends them again.
            Me.m_bol_active = Me.a_bol_active
            Me.m_str_configuracionServicio = Me.a_str_configuracionServicio
            Me.m_str_configuracionServicio_codigo = Me.a_str_configuracionServicio_codigo
            Me.m_int_id_tercero = Me.a_int_id_tercero
            Me.m_int_id_tipoServicio = Me.a_int_id_tipoServicio
            Me.m_int_id_catalogo = Me.a_int_id_catalogo
        Catch ex As Exception
            l_str_Msg = ex.Message
        End Try
        Return l_str_Msg

    End Function

    ''' <summary>
    ''' Creates the record from the current a_ fields and returns "" on success or a message.
    ''' a_bol_active is not sent. The constructor's user is passed as both creator and modifier.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim l_drd_dataReader As SqlDataReader = Nothing
        Dim l_dbc_dbCommand As Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_gen_configuracionServicio")
        Dim l_str_Msg As String = ""

        ' uid and eid are stored on the object before the call runs, so they remain set even if
        ' the insert fails.
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid

        l_dbc_dbCommand.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_dbCommand, "@p_uid", DbType.String, Me.m_str_uid)
        m_db.AddInParameter(l_dbc_dbCommand, "@p_eid", DbType.String, Me.m_str_eid)
        m_db.AddInParameter(l_dbc_dbCommand, "@p_configuracionServicio", DbType.String, Me.a_str_configuracionServicio)
        m_db.AddInParameter(l_dbc_dbCommand, "@p_configuracionServicio_codigo", DbType.String, Me.a_str_configuracionServicio_codigo)
        m_db.AddInParameter(l_dbc_dbCommand, "@p_id_tercero", DbType.Int32, Me.a_int_id_tercero)
            m_db.AddInParameter(l_dbc_dbCommand, "@p_id_tipoServicio", DbType.Int32, Me.a_int_id_tipoServicio)
            m_db.AddInParameter(l_dbc_dbCommand, "@p_id_catalogo", DbType.Int32, Me.a_int_id_catalogo)
            m_db.AddInParameter(l_dbc_dbCommand, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbc_dbCommand, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

            Try
            If p_trn IsNot Nothing Then
                l_drd_dataReader = m_db.ExecuteReader(l_dbc_dbCommand, p_trn)
            Else
                l_drd_dataReader = m_db.ExecuteReader(l_dbc_dbCommand)
            End If
            ' The procedure is expected to return a row with an "id" column, which becomes
            ' a_int_id. With no row, the Spanish message "No se insertó el registro" is returned
            ' and a_int_id keeps its previous value.
            If l_drd_dataReader.Read Then
                ' The Object from the reader is converted to Integer implicitly. A DBNull id
                ' throws here and comes back as the returned message.
                Me.a_int_id = l_drd_dataReader("id")
            Else
                l_str_Msg = "No se insertó el registro"
            End If
        Catch ex As Exception
            l_str_Msg = ex.Message
        Finally
            If l_drd_dataReader IsNot Nothing Then
                If Not l_drd_dataReader.IsClosed Then
                    l_drd_dataReader.Close()
                End If
            End If
        End Try
        Return l_str_Msg

    End Function

    Public Function f_strActivar(Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
        Dim l_str_Msg As String = ""
        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim l_dbc_dbCommand As Data.Common.DbCommand = m_db.GetSqlStringCommand("act_gen_configuracionServicio")

        l_dbc_dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_dbCommand, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(l_dbc_dbCommand, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(l_dbc_dbCommand, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Dim l_intResultado As Integer

        Try
            If p_trn IsNot Nothing Then
                l_intResultado = m_db.ExecuteNonQuery(l_dbc_dbCommand, p_trn)
            Else
                l_intResultado = m_db.ExecuteNonQuery(l_dbc_dbCommand)
            End If
        Catch ex As Exception
            l_str_Msg = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return l_str_Msg


    End Function

    ''' <summary>
    ''' A shared variant that needs no loaded instance and takes the id and flag as strings. The id
    ''' is converted with CType before the Try, so a non-numeric id throws to the caller instead of
    ''' returning a message. A Nothing transaction runs the command on its own.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Data.Common.DbTransaction) As String
        Dim l_str_Msg As String = ""
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_dbc_dbCommand As Data.Common.DbCommand = m_db.GetSqlStringCommand("act_gen_configuracionServicio")

        l_dbc_dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc_dbCommand, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" gives False. Any other value, such as "1", "false" or "",
        ' gives True.
        m_db.AddInParameter(l_dbc_dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(l_dbc_dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Dim l_intResultado As Integer

        Try
            If p_trn IsNot Nothing Then
                l_intResultado = m_db.ExecuteNonQuery(l_dbc_dbCommand, p_trn)
            Else
                l_intResultado = m_db.ExecuteNonQuery(l_dbc_dbCommand)
            End If
        Catch ex As Exception
            l_str_Msg = " - f_strActivarXID : " + ex.Message
        End Try
        Return l_str_Msg


    End Function

#End Region

#Region "Selects"

    Public Shared Function f_dttgen_configuracionServicios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_dts_DataSet As New DataSet
        Dim l_dbc_Command As System.Data.Common.DbCommand
        Dim l_db_Database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc_Command = l_db_Database.GetSqlStringCommand("sel_gen_configuracionServicios")
        Else
            l_dbc_Command = l_db_Database.GetSqlStringCommand("sel_gen_configuracionServicios_m")
            l_db_Database.AddInParameter(l_dbc_Command, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_Command.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            l_db_Database.AddInParameter(l_dbc_Command, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            l_db_Database.AddInParameter(l_dbc_Command, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            l_db_Database.AddInParameter(l_dbc_Command, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            l_dts_DataSet = l_db_Database.ExecuteDataSet(l_dbc_Command)
            l_dts_DataSet.Tables(0).TableName = "gen_configuracionServicio"
            Return l_dts_DataSet.Tables(0)

        Catch ex As Exception
            Throw New Exception("f_dttgen_configuracionServicios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid switch as f_dttgen_configuracionServicios, but with no filter, order or field
    ''' parameters. The first table is renamed the same way.
    ''' </summary>
    Public Shared Function f_dttListagen_configuracionServicios(ByVal p_str_eid As String) As DataTable
        Dim l_dts_DataSet As New DataSet
        Dim l_dbc_Command As System.Data.Common.DbCommand
        Dim l_db_Database As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc_Command = l_db_Database.GetSqlStringCommand("lis_gen_configuracionServicios")
        Else
            l_dbc_Command = l_db_Database.GetSqlStringCommand("lis_gen_configuracionServicios_m")
            l_db_Database.AddInParameter(l_dbc_Command, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_Command.CommandType = CommandType.StoredProcedure
        Try
            l_dts_DataSet = l_db_Database.ExecuteDataSet(l_dbc_Command)
            l_dts_DataSet.Tables(0).TableName = "gen_configuracionServicio"
            Return l_dts_DataSet.Tables(0)

        Catch ex As Exception
            Throw New Exception(" - f_dttListagen_configuracionServicios : " & ex.Message)
        End Try
    End Function




#End Region

#Region "Enlazar Auxiliares"

    ''' <summary>
    ''' Looks up the display names for a_int_id, so call it after loading or inserting. The fields
    ''' are set only when exactly one table with exactly one row comes back; otherwise they stay
    ''' unchanged without error. A DBNull in any of the three columns makes the String conversion
    ''' throw after the earlier columns have already been assigned.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dts_tablasAuxiliares As New DataSet
        If Me.m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim l_dbc_dbCommand As Data.Common.DbCommand = Me.m_db.GetSqlStringCommand("reg_gen_configuracionServicio_aux")

        l_dbc_dbCommand.CommandType = CommandType.StoredProcedure
        Me.m_db.AddInParameter(l_dbc_dbCommand, "@p_id", DbType.Int32, Me.a_int_id)
        Try
            l_dts_tablasAuxiliares = Me.m_db.ExecuteDataSet(l_dbc_dbCommand)
            If l_dts_tablasAuxiliares.Tables.Count = 1 AndAlso l_dts_tablasAuxiliares.Tables(0).Rows.Count = 1 Then
                Me.a_str_tercero_aux = CType(l_dts_tablasAuxiliares.Tables(0).Rows(0)("tercero"), String)
                Me.a_str_tipoServicio_aux = CType(l_dts_tablasAuxiliares.Tables(0).Rows(0)("tipoServicio"), String)
                Me.a_str_catalogo_aux = CType(l_dts_tablasAuxiliares.Tables(0).Rows(0)("catalogo"), String)
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

#End Region

#Region "Funciones Complementarias"

#End Region


End Class
End Namespace
