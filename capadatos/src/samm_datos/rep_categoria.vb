' Loads, inserts, updates and lists category records through stored procedures, using the
' Enterprise Library Database object that the conexion class builds from its connection string.
' Each public a_ field is a value the caller edits, and each private m_ field keeps that value as
' the loading constructor read it. f_strActualizar compares the two and sends only the columns
' that changed. An empty eid makes the list and report calls run the plain procedure; a non-empty
' one makes them run the "_m" variant with @p_eid. The update, insert and activate calls can join
' a caller's transaction, and they return an error message string instead of throwing.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
''' <summary>
''' Serialization skips m_db, so a deserialized object has m_db set to Nothing. f_strInsertar
''' rebuilds it, but the other instance methods use m_db as it is.
''' </summary>
<Serializable()> _
Public Class rep_categoria
    ''' <summary>
    ''' Callers edit these working values. f_strInsertar sends them all, and f_strActualizar sends
    ''' only the ones that differ from the m_ copies.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_categoria As String = ""
    Public a_str_categoria_codigo As String = ""
    Public a_int_id_categoria As Integer = 0
    ''' <summary>
    ''' Only f_str_enlazarAuxiliares sets this field. It has no snapshot copy and is never sent by
    ''' the insert or the update.
    ''' </summary>
    Public a_str_categoria_aux As String = ""
    ''' <summary>
    ''' Only the loading constructor sets these snapshot copies. Because of that, repeated
    ''' f_strActualizar calls on one object keep comparing against the values first loaded.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_categoria As String = ""
    Private m_str_categoria_codigo As String = ""
    Private m_int_id_categoria As Integer = 0
    Private m_str_categoria_aux As String = ""
    ''' <summary>
    ''' These are filled from the loaded row or from the f_strInsertar arguments, and are read back
    ''' only through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The constructor sets this user id. It is sent as the modifier on every write, and on insert
    ''' also as the creator.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    <NonSerialized()> _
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

    ''' <summary>
    ''' Prepares an empty record: only the database handle is set, so a_int_id stays 0 until
    ''' f_strInsertar fills it.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        Dim m_conexion As conexion
        m_conexion = New conexion()
        m_db = conexion.CrearBaseDatos(m_conexion.f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one record by id. Both the a_ and m_ copies get the same values, so a fresh object has
    ''' nothing for f_strActualizar to send except the id and user.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim m_reader As SqlDataReader = Nothing
        Dim m_com As DbCommand
        Dim m_conexion As conexion
        m_conexion = New conexion()

        m_db = conexion.CrearBaseDatos(m_conexion.f_str_cadenaConexion())

        m_com = m_db.GetSqlStringCommand("reg_rep_categoria")
        m_com.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(m_com, "@p_id", DbType.Int32, p_id)

        Try
            m_reader = m_db.ExecuteReader(m_com)
            ' If no row comes back, every field keeps its default and no error is raised; a_int_id
            ' stays 0.
            If (m_reader.Read()) Then
                ' A NULL column leaves the field at its default. The a_ and m_ copies then still
                ' match, so the update skips that column.
                If (m_reader("id").GetType().ToString() <> "System.DBNull") Then
                    ' The reader's Object value is converted implicitly at runtime. A value that
                    ' cannot convert throws and is rewrapped below.
                    a_int_id = m_reader("id")
                    m_int_id = a_int_id
                End If
                If (m_reader("uid").GetType().ToString() <> "System.DBNull") Then
                    m_str_uid = m_reader("uid")
                End If

                If (m_reader("eid").GetType().ToString() <> "System.DBNull") Then
                    m_str_eid = m_reader("eid")
                End If
                If (m_reader("active").GetType().ToString() <> "System.DBNull") Then
                    a_bol_active = m_reader("active")
                    m_bol_active = a_bol_active
                End If
                If (m_reader("categoria").GetType().ToString() <> "System.DBNull") Then
                    a_str_categoria = m_reader("categoria")
                    m_str_categoria = a_str_categoria
                End If
                If (m_reader("categoria_codigo").GetType().ToString() <> "System.DBNull") Then
                    a_str_categoria_codigo = m_reader("categoria_codigo")
                    m_str_categoria_codigo = a_str_categoria_codigo
                End If
                If (m_reader("id_categoria").GetType().ToString() <> "System.DBNull") Then
                    a_int_id_categoria = m_reader("id_categoria")
                    m_int_id_categoria = a_int_id_categoria
                End If
            End If
        Catch ex As Exception
            ' The Finally block repeats this close. Whichever runs second sees IsClosed True and
            ' skips it.
            If (m_reader IsNot Nothing) Then
                If (m_reader.IsClosed = False) Then
                    m_reader.Close()
                End If
            End If
            ' The new exception carries only the message text, prefixed with the class name.
            Throw New Exception(Me.[GetType]().Name + "- New   : " + ex.Message)
        Finally
            If (m_reader IsNot Nothing) Then
                If (m_reader.IsClosed = False) Then
                    m_reader.Close()
                End If
            End If
        End Try

    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim m_int_filas_afectadas As Integer
        Dim m_str_salida As String = ""
        Dim m_com As DbCommand

        m_com = m_db.GetSqlStringCommand("upd_rep_categoria")
        m_com.CommandType = CommandType.StoredProcedure


        m_db.AddInParameter(m_com, "@p_id", DbType.Int32, a_int_id)
        ' Each optional parameter is added only when the working value differs from the loaded
        ' snapshot.
        If (a_bol_active <> m_bol_active) Then
            m_db.AddInParameter(m_com, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If (a_str_categoria <> m_str_categoria) Then
            m_db.AddInParameter(m_com, "@p_categoria", DbType.String, a_str_categoria)
        End If
        If (a_str_categoria_codigo <> m_str_categoria_codigo) Then
            m_db.AddInParameter(m_com, "@p_categoria_codigo", DbType.String, a_str_categoria_codigo)
        End If
        If (a_int_id_categoria <> m_int_id_categoria) Then
            m_db.AddInParameter(m_com, "@p_id_categoria", DbType.Int32, a_int_id_categoria)
        End If
        m_db.AddInParameter(m_com, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' With a transaction the command enlists in it, and the caller still has to commit or roll
        ' it back.
        Try
            If (p_trn IsNot Nothing) Then
                ' The affected-row count is not checked. An update that matches no row still
                ' returns an empty string.
                m_int_filas_afectadas = m_db.ExecuteNonQuery(m_com, p_trn)
            Else
                m_int_filas_afectadas = m_db.ExecuteNonQuery(m_com)
            End If
        Catch ex As Exception
            m_str_salida = ex.Message
        End Try

        Return m_str_salida
    End Function

    ''' <summary>
    ''' Returns an empty string on success, "No se insertó el registro" when the procedure returns
    ''' no row, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the handle when it is missing, such as after deserialization or object
        ' construction without the constructors.
        If (m_db Is Nothing) Then
            Dim m_conexion As conexion
            m_conexion = New conexion()
            m_db = conexion.CrearBaseDatos(m_conexion.f_str_cadenaConexion())
        End If
        Dim m_reader As SqlDataReader = Nothing
        Dim m_str_salida As String

        Dim m_com As DbCommand
        m_com = m_db.GetSqlStringCommand("ins_rep_categoria")
        m_str_salida = ""
        ' These are stored before execution, so the getters return them even when the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        m_com.CommandType = CommandType.StoredProcedure


        m_db.AddInParameter(m_com, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(m_com, "@p_eid", DbType.String, m_str_eid)

        ' Unlike the update, every field is sent whatever its value. The active flag is not sent
        ' here.
        m_db.AddInParameter(m_com, "@p_categoria", DbType.String, a_str_categoria)
        m_db.AddInParameter(m_com, "@p_categoria_codigo", DbType.String, a_str_categoria_codigo)
        m_db.AddInParameter(m_com, "@p_id_categoria", DbType.Int32, a_int_id_categoria)
        m_db.AddInParameter(m_com, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(m_com, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                m_reader = m_db.ExecuteReader(m_com, p_trn)
            Else
                m_reader = m_db.ExecuteReader(m_com)
            End If

            If (m_reader.Read()) Then
                ' The procedure's first row must carry the new id. Only a_int_id receives it, and
                ' later updates and lookups target that row through a_int_id.
                a_int_id = m_reader("id")
            Else
                m_str_salida = "No se insertó el registro"
            End If
        Catch ex As Exception
            m_str_salida = ex.Message
        Finally
            If (m_reader IsNot Nothing) Then
                If (m_reader.IsClosed = False) Then
                    m_reader.Close()
                End If
            End If

        End Try

        Return m_str_salida
    End Function

    ''' <summary>
    ''' Sends a_bol_active as it is, without the change check f_strActualizar uses, and returns an
    ''' empty string or a prefixed error message.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim m_int_filas_afectadas As Integer
        Dim m_str_salida As String = ""
        Dim m_com As DbCommand

        m_com = m_db.GetSqlStringCommand("act_rep_categoria")
        m_com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_com, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(m_com, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(m_com, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If (p_trn IsNot Nothing) Then
                m_int_filas_afectadas = m_db.ExecuteNonQuery(m_com, p_trn)
            Else
                m_int_filas_afectadas = m_db.ExecuteNonQuery(m_com)
            End If
        Catch ex As Exception
            m_str_salida = Me.[GetType]().Name + " - f_strActivar : " + ex.Message
        End Try

        Return m_str_salida
    End Function

    ''' <summary>
    ''' Shared form that takes the id and flag as strings. Example: "12" and "0" deactivate record
    ''' 12, while any flag other than "0", including "" or "false", activates it.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim m_int_filas_afectadas As Integer
        Dim m_str_salida As String = ""
        Dim m_com As DbCommand
        Dim m_db As Database
        Dim m_conexion As conexion
        m_conexion = New conexion()
        m_db = conexion.CrearBaseDatos(m_conexion.f_str_cadenaConexion())
        m_com = m_db.GetSqlStringCommand("act_rep_categoria")
        m_com.CommandType = CommandType.StoredProcedure
        ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of being
        ' returned as a message.
        m_db.AddInParameter(m_com, "@p_id", DbType.Int32, CInt(p_int_id))
        m_db.AddInParameter(m_com, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        m_db.AddInParameter(m_com, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If (p_trn IsNot Nothing) Then
                m_int_filas_afectadas = m_db.ExecuteNonQuery(m_com, p_trn)
            Else
                m_int_filas_afectadas = m_db.ExecuteNonQuery(m_com)
            End If
        Catch ex As Exception
            m_str_salida = " - f_strActivarXID : " + ex.Message
        End Try

        Return m_str_salida
    End Function

    ''' <summary>
    ''' Each empty filter, order or fields string leaves its parameter off the command, so the
    ''' procedure's own default applies.
    ''' </summary>
    Public Shared Function f_dttrep_categorias(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim m_dtt_parametros As DataSet
        m_dtt_parametros = New DataSet()
        Dim m_com As DbCommand
        Dim m_db As Database
        Dim m_conexion As conexion
        m_conexion = New conexion()
        m_db = conexion.CrearBaseDatos(m_conexion.f_str_cadenaConexion())
        ' In Visual Basic a Nothing string equals "", so Nothing also selects the plain procedure.
        If p_str_eid = "" Then
            m_com = m_db.GetSqlStringCommand("sel_rep_categorias")
        Else
            m_com = m_db.GetSqlStringCommand("sel_rep_categorias_m")
            m_db.AddInParameter(m_com, "@p_eid", DbType.String, p_str_eid)
        End If
        m_com.CommandType = CommandType.StoredProcedure


        'p_str_filtro
        If p_str_filtro <> "" Then
            m_db.AddInParameter(m_com, "@p_filtro", DbType.String, p_str_filtro)
        End If
        'p_str_orden
        If p_str_orden <> "" Then
            m_db.AddInParameter(m_com, "@p_orden", DbType.String, p_str_orden)
        End If
        'p_str_campos
        If p_str_campos <> "" Then
            m_db.AddInParameter(m_com, "@p_campos", DbType.String, p_str_campos)
        End If

        Try

            m_dtt_parametros = m_db.ExecuteDataSet(m_com)
            ' Renaming the first result table gives callers a fixed table name whatever the
            ' procedure returns.
            m_dtt_parametros.Tables(0).TableName = "rep_categoria"
            Return m_dtt_parametros.Tables(0)
        Catch ex As Exception
            ' Only the message is kept, prefixed with the method name.
            Throw New Exception("f_dttrep_categorias : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid switch as the filtered select, but with no filter, order or fields parameters.
    ''' </summary>
    Public Shared Function f_dttListarep_categorias(ByVal p_str_eid As String) As DataTable
        Dim m_dtt_parametros As DataSet
        m_dtt_parametros = New DataSet()
        Dim m_com As DbCommand
        Dim m_db As Database
        Dim m_conexion As conexion
        m_conexion = New conexion()
        m_db = conexion.CrearBaseDatos(m_conexion.f_str_cadenaConexion())
        If p_str_eid = "" Then
            m_com = m_db.GetSqlStringCommand("lis_rep_categorias")
        Else
            m_com = m_db.GetSqlStringCommand("lis_rep_categorias_m")

            m_db.AddInParameter(m_com, "@p_eid", DbType.String, p_str_eid)
        End If
        m_com.CommandType = CommandType.StoredProcedure


        Try
            m_dtt_parametros = m_db.ExecuteDataSet(m_com)
            m_dtt_parametros.Tables(0).TableName = "rep_categoria"
            Return m_dtt_parametros.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListarep_categorias : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets a_str_categoria_aux only when the procedure returns exactly one table with exactly one
    ''' row. Otherwise the field keeps its previous value.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim m_dtt_datos As DataSet
        m_dtt_datos = New DataSet()
        Dim m_com As DbCommand

        m_com = m_db.GetSqlStringCommand("reg_rep_categoria_aux")

        m_com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_com, "@p_id", DbType.Int32, a_int_id)

        Try
            m_dtt_datos = m_db.ExecuteDataSet(m_com)
            If m_dtt_datos.Tables.Count = 1 Then
                If m_dtt_datos.Tables(0).Rows.Count = 1 Then
                    ' A NULL categoria fails the string conversion and is rewrapped as an
                    ' exception below.
                    a_str_categoria_aux = m_dtt_datos.Tables(0).Rows(0)("categoria")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.[GetType]().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    Public Function f_dtt_categorias(ByVal p_str_eid As String) As DataTable
        Dim m_dtt_datos As DataSet
        m_dtt_datos = New DataSet()
        Dim m_com As DbCommand
        If p_str_eid = "" Then
            m_com = m_db.GetSqlStringCommand("sel_rep_categoriasXcategoria")
        Else
            m_com = m_db.GetSqlStringCommand("sel_rep_categoriasXcategoria_m")

            m_db.AddInParameter(m_com, "@p_eid", DbType.String, p_str_eid)
        End If
        m_com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_com, "@p_id_categoria", DbType.Int32, a_int_id)
        Try
            m_dtt_datos = m_db.ExecuteDataSet(m_com)
            m_dtt_datos.Tables(0).TableName = "rep_categoria"
            Return m_dtt_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.[GetType]().Name + " - f_dttcategoria : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same binding and eid switch as f_dtt_categorias, but calls the report procedures.
    ''' </summary>
    Public Function f_dtt_reporte_categorias(ByVal p_str_eid As String) As DataTable
        Dim m_dtt_datos As DataSet
        m_dtt_datos = New DataSet()
        Dim m_com As DbCommand
        If p_str_eid = "" Then
            m_com = m_db.GetSqlStringCommand("sel_rep_reporte_categoriasXcategoria")
        Else
            m_com = m_db.GetSqlStringCommand("sel_rep_reporte_categoriasXcategoria_m")

            m_db.AddInParameter(m_com, "@p_eid", DbType.String, p_str_eid)
        End If
        m_com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_com, "@p_id_categoria", DbType.Int32, a_int_id)
        Try
            m_dtt_datos = m_db.ExecuteDataSet(m_com)
            m_dtt_datos.Tables(0).TableName = "rep_categoria"
            Return m_dtt_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.[GetType]().Name + " - f_dttreporte_categoria : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the same ins_rep_categoria_aux procedure with the same parameters as
    ''' f_strInsertar_rep_categoria_aux, and uses no instance field except m_db.
    ''' </summary>
    Public Function f_strActualizar_rep_categoria_aux(ByVal p_str_uid As String, ByVal p_str_categoria As String, ByVal p_str_categoria_codigo As String) As String
        Dim m_dtt_datos As DataSet
        m_dtt_datos = New DataSet()
        ' Assigning to the function name sets the return value. It starts as an empty string.
        f_strActualizar_rep_categoria_aux = ""
        Dim m_com As DbCommand
        m_com = m_db.GetSqlStringCommand("ins_rep_categoria_aux")
        m_com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_com, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_com, "@p_categoria", DbType.String, p_str_categoria)
        m_db.AddInParameter(m_com, "@p_categoria_codigo", DbType.String, p_str_categoria_codigo)
        Try
            m_dtt_datos = m_db.ExecuteDataSet(m_com)

            ' Reads v_count from the first row of the last result set and converts it to a string.
            ' Callers get either this count or error text from the Catch.
            f_strActualizar_rep_categoria_aux = m_dtt_datos.Tables(m_dtt_datos.Tables.Count - 1).Rows(0)("v_count")

            ' Only the success path disposes the DataSet. After an exception it is left to the
            ' garbage collector.
            m_dtt_datos.Dispose()
        Catch ex As Exception
            f_strActualizar_rep_categoria_aux = ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Returns v_count from the last result set, or the exception message, exactly as
    ''' f_strActualizar_rep_categoria_aux does.
    ''' </summary>
    Public Function f_strInsertar_rep_categoria_aux(ByVal p_str_uid As String, ByVal p_str_categoria As String, ByVal p_str_categoria_codigo As String) As String
        Dim m_dtt_datos As DataSet
        m_dtt_datos = New DataSet()
        f_strInsertar_rep_categoria_aux = ""
        Dim m_com As DbCommand
        m_com = m_db.GetSqlStringCommand("ins_rep_categoria_aux")
        m_com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(m_com, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(m_com, "@p_categoria", DbType.String, p_str_categoria)
        m_db.AddInParameter(m_com, "@p_categoria_codigo", DbType.String, p_str_categoria_codigo)
        Try
            m_dtt_datos = m_db.ExecuteDataSet(m_com)

            f_strInsertar_rep_categoria_aux = m_dtt_datos.Tables(m_dtt_datos.Tables.Count - 1).Rows(0)("v_count")

            m_dtt_datos.Dispose()
        Catch ex As Exception
            f_strInsertar_rep_categoria_aux = ex.Message
        End Try
    End Function
End Class
End Namespace
