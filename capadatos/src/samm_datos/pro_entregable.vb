' Moves one deliverable record between SQL Server stored procedures and in-memory fields, using an
' Enterprise Library Database built from the conexion connection string. The loading constructor
' fills the public a_ fields and copies each into its private m_ twin. Callers then edit a_ fields
' and call f_strActualizar, which sends only the columns that differ from their twins, or
' f_strInsertar, which sends every column and reads back the new id. Instance write methods report
' failure as a returned message string, which is empty on success, while the loading constructor
' and the table queries throw. Shared functions list rows or set the active flag without an
' instance, and each builds its own Database.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common

Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
''' <summary>
''' With this attribute every field is serialized except the one marked NonSerialized below.
''' </summary>
<System.Serializable()> _
Public Class pro_entregable

    ''' <summary>
    ''' Stays 0 until the loading constructor finds a row or f_strInsertar reads back an id;
    ''' f_strActualizar, f_strActivar, f_str_enlazarAuxiliares and
    ''' f_dtt_documento_proyecto_entregables all use it as the key.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_entregable As String = ""
    Public a_str_entregable_codigo As String = ""
    ''' <summary>
    ''' Nombre and Producto default to "0" here and in their m_ twins, so an untouched new instance
    ''' matches its snapshot and f_strActualizar would not send them.
    ''' </summary>
    Public a_str_Nombre As String = "0"
    Public a_str_Producto As String = "0"
    ''' <summary>
    ''' 1900-01-01 marks a date that has no value; the m_ twins use the same default, so an unset
    ''' date is never sent on update, but f_strInsertar sends it as is.
    ''' </summary>
    Public a_dat_fechaPlaneada As Date = New Date(1900, 1, 1)
    Public a_dat_fechaProyectada As Date = New Date(1900, 1, 1)
    Public a_dat_fechaReal As Date = New Date(1900, 1, 1)
    Public a_bol_esExterno As Boolean = True
    Public a_dbl_porcentajePlaneado As Double = 0
    Public a_int_valorPlaneado As Integer = 0
    Public a_dbl_porcentajeReal As Double = 0
    Public a_int_valorReal As Integer = 0

    ''' <summary>
    ''' The m_ fields are a snapshot of the values loaded from the database; the loading
    ''' constructor writes them and a successful f_strActualizar refreshes them. f_strActualizar
    ''' compares each one with its a_ field to decide what to send. Nothing here refreshes them
    ''' after an insert.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_entregable As String = ""
    Private m_str_entregable_codigo As String = ""
    Private m_str_Nombre As String = "0"
    Private m_str_Producto As String = "0"
    Private m_dat_fechaPlaneada As Date = New Date(1900, 1, 1)
    Private m_dat_fechaProyectada As Date = New Date(1900, 1, 1)
    Private m_dat_fechaReal As Date = New Date(1900, 1, 1)
    Private m_bol_esExterno As Boolean = True
    Private m_dbl_porcentajePlaneado As Double = 0
    Private m_int_valorPlaneado As Integer = 0
    Private m_dbl_porcentajeReal As Double = 0
    Private m_int_valorReal As Integer = 0
    ''' <summary>
    ''' uid and eid have no public a_ counterpart; only the loading constructor and f_strInsertar
    ''' write them, and callers read them through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The acting user's id; f_strInsertar passes it as both the creating and the modifying user,
    ''' and every other write passes it as the modifying user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' This field is excluded from serialization, so a deserialized instance has no Database.
    ''' f_strInsertar, f_strActualizar and f_strActivar recreate it before use.
    ''' </summary>
    <System.NonSerialized()> Private m_db As Database
    ''' <summary>
    ''' Read-only access to the private identifiers, which callers cannot set directly.
    ''' </summary>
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
    ''' Builds an empty instance for a new record: all fields keep their defaults and a_int_id is 0,
    ''' so the usual next step is setting a_ fields and calling f_strInsertar.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one record by id through reg_pro_entregable and reads only the first row; if no row
    ''' comes back, no error is raised and every field, including a_int_id, keeps its default.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim dtrPropiedades As SqlDataReader = Nothing
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("reg_pro_entregable")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, p_id)
        Try
            dtrPropiedades = m_db.ExecuteReader(dbcComando)
            If dtrPropiedades.Read Then
                ' Each column is tested for DBNull by its runtime type name; a null column leaves
                ' both the a_ field and its m_ twin at their defaults, so the pair still matches
                ' and an update skips that column.
                If dtrPropiedades("id").GetType.ToString() <> "System.DBNull" Then
                    a_int_id = dtrPropiedades("id")
                    m_int_id = a_int_id
                End If
                ' uid and eid are kept only in private fields and take no part in change
                ' detection.
                If dtrPropiedades("uid").GetType.ToString() <> "System.DBNull" Then
                    m_str_uid = dtrPropiedades("uid")
                End If
                If dtrPropiedades("eid").GetType.ToString() <> "System.DBNull" Then
                    m_str_eid = dtrPropiedades("eid")
                End If
                If dtrPropiedades("active").GetType.ToString() <> "System.DBNull" Then
                    a_bol_active = dtrPropiedades("active")
                    m_bol_active = a_bol_active
                End If
                If dtrPropiedades("entregable").GetType.ToString() <> "System.DBNull" Then
                    a_str_entregable = dtrPropiedades("entregable")
                    m_str_entregable = a_str_entregable
                End If
                If dtrPropiedades("entregable_codigo").GetType.ToString() <> "System.DBNull" Then
                    a_str_entregable_codigo = dtrPropiedades("entregable_codigo")
                    m_str_entregable_codigo = a_str_entregable_codigo
                End If
                If dtrPropiedades("Nombre").GetType.ToString() <> "System.DBNull" Then
                    a_str_Nombre = dtrPropiedades("Nombre")
                    m_str_Nombre = a_str_Nombre
                End If
                If dtrPropiedades("Producto").GetType.ToString() <> "System.DBNull" Then
                    a_str_Producto = dtrPropiedades("Producto")
                    m_str_Producto = a_str_Producto
                End If
                If dtrPropiedades("fechaPlaneada").GetType.ToString() <> "System.DBNull" Then
                    a_dat_fechaPlaneada = dtrPropiedades("fechaPlaneada")
                    m_dat_fechaPlaneada = a_dat_fechaPlaneada
                End If
                If dtrPropiedades("fechaProyectada").GetType.ToString() <> "System.DBNull" Then
                    a_dat_fechaProyectada = dtrPropiedades("fechaProyectada")
                    m_dat_fechaProyectada = a_dat_fechaProyectada
                End If
                If dtrPropiedades("fechaReal").GetType.ToString() <> "System.DBNull" Then
                    a_dat_fechaReal = dtrPropiedades("fechaReal")
                    m_dat_fechaReal = a_dat_fechaReal
                End If
                If dtrPropiedades("esExterno").GetType.ToString() <> "System.DBNull" Then
                    a_bol_esExterno = dtrPropiedades("esExterno")
                    m_bol_esExterno = a_bol_esExterno
                End If
                If dtrPropiedades("porcentajePlaneado").GetType.ToString() <> "System.DBNull" Then
                    a_dbl_porcentajePlaneado = dtrPropiedades("porcentajePlaneado")
                    m_dbl_porcentajePlaneado = a_dbl_porcentajePlaneado
                End If
                If dtrPropiedades("valorPlaneado").GetType.ToString() <> "System.DBNull" Then
                    a_int_valorPlaneado = dtrPropiedades("valorPlaneado")
                    m_int_valorPlaneado = a_int_valorPlaneado
                End If
                If dtrPropiedades("porcentajeReal").GetType.ToString() <> "System.DBNull" Then
                    a_dbl_porcentajeReal = dtrPropiedades("porcentajeReal")
                    m_dbl_porcentajeReal = a_dbl_porcentajeReal
                End If
                If dtrPropiedades("valorReal").GetType.ToString() <> "System.DBNull" Then
                    a_int_valorReal = dtrPropiedades("valorReal")
                    m_int_valorReal = a_int_valorReal
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before the exception is rethrown; the IsClosed test in Finally
            ' keeps it from being closed a second time.
            If Not (dtrPropiedades Is Nothing) Then
                If Not dtrPropiedades.IsClosed Then dtrPropiedades.Close()
            End If
            ' Only the message travels on, prefixed with the class name and "- New", so callers
            ' see a plain Exception whatever the original type was.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not (dtrPropiedades Is Nothing) Then
                If Not dtrPropiedades.IsClosed Then dtrPropiedades.Close()
            End If
        End Try
    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the Database after deserialization, because m_db is not serialized.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim intResultado As Integer
        Dim strResultado As String = ""
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("upd_pro_entregable")
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        ' Comparisons are exact, so any difference in a string, date or double, however small,
        ' adds that parameter.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_entregable <> m_str_entregable Then
            m_db.AddInParameter(dbcComando, "@p_entregable", DbType.String, a_str_entregable)
        End If
        If a_str_entregable_codigo <> m_str_entregable_codigo Then
            m_db.AddInParameter(dbcComando, "@p_entregable_codigo", DbType.String, a_str_entregable_codigo)
        End If
        If a_str_Nombre <> m_str_Nombre Then
            m_db.AddInParameter(dbcComando, "@p_Nombre", DbType.String, a_str_Nombre)
        End If
        If a_str_Producto <> m_str_Producto Then
            m_db.AddInParameter(dbcComando, "@p_Producto", DbType.String, a_str_Producto)
        End If
        If a_dat_fechaPlaneada <> m_dat_fechaPlaneada Then
            m_db.AddInParameter(dbcComando, "@p_fechaPlaneada", DbType.DateTime, a_dat_fechaPlaneada)
        End If
        If a_dat_fechaProyectada <> m_dat_fechaProyectada Then
            m_db.AddInParameter(dbcComando, "@p_fechaProyectada", DbType.DateTime, a_dat_fechaProyectada)
        End If
        If a_dat_fechaReal <> m_dat_fechaReal Then
            m_db.AddInParameter(dbcComando, "@p_fechaReal", DbType.DateTime, a_dat_fechaReal)
        End If
        If a_bol_esExterno <> m_bol_esExterno Then
            m_db.AddInParameter(dbcComando, "@p_esExterno", DbType.Boolean, a_bol_esExterno)
        End If
        If a_dbl_porcentajePlaneado <> m_dbl_porcentajePlaneado Then
            m_db.AddInParameter(dbcComando, "@p_porcentajePlaneado", DbType.Double, a_dbl_porcentajePlaneado)
        End If
        If a_int_valorPlaneado <> m_int_valorPlaneado Then
            m_db.AddInParameter(dbcComando, "@p_valorPlaneado", DbType.Int32, a_int_valorPlaneado)
        End If
        If a_dbl_porcentajeReal <> m_dbl_porcentajeReal Then
            m_db.AddInParameter(dbcComando, "@p_porcentajeReal", DbType.Double, a_dbl_porcentajeReal)
        End If
        If a_int_valorReal <> m_int_valorReal Then
            m_db.AddInParameter(dbcComando, "@p_valorReal", DbType.Int32, a_int_valorReal)
        End If
        ' The modifying user is sent on every update, even when no column changed.
        m_db.AddInParameter(dbcComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the command joins it, and commit or rollback stay with the
            ' caller.
            If Not p_trn Is Nothing Then
                ' The affected-row count is stored but never examined; success means only that no
                ' exception was raised, so an id that matches no row still returns "".
                intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbcComando)
            End If
            ' The snapshot moves forward only after the command succeeds; on failure the m_ fields
            ' are untouched, so a retry sends the same set of changes. m_int_id is not refreshed
            ' here.
            m_bol_active = a_bol_active
            m_str_entregable = a_str_entregable
            m_str_entregable_codigo = a_str_entregable_codigo
            m_str_Nombre = a_str_Nombre
            m_str_Producto = a_str_Producto
            m_dat_fechaPlaneada = a_dat_fechaPlaneada
            m_dat_fechaProyectada = a_dat_fechaProyectada
            m_dat_fechaReal = a_dat_fechaReal
            m_bol_esExterno = a_bol_esExterno
            m_dbl_porcentajePlaneado = a_dbl_porcentajePlaneado
            m_int_valorPlaneado = a_int_valorPlaneado
            m_dbl_porcentajeReal = a_dbl_porcentajeReal
            m_int_valorReal = a_int_valorReal
        Catch ex As Exception
            ' Errors are returned, not thrown; callers must treat any non-empty string as failure.
            strResultado = ex.Message
        End Try

        Return strResultado
    End Function

    ''' <summary>
    ''' Inserts through ins_pro_entregable, sending every column whatever the snapshot holds, and
    ''' stores the id from the first returned row in a_int_id. a_bol_active is not among the
    ''' parameters sent.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dtrPropiedades As SqlDataReader = Nothing
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("ins_pro_entregable")
        Dim strResultado As String = ""
        ' uid and eid are stored before the command runs, so they stay set even when the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbcComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbcComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(dbcComando, "@p_entregable", DbType.String, a_str_entregable)
        m_db.AddInParameter(dbcComando, "@p_entregable_codigo", DbType.String, a_str_entregable_codigo)
        m_db.AddInParameter(dbcComando, "@p_Nombre", DbType.String, a_str_Nombre)
        m_db.AddInParameter(dbcComando, "@p_Producto", DbType.String, a_str_Producto)
        m_db.AddInParameter(dbcComando, "@p_fechaPlaneada", DbType.DateTime, a_dat_fechaPlaneada)
        m_db.AddInParameter(dbcComando, "@p_fechaProyectada", DbType.DateTime, a_dat_fechaProyectada)
        m_db.AddInParameter(dbcComando, "@p_fechaReal", DbType.DateTime, a_dat_fechaReal)
        m_db.AddInParameter(dbcComando, "@p_esExterno", DbType.Boolean, a_bol_esExterno)
        m_db.AddInParameter(dbcComando, "@p_porcentajePlaneado", DbType.Double, a_dbl_porcentajePlaneado)
        m_db.AddInParameter(dbcComando, "@p_valorPlaneado", DbType.Int32, a_int_valorPlaneado)
        m_db.AddInParameter(dbcComando, "@p_porcentajeReal", DbType.Double, a_dbl_porcentajeReal)
        m_db.AddInParameter(dbcComando, "@p_valorReal", DbType.Int32, a_int_valorReal)
        ' The same user id fills both the creating and the modifying user.
        m_db.AddInParameter(dbcComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If Not p_trn Is Nothing Then
                dtrPropiedades = m_db.ExecuteReader(dbcComando, p_trn)
            Else
                dtrPropiedades = m_db.ExecuteReader(dbcComando)
            End If
            ' The procedure must return a row with an id column; with no row, the Spanish message
            ' "record was not inserted" is returned and a_int_id keeps its prior value.
            If dtrPropiedades.Read Then
                a_int_id = dtrPropiedades("id")
            Else
                strResultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            ' A failed insert returns the exception message and leaves a_int_id unchanged.
            strResultado = ex.Message
        Finally
            ' The reader is closed on every path, whether the insert succeeded, returned no row or
            ' threw.
            If Not (dtrPropiedades Is Nothing) Then
                If Not dtrPropiedades.IsClosed Then
                    dtrPropiedades.Close()
                End If
            End If
        End Try

        Return strResultado
    End Function

    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim intResultado As Integer
        Dim strResultado As String = ""
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("act_pro_entregable")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            ' Failures are returned prefixed with the class name and method, and are not thrown.
            strResultado = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return strResultado
    End Function

    ''' <summary>
    ''' Sets the active flag for a record given by id without loading it; both id and flag arrive as
    ''' strings, and p_trn may be Nothing to run outside a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim intResultado As Integer
        Dim strResultado As String = ""
        ' A local Database that shares only its name with the instance field; a new one is built
        ' on every call.
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("act_pro_entregable")
        dbcComando.CommandType = CommandType.StoredProcedure
        ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of coming
        ' back as a message.
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the string "0" gives False; "1", "" or any other text gives True.
        m_db.AddInParameter(dbcComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(dbcComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If Not p_trn Is Nothing Then
                intResultado = m_db.ExecuteNonQuery(dbcComando, p_trn)
            Else
                intResultado = m_db.ExecuteNonQuery(dbcComando)
            End If
        Catch ex As Exception
            strResultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return strResultado
    End Function

    Public Shared Function f_dttpro_entregables(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dtsDatos As DataSet = New DataSet
        Dim dbcComando As DbCommand

        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then 'consulta para todos
            dbcComando = m_db.GetSqlStringCommand("sel_pro_entregables")
        Else 'consulta para uno
            dbcComando = m_db.GetSqlStringCommand("sel_pro_entregables_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcComando.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then m_db.AddInParameter(dbcComando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(dbcComando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(dbcComando, "@p_campos", DbType.String, p_str_campos)
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcComando)
            ' The first result table is renamed "pro_entregable" before it is returned; any
            ' further tables in the data set are dropped.
            dtsDatos.Tables(0).TableName = "pro_entregable"
            Return dtsDatos.Tables(0)
        Catch ex As Exception
            ' Errors are wrapped and thrown with the function name as prefix, unlike the write
            ' methods, which return them.
            Throw New Exception("f_dttpro_entregables : " + ex.Message)
        End Try
    End Function

    Public Shared Function f_dttListapro_entregables(ByVal p_str_eid As String) As DataTable
        Dim dtsDatos As DataSet = New DataSet
        Dim dbcComando As DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then 'consulta para todos
            dbcComando = m_db.GetSqlStringCommand("lis_pro_entregables")
        Else 'consulta para uno
            dbcComando = m_db.GetSqlStringCommand("lis_pro_entregables_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If
        dbcComando.CommandType = CommandType.StoredProcedure
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcComando)
            dtsDatos.Tables(0).TableName = "pro_entregable"
            Return dtsDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListapro_entregables : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs reg_pro_entregable_aux for a_int_id through the instance Database, and only checks that
    ''' the result holds exactly one table with one row.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsObtener As DataSet = New DataSet
        Dim dbcComando As DbCommand = m_db.GetSqlStringCommand("reg_pro_entregable_aux")
        dbcComando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbcComando, "@p_id", DbType.Int32, a_int_id)
        Try
            dtsObtener = m_db.ExecuteDataSet(dbcComando)
            If dtsObtener.Tables.Count = 1 Then
                If dtsObtener.Tables(0).Rows.Count = 1 Then
                End If
            End If
        Catch ex As Exception
            ' Errors are thrown with the class and method name as prefix.
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    Public Function f_dtt_documento_proyecto_entregables(ByVal p_str_eid As String) As DataTable
        Dim dtsDatos As DataSet = New DataSet
        Dim dbcComando As DbCommand
        If p_str_eid = "" Then 'consulta para todos
            dbcComando = m_db.GetSqlStringCommand("sel_doc_documento.proyecto_entregablesXentregable")
        Else 'consulta para uno
            dbcComando = m_db.GetSqlStringCommand("sel_doc_documento.proyecto_entregablesXentregable_m")
            m_db.AddInParameter(dbcComando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbcComando.CommandType = CommandType.StoredProcedure

        ' @p_id_entregable is added after the optional @p_eid, so it is sent with both procedure
        ' variants.
        m_db.AddInParameter(dbcComando, "@p_id_entregable", DbType.Int32, a_int_id)
        Try
            dtsDatos = m_db.ExecuteDataSet(dbcComando)
            ' The table gets the same name, "pro_entregable", as the other queries return.
            dtsDatos.Tables(0).TableName = "pro_entregable"
            Return dtsDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttdocumento.proyecto_entregable : " + ex.Message)
        End Try
    End Function
End Class
End Namespace
