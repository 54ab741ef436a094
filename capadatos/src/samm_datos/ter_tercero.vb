REM CLASE             : ter_tercero.vb
REM NAMESPACE         : capadatos.samm_datos
REM ===================================================================================================

REM Importes de Espacios de Nombre
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Math
Imports System.Data.Common

Namespace capadatos.samm_datos

<System.Serializable()> _
Public Class ter_tercero

REM ===================================================================================================
REM ATRIBUTOS
    REM ===================================================================================================

    Public a_int_id As Integer
    ''' <summary>
    ''' The public a_ fields are the working values. Both constructors seed them with defaults, the
    ''' loading constructor copies each non-null column into them, and f_strInsertar,
    ''' f_strActualizar and f_strActivar read them to build parameters. a_int_id names the row for
    ''' every per-tercero query; only the loading constructor and a successful f_strInsertar set it
    ''' to a real id.
    ''' </summary>
    Public a_bol_active As Boolean
    Public a_str_tercero As String
    Public a_str_tercero_codigo As String
    Public a_str_tercero_nit As String
    Public a_str_direccion As String
    Public a_str_contacto As String
    Public a_str_telefono As String
    Public a_str_fax As String
    Public a_str_email As String
    Public a_str_website As String
    Public a_str_representante As String
    Public a_str_notas As String
    Public a_str_tercero_nombreCorto As String
    ''' <summary>
    ''' Both constructors start esCliente as True while the other role flags, esProspecto included,
    ''' start False. A new record inserted without touching the flags is therefore stored as a
    ''' client only.
    ''' </summary>
    Public a_bol_esCliente As Boolean
    Public a_bol_esProveedor As Boolean
    Public a_bol_esTransportador As Boolean
    Public a_bol_esFabricante As Boolean
    Public a_bol_esEmpresaPropia As Boolean
    Public a_str_clasificacion As String
    Public a_int_id_zona As Integer
    ''' <summary>
    ''' The _aux strings (zona, estadoTercero, naturalezaTercero, formaPago) are display texts that
    ''' only f_str_enlazarAuxiliares fills. No insert or update sends them, and the loading
    ''' constructor leaves them empty.
    ''' </summary>
    Public a_str_zona_aux As String
    Public a_int_id_estadoTercero As Integer
    Public a_str_estadoTercero_aux As String
    Public a_int_id_naturalezaTercero As Integer
    Public a_str_naturalezaTercero_aux As String
    Public a_bol_esProspecto As Boolean
    Public a_int_id_formaPago As Integer
    Public a_str_formaPago_aux As String
    Public a_int_tiempoEntrega As Integer

    ''' <summary>
    ''' The m_ column fields are the snapshot that f_strActualizar compares against. Only the
    ''' constructors write them, so after a successful update they still hold the loaded values, and
    ''' a second f_strActualizar call resends the same changed columns.
    ''' </summary>
    Private m_int_id As Integer
    Private m_bol_active As Boolean
    Private m_str_tercero As String
    Private m_str_tercero_codigo As String
    Private m_str_tercero_nit As String
    Private m_str_direccion As String
    Private m_str_contacto As String
    Private m_str_telefono As String
    Private m_str_fax As String
    Private m_str_email As String
    Private m_str_website As String
    Private m_str_representante As String
    Private m_str_notas As String
    Private m_str_tercero_nombreCorto As String
    Private m_bol_esCliente As Boolean
    Private m_bol_esProveedor As Boolean
    Private m_bol_esTransportador As Boolean
    Private m_bol_esFabricante As Boolean
    Private m_bol_esEmpresaPropia As Boolean
    Private m_str_clasificacion As String
    Private m_int_id_zona As Integer
    Private m_str_zona_aux As String
    Private m_int_id_estadoTercero As Integer
    Private m_str_estadoTercero_aux As String
    Private m_int_id_naturalezaTercero As Integer
    Private m_str_naturalezaTercero_aux As String
    Private m_bol_esProspecto As Boolean
    Private m_int_id_formaPago As Integer
    Private m_str_formaPago_aux As String
    Private m_int_tiempoEntrega As Integer

    Private m_str_uid As String
    ''' <summary>
    ''' Holds the eid column after loading, or the eid passed to f_strInsertar. The per-tercero
    ''' queries take their eid as an argument instead of reading this field.
    ''' </summary>
    Private m_str_eid As String

    ''' <summary>
    ''' The user id given to either constructor. f_strInsertar sends it as both creator and
    ''' modifier, and f_strActualizar and f_strActivar send it as modifier.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer


    ''' <summary>
    ''' Left out of serialization, so a deserialized instance holds Nothing here. Only f_strInsertar
    ''' and f_strActualizar recreate it before use; the other instance methods call m_db directly.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database

REM ===================================================================================================
REM METODOS
    REM ===================================================================================================

    REM ===================================================================================================
    Public Shared Function f_dtt_resumenFabricante(ByVal p_int_idTercero As Integer, ByVal p_str_eid As String) As DataTable
        ' Runs the fabricante summary procedure for one tercero and folds every result set it
        ' returns into a single table through f_dtt_combinarTablas. Only the message of a failure
        ' is kept: the rethrown Exception carries the method name as prefix and has no
        ' InnerException.
        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        Dim l_dbs_basedatos As Database
        Dim l_cnx_conexion As New conexion
        l_dbs_basedatos = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        ' VB string equality treats Nothing as equal to "", so a Nothing eid also takes the plain
        ' procedure here. Any other value, even whitespace, selects the _m variant.
        If p_str_eid = "" Then
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("a_sel_ter_resumenTerceroFabricante")
        Else
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("a_sel_ter_resumenTerceroFabricante_m")
            l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        ' GetSqlStringCommand creates a text command. Switching it to StoredProcedure makes the
        ' text run as a procedure name, with the parameters added before and after this point
        ' bound by name.
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_tercero", DbType.Int32, p_int_idTercero)
        Try
            ' Errors from the procedure call and from merging the result sets land in the same
            ' handler, so a column type clash inside f_dtt_combinarTablas is also reported with
            ' this method's prefix.
            l_dts_terceros = l_dbs_basedatos.ExecuteDataSet(l_dbc_comando)
            Return f_dtt_combinarTablas(l_dts_terceros)
        Catch ex As Exception
            Throw New Exception("f_dtt_resumenFabricante : " & ex.Message)
        End Try
    End Function
    REM ===================================================================================================
    Public Shared Function f_dtt_resumenCliente(ByVal p_int_idTercero As Integer, ByVal p_int_mesesAnteriores As Integer, ByVal p_str_eid As String) As DataTable
        ' Same shape as the fabricante summary, plus two date bounds computed from the local clock
        ' at call time, so the period moves with each call.
        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        Dim l_dbs_basedatos As Database
        Dim l_cnx_conexion As New conexion
        l_dbs_basedatos = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("a_sel_ter_resumenTerceroCliente")
        Else
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("a_sel_ter_resumenTerceroCliente_m")
            l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_tercero", DbType.Int32, p_int_idTercero)
        ' @p_meses is now minus p_int_mesesAnteriores months. For example, 6 gives the same time
        ' of day six months earlier, 0 gives the current instant, and a negative value gives a
        ' future date. When the current day does not exist in the target month, AddMonths moves it
        ' back to that month's last day, so the 31st becomes the 30th or an earlier day.
        l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_meses", DbType.DateTime, Now().AddMonths(-p_int_mesesAnteriores))
        ' @p_mes is always one month before now, whatever p_int_mesesAnteriores is. Both values
        ' use Now, the local time of the machine running this code, not UTC.
        l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_mes", DbType.DateTime, Now().AddMonths(-1))
        Try
            l_dts_terceros = l_dbs_basedatos.ExecuteDataSet(l_dbc_comando)
            Return f_dtt_combinarTablas(l_dts_terceros)
        Catch ex As Exception
            Throw New Exception("f_dtt_resumenCliente : " & ex.Message)
        End Try
    End Function
    REM ===================================================================================================
    Public Shared Function f_dtt_resumenProveedor(ByVal p_int_idTercero As Integer, ByVal p_str_eid As String) As DataTable
        ' Proveedor summary: it takes no configurable window, only the fixed one-month bound. The
        ' result sets are combined exactly as in the other summaries.
        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        Dim l_dbs_basedatos As Database
        Dim l_cnx_conexion As New conexion
        l_dbs_basedatos = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("a_sel_ter_resumenTerceroProveedor")
        Else
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("a_sel_ter_resumenTerceroProveedor_m")
            l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_tercero", DbType.Int32, p_int_idTercero)
        ' This is the same one-month-back value that f_dtt_resumenCliente sends as @p_mes,
        ' computed again here from Now.
        l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_mes", DbType.DateTime, Now().AddMonths(-1))
        Try
            l_dts_terceros = l_dbs_basedatos.ExecuteDataSet(l_dbc_comando)
            Return f_dtt_combinarTablas(l_dts_terceros)
        Catch ex As Exception
            Throw New Exception("f_dtt_resumenProveedor : " & ex.Message)
        End Try
    End Function
    REM ===================================================================================================
    Public Shared Function f_dtt_resumenProspecto(ByVal p_int_idTercero As Integer, ByVal p_str_eid As String) As DataTable
        ' Prospecto summary: like the fabricante one, it sends no date bounds, only the tercero id
        ' and, when present, the eid.
        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        Dim l_dbs_basedatos As Database
        Dim l_cnx_conexion As New conexion
        l_dbs_basedatos = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("a_sel_ter_resumenTerceroProspecto")
        Else
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("a_sel_ter_resumenTerceroProspecto_m")
            l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_tercero", DbType.Int32, p_int_idTercero)
        Try
            ' All result sets are flattened into one table, so callers must find the figures they
            ' need by column name rather than by table index.
            l_dts_terceros = l_dbs_basedatos.ExecuteDataSet(l_dbc_comando)
            Return f_dtt_combinarTablas(l_dts_terceros)
        Catch ex As Exception
            Throw New Exception("f_dtt_resumenProveedor : " & ex.Message)
        End Try
    End Function
    REM ===================================================================================================
    Private Shared Function f_dtt_combinarTablas(ByVal p_dts As DataSet) As DataTable
        ' Starts from an empty table with no columns and merges each result set in order. Merge
        ' adds any column it does not yet have, matched by name, so the result holds the union of
        ' all columns. For example, sets with columns (a, b) and (c) yield a table with a, b and
        ' c, where the first set's rows have DBNull in c. A DataSet with no tables yields an empty
        ' table with no columns.
        Dim l_dtt_tablaCombinada As DataTable = New DataTable()
        For Each l_dtt_tabla As DataTable In p_dts.Tables
            ' If two result sets share a column name with different data types, Merge throws. Each
            ' caller's catch then wraps that error. preserveChanges True keeps values already
            ' present in the combined table when an incoming row matches one of its rows.
            l_dtt_tablaCombinada.Merge(l_dtt_tabla, True)
        Next
        Return l_dtt_tablaCombinada

    End Function
    REM ===================================================================================================
    REM ===================================================================================================
    REM <summary>Retorna el valor del atributo m_str_uid</summary>
    REM <remarks>String</remarks>
    REM <return> str_uid </return>
    REM ==========================================================================================================================================================
    REM METODO FUNCION F_str_getUid
    Public Function f_str_getUid() As String

        REM ========================================================================================================================================================
        REM 
        REM Retornando el identificador global de la transacción
        REM 
        REM ========================================================================================================================================================
        Return m_str_uid

    End Function
    REM ===================================================================================================
    REM ===================================================================================================
    REM <summary>Retorna el valor del atributo m_str_eid</summary>
    REM <remarks>String</remarks>
    REM <return> str_eid </return>
    REM ==========================================================================================================================================================
    REM METODO FUNCION F_str_getEid
    Public Function f_str_getEid() As String

        REM ========================================================================================================================================================
        REM 
        REM Retornando el identificador de la empresa a la que se encuentra asociado el registro
        REM 
        REM ========================================================================================================================================================
        Return m_str_eid

    End Function

    REM ===================================================================================================
    REM ===================================================================================================
    REM <summary>Retorna el valor del atributo m_int_id_usuario_modifico</summary>
    REM <remarks>Integer</remarks>
    REM <return> int_id_usuario_modifico </return>
    REM ================================================================================================================================================
    REM METODO FUNCION f_int_getIdUsuarioModifico
    Public Function f_int_getIdUsuarioModifico() As Integer
        REM ============================================================================================================================================
        REM 
        REM Retornando el identificador del usuario del sistema que realiza la modificación
        REM 
        REM ============================================================================================================================================
        Return m_int_id_usuario_modifico
    End Function
    REM ===================================================================================================
    REM =======================================================================================
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        REM ===================================================================================================
        REM CONSTRUCTOR DE LA CLASE : ter_tercero
        REM ===================================================================================================

        a_int_id = 0
        ' Constructor for a record not yet in the database. Every a_ field and its m_ twin receive
        ' the same default, so f_strActualizar on an unchanged new object would send only @p_id
        ' (0) and the user id. active starts True.
        a_bol_active = True
        a_str_tercero = ""
        a_str_tercero_codigo = ""
        a_str_tercero_nit = ""
        a_str_direccion = ""
        a_str_contacto = ""
        a_str_telefono = ""
        a_str_fax = ""
        a_str_email = ""
        a_str_website = ""
        a_str_representante = ""
        a_str_notas = ""
        a_str_tercero_nombreCorto = ""
        ' esCliente defaults to True here and again in the m_ block, so the two copies stay equal.
        a_bol_esCliente = True
        a_bol_esProveedor = False
        a_bol_esTransportador = False
        a_bol_esFabricante = False
        a_bol_esEmpresaPropia = False
        a_str_clasificacion = ""
        a_int_id_zona = 0
        a_str_zona_aux = ""
        a_int_id_estadoTercero = 0
        a_str_estadoTercero_aux = ""
        a_int_id_naturalezaTercero = 0
        a_str_naturalezaTercero_aux = ""
        a_bol_esProspecto = False
        a_int_id_formaPago = 0
        a_str_formaPago_aux = ""
        a_int_tiempoEntrega = 0


        ' These defaults must match the a_ block one for one. If a default changes in only one
        ' block, f_strActualizar would treat that field as edited and send it.
        m_int_id = 0
        m_bol_active = True
        m_str_tercero = ""
        m_str_tercero_codigo = ""
        m_str_tercero_nit = ""
        m_str_direccion = ""
        m_str_contacto = ""
        m_str_telefono = ""
        m_str_fax = ""
        m_str_email = ""
        m_str_website = ""
        m_str_representante = ""
        m_str_notas = ""
        m_str_tercero_nombreCorto = ""
        m_bol_esCliente = True
        m_bol_esProveedor = False
        m_bol_esTransportador = False
        m_bol_esFabricante = False
        m_bol_esEmpresaPropia = False
        m_str_clasificacion = ""
        m_int_id_zona = 0
        m_str_zona_aux = ""
        m_int_id_estadoTercero = 0
        m_str_estadoTercero_aux = ""
        m_int_id_naturalezaTercero = 0
        m_str_naturalezaTercero_aux = ""
        m_bol_esProspecto = False
        m_int_id_formaPago = 0
        m_str_formaPago_aux = ""
        m_int_tiempoEntrega = 0

        ' uid and eid stay empty until f_strInsertar supplies them. The getters return "" for a
        ' record that was built but never inserted.
        m_str_uid = ""
        m_str_eid = ""
        ' Reset to 0 here and overwritten with the argument below, so the argument value is what
        ' every later command sends.
        m_int_id_usuario_modifico = 0

        ' Each instance builds its own Database from the connection string. Apart from the loading
        ' constructor, only the Nothing checks in f_strInsertar and f_strActualizar set it again,
        ' for example after deserialization.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' Recorded last, after all defaults, so the reset to 0 above does not erase it.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    REM =======================================================================================
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        REM ===================================================================================================
        REM CONSTRUCTOR DE LA CLASE : ter_tercero
        REM ===================================================================================================

        a_int_id = 0
        ' Loading constructor: it applies the same defaults, then reads the row with p_id through
        ' reg_ter_tercero. If no row comes back, nothing is copied and a_int_id stays 0 rather
        ' than p_id, which callers can test to detect a missing record.
        a_bol_active = True
        a_str_tercero = ""
        a_str_tercero_codigo = ""
        a_str_tercero_nit = ""
        a_str_direccion = ""
        a_str_contacto = ""
        a_str_telefono = ""
        a_str_fax = ""
        a_str_email = ""
        a_str_website = ""
        a_str_representante = ""
        a_str_notas = ""
        a_str_tercero_nombreCorto = ""
        a_bol_esCliente = True
        a_bol_esProveedor = False
        a_bol_esTransportador = False
        a_bol_esFabricante = False
        a_bol_esEmpresaPropia = False
        a_str_clasificacion = ""
        a_int_id_zona = 0
        a_str_zona_aux = ""
        a_int_id_estadoTercero = 0
        a_str_estadoTercero_aux = ""
        a_int_id_naturalezaTercero = 0
        a_str_naturalezaTercero_aux = ""
        a_bol_esProspecto = False
        a_int_id_formaPago = 0
        a_str_formaPago_aux = ""
        a_int_tiempoEntrega = 0

        ' The snapshot starts equal to the a_ defaults. Each loaded column is then written into
        ' both copies together.
        m_int_id = 0
        m_bol_active = True
        m_str_tercero = ""
        m_str_tercero_codigo = ""
        m_str_tercero_nit = ""
        m_str_direccion = ""
        m_str_contacto = ""
        m_str_telefono = ""
        m_str_fax = ""
        m_str_email = ""
        m_str_website = ""
        m_str_representante = ""
        m_str_notas = ""
        m_str_tercero_nombreCorto = ""
        m_bol_esCliente = True
        m_bol_esProveedor = False
        m_bol_esTransportador = False
        m_bol_esFabricante = False
        m_bol_esEmpresaPropia = False
        m_str_clasificacion = ""
        m_int_id_zona = 0
        m_str_zona_aux = ""
        m_int_id_estadoTercero = 0
        m_str_estadoTercero_aux = ""
        m_int_id_naturalezaTercero = 0
        m_str_naturalezaTercero_aux = ""
        m_bol_esProspecto = False
        m_int_id_formaPago = 0
        m_str_formaPago_aux = ""
        m_int_tiempoEntrega = 0

        m_str_uid = ""
        m_str_eid = ""
        m_int_id_usuario_modifico = 0

        ' m_db is needed right away for the load, and it also serves the instance query methods
        ' later.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' ExecuteReader returns an IDataReader, and holding it as SqlDataReader relies on an
        ' implicit narrowing cast. If the Database yields a reader of another type, the cast fails
        ' inside the Try and is rethrown with this constructor's prefix.
        Dim l_dtr_registro As SqlDataReader = Nothing
        Dim l_dbc_comando As DbCommand

        l_dbc_comando = m_db.GetSqlStringCommand("reg_ter_tercero")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        ' The id is the only filter. No eid is passed, so the load is not limited to one company.
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_id)

        Try
            l_dtr_registro = m_db.ExecuteReader(l_dbc_comando)
            ' Only the first row is read. Any further rows the procedure returns are ignored.
            If l_dtr_registro.Read() Then
                ' A column is copied only when its runtime type name is not System.DBNull. A NULL
                ' value keeps the default, so a NULL id leaves a_int_id at 0, and a NULL telefono
                ' leaves both copies at "". Asking for a column the procedure does not return
                ' throws, and that is rethrown below.
                If (l_dtr_registro("id").GetType().ToString() <> "System.DBNull") Then
                    ' The reader value is an Object converted at run time. A value that cannot
                    ' become an Integer throws InvalidCastException, which ends the constructor.
                    a_int_id = l_dtr_registro("id")
                    ' Copying into the m_ twin right after the a_ field keeps the two equal, so
                    ' f_strActualizar sends nothing for columns the caller has not edited.
                    Me.m_int_id = a_int_id
                End If
                If (l_dtr_registro("uid").GetType().ToString() <> "System.DBNull") Then
                    ' uid and eid only have m_ fields. They are exposed through f_str_getUid and
                    ' f_str_getEid and are never part of an update.
                    Me.m_str_uid = l_dtr_registro("uid")
                End If
                If (l_dtr_registro("eid").GetType().ToString() <> "System.DBNull") Then
                    Me.m_str_eid = l_dtr_registro("eid")
                End If
                If (l_dtr_registro("active").GetType().ToString() <> "System.DBNull") Then
                    ' The bit column converts to Boolean at run time. The snapshot receives the
                    ' same value so that f_strActivar and f_strActualizar see an unchanged state.
                    a_bol_active = l_dtr_registro("active")
                    Me.m_bol_active = a_bol_active
                End If
                If (l_dtr_registro("tercero").GetType().ToString() <> "System.DBNull") Then
                    ' String columns go into a_ and m_ as the same value, so an unedited name
                    ' never differs from its snapshot.
                    a_str_tercero = l_dtr_registro("tercero")
                    Me.m_str_tercero = a_str_tercero
                End If
                If (l_dtr_registro("tercero_codigo").GetType().ToString() <> "System.DBNull") Then
                    a_str_tercero_codigo = l_dtr_registro("tercero_codigo")
                    Me.m_str_tercero_codigo = a_str_tercero_codigo
                End If
                If (l_dtr_registro("tercero_nit").GetType().ToString() <> "System.DBNull") Then
                    a_str_tercero_nit = l_dtr_registro("tercero_nit")
                    Me.m_str_tercero_nit = a_str_tercero_nit
                End If
                If (l_dtr_registro("direccion").GetType().ToString() <> "System.DBNull") Then
                    a_str_direccion = l_dtr_registro("direccion")
                    Me.m_str_direccion = a_str_direccion
                End If
                If (l_dtr_registro("contacto").GetType().ToString() <> "System.DBNull") Then
                    a_str_contacto = l_dtr_registro("contacto")
                    Me.m_str_contacto = a_str_contacto
                End If
                If (l_dtr_registro("telefono").GetType().ToString() <> "System.DBNull") Then
                    a_str_telefono = l_dtr_registro("telefono")
                    Me.m_str_telefono = a_str_telefono
                End If
                If (l_dtr_registro("fax").GetType().ToString() <> "System.DBNull") Then
                    a_str_fax = l_dtr_registro("fax")
                    Me.m_str_fax = a_str_fax
                End If
                If (l_dtr_registro("email").GetType().ToString() <> "System.DBNull") Then
                    a_str_email = l_dtr_registro("email")
                    Me.m_str_email = a_str_email
                End If
                If (l_dtr_registro("website").GetType().ToString() <> "System.DBNull") Then
                    a_str_website = l_dtr_registro("website")
                    Me.m_str_website = a_str_website
                End If
                If (l_dtr_registro("representante").GetType().ToString() <> "System.DBNull") Then
                    a_str_representante = l_dtr_registro("representante")
                    Me.m_str_representante = a_str_representante
                End If
                If (l_dtr_registro("notas").GetType().ToString() <> "System.DBNull") Then
                    a_str_notas = l_dtr_registro("notas")
                    Me.m_str_notas = a_str_notas
                End If
                If (l_dtr_registro("tercero_nombreCorto").GetType().ToString() <> "System.DBNull") Then
                    a_str_tercero_nombreCorto = l_dtr_registro("tercero_nombreCorto")
                    Me.m_str_tercero_nombreCorto = a_str_tercero_nombreCorto
                End If
                If (l_dtr_registro("esCliente").GetType().ToString() <> "System.DBNull") Then
                    ' Role flags from the row replace the constructor defaults, including the True
                    ' default of esCliente.
                    a_bol_esCliente = l_dtr_registro("esCliente")
                    Me.m_bol_esCliente = a_bol_esCliente
                End If
                If (l_dtr_registro("esProveedor").GetType().ToString() <> "System.DBNull") Then
                    a_bol_esProveedor = l_dtr_registro("esProveedor")
                    Me.m_bol_esProveedor = a_bol_esProveedor
                End If
                If (l_dtr_registro("esTransportador").GetType().ToString() <> "System.DBNull") Then
                    a_bol_esTransportador = l_dtr_registro("esTransportador")
                    Me.m_bol_esTransportador = a_bol_esTransportador
                End If
                If (l_dtr_registro("esFabricante").GetType().ToString() <> "System.DBNull") Then
                    a_bol_esFabricante = l_dtr_registro("esFabricante")
                    Me.m_bol_esFabricante = a_bol_esFabricante
                End If
                If (l_dtr_registro("esEmpresaPropia").GetType().ToString() <> "System.DBNull") Then
                    a_bol_esEmpresaPropia = l_dtr_registro("esEmpresaPropia")
                    Me.m_bol_esEmpresaPropia = a_bol_esEmpresaPropia
                End If
                If (l_dtr_registro("clasificacion").GetType().ToString() <> "System.DBNull") Then
                    a_str_clasificacion = l_dtr_registro("clasificacion")
                    Me.m_str_clasificacion = a_str_clasificacion
                End If
                If (l_dtr_registro("id_zona").GetType().ToString() <> "System.DBNull") Then
                    ' Only the zona id is loaded. The readable zona text in a_str_zona_aux comes
                    ' from f_str_enlazarAuxiliares.
                    a_int_id_zona = l_dtr_registro("id_zona")
                    Me.m_int_id_zona = a_int_id_zona
                End If
                If (l_dtr_registro("id_estadoTercero").GetType().ToString() <> "System.DBNull") Then
                    a_int_id_estadoTercero = l_dtr_registro("id_estadoTercero")
                    Me.m_int_id_estadoTercero = a_int_id_estadoTercero
                End If
                If (l_dtr_registro("id_naturalezaTercero").GetType().ToString() <> "System.DBNull") Then
                    a_int_id_naturalezaTercero = l_dtr_registro("id_naturalezaTercero")
                    Me.m_int_id_naturalezaTercero = a_int_id_naturalezaTercero
                End If
                If (l_dtr_registro("esProspecto").GetType().ToString() <> "System.DBNull") Then
                    a_bol_esProspecto = l_dtr_registro("esProspecto")
                    Me.m_bol_esProspecto = a_bol_esProspecto
                End If
                If (l_dtr_registro("id_formaPago").GetType().ToString() <> "System.DBNull") Then
                    a_int_id_formaPago = l_dtr_registro("id_formaPago")
                    Me.m_int_id_formaPago = a_int_id_formaPago
                End If
                If (l_dtr_registro("tiempoEntrega").GetType().ToString() <> "System.DBNull") Then
                    ' tiempoEntrega is the last column read. The four _aux texts are not part of
                    ' this row and stay empty.
                    a_int_tiempoEntrega = l_dtr_registro("tiempoEntrega")
                    Me.m_int_tiempoEntrega = a_int_tiempoEntrega
                End If
            End If
        Catch ex As Exception
            ' On failure the reader is closed before rethrowing. The Finally block runs
            ' afterwards, and its IsClosed check skips a second Close.
            If Not l_dtr_registro Is Nothing Then
                If Not l_dtr_registro.IsClosed Then
                    l_dtr_registro.Close()
                End If
            End If
            ' The wrapped message reads "ter_tercero- New   : " followed by the original message.
            ' Because the constructor throws, the caller never receives a partly loaded object.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            ' This runs on success and failure alike, so the reader is not left open once the
            ' constructor finishes.
            If Not l_dtr_registro Is Nothing Then
                If Not l_dtr_registro.IsClosed Then
                    l_dtr_registro.Close()
                End If
            End If
        End Try
    End Sub
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Returns "" on success or the exception message on failure. Failures while building the
        ' command happen before the Try and propagate as exceptions instead of being returned.
        Dim l_int_resultado As Integer = 0
        Dim l_str_error As String = ""
        Dim l_dbc_comando As DbCommand

        ' After deserialization m_db is Nothing, so the Database is rebuilt here before the
        ' command is created.
        If m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        l_dbc_comando = m_db.GetSqlStringCommand("upd_ter_tercero")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' The row is chosen by a_int_id, not by the snapshot id, so changing a_int_id redirects
        ' the update to another row while still comparing against the old snapshot.
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)
        ' From here on each column is added only when its a_ value differs from the m_ value. For
        ' example, with a row loaded with telefono "555", setting a_str_telefono to "556" produces
        ' a command with only @p_id, @p_telefono and @p_id_usuario_Modifico. Omitted parameters
        ' are left to the procedure's defaults.
        If Me.a_bol_active <> Me.m_bol_active Then
            m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If
        ' VB <> on strings treats Nothing and "" as equal, so setting a string field to Nothing
        ' when its snapshot is "" adds no parameter.
        If Me.a_str_tercero <> Me.m_str_tercero Then
            m_db.AddInParameter(l_dbc_comando, "@p_tercero", DbType.String, Me.a_str_tercero)
        End If
        If Me.a_str_tercero_codigo <> Me.m_str_tercero_codigo Then
            m_db.AddInParameter(l_dbc_comando, "@p_tercero_codigo", DbType.String, Me.a_str_tercero_codigo)
        End If
        If Me.a_str_tercero_nit <> Me.m_str_tercero_nit Then
            m_db.AddInParameter(l_dbc_comando, "@p_tercero_nit", DbType.String, Me.a_str_tercero_nit)
        End If
        If Me.a_str_direccion <> Me.m_str_direccion Then
            ' A changed address is sent as given, with no trimming or length check on this side.
            m_db.AddInParameter(l_dbc_comando, "@p_direccion", DbType.String, Me.a_str_direccion)
        End If
        If Me.a_str_contacto <> Me.m_str_contacto Then
            m_db.AddInParameter(l_dbc_comando, "@p_contacto", DbType.String, Me.a_str_contacto)
        End If
        If Me.a_str_telefono <> Me.m_str_telefono Then
            m_db.AddInParameter(l_dbc_comando, "@p_telefono", DbType.String, Me.a_str_telefono)
        End If
        If Me.a_str_fax <> Me.m_str_fax Then
            m_db.AddInParameter(l_dbc_comando, "@p_fax", DbType.String, Me.a_str_fax)
        End If
        If Me.a_str_email <> Me.m_str_email Then
            m_db.AddInParameter(l_dbc_comando, "@p_email", DbType.String, Me.a_str_email)
        End If
        If Me.a_str_website <> Me.m_str_website Then
            m_db.AddInParameter(l_dbc_comando, "@p_website", DbType.String, Me.a_str_website)
        End If
        If Me.a_str_representante <> Me.m_str_representante Then
            m_db.AddInParameter(l_dbc_comando, "@p_representante", DbType.String, Me.a_str_representante)
        End If
        If Me.a_str_notas <> Me.m_str_notas Then
            m_db.AddInParameter(l_dbc_comando, "@p_notas", DbType.String, Me.a_str_notas)
        End If
        If Me.a_str_tercero_nombreCorto <> Me.m_str_tercero_nombreCorto Then
            m_db.AddInParameter(l_dbc_comando, "@p_tercero_nombreCorto", DbType.String, Me.a_str_tercero_nombreCorto)
        End If
        If Me.a_bol_esCliente <> Me.m_bol_esCliente Then
            ' A flag is sent only when flipped relative to the loaded value. Setting it back to
            ' its loaded value before the call sends nothing.
            m_db.AddInParameter(l_dbc_comando, "@p_esCliente", DbType.Boolean, Me.a_bol_esCliente)
        End If
        If Me.a_bol_esProveedor <> Me.m_bol_esProveedor Then
            m_db.AddInParameter(l_dbc_comando, "@p_esProveedor", DbType.Boolean, Me.a_bol_esProveedor)
        End If
        If Me.a_bol_esTransportador <> Me.m_bol_esTransportador Then
            m_db.AddInParameter(l_dbc_comando, "@p_esTransportador", DbType.Boolean, Me.a_bol_esTransportador)
        End If
        If Me.a_bol_esFabricante <> Me.m_bol_esFabricante Then
            m_db.AddInParameter(l_dbc_comando, "@p_esFabricante", DbType.Boolean, Me.a_bol_esFabricante)
        End If
        If Me.a_bol_esEmpresaPropia <> Me.m_bol_esEmpresaPropia Then
            m_db.AddInParameter(l_dbc_comando, "@p_esEmpresaPropia", DbType.Boolean, Me.a_bol_esEmpresaPropia)
        End If
        If Me.a_str_clasificacion <> Me.m_str_clasificacion Then
            m_db.AddInParameter(l_dbc_comando, "@p_clasificacion", DbType.String, Me.a_str_clasificacion)
        End If
        If Me.a_int_id_zona <> Me.m_int_id_zona Then
            ' Integer ids are compared by value. Changing a loaded id_zona of 5 to 0 sends
            ' @p_id_zona 0, an explicit zero rather than a NULL.
            m_db.AddInParameter(l_dbc_comando, "@p_id_zona", DbType.Int32, Me.a_int_id_zona)
        End If
        If Me.a_int_id_estadoTercero <> Me.m_int_id_estadoTercero Then
            m_db.AddInParameter(l_dbc_comando, "@p_id_estadoTercero", DbType.Int32, Me.a_int_id_estadoTercero)
        End If
        If Me.a_int_id_naturalezaTercero <> Me.m_int_id_naturalezaTercero Then
            m_db.AddInParameter(l_dbc_comando, "@p_id_naturalezaTercero", DbType.Int32, Me.a_int_id_naturalezaTercero)
        End If
        If Me.a_bol_esProspecto <> Me.m_bol_esProspecto Then
            m_db.AddInParameter(l_dbc_comando, "@p_esProspecto", DbType.Boolean, Me.a_bol_esProspecto)
        End If
        If Me.a_int_id_formaPago <> Me.m_int_id_formaPago Then
            m_db.AddInParameter(l_dbc_comando, "@p_id_formaPago", DbType.Int32, Me.a_int_id_formaPago)
        End If
        If Me.a_int_tiempoEntrega <> Me.m_int_tiempoEntrega Then
            ' tiempoEntrega is the last optional parameter. All parameters are bound by name, so
            ' their order in the command does not matter.
            m_db.AddInParameter(l_dbc_comando, "@p_tiempoEntrega", DbType.Int32, Me.a_int_tiempoEntrega)
        End If

        ' The modifying user is always sent, even when no column changed, so every call reaches
        ' the procedure with at least the id and the user.
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            ' With a transaction, ExecuteNonQuery runs on that transaction's connection, and
            ' committing or rolling back is left to the caller. Without one, the command runs on
            ' its own.
            If (p_trn IsNot Nothing) Then
                l_int_resultado = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                l_int_resultado = m_db.ExecuteNonQuery(l_dbc_comando)
            End If
        Catch ex As Exception
            ' Only the message is kept. The caller cannot tell a constraint error from a
            ' connection error except by reading the text.
            l_str_error = ex.Message
        End Try

        ' "" means no exception was raised. The affected-row count is not part of the result, so
        ' an id that matches no row also returns "".
        Return l_str_error

    End Function
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' As in f_strActualizar, m_db is rebuilt when a deserialized instance has none.
        If m_db Is Nothing Then
            Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        Dim l_dtr_registro As SqlDataReader = Nothing
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero")
        Dim l_str_error As String = ""
        ' uid and eid are stored on the object before the command runs, so they stay set even when
        ' the insert fails.
        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '---- Argumentos de control del objeto
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, Me.m_str_uid)
        ' eid is sent as given, with no check here for empty or Nothing values.
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, Me.m_str_eid)

        ' Every column is sent with its current a_ value, whatever the snapshot holds. active and
        ' id are not sent, so the new row's active state and id come from the procedure.
        m_db.AddInParameter(l_dbc_comando, "@p_tercero", DbType.String, Me.a_str_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_codigo", DbType.String, Me.a_str_tercero_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_nit", DbType.String, Me.a_str_tercero_nit)
        m_db.AddInParameter(l_dbc_comando, "@p_direccion", DbType.String, Me.a_str_direccion)
        m_db.AddInParameter(l_dbc_comando, "@p_contacto", DbType.String, Me.a_str_contacto)
        m_db.AddInParameter(l_dbc_comando, "@p_telefono", DbType.String, Me.a_str_telefono)
        m_db.AddInParameter(l_dbc_comando, "@p_fax", DbType.String, Me.a_str_fax)
        m_db.AddInParameter(l_dbc_comando, "@p_email", DbType.String, Me.a_str_email)
        m_db.AddInParameter(l_dbc_comando, "@p_website", DbType.String, Me.a_str_website)
        m_db.AddInParameter(l_dbc_comando, "@p_representante", DbType.String, Me.a_str_representante)
        m_db.AddInParameter(l_dbc_comando, "@p_notas", DbType.String, Me.a_str_notas)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_nombreCorto", DbType.String, Me.a_str_tercero_nombreCorto)
        ' With the constructor defaults untouched, the row is inserted with esCliente True and the
        ' other role flags False.
        m_db.AddInParameter(l_dbc_comando, "@p_esCliente", DbType.Boolean, Me.a_bol_esCliente)
        m_db.AddInParameter(l_dbc_comando, "@p_esProveedor", DbType.Boolean, Me.a_bol_esProveedor)
        m_db.AddInParameter(l_dbc_comando, "@p_esTransportador", DbType.Boolean, Me.a_bol_esTransportador)
        m_db.AddInParameter(l_dbc_comando, "@p_esFabricante", DbType.Boolean, Me.a_bol_esFabricante)
        m_db.AddInParameter(l_dbc_comando, "@p_esEmpresaPropia", DbType.Boolean, Me.a_bol_esEmpresaPropia)
        m_db.AddInParameter(l_dbc_comando, "@p_clasificacion", DbType.String, Me.a_str_clasificacion)
        m_db.AddInParameter(l_dbc_comando, "@p_id_zona", DbType.Int32, Me.a_int_id_zona)
        m_db.AddInParameter(l_dbc_comando, "@p_id_estadoTercero", DbType.Int32, Me.a_int_id_estadoTercero)
        m_db.AddInParameter(l_dbc_comando, "@p_id_naturalezaTercero", DbType.Int32, Me.a_int_id_naturalezaTercero)
        m_db.AddInParameter(l_dbc_comando, "@p_esProspecto", DbType.Boolean, Me.a_bol_esProspecto)
        m_db.AddInParameter(l_dbc_comando, "@p_id_formaPago", DbType.Int32, Me.a_int_id_formaPago)
        m_db.AddInParameter(l_dbc_comando, "@p_tiempoEntrega", DbType.Int32, Me.a_int_tiempoEntrega)
        ' The same user id fills both the creator and the modifier parameters, taken from the
        ' constructor argument.
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            If (p_trn IsNot Nothing) Then
                ' ExecuteReader is used instead of ExecuteNonQuery because the new id comes back
                ' as a result row. With a transaction, it runs on the transaction's connection.
                l_dtr_registro = m_db.ExecuteReader(l_dbc_comando, p_trn)
            Else
                l_dtr_registro = m_db.ExecuteReader(l_dbc_comando)
            End If
            ' Only the first row's id is read. An empty result is reported as an error string
            ' rather than an exception.
            If l_dtr_registro.Read() Then
                ' Only a_int_id changes. The m_ snapshot keeps its constructor defaults, so an
                ' f_strActualizar call on this same object afterwards sends every field that
                ' differs from those defaults. A NULL id throws InvalidCastException, which is
                ' returned as text, and a_int_id keeps its old value.
                Me.a_int_id = l_dtr_registro("id")
            Else
                ' The fixed Spanish message is the only failure text that does not come from an
                ' exception. Callers checking for "" treat it like any other error.
                l_str_error = "No se insertó el registro"
            End If

        Catch ex As Exception
            ' Errors from running the procedure or reading the id end up here as plain text.
            l_str_error = ex.Message
        Finally
            ' The reader is closed on every path, including after an exception or an empty result.
            If Not l_dtr_registro Is Nothing Then
                If Not l_dtr_registro.IsClosed Then
                    l_dtr_registro.Close()
                End If
            End If
        End Try

        ' "" means a row was read and a_int_id now holds its id.
        Return l_str_error

    End Function
    REM =======================================================================================
    REM =======================================================================================
    ''' <summary>Actualiza el campo activo (boolean) en el registro pk_id</summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Unlike f_strInsertar and f_strActualizar, this method does not rebuild m_db, and the
        ' command is created before the Try. On a deserialized instance, the
        ' NullReferenceException therefore reaches the caller instead of coming back as text.
        Dim l_int_resultado As Integer = 0
        Dim l_str_error As String = ""
        Dim l_dbc_comando As DbCommand

        l_dbc_comando = m_db.GetSqlStringCommand("act_ter_tercero")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' It runs act_ter_tercero for a_int_id. An object that was never loaded or inserted sends
        ' 0.
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)
        ' a_bol_active is sent as is, without comparing it to m_bol_active, so calling this on an
        ' unchanged object rewrites the same value.
        m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            ' With a transaction the update joins it; otherwise it runs alone.
            If (p_trn IsNot Nothing) Then
                l_int_resultado = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                l_int_resultado = m_db.ExecuteNonQuery(l_dbc_comando)
            End If
        Catch ex As Exception
            ' The message carries the type name and method name ahead of the database error. ""
            ' still means no exception.
            l_str_error = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return l_str_error

    End Function
    REM =======================================================================================
    REM =======================================================================================
    ''' <summary>Actualiza el campo activo (boolean) en el registro pk_id</summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        ' This shared version runs the same act_ter_tercero procedure as f_strActivar. It takes
        ' its values as text, so it needs no instance and builds its own Database.
        Dim l_int_resultado As Integer = 0
        Dim l_str_error As String = ""
        Dim l_dbc_comando As DbCommand

        Dim l_dbs_basedatos As Database
        Dim l_cnx_conexion As New conexion
        l_dbs_basedatos = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("act_ter_tercero")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try. Text such as "7" becomes 7, while text that is not a number
        ' throws InvalidCastException straight to the caller instead of returning a message.
        l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" gives False. Any other text, including "", "1" or "false", gives
        ' True. IIf evaluates both branches and returns the chosen Boolean boxed as Object.
        l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            ' p_trn is not Optional here. Callers must pass Nothing explicitly to run without a
            ' transaction.
            If (p_trn IsNot Nothing) Then
                l_int_resultado = l_dbs_basedatos.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                l_int_resultado = l_dbs_basedatos.ExecuteNonQuery(l_dbc_comando)
            End If
        Catch ex As Exception
            ' Unlike f_strActivar, the prefix has no type name and starts with " - ".
            l_str_error = " - f_strActivarXID : " + ex.Message
        End Try

        Return l_str_error

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM <summary>Retorna una colecion de objetos de clase ter_tercero</summary>
    REM <remarks>DataTable</remarks>
    REM <return>Retorna todos los objetos de la tabla</return>
    Public Shared Function f_dttter_terceros(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        ' Returns the tercero list from sel_ter_terceros, or from its _m variant when an eid is
        ' given. Filter, order and field list are forwarded as parameters.
        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        Dim l_dbs_basedatos As Database
        Dim l_cnx_conexion As New conexion

        l_dbs_basedatos = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        ' Nothing and "" both count as no eid and select the plain procedure.
        If p_str_eid = "" Then
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("sel_ter_terceros")
        Else
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("sel_ter_terceros_m")
            l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' Each of the three strings is sent only when non-empty, so "" and Nothing both leave that
        ' parameter to the procedure's default. They travel as parameter values, not as part of
        ' the command text built here.
        If p_str_filtro <> "" Then l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_campos", DbType.String, p_str_campos)

        Try
            l_dts_terceros = l_dbs_basedatos.ExecuteDataSet(l_dbc_comando)
            ' Only the first result set is returned, renamed "ter_tercero". If the procedure
            ' returns no result set, Tables(0) throws, and the catch below wraps the error.
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' The wrapped message is prefixed with the method name. The original exception is not
            ' attached.
            Throw New Exception("f_dttter_terceros : " & ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM <summary>Retorna una colecion de objetos de clase ter_tercero</summary>
    REM <remarks>DataTable</remarks>
    REM <return>Retorna todos los objetos de la tabla</return>
    Public Shared Function f_dttListater_terceros(ByVal p_str_eid As String) As DataTable
        ' A list without filter, order or field parameters, chosen between lis_ter_terceros and
        ' its _m variant by the eid.
        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        Dim l_dbs_basedatos As Database
        Dim l_cnx_conexion As New conexion

        l_dbs_basedatos = conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("lis_ter_terceros")
        Else
            l_dbc_comando = l_dbs_basedatos.GetSqlStringCommand("lis_ter_terceros_m")
            l_dbs_basedatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        Try
            l_dts_terceros = l_dbs_basedatos.ExecuteDataSet(l_dbc_comando)
            ' As in f_dttter_terceros, only the first result set is kept and it is renamed
            ' "ter_tercero".
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' The message prefix starts with " - " and carries the method name.
            Throw New Exception(" - f_dttListater_terceros : " & ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Sub f_str_enlazarAuxiliares()

        ' Fills the four _aux display strings for the current a_int_id. It uses m_db as is, so it
        ' needs an instance built by a constructor, and it should run after the id is known from
        ' loading or inserting.
        Dim l_dts As DataSet = New DataSet()
        Dim l_dbc_comando As DbCommand

        l_dbc_comando = m_db.GetSqlStringCommand("reg_ter_tercero_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' a_int_id is 0 on an unsaved record. The query still runs and normally finds nothing to
        ' assign.
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, Me.a_int_id)

        Try
            l_dts = m_db.ExecuteDataSet(l_dbc_comando)
            ' Values are assigned only when exactly one result set with exactly one row comes
            ' back. Zero rows, several rows or extra result sets leave the _aux fields unchanged
            ' without error.
            If l_dts.Tables.Count = 1 Then
                If l_dts.Tables(0).Rows.Count = 1 Then
                    ' Each value is an Object converted to String at run time. A DBNull, for
                    ' example for a tercero with no zona, throws and is rethrown below. Fields
                    ' assigned before the failing one keep their new values.
                    Me.a_str_zona_aux = l_dts.Tables(0).Rows(0)("zona")
                    Me.a_str_estadoTercero_aux = l_dts.Tables(0).Rows(0)("estadoTercero")
                    Me.a_str_naturalezaTercero_aux = l_dts.Tables(0).Rows(0)("naturalezaTercero")
                    Me.a_str_formaPago_aux = l_dts.Tables(0).Rows(0)("formaPago")
                End If
            End If
        Catch ex As Exception
            ' The message is prefixed with the type name and method name. The caller receives an
            ' exception, not a return value.
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_tercero_sectores(ByVal p_str_eid As String) As DataTable

        ' The instance lookups from here on share one pattern. Each picks the plain or _m
        ' procedure by eid, sends a_int_id as @p_id_tercero, and returns the first result set
        ' renamed "ter_tercero". They use m_db without rebuilding it.
        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_ter_tercero_sectoresXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_ter_tercero_sectoresXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' The id comes from the object, not from an argument, so load or insert the record first.
        ' With a_int_id at 0, the query runs for id 0.
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            ' Every lookup names its table "ter_tercero". Adding two of these tables to one
            ' DataSet fails on the duplicate name unless one is renamed first.
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dtttercero_sector after the type name, which is the text
            ' to search for in logs.
            Throw New Exception(Me.GetType().Name + " - f_dtttercero_sector : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_sivos(ByVal p_str_eid As String) As DataTable

        ' Rows of sel_esXtercero for this partner, first result set only; f_dtt_st_errormasivos
        ' runs the same procedure with the same parameters.
        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' The eid chooses between sel_esXtercero and sel_esXtercero_m, as in the other lookups.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_esXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_esXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' The tercero id is the only filter besides the optional eid.
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            ' Extra result sets from the procedure are dropped; only the first one is returned.
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttsivo : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_trazabilidades(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Reads trazabilidad rows for this tercero from the equ_ procedure pair chosen by eid.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' It filters on a_int_id, sent as @p_id_tercero like the other lookups.
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dtttrazabilidad after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dtttrazabilidad : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_contactos(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Contacts of this tercero come from sel_ter_contactosXtercero or its _m variant. The
        ' result is a table of rows, separate from the single a_str_contacto field.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_ter_contactosXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_ter_contactosXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            ' The first result set is returned, renamed "ter_tercero" even though it holds
            ' contacts.
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttcontacto after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dttcontacto : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_tercero_listaprecios(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Price lists linked to this tercero, read from the list-price procedure pair chosen by
        ' eid. The f_str...listaprecio methods write that link.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_ter_tercero_listapreciosXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_ter_tercero_listapreciosXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' Only the first result set is returned.
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dtttercero_listaprecio after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dtttercero_listaprecio : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_alquileres(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Alquiler rows for this tercero come from the equ_ procedure pair.
        ' f_dtt_detalleAlquileres reads the detail rows through a separate pair.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_equ_alquileresXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_equ_alquileresXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' The returned table is named "ter_tercero", like the other lookups.
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttalquiler after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dttalquiler : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_campanas(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Campaign rows for this tercero come from sel_equ_campanasXtercero or its _m variant.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_equ_campanasXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_equ_campanasXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        ' The id comes from a_int_id, so the object must be loaded or inserted before calling.
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttcampana after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dttcampana : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_sucursales(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Branch rows for this tercero come from the ter_ sucursales procedure pair chosen by eid.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_ter_sucursalesXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_ter_sucursalesXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' Only the first result set is returned, renamed "ter_tercero".
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttsucursal after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dttsucursal : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_detalleAlquileres(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Detail-level alquiler rows for this tercero come from sel_equ_detalleAlquileresXtercero
        ' or its _m variant.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_equ_detalleAlquileresXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_equ_detalleAlquileresXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' Only the first result set is kept.
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttdetalleAlquiler after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dttdetalleAlquiler : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_st_errormasivos(ByVal p_str_eid As String) As DataTable

        ' Same procedure and parameters as f_dtt_sivos, so both return the same table.
        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' The eid selects between sel_esXtercero and its _m variant, exactly as in f_dtt_sivos.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_esXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_esXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' Only the first result set is returned, renamed "ter_tercero".
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttst_errormasivo after the type name, which tells its
            ' log entries apart from those of f_dtt_sivos.
            Throw New Exception(Me.GetType().Name + " - f_dttst_errormasivo : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_contratos(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Contracts of this tercero come from the cnt_ procedure pair chosen by eid.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_cnt_contratosXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_cnt_contratosXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' Only the first result set is returned.
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttcontrato after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dttcontrato : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_equipos(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Equipment linked to this tercero comes from sel_equ_equiposXtercero or its _m variant.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_equ_equiposXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_equ_equiposXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' The returned table is named "ter_tercero".
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttequipo after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dttequipo : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_tercero_usuarios(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' System users linked to this tercero come from the procedure pair whose rows the
        ' f_str...tercero_usuario methods write.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_ter_tercero_usuariosXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_ter_tercero_usuariosXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' Only the first result set is returned.
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dtttercero_usuario after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dtttercero_usuario : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_licencias(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Licences of this tercero come from the lic_ procedure pair chosen by eid.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_lic_licenciasXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_lic_licenciasXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' Only the first result set is returned.
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttlicencia after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dttlicencia : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_configuracionServicios(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Service configuration rows for this tercero come from the gen_ procedure pair chosen by
        ' eid.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_gen_configuracionServiciosXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_gen_configuracionServiciosXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' Only the first result set is returned.
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttconfiguracionServicio after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dttconfiguracionServicio : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================
    REM =======================================================================================
    Public Function f_dtt_perfil_terceros(ByVal p_str_eid As String) As DataTable

        Dim l_dts_terceros As New DataSet
        Dim l_dbc_comando As DbCommand
        ' Profile links for this tercero come from the seg_ procedure pair chosen by eid.
        If p_str_eid = "" Then
            l_dbc_comando = m_db.GetSqlStringCommand("sel_seg_perfil_tercerosXtercero")
        Else
            l_dbc_comando = m_db.GetSqlStringCommand("sel_seg_perfil_tercerosXtercero_m")
            m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, Me.a_int_id)

        Try
            l_dts_terceros = m_db.ExecuteDataSet(l_dbc_comando)
            l_dts_terceros.Tables(0).TableName = "ter_tercero"
            ' Only the first result set is returned, renamed "ter_tercero".
            Return l_dts_terceros.Tables(0)
        Catch ex As Exception
            ' Failures carry the label f_dttperfil_tercero after the type name.
            Throw New Exception(Me.GetType().Name + " - f_dttperfil_tercero : " + ex.Message)
        End Try

    End Function
    REM =======================================================================================
    REM =======================================================================================

    Public Function f_strActualizar_ter_tercero_aux(ByVal p_str_uid As String, ByVal p_str_tercero As String,
        ByVal p_str_tercero_codigo As String, ByVal p_str_tercero_nit As String,
        ByVal p_str_tercero_nombreCorto As String, ByVal p_str_tercero_zona_zona As String,
        ByVal p_str_tercero_zona_zona_codigo As String, ByVal p_str_tercero_estadoTercero_estadoTercero As String,
        ByVal p_str_tercero_estadoTercero_estadoTercero_codigo As String, ByVal p_str_tercero_listaPrecio_listaPrecio As String, ByVal p_str_tercero_listaPrecio_listaPrecio_codigo As String,
        ByVal p_str_tercero_naturalezaTercero_naturalezaTercero As String, ByVal p_str_tercero_naturalezaTercero_naturalezaTercero_codigo As String
        ) As String
        ' Like f_strInsertar_ter_tercero_aux, this runs ins_ter_tercero_aux with the same
        ' parameter list, so both methods behave the same. The tercero and its related zona,
        ' estadoTercero, listaPrecio and naturalezaTercero are given as names and codes, grouped
        ' under @p_uid. None of the object's own fields are used.
        Dim l_dts_ter_tercero As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        ' m_db is used directly, so this needs an instance built by a constructor.
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '----- Parámetros
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero", DbType.String, p_str_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_codigo", DbType.String, p_str_tercero_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_nit", DbType.String, p_str_tercero_nit)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_nombreCorto", DbType.String, p_str_tercero_nombreCorto)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_zona_zona", DbType.String, p_str_tercero_zona_zona)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_zona_zona_codigo", DbType.String, p_str_tercero_zona_zona_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_estadoTercero_estadoTercero", DbType.String, p_str_tercero_estadoTercero_estadoTercero)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_estadoTercero_estadoTercero_codigo", DbType.String, p_str_tercero_estadoTercero_estadoTercero_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_listaPrecio_listaPrecio", DbType.String, p_str_tercero_listaPrecio_listaPrecio)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_listaPrecio_listaPrecio_codigo", DbType.String, p_str_tercero_listaPrecio_listaPrecio_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_naturalezaTercero_naturalezaTercero", DbType.String, p_str_tercero_naturalezaTercero_naturalezaTercero)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_naturalezaTercero_naturalezaTercero_codigo", DbType.String, p_str_tercero_naturalezaTercero_naturalezaTercero_codigo)

        Try
            l_dts_ter_tercero = m_db.ExecuteDataSet(l_dbc_comando)
            ' The result is v_count from the first row of the last result set, converted to text.
            ' For example, two result sets whose last holds one row with v_count 3 give "3". No
            ' result set, an empty last set or a missing v_count column all throw, and the message
            ' text comes back instead.
            l_str_resultado = l_dts_ter_tercero.Tables(l_dts_ter_tercero.Tables.Count - 1).Rows(0)("v_count")
            ' The DataSet is disposed only when the read succeeds. On failure it is left to the
            ' garbage collector.
            l_dts_ter_tercero.Dispose()

        Catch ex As Exception
            ' Counts and error messages come back through the same String, so callers must parse
            ' the text to know which one they received.
            l_str_resultado = ex.Message
        End Try

        ' No prefix is added, unlike the query methods, so the text is the bare database message
        ' on failure.
        Return l_str_resultado

    End Function

    REM =======================================================================================
    REM =======================================================================================

    Public Function f_strInsertar_ter_tercero_aux(ByVal p_str_uid As String, ByVal p_str_tercero As String,
        ByVal p_str_tercero_codigo As String, ByVal p_str_tercero_nit As String,
        ByVal p_str_tercero_nombreCorto As String, ByVal p_str_tercero_zona_zona As String,
        ByVal p_str_tercero_zona_zona_codigo As String, ByVal p_str_tercero_estadoTercero_estadoTercero As String,
        ByVal p_str_tercero_estadoTercero_estadoTercero_codigo As String, ByVal p_str_tercero_listaPrecio_listaPrecio As String, ByVal p_str_tercero_listaPrecio_listaPrecio_codigo As String,
        ByVal p_str_tercero_naturalezaTercero_naturalezaTercero As String, ByVal p_str_tercero_naturalezaTercero_naturalezaTercero_codigo As String
         ) As String
        ' Identical to f_strActualizar_ter_tercero_aux: same procedure, same parameters, same
        ' result handling.
        Dim l_dts_ter_tercero As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '----- Parámetros
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero", DbType.String, p_str_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_codigo", DbType.String, p_str_tercero_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_nit", DbType.String, p_str_tercero_nit)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_nombreCorto", DbType.String, p_str_tercero_nombreCorto)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_zona_zona", DbType.String, p_str_tercero_zona_zona)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_zona_zona_codigo", DbType.String, p_str_tercero_zona_zona_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_estadoTercero_estadoTercero", DbType.String, p_str_tercero_estadoTercero_estadoTercero)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_estadoTercero_estadoTercero_codigo", DbType.String, p_str_tercero_estadoTercero_estadoTercero_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_listaPrecio_listaPrecio", DbType.String, p_str_tercero_listaPrecio_listaPrecio)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_listaPrecio_listaPrecio_codigo", DbType.String, p_str_tercero_listaPrecio_listaPrecio_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_naturalezaTercero_naturalezaTercero", DbType.String, p_str_tercero_naturalezaTercero_naturalezaTercero)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_naturalezaTercero_naturalezaTercero_codigo", DbType.String, p_str_tercero_naturalezaTercero_naturalezaTercero_codigo)

        Try
            l_dts_ter_tercero = m_db.ExecuteDataSet(l_dbc_comando)
            ' The last result set's first row supplies v_count. With a single result set, that is
            ' simply the first one.
            l_str_resultado = l_dts_ter_tercero.Tables(l_dts_ter_tercero.Tables.Count - 1).Rows(0)("v_count")
            l_dts_ter_tercero.Dispose()

        Catch ex As Exception
            ' The exception message replaces the count as the returned text.
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado

    End Function

    REM =======================================================================================
    REM =======================================================================================
    Public Function f_strActualizar_ter_tercero_listaprecio(ByVal p_int_id As Integer, ByVal p_str_uid As String,
    ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer,
        ByVal p_str_fechaCreacion As String, ByVal p_str_tercero_listaprecio As String, ByVal p_int_id_tercero As Integer,
         ByVal p_int_id_listaprecio As Integer
        ) As String
        ' Both this method and f_strInsertar_ter_tercero_listaprecio run
        ' ins_ter_tercero_listaprecio with the same parameters. Every value, including the tercero
        ' id, comes from the arguments, not from a_int_id or the stored uid and eid.
        Dim l_dts_ter_tercero As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero_listaprecio")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '----- Parámetros
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date travels as text (DbType.String), so its format must be one the
        ' database can convert. A format it cannot read fails in the procedure and comes back as
        ' the message.
        m_db.AddInParameter(l_dbc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_listaprecio", DbType.String, p_str_tercero_listaprecio)
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, p_int_id_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_id_listaprecio", DbType.Int32, p_int_id_listaprecio)

        Try
            l_dts_ter_tercero = m_db.ExecuteDataSet(l_dbc_comando)
            ' The text form of v_count from the last result set is returned, as in the other link
            ' methods.
            l_str_resultado = l_dts_ter_tercero.Tables(l_dts_ter_tercero.Tables.Count - 1).Rows(0)("v_count")
            l_dts_ter_tercero.Dispose()

        Catch ex As Exception
            ' The error message takes the place of the count.
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado

    End Function

    REM =======================================================================================
    REM =======================================================================================

    Public Function f_strInsertar_ter_tercero_listaprecio(ByVal p_int_id As Integer, ByVal p_str_uid As String,
    ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer,
        ByVal p_str_fechaCreacion As String, ByVal p_str_tercero_listaprecio As String, ByVal p_int_id_tercero As Integer,
         ByVal p_int_id_listaprecio As Integer) As String
        ' Same procedure and parameters as f_strActualizar_ter_tercero_listaprecio, so the two
        ' calls are interchangeable.
        Dim l_dts_ter_tercero As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero_listaprecio")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '----- Parámetros
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_dbc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_listaprecio", DbType.String, p_str_tercero_listaprecio)
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, p_int_id_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_id_listaprecio", DbType.Int32, p_int_id_listaprecio)
        Try
            l_dts_ter_tercero = m_db.ExecuteDataSet(l_dbc_comando)
            ' An empty last result set makes Rows(0) throw, and that message is returned as text.
            l_str_resultado = l_dts_ter_tercero.Tables(l_dts_ter_tercero.Tables.Count - 1).Rows(0)("v_count")
            l_dts_ter_tercero.Dispose()

        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado

    End Function

    REM =======================================================================================
    REM =======================================================================================
    Public Function f_strActualizar_ter_tercero_sector(ByVal p_int_id As Integer, ByVal p_str_uid As String,
    ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer,
        ByVal p_str_fechaCreacion As String, ByVal p_str_tercero_sector As String, ByVal p_int_id_tercero As Integer,
         ByVal p_int_id_sector As Integer
        ) As String
        ' Both this method and f_strInsertar_ter_tercero_sector run ins_ter_tercero_sector with
        ' the same parameters. p_int_id_tercero and p_int_id_sector name the two sides of the
        ' link.
        Dim l_dts_ter_tercero As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero_sector")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '----- Parámetros
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date is sent as a string, leaving its parsing to the database.
        m_db.AddInParameter(l_dbc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_sector", DbType.String, p_str_tercero_sector)
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, p_int_id_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_id_sector", DbType.Int32, p_int_id_sector)

        Try
            l_dts_ter_tercero = m_db.ExecuteDataSet(l_dbc_comando)
            ' The count comes from the last result set, as text.
            l_str_resultado = l_dts_ter_tercero.Tables(l_dts_ter_tercero.Tables.Count - 1).Rows(0)("v_count")
            l_dts_ter_tercero.Dispose()

        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado

    End Function

    REM =======================================================================================
    REM =======================================================================================

    Public Function f_strInsertar_ter_tercero_sector(ByVal p_int_id As Integer, ByVal p_str_uid As String,
    ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer,
        ByVal p_str_fechaCreacion As String, ByVal p_str_tercero_sector As String, ByVal p_int_id_tercero As Integer,
         ByVal p_int_id_sector As Integer) As String
        ' Identical in effect to f_strActualizar_ter_tercero_sector: same procedure, parameters
        ' and result handling.
        Dim l_dts_ter_tercero As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero_sector")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '----- Parámetros
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_dbc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_sector", DbType.String, p_str_tercero_sector)
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, p_int_id_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_id_sector", DbType.Int32, p_int_id_sector)
        Try
            l_dts_ter_tercero = m_db.ExecuteDataSet(l_dbc_comando)
            ' No result set, an empty last set or a missing v_count all end in the catch below.
            l_str_resultado = l_dts_ter_tercero.Tables(l_dts_ter_tercero.Tables.Count - 1).Rows(0)("v_count")
            l_dts_ter_tercero.Dispose()

        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado

    End Function

    REM =======================================================================================
    REM =======================================================================================
    Public Function f_strActualizar_ter_tercero_usuario(ByVal p_int_id As Integer, ByVal p_str_uid As String,
    ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer,
        ByVal p_str_fechaCreacion As String, ByVal p_str_tercero_usuario As String, ByVal p_int_id_tercero As Integer,
         ByVal p_int_id_usuario As Integer
        ) As String
        ' Both this method and f_strInsertar_ter_tercero_usuario run ins_ter_tercero_usuario with
        ' the same parameters, linking p_int_id_tercero to the system user p_int_id_usuario.
        Dim l_dts_ter_tercero As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero_usuario")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '----- Parámetros
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        ' The modifier and creator ids are separate arguments here, unlike f_strInsertar, which
        ' sends the stored user for both.
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_dbc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario", DbType.String, p_str_tercero_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, p_int_id_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario", DbType.Int32, p_int_id_usuario)

        Try
            l_dts_ter_tercero = m_db.ExecuteDataSet(l_dbc_comando)
            ' The returned text is v_count from the last result set, or the exception message.
            l_str_resultado = l_dts_ter_tercero.Tables(l_dts_ter_tercero.Tables.Count - 1).Rows(0)("v_count")
            l_dts_ter_tercero.Dispose()

        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado

    End Function

    REM =======================================================================================
    REM =======================================================================================

    Public Function f_strInsertar_ter_tercero_usuario(ByVal p_int_id As Integer, ByVal p_str_uid As String,
    ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer,
        ByVal p_str_fechaCreacion As String, ByVal p_str_tercero_usuario As String, ByVal p_int_id_tercero As Integer,
         ByVal p_int_id_usuario As Integer) As String
        ' Same procedure and parameters as f_strActualizar_ter_tercero_usuario.
        Dim l_dts_ter_tercero As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero_usuario")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '----- Parámetros
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_dbc_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario", DbType.String, p_str_tercero_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_id_tercero", DbType.Int32, p_int_id_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario", DbType.Int32, p_int_id_usuario)
        Try
            l_dts_ter_tercero = m_db.ExecuteDataSet(l_dbc_comando)
            ' The last table's first row supplies v_count. If that table has no rows, the call
            ' fails and the message is returned.
            l_str_resultado = l_dts_ter_tercero.Tables(l_dts_ter_tercero.Tables.Count - 1).Rows(0)("v_count")
            l_dts_ter_tercero.Dispose()

        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado

    End Function

    REM =======================================================================================
    REM =======================================================================================
    Public Function f_strActualizar_ter_tercero_usuario_aux(ByVal p_str_uid As String, ByVal p_str_tercero_usuario_tercero_tercero As String,
        ByVal p_str_tercero_usuario_tercero_tercero_codigo As String, ByVal p_str_tercero_usuario_tercero_tercero_nit As String,
        ByVal p_str_tercero_usuario_tercero_tercero_nombreCorto As String, ByVal p_str_tercero_usuario_usuario_usuario As String,
        ByVal p_str_tercero_usuario_usuario_usuario_codigo As String
        ) As String
        ' Both this method and f_strInsertar_ter_tercero_usuario_aux run
        ' ins_ter_tercero_usuario_aux. The tercero and the user are given by name and code text,
        ' grouped under @p_uid.
        Dim l_dts_ter_tercero As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero_usuario_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '----- Parámetros
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_tercero_tercero", DbType.String, p_str_tercero_usuario_tercero_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_tercero_tercero_codigo", DbType.String, p_str_tercero_usuario_tercero_tercero_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_tercero_tercero_nit", DbType.String, p_str_tercero_usuario_tercero_tercero_nit)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_tercero_tercero_nombreCorto", DbType.String, p_str_tercero_usuario_tercero_tercero_nombreCorto)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_usuario_usuario", DbType.String, p_str_tercero_usuario_usuario_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_usuario_usuario_codigo", DbType.String, p_str_tercero_usuario_usuario_usuario_codigo)


        Try
            l_dts_ter_tercero = m_db.ExecuteDataSet(l_dbc_comando)
            ' The result is the text form of v_count from the last result set, with exception
            ' messages returned the same way.
            l_str_resultado = l_dts_ter_tercero.Tables(l_dts_ter_tercero.Tables.Count - 1).Rows(0)("v_count")
            l_dts_ter_tercero.Dispose()

        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado

    End Function

    REM =======================================================================================
    REM =======================================================================================

    Public Function f_strInsertar_ter_tercero_usuario_aux(ByVal p_str_uid As String, ByVal p_str_tercero_usuario_tercero_tercero As String,
        ByVal p_str_tercero_usuario_tercero_tercero_codigo As String, ByVal p_str_tercero_usuario_tercero_tercero_nit As String,
        ByVal p_str_tercero_usuario_tercero_tercero_nombreCorto As String, ByVal p_str_tercero_usuario_usuario_usuario As String,
        ByVal p_str_tercero_usuario_usuario_usuario_codigo As String
        ) As String
        ' Identical to f_strActualizar_ter_tercero_usuario_aux: same procedure, same parameters
        ' and same String result.
        Dim l_dts_ter_tercero As New DataSet
        Dim l_str_resultado As String = ""
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("ins_ter_tercero_usuario_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        '----- Parámetros
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_tercero_tercero", DbType.String, p_str_tercero_usuario_tercero_tercero)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_tercero_tercero_codigo", DbType.String, p_str_tercero_usuario_tercero_tercero_codigo)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_tercero_tercero_nit", DbType.String, p_str_tercero_usuario_tercero_tercero_nit)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_tercero_tercero_nombreCorto", DbType.String, p_str_tercero_usuario_tercero_tercero_nombreCorto)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_usuario_usuario", DbType.String, p_str_tercero_usuario_usuario_usuario)
        m_db.AddInParameter(l_dbc_comando, "@p_tercero_usuario_usuario_usuario_codigo", DbType.String, p_str_tercero_usuario_usuario_usuario_codigo)

        Try
            l_dts_ter_tercero = m_db.ExecuteDataSet(l_dbc_comando)
            ' v_count is read from the last result set, and the DataSet is disposed only after a
            ' successful read.
            l_str_resultado = l_dts_ter_tercero.Tables(l_dts_ter_tercero.Tables.Count - 1).Rows(0)("v_count")
            l_dts_ter_tercero.Dispose()

        Catch ex As Exception
            ' On failure the bare exception message is returned, indistinguishable in type from a
            ' count.
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado

    End Function

    REM =======================================================================================

End Class

End Namespace
