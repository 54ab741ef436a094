' Loads, inserts, updates, activates and lists rows of a brand catalog through stored procedures.
' Callers edit the public a_ fields; the private m_ fields keep the values as last read or saved,
' and f_strActualizar compares the two sets. Records are loaded with the id constructor or created
' with f_strInsertar, which fills a_int_id. Only after that should f_strActualizar, f_strActivar
' or the f_dtt_ methods run, because they all use a_int_id as the key. Write methods catch
' database errors and return the message, or "" on success, while the load constructor and the
' list methods throw a new Exception with a prefixed message.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
<System.Serializable()> Public Class cat_marca

    ''' <summary>
    ''' Editable values that callers read and set; f_strInsertar sends them all, and f_strActualizar
    ''' sends only those that differ from the m_ copy.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_marca As String = ""
    Public a_str_marca_codigo As String = ""
    Public a_int_id_tercero_fabricante As Integer = 0
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares and never sent by any write method.
    ''' </summary>
    Public a_str_tercero_fabricante_aux As String = ""

    ''' <summary>
    ''' Values as last read by the id constructor or saved by f_strActualizar. f_strInsertar does
    ''' not copy a_ into them, so a later f_strActualizar on the same instance also sends every
    ''' field that still differs from these initial defaults, such as a non-empty a_str_marca.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_marca As String = ""
    Private m_str_marca_codigo As String = ""
    Private m_int_id_tercero_fabricante As Integer = 0
    Private m_str_tercero_fabricante_aux As String = ""
    ''' <summary>
    ''' Set by the id constructor or by f_strInsertar, and read only through the two getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent with every write as the modifying user; f_strInsertar also sends it as the creating
    ''' user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' NonSerialized: a deserialized instance has m_db = Nothing, because field initializers do not
    ''' run on deserialization. f_strInsertar, f_strActualizar, f_strActivar and the f_dtt_ list
    ''' methods re-create it.
    ''' </summary>
    <System.NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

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
    ''' Builds an empty record with a_int_id = 0, for use with f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one record by id through reg_cat_marca and reads only the first row. If no row comes
    ''' back, every field keeps its default and a_int_id stays 0. Each column is copied into both
    ''' its a_ and m_ field, so a freshly loaded instance has no pending changes for
    ''' f_strActualizar.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim l_dr As SqlDataReader = Nothing
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("reg_cat_marca")
        l_dbc.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, p_id)
        Try
            l_dr = CType(m_db.ExecuteReader(l_dbc), SqlDataReader)
            If l_dr.Read() Then
                ' A NULL column reports type System.DBNull, so that field keeps its default
                ' instead of failing in the conversion.
                If l_dr("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CInt(l_dr("id"))
                    m_int_id = a_int_id
                End If
                If l_dr("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CStr(l_dr("uid"))
                If l_dr("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CStr(l_dr("eid"))
                If l_dr("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CBool(l_dr("active"))
                    m_bol_active = a_bol_active
                End If
                If l_dr("marca").GetType().ToString() <> "System.DBNull" Then
                    a_str_marca = CStr(l_dr("marca"))
                    m_str_marca = a_str_marca
                End If
                If l_dr("marca_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_marca_codigo = CStr(l_dr("marca_codigo"))
                    m_str_marca_codigo = a_str_marca_codigo
                End If
                If l_dr("id_tercero_fabricante").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_tercero_fabricante = CInt(l_dr("id_tercero_fabricante"))
                    m_int_id_tercero_fabricante = a_int_id_tercero_fabricante
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here before the rethrow and again in Finally; the IsClosed
            ' check makes the second close do nothing.
            If l_dr IsNot Nothing Then
                If Not l_dr.IsClosed Then l_dr.Close()
            End If
            ' Only the original message is carried over, prefixed with the class name.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If l_dr IsNot Nothing Then
                If Not l_dr.IsClosed Then l_dr.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" on success or the exception text on failure and never throws for database errors.
    ''' The affected row count is not checked, so an id that matches no row still returns "". When
    ''' p_trn is given, the command runs inside that transaction.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim l_int_filas As Integer
        Dim l_str_msg As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("upd_cat_marca")
        l_dbc.CommandType = CommandType.StoredProcedure

        ' a_int_id is the row key, so it must come from the id constructor or from f_strInsertar.
        m_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, a_int_id)
        ' Only fields whose a_ value differs from the m_ copy taken at load are sent, so the
        ' procedure receives no parameter for unchanged columns. Example: after changing just
        ' a_str_marca, the call carries @p_id, @p_marca and @p_id_usuario_Modifico. The m_ copies
        ' are refreshed after a successful update, so a second call on the same instance sends
        ' only later changes.
        If Not (a_bol_active = m_bol_active) Then m_db.AddInParameter(l_dbc, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_marca <> m_str_marca Then m_db.AddInParameter(l_dbc, "@p_marca", DbType.String, a_str_marca)
        If a_str_marca_codigo <> m_str_marca_codigo Then m_db.AddInParameter(l_dbc, "@p_marca_codigo", DbType.String, a_str_marca_codigo)
        If Not (a_int_id_tercero_fabricante = m_int_id_tercero_fabricante) Then m_db.AddInParameter(l_dbc, "@p_id_tercero_fabricante", DbType.Int32, a_int_id_tercero_fabricante)
        ' The modifying user is sent on every call, even when no field changed.
        m_db.AddInParameter(l_dbc, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                l_int_filas = m_db.ExecuteNonQuery(l_dbc, p_trn)
            Else
                l_int_filas = m_db.ExecuteNonQuery(l_dbc)
            End If
            ' This point is reached only when ExecuteNonQuery did not throw; after a failure the
            ' m_ copies keep their old values, so the next call sends the same changes again.
            m_bol_active = a_bol_active
            m_str_marca = a_str_marca
            m_str_marca_codigo = a_str_marca_codigo
            m_int_id_tercero_fabricante = a_int_id_tercero_fabricante
        Catch ex As Exception
            l_str_msg = ex.Message
        End Try

        Return l_str_msg
    End Function

    ''' <summary>
    ''' Inserts a new record, sending all editable fields whether or not they changed; a_bol_active
    ''' is not sent. p_str_uid and p_str_eid are stored before the call, so the getters return them
    ''' even if the insert fails. The new key is read into a_int_id only, and m_int_id is left
    ''' unchanged.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_dr As SqlDataReader = Nothing
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("ins_cat_marca")
        Dim l_str_msg As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_dbc, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(l_dbc, "@p_marca", DbType.String, a_str_marca)
        m_db.AddInParameter(l_dbc, "@p_marca_codigo", DbType.String, a_str_marca_codigo)
        m_db.AddInParameter(l_dbc, "@p_id_tercero_fabricante", DbType.Int32, a_int_id_tercero_fabricante)
        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(l_dbc, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                l_dr = CType(m_db.ExecuteReader(l_dbc, p_trn), SqlDataReader)
            Else
                l_dr = CType(m_db.ExecuteReader(l_dbc), SqlDataReader)
            End If
            ' The procedure is expected to return a row with an id column; only the first row is
            ' read. An empty result returns the fixed message below instead of throwing.
            If l_dr.Read() Then
                a_int_id = CInt(l_dr("id"))
            Else
                l_str_msg = "No se insertó el registro"
            End If
        Catch ex As Exception
            l_str_msg = ex.Message
        Finally
            If l_dr IsNot Nothing Then
                If Not l_dr.IsClosed Then l_dr.Close()
            End If
        End Try

        Return l_str_msg
    End Function

    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim l_int_filas As Integer
        Dim l_str_msg As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("act_cat_marca")
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_dbc, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                l_int_filas = m_db.ExecuteNonQuery(l_dbc, p_trn)
            Else
                l_int_filas = m_db.ExecuteNonQuery(l_dbc)
            End If
        Catch ex As Exception
            l_str_msg = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return l_str_msg
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and flag as strings and builds its own
    ''' Database on each call. CInt(p_int_id) runs before the Try block, so a non-numeric id throws
    ''' instead of returning a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim l_int_filas As Integer
        Dim l_str_msg As String = ""

        Dim l_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_dbc As DbCommand = l_db.GetSqlStringCommand("act_cat_marca")
        l_dbc.CommandType = CommandType.StoredProcedure

        l_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" gives False. Any other value gives True: "1", "false" and ""
        ' all activate the record.
        l_db.AddInParameter(l_dbc, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_db.AddInParameter(l_dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                l_int_filas = l_db.ExecuteNonQuery(l_dbc, p_trn)
            Else
                l_int_filas = l_db.ExecuteNonQuery(l_dbc)
            End If
        Catch ex As Exception
            l_str_msg = " - f_strActivarXID : " + ex.Message()
        End Try

        f_strActivarXID = l_str_msg
    End Function

    Public Shared Function f_dttcat_marcas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_ds As New DataSet()
        Dim l_dbc As DbCommand
        Dim l_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            l_dbc = l_db.GetSqlStringCommand("sel_cat_marcas")
        Else
            l_dbc = l_db.GetSqlStringCommand("sel_cat_marcas_m")
            l_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then l_db.AddInParameter(l_dbc, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then l_db.AddInParameter(l_dbc, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then l_db.AddInParameter(l_dbc, "@p_campos", DbType.String, p_str_campos)
        Try
            l_ds = l_db.ExecuteDataSet(l_dbc)
            l_ds.Tables(0).TableName = "cat_marca"
            Return l_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_marcas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same p_str_eid rule as f_dttcat_marcas to choose lis_cat_marcas or lis_cat_marcas_m
    ''' and passes no other parameters.
    ''' </summary>
    Public Shared Function f_dttListacat_marcas(ByVal p_str_eid As String) As DataTable
        Dim l_ds As New DataSet()
        Dim l_dbc As DbCommand
        Dim l_db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            l_dbc = l_db.GetSqlStringCommand("lis_cat_marcas")
        Else
            l_dbc = l_db.GetSqlStringCommand("lis_cat_marcas_m")
            l_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc.CommandType = CommandType.StoredProcedure
        Try
            l_ds = l_db.ExecuteDataSet(l_dbc)
            l_ds.Tables(0).TableName = "cat_marca"
            Return l_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_marcas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses m_db as it is and does not re-create it, unlike the other instance methods.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_ds As New DataSet()
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("reg_cat_marca_aux")
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, a_int_id)
        Try
            l_ds = m_db.ExecuteDataSet(l_dbc)
            ' The value is copied only when exactly one table with exactly one row comes back;
            ' otherwise a_str_tercero_fabricante_aux keeps its previous value. A NULL
            ' tercero_fabricante fails in CStr and is rethrown with the prefix.
            If l_ds.Tables.Count = 1 AndAlso l_ds.Tables(0).Rows.Count = 1 Then a_str_tercero_fabricante_aux = CStr(l_ds.Tables(0).Rows(0)("tercero_fabricante"))
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    Public Function f_dtt_catalogo_equipos(ByVal p_str_eid As String) As DataTable
        Dim l_ds As New DataSet()
        Dim l_dbc As DbCommand

        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc = m_db.GetSqlStringCommand("sel_cat_catalogo.equiposXmarca")
        Else
            l_dbc = m_db.GetSqlStringCommand("sel_cat_catalogo.equiposXmarca_m")
            m_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_id_marca", DbType.Int32, a_int_id)
        Try
            l_ds = m_db.ExecuteDataSet(l_dbc)
            ' The returned table is named cat_marca here too, as in every list method of the
            ' class.
            l_ds.Tables(0).TableName = "cat_marca"
            Return l_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttcatalogo.equipo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as f_dtt_catalogo_equipos, with the sel_cat_tarifasXmarca
    ''' procedures.
    ''' </summary>
    Public Function f_dtt_tarifas(ByVal p_str_eid As String) As DataTable
        Dim l_ds As New DataSet()
        Dim l_dbc As DbCommand

        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc = m_db.GetSqlStringCommand("sel_cat_tarifasXmarca")
        Else
            l_dbc = m_db.GetSqlStringCommand("sel_cat_tarifasXmarca_m")
            m_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_id_marca", DbType.Int32, a_int_id)
        Try
            l_ds = m_db.ExecuteDataSet(l_dbc)
            l_ds.Tables(0).TableName = "cat_marca"
            Return l_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dtttarifa : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as f_dtt_catalogo_equipos, with the repuestos procedures.
    ''' </summary>
    Public Function f_dtt_catalogo_repuestos(ByVal p_str_eid As String) As DataTable
        Dim l_ds As New DataSet()
        Dim l_dbc As DbCommand

        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc = m_db.GetSqlStringCommand("sel_cat_catalogo.repuestosXmarca")
        Else
            l_dbc = m_db.GetSqlStringCommand("sel_cat_catalogo.repuestosXmarca_m")
            m_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_id_marca", DbType.Int32, a_int_id)
        Try
            l_ds = m_db.ExecuteDataSet(l_dbc)
            l_ds.Tables(0).TableName = "cat_marca"
            Return l_ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttcatalogo.repuesto : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs ins_cat_marca_aux with the seven strings as given. It returns the v_count value as text
    ''' on success or the exception text on failure, so callers can tell the two apart only by
    ''' content. It uses m_db without re-creating it.
    ''' </summary>
    Public Function f_strActualizar_cat_marca_aux(ByVal p_str_uid As String, ByVal p_str_marca As String, ByVal p_str_marca_codigo As String, ByVal p_str_marca_tercero_fabricante_tercero As String, ByVal p_str_marca_tercero_fabricante_tercero_codigo As String, ByVal p_str_marca_tercero_fabricante_tercero_nit As String, ByVal p_str_marca_tercero_fabricante_tercero_nombreCorto As String) As String
        Dim l_ds As New DataSet()
        Dim l_str_msg As String = ""
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("ins_cat_marca_aux")
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc, "@p_marca", DbType.String, p_str_marca)
        m_db.AddInParameter(l_dbc, "@p_marca_codigo", DbType.String, p_str_marca_codigo)
        m_db.AddInParameter(l_dbc, "@p_marca_tercero_fabricante_tercero", DbType.String, p_str_marca_tercero_fabricante_tercero)
        m_db.AddInParameter(l_dbc, "@p_marca_tercero_fabricante_tercero_codigo", DbType.String, p_str_marca_tercero_fabricante_tercero_codigo)
        m_db.AddInParameter(l_dbc, "@p_marca_tercero_fabricante_tercero_nit", DbType.String, p_str_marca_tercero_fabricante_tercero_nit)
        m_db.AddInParameter(l_dbc, "@p_marca_tercero_fabricante_tercero_nombreCorto", DbType.String, p_str_marca_tercero_fabricante_tercero_nombreCorto)
        Try
            l_ds = m_db.ExecuteDataSet(l_dbc)
            ' Tables.Count - 1 picks the last result set, so any earlier ones are ignored. With no
            ' result sets the index is -1, which throws, and the catch returns that message. A
            ' NULL v_count also fails in CStr and is returned the same way.
            l_str_msg = CStr(l_ds.Tables(l_ds.Tables.Count - 1).Rows(0)("v_count"))
            ' The DataSet is disposed only on the success path.
            l_ds.Dispose()
        Catch ex As Exception
            l_str_msg = ex.Message
        End Try

        Return l_str_msg
    End Function

    ''' <summary>
    ''' Sends the same procedure and parameter set as f_strActualizar_cat_marca_aux and reads
    ''' v_count from the last result set in the same way.
    ''' </summary>
    Public Function f_strInsertar_cat_marca_aux(ByVal p_str_uid As String, ByVal p_str_marca As String, ByVal p_str_marca_codigo As String, ByVal p_str_marca_tercero_fabricante_tercero As String, ByVal p_str_marca_tercero_fabricante_tercero_codigo As String, ByVal p_str_marca_tercero_fabricante_tercero_nit As String, ByVal p_str_marca_tercero_fabricante_tercero_nombreCorto As String) As String
        Dim l_ds As New DataSet()
        Dim l_str_msg As String = ""
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("ins_cat_marca_aux")
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc, "@p_marca", DbType.String, p_str_marca)
        m_db.AddInParameter(l_dbc, "@p_marca_codigo", DbType.String, p_str_marca_codigo)
        m_db.AddInParameter(l_dbc, "@p_marca_tercero_fabricante_tercero", DbType.String, p_str_marca_tercero_fabricante_tercero)
        m_db.AddInParameter(l_dbc, "@p_marca_tercero_fabricante_tercero_codigo", DbType.String, p_str_marca_tercero_fabricante_tercero_codigo)
        m_db.AddInParameter(l_dbc, "@p_marca_tercero_fabricante_tercero_nit", DbType.String, p_str_marca_tercero_fabricante_tercero_nit)
        m_db.AddInParameter(l_dbc, "@p_marca_tercero_fabricante_tercero_nombreCorto", DbType.String, p_str_marca_tercero_fabricante_tercero_nombreCorto)
        Try
            l_ds = m_db.ExecuteDataSet(l_dbc)
            l_str_msg = CStr(l_ds.Tables(l_ds.Tables.Count - 1).Rows(0)("v_count"))
            l_ds.Dispose()
        Catch ex As Exception
            l_str_msg = ex.Message
        End Try

        Return l_str_msg
    End Function
End Class
End Namespace
