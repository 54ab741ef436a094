' Maps one row of the rental settlement detail table to an object and runs its stored procedures
' for read, insert, update, activation and listing. Each field exists twice: the public a_ fields
' are what callers edit, and the private m_ fields hold the values last loaded by the reading
' constructor. f_strActualizar compares the two and sends only changed columns. Instance writes
' return an error message or an empty string on success, while the shared queries throw with the
' method name prepended. The database handle is rebuilt on demand so the methods still work after
' the object has been deserialized.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
    ''' <remarks>Clase que presenta los métodos para manipular la tabla alq_detalleLiquidacion en la base de datos</remarks>
    <System.Serializable()> _
    Public Class alq_detalleLiquidacion

#Region "Atributos Tabla alq_detalleLiquidacion"
        ''' <summary>
        ''' Public working values that callers read and edit. Insert sends all of them. Update sends
        ''' only those that differ from their m_ twin.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_detalleLiquidacion As String = ""
        Public a_str_detalleLiquidacion_codigo As String = ""
        Public a_int_cantidad As Integer = 0
        Public a_int_dias As Integer = 0
        ''' <summary>
        ''' The 1900-01-01 default is the value kept when the object is new or when the column came
        ''' back null.
        ''' </summary>
        Public a_dat_fechaInicio_fh As Date = New Date(1900, 01, 01) 'Targeta Horas
        Public a_dat_fechaFin_fh As Date = New Date(1900, 01, 01) 'Targeta Horas
        Public a_int_id_itemDocumento As Integer = 0
        ''' <summary>
        ''' The _aux text fields are never read from the main record. Only f_str_enlazarAuxiliares
        ''' fills them, and no write method sends them.
        ''' </summary>
        Public a_str_itemDocumento_aux As String = ""
        Public a_int_id_detalleAlquiler As Integer = 0
        Public a_str_detalleAlquiler_aux As String = ""
        Public a_int_saldo As Integer = 0
        Public a_int_id_documento_movimiento As Integer = 0
        Public a_str_documento_movimiento_aux As String = ""
        Public a_dbl_horometro As Double = 0
        Public a_int_id_tarifa As Integer = 0
        Public a_str_tarifa_aux As String = ""
        Public a_int_id_evento As Integer = 0
        Public a_str_evento_aux As String = ""

        ''' <summary>
        ''' Snapshot of the loaded values. Only the reading constructor sets it, so after a load an
        ''' m_ field equals its a_ field until a caller edits the a_ field.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_detalleLiquidacion As String = ""
        Private m_str_detalleLiquidacion_codigo As String = ""
        Private m_int_cantidad As Integer = 0
        Private m_int_dias As Integer = 0
        Private m_dat_fechaInicio_fh As Date = New Date(1900, 01, 01) 'Targeta Horas
        Private m_dat_fechaFin_fh As Date = New Date(1900, 01, 01) 'Targeta Horas
        Private m_int_id_itemDocumento As Integer = 0
        Private m_str_itemDocumento_aux As String = ""
        Private m_int_id_detalleAlquiler As Integer = 0
        Private m_str_detalleAlquiler_aux As String = ""
        Private m_int_saldo As Integer = 0
        Private m_int_id_documento_movimiento As Integer = 0
        Private m_str_documento_movimiento_aux As String = ""
        Private m_dbl_horometro As Double = 0
        Private m_int_id_tarifa As Integer = 0
        Private m_str_tarifa_aux As String = ""
        Private m_int_id_evento As Integer = 0
        Private m_str_evento_aux As String = ""

#End Region

        ''' <summary>
        ''' Universal and company identifiers. They are set by the reading constructor or by
        ''' f_strInsertar, and exposed only through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id sent as the modifier on every write. The insert also sends it as the creator.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' NonSerialized leaves this handle Nothing after deserialization, which is why each write
        ''' and f_str_enlazarAuxiliares re-create it when it is Nothing. The reading constructor
        ''' relies on this initializer having just run.
        ''' </summary>
        <NonSerialized()> Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        ''' <summary>
        ''' Empty object with id 0 and user 0, usable for listing or for filling fields before
        ''' f_strInsertar.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Runs _obtenerUltimaFactura for one rental detail id and returns the first result table
        ''' as delivered, with no renaming or row checks.
        ''' </summary>
        Public Shared Function f_dtt_obtenerUltimaFechaFactura(p_int_idDetalleAlquiler As Integer) As DataTable
            Dim dts_lecVarVarios As New DataSet
            Dim dbc_comando As DbCommand
            Dim db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            dbc_comando = db_db.GetSqlStringCommand("_obtenerUltimaFactura")
            dbc_comando.CommandType = CommandType.StoredProcedure

            db_db.AddInParameter(dbc_comando, "@p_iddetalleAlquiler", DbType.Int32, p_int_idDetalleAlquiler)
            Try
                dts_lecVarVarios = db_db.ExecuteDataSet(dbc_comando)
            Catch ex As Exception
                Throw New Exception("f_dtt_obtenerUltimaFechaFactura : " + ex.Message)
            End Try
            ' Outside the Try on purpose only in the sense that any failure has already been
            ' rethrown above. Here the data set holds at least the table the procedure returned.
            Return dts_lecVarVarios.Tables(0)

        End Function

        Public Function f_str_getUid() As String
            Return Me.m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return Me.m_str_eid
        End Function

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return Me.m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Sets only the modifying user. Fields stay at their defaults, so this suits a new record
        ''' whose fields the caller fills before f_strInsertar.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads record p_id through reg_alq_detalleLiquidacion and copies each non-null column
        ''' into both the a_ and m_ fields. This makes the two sets equal, which is the baseline
        ''' f_strActualizar diffs against.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            Dim drd_lector As sqlDataReader = Nothing
            Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_alq_detalleLiquidacion")
            dbc_comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, p_id)
            Try
                drd_lector = m_db.ExecuteReader(dbc_comando)
                ' If no row matches, every field keeps its default and a_int_id stays 0, with no
                ' error raised.
                If drd_lector.Read() Then
                    ' The type-name test detects DBNull. A null column is skipped, so its field
                    ' keeps the default set in the declarations, for example 0 for cantidad or
                    ' 1900-01-01 for the dates.
                    If drd_lector.Item("id").GetType().ToString() <> "System.DBNull" Then
                        a_int_id = drd_lector.Item("id")
                        m_int_id = a_int_id
                    End If
                    If drd_lector.Item("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = drd_lector.Item("uid")
                    If drd_lector.Item("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = drd_lector.Item("eid")
                    If drd_lector.Item("active").GetType().ToString() <> "System.DBNull" Then
                        a_bol_active = drd_lector.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If drd_lector.Item("detalleLiquidacion").GetType().ToString() <> "System.DBNull" Then
                        a_str_detalleLiquidacion = drd_lector.Item("detalleLiquidacion")
                        m_str_detalleLiquidacion = a_str_detalleLiquidacion
                    End If
                    If drd_lector.Item("detalleLiquidacion_codigo").GetType().ToString() <> "System.DBNull" Then
                        a_str_detalleLiquidacion_codigo = drd_lector.Item("detalleLiquidacion_codigo")
                        m_str_detalleLiquidacion_codigo = a_str_detalleLiquidacion_codigo
                    End If
                    If drd_lector.Item("cantidad").GetType().ToString() <> "System.DBNull" Then
                        a_int_cantidad = drd_lector.Item("cantidad")
                        m_int_cantidad = a_int_cantidad
                    End If
                    If drd_lector.Item("dias").GetType().ToString() <> "System.DBNull" Then
                        a_int_dias = drd_lector.Item("dias")
                        m_int_dias = a_int_dias
                    End If
                    If drd_lector.Item("fechaInicio_fh").GetType().ToString() <> "System.DBNull" Then
                        a_dat_fechaInicio_fh = drd_lector.Item("fechaInicio_fh")
                        m_dat_fechaInicio_fh = a_dat_fechaInicio_fh
                    End If
                    If drd_lector.Item("fechaFin_fh").GetType().ToString() <> "System.DBNull" Then
                        a_dat_fechaFin_fh = drd_lector.Item("fechaFin_fh")
                        m_dat_fechaFin_fh = a_dat_fechaFin_fh
                    End If
                    If drd_lector.Item("id_itemDocumento").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_itemDocumento = drd_lector.Item("id_itemDocumento")
                        m_int_id_itemDocumento = a_int_id_itemDocumento
                    End If
                    If drd_lector.Item("id_detalleAlquiler").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_detalleAlquiler = drd_lector.Item("id_detalleAlquiler")
                        m_int_id_detalleAlquiler = a_int_id_detalleAlquiler
                    End If
                    If drd_lector.Item("saldo").GetType().ToString() <> "System.DBNull" Then
                        a_int_saldo = drd_lector.Item("saldo")
                        m_int_saldo = a_int_saldo
                    End If
                    If drd_lector.Item("id_documento_movimiento").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_documento_movimiento = drd_lector.Item("id_documento_movimiento")
                        m_int_id_documento_movimiento = a_int_id_documento_movimiento
                    End If
                    If drd_lector.Item("horometro").GetType().ToString() <> "System.DBNull" Then
                        a_dbl_horometro = drd_lector.Item("horometro")
                        m_dbl_horometro = a_dbl_horometro
                    End If
                    If drd_lector.Item("id_tarifa").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_tarifa = drd_lector.Item("id_tarifa")
                        m_int_id_tarifa = a_int_id_tarifa
                    End If
                    If drd_lector.Item("id_evento").GetType().ToString() <> "System.DBNull" Then
                        a_int_id_evento = drd_lector.Item("id_evento")
                        m_int_id_evento = a_int_id_evento
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before rethrowing. Finally then finds it already closed and
                ' skips the second Close.
                If Not drd_lector Is Nothing Then
                    If Not drd_lector.IsClosed() Then
                        drd_lector.Close()
                    End If
                End If
                Throw New Exception(Me.GetType().Name() + "- New   : " + ex.Message)
            Finally
                If Not drd_lector Is Nothing Then
                    If Not drd_lector.IsClosed() Then
                        drd_lector.Close()
                    End If
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim int_resultado As Integer
            Dim str_retorno As String = ""

            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("upd_alq_detalleLiquidacion")
            dbc_comando.CommandType = CommandType.StoredProcedure

            ' The id is always sent, because it selects the row. It comes from the a_ field, so a
            ' caller-changed a_int_id targets a different row.
            m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
            ' An unchanged field adds no parameter, so the procedure receives only the edited
            ' columns. The m_ values are not refreshed afterwards, so a second call on the same
            ' object resends the same differences.
            If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
            If a_str_detalleLiquidacion <> m_str_detalleLiquidacion Then m_db.AddInParameter(dbc_comando, "@p_detalleLiquidacion", DbType.String, a_str_detalleLiquidacion)
            If a_str_detalleLiquidacion_codigo <> m_str_detalleLiquidacion_codigo Then m_db.AddInParameter(dbc_comando, "@p_detalleLiquidacion_codigo", DbType.String, a_str_detalleLiquidacion_codigo)
            If a_int_cantidad <> m_int_cantidad Then m_db.AddInParameter(dbc_comando, "@p_cantidad", DbType.Int32, a_int_cantidad)
            If a_int_dias <> m_int_dias Then m_db.AddInParameter(dbc_comando, "@p_dias", DbType.Int32, a_int_dias)
            If a_dat_fechaInicio_fh <> m_dat_fechaInicio_fh Then m_db.AddInParameter(dbc_comando, "@p_fechaInicio_fh", DbType.DateTime, a_dat_fechaInicio_fh)
            If a_dat_fechaFin_fh <> m_dat_fechaFin_fh Then m_db.AddInParameter(dbc_comando, "@p_fechaFin_fh", DbType.DateTime, a_dat_fechaFin_fh)
            If a_int_id_itemDocumento <> m_int_id_itemDocumento Then m_db.AddInParameter(dbc_comando, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
            If a_int_id_detalleAlquiler <> m_int_id_detalleAlquiler Then m_db.AddInParameter(dbc_comando, "@p_id_detalleAlquiler", DbType.Int32, a_int_id_detalleAlquiler)
            If a_int_saldo <> m_int_saldo Then m_db.AddInParameter(dbc_comando, "@p_saldo", DbType.Int32, a_int_saldo)
            If a_int_id_documento_movimiento <> m_int_id_documento_movimiento Then m_db.AddInParameter(dbc_comando, "@p_id_documento_movimiento", DbType.Int32, a_int_id_documento_movimiento)
            If a_dbl_horometro <> m_dbl_horometro Then m_db.AddInParameter(dbc_comando, "@p_horometro", DbType.Double, a_dbl_horometro)
            If a_int_id_tarifa <> m_int_id_tarifa Then m_db.AddInParameter(dbc_comando, "@p_id_tarifa", DbType.Int32, a_int_id_tarifa)
            If a_int_id_evento <> m_int_id_evento Then m_db.AddInParameter(dbc_comando, "@p_id_evento", DbType.Int32, a_int_id_evento)

            ' The user id is added unconditionally, so a call with no field changes still executes
            ' the procedure with just the id and user.
            m_db.AddInParameter(dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' With a transaction the command runs inside it, so the caller controls commit or
            ' rollback. Without one it runs on its own connection.
            Try
                If Not p_trn Is Nothing Then
                    int_resultado = m_db.ExecuteNonQuery(dbc_comando, p_trn)
                Else
                    int_resultado = m_db.ExecuteNonQuery(dbc_comando)
                End If
            Catch ex As Exception
                ' Errors are not thrown. The caller must treat any non-empty return as failure,
                ' and the affected-row count is not checked.
                str_retorno = ex.Message
            End Try
            Return str_retorno

        End Function

        ''' <summary>
        ''' Stores the given uid and eid on the object, sends every a_ field to
        ''' ins_alq_detalleLiquidacion, and reads the new id from the first returned row into
        ''' a_int_id. It returns an empty string on success or a message otherwise.
        ''' </summary>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim drd_lector As sqlDataReader = Nothing
            Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_alq_detalleLiquidacion")
            Dim str_retorno As String = ""

            ' Asignación de los identificadores universales y de empresa

            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            dbc_comando.CommandType = CommandType.StoredProcedure

            ' The uid and eid are kept in m_ fields before sending, so f_str_getUid and
            ' f_str_getEid report them even if the insert fails.
            m_db.AddInParameter(dbc_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, m_str_eid)

            ' All columns are sent regardless of change, with defaults such as 0 or 1900-01-01 for
            ' fields the caller did not set. a_bol_active is not among them; f_strActivar is what
            ' sends it.
            m_db.AddInParameter(dbc_comando, "@p_detalleLiquidacion", DbType.String, a_str_detalleLiquidacion)
            m_db.AddInParameter(dbc_comando, "@p_detalleLiquidacion_codigo", DbType.String, a_str_detalleLiquidacion_codigo)
            m_db.AddInParameter(dbc_comando, "@p_cantidad", DbType.Int32, a_int_cantidad)
            m_db.AddInParameter(dbc_comando, "@p_dias", DbType.Int32, a_int_dias)
            m_db.AddInParameter(dbc_comando, "@p_fechaInicio_fh", DbType.DateTime, a_dat_fechaInicio_fh)
            m_db.AddInParameter(dbc_comando, "@p_fechaFin_fh", DbType.DateTime, a_dat_fechaFin_fh)
            m_db.AddInParameter(dbc_comando, "@p_id_itemDocumento", DbType.Int32, a_int_id_itemDocumento)
            m_db.AddInParameter(dbc_comando, "@p_id_detalleAlquiler", DbType.Int32, a_int_id_detalleAlquiler)
            m_db.AddInParameter(dbc_comando, "@p_saldo", DbType.Int32, a_int_saldo)
            m_db.AddInParameter(dbc_comando, "@p_id_documento_movimiento", DbType.Int32, a_int_id_documento_movimiento)
            m_db.AddInParameter(dbc_comando, "@p_horometro", DbType.Double, a_dbl_horometro)
            m_db.AddInParameter(dbc_comando, "@p_id_tarifa", DbType.Int32, a_int_id_tarifa)
            m_db.AddInParameter(dbc_comando, "@p_id_evento", DbType.Int32, a_int_id_evento)

            ' The same user is recorded as both creator and modifier.
            m_db.AddInParameter(dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If Not p_trn Is Nothing Then
                    drd_lector = m_db.ExecuteReader(dbc_comando, p_trn)
                Else
                    drd_lector = m_db.ExecuteReader(dbc_comando)
                End If

                ' The procedure is expected to return a row with an id column. Only a_int_id is
                ' updated; the m_ snapshot keeps its previous values.
                If drd_lector.Read() Then
                    a_int_id = drd_lector.Item("id")
                Else
                    ' A result with no row is reported as a failure message even though no
                    ' exception occurred.
                    str_retorno = "No se insertó el registro"
                End If
            Catch ex As Exception
                str_retorno = ex.Message
            Finally
                If Not drd_lector Is Nothing Then
                    If Not drd_lector.IsClosed() Then
                        drd_lector.Close()
                    End If
                End If
            End Try
            Return str_retorno

        End Function

        ''' <summary>
        ''' Sends act_alq_detalleLiquidacion with the current a_int_id, a_bol_active and user. This
        ''' lets a caller toggle a_bol_active and persist just that flag, with the same
        ''' empty-string-on-success contract as the other writes.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim int_resultado As Integer
            Dim str_retorno As String = ""

            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("act_alq_detalleLiquidacion")
            dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    int_resultado = m_db.ExecuteNonQuery(dbc_comando, p_trn)
                Else
                    int_resultado = m_db.ExecuteNonQuery(dbc_comando)
                End If
            Catch ex As Exception
                str_retorno = Me.GetType().Name() + " - f_strActivar : " + ex.Message
            End Try
            Return str_retorno
        End Function


        ''' <summary>
        ''' Shared form of f_strActivar for callers that hold only an id and a flag as text. It
        ''' builds its own database handle, and the transaction may be Nothing.
        ''' </summary>
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
            Dim int_resultado As Integer
            Dim str_retorno As String = ""
            Dim db_BaseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbc_comando As DbCommand = db_BaseDatos.GetSqlStringCommand("act_alq_detalleLiquidacion")
            dbc_comando.CommandType = CommandType.StoredProcedure
            ' CInt runs before the Try, so a non-numeric p_int_id throws to the caller instead of
            ' being returned as a message.
            db_BaseDatos.AddInParameter(dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact text "0" means inactive. Any other value, including "1", "false" or
            ' an empty string, is sent as True.
            db_BaseDatos.AddInParameter(dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db_BaseDatos.AddInParameter(dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If Not p_trn Is Nothing Then
                    int_resultado = db_BaseDatos.ExecuteNonQuery(dbc_comando, p_trn)
                Else
                    int_resultado = db_BaseDatos.ExecuteNonQuery(dbc_comando)
                End If
            Catch ex As Exception
                str_retorno = " - f_strActivarXID : " + ex.Message
            End Try
            Return str_retorno

        End Function

        Public Shared Function f_dttalq_detalleLiquidaciones(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable
            Dim dts_lecVarVarios As New DataSet
            Dim dbc_comando As DbCommand

            Dim db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' For example, p_str_eid = "" calls sel_alq_detalleLiquidaciones with no @p_eid. A
            ' non-empty value calls sel_alq_detalleLiquidaciones_m with @p_eid set to it.
            If p_str_eid = "" Then
                dbc_comando = db_db.GetSqlStringCommand("sel_alq_detalleLiquidaciones")
            Else
                dbc_comando = db_db.GetSqlStringCommand("sel_alq_detalleLiquidaciones_m")
                db_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            dbc_comando.CommandType = CommandType.StoredProcedure

            ' Empty strings add no parameter, so the procedure applies its own default for each
            ' omitted argument.
            If p_str_filtro <> "" Then db_db.AddInParameter(dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then db_db.AddInParameter(dbc_comando, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then db_db.AddInParameter(dbc_comando, "@p_campos", DbType.String, p_str_campos)

            Try
                dts_lecVarVarios = db_db.ExecuteDataSet(dbc_comando)
                ' The first table is renamed so that consumers binding by table name see
                ' alq_detalleLiquidacion.
                dts_lecVarVarios.Tables(0).TableName = "alq_detalleLiquidacion"
                Return dts_lecVarVarios.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttalq_detalleLiquidaciones : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same eid-based choice between the plain and _m procedure as
        ''' f_dttalq_detalleLiquidaciones, for the lis_ procedures, with no filter, order or column
        ''' arguments.
        ''' </summary>
        Public Shared Function f_dttListaalq_detalleLiquidaciones(p_str_eid As String) As DataTable
            Dim dts_lecVarVarios As New DataSet
            Dim dbc_comando As DbCommand

            Dim db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                dbc_comando = db_db.GetSqlStringCommand("lis_alq_detalleLiquidaciones")
            Else
                dbc_comando = db_db.GetSqlStringCommand("lis_alq_detalleLiquidaciones_m")
                db_db.AddInParameter(dbc_comando, "@p_eid", DbType.String, p_str_eid)
            End If

            dbc_comando.CommandType = CommandType.StoredProcedure

            Try
                dts_lecVarVarios = db_db.ExecuteDataSet(dbc_comando)
                dts_lecVarVarios.Tables(0).TableName = "alq_detalleLiquidacion"
                Return dts_lecVarVarios.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListaalq_detalleLiquidaciones : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Fills the _aux display strings for the record in a_int_id from
        ''' reg_alq_detalleLiquidacion_aux. It needs a_int_id set first, normally by the reading
        ''' constructor or f_strInsertar.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim dts_data As New DataSet
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbc_comando As DbCommand = m_db.GetSqlStringCommand("reg_alq_detalleLiquidacion_aux")
            dbc_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbc_comando, "@p_id", DbType.Int32, a_int_id)
            Try
                dts_data = m_db.ExecuteDataSet(dbc_comando)
                ' The fields are written only when exactly one table with exactly one row comes
                ' back. For zero or several rows the _aux strings keep their current values
                ' silently.
                If dts_data.Tables.Count = 1 AndAlso dts_data.Tables(0).Rows.Count = 1 Then
                    ' The columns are assigned straight to strings. A null column therefore raises
                    ' a conversion error, which the Catch rethrows prefixed with the class and
                    ' method name.
                    a_str_itemDocumento_aux = dts_data.Tables(0).Rows(0).Item("itemDocumento")
                    a_str_detalleAlquiler_aux = dts_data.Tables(0).Rows(0).Item("detalleAlquiler")
                    a_str_documento_movimiento_aux = dts_data.Tables(0).Rows(0).Item("documento_movimiento")
                    a_str_tarifa_aux = dts_data.Tables(0).Rows(0).Item("tarifa")
                    a_str_evento_aux = dts_data.Tables(0).Rows(0).Item("evento")
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name() + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub


    End Class
End Namespace
