' Provides data access for rental documents. It extends the general document class with the
' rental-specific columns and adds shared helpers that call stored procedures for liquidation,
' add-ons, rates and equipment movements. An instance is either built empty for insertion or
' loaded by id, and loading fills both the public fields and a private snapshot of the same
' values. An update compares the public fields with that snapshot and sends only the rental
' columns that changed, while an insert sends every column and hands the command to the base
' class. Instance queries reuse the constructor's connection and the current id, and they switch
' to an eid-scoped procedure variant when an eid is given. Each shared helper opens its own
' connection, runs one procedure outside any transaction and rethrows failures with a name prefix.
Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Namespace capadatos.samm_datos
''' <summary>
''' Rental document built on doc_documento, whose inherited fields (id, active flag, amounts, dates,
''' related ids) are written by the update and insert methods. The class is serializable, but the
''' database handle is excluded, so after deserialization it is Nothing until the update, insert or
''' activate methods rebuild it.
''' </summary>
<Serializable()> Public Class doc_documento_alquiler
    Inherits doc_documento

#Region "Propiedades"

#Region "Públicas"

#Region "Variables de la tabla asociada"

    'Variable Publicas
    Public a_str_documento_alquiler As String = ""
    ''' <summary>
    ''' The start of 1900 is the placeholder end date. An insert sends it if nothing sets the field,
    ''' and a load keeps it when the column is null.
    ''' </summary>
    Public a_dat_fechaFin_ff As Date = #1/1/1900#
    ''' <summary>
    ''' Both flags default to True, so a fresh object inserts True for them unless the caller
    ''' changes them first.
    ''' </summary>
    Public a_bol_mesVencido As Boolean = True
    Public a_str_observaciones As String = ""
    ''' <summary>
    ''' Each public field has a private twin below, and the pair drives change detection in
    ''' f_strActualizar.
    ''' </summary>
    Public a_bol_ejecutaDevolucion As Boolean = True


#End Region

#End Region

#Region "Privadas"

#Region "Variables de la tabla asociada"

    'Variables Privadas
    Private m_str_documento_alquiler As String = ""
    ''' <summary>
    ''' The twins are written only by the loading constructor, with the same values as the public
    ''' fields, so right after a load nothing counts as changed. Nothing refreshes them after an
    ''' update.
    ''' </summary>
    Private m_dat_fechaFin_ff As Date = #1/1/1900#
    Private m_bol_mesVencido As Boolean = True
    Private m_str_observaciones As String = ""
    Private m_bol_ejecutaDevolucion As Boolean = True
#End Region

#Region "Variables Adicionales"

    'Variables Privadas
    Private m_str_uid As String = ""
    ''' <summary>
    ''' uid and eid have no public field. They change only when a row is loaded or when
    ''' f_strInsertar runs, and they are read through the getters.
    ''' </summary>
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id recorded as the modifier on update and activate, and as both creator and modifier on
    ''' insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    'Objetos
    <NonSerialized()> Private m_db As Database

#End Region

#End Region

#End Region

#Region "Métodos"

#Region "Públicos"
    ''' <summary>
    ''' Returns the liquidated value rows for one rental from _valorLiquidacionXAlquiler. Only the
    ''' first result set is returned.
    ''' </summary>
    Public Shared Function f_dtt_obtenerValorLiquidado(p_int_alquiler As Integer) As DataTable
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dtt_tabla As DataTable

        ' Each shared helper builds its own Database from the configured connection string, so
        ' none of them can take part in a caller's transaction.
        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' GetSqlStringCommand only wraps the name here. It runs as a procedure call because
        ' CommandType is set below, and both settings matter only when the command executes.
        _com = _db.GetSqlStringCommand("_valorLiquidacionXAlquiler")
        _db.AddInParameter(_com, "@p_idAlquiler", DbType.Int32, p_int_alquiler)

        _com.CommandType = CommandType.StoredProcedure

        Try
            ' Tables(0) expects at least one result set. If the procedure returns none, the index
            ' fails and surfaces as the wrapped exception below.
            _dtt_tabla = _db.ExecuteDataSet(_com).Tables(0)
        Catch ex As Exception
            ' The new exception carries only the message text, prefixed with the procedure name so
            ' a caller can tell which call failed.
            Throw New Exception("_valorLiquidacionXAlquiler : " & ex.Message)
        End Try

        Return _dtt_tabla
    End Function

    ''' <summary>
    ''' Returns the add-ons dispatched under one rental from _AdicionalesDespacho, first result set
    ''' only.
    ''' </summary>
    Public Shared Function f_dtt_obtenerAdicionalesDespacho(p_int_alquiler As Integer) As DataTable
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dtt_tabla As DataTable

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("_AdicionalesDespacho")
        _db.AddInParameter(_com, "@p_idalquiler", DbType.Int32, p_int_alquiler)

        _com.CommandType = CommandType.StoredProcedure

        Try
            _dtt_tabla = _db.ExecuteDataSet(_com).Tables(0)
        Catch ex As Exception
            Throw New Exception("_AdicionalesDespacho : " & ex.Message)
        End Try

        Return _dtt_tabla
    End Function


    ''' <summary>
    ''' Runs _ajustarCantidadAdicionales for one rental and returns the row count reported by
    ''' ExecuteNonQuery as text. For example, 3 affected rows give "3".
    ''' </summary>
    Public Shared Function f_str_ajustarCantidadAdicionales(p_int_idalquiler As Integer) As String
        Dim _db As Database
        Dim _com As DbCommand
        Dim _str_resultado As String = ""

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("_ajustarCantidadAdicionales")
        _com.CommandType = CommandType.StoredProcedure

        _db.AddInParameter(_com, "@p_alquiler", DbType.Int32, p_int_idalquiler)

        Try
            ' The Integer count is converted implicitly to String on assignment.
            _str_resultado = _db.ExecuteNonQuery(_com)
        Catch ex As Exception
            ' Failures are rethrown with only a leading space before the message, without the
            ' procedure-name prefix used by the other helpers.
            Throw New Exception(" " & ex.Message)
        End Try

        Return _str_resultado
    End Function

    'Nueva factura de renovación
    Public Shared Function f_dtt_liquidacionAdicionales(p_int_alquiler As Integer, p_int_catalogo As Integer, p_dat_inicio As Date, p_dat_fin As Date) As DataTable
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dtt_tabla As DataTable

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("_LiquidacionAdicionales")

        _db.AddInParameter(_com, "@p_alquiler", DbType.Int32, p_int_alquiler)
        _db.AddInParameter(_com, "@p_catalogo", DbType.Int32, p_int_catalogo)
        ' Both dates are passed as DateTime, so any time part of the arguments reaches the
        ' procedure unchanged.
        _db.AddInParameter(_com, "@p_inicio ", DbType.DateTime, p_dat_inicio)
        _db.AddInParameter(_com, "@p_fin ", DbType.DateTime, p_dat_fin)

        _com.CommandType = CommandType.StoredProcedure

        Try
            _dtt_tabla = _db.ExecuteDataSet(_com).Tables(0)
        Catch ex As Exception
            Throw New Exception("_LiquidacionAdicionales : " & ex.Message)
        End Try

        Return _dtt_tabla
    End Function

    'Nueva factura anticipada
    Public Shared Function f_dtt_liquidacionAdicionalesAnticipado(p_int_alquiler As Integer) As DataTable
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dtt_tabla As DataTable

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("_LiquidacionAdicionalesAnticipado")

        _db.AddInParameter(_com, "@p_alquiler", DbType.Int32, p_int_alquiler)

        _com.CommandType = CommandType.StoredProcedure

        Try
            _dtt_tabla = _db.ExecuteDataSet(_com).Tables(0)
        Catch ex As Exception
            Throw New Exception("_LiquidacionAdicionalesAnticipado : " & ex.Message)
        End Try

        Return _dtt_tabla
    End Function

    ''' <summary>
    ''' Takes the same four arguments as f_dtt_liquidacionAdicionales but calls
    ''' _DetalleLiquidacionAdicionales. Callers can therefore fetch the line-level detail for the
    ''' same rental, catalog item and period.
    ''' </summary>
    Public Shared Function f_dtt_detalleLiquidacionAdicionales(p_int_alquiler As Integer, p_int_catalogo As Integer, p_dat_inicio As Date, p_dat_fin As Date) As DataTable
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dtt_tabla As DataTable

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("_DetalleLiquidacionAdicionales")

        _db.AddInParameter(_com, "@p_alquiler", DbType.Int32, p_int_alquiler)
        _db.AddInParameter(_com, "@p_catalogo", DbType.Int32, p_int_catalogo)
        _db.AddInParameter(_com, "@p_inicio ", DbType.DateTime, p_dat_inicio)
        _db.AddInParameter(_com, "@p_fin ", DbType.DateTime, p_dat_fin)

        _com.CommandType = CommandType.StoredProcedure

        Try
            _dtt_tabla = _db.ExecuteDataSet(_com).Tables(0)
        Catch ex As Exception
            Throw New Exception("_DetalleLiquidacionAdicionales : " & ex.Message)
        End Try

        Return _dtt_tabla
    End Function


    ''' <summary>
    ''' Detail query for advance billing. It takes the rental and catalog item only, with no period,
    ''' matching f_dtt_liquidacionAdicionalesAnticipado.
    ''' </summary>
    Public Shared Function f_dtt_detalleLiquidacionAdicionalesAnticipado(p_int_alquiler As Integer, p_int_catalogo As Integer) As DataTable
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dtt_tabla As DataTable

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("_DetalleLiquidacionAdicionalesAnticipado")

        _db.AddInParameter(_com, "@p_alquiler", DbType.Int32, p_int_alquiler)
        _db.AddInParameter(_com, "@p_catalogo", DbType.Int32, p_int_catalogo)

        _com.CommandType = CommandType.StoredProcedure

        Try
            _dtt_tabla = _db.ExecuteDataSet(_com).Tables(0)
        Catch ex As Exception
            Throw New Exception("_DetalleLiquidacionAdicionalesAnticipado : " & ex.Message)
        End Try

        Return _dtt_tabla
    End Function

    ''' <summary>
    ''' Records one liquidation detail line for an equipment item, catalog item, document and action
    ''' type, with a quantity and a period. It returns the message text the procedure reports in its
    ''' first row.
    ''' </summary>
    Public Shared Function f_str_registroDetalleLiquidacion(p_int_equipo As Integer, p_int_catalogo As Integer, p_int_documento As Integer, p_int_accion As Integer, p_dbl_cantidad As Double, p_dat_inicio As Date, p_dat_fin As Date) As String
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dtt_tabla As DataTable
        Dim _str_resultado As String = ""


        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("_registroDetalleLiquidacion")
        _db.AddInParameter(_com, "@p_equipo", DbType.Int32, p_int_equipo)
        _db.AddInParameter(_com, "@p_catalogo", DbType.Int32, p_int_catalogo)
        _db.AddInParameter(_com, "@p_documento", DbType.Int32, p_int_documento)
        _db.AddInParameter(_com, "@p_tipoaccion", DbType.Int32, p_int_accion)
        ' Quantity is sent as Double, so fractional amounts such as 2.5 pass through as given.
        _db.AddInParameter(_com, "@p_cantidad", DbType.Double, p_dbl_cantidad)
        _db.AddInParameter(_com, "@p_inicio ", DbType.DateTime, p_dat_inicio)
        _db.AddInParameter(_com, "@p_fin ", DbType.DateTime, p_dat_fin)

        _com.CommandType = CommandType.StoredProcedure

        Try
            _dtt_tabla = _db.ExecuteDataSet(_com).Tables(0)
            ' An empty result set leaves the empty string. When there are several rows, only the
            ' first row's mensaje is read.
            If _dtt_tabla.Rows.Count > 0 Then
                ' The mensaje value is converted implicitly to String. A null mensaje cannot be
                ' converted, so it raises an exception that surfaces as the wrapped exception
                ' below.
                _str_resultado = _dtt_tabla.Rows(0)("mensaje")
            End If

        Catch ex As Exception
            Throw New Exception("_registroDetalleLiquidacion : " & ex.Message)
        End Try

        Return _str_resultado
    End Function

    ''' <summary>
    ''' Returns the rates not yet assigned for one rental from _tarifasNoasignadas.
    ''' </summary>
    Public Shared Function f_dtt_tarifasNoasignadas(p_int_alquiler As Integer) As DataTable
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dtt_tabla As DataTable

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("_tarifasNoasignadas")
        _db.AddInParameter(_com, "@p_alquiler", DbType.Int32, p_int_alquiler)


        _com.CommandType = CommandType.StoredProcedure

        Try
            _dtt_tabla = _db.ExecuteDataSet(_com).Tables(0)
        Catch ex As Exception
            ' This prefix uses the method name rather than the procedure name.
            Throw New Exception("f_dtt_tarifasNoasignadas : " & ex.Message)
        End Try

        Return _dtt_tabla
    End Function

    ''' <summary>
    ''' Sets the ejecutaDevolucion flag through _actualizarEjecutaDevolucion. The call is keyed by a
    ''' document subtype id rather than a document id.
    ''' </summary>
    Public Shared Function f_str_actualizarEjecutaDevolucion(p_int_idSubtipoDocumento As Integer, p_bol_ejecutaDevolucion As Boolean) As String
        Dim _db As Database
        Dim _com As DbCommand

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("_actualizarEjecutaDevolucion")
        _db.AddInParameter(_com, "@p_idSubtipoDocumento", DbType.Int32, p_int_idSubtipoDocumento)
        _db.AddInParameter(_com, "@p_ejecutaDevolucion", DbType.Boolean, p_bol_ejecutaDevolucion)


        _com.CommandType = CommandType.StoredProcedure

        Try
            ' The returned data set is discarded. Only whether the call succeeds matters here.
            _db.ExecuteDataSet(_com)
        Catch ex As Exception
            Throw New Exception("f_str_actualizarEjecutaDevolucion : " & ex.Message)
        End Try

        ' Success always yields an empty string. Failures throw instead of returning a message,
        ' unlike f_strActualizar.
        Return ""
    End Function

    ''' <summary>
    ''' Passes a caller-built filter string to a_sel_equiposAFacturar and returns the equipment rows
    ''' to be billed.
    ''' </summary>
    Public Shared Function f_dtt_obtenerEquiposALiquidar(p_str_filtro As String) As DataTable
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dtt_tabla As DataTable

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("a_sel_equiposAFacturar")
        ' The filter is sent as text exactly as given, and the procedure decides how it is
        ' applied.
        _db.AddInParameter(_com, "@p_filtro", DbType.String, p_str_filtro)


        _com.CommandType = CommandType.StoredProcedure

        Try
            _dtt_tabla = _db.ExecuteDataSet(_com).Tables(0)
        Catch ex As Exception
            Throw New Exception("a_sel_equiposAFacturar : " & ex.Message)
        End Try

        Return _dtt_tabla
    End Function

    ''' <summary>
    ''' Returns movements of non-serialized items for one rental detail line between two dates, from
    ''' a_sel_movimientosnoSerializados.
    ''' </summary>
    Public Shared Function f_dtt_obtenerMovimientosNoSerializadeos(p_int_idDetalleAlquiler As Integer, p_dat_inicio As Date, p_dat_final As Date) As DataTable
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dtt_tabla As DataTable

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        _com = _db.GetSqlStringCommand("a_sel_movimientosnoSerializados")
        _db.AddInParameter(_com, "@p_id_detalleAlquier", DbType.String, p_int_idDetalleAlquiler)
        _db.AddInParameter(_com, "@p_fechaInicial", DbType.DateTime, p_dat_inicio)
        _db.AddInParameter(_com, "@p_fechaFinal", DbType.DateTime, p_dat_final)


        _com.CommandType = CommandType.StoredProcedure

        Try
            ' Only the first result set is returned. Any further result sets from the procedure
            ' are dropped.
            _dtt_tabla = _db.ExecuteDataSet(_com).Tables(0)
        Catch ex As Exception
            Throw New Exception("a_sel_movimientosnoSerializados : " & ex.Message)
        End Try

        Return _dtt_tabla
    End Function
#End Region

#Region "Privados"

#End Region

#Region "Reflection"

#End Region

#End Region

#Region "Funciones y Sub"

    ''' <summary>
    ''' Read-only access to values that have no public field.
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
    ''' Inicializa los parámetros mínimos de auditoría para todas las acciones
    ''' y las propiedades estándar de los campos de tipo 2
    ''' </summary>
    ''' <param name="p_int_idUsuarioModifico"></param>
    ''' <remarks></remarks>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' The base constructor receives the same user id. The Database built next is kept in m_db
        ' for the instance query methods, which do not rebuild it.
        MyBase.New(p_int_idUsuarioModifico)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Carga y enlaza la información a la clase
    ''' </summary>
    ''' <param name="p_id"></param>
    ''' <param name="p_int_idUsuarioModifico"></param>
    ''' <remarks></remarks>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        ' The base constructor receives the id and the user. This constructor then reads the
        ' rental row itself through reg_doc_documento_alquiler.
        MyBase.New(p_id, p_int_idUsuarioModifico)

        'Establece la conexion con la base de datos
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' Declared outside the Try so that both the Catch and the Finally blocks can close it.
        Dim _sdr_lector As SqlDataReader = Nothing
        Dim _com As DbCommand

        'Define el comando de acceso a datos con el que se carga el objeto
        _com = m_db.GetSqlStringCommand("reg_doc_documento_alquiler")
        _com.CommandType = CommandType.StoredProcedure

        'Parámetros mínimos
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(_com, "@p_id", DbType.Int32, p_id)

        Try
            ' ExecuteReader returns a general data reader. The cast to SqlDataReader holds only
            ' while the configured provider is SQL Server.
            _sdr_lector = CType(m_db.ExecuteReader(_com), SqlDataReader)

            ' Only the first row is read. If the id matches no row, every field keeps its declared
            ' default and no error is raised.
            If (_sdr_lector.Read()) Then
                'Se carga la informacion en variables temporales con el fin de validar la existencia de nulos
                If _sdr_lector("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = _sdr_lector("id")
                    ' Public field and twin receive the same value, so a loaded object starts with
                    ' no pending changes for f_strActualizar.
                    m_int_id = a_int_id
                End If
                If _sdr_lector("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = _sdr_lector("uid")
                End If
                If _sdr_lector("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = _sdr_lector("eid")
                End If
                If _sdr_lector("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = _sdr_lector("active")
                    m_bol_active = a_bol_active
                End If
                ' The column is read under the name documento.alquiler, with a dot, while the
                ' field and the parameters use an underscore.
                If _sdr_lector("documento.alquiler").GetType().ToString <> "System.DBNull" Then
                    a_str_documento_alquiler = _sdr_lector("documento.alquiler")
                    m_str_documento_alquiler = a_str_documento_alquiler
                End If
                If _sdr_lector("fechaFin_ff").GetType().ToString <> "System.DBNull" Then
                    a_dat_fechaFin_ff = _sdr_lector("fechaFin_ff")
                    m_dat_fechaFin_ff = a_dat_fechaFin_ff
                End If
                If _sdr_lector("mesVencido").GetType().ToString <> "System.DBNull" Then
                    a_bol_mesVencido = _sdr_lector("mesVencido")
                    m_bol_mesVencido = a_bol_mesVencido
                End If
                If _sdr_lector("observaciones").GetType().ToString <> "System.DBNull" Then
                    a_str_observaciones = _sdr_lector("observaciones")
                    m_str_observaciones = a_str_observaciones
                End If
                If _sdr_lector("ejecutaDevolucion").GetType().ToString <> "System.DBNull" Then
                    a_bol_ejecutaDevolucion = _sdr_lector("ejecutaDevolucion")
                    m_bol_ejecutaDevolucion = a_bol_ejecutaDevolucion
                End If

            End If

        Catch ex As Exception
            ' The reader is closed here before rethrowing. The Finally block then finds it closed
            ' and skips a second close.
            If Not _sdr_lector Is Nothing Then
                If Not _sdr_lector.IsClosed Then
                    _sdr_lector.Close()
                End If
            End If
            ' The prefix uses the runtime type name, so a derived class reports its own name.
            Throw New Exception(Me.GetType().Name + "- New   : " & ex.Message)
        Finally
            If Not _sdr_lector Is Nothing Then
                If Not _sdr_lector.IsClosed Then
                    _sdr_lector.Close()
                End If
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Actualiza la fila con base en las propiedades cargadas con el Id.
    ''' </summary>
    ''' <param name="p_trn"></param>
    ''' <returns>Retorna una cadena vacía si se efectuó sin errores o el mensaje de error de presentarse alguno.</returns>
    ''' <remarks></remarks>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' The affected-row count is not used in the result. An update that matches no row
        ' therefore also returns an empty string.
        Dim _str_resultado As String = ""
        Dim _int_regAfectado As Integer
        Dim _com As DbCommand


        'Define el comando de acceso a datos con el que se actualiza el objeto
        If m_db Is Nothing Then
            ' m_db is not serialized, so a deserialized object arrives without it. It is rebuilt
            ' here before use.
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        _com = m_db.GetSqlStringCommand("upd_doc_documento_alquiler")
        _com.CommandType = CommandType.StoredProcedure

        'Establece los valores de cada parámetro con base en las propiedades
        m_db.AddInParameter(_com, "@p_id", DbType.Int32, a_int_id)
        ' The active flag and each rental column are added only when the public value differs from
        ' its loaded twin. For example, loading observaciones as "a" and setting it to "b" sends
        ' @p_observaciones, while an untouched mesVencido is left out.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(_com, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_documento_alquiler <> m_str_documento_alquiler Then m_db.AddInParameter(_com, "@p_documento_alquiler", DbType.String, a_str_documento_alquiler)
        If a_dat_fechaFin_ff <> m_dat_fechaFin_ff Then m_db.AddInParameter(_com, "@p_fechaFin_ff", DbType.DateTime, a_dat_fechaFin_ff)
        If a_bol_mesVencido <> m_bol_mesVencido Then m_db.AddInParameter(_com, "@p_mesVencido", DbType.Boolean, a_bol_mesVencido)
        If a_str_observaciones <> m_str_observaciones Then m_db.AddInParameter(_com, "@p_observaciones", DbType.String, a_str_observaciones)
        If a_bol_ejecutaDevolucion <> m_bol_ejecutaDevolucion Then m_db.AddInParameter(_com, "@p_ejecutaDevolucion", DbType.Boolean, a_bol_ejecutaDevolucion)
        ' From here on, the modifier and every inherited document column are sent on each call,
        ' whether changed or not.
        m_db.AddInParameter(_com, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(_com, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
        m_db.AddInParameter(_com, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
        m_db.AddInParameter(_com, "@p_prefijo", DbType.String, a_str_prefijo)
        m_db.AddInParameter(_com, "@p_subtotal", DbType.Double, a_dbl_subtotal)
        m_db.AddInParameter(_com, "@p_descuento", DbType.Double, a_dbl_descuento)
        m_db.AddInParameter(_com, "@p_iva", DbType.Double, a_dbl_iva)
        m_db.AddInParameter(_com, "@p_total", DbType.Double, a_dbl_total)
        m_db.AddInParameter(_com, "@p_costo", DbType.Double, a_dbl_costo)
        m_db.AddInParameter(_com, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
        m_db.AddInParameter(_com, "@p_trm", DbType.Double, a_dbl_trm)
        m_db.AddInParameter(_com, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
        m_db.AddInParameter(_com, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
        m_db.AddInParameter(_com, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
        m_db.AddInParameter(_com, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
        m_db.AddInParameter(_com, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
        m_db.AddInParameter(_com, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
        m_db.AddInParameter(_com, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(_com, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
        m_db.AddInParameter(_com, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
        m_db.AddInParameter(_com, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
        m_db.AddInParameter(_com, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(_com, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
        m_db.AddInParameter(_com, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
        m_db.AddInParameter(_com, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
        m_db.AddInParameter(_com, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
        m_db.AddInParameter(_com, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
        m_db.AddInParameter(_com, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
        m_db.AddInParameter(_com, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
        m_db.AddInParameter(_com, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)

        Try
            ' With a transaction, the update runs inside it and the caller commits or rolls back.
            ' Without one, it runs on its own. The twins are not refreshed afterwards, so a second
            ' update on the same object sends the same changed columns again.
            If Not p_trn Is Nothing Then
                _int_regAfectado = m_db.ExecuteNonQuery(_com, p_trn)
            Else
                _int_regAfectado = m_db.ExecuteNonQuery(_com)
            End If
        Catch ex As Exception
            ' Errors are returned as text rather than thrown, so callers must check for a
            ' non-empty result.
            _str_resultado = ex.Message
        End Try

        Return _str_resultado
    End Function

    ''' <summary>
    ''' Inserta la fila con base en las propiedades cargadas
    ''' </summary>
    ''' <param name="p_str_uid"></param>
    ''' <param name="p_str_eid"></param>
    ''' <param name="p_trn"></param>
    ''' <returns>Devuelve el Id si se efectuó sin errores o una cadena vacía de presentarse alguno.</returns>
    ''' <remarks></remarks>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilt for the same reason as in f_strActualizar, since a deserialized object has no
        ' handle.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        Dim _sdr_lector As SqlDataReader = Nothing
        Dim _com As DbCommand
        Dim _str_resultado As String = ""

        'Establece euids
        m_str_eid = p_str_eid
        ' uid and eid are stored on the object before the insert runs, so the getters return the
        ' new values even if the insert fails.
        m_str_uid = p_str_uid

        'Define el comando de acceso a datos con el que se ingresa 
        'el objeto
        _com = m_db.GetSqlStringCommand("ins_doc_documento_alquiler")
        _com.CommandType = CommandType.StoredProcedure

        'Establece los valores de cada parámetro con base en las propiedades
        m_db.AddInParameter(_com, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(_com, "@p_eid", DbType.String, m_str_eid)
        ' Unlike the update, every rental column is sent regardless of change. Fields never set
        ' insert their declared defaults, such as the 1900 end date.
        m_db.AddInParameter(_com, "@p_documento_alquiler", DbType.String, a_str_documento_alquiler)
        m_db.AddInParameter(_com, "@p_fechaFin_ff", DbType.DateTime, a_dat_fechaFin_ff)
        m_db.AddInParameter(_com, "@p_mesVencido", DbType.Boolean, a_bol_mesVencido)
        m_db.AddInParameter(_com, "@p_observaciones", DbType.String, a_str_observaciones)
        m_db.AddInParameter(_com, "@p_ejecutaDevolucion", DbType.Boolean, a_bol_ejecutaDevolucion)
        m_db.AddInParameter(_com, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
        m_db.AddInParameter(_com, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
        m_db.AddInParameter(_com, "@p_prefijo", DbType.String, a_str_prefijo)
        m_db.AddInParameter(_com, "@p_subtotal", DbType.Double, a_dbl_subtotal)
        m_db.AddInParameter(_com, "@p_descuento", DbType.Double, a_dbl_descuento)
        m_db.AddInParameter(_com, "@p_iva", DbType.Double, a_dbl_iva)
        m_db.AddInParameter(_com, "@p_total", DbType.Double, a_dbl_total)
        m_db.AddInParameter(_com, "@p_costo", DbType.Double, a_dbl_costo)
        m_db.AddInParameter(_com, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
        m_db.AddInParameter(_com, "@p_trm", DbType.Double, a_dbl_trm)
        m_db.AddInParameter(_com, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
        m_db.AddInParameter(_com, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
        m_db.AddInParameter(_com, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
        m_db.AddInParameter(_com, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
        m_db.AddInParameter(_com, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
        m_db.AddInParameter(_com, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
        m_db.AddInParameter(_com, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(_com, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
        m_db.AddInParameter(_com, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
        m_db.AddInParameter(_com, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
        m_db.AddInParameter(_com, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(_com, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
        m_db.AddInParameter(_com, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
        m_db.AddInParameter(_com, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
        m_db.AddInParameter(_com, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
        m_db.AddInParameter(_com, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
        m_db.AddInParameter(_com, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
        m_db.AddInParameter(_com, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
        m_db.AddInParameter(_com, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)
        ' The same user id is recorded as both creator and modifier.
        m_db.AddInParameter(_com, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(_com, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        ' Running the command and producing the return value are left to the base-class helper,
        ' which also receives the optional transaction.
        Return f_str_crearDocumento(_com, p_trn)

    End Function

    ''' <summary>
    ''' Actualiza el valor del campo activo a verdadero
    ''' Con base en el Id proporcionado por la propiedad
    ''' </summary>
    ''' <param name="p_trn"></param>
    ''' <returns>Retorna una cadena vacía si se efectuó sin errores o el mensaje de error de presentarse alguno.</returns>
    ''' <remarks></remarks>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Sends only the id, the current active flag and the modifier through
        ' act_doc_documento_alquiler, with no change check.
        Dim _str_resultado As String = ""
        Dim _int_regAfectado As Integer

        'Define el comando de acceso a datos con el que se actualiza el objeto
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim _com As DbCommand = m_db.GetSqlStringCommand("act_doc_documento_alquiler")
        _com.CommandType = CommandType.StoredProcedure

        'Establece los valores de cada parámetro con base en las propiedades
        m_db.AddInParameter(_com, "@p_id", DbType.Int32, a_int_id)
        ' a_bol_active is sent as it stands, so the caller sets it before calling. m_bol_active is
        ' left unchanged.
        m_db.AddInParameter(_com, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(_com, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                _int_regAfectado = m_db.ExecuteNonQuery(_com, p_trn)
            Else
                _int_regAfectado = m_db.ExecuteNonQuery(_com)
            End If
        Catch ex As Exception
            ' Errors are returned as text prefixed with the type and method name.
            _str_resultado = Me.GetType().Name + " - f_strActivar : " & ex.Message
        End Try

        Return _str_resultado
    End Function

    ''' <summary>
    ''' Actualiza el valor del campo activo correspondiente al identificador único proporcionado.
    ''' Este valor solamente puede ser 0 o 1
    ''' </summary>
    ''' <param name="p_int_id"></param>
    ''' <param name="p_bol_active"></param>
    ''' <param name="p_int_idUsuario"></param>
    ''' <param name="p_trn"></param>
    ''' <returns>Retorna una cadena vacía si se efectuó sin errores o el mensaje de error de presentarse alguno.</returns>
    ''' <remarks></remarks>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        ' Shared counterpart of f_strActivar for callers that hold only an id and a flag as text.
        ' The transaction argument must be passed but may be Nothing.
        Dim _str_resultado As String = ""
        Dim _int_regAfectado As Integer
        Dim _db As Database
        Dim _com As DbCommand

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        'Define el comando de acceso a datos con el que se actualiza el objeto
        _com = _db.GetSqlStringCommand("act_doc_documento_alquiler")
        _com.CommandType = CommandType.StoredProcedure

        'Establece los valores de cada parámetro con base en las propiedades
        _db.AddInParameter(_com, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive. Values such as "1", "false" or an empty string
        ' all send True.
        _db.AddInParameter(_com, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        _db.AddInParameter(_com, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                _int_regAfectado = _db.ExecuteNonQuery(_com, p_trn)
            Else
                _int_regAfectado = _db.ExecuteNonQuery(_com)
            End If
        Catch ex As Exception
            ' There is no instance here, so the error text carries only a separator and the method
            ' name.
            _str_resultado = " - f_strActivarXID : " & ex.Message
        End Try

        Return _str_resultado
    End Function

    ''' <summary>
    ''' Consulta un conjunto de elementos de la tabla documento.alquiler
    ''' </summary>
    ''' <param name="p_str_filtro"></param>
    ''' <param name="p_str_orden"></param>
    ''' <param name="p_str_campos"></param>
    ''' <param name="p_str_eid"></param>
    ''' <returns>Devuelve un DataTable con el conjunto de parámetros encontrados, que cumplan los criterios proporcionados</returns>
    ''' <remarks></remarks>
    Public Shared Function f_dttdoc_documento_alquileres(ByVal p_str_filtro As String, ByVal p_str_orden As String, _
                                                         ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        ' Returns matching rows from the selection procedure. Filter, order and field list are
        ' passed through as text.
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dts_departamento As DataSet = New DataSet

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())


        ' An empty eid picks the unscoped procedure. Any other eid picks the _m variant and passes
        ' the eid as a parameter.
        If p_str_eid = "" Then
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = _db.GetSqlStringCommand("sel_doc_documento_alquileres")
        Else
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = _db.GetSqlStringCommand("sel_doc_documento_alquileres_m")

            'Parámetros mínimos
            _db.AddInParameter(_com, "@p_eid", DbType.String, p_str_eid)
        End If


        _com.CommandType = CommandType.StoredProcedure

        ' Filter, order and fields are each added only when non-empty. An empty string therefore
        ' leaves the parameter out of the call instead of sending an empty value.
        If p_str_filtro <> "" Then
            _db.AddInParameter(_com, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            _db.AddInParameter(_com, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            _db.AddInParameter(_com, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            _dts_departamento = _db.ExecuteDataSet(_com)
            ' The result table gets a fixed name before it is returned, whatever the procedure
            ' calls it.
            _dts_departamento.Tables(0).TableName = "doc_documento.alquiler"

            Return _dts_departamento.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_documento.alquileres : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Llena y Devuelve un DataTable con todos los elementos de toda de la tabla documento.alquiler
    ''' </summary>
    ''' <param name="p_str_eid"></param>
    ''' <returns>DataTable con todos los elementos existentes en la base de datos</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function f_dttListadoc_documento_alquileres(ByVal p_str_eid As String) As DataTable
        ' Lists every row, choosing the unscoped or eid-scoped list procedure the same way as the
        ' selection above. No filter or order can be passed.
        Dim _db As Database
        Dim _com As DbCommand
        Dim _dts_objeto As DataSet = New DataSet

        _db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = _db.GetSqlStringCommand("lis_doc_documento_alquileres")
        Else
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = _db.GetSqlStringCommand("lis_doc_documento_alquileres_m")

            'Parámetros mínimos
            _db.AddInParameter(_com, "@p_eid", DbType.String, p_str_eid)
        End If

        _com.CommandType = CommandType.StoredProcedure

        Try
            _dts_objeto = _db.ExecuteDataSet(_com)
            ' This table name uses an underscore where the selection above uses a dot.
            _dts_objeto.Tables(0).TableName = "doc_documento_alquiler"

            Return _dts_objeto.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_documento.alquileres : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Consulta la información auxiliar con base en el Id cargado en la clase.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub f_str_enlazarAuxiliares()
        ' Runs the auxiliary registry procedure for the current id. It uses m_db, which must have
        ' been set by one of the constructors, and raises on failure with the type name prefixed.
        Dim _dts_objeto As DataSet = New DataSet
        Dim _com As DbCommand

        'Define el comando de acceso a datos con el que se carga el objeto
        _com = m_db.GetSqlStringCommand("reg_doc_documento_alquiler_aux")
        _com.CommandType = CommandType.StoredProcedure

        'Parámetros mínimos
        m_db.AddInParameter(_com, "@p_id", DbType.Int32, a_int_id)

        Try
            _dts_objeto = m_db.ExecuteDataSet(_com)

            If _dts_objeto.Tables.Count = 1 Then
                If _dts_objeto.Tables(0).Rows.Count = 1 Then
                End If
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Devuelve los detalles de pago
    ''' </summary>
    ''' <param name="p_str_eid"></param>
    ''' <returns>DataTable con todos los elementos de la relación en la base de datos</returns>
    ''' <remarks></remarks>
    Public Function f_dtt_pagoAlquileres(ByVal p_str_eid As String) As DataTable
        ' Returns the payment rows linked to this rental through a_int_id. It relies on m_db from
        ' a constructor and does not rebuild it.
        Dim _dts As DataSet = New DataSet
        Dim _com As DbCommand

        ' An empty eid picks the unscoped procedure. Otherwise the _m variant receives @p_eid
        ' alongside the document id.
        If p_str_eid = "" Then
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = m_db.GetSqlStringCommand("sel_equ_pagoAlquileresXdocumento_alquiler")
        Else
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = m_db.GetSqlStringCommand("sel_equ_pagoAlquileresXdocumento_alquiler_m")

            m_db.AddInParameter(_com, "@p_eid", DbType.String, p_str_eid)
        End If

        _com.CommandType = CommandType.StoredProcedure
        ' The public id is used, so changing a_int_id after loading makes this query read a
        ' different document.
        m_db.AddInParameter(_com, "@p_id_documento_alquiler", DbType.Int32, a_int_id)

        Try
            _dts = m_db.ExecuteDataSet(_com)
            ' All four relation queries name their table doc_documento_alquiler, so the name does
            ' not tell their results apart.
            _dts.Tables(0).TableName = "doc_documento_alquiler"

            Return _dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttpagoAlquiler : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Devuelve las trazabilidades
    ''' </summary>
    ''' <param name="p_str_eid"></param>
    ''' <returns>DataTable con todos los elementos de la relación en la base de datos</returns>
    ''' <remarks></remarks>
    Public Function f_dtt_trazabilidades(ByVal p_str_eid As String) As DataTable
        ' Returns the traceability rows for this rental, built the same way as
        ' f_dtt_pagoAlquileres.
        Dim _dts As DataSet = New DataSet
        Dim _com As DbCommand

        If p_str_eid = "" Then
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXdocumento_alquiler")
        Else
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXdocumento_alquiler_m")

            m_db.AddInParameter(_com, "@p_eid", DbType.String, p_str_eid)
        End If

        _com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(_com, "@p_id_documento_alquiler", DbType.Int32, a_int_id)

        Try
            _dts = m_db.ExecuteDataSet(_com)
            _dts.Tables(0).TableName = "doc_documento_alquiler"

            Return _dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dtttrazabilidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve los detalles del alquiler
    ''' </summary>
    ''' <param name="p_str_eid"></param>
    ''' <returns>DataTable con todos los elementos de la relación en la base de datos</returns>
    ''' <remarks></remarks>
    Public Function f_dtt_detalleAlquileres(ByVal p_str_eid As String) As DataTable
        ' Returns the rental's detail lines, with the same eid choice and id parameter as the
        ' payment query.
        Dim _dts As DataSet = New DataSet
        Dim _com As DbCommand

        If p_str_eid = "" Then
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = m_db.GetSqlStringCommand("sel_equ_detalleAlquileresXdocumento_alquiler")
        Else
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = m_db.GetSqlStringCommand("sel_equ_detalleAlquileresXdocumento_alquiler_m")

            m_db.AddInParameter(_com, "@p_eid", DbType.String, p_str_eid)
        End If

        _com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(_com, "@p_id_documento_alquiler", DbType.Int32, a_int_id)

        Try
            _dts = m_db.ExecuteDataSet(_com)
            _dts.Tables(0).TableName = "doc_documento_alquiler"

            Return _dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttdetalleAlquiler : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Devuelve los contratos afectados
    ''' </summary>
    ''' <param name="p_str_eid"></param>
    ''' <returns>DataTable con todos los elementos de la relación en la base de datos</returns>
    ''' <remarks></remarks>
    Public Function f_dtt_contratos(ByVal p_str_eid As String) As DataTable
        ' Returns the contracts affected by this rental, following the same pattern as the other
        ' relation queries.
        Dim _dts As DataSet = New DataSet
        Dim _com As DbCommand

        If p_str_eid = "" Then
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = m_db.GetSqlStringCommand("sel_cnt_contratosXdocumento_alquiler")
        Else
            'Define el comando de acceso a datos con el que se realiza la consulta
            _com = m_db.GetSqlStringCommand("sel_cnt_contratosXdocumento_alquiler_m")

            m_db.AddInParameter(_com, "@p_eid", DbType.String, p_str_eid)
        End If

        _com.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(_com, "@p_id_documento_alquiler", DbType.Int32, a_int_id)

        Try
            _dts = m_db.ExecuteDataSet(_com)
            _dts.Tables(0).TableName = "doc_documento_alquiler"

            Return _dts.Tables(0)
        Catch ex As Exception
            ' The error prefix reads f_dttcontrato rather than the method's own name.
            Throw New Exception(Me.GetType().Name + " - f_dttcontrato : " & ex.Message)
        End Try

    End Function

#End Region

End Class
End Namespace
