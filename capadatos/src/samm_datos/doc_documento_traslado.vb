' Reads and writes one transfer document, a record with origin and destination bodega ids, on top
' of the general document fields inherited from doc_documento. Each public a_ field holds the
' editable value and its private m_ twin holds the value last read, so the loading constructor
' fills both and f_strActualizar sends only those transfer fields whose pair differs. Instance
' methods work through the m_db connection and rebuild it when it is Nothing, while the Shared
' methods open their own and need no instance. Write methods report failure as a returned message
' string, whereas the reads and the loading constructor throw a wrapped exception.
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Marked Serializable so the value fields can be stored or copied; the database connection is
''' excluded and re-created on first use after deserialization.
''' </summary>
<System.Serializable()> Public Class doc_documento_traslado : Inherits doc_documento

    'campos de la tabla
    Public a_str_documento_traslado As String = ""
    ''' <summary>
    ''' Editable values sent by f_strInsertar and, when changed, by f_strActualizar; set them before
    ''' calling either method.
    ''' </summary>
    Public a_int_id_bodega_origen As Integer = 0
    ''' <summary>
    ''' Display text for the origin bodega, filled only by f_str_enlazarAuxiliares and never sent on
    ''' insert or update; the destination text below works the same way.
    ''' </summary>
    Public a_str_bodega_origen_aux As String = ""
    Public a_int_id_bodega_destino As Integer = 0
    Public a_str_bodega_destino_aux As String = ""

    ''' <summary>
    ''' Snapshot of the transfer fields as read by the loading constructor. f_strActualizar compares
    ''' each a_ field with its twin here to decide whether to send it, and nothing reassigns these
    ''' after a successful update, so a second update resends the same changes.
    ''' </summary>
    Private m_str_documento_traslado As String = ""
    Private m_int_id_bodega_origen As Integer = 0
    Private m_str_bodega_origen_aux As String = ""
    Private m_int_id_bodega_destino As Integer = 0
    Private m_str_bodega_destino_aux As String = ""

    ''' <summary>
    ''' Filled by the loading constructor from the row or by f_strInsertar from its arguments,
    ''' otherwise empty; they have no a_ twin and f_strActualizar never sends them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id given to either constructor, sent as modifier on update and activation and as
    ''' both creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' The connection is not serialized, so after deserialization it is Nothing. Each instance method
    ''' that uses it recreates it when missing.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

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
    ''' Builds an object for a record not yet in the database: nothing is read, so the m_ snapshot
    ''' stays at its defaults of 0 and empty text.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        MyBase.New(p_int_idUsuarioModifico)

        ' crear conexion a la base de datos
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the record with id p_id through the reg_doc_documento_traslado procedure and copies
    ''' each column into both the a_ field and its m_ twin.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        MyBase.New(p_id, p_int_idUsuarioModifico)

        ' crear conexion a la base de datos
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim lC_reader As SqlDataReader = Nothing

        ' instrucciones a base de datos
        Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_traslado")
        ' The name given to GetSqlStringCommand is a procedure name, so setting CommandType to
        ' StoredProcedure is what makes it run as a procedure call; every command in this class
        ' follows the same pattern.
        dbCommand.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, p_id)

        Try

            lC_reader = m_db.ExecuteReader(dbCommand)

            ' procesar respuesta
            If lC_reader.Read() Then

                ' Each column is copied only when it is not DBNull, so a null column leaves that
                ' field at its default. When no row comes back at all, the object keeps every
                ' default and no error is raised, so a caller cannot tell a missing id from an
                ' empty record.
                If lC_reader("id").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id = CInt(lC_reader("id"))
                    ' Copying into the m_ twin marks the value as unchanged, so a later
                    ' f_strActualizar omits it unless the caller edits the a_ field.
                    m_int_id = a_int_id
                End If

                If lC_reader("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = lC_reader("uid")

                If lC_reader("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = lC_reader("eid")

                ' Active flag and id are fields of the base class; they follow the same a_ and m_
                ' pairing as the transfer fields.
                If lC_reader("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = CBool(lC_reader("active"))
                    m_bol_active = a_bol_active
                End If

                If lC_reader("documento.traslado").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_documento_traslado = lC_reader("documento.traslado")
                    m_str_documento_traslado = a_str_documento_traslado
                End If

                If lC_reader("id_bodega_origen").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_bodega_origen = CInt(lC_reader("id_bodega_origen"))
                    m_int_id_bodega_origen = a_int_id_bodega_origen
                End If

                If lC_reader("id_bodega_destino").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_bodega_destino = CInt(lC_reader("id_bodega_destino"))
                    m_int_id_bodega_destino = a_int_id_bodega_destino
                End If


            End If

        Catch lC_Exception As Exception
            ' The reader is closed here and again in Finally; the IsClosed check turns the second
            ' close into a no-op.
            If Not lC_reader Is Nothing Then
                If (Not lC_reader.IsClosed) Then
                    lC_reader.Close()
                End If
            End If
            ' Any failure, including a column missing from the result, surfaces as a new exception
            ' whose message starts with the class name and "- New", without the original as inner
            ' exception.
            Throw New Exception(Me.GetType().Name + "- New   : " + lC_Exception.Message())
        Finally
            If Not lC_reader Is Nothing Then
                If (Not lC_reader.IsClosed) Then
                    lC_reader.Close()
                End If
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Updates the record identified by a_int_id and returns an empty string on success or the
    ''' exception message on failure, never throwing from the execute step. The transfer fields and
    ''' the active flag are sent only when changed, while every inherited document field is always
    ''' sent.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lC_int_reg As Integer
        Dim lC_str_Error As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("upd_doc_documento_traslado")
        dbCommand.CommandType = CommandType.StoredProcedure

        'parametros de entrada
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)


        ' Example: loaded with origin bodega 5, changing a_int_id_bodega_origen to 7 adds
        ' @p_id_bodega_origen with 7, while leaving it at 5 adds no parameter, so the procedure
        ' receives no value for that column.
        If Not (a_bol_active = Me.m_bol_active) Then m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)

        If (a_str_documento_traslado <> Me.m_str_documento_traslado) Then m_db.AddInParameter(dbCommand, "@p_documento_traslado", DbType.String, a_str_documento_traslado)

        If Not (a_int_id_bodega_origen = Me.m_int_id_bodega_origen) Then m_db.AddInParameter(dbCommand, "@p_id_bodega_origen", DbType.Int32, a_int_id_bodega_origen)

        If Not (a_int_id_bodega_destino = Me.m_int_id_bodega_destino) Then m_db.AddInParameter(dbCommand, "@p_id_bodega_destino", DbType.Int32, a_int_id_bodega_destino)

        ' These parameters carry the inherited document values unconditionally, whether or not
        ' they differ from what was loaded.
        m_db.AddInParameter(dbCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbCommand, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
        m_db.AddInParameter(dbCommand, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
        m_db.AddInParameter(dbCommand, "@p_prefijo", DbType.String, a_str_prefijo)
        m_db.AddInParameter(dbCommand, "@p_subtotal", DbType.Double, a_dbl_subtotal)
        m_db.AddInParameter(dbCommand, "@p_descuento", DbType.Double, a_dbl_descuento)
        m_db.AddInParameter(dbCommand, "@p_iva", DbType.Double, a_dbl_iva)
        m_db.AddInParameter(dbCommand, "@p_total", DbType.Double, a_dbl_total)
        m_db.AddInParameter(dbCommand, "@p_costo", DbType.Double, a_dbl_costo)
        m_db.AddInParameter(dbCommand, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
        m_db.AddInParameter(dbCommand, "@p_trm", DbType.Double, a_dbl_trm)
        m_db.AddInParameter(dbCommand, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
        m_db.AddInParameter(dbCommand, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
        m_db.AddInParameter(dbCommand, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
        m_db.AddInParameter(dbCommand, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
        m_db.AddInParameter(dbCommand, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
        m_db.AddInParameter(dbCommand, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(dbCommand, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
        m_db.AddInParameter(dbCommand, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
        m_db.AddInParameter(dbCommand, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
        m_db.AddInParameter(dbCommand, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
        m_db.AddInParameter(dbCommand, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
        m_db.AddInParameter(dbCommand, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
        m_db.AddInParameter(dbCommand, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
        m_db.AddInParameter(dbCommand, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)
        Try

            ' With a caller's transaction the update runs inside it, so it commits or rolls back
            ' together with the caller's other work; without one, the command runs on its own.
            If Not p_trn Is Nothing Then
                lC_int_reg = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                lC_int_reg = m_db.ExecuteNonQuery(dbCommand)
            End If

        Catch lC_Exception As Exception
            ' Only the message is returned, without a class-name prefix. The affected row count is
            ' discarded, so an id that matches no row still yields an empty string.
            lC_str_Error = lC_Exception.Message()

        End Try

        Return lC_str_Error
    End Function

    ''' <summary>
    ''' Inserts a new record with the given uid and eid plus every a_ transfer and document field,
    ''' changed or not. The result string comes from the inherited f_str_crearDocumento.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' crear conexion a la base de datos
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim lC_reader As SqlDataReader = Nothing

        ' instrucciones a base de datos
        Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_traslado")
        Dim errorBaseDatos As String = ""

        ' Stored before the command runs, so f_str_getUid and f_str_getEid return these values
        ' even if the insert later fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        dbCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, m_str_uid)

        m_db.AddInParameter(dbCommand, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(dbCommand, "@p_documento_traslado", DbType.String, a_str_documento_traslado)

        m_db.AddInParameter(dbCommand, "@p_id_bodega_origen", DbType.Int32, a_int_id_bodega_origen)

        m_db.AddInParameter(dbCommand, "@p_id_bodega_destino", DbType.Int32, a_int_id_bodega_destino)

        m_db.AddInParameter(dbCommand, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
        m_db.AddInParameter(dbCommand, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
        m_db.AddInParameter(dbCommand, "@p_prefijo", DbType.String, a_str_prefijo)
        m_db.AddInParameter(dbCommand, "@p_subtotal", DbType.Double, a_dbl_subtotal)
        m_db.AddInParameter(dbCommand, "@p_descuento", DbType.Double, a_dbl_descuento)
        m_db.AddInParameter(dbCommand, "@p_iva", DbType.Double, a_dbl_iva)
        m_db.AddInParameter(dbCommand, "@p_total", DbType.Double, a_dbl_total)
        m_db.AddInParameter(dbCommand, "@p_costo", DbType.Double, a_dbl_costo)
        m_db.AddInParameter(dbCommand, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
        m_db.AddInParameter(dbCommand, "@p_trm", DbType.Double, a_dbl_trm)
        m_db.AddInParameter(dbCommand, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
        m_db.AddInParameter(dbCommand, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
        m_db.AddInParameter(dbCommand, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
        m_db.AddInParameter(dbCommand, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
        m_db.AddInParameter(dbCommand, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
        m_db.AddInParameter(dbCommand, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(dbCommand, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
        m_db.AddInParameter(dbCommand, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
        m_db.AddInParameter(dbCommand, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(dbCommand, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
        m_db.AddInParameter(dbCommand, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
        m_db.AddInParameter(dbCommand, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
        m_db.AddInParameter(dbCommand, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
        m_db.AddInParameter(dbCommand, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
        m_db.AddInParameter(dbCommand, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
        m_db.AddInParameter(dbCommand, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)

        ' The same user id is recorded as both creator and modifier of the new record.
        m_db.AddInParameter(dbCommand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)

        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        ' The fully built command and the optional transaction are passed to the base class
        ' method, whose string result is returned unchanged.
        Return Me.f_str_crearDocumento(dbCommand, p_trn)

    End Function


    ''' <summary>
    ''' Sets the active flag of record a_int_id to a_bol_active, which is sent whether or not it
    ''' differs from m_bol_active; m_bol_active is not updated afterwards. Returns an empty string
    ''' on success or a message prefixed with the class name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim lC_int_reg As Integer
        Dim lC_str_Error As String = ""

        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("act_doc_documento_traslado")
        dbCommand.CommandType = CommandType.StoredProcedure

        'parametros de entrada
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(dbCommand, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try


            If Not p_trn Is Nothing Then
                lC_int_reg = m_db.ExecuteNonQuery(dbCommand, p_trn)
            Else
                lC_int_reg = m_db.ExecuteNonQuery(dbCommand)
            End If


        Catch lC_Exception As Exception
            lC_str_Error = Me.GetType().Name + " - f_strActivar : " + lC_Exception.Message()

        End Try

        Return lC_str_Error
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar for callers holding only an id and a flag as text; it builds its
    ''' own connection each call. A Nothing transaction runs the command on its own.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String

        Dim lC_int_reg As Integer
        Dim lC_str_Error As String = ""

        ' crear conexion a la base de datos
        Dim lC_db_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ' instrucciones a base de datos
        Dim dbCommand As Common.DbCommand = lC_db_base.GetSqlStringCommand("act_doc_documento_traslado")
        dbCommand.CommandType = CommandType.StoredProcedure

        'parametros de entrada
        lC_db_base.AddInParameter(dbCommand, "@p_id", DbType.Int32, CInt(p_int_id))
        ' The text "0" gives False and any other text, including "1", "true" or an empty string,
        ' gives True. The CInt of p_int_id on the line above runs outside the Try, so a
        ' non-numeric id throws instead of returning a message.
        lC_db_base.AddInParameter(dbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        lC_db_base.AddInParameter(dbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try

            If Not p_trn Is Nothing Then
                lC_int_reg = lC_db_base.ExecuteNonQuery(dbCommand, p_trn)
            Else
                lC_int_reg = lC_db_base.ExecuteNonQuery(dbCommand)
            End If

        Catch lC_Exception As Exception
            ' Unlike f_strActivar, the message has no class name in front.
            lC_str_Error = " - f_strActivarXID : " + lC_Exception.Message()

        End Try

        Return lC_str_Error
    End Function

    ''' <summary>
    ''' Returns a table of records from a selection procedure, passing filter, order and field list
    ''' straight to it as strings. Database errors are rethrown as a new exception with the function
    ''' name in front.
    ''' </summary>
    Public Shared Function f_dttdoc_documento_traslados(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim ldts_Datos As New DataSet()
        Dim dbCommand As Common.DbCommand


        Dim db_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        ' An empty eid chooses the procedure without @p_eid; any other value chooses the _m
        ' procedure and passes the eid to it.
        If p_str_eid = "" Then
            'instruccion a base de datos
            dbCommand = db_base.GetSqlStringCommand("sel_doc_documento_traslados")
        Else
            'instruccion a base de datos
            dbCommand = db_base.GetSqlStringCommand("sel_doc_documento_traslados_m")
            db_base.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)

        End If

        dbCommand.CommandType = CommandType.StoredProcedure
        'parametros de entrada
        If p_str_filtro <> "" Then db_base.AddInParameter(dbCommand, "@p_filtro", DbType.String, p_str_filtro)
        ' As with the filter on the line above, an empty order or field list is left off the
        ' command rather than sent as an empty string.
        If p_str_orden <> "" Then db_base.AddInParameter(dbCommand, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db_base.AddInParameter(dbCommand, "@p_campos", DbType.String, p_str_campos)

        Try

            ' ejecutar instrucciones a base de datos 

            ldts_Datos = db_base.ExecuteDataSet(dbCommand)

            ' procesar respuesta
            ldts_Datos.Tables(0).TableName = "doc_documento.traslado"

            ' Only the first result table is returned, named doc_documento.traslado; the list
            ' function below names its table doc_documento_traslado, so lookups by name must use
            ' the right one. A result with no tables throws and is wrapped below.
            Return ldts_Datos.Tables(0)

        Catch lC_Exception As Exception

            Throw New Exception("f_dttdoc_documento.traslados : " + lC_Exception.Message())

        End Try

    End Function

    ''' <summary>
    ''' Returns a table from a listing procedure that takes no filter, order or field parameters;
    ''' the eid rule is the same as in f_dttdoc_documento_traslados.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_traslados(ByVal p_str_eid As String) As DataTable

        Dim ldts_Datos As New DataSet
        '  crear conexion a la base de datos
        Dim db_base As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim dbCommand As Common.DbCommand

        If p_str_eid = "" Then
            ' instruccion a base de datos
            dbCommand = db_base.GetSqlStringCommand("lis_doc_documento_traslados")
        Else
            ' instruccion a base de datos
            dbCommand = db_base.GetSqlStringCommand("lis_doc_documento_traslados_m")

            db_base.AddInParameter(dbCommand, "@p_eid", DbType.String, p_str_eid)

        End If


        dbCommand.CommandType = CommandType.StoredProcedure


        Try

            ' ejecutar instrucciones a base de datos 
            ldts_Datos = db_base.ExecuteDataSet(dbCommand)

            ' procesar respuesta
            ldts_Datos.Tables(0).TableName = "doc_documento_traslado"

            Return ldts_Datos.Tables(0)

        Catch lC_Exception As Exception

            ' The message starts with " - " followed by the function name.
            Throw New Exception(" - f_dttListadoc_documento.traslados : " + lC_Exception.Message())

        End Try

    End Function

    ' Dataset Auxiliares


    Public Sub f_str_enlazarAuxiliares()

        ' Fills the two display texts for the bodegas of record a_int_id from the
        ' reg_doc_documento_traslado_aux procedure, so a_int_id must be set first, either by the
        ' loading constructor or by the caller.
        Dim lC_ds_datos As DataSet = New DataSet()

        ' instrucciones a base de datos
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_traslado_aux")
        dbCommand.CommandType = CommandType.StoredProcedure

        'parametros de entrada
        m_db.AddInParameter(dbCommand, "@p_id", DbType.Int32, a_int_id)

        Try
            lC_ds_datos = m_db.ExecuteDataSet(dbCommand)

            ' The texts change only when the result holds exactly one table with exactly one row;
            ' for example, zero rows or two tables leave any earlier text in place without an
            ' error.
            If (lC_ds_datos.Tables.Count = 1 AndAlso lC_ds_datos.Tables(0).Rows.Count = 1) Then
                ' A DBNull in either column makes the CType conversion throw, and that surfaces
                ' through the wrapped exception below.
                a_str_bodega_origen_aux = CType(lC_ds_datos.Tables(0).Rows(0)("bodega_origen"), String)
                a_str_bodega_destino_aux = CType(lC_ds_datos.Tables(0).Rows(0)("bodega_destino"), String)
            End If

        Catch lC_Exception As Exception

            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + lC_Exception.Message())

        End Try

    End Sub

    ''' <summary>
    ''' Runs the ins_doc_documento_traslado_aux procedure with the uid, transfer text and the names
    ''' and codes of both bodegas, then returns the v_count value as text. On failure it returns the
    ''' exception message instead, so a caller tells a count from an error only by the string's
    ''' content.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_traslado_aux(ByVal p_str_uid As String, _
                                ByVal p_str_documento_traslado As String, _
                                ByVal p_str_documento_traslado_bodega_origen_bodega As String, _
                                ByVal p_str_documento_traslado_bodega_origen_bodega_codigo As String, _
                                ByVal p_str_documento_traslado_bodega_destino_bodega As String, _
                                ByVal p_str_documento_traslado_bodega_destino_bodega_codigo As String) As String

        Dim lC_ds_datos As DataSet = New DataSet()
        Dim lC_resultado As String = ""

        ' instrucciones a base de datos
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_traslado_aux")
        dbCommand.CommandType = CommandType.StoredProcedure

        'parametros de entrada
        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbCommand, "@p_documento_traslado", DbType.String, p_str_documento_traslado)
        m_db.AddInParameter(dbCommand, "@p_documento_traslado_bodega_origen_bodega", DbType.String, p_str_documento_traslado_bodega_origen_bodega)
        m_db.AddInParameter(dbCommand, "@p_documento_traslado_bodega_origen_bodega_codigo", DbType.String, p_str_documento_traslado_bodega_origen_bodega_codigo)
        m_db.AddInParameter(dbCommand, "@p_documento_traslado_bodega_destino_bodega", DbType.String, p_str_documento_traslado_bodega_destino_bodega)
        m_db.AddInParameter(dbCommand, "@p_documento_traslado_bodega_destino_bodega_codigo", DbType.String, p_str_documento_traslado_bodega_destino_bodega_codigo)


        Try
            lC_ds_datos = m_db.ExecuteDataSet(dbCommand)

            ' Reads v_count from the first row of the last result table, whatever the number of
            ' tables; an empty last table or a missing column throws and becomes the returned
            ' message.
            lC_resultado = lC_ds_datos.Tables(lC_ds_datos.Tables.Count - 1).Rows(0).Item("v_count")

            ' Dispose is reached only on the success path; after a failure the data set is left
            ' for garbage collection.
            lC_ds_datos.Dispose()

        Catch lC_Exception As Exception
            lC_resultado = lC_Exception.Message()
        End Try

        Return lC_resultado

    End Function

    ''' <summary>
    ''' Same procedure, parameters and return rule as f_strActualizar_doc_documento_traslado_aux:
    ''' v_count as text on success, the exception message on failure.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_traslado_aux(ByVal p_str_uid As String, _
                                                    ByVal p_str_documento_traslado As String, _
                                                    ByVal p_str_documento_traslado_bodega_origen_bodega As String, _
                                                    ByVal p_str_documento_traslado_bodega_origen_bodega_codigo As String, _
                                                    ByVal p_str_documento_traslado_bodega_destino_bodega As String, _
                                                    ByVal p_str_documento_traslado_bodega_destino_bodega_codigo As String) As String

        Dim lC_ds_datos As DataSet = New DataSet()
        Dim lC_resultado As String = ""

        ' instrucciones a base de datos
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dbCommand As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_traslado_aux")
        dbCommand.CommandType = CommandType.StoredProcedure

        'parametros de entrada
        m_db.AddInParameter(dbCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbCommand, "@p_documento_traslado", DbType.String, p_str_documento_traslado)
        m_db.AddInParameter(dbCommand, "@p_documento_traslado_bodega_origen_bodega", DbType.String, p_str_documento_traslado_bodega_origen_bodega)
        m_db.AddInParameter(dbCommand, "@p_documento_traslado_bodega_origen_bodega_codigo", DbType.String, p_str_documento_traslado_bodega_origen_bodega_codigo)
        m_db.AddInParameter(dbCommand, "@p_documento_traslado_bodega_destino_bodega", DbType.String, p_str_documento_traslado_bodega_destino_bodega)
        m_db.AddInParameter(dbCommand, "@p_documento_traslado_bodega_destino_bodega_codigo", DbType.String, p_str_documento_traslado_bodega_destino_bodega_codigo)


        Try
            lC_ds_datos = m_db.ExecuteDataSet(dbCommand)

            ' v_count comes from the first row of the last result table, converted implicitly to
            ' String.
            lC_resultado = lC_ds_datos.Tables(lC_ds_datos.Tables.Count - 1).Rows(0).Item("v_count")

            lC_ds_datos.Dispose()

        Catch lC_Exception As Exception
            lC_resultado = lC_Exception.Message()
        End Try

        Return lC_resultado

    End Function

End Class
End Namespace
