' Reads and writes one repuesto detail record through SQL Server stored procedures called with an
' Enterprise Library Database that is built from the conexion connection string. The public a_
' fields are the editable values and the private m_ fields keep a snapshot of what was loaded, so
' f_strActualizar can send only the columns that changed. An instance is either loaded by id
' through the two-argument constructor, or created empty and then saved with f_strInsertar, which
' stores the new id in a_int_id. After that, f_strActualizar, f_strActivar and
' f_str_enlazarAuxiliares all work on that id. The shared functions open their own Database and
' need no instance.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.HttpResponse
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.Common

Namespace capadatos.samm_datos
''' <summary>
''' Serializable so that instances can be stored, for example in session state; the Database handle
''' is marked NonSerialized, so a deserialized copy has m_db = Nothing.
''' </summary>
<System.Serializable()> _
Public Class cat_detalleRepuesto

    ''' <summary>
    ''' Editable values that callers set directly. The defaults (active True, cantidad 1, ids 0) are
    ''' what f_strInsertar sends when the caller sets nothing.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_detalleRepuesto As String = ""
    Public a_str_detalleRepuesto_codigo As String = ""
    Public a_dbl_cantidad As Double = 1
    Public a_int_id_catalogo_repuesto As Integer = 0
    ''' <summary>
    ''' The two _aux strings are display names filled only by f_str_enlazarAuxiliares; no insert or
    ''' update ever sends them.
    ''' </summary>
    Public a_str_catalogo_repuesto_aux As String = ""
    Public a_int_id_catalogo_repuesto_hijo As Integer = 0
    Public a_str_catalogo_repuesto_hijo_aux As String = ""

    ''' <summary>
    ''' Snapshot of the values as read by the loading constructor. f_strActualizar compares each a_
    ''' field against its m_ copy to decide which parameters to send, and nothing in the class
    ''' refreshes these copies after a save.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_detalleRepuesto As String = ""
    Private m_str_detalleRepuesto_codigo As String = ""
    Private m_dbl_cantidad As Double = 1
    Private m_int_id_catalogo_repuesto As Integer = 0
    Private m_str_catalogo_repuesto_aux As String = ""
    Private m_int_id_catalogo_repuesto_hijo As Integer = 0
    Private m_str_catalogo_repuesto_hijo_aux As String = ""

    ''' <summary>
    ''' uid and eid are set either when the record is loaded or by f_strInsertar; the getters below
    ''' are their only readers.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id passed to every write, as the modifier and, on insert, also as the creator.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Only f_strInsertar rebuilds this handle when it is Nothing; the other instance methods use
    ''' it as it is.
    ''' </summary>
    <NonSerialized()> Private m_db As Database = Nothing

#Region " Propiedades "

    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

#End Region

#Region " Metodos "

    ''' <summary>
    ''' Constructor for a new record: no database read is done, and the fields keep their defaults
    ''' until the caller fills them and calls f_strInsertar.
    ''' </summary>
    Public Sub New(p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record with reg_cat_detalleRepuesto. If the procedure returns no row, no error is
    ''' raised and every field keeps its default, so a_int_id stays 0.
    ''' </summary>
    Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim l_sqlDtrFilas As SqlDataReader = Nothing
        Dim l_dbCommand As DbCommand = m_db.GetSqlStringCommand("reg_cat_detalleRepuesto")
        l_dbCommand.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(l_dbCommand, "@p_id", DbType.Int32, p_id)

        Try

            l_sqlDtrFilas = m_db.ExecuteReader(l_dbCommand)

            If l_sqlDtrFilas.Read() Then


                ' A column is detected as null by its runtime type name, and a null column leaves
                ' the default in place. Each value is copied to both the a_ field and the m_
                ' field, so a freshly loaded object has no differences to update.
                If l_sqlDtrFilas("id").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id = CType(l_sqlDtrFilas("id"), Integer)
                    m_int_id = a_int_id
                End If

                ' uid and eid go only into private fields and are exposed through the getters.
                If l_sqlDtrFilas("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CType(l_sqlDtrFilas("uid"), String)

                If l_sqlDtrFilas("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CType(l_sqlDtrFilas("eid"), String)
                If l_sqlDtrFilas("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = CType(l_sqlDtrFilas("active"), Boolean)
                    m_bol_active = a_bol_active
                End If
                If l_sqlDtrFilas("detalleRepuesto").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_detalleRepuesto = CType(l_sqlDtrFilas("detalleRepuesto"), String)
                    m_str_detalleRepuesto = a_str_detalleRepuesto
                End If

                If l_sqlDtrFilas("detalleRepuesto_codigo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_detalleRepuesto_codigo = CType(l_sqlDtrFilas("detalleRepuesto_codigo"), String)
                    m_str_detalleRepuesto_codigo = a_str_detalleRepuesto_codigo
                End If

                If l_sqlDtrFilas("cantidad").GetType().ToString() <> "System.DBNull" Then
                    Me.a_dbl_cantidad = CType(l_sqlDtrFilas("cantidad"), Double)
                    m_dbl_cantidad = a_dbl_cantidad
                End If

                ' The column names read here contain a dot, so the procedure's result set must use
                ' exactly these names or the reader lookup throws.
                If l_sqlDtrFilas("id_catalogo.repuesto").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_catalogo_repuesto = CType(l_sqlDtrFilas("id_catalogo.repuesto"), Integer)
                    m_int_id_catalogo_repuesto = Me.a_int_id_catalogo_repuesto
                End If

                If l_sqlDtrFilas("id_catalogo.repuesto_hijo").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_catalogo_repuesto_hijo = CType(l_sqlDtrFilas("id_catalogo.repuesto_hijo"), Integer)
                    m_int_id_catalogo_repuesto_hijo = Me.a_int_id_catalogo_repuesto_hijo
                End If

            End If

        Catch ex As Exception

            ' The reader is closed before the exception is rethrown with the class name and "New"
            ' prefixed to its message. The IsClosed check keeps the Finally block from closing it
            ' a second time.
            If l_sqlDtrFilas IsNot Nothing Then
                If Not l_sqlDtrFilas.IsClosed Then l_sqlDtrFilas.Close()
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally

            If l_sqlDtrFilas IsNot Nothing Then
                If Not l_sqlDtrFilas.IsClosed Then l_sqlDtrFilas.Close()
            End If

        End Try


    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        f_strActualizar = ""
        Dim l_dbCommand As DbCommand = m_db.GetSqlStringCommand("upd_cat_detalleRepuesto")
        l_dbCommand.CommandType = CommandType.StoredProcedure
        Dim l_int_registros_afectados As Integer

        m_db.AddInParameter(l_dbCommand, "@p_id", DbType.Int32, a_int_id)


        If Not (a_bol_active = m_bol_active) Then m_db.AddInParameter(l_dbCommand, "@p_active", DbType.Boolean, a_bol_active)

        If (a_str_detalleRepuesto <> m_str_detalleRepuesto) Then
            m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto", DbType.String, a_str_detalleRepuesto)
        End If

        If (a_str_detalleRepuesto_codigo <> m_str_detalleRepuesto_codigo) Then
            m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto_codigo", DbType.String, a_str_detalleRepuesto_codigo)
        End If

        ' Doubles are compared by exact equality, so any change in value, however small, is sent.
        If Not (a_dbl_cantidad = m_dbl_cantidad) Then m_db.AddInParameter(l_dbCommand, "@p_cantidad", DbType.Double, a_dbl_cantidad)

        If Not (a_int_id_catalogo_repuesto = m_int_id_catalogo_repuesto) Then m_db.AddInParameter(l_dbCommand, "@p_id_catalogo_repuesto", DbType.Int32, a_int_id_catalogo_repuesto)

        If Not (a_int_id_catalogo_repuesto_hijo = m_int_id_catalogo_repuesto_hijo) Then m_db.AddInParameter(l_dbCommand, "@p_id_catalogo_repuesto_hijo", DbType.Int32, a_int_id_catalogo_repuesto_hijo)


        m_db.AddInParameter(l_dbCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins it and the caller must commit or roll back;
            ' without one it runs on its own.
            If p_trn IsNot Nothing Then
                l_int_registros_afectados = m_db.ExecuteNonQuery(l_dbCommand, p_trn)
            Else
                l_int_registros_afectados = m_db.ExecuteNonQuery(l_dbCommand)
            End If

        Catch ex As Exception
            f_strActualizar = ex.Message
        End Try

    End Function

    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Recreates the handle for objects whose m_db was dropped by serialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_sqlDtrFilas As SqlDataReader = Nothing
        Dim l_dbCommand As DbCommand = m_db.GetSqlStringCommand("ins_cat_detalleRepuesto")
        Dim l_str_mensaje As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        l_dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbCommand, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_dbCommand, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto", DbType.String, a_str_detalleRepuesto)

        m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto_codigo", DbType.String, a_str_detalleRepuesto_codigo)
        m_db.AddInParameter(l_dbCommand, "@p_cantidad", DbType.Double, a_dbl_cantidad)

        m_db.AddInParameter(l_dbCommand, "@p_id_catalogo_repuesto", DbType.Int32, a_int_id_catalogo_repuesto)
        m_db.AddInParameter(l_dbCommand, "@p_id_catalogo_repuesto_hijo", DbType.Int32, a_int_id_catalogo_repuesto_hijo)

        m_db.AddInParameter(l_dbCommand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                l_sqlDtrFilas = m_db.ExecuteReader(l_dbCommand, p_trn)
            Else
                l_sqlDtrFilas = m_db.ExecuteReader(l_dbCommand)
            End If

            If l_sqlDtrFilas.Read() Then
                a_int_id = CType(l_sqlDtrFilas("id"), Integer) 'Obtener el último id insertado.
            Else
                l_str_mensaje = "No se insertó el registro"
            End If

        Catch ex As Exception
            l_str_mensaje = ex.Message
        Finally
            If l_sqlDtrFilas IsNot Nothing Then
                If Not l_sqlDtrFilas.IsClosed Then l_sqlDtrFilas.Close()
            End If
        End Try

        Return l_str_mensaje

    End Function

    ''' <summary>
    ''' Sends a_bol_active unconditionally, without comparing it to the snapshot, and uses a_int_id
    ''' as the target. A failure comes back as a message prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        f_strActivar = ""
        Dim l_dbCommand As DbCommand = m_db.GetSqlStringCommand("act_cat_detalleRepuesto")
        l_dbCommand.CommandType = CommandType.StoredProcedure
        Dim l_int_registros_afectados As Integer
        m_db.AddInParameter(l_dbCommand, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_dbCommand, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                l_int_registros_afectados = m_db.ExecuteNonQuery(l_dbCommand, p_trn)
            Else
                l_int_registros_afectados = m_db.ExecuteNonQuery(l_dbCommand)
            End If

        Catch ex As Exception
            f_strActivar = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Shared version of the activation call for callers that hold only string values. The id is
    ''' converted before the Try block, so a non-numeric id such as "abc" throws instead of
    ''' returning a message. The flag is False only for exactly "0"; "1", "" or "false" all give
    ''' True. The transaction argument is required but may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, _
                                           ByVal p_trn As DbTransaction) As String
        f_strActivarXID = ""
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_dbCommand As DbCommand = l_db.GetSqlStringCommand("act_cat_detalleRepuesto")
        l_dbCommand.CommandType = CommandType.StoredProcedure
        Dim l_int_registros_afectados As Integer
        l_db.AddInParameter(l_dbCommand, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        l_db.AddInParameter(l_dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_db.AddInParameter(l_dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                l_int_registros_afectados = l_db.ExecuteNonQuery(l_dbCommand, p_trn)
            Else
                l_int_registros_afectados = l_db.ExecuteNonQuery(l_dbCommand)
            End If

        Catch ex As Exception
            f_strActivarXID = " - f_strActivarXID : " + ex.Message
        End Try
    End Function

    Public Shared Function f_dttcat_detalleRepuestos(ByVal p_str_filtro As String, _
                                 ByVal p_str_orden As String, ByVal p_str_campos As String, _
                                 ByVal p_str_eid As String) As DataTable

        Dim l_DtsDatos As New DataSet
        Dim l_dbCommand As DbCommand
        Dim l_dbDatabase As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            l_dbCommand = l_dbDatabase.GetSqlStringCommand("sel_cat_detalleRepuestos")
        Else
            l_dbCommand = l_dbDatabase.GetSqlStringCommand("sel_cat_detalleRepuestos_m")
            l_dbDatabase.AddInParameter(l_dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If

        l_dbCommand.CommandType = CommandType.StoredProcedure

        If Not p_str_filtro = "" Then l_dbDatabase.AddInParameter(l_dbCommand, "@p_filtro", DbType.String, p_str_filtro)
        If Not p_str_orden = "" Then l_dbDatabase.AddInParameter(l_dbCommand, "@p_orden", DbType.String, p_str_orden)
        If Not p_str_campos = "" Then l_dbDatabase.AddInParameter(l_dbCommand, "@p_campos", DbType.String, p_str_campos)

        Try

            l_DtsDatos = l_dbDatabase.ExecuteDataSet(l_dbCommand)
            ' The first result table is renamed so that callers always get the same table name
            ' whichever procedure ran.
            l_DtsDatos.Tables(0).TableName = "cat_detalleRepuesto"
            Return l_DtsDatos.Tables(0)

        Catch ex As Exception
            Throw New Exception("f_dttcat_detalleRepuestos : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same eid-based choice of procedure as f_dttcat_detalleRepuestos, but with no filter, order
    ''' or field parameters.
    ''' </summary>
    Public Shared Function f_dttListacat_detalleRepuestos(ByVal p_str_eid As String) As DataTable

        Dim l_DtsDatos As New DataSet
        Dim l_dbCommand As DbCommand
        Dim l_dbDatabase As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            l_dbCommand = l_dbDatabase.GetSqlStringCommand("lis_cat_detalleRepuestos")
        Else
            l_dbCommand = l_dbDatabase.GetSqlStringCommand("lis_cat_detalleRepuestos_m")
            l_dbDatabase.AddInParameter(l_dbCommand, "@p_eid", DbType.String, p_str_eid)
        End If

        l_dbCommand.CommandType = CommandType.StoredProcedure

        Try

            l_DtsDatos = l_dbDatabase.ExecuteDataSet(l_dbCommand)
            l_DtsDatos.Tables(0).TableName = "cat_detalleRepuesto"
            Return l_DtsDatos.Tables(0)

        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_detalleRepuestos : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Looks up the two display names for a_int_id, so the record must already be loaded or
    ''' inserted. The fields change only when the procedure returns exactly one table with exactly
    ''' one row; any other shape leaves them as they were.
    ''' </summary>
    Sub f_str_enlazarAuxiliares()


        Dim l_sqldtsDatos As New DataSet
        Dim l_dbCommand As DbCommand = m_db.GetSqlStringCommand("reg_cat_detalleRepuesto_aux")
        l_dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbCommand, "@p_id", DbType.Int32, Me.a_int_id)

        Try

            l_sqldtsDatos = m_db.ExecuteDataSet(l_dbCommand)

            If l_sqldtsDatos.Tables.Count = 1 Then
                If l_sqldtsDatos.Tables(0).Rows.Count = 1 Then
                    ' Both values are converted implicitly to String, so a null in either column
                    ' raises an exception, which is rethrown with the method name.
                    a_str_catalogo_repuesto_aux = l_sqldtsDatos.Tables(0).Rows(0)("catalogo_repuesto")
                    a_str_catalogo_repuesto_hijo_aux = l_sqldtsDatos.Tables(0).Rows(0)("catalogo_repuesto_hijo")
                End If
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Uses only m_db and its arguments, not the instance's fields, and passes names rather than
    ''' ids to ins_cat_detalleRepuesto_aux. It returns v_count from the first row of the last result
    ''' table as text, or the exception message, and both come back as plain strings. An empty
    ''' result also ends up as an exception message.
    ''' </summary>
    Function f_strActualizar_cat_detalleRepuesto_aux(ByVal p_str_uid As String, ByVal p_str_detalleRepuesto As String, ByVal p_str_detalleRepuesto_codigo As String, ByVal p_str_detalleRepuesto_catalogo_repuesto_catalogo_repuesto As String, ByVal p_str_detalleRepuesto_catalogo_repuesto_hijo_catalogo_repuesto As String) As String


        Dim l_dtsDatos As New DataSet
        Dim l_str_mensaje As String = ""
        Dim l_dbCommand As DbCommand = m_db.GetSqlStringCommand("ins_cat_detalleRepuesto_aux")
        l_dbCommand.CommandType = CommandType.StoredProcedure


        m_db.AddInParameter(l_dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto", DbType.String, p_str_detalleRepuesto)
        m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto_codigo", DbType.String, p_str_detalleRepuesto_codigo)
        m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto_catalogo_repuesto_catalogo_repuesto", DbType.String, p_str_detalleRepuesto_catalogo_repuesto_catalogo_repuesto)
        m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto_catalogo_repuesto_hijo_catalogo_repuesto", DbType.String, p_str_detalleRepuesto_catalogo_repuesto_hijo_catalogo_repuesto)

        Try

            l_dtsDatos = m_db.ExecuteDataSet(l_dbCommand)

            ' The last table is taken because the procedure may return more than one result set,
            ' with the count coming at the end.
            l_str_mensaje = l_dtsDatos.Tables(l_dtsDatos.Tables.Count - 1).Rows(0)("v_count")

            l_dtsDatos.Dispose()

        Catch ex As Exception

            l_str_mensaje = ex.Message

        End Try

        Return l_str_mensaje

    End Function

    ''' <summary>
    ''' Same procedure, parameters and return handling as f_strActualizar_cat_detalleRepuesto_aux;
    ''' the two bodies differ only in their names. The DataSet is disposed only when the call
    ''' succeeds.
    ''' </summary>
    Public Function f_strInsertar_cat_detalleRepuesto_aux(ByVal p_str_uid As String, ByVal p_str_detalleRepuesto As String, ByVal p_str_detalleRepuesto_codigo As String, ByVal p_str_detalleRepuesto_catalogo_repuesto_catalogo_repuesto As String, ByVal p_str_detalleRepuesto_catalogo_repuesto_hijo_catalogo_repuesto As String) As String

        Dim l_dtsDatos As New DataSet
        Dim l_str_mensaje As String = ""
        Dim l_dbCommand As DbCommand = m_db.GetSqlStringCommand("ins_cat_detalleRepuesto_aux")
        l_dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto", DbType.String, p_str_detalleRepuesto)
        m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto_codigo", DbType.String, p_str_detalleRepuesto_codigo)
        m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto_catalogo_repuesto_catalogo_repuesto", DbType.String, p_str_detalleRepuesto_catalogo_repuesto_catalogo_repuesto)
        m_db.AddInParameter(l_dbCommand, "@p_detalleRepuesto_catalogo_repuesto_hijo_catalogo_repuesto", DbType.String, p_str_detalleRepuesto_catalogo_repuesto_hijo_catalogo_repuesto)

        Try

            l_dtsDatos = m_db.ExecuteDataSet(l_dbCommand)


            l_str_mensaje = l_dtsDatos.Tables(l_dtsDatos.Tables.Count - 1).Rows(0)("v_count")


            l_dtsDatos.Dispose()

        Catch ex As Exception

            l_str_mensaje = ex.Message

        End Try

        Return l_str_mensaje

    End Function

#End Region

End Class
End Namespace
