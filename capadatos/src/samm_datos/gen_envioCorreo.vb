' Data access for one email-sending configuration record, run through stored procedures on a
' database built from the connection string that the conexion class supplies. The class keeps each
' editable value twice: public a_ fields that callers change, and private m_ fields that hold the
' values last read by the loading constructor. The update sends only the fields whose a_ and m_
' values differ. Shared methods build their own Database for each call and return lists or toggle
' the active flag by id. Instance methods use the record's a_int_id, and most of them need m_db to
' have been set by a constructor.
Imports System.Web

Imports Microsoft.Practices.EnterpriseLibrary.Data

Imports System.Data
Imports System.Data.SqlClient

Namespace capadatos.samm_datos

    ''' <summary>
    ''' Serializable so instances can be stored or passed across boundaries; the database handle is
    ''' excluded, so a deserialized instance has no connection until one is rebuilt.
    ''' </summary>
    <Serializable()> _
    Public Class gen_envioCorreo
        ''' <summary>
        ''' Public working copy of the record. Callers read and edit these fields, insert and update
        ''' send them, and a_int_id is filled by loading or by a successful insert.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_envioCorreo As String = ""
        Public a_str_envioCorreo_codigo As String = ""
        ''' <summary>
        ''' The default strategy is 1, not 0, and the matching m_ field uses the same default, so a
        ''' fresh instance does not report this field as changed.
        ''' </summary>
        Public a_int_estrategia As Integer = 1
        Public a_str_tabla As String = ""
        Public a_int_id_reporte As Integer = 0
        ''' <summary>
        ''' The _aux text fields are not loaded by the constructor and not sent by insert or update;
        ''' only f_str_enlazarAuxiliares fills the four that its procedure returns.
        ''' </summary>
        Public a_str_reporte_aux As String = ""
        Public a_str_correoAdicional As String = ""
        Public a_str_plantillaAdjunto As String = ""
        Public a_int_id_subtipoDocumento As Integer = 0
        Public a_str_subtipoDocumento_aux As String = ""
        Public a_int_id_estadoTipoDocumento As Integer = 0
        Public a_str_estadoTipoDocumento_aux As String = ""
        Public a_int_cantidadMensajes As Integer = 0
        Public a_int_tiempo_por_mensajes As Integer = 0
        Public a_int_cantidadReintento As Integer = 0
        Public a_int_id_remitenteCorreo As Integer = 0
        Public a_str_remitenteCorreo_aux As String = ""
        Public a_int_adjuntarArchivo As Integer = 0
        ''' <summary>
        ''' Snapshot of the values read by the loading constructor. f_strActualizar compares each a_
        ''' field to its m_ twin to decide which parameters to send, and nothing in this class
        ''' refreshes the snapshot after an update or insert.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_envioCorreo As String = ""
        Private m_str_envioCorreo_codigo As String = ""
        Private m_int_estrategia As Integer = 1
        Private m_str_tabla As String = ""
        Private m_int_id_reporte As Integer = 0
        Private m_str_reporte_aux As String = ""
        Private m_str_correoAdicional As String = ""
        Private m_str_plantillaAdjunto As String = ""
        Private m_int_id_subtipoDocumento As Integer = 0
        Private m_str_subtipoDocumento_aux As String = ""
        Private m_int_id_estadoTipoDocumento As Integer = 0
        Private m_str_estadoTipoDocumento_aux As String = ""
        Private m_int_cantidadMensajes As Integer = 0
        Private m_int_tiempo_por_mensajes As Integer = 0
        Private m_int_cantidadReintento As Integer = 0
        Private m_int_id_remitenteCorreo As Integer = 0
        Private m_str_remitenteCorreo_aux As String = ""
        Private m_int_adjuntarArchivo As Integer = 0
        ''' <summary>
        ''' uid and eid are set only by the loading constructor or by f_strInsertar, and can be read
        ''' only through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' User id given at construction; it is sent as the modifying user on update and
        ''' activation, and as both creator and modifier on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Excluded from serialization, so it is Nothing after deserialization; f_strInsertar is
        ''' the only instance method that recreates it when missing.
        ''' </summary>
        <NonSerialized()> Private m_db As Database = Nothing

        ''' <summary>
        ''' Read-only accessors for values that callers cannot set directly; they return "" and 0
        ''' until a load or insert fills them.
        ''' </summary>
        Public Function f_str_getUid() As String

            f_str_getUid = m_str_uid

        End Function
        Public Function f_str_getEid() As String

            f_str_getEid = m_str_eid

        End Function
        Public Function f_int_getIdUsuarioModifico() As Integer

            f_int_getIdUsuarioModifico = m_int_id_usuario_modifico

        End Function

        ''' <summary>
        ''' Creates an empty record ready for f_strInsertar: all a_ and m_ fields keep their
        ''' defaults, and only the connection and the acting user are set.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

        End Sub

        ''' <summary>
        ''' Loads one record by id through reg_gen_envioCorreo and copies each non-null column into
        ''' both the a_ field and its m_ snapshot, so a later f_strActualizar starts with no fields
        ''' marked as changed.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            Dim dtrReader As SqlDataReader = Nothing
            'se obtiene el comando
            Dim dbComando As Common.DbCommand = m_db.GetSqlStringCommand("reg_gen_envioCorreo")
            ' The text given to GetSqlStringCommand is a procedure name, so the command type must
            ' be switched to StoredProcedure or it would be run as plain SQL text.
            dbComando.CommandType = CommandType.StoredProcedure

            ' Stored before the query runs, so the user id is kept even if loading fails partway.
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            'se añaden los parametros
            m_db.AddInParameter(dbComando, "@p_id", DbType.Int32, p_id)

            ' Reader errors are turned into an exception that carries the class name and "New";
            ' the reader is closed both in the catch and in the finally, and the second close is
            ' skipped by the IsClosed check.
            Try
                'se ejecuta la consulta
                dtrReader = m_db.ExecuteReader(dbComando)
                ' When no row matches the id, nothing is assigned and the instance stays at its
                ' defaults, with a_int_id at 0; no error is raised.
                If dtrReader.Read Then
                    With dtrReader
                        ' DBNull is detected by comparing type names; a null column leaves both
                        ' fields at their defaults, for example estrategia stays 1 when the column
                        ' is null.
                        If .Item("id").GetType.ToString <> "System.DBNull" Then
                            ' The id goes into both a_int_id and m_int_id; uid and eid below have
                            ' only private fields.
                            a_int_id = .Item("id")
                            m_int_id = a_int_id
                        End If
                        If .Item("uid").GetType.ToString <> "System.DBNull" Then
                            m_str_uid = .Item("uid")
                        End If
                        If .Item("eid").GetType.ToString <> "System.DBNull" Then
                            m_str_eid = .Item("eid")
                        End If
                        If .Item("active").GetType.ToString <> "System.DBNull" Then
                            a_bol_active = .Item("active")
                            m_bol_active = a_bol_active
                        End If
                        If .Item("envioCorreo").GetType.ToString <> "System.DBNull" Then
                            a_str_envioCorreo = .Item("envioCorreo")
                            m_str_envioCorreo = a_str_envioCorreo
                        End If
                        If .Item("envioCorreo_codigo").GetType.ToString <> "System.DBNull" Then
                            a_str_envioCorreo_codigo = .Item("envioCorreo_codigo")
                            m_str_envioCorreo_codigo = a_str_envioCorreo_codigo
                        End If
                        If .Item("estrategia").GetType.ToString <> "System.DBNull" Then
                            a_int_estrategia = .Item("estrategia")
                            m_int_estrategia = a_int_estrategia
                        End If
                        If .Item("tabla").GetType.ToString <> "System.DBNull" Then
                            a_str_tabla = .Item("tabla")
                            m_str_tabla = a_str_tabla
                        End If
                        If .Item("id_reporte").GetType.ToString <> "System.DBNull" Then
                            a_int_id_reporte = .Item("id_reporte")
                            m_int_id_reporte = a_int_id_reporte
                        End If
                        If .Item("correoAdicional").GetType.ToString <> "System.DBNull" Then
                            a_str_correoAdicional = .Item("correoAdicional")
                            m_str_correoAdicional = a_str_correoAdicional
                        End If
                        If .Item("plantillaAdjunto").GetType.ToString <> "System.DBNull" Then
                            a_str_plantillaAdjunto = .Item("plantillaAdjunto")
                            m_str_plantillaAdjunto = a_str_plantillaAdjunto
                        End If
                        If .Item("id_subtipoDocumento").GetType.ToString <> "System.DBNull" Then
                            a_int_id_subtipoDocumento = .Item("id_subtipoDocumento")
                            m_int_id_subtipoDocumento = a_int_id_subtipoDocumento
                        End If
                        If .Item("id_estadoTipoDocumento").GetType.ToString <> "System.DBNull" Then
                            a_int_id_estadoTipoDocumento = .Item("id_estadoTipoDocumento")
                            m_int_id_estadoTipoDocumento = a_int_id_estadoTipoDocumento
                        End If
                        If .Item("cantidadMensajes").GetType.ToString <> "System.DBNull" Then
                            a_int_cantidadMensajes = .Item("cantidadMensajes")
                            m_int_cantidadMensajes = a_int_cantidadMensajes
                        End If
                        If .Item("tiempo_por_mensajes").GetType.ToString <> "System.DBNull" Then
                            a_int_tiempo_por_mensajes = .Item("tiempo_por_mensajes")
                            m_int_tiempo_por_mensajes = a_int_tiempo_por_mensajes
                        End If
                        If .Item("cantidadReintento").GetType.ToString <> "System.DBNull" Then
                            a_int_cantidadReintento = .Item("cantidadReintento")
                            m_int_cantidadReintento = a_int_cantidadReintento
                        End If
                        If .Item("id_remitenteCorreo").GetType.ToString <> "System.DBNull" Then
                            a_int_id_remitenteCorreo = .Item("id_remitenteCorreo")
                            m_int_id_remitenteCorreo = a_int_id_remitenteCorreo
                        End If
                        If .Item("adjuntarArchivo").GetType.ToString <> "System.DBNull" Then
                            a_int_adjuntarArchivo = .Item("adjuntarArchivo")
                            m_int_adjuntarArchivo = a_int_adjuntarArchivo
                        End If
                    End With
                End If
            Catch ex As Exception
                ' Closed here before rethrowing so the connection held by the reader is released
                ' even when the wrapped exception leaves the method.
                If dtrReader IsNot Nothing Then
                    If Not dtrReader.IsClosed Then dtrReader.Close()
                End If

                ' The original exception is not kept as the inner exception; only its message
                ' survives, prefixed with the type name.
                Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
            Finally
                ' Runs on success too; it closes the reader after all columns have been read.
                If dtrReader IsNot Nothing Then
                    If Not dtrReader.IsClosed Then dtrReader.Close()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Updates the record with id a_int_id through upd_gen_envioCorreo, sending only changed
        ''' fields plus the id and user. It returns "" on success or the exception message on
        ''' failure, and does not throw for errors during execution. An optional transaction lets
        ''' the caller group this with other writes.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            Dim resultado As Integer
            Dim v_str_msj As String = ""
            'se obtiene el comando
            Dim dbComando As Common.DbCommand = m_db.GetSqlStringCommand("upd_gen_envioCorreo")
            dbComando.CommandType = CommandType.StoredProcedure

            'se añaden los parametros
            m_db.AddInParameter(dbComando, "@p_id", DbType.Int32, a_int_id)

            ' Change detection: a field is sent only when its a_ value differs from the loaded m_
            ' value. Example: loaded cantidadReintento 3 and set to 5, so only
            ' @p_cantidadReintento = 5 is added. VB string "=" treats Nothing and "" as equal, so
            ' replacing "" with Nothing is not sent.
            If Not a_bol_active = m_bol_active Then m_db.AddInParameter(dbComando, "@p_active", DbType.Boolean, a_bol_active)
            If Not a_str_envioCorreo = m_str_envioCorreo Then m_db.AddInParameter(dbComando, "@p_envioCorreo", DbType.String, a_str_envioCorreo)
            If Not a_str_envioCorreo_codigo = m_str_envioCorreo_codigo Then m_db.AddInParameter(dbComando, "@p_envioCorreo_codigo", DbType.String, a_str_envioCorreo_codigo)
            If Not a_int_estrategia = m_int_estrategia Then m_db.AddInParameter(dbComando, "@p_estrategia", DbType.Int32, a_int_estrategia)
            If Not a_str_tabla = m_str_tabla Then m_db.AddInParameter(dbComando, "@p_tabla", DbType.String, a_str_tabla)
            If Not a_int_id_reporte = m_int_id_reporte Then m_db.AddInParameter(dbComando, "@p_id_reporte", DbType.Int32, a_int_id_reporte)
            If Not a_str_correoAdicional = m_str_correoAdicional Then m_db.AddInParameter(dbComando, "@p_correoAdicional", DbType.String, a_str_correoAdicional)
            If Not a_str_plantillaAdjunto = m_str_plantillaAdjunto Then m_db.AddInParameter(dbComando, "@p_plantillaAdjunto", DbType.String, a_str_plantillaAdjunto)
            If Not a_int_id_subtipoDocumento = m_int_id_subtipoDocumento Then m_db.AddInParameter(dbComando, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            If Not a_int_id_estadoTipoDocumento = m_int_id_estadoTipoDocumento Then m_db.AddInParameter(dbComando, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
            If Not a_int_cantidadMensajes = m_int_cantidadMensajes Then m_db.AddInParameter(dbComando, "@p_cantidadMensajes", DbType.Int32, a_int_cantidadMensajes)
            If Not a_int_tiempo_por_mensajes = m_int_tiempo_por_mensajes Then m_db.AddInParameter(dbComando, "@p_tiempo_por_mensajes", DbType.Int32, a_int_tiempo_por_mensajes)
            If Not a_int_cantidadReintento = m_int_cantidadReintento Then m_db.AddInParameter(dbComando, "@p_cantidadReintento", DbType.Int32, a_int_cantidadReintento)
            If Not a_int_id_remitenteCorreo = m_int_id_remitenteCorreo Then m_db.AddInParameter(dbComando, "@p_id_remitenteCorreo", DbType.Int32, a_int_id_remitenteCorreo)
            If Not a_int_adjuntarArchivo = m_int_adjuntarArchivo Then m_db.AddInParameter(dbComando, "@p_adjuntarArchivo", DbType.Int32, a_int_adjuntarArchivo)
            ' The modifying user is always sent, even when no field changed, so the procedure may
            ' still run with only @p_id and this parameter.
            m_db.AddInParameter(dbComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' Because m_ fields are never refreshed after a successful update, calling this method
            ' again resends the same changed fields.
            Try
                'se ejecuta la consulta
                If p_trn IsNot Nothing Then
                    resultado = m_db.ExecuteNonQuery(dbComando, p_trn)
                Else
                    resultado = m_db.ExecuteNonQuery(dbComando)
                End If
            Catch ex As Exception
                ' The bare exception message is returned with no method prefix, unlike
                ' f_strActivar.
                v_str_msj = ex.Message
            End Try
            ' An empty string means success; any other text is an error message for the caller to
            ' show or log.
            Return v_str_msj
        End Function

        ''' <summary>
        ''' Inserts a new record through ins_gen_envioCorreo using the current a_ values and the
        ''' given uid and eid, then stores the new id in a_int_id. It returns "" on success, a fixed
        ''' message when no row comes back, or the exception message.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            ' Rebuilds the connection when it is missing, for example after deserialization, so
            ' this method works on a deserialized instance.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If

            Dim dtrReader As SqlDataReader = Nothing
            'se obtiene el comando
            Dim dbComando As Common.DbCommand = m_db.GetSqlStringCommand("ins_gen_envioCorreo")
            Dim v_str_msj As String = ""

            ' uid and eid are kept on the instance before the call, so the getters return them
            ' even if the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            dbComando.CommandType = CommandType.StoredProcedure

            'se añaden los parametros
            m_db.AddInParameter(dbComando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbComando, "@p_eid", DbType.String, m_str_eid)
            ' Every a_ field is sent whether or not it changed; a_bol_active is not among them.
            m_db.AddInParameter(dbComando, "@p_envioCorreo", DbType.String, a_str_envioCorreo)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_codigo", DbType.String, a_str_envioCorreo_codigo)
            m_db.AddInParameter(dbComando, "@p_estrategia", DbType.Int32, a_int_estrategia)
            m_db.AddInParameter(dbComando, "@p_tabla", DbType.String, a_str_tabla)
            m_db.AddInParameter(dbComando, "@p_id_reporte", DbType.Int32, a_int_id_reporte)
            m_db.AddInParameter(dbComando, "@p_correoAdicional", DbType.String, a_str_correoAdicional)
            m_db.AddInParameter(dbComando, "@p_plantillaAdjunto", DbType.String, a_str_plantillaAdjunto)
            m_db.AddInParameter(dbComando, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            m_db.AddInParameter(dbComando, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
            m_db.AddInParameter(dbComando, "@p_cantidadMensajes", DbType.Int32, a_int_cantidadMensajes)
            m_db.AddInParameter(dbComando, "@p_tiempo_por_mensajes", DbType.Int32, a_int_tiempo_por_mensajes)
            m_db.AddInParameter(dbComando, "@p_cantidadReintento", DbType.Int32, a_int_cantidadReintento)
            m_db.AddInParameter(dbComando, "@p_id_remitenteCorreo", DbType.Int32, a_int_id_remitenteCorreo)
            m_db.AddInParameter(dbComando, "@p_adjuntarArchivo", DbType.Int32, a_int_adjuntarArchivo)
            ' The same user id is sent as creator and modifier.
            m_db.AddInParameter(dbComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                'se ejecuta la consulta
                If p_trn IsNot Nothing Then
                    ' When a transaction is given, the reader runs inside it, and the caller must
                    ' commit or roll it back.
                    dtrReader = m_db.ExecuteReader(dbComando, p_trn)
                Else
                    dtrReader = m_db.ExecuteReader(dbComando)
                End If
                ' The procedure is expected to return the new key in column "id" in its first row;
                ' m_int_id is not updated, so the snapshot still holds the constructor defaults.
                If (dtrReader.Read) Then
                    a_int_id = dtrReader("id")
                Else
                    ' An empty result is reported as a message, not as an exception, and a_int_id
                    ' keeps its previous value.
                    v_str_msj = "No se insertó el registro"
                End If
            Catch ex As Exception
                ' Errors are returned as text; the finally still closes the reader.
                v_str_msj = ex.Message
            Finally
                If dtrReader IsNot Nothing Then
                    If Not dtrReader.IsClosed Then dtrReader.Close()
                End If
            End Try
            Return v_str_msj
        End Function

        ''' <summary>
        ''' Sets the active flag of record a_int_id through act_gen_envioCorreo, always sending
        ''' a_bol_active whether or not it changed. It returns "" on success or a prefixed error
        ''' message.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
            Dim resultado As Integer
            Dim v_str_msj As String = ""
            'se obtiene el comando
            Dim dbComando As Common.DbCommand = m_db.GetSqlStringCommand("act_gen_envioCorreo")
            dbComando.CommandType = CommandType.StoredProcedure

            'se añaden los parametros
            m_db.AddInParameter(dbComando, "@p_id", DbType.Int32, a_int_id)
            ' The snapshot is not consulted here, so calling with an unchanged flag still writes
            ' it.
            m_db.AddInParameter(dbComando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(dbComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                'se ejecuta la consulta
                If p_trn IsNot Nothing Then
                    resultado = m_db.ExecuteNonQuery(dbComando, p_trn)
                Else
                    resultado = m_db.ExecuteNonQuery(dbComando)
                End If
            Catch ex As Exception
                ' The message carries the type name and method name so the caller can tell where
                ' it came from.
                v_str_msj = Me.GetType().Name + " - f_strActivar : " + ex.Message
            End Try
            Return v_str_msj
        End Function

        ''' <summary>
        ''' Shared version of f_strActivar for callers that hold only an id and a flag as text, for
        ''' example values taken from a grid or request. It opens its own Database and needs no
        ''' instance.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, _
                                               ByVal p_bol_active As String, _
                                               ByVal p_int_idUsuario As Integer, _
                                               ByVal p_trn As Common.DbTransaction) As String

            Dim resultado As Integer
            Dim v_str_msj As String = ""
            ' A local Database is built on each call because shared methods cannot use the
            ' instance field.
            Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbComando As Common.DbCommand = m_db.GetSqlStringCommand("act_gen_envioCorreo")
            dbComando.CommandType = CommandType.StoredProcedure

            ' The text id is converted with CInt before the Try, so a non-numeric value such as
            ' "abc" throws to the caller instead of being returned as a message.
            m_db.AddInParameter(dbComando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact text "0" gives False; any other value, including "false" or "", gives
            ' True.
            m_db.AddInParameter(dbComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            m_db.AddInParameter(dbComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                If p_trn IsNot Nothing Then
                    resultado = m_db.ExecuteNonQuery(dbComando, p_trn)
                Else
                    resultado = m_db.ExecuteNonQuery(dbComando)
                End If
            Catch ex As Exception
                ' Unlike f_strActivar, the prefix has no type name.
                v_str_msj = " - f_strActivarXID : " + ex.Message
            End Try
            Return v_str_msj

        End Function

        ''' <summary>
        ''' Returns the matching records as a DataTable. The eid chooses between two procedures, and
        ''' the filter, order and field list are passed only when not empty. Errors are rethrown
        ''' with the method name as the message prefix.
        ''' </summary>
        Public Shared Function f_dttgen_envioCorreos(ByVal p_str_filtro As String, _
                                                     ByVal p_str_orden As String, _
                                                     ByVal p_str_campos As String, _
                                                     ByVal p_str_eid As String) As DataTable

            Dim dstDataSet As New DataSet
            Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            Dim dbComando As Common.DbCommand
            ' An empty eid selects sel_gen_envioCorreos with no @p_eid; any other value selects
            ' the _m procedure and passes the eid.
            If p_str_eid = "" Then
                dbComando = m_db.GetSqlStringCommand("sel_gen_envioCorreos")
            Else
                dbComando = m_db.GetSqlStringCommand("sel_gen_envioCorreos_m")
                m_db.AddInParameter(dbComando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbComando.CommandType = CommandType.StoredProcedure

            'se añaden los parametros
            If Not p_str_filtro = "" Then
                ' Empty filter, order or field text is left out entirely instead of being sent as
                ' "", so the procedure sees the parameter as not supplied.
                m_db.AddInParameter(dbComando, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If Not p_str_orden = "" Then
                m_db.AddInParameter(dbComando, "@p_orden", DbType.String, p_str_orden)
            End If
            If Not p_str_campos = "" Then
                m_db.AddInParameter(dbComando, "@p_campos", DbType.String, p_str_campos)
            End If

            Try
                'se ejecuta la consulta
                dstDataSet = m_db.ExecuteDataSet(dbComando)
                ' Only the first result table is returned, renamed to "gen_envioCorreo"; if the
                ' procedure returns no table, Tables(0) throws and the error is rethrown below.
                dstDataSet.Tables(0).TableName = "gen_envioCorreo"
                Return dstDataSet.Tables(0)
            Catch ex As Exception
                ' The message keeps only the original error text under this method's name.
                Throw New Exception("f_dttgen_envioCorreos : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns a list of records with no filter options; the eid picks lis_gen_envioCorreos or
        ''' its _m variant in the same way as f_dttgen_envioCorreos.
        ''' </summary>
        Public Shared Function f_dttListagen_envioCorreos(ByVal p_str_eid As String) As DataTable
            Dim dstDataSet As New DataSet
            Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim dbComando As Common.DbCommand
            ' An empty eid means the procedure without @p_eid.
            If p_str_eid = "" Then
                dbComando = m_db.GetSqlStringCommand("lis_gen_envioCorreos")
            Else
                dbComando = m_db.GetSqlStringCommand("lis_gen_envioCorreos_m")
                m_db.AddInParameter(dbComando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbComando.CommandType = CommandType.StoredProcedure


            Try
                dstDataSet = m_db.ExecuteDataSet(dbComando)
                ' Renamed like the other list methods, so callers binding by table name see
                ' "gen_envioCorreo" from every method here.
                dstDataSet.Tables(0).TableName = "gen_envioCorreo"
                Return dstDataSet.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListagen_envioCorreos : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Fills the four _aux description fields for record a_int_id from reg_gen_envioCorreo_aux.
        ''' It must run after a_int_id is set, by loading or by insert, and it throws on error
        ''' instead of returning a message.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()

            Dim dtsDataSet As New DataSet
            'se obtiene el comando
            Dim dbComando As Common.DbCommand = m_db.GetSqlStringCommand("reg_gen_envioCorreo_aux")
            ' Procedure name again, so the command type must be set to StoredProcedure.
            dbComando.CommandType = CommandType.StoredProcedure

            'se añaden los parametros
            m_db.AddInParameter(dbComando, "@p_id", DbType.Int32, a_int_id)

            Try
                'se ejecuta la consulta
                dtsDataSet = m_db.ExecuteDataSet(dbComando)

                ' The fields are set only when exactly one table with exactly one row comes back;
                ' for zero or several rows they keep their previous values and no error is raised.
                If dtsDataSet.Tables.Count = 1 AndAlso dtsDataSet.Tables(0).Rows.Count = 1 Then
                    ' There is no DBNull check here, unlike the constructor, so a null in any of
                    ' the four columns fails the string conversion and ends in the rethrown
                    ' exception.
                    a_str_reporte_aux = dtsDataSet.Tables(0).Rows(0).Item("reporte")
                    a_str_subtipoDocumento_aux = dtsDataSet.Tables(0).Rows(0).Item("subtipoDocumento")
                    a_str_estadoTipoDocumento_aux = dtsDataSet.Tables(0).Rows(0).Item("estadoTipoDocumento")
                    a_str_remitenteCorreo_aux = dtsDataSet.Tables(0).Rows(0).Item("remitenteCorreo")
                End If
            Catch ex As Exception
                ' Rethrown with the type and method name, keeping only the original message.
                Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Returns the sending records tied to this configuration, selected by a_int_id; the eid
        ''' picks the plain or _m procedure as in the list methods.
        ''' </summary>
        Public Function f_dtt_registroEnvios(ByVal p_str_eid As String) As DataTable

            Dim dstDataSet As New DataSet


            Dim dbComando As Common.DbCommand
            If p_str_eid = "" Then
                dbComando = m_db.GetSqlStringCommand("sel_gen_registroEnviosXenvioCorreo")
            Else
                dbComando = m_db.GetSqlStringCommand("sel_gen_registroEnviosXenvioCorreo_m")
                m_db.AddInParameter(dbComando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbComando.CommandType = CommandType.StoredProcedure
            ' The configuration id is added after the optional eid, and both procedures receive
            ' it.
            m_db.AddInParameter(dbComando, "@p_id_envioCorreo", DbType.Int32, a_int_id)

            Try
                'se ejecuta la consulta
                dstDataSet = m_db.ExecuteDataSet(dbComando)
                ' Renamed to "gen_envioCorreo" even though the rows come from a different
                ' procedure, so callers should not rely on the table name to know the content.
                dstDataSet.Tables(0).TableName = "gen_envioCorreo"
                Return dstDataSet.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttregistroEnvio : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the rows of sel_seg_cargo_envioCorreosXenvioCorreo, or its _m variant when an
        ''' eid is given, for this configuration's a_int_id.
        ''' </summary>
        Public Function f_dtt_cargo_envioCorreos(ByVal p_str_eid As String) As DataTable

            Dim dstDataSet As New DataSet

            Dim dbComando As Common.DbCommand
            If p_str_eid = "" Then
                dbComando = m_db.GetSqlStringCommand("sel_seg_cargo_envioCorreosXenvioCorreo")
            Else
                dbComando = m_db.GetSqlStringCommand("sel_seg_cargo_envioCorreosXenvioCorreo_m")
                m_db.AddInParameter(dbComando, "@p_eid", DbType.String, p_str_eid)
            End If
            dbComando.CommandType = CommandType.StoredProcedure
            ' With a_int_id still 0, as on a new instance, the procedure receives id 0.
            m_db.AddInParameter(dbComando, "@p_id_envioCorreo", DbType.Int32, a_int_id)

            Try
                'se ejecuta la consulta
                dstDataSet = m_db.ExecuteDataSet(dbComando)
                dstDataSet.Tables(0).TableName = "gen_envioCorreo"
                Return dstDataSet.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name + " - f_dttcargo_envioCorreo : " + ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Sends the record's texts and codes, together with its report, subtype and state names
        ''' and codes, to ins_gen_envioCorreo_aux, and returns the procedure's "v_count" value as
        ''' text. On failure it returns the exception message in the same string, so the caller must
        ''' tell the two apart by content.
        ''' </summary>
        Function f_strActualizar_gen_envioCorreo_aux(ByVal p_str_uid As String, _
                                                     ByVal p_str_envioCorreo As String, _
                                                     ByVal p_str_envioCorreo_codigo As String, _
                                                     ByVal p_str_envioCorreo_reporte_reporte As String, _
                                                     ByVal p_str_envioCorreo_reporte_reporte_codigo As String, _
                                                     ByVal p_str_envioCorreo_subtipoDocumento_subtipoDocumento As String, _
                                                     ByVal p_str_envioCorreo_subtipoDocumento_subtipoDocumento_codigo As String, _
                                                     ByVal p_str_envioCorreo_estadoTipoDocumento_estadoTipoDocumento As String, _
                                                     ByVal p_str_envioCorreo_estadoTipoDocumento_estadoTipoDocumento_codigo As String) As String

            Dim dstDataSet As New DataSet
            Dim v_str_msj As String = ""

            ' This method calls the same procedure, with the same parameters, as
            ' f_strInsertar_gen_envioCorreo_aux.
            Dim dbComando As Common.DbCommand = m_db.GetSqlStringCommand("ins_gen_envioCorreo_aux")
            dbComando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbComando, "@p_envioCorreo", DbType.String, p_str_envioCorreo)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_codigo", DbType.String, p_str_envioCorreo_codigo)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_reporte_reporte", DbType.String, p_str_envioCorreo_reporte_reporte)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_reporte_reporte_codigo", DbType.String, p_str_envioCorreo_reporte_reporte_codigo)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_subtipoDocumento_subtipoDocumento", DbType.String, p_str_envioCorreo_subtipoDocumento_subtipoDocumento)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_envioCorreo_subtipoDocumento_subtipoDocumento_codigo)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_envioCorreo_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_envioCorreo_estadoTipoDocumento_estadoTipoDocumento_codigo)

            Try
                dstDataSet = m_db.ExecuteDataSet(dbComando)
                ' The count is read from the first row of the last result table, so extra result
                ' sets before it are ignored; an empty last table throws and the message is
                ' returned instead.
                v_str_msj = dstDataSet.Tables(dstDataSet.Tables.Count - 1).Rows(0).Item("v_count")
                ' Disposed only on the success path; on error the data set is left to the garbage
                ' collector.
                dstDataSet.Dispose()
            Catch ex As Exception
                ' The error text takes the place of the count in the returned string.
                v_str_msj = ex.Message
            End Try

            Return v_str_msj
        End Function
        ''' <summary>
        ''' Calls ins_gen_envioCorreo_aux with the uid and the record's text, code and related names
        ''' and codes, all sent as strings. It returns the "v_count" value from the last result
        ''' table, or the exception message when the call or the read fails.
        ''' </summary>
        Function f_strInsertar_gen_envioCorreo_aux(ByVal p_str_uid As String, _
                                                     ByVal p_str_envioCorreo As String, _
                                                     ByVal p_str_envioCorreo_codigo As String, _
                                                     ByVal p_str_envioCorreo_reporte_reporte As String, _
                                                     ByVal p_str_envioCorreo_reporte_reporte_codigo As String, _
                                                     ByVal p_str_envioCorreo_subtipoDocumento_subtipoDocumento As String, _
                                                     ByVal p_str_envioCorreo_subtipoDocumento_subtipoDocumento_codigo As String, _
                                                     ByVal p_str_envioCorreo_estadoTipoDocumento_estadoTipoDocumento As String, _
                                                     ByVal p_str_envioCorreo_estadoTipoDocumento_estadoTipoDocumento_codigo As String) As String

            Dim dstDataSet As New DataSet
            Dim v_str_msj As String = ""

            ' Builds the command on m_db, so the instance must have its connection from a
            ' constructor.
            Dim dbComando As Common.DbCommand = m_db.GetSqlStringCommand("ins_gen_envioCorreo_aux")
            dbComando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(dbComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(dbComando, "@p_envioCorreo", DbType.String, p_str_envioCorreo)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_codigo", DbType.String, p_str_envioCorreo_codigo)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_reporte_reporte", DbType.String, p_str_envioCorreo_reporte_reporte)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_reporte_reporte_codigo", DbType.String, p_str_envioCorreo_reporte_reporte_codigo)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_subtipoDocumento_subtipoDocumento", DbType.String, p_str_envioCorreo_subtipoDocumento_subtipoDocumento)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_envioCorreo_subtipoDocumento_subtipoDocumento_codigo)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_envioCorreo_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(dbComando, "@p_envioCorreo_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_envioCorreo_estadoTipoDocumento_estadoTipoDocumento_codigo)

            Try
                dstDataSet = m_db.ExecuteDataSet(dbComando)
                ' Same rule as above: the first row of the last table, with column "v_count"
                ' converted to text.
                v_str_msj = dstDataSet.Tables(dstDataSet.Tables.Count - 1).Rows(0).Item("v_count")
                dstDataSet.Dispose()
            Catch ex As Exception
                v_str_msj = ex.Message
            End Try

            Return v_str_msj
        End Function

    End Class
End Namespace
