Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos

    ''' <summary>
    ''' Documento de salida (exit of goods): the counterpart of doc_documento_entrada. Its own fields
    ''' live in doc_documento_salida and the common ones in doc_documento, both written by
    ''' ins_doc_documento_salida.
    ''' </summary>
    <Serializable()> Public Class doc_documento_salida
        Inherits doc_documento

        ''' <summary>
        ''' Exit-specific values, each sent as its own parameter by f_strInsertar. Whatever is still
        ''' at its default when that call runs ("", 0 or False) is sent as that default, not left
        ''' out.
        ''' </summary>
        Public a_str_documento_salida As String = ""
        Public a_str_telefonoEntrega As String = ""
        Public a_str_direccionEntrega As String = ""
        Public a_str_asunto As String = ""
        Public a_str_observaciones As String = ""
        Public a_str_solicitante As String = ""
        Public a_int_id_usuario_entrega As Integer = 0
        Public a_int_id_tercero_transportador As Integer = 0
        Public a_int_id_sucursal As Integer = 0
        Public a_bol_esPorAjuste As Boolean = False

        ''' <summary>
        ''' Filled only by f_strInsertar from its arguments, just before the command is built. They
        ''' keep those values after the call whether or not the insert succeeded.
        ''' </summary>
        Dim m_str_uid As String = ""
        Dim m_str_eid As String = ""
        Dim m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' Not serialized, so after the object is deserialized this field is Nothing. That is why
        ''' f_strInsertar checks it and builds the database again before use.
        ''' </summary>
        <NonSerialized()> Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

        'Constructor
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            ' The same user id goes to the doc_documento base, which keeps its own copy for the
            ' common fields.
            MyBase.New(p_int_idUsuarioModifico)
            ' Opens the database handle up front from the connection string in capadatos.conexion.
            ' A handle that is lost later is rebuilt by the check in f_strInsertar.
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Inserts the document with its own and inherited fields. The result is whatever
        ''' f_str_crearDocumento returns: "" when the row was inserted (a_int_id then holds its id).
        ''' </summary>
        Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            Dim cmd_comando As Common.DbCommand
            ' Needed when the object arrived by deserialization. Without it,
            ' m_db.GetSqlStringCommand would fail on a Nothing reference.
            If m_db Is Nothing Then
                m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
            End If
            ' The command text is the procedure name. Setting CommandType to StoredProcedure
            ' before execution makes the provider call ins_doc_documento_salida instead of running
            ' the name as SQL text.
            cmd_comando = m_db.GetSqlStringCommand("ins_doc_documento_salida")
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmd_comando.CommandType = CommandType.StoredProcedure
            ' The uid and eid arguments go in first. They are also kept in m_str_uid and m_str_eid
            ' for the life of the object.
            m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(cmd_comando, "@p_documento_salida", DbType.String, a_str_documento_salida)
            m_db.AddInParameter(cmd_comando, "@p_telefonoEntrega", DbType.String, a_str_telefonoEntrega)
            m_db.AddInParameter(cmd_comando, "@p_direccionEntrega", DbType.String, a_str_direccionEntrega)
            m_db.AddInParameter(cmd_comando, "@p_asunto", DbType.String, a_str_asunto)
            m_db.AddInParameter(cmd_comando, "@p_observaciones", DbType.String, a_str_observaciones)
            m_db.AddInParameter(cmd_comando, "@p_solicitante", DbType.String, a_str_solicitante)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_entrega", DbType.Int32, a_int_id_usuario_entrega)
            m_db.AddInParameter(cmd_comando, "@p_id_tercero_transportador", DbType.Int32, a_int_id_tercero_transportador)
            m_db.AddInParameter(cmd_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
            m_db.AddInParameter(cmd_comando, "@p_esPorAjuste", DbType.Boolean, a_bol_esPorAjuste)
            ' From here on the values are fields this class does not declare, so they come from
            ' the doc_documento base. They must be set on the object before calling, because
            ' nothing here fills them.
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
            ' Every date field is sent as it stands, including one that was never assigned and
            ' still holds its default.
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
            ' Both audit parameters take the constructor's user id. Nothing here lets a different
            ' creator be recorded.
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' Running the command, applying the optional transaction and reading back the new id
            ' are all left to the base method. Its result is returned unchanged, so callers must
            ' treat any non-empty string as a failure.
            Return f_str_crearDocumento(cmd_comando, p_trn)
        End Function

    End Class

End Namespace
