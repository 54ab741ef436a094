' Maps one doc_documento_entrada record to the database through stored procedures, adding its own
' delivery, requester, receiving user, carrier, branch and adjustment fields to the inherited
' document fields. A caller either builds an empty instance, fills the a_ fields and calls
' f_strInsertar, or loads a record with the id constructor, edits a_ fields and calls
' f_strActualizar. That update sends every inherited field, but only those own fields that differ
' from the m_ snapshot. f_strActivar and the shared f_strActivarXID switch the active flag, the
' shared listing functions return DataTables without an instance, and f_str_enlazarAuxiliares
' fills display texts for the related user, carrier and branch. The update and activation methods
' return an error message instead of throwing, while the constructor, listings and
' f_str_enlazarAuxiliares throw wrapped exceptions.
Imports capaDatos
Imports Microsoft.Practices.EnterpriseLibrary.Data


Namespace capadatos.samm_datos


    ''' <summary>
    ''' Incoming goods document that extends doc_documento. The public a_ fields hold values the
    ''' caller may edit. The private m_ fields hold the values as last loaded or updated, and updates are built
    ''' by comparing the two sets. Every data call goes through a stored procedure.
    ''' </summary>
    <Serializable()> Public Class doc_documento_entrada
        Inherits doc_documento

        ''' <summary>
        ''' Insert sends every non-aux a_ field as it stands, so a field the caller never set
        ''' reaches the database with its default here: an empty string, 0 or False.
        ''' </summary>
        Public a_str_documento_entrada As String = "" 'Se asigna valor por defecto ""
        Public a_str_telefonoEntrega As String = ""
        Public a_str_direccionEntrega As String = ""
        Public a_str_asunto As String = ""
        Public a_str_observaciones As String = ""
        Public a_str_solicitante As String = ""
        Public a_int_id_usuario_recibe As Integer = 0
        ''' <summary>
        ''' The three _aux strings are display texts, filled only by f_str_enlazarAuxiliares;
        ''' neither insert nor update sends them, so changing them here does not change the stored
        ''' record.
        ''' </summary>
        Public a_str_usuario_recibe_aux As String = ""
        Public a_int_id_tercero_transportador As Integer = 0
        Public a_str_tercero_transportador_aux As String = ""
        Public a_int_id_sucursal As Integer = 0
        Public a_str_sucursal_aux As String = ""
        Public a_bol_esPorAjuste As Boolean = False

        ''' <summary>
        ''' Snapshot of the values as loaded by the constructor that takes an id. f_strActualizar
        ''' compares each a_ field with its m_ partner to decide which own fields to send, so these
        ''' change only when data is read from the database or after a successful update.
        ''' </summary>
        Dim m_str_documento_entrada As String = ""
        Dim m_str_telefonoEntrega As String = ""
        Dim m_str_direccionEntrega As String = ""
        Dim m_str_asunto As String = ""
        Dim m_str_observaciones As String = ""
        Dim m_str_solicitante As String = ""
        Dim m_int_id_usuario_recibe As Integer = 0
        Dim m_str_usuario_recibe_aux As String = ""
        Dim m_int_id_tercero_transportador As Integer = 0
        Dim m_str_tercero_transportador_aux As String = ""
        Dim m_int_id_sucursal As Integer = 0
        Dim m_str_sucursal_aux As String = ""
        Dim m_bol_esPorAjuste As Boolean = False

        ''' <summary>
        ''' m_str_uid and m_str_eid are written only by the id constructor, from the uid and eid
        ''' columns, and by f_strInsertar, from its arguments.
        ''' </summary>
        Dim m_str_uid As String = ""
        Dim m_str_eid As String = ""
        ''' <summary>
        ''' Acting user for every write: sent as the modifier on update and activation, and as both
        ''' creator and modifier on insert. Both constructors set it from their argument.
        ''' </summary>
        Dim m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' Not serialized, so after deserialization this is Nothing. f_strInsertar, f_strActualizar,
        ''' f_strActivar and f_str_enlazarAuxiliares rebuild it before use.
        ''' </summary>
        <NonSerialized()> Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

        ''' <summary>
        ''' These getters have no matching setters, so from outside the class uid and eid can be
        ''' changed only by calling f_strInsertar.
        ''' </summary>
        Function f_str_getUid() As String
            Return m_str_uid
        End Function
        Function f_str_getEid() As String
            Return m_str_eid
        End Function
        Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function


        'Constructor
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            ' Builds an empty instance for inserting. No row is read, so every own a_ and m_ field
            ' keeps its default and the two sets start out equal.
            MyBase.New(p_int_idUsuarioModifico)
            ' The database object is created up front here; later it is rebuilt only by the
            ' methods that test it for Nothing.
            m_db = capaDatos.conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            'sobreCargar el usuarioModificó
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

        End Sub

        ''' <summary>
        ''' Loads an existing record. The base constructor receives the same id, and the own columns
        ''' are then read from reg_doc_documento_entrada.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            MyBase.New(p_id, p_int_idUsuarioModifico)

            ' Starts as Nothing so that Catch and Finally can tell whether ExecuteReader ever
            ' returned a reader.
            Dim drd_lector As SqlClient.SqlDataReader = Nothing
            m_db = capaDatos.conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_entrada")
            ' GetSqlStringCommand builds a text command; switching CommandType makes the provider
            ' call the name as a stored procedure with the parameters added afterwards.
            cmd_comando.CommandType = CommandType.StoredProcedure
            'asigno el usuarioModificó
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, p_id)
            Try
                drd_lector = m_db.ExecuteReader(cmd_comando)
                ' Only the first row is used. If the id matches no row, Read returns False, the
                ' own fields keep their defaults and no exception is raised.
                If drd_lector.Read Then

                    ' Each column goes into both the a_ field and its m_ partner, so a following
                    ' f_strActualizar sends none of the own fields until the caller edits one. A
                    ' DBNull column is recognised by its runtime type name and skipped, so the
                    ' field keeps its current value.
                    If drd_lector("id").GetType().ToString() <> "System.DBNull" Then : a_int_id = drd_lector("id") : m_int_id = a_int_id : End If
                    ' uid and eid have no a_ partner; they go straight into the private snapshot
                    ' and are exposed only through the getters.
                    If drd_lector("uid").GetType().ToString() <> "System.DBNull" Then : m_str_uid = drd_lector("uid") : End If
                    If drd_lector("eid").GetType().ToString() <> "System.DBNull" Then : m_str_eid = drd_lector("eid") : End If
                    If drd_lector("active").GetType().ToString() <> "System.DBNull" Then : a_bol_active = drd_lector("active") : m_bol_active = a_bol_active : End If
                    ' The column name here contains a dot, while insert and update use the
                    ' parameter @p_documento_entrada; the reader needs the name exactly as the
                    ' procedure returns it.
                    If drd_lector("documento.entrada").GetType().ToString() <> "System.DBNull" Then : a_str_documento_entrada = drd_lector("documento.entrada") : m_str_documento_entrada = a_str_documento_entrada : End If
                    If drd_lector("telefonoEntrega").GetType().ToString() <> "System.DBNull" Then : a_str_telefonoEntrega = drd_lector("telefonoEntrega") : m_str_telefonoEntrega = a_str_telefonoEntrega : End If
                    If drd_lector("direccionEntrega").GetType().ToString() <> "System.DBNull" Then : a_str_direccionEntrega = drd_lector("direccionEntrega") : m_str_direccionEntrega = a_str_direccionEntrega : End If
                    If drd_lector("asunto").GetType().ToString() <> "System.DBNull" Then : a_str_asunto = drd_lector("asunto") : m_str_asunto = a_str_asunto : End If
                    If drd_lector("observaciones").GetType().ToString() <> "System.DBNull" Then : a_str_observaciones = drd_lector("observaciones") : m_str_observaciones = a_str_observaciones : End If
                    If drd_lector("solicitante").GetType().ToString() <> "System.DBNull" Then : a_str_solicitante = drd_lector("solicitante") : m_str_solicitante = a_str_solicitante : End If
                    If drd_lector("id_usuario_recibe").GetType().ToString() <> "System.DBNull" Then : a_int_id_usuario_recibe = drd_lector("id_usuario_recibe") : m_int_id_usuario_recibe = a_int_id_usuario_recibe : End If
                    If drd_lector("id_tercero_transportador").GetType().ToString() <> "System.DBNull" Then : a_int_id_tercero_transportador = drd_lector("id_tercero_transportador") : m_int_id_tercero_transportador = a_int_id_tercero_transportador : End If
                    If drd_lector("id_sucursal").GetType().ToString() <> "System.DBNull" Then : a_int_id_sucursal = drd_lector("id_sucursal") : m_int_id_sucursal = a_int_id_sucursal : End If
                    If drd_lector("esPorAjuste").GetType().ToString() <> "System.DBNull" Then : a_bol_esPorAjuste = drd_lector("esPorAjuste") : m_bol_esPorAjuste = a_bol_esPorAjuste : End If

                End If
            Catch ex As Exception
                ' The reader is closed here and again in Finally; the IsClosed check makes the
                ' second close do nothing.
                If Not drd_lector Is Nothing Then
                    If Not drd_lector.IsClosed Then drd_lector.Close()
                End If
                ' Only the runtime type name and the original message reach the caller in the new
                ' exception.
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If Not drd_lector Is Nothing Then
                    If Not drd_lector.IsClosed Then drd_lector.Close()
                End If
            End Try
        End Sub


        Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            Dim int_registrosAfectados As Integer
            Dim str_mensaje As String = ""
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("upd_doc_documento_entrada")
            cmd_comando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)

            ' The active flag and the own fields are compared with their snapshot and added only
            ' when they differ. Example: loaded with asunto "A", the caller sets "B" and changes
            ' nothing else, so @p_asunto is the only own parameter added; a second call with no
            ' edits adds none. Handling of omitted parameters is left to the stored procedure.
            If Not (a_bol_active = m_bol_active) Then
                m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            End If

            If a_str_documento_entrada <> m_str_documento_entrada Then
                m_db.AddInParameter(cmd_comando, "@p_documento_entrada", DbType.String, a_str_documento_entrada)
            End If
            If a_str_telefonoEntrega <> m_str_telefonoEntrega Then
                m_db.AddInParameter(cmd_comando, "@p_telefonoEntrega", DbType.String, a_str_telefonoEntrega)
            End If
            If a_str_direccionEntrega <> m_str_direccionEntrega Then
                m_db.AddInParameter(cmd_comando, "@p_direccionEntrega", DbType.String, a_str_direccionEntrega)
            End If
            If a_str_asunto <> m_str_asunto Then
                m_db.AddInParameter(cmd_comando, "@p_asunto", DbType.String, a_str_asunto)
            End If
            If a_str_observaciones <> m_str_observaciones Then
                m_db.AddInParameter(cmd_comando, "@p_observaciones", DbType.String, a_str_observaciones)
            End If
            If a_str_solicitante <> m_str_solicitante Then
                m_db.AddInParameter(cmd_comando, "@p_solicitante", DbType.String, a_str_solicitante)
            End If
            If Not (a_int_id_usuario_recibe = m_int_id_usuario_recibe) Then
                m_db.AddInParameter(cmd_comando, "@p_id_usuario_recibe", DbType.Int32, a_int_id_usuario_recibe)
            End If
            If Not (a_int_id_tercero_transportador = m_int_id_tercero_transportador) Then
                m_db.AddInParameter(cmd_comando, "@p_id_tercero_transportador", DbType.Int32, a_int_id_tercero_transportador)
            End If
            If Not (a_int_id_sucursal = m_int_id_sucursal) Then
                m_db.AddInParameter(cmd_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
            End If
            If Not (a_bol_esPorAjuste = m_bol_esPorAjuste) Then
                m_db.AddInParameter(cmd_comando, "@p_esPorAjuste", DbType.Boolean, a_bol_esPorAjuste)
            End If
            'Se establecen los campos que se afectarán
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            ' Every inherited document value from here on is sent on each call whether it changed
            ' or not; there is no snapshot comparison for these.
            m_db.AddInParameter(cmd_comando, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
            m_db.AddInParameter(cmd_comando, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
            m_db.AddInParameter(cmd_comando, "@p_prefijo", DbType.String, a_str_prefijo)
            m_db.AddInParameter(cmd_comando, "@p_subtotal", DbType.Double, a_dbl_subtotal)
            m_db.AddInParameter(cmd_comando, "@p_descuento", DbType.Double, a_dbl_descuento)
            m_db.AddInParameter(cmd_comando, "@p_iva", DbType.Double, a_dbl_iva)
            m_db.AddInParameter(cmd_comando, "@p_total", DbType.Double, a_dbl_total)
            m_db.AddInParameter(cmd_comando, "@p_costo", DbType.Double, a_dbl_costo)
            m_db.AddInParameter(cmd_comando, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
            m_db.AddInParameter(cmd_comando, "@p_trm", DbType.Double, a_dbl_trm)
            m_db.AddInParameter(cmd_comando, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
            m_db.AddInParameter(cmd_comando, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
            m_db.AddInParameter(cmd_comando, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
            m_db.AddInParameter(cmd_comando, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
            m_db.AddInParameter(cmd_comando, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            m_db.AddInParameter(cmd_comando, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
            m_db.AddInParameter(cmd_comando, "@p_id_documento", DbType.Int32, a_int_id_documento)
            m_db.AddInParameter(cmd_comando, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
            m_db.AddInParameter(cmd_comando, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
            m_db.AddInParameter(cmd_comando, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
            m_db.AddInParameter(cmd_comando, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
            m_db.AddInParameter(cmd_comando, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
            m_db.AddInParameter(cmd_comando, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
            m_db.AddInParameter(cmd_comando, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
            m_db.AddInParameter(cmd_comando, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
            m_db.AddInParameter(cmd_comando, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
            m_db.AddInParameter(cmd_comando, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)
            ' With p_trn the command runs on that transaction's connection; without it, the
            ' library opens and closes a connection for this single call.
            Try
                If Not p_trn Is Nothing Then
                    int_registrosAfectados = m_db.ExecuteNonQuery(cmd_comando, p_trn)
                Else
                    int_registrosAfectados = m_db.ExecuteNonQuery(cmd_comando)
                End If
                ' The snapshot is refreshed only after ExecuteNonQuery returns without throwing. A
                ' failed call leaves m_ unchanged, so a retry sends the same own parameters. The
                ' affected-row count is not examined, so a call that matches zero rows still
                ' refreshes the snapshot and returns an empty string.
                m_bol_active = a_bol_active
                m_str_documento_entrada = a_str_documento_entrada
                m_str_telefonoEntrega = a_str_telefonoEntrega
                m_str_direccionEntrega = a_str_direccionEntrega
                m_str_asunto = a_str_asunto
                m_str_observaciones = a_str_observaciones
                m_str_solicitante = a_str_solicitante
                m_int_id_usuario_recibe = a_int_id_usuario_recibe
                m_int_id_tercero_transportador = a_int_id_tercero_transportador
                m_int_id_sucursal = a_int_id_sucursal
                m_bol_esPorAjuste = a_bol_esPorAjuste
            Catch ex As Exception
                ' Failures are not thrown: the caller receives the exception message, and an empty
                ' string means the command ran.
                str_mensaje = ex.Message
            End Try
            Return str_mensaje
        End Function

        ''' <summary>
        ''' Crea un registro en la base de datos dependiendo de la entidad documento(un super tipo)
        ''' </summary>
        Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            ' Builds the insert with every own and inherited field, whatever the snapshot holds.
            Dim cmd_comando As Common.DbCommand
            Dim str_mensaje As String = ""
            Dim drd_lector As SqlClient.SqlDataReader = Nothing
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            cmd_comando = m_db.GetSqlStringCommand("ins_doc_documento_entrada")
            'Corresponde a los datos para llenar la tabla doc_documento "superclase"
            m_str_eid = p_str_eid
            ' Together with the previous line, this stores uid and eid in the snapshot before
            ' anything runs, so they keep the new values even if the insert fails.
            m_str_uid = p_str_uid
            cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, m_str_eid)
            ' This method never touches the own m_ snapshot, so after an insert a later
            ' f_strActualizar on the same instance compares against the values held before the
            ' insert.
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada", DbType.String, a_str_documento_entrada)
            m_db.AddInParameter(cmd_comando, "@p_telefonoEntrega", DbType.String, a_str_telefonoEntrega)
            m_db.AddInParameter(cmd_comando, "@p_direccionEntrega", DbType.String, a_str_direccionEntrega)
            m_db.AddInParameter(cmd_comando, "@p_asunto", DbType.String, a_str_asunto)
            m_db.AddInParameter(cmd_comando, "@p_observaciones", DbType.String, a_str_observaciones)
            m_db.AddInParameter(cmd_comando, "@p_solicitante", DbType.String, a_str_solicitante)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_recibe", DbType.Int32, a_int_id_usuario_recibe)
            m_db.AddInParameter(cmd_comando, "@p_id_tercero_transportador", DbType.Int32, a_int_id_tercero_transportador)
            m_db.AddInParameter(cmd_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
            m_db.AddInParameter(cmd_comando, "@p_esPorAjuste", DbType.Boolean, a_bol_esPorAjuste)
            'Se establecen los campos que se afectarán
            m_db.AddInParameter(cmd_comando, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
            m_db.AddInParameter(cmd_comando, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
            m_db.AddInParameter(cmd_comando, "@p_prefijo", DbType.String, a_str_prefijo)
            m_db.AddInParameter(cmd_comando, "@p_subtotal", DbType.Double, a_dbl_subtotal)
            m_db.AddInParameter(cmd_comando, "@p_descuento", DbType.Double, a_dbl_descuento)
            m_db.AddInParameter(cmd_comando, "@p_iva", DbType.Double, a_dbl_iva)
            m_db.AddInParameter(cmd_comando, "@p_total", DbType.Double, a_dbl_total)
            m_db.AddInParameter(cmd_comando, "@p_costo", DbType.Double, a_dbl_costo)
            m_db.AddInParameter(cmd_comando, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
            m_db.AddInParameter(cmd_comando, "@p_trm", DbType.Double, a_dbl_trm)
            m_db.AddInParameter(cmd_comando, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
            m_db.AddInParameter(cmd_comando, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
            m_db.AddInParameter(cmd_comando, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
            m_db.AddInParameter(cmd_comando, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
            m_db.AddInParameter(cmd_comando, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            m_db.AddInParameter(cmd_comando, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
            m_db.AddInParameter(cmd_comando, "@p_id_documento", DbType.Int32, a_int_id_documento)
            m_db.AddInParameter(cmd_comando, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
            m_db.AddInParameter(cmd_comando, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
            m_db.AddInParameter(cmd_comando, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
            m_db.AddInParameter(cmd_comando, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
            m_db.AddInParameter(cmd_comando, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
            m_db.AddInParameter(cmd_comando, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
            m_db.AddInParameter(cmd_comando, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
            m_db.AddInParameter(cmd_comando, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
            m_db.AddInParameter(cmd_comando, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
            m_db.AddInParameter(cmd_comando, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)

            'Se establecen los campos que se afectarán
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            ' The same acting user is recorded as creator and as last modifier.
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' The inherited f_str_crearDocumento receives the finished command together with
            ' p_trn, and its result is returned unchanged.
            Return f_str_crearDocumento(cmd_comando, p_trn)
        End Function

        ''' <summary>
        ''' Sends the active flag every time, unlike f_strActualizar, which adds it only when it
        ''' differs from the snapshot. m_bol_active is not refreshed here, so a later
        ''' f_strActualizar on the same instance still compares against the earlier value.
        ''' </summary>
        Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            Dim int_registrosAfectados As Integer
            Dim str_mensaje As String = ""
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("act_doc_documento_entrada")

            cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    int_registrosAfectados = m_db.ExecuteNonQuery(cmd_comando, p_trn)
                Else
                    int_registrosAfectados = m_db.ExecuteNonQuery(cmd_comando)
                End If
            Catch ex As Exception
                ' On failure the result holds the type name, the method name and the message;
                ' otherwise it is an empty string.
                str_mensaje = Me.GetType.Name & " - f_strActivar : " + ex.Message
            End Try
            Return str_mensaje
        End Function

        'Metodo para activar o desactivar el registro
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
            ' Shared variant for callers without an instance. It builds its own database object on
            ' each call, takes the id and flag as strings, and uses the same
            ' act_doc_documento_entrada procedure as f_strActivar.
            Dim int_registrosAfectados As Integer
            Dim str_mensaje As String = ""
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd_comando As Common.DbCommand = db.GetSqlStringCommand("act_doc_documento_entrada")

            cmd_comando.CommandType = CommandType.StoredProcedure
            ' CInt runs before the Try block, so a non-numeric or empty id throws to the caller
            ' instead of coming back as a message string.
            db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive; any other text yields True. Example: "0"
            ' sends False, while "1", "False" and "" all send True.
            db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                ' p_trn must be passed but may be Nothing, in which case the command runs on a
                ' connection of its own.
                If Not p_trn Is Nothing Then
                    int_registrosAfectados = db.ExecuteNonQuery(cmd_comando, p_trn)
                Else
                    int_registrosAfectados = db.ExecuteNonQuery(cmd_comando)
                End If
            Catch ex As Exception
                ' Unlike f_strActivar, the message is prefixed with the method name only, without
                ' the type name.
                str_mensaje = " - f_strActivarXID : " + ex.Message
            End Try
            Return str_mensaje
        End Function

        ''' <summary>
        ''' Returns a filtered listing. An empty p_str_eid selects sel_doc_documento_entradas; any
        ''' other value selects the _m procedure and passes the eid to it.
        ''' </summary>
        Public Shared Function f_dttdoc_documento_entradas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd_comando As Common.DbCommand
            If p_str_eid = "" Then
                cmd_comando = db.GetSqlStringCommand("sel_doc_documento_entradas")
            Else
                cmd_comando = db.GetSqlStringCommand("sel_doc_documento_entradas_m")
                db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd_comando.CommandType = CommandType.StoredProcedure
            ' Filter, order and field list are added only when non-empty, so passing "" omits the
            ' parameter entirely instead of sending an empty string.
            If Not p_str_filtro = "" Then : db.AddInParameter(cmd_comando, "@p_filtro", DbType.String, p_str_filtro) : End If
            If Not p_str_orden = "" Then : db.AddInParameter(cmd_comando, "@p_orden", DbType.String, p_str_orden) : End If
            If Not p_str_campos = "" Then : db.AddInParameter(cmd_comando, "@p_campos", DbType.String, p_str_campos) : End If
            Try
                dts_datos = db.ExecuteDataSet(cmd_comando)
                ' The result table gets a name containing a dot, while the unfiltered list below
                ' uses an underscore, so code that finds tables by name must use the matching one.
                ' If the procedure returns no result set, Tables(0) throws and the error is
                ' rethrown wrapped.
                dts_datos.Tables(0).TableName = "doc_documento.entrada"
                Return dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttdoc_documento.entradas : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Unfiltered list with the same eid switch as the filtered listing, choosing between
        ''' lis_doc_documento_entradas and its _m variant.
        ''' </summary>
        Public Shared Function f_dttListadoc_documento_entradas(ByVal p_str_eid As String) As DataTable
            Dim dts_datos As New DataSet
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd_comando As Common.DbCommand
            If p_str_eid = "" Then
                cmd_comando = db.GetSqlStringCommand("lis_doc_documento_entradas")
            Else
                cmd_comando = db.GetSqlStringCommand("lis_doc_documento_entradas_m")
                db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd_comando.CommandType = CommandType.StoredProcedure

            Try
                dts_datos = db.ExecuteDataSet(cmd_comando)
                ' Named with an underscore, unlike the dotted name set by
                ' f_dttdoc_documento_entradas.
                dts_datos.Tables(0).TableName = "doc_documento_entrada"
                Return dts_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_documento.entradas : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Fills the three _aux display texts for the current a_int_id from
        ''' reg_doc_documento_entrada_aux, so a_int_id must already hold the id of a stored record.
        ''' </summary>
        Sub f_str_enlazarAuxiliares()
            Dim dts_documento As New DataSet
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim cmd_documento As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_entrada_aux")
            cmd_documento.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_documento, "@p_id", DbType.Int32, a_int_id)
            Try
                dts_documento = m_db.ExecuteDataSet(cmd_documento)
                ' Values are copied only when exactly one table with exactly one row comes back;
                ' zero rows or extra tables leave the three fields as they were, with no error.
                If dts_documento.Tables.Count = 1 AndAlso dts_documento.Tables(0).Rows.Count = 1 Then
                    ' The row values are assigned to String fields without a DBNull check, so a
                    ' null column makes the conversion throw, and the error is rethrown below with
                    ' the method name.
                    a_str_usuario_recibe_aux = dts_documento.Tables(0).Rows(0).Item("usuario_recibe")
                    a_str_tercero_transportador_aux = dts_documento.Tables(0).Rows(0).Item("tercero_transportador")
                    a_str_sucursal_aux = dts_documento.Tables(0).Rows(0).Item("sucursal")
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Actualizar la tabla auxiliar 'doc_documento.entrada_aux', con el fin de enlazar la información entre tablas relacionadas en las consultas
        ''' </summary>
        ''' <param name="p_str_uid">Identificador del registro</param>
        ''' <param name="p_str_documento_entrada">Identificador del registro</param>
        ''' <param name="p_str_documento_entrada_usuario_recibe_usuario">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_usuario_recibe_usuario_codigo">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_tercero_transportador_tercero">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_tercero_transportador_tercero_codigo">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_tercero_transportador_tercero_nit">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_tercero_transportador_tercero_nombreCorto">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_sucursal_sucursal">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_sucursal_sucursal_codigo">Descripción del registro relacionado</param>
        ''' <returns>Cadena con el texto del error de haberlo, de lo contrario llega vacía</returns>
        Function f_strActualizar_doc_documento_entrada_aux(ByVal p_str_uid As String, ByVal p_str_documento_entrada As String, ByVal p_str_documento_entrada_usuario_recibe_usuario As String, ByVal p_str_documento_entrada_usuario_recibe_usuario_codigo As String, ByVal p_str_documento_entrada_tercero_transportador_tercero As String, ByVal p_str_documento_entrada_tercero_transportador_tercero_codigo As String, ByVal p_str_documento_entrada_tercero_transportador_tercero_nit As String, ByVal p_str_documento_entrada_tercero_transportador_tercero_nombreCorto As String, ByVal p_str_documento_entrada_sucursal_sucursal As String, ByVal p_str_documento_entrada_sucursal_sucursal_codigo As String) As String
            ' Runs ins_doc_documento_entrada_aux with the same parameters as
            ' f_strInsertar_doc_documento_entrada_aux, so both calls send the same command.
            Dim dts_datos As New DataSet
            Dim str_resultado As String = ""
            ' m_db is used here without the Nothing test the other instance methods make. On a
            ' deserialized instance, call one of those methods first, or this line fails before
            ' the Try is reached.
            Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_entrada_aux") 'Corresponde al proceso a actualizar
            cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada", DbType.String, p_str_documento_entrada)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_usuario_recibe_usuario", DbType.String, p_str_documento_entrada_usuario_recibe_usuario)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_usuario_recibe_usuario_codigo", DbType.String, p_str_documento_entrada_usuario_recibe_usuario_codigo)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_tercero_transportador_tercero", DbType.String, p_str_documento_entrada_tercero_transportador_tercero)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_tercero_transportador_tercero_codigo", DbType.String, p_str_documento_entrada_tercero_transportador_tercero_codigo)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_tercero_transportador_tercero_nit", DbType.String, p_str_documento_entrada_tercero_transportador_tercero_nit)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_tercero_transportador_tercero_nombreCorto", DbType.String, p_str_documento_entrada_tercero_transportador_tercero_nombreCorto)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_sucursal_sucursal", DbType.String, p_str_documento_entrada_sucursal_sucursal)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_sucursal_sucursal_codigo", DbType.String, p_str_documento_entrada_sucursal_sucursal_codigo)

            Try
                dts_datos = m_db.ExecuteDataSet(cmd_comando)
                ' On success the result is the v_count column of the first row of the last result
                ' table, as text. On any failure, including a missing table, row or column, it is
                ' the exception message instead, so callers can tell the two apart only by the
                ' text.
                str_resultado = dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                dts_datos.Dispose()
            Catch ex As Exception
                str_resultado = ex.Message()
            End Try
            Return str_resultado

        End Function

        ''' <summary>
        ''' Inserta en la tabla auxiliar 'doc_documento.entrada_aux', con el fin de enlazar la información entre tablas relacionadas en las consultas
        ''' </summary>
        ''' <param name="p_str_uid">Identificador del registro</param>
        ''' <param name="p_str_documento_entrada">Identificador del registro</param>
        ''' <param name="p_str_documento_entrada_usuario_recibe_usuario">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_usuario_recibe_usuario_codigo">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_tercero_transportador_tercero">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_tercero_transportador_tercero_codigo">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_tercero_transportador_tercero_nit">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_tercero_transportador_tercero_nombreCorto">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_sucursal_sucursal">Descripción del registro relacionado</param>
        ''' <param name="p_str_documento_entrada_sucursal_sucursal_codigo">Descripción del registro relacionado</param>
        ''' <returns>Cadena con el texto del error de haberlo, de lo contrario llega vacía</returns>
        Function f_strInsertar_doc_documento_entrada_aux(ByVal p_str_uid As String, ByVal p_str_documento_entrada As String, ByVal p_str_documento_entrada_usuario_recibe_usuario As String, ByVal p_str_documento_entrada_usuario_recibe_usuario_codigo As String, ByVal p_str_documento_entrada_tercero_transportador_tercero As String, ByVal p_str_documento_entrada_tercero_transportador_tercero_codigo As String, ByVal p_str_documento_entrada_tercero_transportador_tercero_nit As String, ByVal p_str_documento_entrada_tercero_transportador_tercero_nombreCorto As String, ByVal p_str_documento_entrada_sucursal_sucursal As String, ByVal p_str_documento_entrada_sucursal_sucursal_codigo As String) As String
            ' Matches f_strActualizar_doc_documento_entrada_aux: same procedure, same parameters
            ' and the same need for m_db to be set already.
            Dim dts_datos As New DataSet
            Dim str_resultado As String = ""
            Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_entrada_aux") 'Corresponde al proceso a actualizar
            cmd_comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada", DbType.String, p_str_documento_entrada)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_usuario_recibe_usuario", DbType.String, p_str_documento_entrada_usuario_recibe_usuario)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_usuario_recibe_usuario_codigo", DbType.String, p_str_documento_entrada_usuario_recibe_usuario_codigo)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_tercero_transportador_tercero", DbType.String, p_str_documento_entrada_tercero_transportador_tercero)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_tercero_transportador_tercero_codigo", DbType.String, p_str_documento_entrada_tercero_transportador_tercero_codigo)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_tercero_transportador_tercero_nit", DbType.String, p_str_documento_entrada_tercero_transportador_tercero_nit)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_tercero_transportador_tercero_nombreCorto", DbType.String, p_str_documento_entrada_tercero_transportador_tercero_nombreCorto)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_sucursal_sucursal", DbType.String, p_str_documento_entrada_sucursal_sucursal)
            m_db.AddInParameter(cmd_comando, "@p_documento_entrada_sucursal_sucursal_codigo", DbType.String, p_str_documento_entrada_sucursal_sucursal_codigo)

            Try
                dts_datos = m_db.ExecuteDataSet(cmd_comando)
                ' Tables.Count - 1 picks the last table: with one result table that is Tables(0).
                ' With no tables the index is -1, the lookup throws and the exception message is
                ' returned.
                str_resultado = dts_datos.Tables(dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
                dts_datos.Dispose()
            Catch ex As Exception
                str_resultado = ex.Message()
            End Try
            Return str_resultado

        End Function


    End Class
End Namespace
