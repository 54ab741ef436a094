' Reads, inserts, updates and activates one commission record, and lists commission records, all
' through stored procedures run on an Enterprise Library Database built from the connection string
' that conexion supplies. A caller creates an empty object or loads one by id, edits the public
' fields, then calls f_strInsertar, f_strActualizar or f_strActivar. The loading constructor and a
' successful update keep the private copies equal to the public ones, so the next update sends
' only the columns edited since. Instance write methods report failure as a returned message, with
' an empty string meaning success, while the loading constructor and the shared list functions
' throw. The shared functions work without an instance, each opening its own Database.
Imports System
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
''' <summary>
''' Data access for one commission rule. The public a_ fields hold the values a caller edits. The
''' private m_ fields keep the values as read by the loading constructor. f_strActualizar compares
''' the two sets to decide which columns it sends. That constructor fills the m_ fields, and a
''' successful f_strActualizar refreshes them with the values it sent.
''' </summary>
<Serializable()> _
Public Class com_comision
    'Atributos públicos
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_comision As String = ""
    Public a_str_comision_codigo As String = ""
    Public a_dbl_descuentoMaximo As Double = 0
    Public a_dbl_descuentoMinimo As Double = 0
    Public a_int_id_cargo As Integer = 0
    ''' <summary>
    ''' The _aux strings are display texts filled only by f_str_enlazarAuxiliares; no write method
    ''' sends them, and the loading constructor leaves them empty.
    ''' </summary>
    Public a_str_cargo_aux As String = ""
    Public a_int_id_subTipoCatalogo As Integer = 0
    Public a_str_subTipoCatalogo_aux As String = ""
    Public a_bol_costear As Boolean = False
    Public a_int_nivelnegocio As Integer = 0
    Public a_dbl_porc_comision As Double = 0
    Public a_int_id_condicion As Integer = 0
    Public a_str_condicion_aux As String = ""
    Public a_int_id_opcionCondicion As Integer = 0
    Public a_str_opcionCondicion_aux As String = ""
    Public a_int_id_zona As Integer = 0
    Public a_str_zona_aux As String = ""
    'Atributos privados
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_comision As String = ""
    Private m_str_comision_codigo As String = ""
    Private m_dbl_descuentoMaximo As Double = 0
    Private m_dbl_descuentoMinimo As Double = 0
    Private m_int_id_cargo As Integer = 0
    Private m_str_cargo_aux As String = ""
    Private m_int_id_subTipoCatalogo As Integer = 0
    Private m_str_subTipoCatalogo_aux As String = ""
    Private m_bol_costear As Boolean = False
    Private m_int_nivelnegocio As Integer = 0
    Private m_dbl_porc_comision As Double = 0
    Private m_int_id_condicion As Integer = 0
    Private m_str_condicion_aux As String = ""
    Private m_int_id_opcionCondicion As Integer = 0
    Private m_str_opcionCondicion_aux As String = ""
    Private m_int_id_zona As Integer = 0
    Private m_str_zona_aux As String = ""
    ''' <summary>
    ''' uid and eid have no public field: only the loading constructor or f_strInsertar set them,
    ''' and callers read them through the two getters.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set once by either constructor and sent with every write as the modifying user;
    ''' f_strInsertar also sends it as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' The connection is not serialized, so m_db is Nothing after deserialization. f_strInsertar,
    ''' f_strActualizar, f_strActivar and the two _aux methods recreate it when it is missing.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    'Metodo para obtener el id del usuario que modifica
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function
    ''' <summary>
    ''' For a new record: a_ and m_ fields start with equal defaults, so f_strActualizar on this
    ''' object sends only the fields changed from those defaults.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' The Database is created here so instance methods can use m_db directly;
        ' f_str_enlazarAuxiliares relies on it being set.
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    'Constructor que obtine todos los valores de un registro a traves de un ID
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim drc_dataReader As SqlDataReader = Nothing
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_com_comision")
        dbc_comando.CommandType = Data.CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        ' The user id is stored before the query, so it is kept even when loading fails.
        m_db.AddInParameter(dbc_comando, "@p_id", Data.DbType.Int32, p_id)
        Try
            drc_dataReader = m_db.ExecuteReader(dbc_comando)
            ' When the procedure returns no row, nothing is assigned and no error is raised:
            ' a_int_id stays 0 and every field keeps its default.
            If drc_dataReader.Read Then
                ' A NULL column comes back as DBNull, whose type name is "System.DBNull", so the
                ' field is skipped; for example a NULL descuentoMinimo leaves both a_ and m_
                ' copies at 0.
                If drc_dataReader("id").GetType().ToString() <> "System.DBNull" Then
                    ' The Object from the reader is converted implicitly to the field's type. Each
                    ' public value is then copied to its private twin, which is what makes a later
                    ' f_strActualizar see no change.
                    a_int_id = drc_dataReader("id")
                    m_int_id = a_int_id
                End If
                If drc_dataReader("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = drc_dataReader("uid")
                End If
                If drc_dataReader("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = drc_dataReader("eid")
                End If
                If drc_dataReader("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = drc_dataReader("active")
                    m_bol_active = a_bol_active
                End If
                If drc_dataReader("comision").GetType().ToString() <> "System.DBNull" Then
                    a_str_comision = drc_dataReader("comision")
                    m_str_comision = a_str_comision
                End If
                If drc_dataReader("comision_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_comision_codigo = drc_dataReader("comision_codigo")
                    m_str_comision_codigo = a_str_comision_codigo
                End If
                If drc_dataReader("descuentoMaximo").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_descuentoMaximo = drc_dataReader("descuentoMaximo")
                    m_dbl_descuentoMaximo = a_dbl_descuentoMaximo
                End If
                If drc_dataReader("descuentoMinimo").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_descuentoMinimo = drc_dataReader("descuentoMinimo")
                    m_dbl_descuentoMinimo = a_dbl_descuentoMinimo
                End If
                If drc_dataReader("id_cargo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_cargo = drc_dataReader("id_cargo")
                    m_int_id_cargo = a_int_id_cargo
                End If
                If drc_dataReader("id_subTipoCatalogo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_subTipoCatalogo = drc_dataReader("id_subTipoCatalogo")
                    m_int_id_subTipoCatalogo = a_int_id_subTipoCatalogo
                End If
                If drc_dataReader("costear").GetType().ToString() <> "System.DBNull" Then
                    a_bol_costear = drc_dataReader("costear")
                    m_bol_costear = a_bol_costear
                End If
                If drc_dataReader("nivelnegocio").GetType().ToString() <> "System.DBNull" Then
                    a_int_nivelnegocio = drc_dataReader("nivelnegocio")
                    m_int_nivelnegocio = a_int_nivelnegocio
                End If
                If drc_dataReader("porc_comision").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_porc_comision = drc_dataReader("porc_comision")
                    m_dbl_porc_comision = a_dbl_porc_comision
                End If
                If drc_dataReader("id_condicion").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_condicion = drc_dataReader("id_condicion")
                    m_int_id_condicion = a_int_id_condicion
                End If
                If drc_dataReader("id_opcionCondicion").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_opcionCondicion = drc_dataReader("id_opcionCondicion")
                    m_int_id_opcionCondicion = a_int_id_opcionCondicion
                End If
                If drc_dataReader("id_zona").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_zona = drc_dataReader("id_zona")
                    m_int_id_zona = a_int_id_zona
                End If

            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing so the connection it holds is released. The
            ' new Exception carries only the class name and the original message, so the caller
            ' sees a plain Exception and not the original type.
            If drc_dataReader IsNot Nothing Then
                If drc_dataReader.IsClosed = False Then
                    drc_dataReader.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            ' Runs on success and after the catch; the IsClosed check keeps a reader closed in the
            ' catch from being closed twice.
            If drc_dataReader IsNot Nothing Then
                If drc_dataReader.IsClosed = False Then
                    drc_dataReader.Close()
                End If
            End If
        End Try
    End Sub
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim int_resultado_ejecucion As Integer
        Dim str_respuesta As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("upd_com_comision")
        dbc_comando.CommandType = Data.CommandType.StoredProcedure
        ' a_int_id is the row key; on an object never loaded or inserted it is 0.
        m_db.AddInParameter(dbc_comando, "@p_id", Data.DbType.Int32, a_int_id)
        ' Example: loaded with porc_comision 5 and changed to 7, with nothing else edited, the
        ' command carries only @p_id, @p_porc_comision and @p_id_usuario_Modifico.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(dbc_comando, "@p_active", Data.DbType.Boolean, a_bol_active)
        End If
        If a_str_comision <> m_str_comision Then
            m_db.AddInParameter(dbc_comando, "@p_comision", Data.DbType.String, a_str_comision)
        End If
        If a_str_comision_codigo <> m_str_comision_codigo Then
            m_db.AddInParameter(dbc_comando, "@p_comision_codigo", Data.DbType.String, a_str_comision_codigo)
        End If
        ' Doubles are compared exactly, so any difference, however small, causes the value to be
        ' sent.
        If a_dbl_descuentoMaximo <> m_dbl_descuentoMaximo Then
            m_db.AddInParameter(dbc_comando, "@p_descuentoMaximo", Data.DbType.Double, a_dbl_descuentoMaximo)
        End If
        If a_dbl_descuentoMinimo <> m_dbl_descuentoMinimo Then
            m_db.AddInParameter(dbc_comando, "@p_descuentoMinimo", Data.DbType.Double, a_dbl_descuentoMinimo)
        End If
        If a_int_id_cargo <> m_int_id_cargo Then
            m_db.AddInParameter(dbc_comando, "@p_id_cargo", Data.DbType.Int32, a_int_id_cargo)
        End If
        If a_int_id_subTipoCatalogo <> m_int_id_subTipoCatalogo Then
            m_db.AddInParameter(dbc_comando, "@p_id_subTipoCatalogo", Data.DbType.Int32, a_int_id_subTipoCatalogo)
        End If
        If a_bol_costear <> m_bol_costear Then
            m_db.AddInParameter(dbc_comando, "@p_costear", Data.DbType.Boolean, a_bol_costear)
        End If
        If a_int_nivelnegocio <> m_int_nivelnegocio Then
            m_db.AddInParameter(dbc_comando, "@p_nivelnegocio", Data.DbType.Int32, a_int_nivelnegocio)
        End If
        If a_dbl_porc_comision <> m_dbl_porc_comision Then
            m_db.AddInParameter(dbc_comando, "@p_porc_comision", Data.DbType.Double, a_dbl_porc_comision)
        End If
        If a_int_id_condicion <> m_int_id_condicion Then
            m_db.AddInParameter(dbc_comando, "@p_id_condicion", Data.DbType.Int32, a_int_id_condicion)
        End If
        If a_int_id_opcionCondicion <> m_int_id_opcionCondicion Then
            m_db.AddInParameter(dbc_comando, "@p_id_opcionCondicion", Data.DbType.Int32, a_int_id_opcionCondicion)
        End If
        If a_int_id_zona <> m_int_id_zona Then
            m_db.AddInParameter(dbc_comando, "@p_id_zona", Data.DbType.Int32, a_int_id_zona)
        End If
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_Modifico", Data.DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ' The affected-row count is stored but never examined, so a call whose id matches
                ' no row still returns an empty string.
                int_resultado_ejecucion = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                int_resultado_ejecucion = m_db.ExecuteNonQuery(dbc_comando)
            End If
            ' The private copies are refreshed only after the call returns. On an exception they
            ' stay old, so a retry sends the same changed columns again. A second call after
            ' success sends only the id and the user.
            m_bol_active = a_bol_active
            m_str_comision = a_str_comision
            m_str_comision_codigo = a_str_comision_codigo
            m_dbl_descuentoMaximo = a_dbl_descuentoMaximo
            m_dbl_descuentoMinimo = a_dbl_descuentoMinimo
            m_int_id_cargo = a_int_id_cargo
            m_int_id_subTipoCatalogo = a_int_id_subTipoCatalogo
            m_bol_costear = a_bol_costear
            m_int_nivelnegocio = a_int_nivelnegocio
            m_dbl_porc_comision = a_dbl_porc_comision
            m_int_id_condicion = a_int_id_condicion
            m_int_id_opcionCondicion = a_int_id_opcionCondicion
            m_int_id_zona = a_int_id_zona
        Catch ex As Exception
            ' The message is returned, not thrown, so callers must test for a non-empty result.
            str_respuesta = ex.Message
        End Try
        Return str_respuesta
    End Function
    ''' <summary>
    ''' Inserts the record with every editable field and reads the new id back into a_int_id. uid
    ''' and eid come from the caller. Returns "" on success, a fixed Spanish message when no row
    ''' comes back, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim drc_dataReader As SqlDataReader = Nothing
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_com_comision")
        Dim str_respuesta As String = ""
        ' uid and eid are stored before the call, so they keep the new values even if the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbc_comando.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", Data.DbType.String, m_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_eid", Data.DbType.String, m_str_eid)
            ' Every editable field is sent whether changed or not; a_bol_active is not a parameter
            ' here.
            m_db.AddInParameter(dbc_comando, "@p_comision", Data.DbType.String, a_str_comision)
            m_db.AddInParameter(dbc_comando, "@p_comision_codigo", Data.DbType.String, a_str_comision_codigo)
            m_db.AddInParameter(dbc_comando, "@p_descuentoMaximo", Data.DbType.Double, a_dbl_descuentoMaximo)
            m_db.AddInParameter(dbc_comando, "@p_descuentoMinimo", Data.DbType.Double, a_dbl_descuentoMinimo)
            m_db.AddInParameter(dbc_comando, "@p_id_cargo", Data.DbType.Int32, a_int_id_cargo)
            m_db.AddInParameter(dbc_comando, "@p_id_subTipoCatalogo", Data.DbType.Int32, a_int_id_subTipoCatalogo)
            m_db.AddInParameter(dbc_comando, "@p_costear", Data.DbType.Boolean, a_bol_costear)
            m_db.AddInParameter(dbc_comando, "@p_nivelnegocio", Data.DbType.Int32, a_int_nivelnegocio)
            m_db.AddInParameter(dbc_comando, "@p_porc_comision", Data.DbType.Double, a_dbl_porc_comision)
            m_db.AddInParameter(dbc_comando, "@p_id_condicion", Data.DbType.Int32, a_int_id_condicion)
            m_db.AddInParameter(dbc_comando, "@p_id_opcionCondicion", Data.DbType.Int32, a_int_id_opcionCondicion)
            m_db.AddInParameter(dbc_comando, "@p_id_zona", Data.DbType.Int32, a_int_id_zona)
        ' The same user id fills both the creating and the modifying user.
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_creo", Data.DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", Data.DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                drc_dataReader = m_db.ExecuteReader(dbc_comando, p_trn)
            Else
                drc_dataReader = m_db.ExecuteReader(dbc_comando)
            End If
            ' The id comes from the first row of the procedure's result. The m_ copies are not
            ' refreshed here, so a later f_strActualizar on this object sends each field that
            ' differs from its initial default.
            If drc_dataReader.Read Then
                a_int_id = drc_dataReader("id")
            Else
                str_respuesta = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_respuesta = ex.Message
        Finally

            If drc_dataReader IsNot Nothing Then
                If drc_dataReader.IsClosed = False Then
                    drc_dataReader.Close()
                End If
            End If
        End Try
        Return str_respuesta
    End Function
    ''' <summary>
    ''' Writes only a_bol_active for row a_int_id, together with the user id. Returns "" or the
    ''' exception message prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim int_resultado_ejecucion As Integer
        Dim str_respuesta As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("act_com_comision")
        dbc_comando.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", Data.DbType.Int32, a_int_id)
        ' Sent unconditionally, but m_bol_active is not updated, so a later f_strActualizar sends
        ' @p_active again when it differs from the loaded value.
        m_db.AddInParameter(dbc_comando, "@p_active", Data.DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", Data.DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                int_resultado_ejecucion = m_db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                int_resultado_ejecucion = m_db.ExecuteNonQuery(dbc_comando)
            End If
        Catch ex As Exception
            str_respuesta = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try
        Return str_respuesta
    End Function
    ''' <summary>
    ''' Shared counterpart of f_strActivar that takes the id and flag as strings. It builds its own
    ''' Database and does not touch any instance.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim int_resultado_ejecucion As Integer
        Dim str_respuesta As String = ""
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        Dim dbc_comando As DbCommand = db.GetSqlStringCommand("act_com_comision")
        dbc_comando.CommandType = Data.CommandType.StoredProcedure
        ' CInt runs before the Try, so a non-numeric id throws to the caller rather than coming
        ' back as a message.
        db.AddInParameter(dbc_comando, "@p_id", Data.DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" gives False; "1", "" and "false" all give True.
        db.AddInParameter(dbc_comando, "@p_active", Data.DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", Data.DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                int_resultado_ejecucion = db.ExecuteNonQuery(dbc_comando, p_trn)
            Else
                int_resultado_ejecucion = db.ExecuteNonQuery(dbc_comando)
            End If
        Catch ex As Exception
            str_respuesta = " - f_strActivarXID : " & ex.Message
        End Try
        Return str_respuesta
    End Function
    ''' <summary>
    ''' Returns the first table of a filtered listing, renamed "com_comision". Errors are thrown
    ''' with the function name prefixed.
    ''' </summary>
    Public Shared Function f_dttcom_comisiones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dts_datos As New DataSet
        Dim dbc_comando As DbCommand
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        ' An empty eid selects the general procedure; any other value selects the _m variant and
        ' passes eid. In VB, Nothing compares equal to "", so Nothing takes the general branch.
        If p_str_eid = "" Then
            dbc_comando = db.GetSqlStringCommand("sel_com_comisiones")
        Else
            dbc_comando = db.GetSqlStringCommand("sel_com_comisiones_m")
            db.AddInParameter(dbc_comando, "@p_eid", Data.DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = Data.CommandType.StoredProcedure
        ' Empty filter, order or field-list strings are left out of the call entirely rather than
        ' sent as empty values.
        If p_str_filtro <> "" Then
            db.AddInParameter(dbc_comando, "@p_filtro", Data.DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(dbc_comando, "@p_orden", Data.DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(dbc_comando, "@p_campos", Data.DbType.String, p_str_campos)
        End If
        Try
            dts_datos = db.ExecuteDataSet(dbc_comando)
            ' If the procedure returns no table, Tables(0) throws and the catch rewraps the error.
            dts_datos.Tables(0).TableName = "com_comision"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcom_comisiones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same eid branching as f_dttcom_comisiones, with no filter, order or field-list parameters;
    ''' returns the first table renamed "com_comision".
    ''' </summary>
    Public Shared Function f_dttListacom_comisiones(ByVal p_str_eid As String) As DataTable
        Dim dts_datos As New DataSet
        Dim dbc_comando As DbCommand
        Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbc_comando = db.GetSqlStringCommand("lis_com_comisiones")
        Else
            dbc_comando = db.GetSqlStringCommand("lis_com_comisiones_m")
            db.AddInParameter(dbc_comando, "@p_eid", Data.DbType.String, p_str_eid)
        End If
        dbc_comando.CommandType = Data.CommandType.StoredProcedure
        Try
            dts_datos = db.ExecuteDataSet(dbc_comando)
            dts_datos.Tables(0).TableName = "com_comision"
            Return dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacom_comisiones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Loads display texts for the record's related items by a_int_id. Unlike the write methods it
    ''' uses m_db without recreating it.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dts_datos As New DataSet
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_com_comision_aux")
        dbc_comando.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_id", Data.DbType.Int32, a_int_id)
        Try
            dts_datos = m_db.ExecuteDataSet(dbc_comando)
            ' The texts are assigned only when there is exactly one table with exactly one row;
            ' otherwise the _aux fields keep their previous values and no error is raised.
            If dts_datos.Tables.Count = 1 Then
                If dts_datos.Tables(0).Rows.Count = 1 Then
                    a_str_cargo_aux = dts_datos.Tables(0).Rows(0).Item("cargo")
                    a_str_subTipoCatalogo_aux = dts_datos.Tables(0).Rows(0).Item("subTipoCatalogo")
                    a_str_condicion_aux = dts_datos.Tables(0).Rows(0).Item("condicion")
                    a_str_opcionCondicion_aux = dts_datos.Tables(0).Rows(0).Item("opcionCondicion")
                    a_str_zona_aux = dts_datos.Tables(0).Rows(0).Item("zona")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Passes a uid and the text and code pairs of the related items to the procedure, then returns
    ''' the v_count value as a string, or the exception message.
    ''' </summary>
    Public Function f_strActualizar_com_comision_aux(ByVal p_str_uid As String, ByVal p_str_comision As String, ByVal p_str_comision_codigo As String, ByVal p_str_comision_cargo_cargo As String, ByVal p_str_comision_cargo_cargo_codigo As String, ByVal p_str_comision_subtipoCatalogo_subtipoCatalogo As String, ByVal p_str_comision_subtipoCatalogo_subtipoCatalogo_codigo As String, ByVal p_str_comision_condicion_condicion As String, ByVal p_str_comision_condicion_condicion_codigo As String, ByVal p_str_comision_opcionCondicion_opcionCondicion As String, ByVal p_str_comision_opcionCondicion_opcionCondicion_codigo As String, ByVal p_str_comision_zona_zona As String, ByVal p_str_comision_zona_zona_codigo As String) As String
        Dim dts_datos As New DataSet
        Dim str_respuesta As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_com_comision_aux")
        dbc_comando.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", Data.DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_comision", Data.DbType.String, p_str_comision)
        m_db.AddInParameter(dbc_comando, "@p_comision_codigo", Data.DbType.String, p_str_comision_codigo)
        m_db.AddInParameter(dbc_comando, "@p_comision_cargo_cargo", Data.DbType.String, p_str_comision_cargo_cargo)
        m_db.AddInParameter(dbc_comando, "@p_comision_cargo_cargo_codigo", Data.DbType.String, p_str_comision_cargo_cargo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_comision_subtipoCatalogo_subtipoCatalogo", Data.DbType.String, p_str_comision_subtipoCatalogo_subtipoCatalogo)
        m_db.AddInParameter(dbc_comando, "@p_comision_subtipoCatalogo_subtipoCatalogo_codigo", Data.DbType.String, p_str_comision_subtipoCatalogo_subtipoCatalogo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_comision_condicion_condicion", Data.DbType.String, p_str_comision_condicion_condicion)
        m_db.AddInParameter(dbc_comando, "@p_comision_condicion_condicion_codigo", Data.DbType.String, p_str_comision_condicion_condicion_codigo)
        m_db.AddInParameter(dbc_comando, "@p_comision_opcionCondicion_opcionCondicion", Data.DbType.String, p_str_comision_opcionCondicion_opcionCondicion)
        m_db.AddInParameter(dbc_comando, "@p_comision_opcionCondicion_opcionCondicion_codigo", Data.DbType.String, p_str_comision_opcionCondicion_opcionCondicion_codigo)
        m_db.AddInParameter(dbc_comando, "@p_comision_zona_zona", Data.DbType.String, p_str_comision_zona_zona)
        m_db.AddInParameter(dbc_comando, "@p_comision_zona_zona_codigo", Data.DbType.String, p_str_comision_zona_zona_codigo)
        Try
            dts_datos = m_db.ExecuteDataSet(dbc_comando)
            ' v_count is read from the first row of the last table returned. An empty result makes
            ' Rows(0) throw, and the catch returns that message, so callers cannot tell a count
            ' from an error by type alone.
            str_respuesta = dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            ' Dispose is reached only on success; on an exception the DataSet is left for the
            ' garbage collector.
            dts_datos.Dispose()
        Catch ex As Exception
            str_respuesta = ex.Message
        End Try
        Return str_respuesta
    End Function
    ''' <summary>
    ''' Same signature and command as f_strActualizar_com_comision_aux: it calls the same procedure
    ''' with the same parameters and returns v_count or the exception message.
    ''' </summary>
    Public Function f_strInsertar_com_comision_aux(ByVal p_str_uid As String, ByVal p_str_comision As String, ByVal p_str_comision_codigo As String, ByVal p_str_comision_cargo_cargo As String, ByVal p_str_comision_cargo_cargo_codigo As String, ByVal p_str_comision_subtipoCatalogo_subtipoCatalogo As String, ByVal p_str_comision_subtipoCatalogo_subtipoCatalogo_codigo As String, ByVal p_str_comision_condicion_condicion As String, ByVal p_str_comision_condicion_condicion_codigo As String, ByVal p_str_comision_opcionCondicion_opcionCondicion As String, ByVal p_str_comision_opcionCondicion_opcionCondicion_codigo As String, ByVal p_str_comision_zona_zona As String, ByVal p_str_comision_zona_zona_codigo As String) As String
        Dim dts_datos As New DataSet
        Dim str_respuesta As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
        End If
        Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_com_comision_aux")
        dbc_comando.CommandType = Data.CommandType.StoredProcedure
        m_db.AddInParameter(dbc_comando, "@p_uid", Data.DbType.String, p_str_uid)
        m_db.AddInParameter(dbc_comando, "@p_comision", Data.DbType.String, p_str_comision)
        m_db.AddInParameter(dbc_comando, "@p_comision_codigo", Data.DbType.String, p_str_comision_codigo)
        m_db.AddInParameter(dbc_comando, "@p_comision_cargo_cargo", Data.DbType.String, p_str_comision_cargo_cargo)
        m_db.AddInParameter(dbc_comando, "@p_comision_cargo_cargo_codigo", Data.DbType.String, p_str_comision_cargo_cargo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_comision_subtipoCatalogo_subtipoCatalogo", Data.DbType.String, p_str_comision_subtipoCatalogo_subtipoCatalogo)
        m_db.AddInParameter(dbc_comando, "@p_comision_subtipoCatalogo_subtipoCatalogo_codigo", Data.DbType.String, p_str_comision_subtipoCatalogo_subtipoCatalogo_codigo)
        m_db.AddInParameter(dbc_comando, "@p_comision_condicion_condicion", Data.DbType.String, p_str_comision_condicion_condicion)
        m_db.AddInParameter(dbc_comando, "@p_comision_condicion_condicion_codigo", Data.DbType.String, p_str_comision_condicion_condicion_codigo)
        m_db.AddInParameter(dbc_comando, "@p_comision_opcionCondicion_opcionCondicion", Data.DbType.String, p_str_comision_opcionCondicion_opcionCondicion)
        m_db.AddInParameter(dbc_comando, "@p_comision_opcionCondicion_opcionCondicion_codigo", Data.DbType.String, p_str_comision_opcionCondicion_opcionCondicion_codigo)
        m_db.AddInParameter(dbc_comando, "@p_comision_zona_zona", Data.DbType.String, p_str_comision_zona_zona)
        m_db.AddInParameter(dbc_comando, "@p_comision_zona_zona_codigo", Data.DbType.String, p_str_comision_zona_zona_codigo)
        Try
            dts_datos = m_db.ExecuteDataSet(dbc_comando)
            ' Same rule as the other _aux method: the count comes from the first row of the last
            ' table, and an empty result returns an error message instead.
            str_respuesta = dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            dts_datos.Dispose()
        Catch ex As Exception
            str_respuesta = ex.Message
        End Try
        Return str_respuesta
    End Function
End Class
End Namespace
