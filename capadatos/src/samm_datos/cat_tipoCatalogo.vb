' Reads and writes one catalog-type record and its related rows through SQL Server stored
' procedures, using an Enterprise Library Database object to build and run each command. Each
' instance keeps two copies of the editable columns: private m_ fields hold the values as loaded,
' and public a_ fields hold the values the caller wants. f_strActualizar compares the two copies
' and sends only the columns that differ. The id-taking constructor fills both copies, and callers
' then set a_ fields and call the update, insert or activate methods, optionally inside a
' transaction they own. The update, insert and activate methods return an empty string on success
' and error text on failure, while the list methods wrap errors in a new Exception and throw.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports capadatos.conexion
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
''' <summary>
''' 	Clase de cat_tipoCatalogo  
''' </summary>
<Serializable()>
Public Class cat_tipoCatalogo
    ''' <summary>
    ''' Marked NonSerialized, so a deserialized instance has this as Nothing; only f_strInsertar
    ''' rebuilds it, and every other instance method uses it as is.
    ''' </summary>
    <NonSerialized()>
    Dim m_db As Database
    ''' <summary>
    ''' Snapshot of the row as loaded, used by f_strActualizar as the baseline for change detection;
    ''' the initializers match the a_ defaults, so a fresh or unloaded object reports no changes.
    ''' </summary>
    Dim m_int_id As Integer = 0
    Dim m_bol_active As Boolean = True
    Dim m_str_tipoCatalogo As String = ""
    Dim m_str_tipoCatalogo_codigo As String = ""
    Dim m_bol_afectaInventario As Boolean = True
    Dim m_bol_afectaProduccion As Boolean = True

    ''' <summary>
    ''' Set by the id constructor or by f_strInsertar; there are no public a_ counterparts, so
    ''' update never sends them.
    ''' </summary>
    Dim m_str_uid As String = ""
    Dim m_str_eid As String = ""

    ''' <summary>
    ''' Sent as the modifying (and, on insert, creating) user on every write this instance performs.
    ''' </summary>
    Dim m_int_id_usuario_modifico As Integer = 0
    Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
    ''' <summary>
    ''' Prepares an empty object for inserting: only the connection and the user are set, and all
    ''' columns keep their defaults.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)
        Dim cn As New conexion
        m_db = CrearBaseDatos(cn.f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one row by id through reg_cat_tipoCatalogo and copies each column into both its a_ and
    ''' m_ field, so the object starts with no pending changes; if no row comes back, every field
    ''' keeps its default (for example id 0 and active True).
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)

        Dim cn As New conexion
        Dim dr As SqlDataReader = Nothing

        Dim dbcomndo As DbCommand
        m_db = CrearBaseDatos(cn.f_str_cadenaConexion)
        dbcomndo = m_db.GetSqlStringCommand("reg_cat_tipoCatalogo")
        dbcomndo.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcomndo, "@p_id", DbType.Int32, p_id)
        Try

            dr = m_db.ExecuteReader(dbcomndo)
            If dr.Read Then
                ' A NULL column is skipped, leaving both copies at their initializer values so
                ' they still compare equal; the check compares the runtime type name rather than
                ' calling IsDBNull.
                If dr("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = dr("id")
                    m_int_id = a_int_id
                End If
                If dr("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = dr("uid")
                End If
                If dr("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = dr("eid")
                End If
                If dr("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = dr("active")
                    m_bol_active = a_bol_active
                End If
                If dr("tipoCatalogo").GetType.ToString <> "System.DBNull" Then
                    a_str_tipoCatalogo = dr("tipoCatalogo")
                    m_str_tipoCatalogo = a_str_tipoCatalogo
                End If
                If dr("tipoCatalogo_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_tipoCatalogo_codigo = dr("tipoCatalogo_codigo")
                    m_str_tipoCatalogo_codigo = a_str_tipoCatalogo_codigo
                End If
                If dr("afectaInventario").GetType.ToString <> "System.DBNull" Then
                    a_bol_afectaInventario = dr("afectaInventario")
                    m_bol_afectaInventario = a_bol_afectaInventario
                End If
                If dr("afectaProduccion").GetType.ToString <> "System.DBNull" Then
                    a_bol_afectaProduccion = dr("afectaProduccion")
                    m_bol_afectaProduccion = a_bol_afectaProduccion
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here before the rethrow and again checked in Finally; the
            ' IsClosed guard keeps the second close from running twice.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
            ' The original error text is kept, prefixed with the class name, but the original
            ' exception is not attached as inner exception.
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Caller-editable values; set these before calling f_strActualizar, f_strInsertar or
    ''' f_strActivar.
    ''' </summary>
    Public a_int_id As Integer = 0

    Public a_bol_active As Boolean = True

    Public a_str_tipoCatalogo As String = ""

    Public a_str_tipoCatalogo_codigo As String = ""

    Public a_bol_afectaInventario As Boolean = True

    Public a_bol_afectaProduccion As Boolean = True

    ''' <summary>
    ''' Builds upd_cat_tipoCatalogo with the id and user always present and each other column only
    ''' when its a_ value differs from the loaded m_ value, so the procedure receives only real
    ''' changes.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
        Dim dbcmd As DbCommand
        Dim intRowAffected As Int32
        Dim strMenError As String = ""
        dbcmd = m_db.GetSqlStringCommand("upd_cat_tipoCatalogo")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, a_int_id)
        ' Example: loaded active True and a_bol_active set to False adds @p_active = False; an
        ' unchanged tipoCatalogo adds no @p_tipoCatalogo parameter at all.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_tipoCatalogo <> m_str_tipoCatalogo Then
            m_db.AddInParameter(dbcmd, "@p_tipoCatalogo", DbType.String, a_str_tipoCatalogo)
        End If
        If a_str_tipoCatalogo_codigo <> m_str_tipoCatalogo_codigo Then
            m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_codigo", DbType.String, a_str_tipoCatalogo_codigo)
        End If
        If a_bol_afectaInventario <> m_bol_afectaInventario Then
            m_db.AddInParameter(dbcmd, "@p_afectaInventario", DbType.Boolean, a_bol_afectaInventario)
        End If
        If a_bol_afectaProduccion <> m_bol_afectaProduccion Then
            m_db.AddInParameter(dbcmd, "@p_afectaProduccion", DbType.Boolean, a_bol_afectaProduccion)
        End If
        ' The m_ snapshot is not refreshed after a successful call, so calling again on the same
        ' object resends the same changed columns.
        m_db.AddInParameter(dbcmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command runs on that transaction's connection and commit or
            ' rollback stays with the caller; otherwise it runs on its own connection.
            If p_trn IsNot Nothing Then
                intRowAffected = m_db.ExecuteNonQuery(dbcmd, p_trn)
            Else
                intRowAffected = m_db.ExecuteNonQuery(dbcmd)

            End If
        Catch ex As Exception
            ' Only the message is returned; an empty return means the command completed without an
            ' exception, not that a row was changed.
            strMenError = ex.Message
        End Try
        Return strMenError
    End Function

    ''' <summary>
    ''' Inserts a new row through ins_cat_tipoCatalogo from the a_ values and stores the new id
    ''' returned by the procedure in a_int_id; active is not sent.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
        ' Restores the connection lost by serialization, so an object that was serialized can
        ' still insert.
        If m_db Is Nothing Then
            Dim cn As New conexion
            m_db = CrearBaseDatos(cn.f_str_cadenaConexion)
        End If
        Dim dr As SqlDataReader = Nothing
        Dim dbcomndo As DbCommand
        dbcomndo = m_db.GetSqlStringCommand("ins_cat_tipoCatalogo")
        Dim strError As String = ""
        ' The given uid and eid are kept on the object, so f_str_getUid and f_str_getEid return
        ' them after the insert.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcomndo.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcomndo, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcomndo, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbcomndo, "@p_tipoCatalogo", DbType.String, a_str_tipoCatalogo)
        m_db.AddInParameter(dbcomndo, "@p_tipoCatalogo_codigo", DbType.String, a_str_tipoCatalogo_codigo)
        m_db.AddInParameter(dbcomndo, "@p_afectaInventario", DbType.Boolean, a_bol_afectaInventario)
        m_db.AddInParameter(dbcomndo, "@p_afectaProduccion", DbType.Boolean, a_bol_afectaProduccion)
        ' The same user id is sent as both creator and modifier.
        m_db.AddInParameter(dbcomndo, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcomndo, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                dr = m_db.ExecuteReader(dbcomndo, p_trn)
            Else
                dr = m_db.ExecuteReader(dbcomndo)
            End If
            ' The procedure must return a row with an id column; a_int_id is updated but m_int_id
            ' is not.
            If dr.Read Then
                a_int_id = dr("id")
            Else
                ' No returned row counts as failure, so callers get a non-empty message even
                ' though no exception occurred.
                strError = "No se insertó el registro"
            End If
        Catch ex As Exception
            strError = ex.Message
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try
        Return strError
    End Function

    ''' <summary>
    ''' Sets the active flag of the row a_int_id to a_bol_active through act_cat_tipoCatalogo,
    ''' always sending the flag whether or not it changed.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String
        Dim dbcmd As DbCommand
        Dim intRowAffected As Int32
        Dim strMenError As String = ""
        dbcmd = m_db.GetSqlStringCommand("act_cat_tipoCatalogo")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                intRowAffected = m_db.ExecuteNonQuery(dbcmd, p_trn)
            Else
                intRowAffected = m_db.ExecuteNonQuery(dbcmd)
            End If
        Catch ex As Exception
            ' The message is prefixed with the class and method name, unlike f_strActualizar which
            ' returns the bare message.
            strMenError = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        Return strMenError
    End Function
    ''' <summary>
    ''' Shared variant of f_strActivar for callers that hold only text values, such as grid keys; it
    ''' creates its own Database, and p_trn must be passed but may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Data.Common.DbTransaction) As String
        Dim dbcmd As DbCommand
        Dim strMenError As String = ""
        Dim intRowAffected As Int32
        Dim dbl_db As Database = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        dbcmd = dbl_db.GetSqlStringCommand("act_cat_tipoCatalogo")
        dbcmd.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id throws to the caller instead of being
        ' returned as text.
        dbl_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" gives False; any other text, including "" or "1", gives True.
        dbl_db.AddInParameter(dbcmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        dbl_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                intRowAffected = dbl_db.ExecuteNonQuery(dbcmd, p_trn)
            Else
                intRowAffected = dbl_db.ExecuteNonQuery(dbcmd)
            End If
        Catch ex As Exception
            strMenError = " - f_strActivarXID : " & ex.Message
        End Try
        Return strMenError
    End Function
    ''' <summary>
    ''' 	Permite recuperar   
    ''' </summary>
    Public Shared Function f_dttcat_tipoCatalogos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbcmd As DbCommand
        Dim db As Database = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' An empty eid selects the plain procedure; otherwise the _m variant is used and receives
        ' @p_eid.
        If p_str_eid = "" Then
            dbcmd = db.GetSqlStringCommand("sel_cat_tipoCatalogos")
        Else
            dbcmd = db.GetSqlStringCommand("sel_cat_tipoCatalogos_m")
            db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcmd.CommandType = CommandType.StoredProcedure
        ' Filter, order and field list are added only when non-empty, so an omitted one leaves the
        ' procedure's own default; for example filtro "" and orden "x" send only @p_orden.
        If p_str_filtro <> "" Then
            db.AddInParameter(dbcmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(dbcmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(dbcmd, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ' Only the first result table is returned, renamed to cat_tipoCatalogo so callers can
            ' find it by name.
            ds.Tables(0).TableName = "cat_tipoCatalogo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_tipoCatalogos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Returns the list result set without filter, order or field parameters, choosing the plain or
    ''' _m procedure by whether eid is empty.
    ''' </summary>
    Public Shared Function f_dttListacat_tipoCatalogos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbcmd As DbCommand
        Dim db As Database = CrearBaseDatos(New conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbcmd = db.GetSqlStringCommand("lis_cat_tipoCatalogos")
        Else
            dbcmd = db.GetSqlStringCommand("lis_cat_tipoCatalogos_m")
            db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcmd.CommandType = CommandType.StoredProcedure
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ds.Tables(0).TableName = "cat_tipoCatalogo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_tipoCatalogos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs reg_cat_tipoCatalogo_aux for a_int_id; any database error is rethrown with the class
    ''' and method name, and the result set is not copied into any field.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim Ds As New Data.DataSet
        Dim dbcmd As DbCommand
        dbcmd = m_db.GetSqlStringCommand("reg_cat_tipoCatalogo_aux")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, a_int_id)

        Try
            Ds = m_db.ExecuteDataSet(dbcmd)
            If Ds.Tables.Count = 1 AndAlso Ds.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Lists the subtypes of the current record, so a_int_id must already be set by loading or
    ''' inserting; with id 0 the procedure is asked for the subtypes of id 0.
    ''' </summary>
    Public Function f_dtt_subtipoCatalogos(ByVal p_str_eid As String) As DataTable
        Dim Ds As New Data.DataSet
        Dim dbcmd As DbCommand
        If p_str_eid = "" Then
            dbcmd = m_db.GetSqlStringCommand("sel_cat_subtipoCatalogosXtipoCatalogo")
        Else
            dbcmd = m_db.GetSqlStringCommand("sel_cat_subtipoCatalogosXtipoCatalogo_m")
            m_db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_id_tipoCatalogo", DbType.Int32, a_int_id)
        Try
            Ds = m_db.ExecuteDataSet(dbcmd)
            ' The table is renamed cat_tipoCatalogo even though it holds subtype rows.
            Ds.Tables(0).TableName = "cat_tipoCatalogo"
            Return Ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dttsubtipoCatalogo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lists the price-list rows of the current record by a_int_id, choosing the plain or _m
    ''' procedure by whether eid is empty, and renames the result table cat_tipoCatalogo.
    ''' </summary>
    Public Function f_dtt_tipoCatalogo_listaPrecios(ByVal p_str_eid As String) As DataTable
        Dim Ds As New Data.DataSet
        Dim dbcmd As DbCommand
        If p_str_eid = "" Then
            dbcmd = m_db.GetSqlStringCommand("sel_cat_tipoCatalogo_listaPreciosXtipoCatalogo")
        Else
            dbcmd = m_db.GetSqlStringCommand("sel_cat_tipoCatalogo_listaPreciosXtipoCatalogo_m")
            m_db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_id_tipoCatalogo", DbType.Int32, a_int_id)
        Try
            Ds = m_db.ExecuteDataSet(dbcmd)
            Ds.Tables(0).TableName = "cat_tipoCatalogo"
            Return Ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_dtttipoCatalogo_listaPrecio : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sends uid, name and code to ins_cat_tipoCatalogo_aux, the same procedure and parameters as
    ''' f_strInsertar_cat_tipoCatalogo_aux, and returns the v_count value rather than an empty
    ''' string on success.
    ''' </summary>
    Public Function f_strActualizar_cat_tipoCatalogo_aux(p_str_uid As String, p_str_tipoCatalogo As String, p_str_tipoCatalogo_codigo As String) As String
        Dim ds As New DataSet
        Dim strError As String = ""

        Dim dbcmd As DbCommand
        dbcmd = m_db.GetSqlStringCommand("ins_cat_tipoCatalogo_aux")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo", DbType.String, p_str_tipoCatalogo)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_codigo", DbType.String, p_str_tipoCatalogo_codigo)
        Try
            ds = m_db.ExecuteDataSet(dbcmd)

            ' Reads v_count from the first row of the last result table and converts it to text;
            ' if that table has no rows, the index error is caught and its message returned
            ' instead.
            strError = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            ' The DataSet is disposed only on the success path.
            strError = ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Same call as f_strActualizar_cat_tipoCatalogo_aux: returns v_count as text, or the exception
    ''' message when the call or the v_count read fails.
    ''' </summary>
    Public Function f_strInsertar_cat_tipoCatalogo_aux(p_str_uid As String, p_str_tipoCatalogo As String, p_str_tipoCatalogo_codigo As String) As String
        Dim ds As New DataSet
        Dim strError As String = ""

        Dim dbcmd As DbCommand
        dbcmd = m_db.GetSqlStringCommand("ins_cat_tipoCatalogo_aux")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo", DbType.String, p_str_tipoCatalogo)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_codigo", DbType.String, p_str_tipoCatalogo_codigo)
        Try
            ds = m_db.ExecuteDataSet(dbcmd)

            strError = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            strError = ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Sends a full price-list link row to ins_cat_tipoCatalogo_listaPrecio using only the
    ''' arguments given, not any field of this object, and returns v_count from the last result
    ''' table.
    ''' </summary>
    Public Function f_strActualizar_cat_tipoCatalogo_listaPrecio(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_tipoCatalogo_listaPrecio As String, p_dbl_porcentaje As Double, p_int_id_tipoCatalogo As Integer, p_int_id_listaPrecio As Integer) As String
        Dim ds As New DataSet
        Dim strError As String = ""

        Dim dbcmd As DbCommand
        dbcmd = m_db.GetSqlStringCommand("ins_cat_tipoCatalogo_listaPrecio")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date is passed as text, so its format must be one the procedure can
        ' convert.
        m_db.AddInParameter(dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_listaPrecio", DbType.String, p_str_tipoCatalogo_listaPrecio)
        m_db.AddInParameter(dbcmd, "@p_porcentaje", DbType.Double, p_dbl_porcentaje)
        m_db.AddInParameter(dbcmd, "@p_id_tipoCatalogo", DbType.Int32, p_int_id_tipoCatalogo)
        m_db.AddInParameter(dbcmd, "@p_id_listaPrecio", DbType.Int32, p_int_id_listaPrecio)

        Try
            ds = m_db.ExecuteDataSet(dbcmd)

            strError = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            strError = ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Same procedure and parameters as f_strActualizar_cat_tipoCatalogo_listaPrecio; both return
    ''' v_count on success or the exception message on failure.
    ''' </summary>
    Public Function f_strInsertar_cat_tipoCatalogo_listaPrecio(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_tipoCatalogo_listaPrecio As String, p_dbl_porcentaje As Double, p_int_id_tipoCatalogo As Integer, p_int_id_listaPrecio As Integer) As String
        Dim ds As New DataSet
        Dim strError As String = ""

        Dim dbcmd As DbCommand
        dbcmd = m_db.GetSqlStringCommand("ins_cat_tipoCatalogo_listaPrecio")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_listaPrecio", DbType.String, p_str_tipoCatalogo_listaPrecio)
        m_db.AddInParameter(dbcmd, "@p_porcentaje", DbType.Double, p_dbl_porcentaje)
        m_db.AddInParameter(dbcmd, "@p_id_tipoCatalogo", DbType.Int32, p_int_id_tipoCatalogo)
        m_db.AddInParameter(dbcmd, "@p_id_listaPrecio", DbType.Int32, p_int_id_listaPrecio)

        Try
            ds = m_db.ExecuteDataSet(dbcmd)

            strError = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            strError = ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Sends the names and codes of both sides of a type/price-list link to
    ''' ins_cat_tipoCatalogo_listaPrecio_aux and returns v_count from the last result table, or the
    ''' error message.
    ''' </summary>
    Public Function f_strActualizar_cat_tipoCatalogo_listaPrecio_aux(p_str_uid As String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo As String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo As String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio As String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo As String) As String
        Dim ds As New DataSet
        Dim strError As String = ""

        Dim dbcmd As DbCommand
        dbcmd = m_db.GetSqlStringCommand("ins_cat_tipoCatalogo_listaPrecio_aux")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo", DbType.String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo", DbType.String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio", DbType.String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo", DbType.String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo)

        Try
            ds = m_db.ExecuteDataSet(dbcmd)

            strError = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            strError = ex.Message
        End Try
        Return strError
    End Function
    ''' <summary>
    ''' Identical call to f_strActualizar_cat_tipoCatalogo_listaPrecio_aux, with the same procedure,
    ''' parameters and v_count return.
    ''' </summary>
    Public Function f_strInsertar_cat_tipoCatalogo_listaPrecio_aux(p_str_uid As String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo As String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo As String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio As String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo As String) As String
        Dim ds As New DataSet
        Dim strError As String = ""

        Dim dbcmd As DbCommand
        dbcmd = m_db.GetSqlStringCommand("ins_cat_tipoCatalogo_listaPrecio_aux")
        dbcmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo", DbType.String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo", DbType.String, p_str_tipoCatalogo_listaPrecio_tipoCatalogo_tipoCatalogo_codigo)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio", DbType.String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio)
        m_db.AddInParameter(dbcmd, "@p_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo", DbType.String, p_str_tipoCatalogo_listaPrecio_listaPrecio_listaPrecio_codigo)

        Try
            ds = m_db.ExecuteDataSet(dbcmd)

            strError = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            strError = ex.Message
        End Try
        Return strError
    End Function
End Class
End Namespace
