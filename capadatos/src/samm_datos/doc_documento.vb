' Reads and writes documents through stored procedures, keeping two copies of each field: the
' public a_ fields that callers edit, and the protected m_ fields that the loading constructor
' fills, so f_strActualizar sends only the fields whose a_ value differs. New documents go in
' through f_strInsertar, or through f_str_crearDocumento. The latter runs a configurable start
' procedure that can stop the insert, then an end procedure after it; both are looked up by
' subtype, state and eid in the estadotipodocumento_subtipodocumento configuration. Most queries
' take an eid: when it is non-empty they call the procedure ending in _m with @p_eid, otherwise
' the plain procedure. f_strActualizar, f_strInsertar, f_strActivar, f_strActivarXID,
' f_str_crearDocumento and the related-record writers report failures as returned text, while the
' table queries and the loading constructor throw.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
    <Serializable()> _
    Public Class doc_documento
        'Datos principales del Objeto 
        Public a_int_id As Integer = 0                               'ID del documento
        Public a_bol_active As Boolean = True                        'documento activado / desactivado
        Public a_str_documento As String = ""                        'Modulo relacionado con el tipo de Areas
        Public a_str_documento_codigo As String = ""                 'Código del Modulo relacionado con el tipo de Areas
        Public a_int_documento_numero As Integer = 0                 'Identificador númerico del documento
        Public a_str_prefijo As String = "50"                        'Prefijo de los códigos. Los códigos de las empresas tendrán el prefijo 10
        Public a_dbl_subtotal As Double = 0                          'subtotal
        Public a_dbl_descuento As Double = 0                         'descuento
        Public a_dbl_iva As Double = 0                               'iva
        Public a_dbl_total As Double = 0                             'total
        Public a_dbl_costo As Double = 0                             'costo
        Public a_dbl_rentabilidad As Double = 0                      'rentabilidad
        Public a_dbl_trm As Double = 0                               'trm
        ''' <summary>
        ''' A date that is never set keeps 1900-01-01, and f_strInsertar sends that value as it is,
        ''' because none of its parameters carry a null.
        ''' </summary>
        Public a_dat_fecha_fh As Date = New Date(1900, 1, 1)         'Fecha y hora de creacion del documento
        Public a_dat_fechaSugerida_fh As Date = New Date(1900, 1, 1) 'Fecha y hora sugerida de terminacion
        Public a_dat_fechaCierre_ff As Date = New Date(1900, 1, 1)   'Fecha real de cierre del documento
        Public a_dat_fechaLimite_fh As Date = New Date(1900, 1, 1)   'Fecha y hora límite de cierre del documento
        ''' <summary>
        ''' The subtype id drives a_int_id_tipodocumento and the configuration filter built for the
        ''' start and end creation procedures, so it must be set before f_str_crearDocumento runs.
        ''' </summary>
        Public a_int_id_subtipoDocumento As Integer = 0              'Identificador del subtipoDocumento
        ''' <summary>
        ''' The _aux text fields are filled only by f_str_enlazarAuxiliares. The loading
        ''' constructor, f_strInsertar and f_strActualizar neither read nor write them.
        ''' </summary>
        Public a_str_subtipoDocumento_aux As String = ""             'Auxiliar para mostrar en el LIS el código y nombre del subtipoDocumento
        Public a_int_id_tercero_cliente As Integer = 0               'Identificador del clientedel documento
        Public a_str_tercero_cliente_aux As String = ""              'Auxiliar para mostrar en el LIS el código y nombre del cliente
        ''' <summary>
        ''' A value above 0 links this document to another one, and f_dtt_documentoshijos follows
        ''' these links from document to document until it reaches a link of 0 or less.
        ''' </summary>
        Public a_int_id_documento As Integer = 0                     'Identificador del documento acasociado
        Public a_str_documento_aux As String = ""                    'Auxiliar para mostrar en el LIS el código y nombre del documento
        Public a_int_id_tercero_proveedor As Integer = 0             'Identificador del proveedor del documento
        Public a_str_tercero_proveedor_aux As String = ""            'Auxiliar para mostrar en el LIS el código y nombre del proveedor
        Public a_int_id_prioridadDocumento As Integer = 0           'Identificador de la prioridad del documento
        Public a_str_prioridadDocumento_aux As String = ""          'Auxiliar para mostrar en el LIS el código y nombre de la prioridad del documento
        Public a_int_id_moneda As Integer = 0                        'Identificador de la moneda del documento
        Public a_str_moneda_aux As String = ""                       'Auxiliar para mostrar en el LIS el código y nombre de la moneda
        ''' <summary>
        ''' Besides being saved, this state decides, through
        ''' f_str_obtenerCondicionEstadoTipoDocumento, which configuration rows the creation
        ''' procedures are looked up from. A value of 0 selects the 'NUE' destination-code
        ''' condition.
        ''' </summary>
        Public a_int_id_estadoTipoDocumento As Integer = 0                             'Identificador del estado_actual del documento
        Public a_str_estadoTipoDocumento_aux As String = ""                  'Auxiliar para mostrar en el LIS el código y nombre del estado_actual
        Public a_int_id_motivoestado As Integer = 0                  'Identificador del motivoestado del documento
        Public a_str_motivoestado_aux As String = ""                 'Auxiliar para mostrar en el LIS el código y nombre del motivoestado
        Public a_dbl_subtotalPlaneado As Double = 0                  'subtotalPlaneado
        Public a_dbl_descuentoPlaneado As Double = 0                 'descuentoPlaneado
        Public a_dbl_ivaPlaneado As Double = 0                       'ivaPlaneado
        Public a_dbl_totalPlaneado As Double = 0                     'totalPlaneado
        Public a_dbl_costoPlaneado As Double = 0                     'costoPlaneado
        Public a_int_id_usuario_asignado As Integer = 0              'Identificador del usuario asignado al documento
        Public a_str_usuario_asignado_aux As String = ""             'Auxiliar para mostrar en el LIS el código y nombre del usuario asignado
        Public a_int_id_usuario_enUso As Integer = 0                 'Identificador del usuario enUso del documento
        Public a_str_usuario_enUso_aux As String = ""                'Auxiliar para mostrar en el LIS el código y nombre del usuario enUso

#Region "funcionesCustom"


        ''' <summary>
        ''' Reaches the document type through the subtype. Each call builds a new
        ''' doc_subtipoDocumento from a_int_id_subtipoDocumento and this object's modifying user,
        ''' then returns that object's a_int_id_tipoDocumento. Nothing is cached, so every call,
        ''' including the one made inside f_str_obtenerCondicionEstadoTipoDocumento, pays for a
        ''' fresh construction.
        ''' </summary>
        Public Function a_int_id_tipodocumento() As Integer
            Dim l_st_sub As doc_subtipoDocumento = New doc_subtipoDocumento(Me.a_int_id_subtipoDocumento, f_int_getIdUsuarioModifico)
            Return l_st_sub.a_int_id_tipoDocumento
        End Function


        ''' <summary>
        ''' Runs sel_cat_catalogo_bodegas_itemDocumento for one document and returns its first
        ''' result table, renamed doc_documento like the other queries here. A failure is rethrown
        ''' as a new exception whose message starts with the method name; the original exception is
        ''' not attached as inner exception.
        ''' </summary>
        Public Shared Function f_dtt_cat_catalogo_bodegas_itemDocumento(p_idDocumento As Integer) As DataTable
            Dim l_dts As New DataSet
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_dbcmd As DbCommand = l_db.GetSqlStringCommand("sel_cat_catalogo_bodegas_itemDocumento")
            ' GetSqlStringCommand only creates the command. Setting CommandType to StoredProcedure
            ' makes the text run as a procedure name, and the same two steps open every database
            ' call in this class.
            l_dbcmd.CommandType = CommandType.StoredProcedure
            l_db.AddInParameter(l_dbcmd, "@p_idDocumento", DbType.Int32, p_idDocumento)
            Try
                l_dts = l_db.ExecuteDataSet(l_dbcmd)
                ' Renaming needs at least one result table. If the procedure returns none,
                ' Tables(0) throws and the catch wraps that error.
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dtt_cat_catalogo_bodegas_itemDocumento : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Walks the chain of linked documents that starts at p_int_documento: each document's
        ''' a_int_id_documento names the next one, and the walk stops at the first link of 0 or
        ''' less. The result has one row per linked document, in chain order, holding its id and
        ''' document type, and the starting document itself is not listed. Example: 10 links to 7, 7
        ''' links to 3 and 3 has link 0, giving the rows (7, type of 7) and (3, type of 3).
        ''' </summary>
        Public Shared Function f_dtt_documentoshijos(p_int_documento As Integer) As DataTable
            Dim l_dt As DataTable = New DataTable
            ' The columns are added without a type, so both hold strings. The tables built by the
            ' recursive calls below have the same two columns and no primary key, so Merge appends
            ' their rows.
            l_dt.Columns.Add("id")
            l_dt.Columns.Add("tipodocumento")
            ' If p_int_documento matches no row, the loading constructor leaves the link at 0 and
            ' the result is an empty table that still has its two columns.
            Dim l_doc_documentohijo As doc_documento = New doc_documento(p_int_documento, -1)
            If l_doc_documentohijo.a_int_id_documento > 0 Then
                l_dt.Rows.Add(l_dt.NewRow())
                l_dt.Rows(l_dt.Rows.Count - 1)("id") = l_doc_documentohijo.a_int_id_documento
                ' The linked document is loaded here once to read its type. The recursive call
                ' below loads it again to read its own link, so each step of the chain costs two
                ' loads plus the subtype lookup.
                l_dt.Rows(l_dt.Rows.Count - 1)("tipodocumento") = New doc_documento(l_doc_documentohijo.a_int_id_documento, -1).a_int_id_tipodocumento()
                ' The recursion depth equals the chain length. Each level returns a table whose
                ' rows land after the row just added, which keeps the chain order from near to
                ' far.
                l_dt.Merge(f_dtt_documentoshijos(l_doc_documentohijo.a_int_id_documento))
            End If
            l_doc_documentohijo = Nothing
            Return l_dt
        End Function

        ''' <summary>
        ''' Runs _ajustarCantidadesCostosejecutados for one document. ExecuteNonQuery gives the
        ''' number of affected rows, which is converted implicitly to the String result, so a
        ''' success returns a count such as "3" and never error text. A procedure that sets NOCOUNT
        ''' ON makes ADO.NET report "-1". Errors are rethrown as a new exception whose message is a
        ''' space followed by the original message.
        ''' </summary>
        Public Shared Function f_str_ajustarCantidadesCostosejecutados(p_int_documento As Integer) As String
            Dim msg As String = ""

            Dim l_dbcmd As DbCommand
            'Establezco la conexion con la base de datos
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            'Defino que voy a usar un procedimiento almacenado
            l_dbcmd = l_db.GetSqlStringCommand("_ajustarCantidadesCostosejecutados")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            'Aginacion de parametros

            l_db.AddInParameter(l_dbcmd, "@p_documento", DbType.Int32, p_int_documento)

            Try
                'Ejecucion 
                msg = l_db.ExecuteNonQuery(l_dbcmd)
                Return msg
            Catch ex As Exception
                Throw New Exception(" " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Creates the document with a caller-built insert command, which must return the new id in
        ''' an "id" column of its first row. The steps run in this order: take the eid from the
        ''' command, run the start procedure, insert only if that procedure returned empty text,
        ''' store the id, close the reader, then run the end procedure. An empty result means
        ''' success. Any other text is the start procedure's message, "No se insertó el registro",
        ''' the end procedure's text inside p_trn, or an exception message.
        ''' </summary>
        Protected Friend Function f_str_crearDocumento(p_dbcmd As DbCommand, Optional p_trn As DbTransaction = Nothing) As String
            Dim l_res As String
            Dim l_rdr As SqlClient.SqlDataReader = Nothing
            Try
                ' The new document's eid is the one its insert command sends.
                If p_dbcmd.Parameters.Contains("@p_eid") Then m_str_eid = Convert.ToString(p_dbcmd.Parameters("@p_eid").Value)
                ' m_str_eid must already be set here, because the start procedure's configuration
                ' lookup uses it. A non-empty result from this call is returned unchanged and no
                ' insert is attempted.
                l_res = f_str_procesoInicialCrearDocumento(p_dbcmd)
                If String.IsNullOrEmpty(l_res) Then

                    If Not p_trn Is Nothing Then
                        ' The insert runs on m_db. That field is not serialized, so on a
                        ' deserialized object it is Nothing here, and the NullReferenceException
                        ' message becomes the result.
                        l_rdr = m_db.ExecuteReader(p_dbcmd, p_trn)
                    Else
                        l_rdr = m_db.ExecuteReader(p_dbcmd)
                    End If
                    If l_rdr.Read() Then
                        ' Only a_int_id takes the new id. m_int_id and the rest of the m_ snapshot
                        ' keep their earlier values.
                        Me.a_int_id = l_rdr("id")
                        ' The reader is closed first, so that with p_trn the end procedure runs on
                        ' the same connection and transaction and sees the new row.
                        l_rdr.Close()
                        If p_trn Is Nothing Then
                            ' Without a transaction the row is already saved: the end procedure's
                            ' text or error cannot undo it, so it does not report it as failed.
                            Try
                                f_str_procesoFinalCrearDocumento(a_int_id)
                            Catch
                            End Try
                        Else
                            ' Inside p_trn its text, or its error through the catch below, is
                            ' returned, so the caller rolls the whole creation back.
                            l_res = f_str_procesoFinalCrearDocumento(a_int_id, p_trn)
                        End If
                    Else

                        ' The insert returned no row, so there is no id to hand to the end
                        ' procedure and it is not run.
                        l_res = "No se insertó el registro"
                    End If
                End If
            Catch ex As Exception
                ' Errors from the eid read, the start procedure, the insert, or the end procedure
                ' inside p_trn all end here, and their message replaces any result gathered so
                ' far.
                l_res = ex.Message()
            Finally
                ' Needed when an exception is raised after the reader opens but before the Close
                ' above, for example when the "id" column is missing from the insert's result.
                If Not (l_rdr Is Nothing) Then
                    If Not (l_rdr.IsClosed) Then
                        l_rdr.Close()
                    End If
                End If
            End Try
            Return l_res
        End Function


        ''' <summary>
        ''' Runs the configurable start procedure for a new document and returns its one-cell answer
        ''' as text. The procedure name comes from the estadotipodocumento_subtipodocumento column
        ''' of the first matching configuration row. The procedure receives a copy of every
        ''' parameter of p_dbcmd, so it sees the same values the insert will use. An empty string
        ''' lets creation continue; any other text is returned to f_str_crearDocumento as the reason
        ''' to stop.
        ''' </summary>
        Protected Friend Function f_str_procesoInicialCrearDocumento(p_dbcmd As DbCommand) As String

            ' A separate Database object is created here, so the start procedure runs on its own
            ' connection, outside any transaction given to f_str_crearDocumento.
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_dts As New DataSet

            Dim l_procedimiento As String = ""


            'obtener procedimiento de ejecución inicial que se llama en el insert sí o sí
            Dim l_dttDestino As DataTable = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos(
                "id_subtipodocumento=" & a_int_id_subtipoDocumento & " and " & f_str_obtenerCondicionEstadoTipoDocumento() & " and id_estadotipodocumento=0 and active=1",
                "", "estadotipodocumento_subtipodocumento", If(m_str_eid = "", "01", m_str_eid))

            ' The filter keeps only active configuration rows for this subtype with
            ' id_estadotipodocumento 0, plus the destination-state condition from
            ' f_str_obtenerCondicionEstadoTipoDocumento. Example: subtype 8 with state 0 yields
            ' "id_subtipodocumento=8 and
            ' doc_estadotipodocumento_destino_estadotipodocumento_codigo='NUE'  and
            ' id_estadotipodocumento=0 and active=1". The eid is the document's ("01" when it has
            ' none). When several rows match, only the first one returned is used.
            If l_dttDestino.Rows.Count > 0 Then
                ' A configuration row whose procedure name is blank or only spaces means no start
                ' procedure is configured, and creation continues with an empty result.
                If Not String.IsNullOrWhiteSpace(l_dttDestino.Rows(0)("estadotipodocumento_subtipodocumento")) Then
                    l_procedimiento = l_dttDestino.Rows(0)("estadotipodocumento_subtipodocumento")

                    ' The configured text is used directly as the stored procedure name. A name
                    ' that does not exist fails at execution and comes back as an exception
                    ' message through f_str_crearDocumento.
                    Dim l_dbcmdAsoc As DbCommand = l_db.GetSqlStringCommand(l_procedimiento)
                    l_dbcmdAsoc.CommandType = CommandType.StoredProcedure

                    ' Each parameter of the insert command is re-added as an input with the same
                    ' name, DbType and value. The start procedure must therefore accept every
                    ' parameter the insert command carries.
                    For Each l_param As DbParameter In p_dbcmd.Parameters
                        l_db.AddInParameter(l_dbcmdAsoc, l_param.ParameterName, l_param.DbType, l_param.Value)
                    Next
                    Try
                        l_dts = l_db.ExecuteDataSet(l_dbcmdAsoc)
                        ' Only the last result set counts, so the procedure may return earlier
                        ' tables without affecting the answer. That last table is renamed before
                        ' it is read.
                        l_dts.Tables(l_dts.Tables.Count - 1).TableName = "doc_documento"
                        Dim l_dttResultado As DataTable = l_dts.Tables(l_dts.Tables.Count - 1)
                        If l_dttResultado.Rows.Count > 0 Then
                            ' The answer must be exactly one row with one column. A 1x1 table
                            ' holding a message returns that message. A 2x1 or 1x2 table returns
                            ' the "revisar el SP" text naming the procedure, and that text also
                            ' blocks creation.
                            If l_dttResultado.Columns.Count > 1 Or l_dttResultado.Rows.Count > 1 Then
                                Return "No se devolvio un String, revisar el SP " & l_procedimiento
                            Else
                                ' The cell is converted to the String result implicitly. A cell
                                ' holding an empty string returns "" and lets the insert go ahead.
                                Return l_dttResultado.Rows(0)(0)
                            End If
                        Else
                            ' A last table with no rows means no objection, and creation
                            ' continues.
                            Return ""
                        End If
                    Catch ex As Exception
                        ' Execution errors are rethrown with a leading space. f_str_crearDocumento
                        ' catches them and returns the message, so a failing start procedure also
                        ' prevents the insert.
                        Throw New Exception(" " + ex.Message)
                    End Try
                Else
                    Return ""
                End If
            Else
                ' With no matching active configuration row there is no start procedure, and the
                ' empty result lets creation proceed.
                Return ""
            End If

        End Function

        ''' <summary>
        ''' Looks up the end procedure configured for this subtype and state, using the same filter
        ''' as the start procedure but the column sp_ejecucionFinal. It hands that procedure to
        ''' doc_estadoTipoDocumento_subtipoDocumento.f_str_ejecutarSPFinal with the new id, the eid
        ''' of this object ("01" when it has none), the modifying user and p_trn, if any. Returns an
        ''' empty string when no row matches or the name is blank.
        ''' </summary>
        Protected Friend Function f_str_procesoFinalCrearDocumento(p_int_id As Integer, Optional p_trn As DbTransaction = Nothing) As String

            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_dts As New DataSet

            Dim l_procedimiento As String = ""

            ' The eid of the object itself is used. Only an object with no eid yet gets "01", and
            ' that value stays on the object, so f_str_getEid returns it afterwards.
            If m_str_eid = "" Then m_str_eid = "01"
            'obtener procedimiento de ejecución final que se llama en el insert sí o sí
            Dim l_dttDestino As DataTable = doc_estadoTipoDocumento_subtipoDocumento.f_dttdoc_estadoTipoDocumento_subtipoDocumentos(
                "id_subtipodocumento=" & a_int_id_subtipoDocumento & " and " & f_str_obtenerCondicionEstadoTipoDocumento() & " and id_estadotipodocumento=0 and active=1",
                "", "sp_ejecucionFinal", m_str_eid)

            ' Only the first matching configuration row is read, as in the start lookup, so the
            ' row order the lookup returns decides which end procedure runs.
            If l_dttDestino.Rows.Count > 0 Then
                ' A blank name means no end procedure is configured, and the method falls through
                ' to the empty result.
                If Not String.IsNullOrWhiteSpace(l_dttDestino.Rows(0)("sp_ejecucionFinal")) Then
                    l_procedimiento = l_dttDestino.Rows(0)("sp_ejecucionFinal")
                    If l_procedimiento <> "" Then

                        ' The text from f_str_ejecutarSPFinal is returned as it is.
                        ' f_str_crearDocumento discards it when it has no transaction, and returns
                        ' it as the creation result inside p_trn.
                        Return doc_estadoTipoDocumento_subtipoDocumento.f_str_ejecutarSPFinal(l_procedimiento, p_int_id, m_str_eid, m_int_id_usuario_modifico, 0, p_trn)

                    End If
                End If
            End If

            ' Without a configured end procedure, creation counts as finished once the insert has
            ' returned its id.
            Return ""

        End Function

        ''' <summary>
        ''' Chooses how configuration rows are matched to the document's state. A document in state
        ''' 0, or whose type is not 2, matches rows whose destination state code is 'NUE'. Otherwise
        ''' rows must have the document's current state as their destination; for example state 15
        ''' on a type-2 document gives " id_estadotipodocumento_destino=15 ". OrElse stops at the
        ''' first test, so for state 0 the subtype is never looked up. The surrounding spaces let
        ''' callers join the text with " and ".
        ''' </summary>
        Private Function f_str_obtenerCondicionEstadoTipoDocumento() As String
            If Me.a_int_id_estadoTipoDocumento = 0 OrElse Me.a_int_id_tipodocumento <> 2 Then
                Return " doc_estadotipodocumento_destino_estadotipodocumento_codigo='NUE' "
            Else
                Return " id_estadotipodocumento_destino=" & Me.a_int_id_estadoTipoDocumento & " "
            End If
        End Function


        ''' <summary>
        ''' Runs _ajustarCantidadesArrume for one document with the eid and user given by the
        ''' caller. The same procedure is called whatever the eid is. Like
        ''' f_str_ajustarCantidadesCostosejecutados, it returns the affected-row count as text and
        ''' rethrows errors with a leading space.
        ''' </summary>
        Public Shared Function f_str_ajusteCantidadArrume(p_int_documento As Integer, p_int_idUsuario As Integer, p_str_eid As String) As String
            Dim msg As String = ""

            Dim l_dbcmd As DbCommand
            'Establezco la conexion con la base de datos
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            'Defino que voy a usar un procedimiento almacenado
            l_dbcmd = l_db.GetSqlStringCommand("_ajustarCantidadesArrume")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            'Aginacion de parametros

            l_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            l_db.AddInParameter(l_dbcmd, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
            l_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_documento)

            Try
                'Ejecucion 
                msg = l_db.ExecuteNonQuery(l_dbcmd)
                Return msg
            Catch ex As Exception
                Throw New Exception(" " + ex.Message)
            End Try
        End Function

        Public Shared Function f_str_ajusteCantidadArrumeNoRecibidos(p_int_documentoPadre As Integer, p_int_documento As Integer, p_int_idUsuario As Integer, p_str_eid As String) As String
            Dim msg As String = ""

            Dim l_dbcmd As DbCommand
            'Establezco la conexion con la base de datos
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            'Defino que voy a usar un procedimiento almacenado
            l_dbcmd = l_db.GetSqlStringCommand("_ajustarCantidadesArrumeNoRecibidos")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            'Aginacion de parametros

            l_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            l_db.AddInParameter(l_dbcmd, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
            l_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_documento)
            l_db.AddInParameter(l_dbcmd, "@p_id_documentoPadre", DbType.Int32, p_int_documentoPadre)

            Try
                'Ejecucion 
                msg = l_db.ExecuteNonQuery(l_dbcmd)
                Return msg
            Catch ex As Exception
                Throw New Exception(" " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Returns the whole DataSet from _documentosEnviar, with every result table under its
        ''' default name, filtered on the server by subtype code, state code, eid and user. Unlike
        ''' most queries here, there is no _m variant: the eid is always sent as a parameter.
        ''' </summary>
        Public Shared Function f_dts_documentosEnviar(p_str_codSubtipoDocumento As String, p_str_codEstadoTipoDocumento As String, p_str_eid As String, p_int_idUsuario As Integer) As DataSet
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            'Establezco la conexion con la base de datos
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            'Defino que voy a usar un procedimiento almacenado
            l_dbcmd = l_db.GetSqlStringCommand("_documentosEnviar")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            'Aginacion de parametros

            l_db.AddInParameter(l_dbcmd, "@p_codSubtipoDocumento", DbType.String, p_str_codSubtipoDocumento)
            l_db.AddInParameter(l_dbcmd, "@p_codEstadoTipoDocumento", DbType.String, p_str_codEstadoTipoDocumento)
            l_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            l_db.AddInParameter(l_dbcmd, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
            Try
                'Ejecucion 
                l_dts = l_db.ExecuteDataSet(l_dbcmd)
                Return l_dts
            Catch ex As Exception
                Throw New Exception(" " + ex.Message)
            End Try
        End Function

        Public Shared Function f_dtt_resumenDocumento(p_int_documento As Integer, p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                l_dbcmd = l_db.GetSqlStringCommand("a_sel_doc_resumendocumento")
            Else
                l_dbcmd = l_db.GetSqlStringCommand("a_sel_doc_resumendocumento_m")
                l_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure
            l_db.AddInParameter(l_dbcmd, "@p_idDocumento", DbType.Int32, p_int_documento)
            Try
                l_dts = l_db.ExecuteDataSet(l_dbcmd)
                Return f_dtt_combinarTablas(l_dts)
            Catch ex As Exception
                Throw New Exception("f_dtt_resumenEquipo : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Folds every table of the set into one new table, in order. Merge adds columns it has not
        ''' seen, so the result has the union of all columns, and rows lacking a column hold DBNull
        ''' there; without a primary key the rows are appended. Example: a first table with columns
        ''' id,total and 1 row plus a second with id,nota and 2 rows give 3 rows with columns id,
        ''' total and nota. An empty set gives a table with no columns.
        ''' </summary>
        Private Shared Function f_dtt_combinarTablas(p_dts As DataSet) As DataTable
            Dim l_dt As New DataTable
            For Each l_dtb As DataTable In p_dts.Tables
                l_dt.Merge(l_dtb, True)
            Next
            Return l_dt
        End Function

        Public Shared Function f_dtt_estadosXdocumento(ByVal p_int_documento As Integer) As DataTable
            Dim l_dt As DataTable
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_dbcmd As DbCommand

            l_dbcmd = l_db.GetSqlStringCommand("a_sel_estadosXDocumento")
            l_db.AddInParameter(l_dbcmd, "@idDocumento", DbType.Int32, p_int_documento)
            l_dbcmd.CommandType = CommandType.StoredProcedure

            Try
                l_dt = l_db.ExecuteDataSet(l_dbcmd).Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dtt_estadosXdocumento : " & ex.Message)
            End Try

            Return l_dt
        End Function
        ''' <summary>
        ''' Lists the documents to synchronize for a user and an eid, taken from the first result
        ''' table of _obtenerDocumentosASincronizar. When the procedure returns no result set, an
        ''' empty DataTable with no columns is returned instead of failing.
        ''' </summary>
        Public Shared Function f_dtt_obtenerDocumentosASincronizar(p_int_idUsuario As Integer, p_str_eid As String) As DataTable

            Dim l_dts As DataSet
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_dbcmd As DbCommand

            l_dbcmd = l_db.GetSqlStringCommand("_obtenerDocumentosASincronizar")
            l_db.AddInParameter(l_dbcmd, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
            l_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            l_dbcmd.CommandType = CommandType.StoredProcedure
            Try
                l_dts = l_db.ExecuteDataSet(l_dbcmd)
                If Not (l_dts Is Nothing) And l_dts.Tables.Count > 0 Then
                    Return l_dts.Tables(0)
                End If
                Return New DataTable
            Catch ex As Exception
                Throw New Exception("f_dtt_obtenerDocumentosASincronizar : " & ex.Message)
            End Try


        End Function

#End Region

#Region "Propiedades"

        ''' <summary>
        ''' The m_ fields hold the values read by the loading constructor and are the baseline
        ''' f_strActualizar compares against. Nothing in this class updates them after a save, so
        ''' after f_strInsertar, f_strActualizar or f_strActivar they still hold the loaded or
        ''' default values.
        ''' </summary>
        Protected m_int_id As Integer = 0 'ID del documento
        Protected m_bol_active As Boolean = True 'documento activado / desactivado
        Protected m_str_documento As String = "" 'Modulo relacionado con el tipo de Areas
        Protected m_str_documento_codigo As String = "" 'Código del Modulo relacionado con el tipo de Areas
        Protected m_int_documento_numero As Integer = 0 'Identificador númerico del documento
        Protected m_str_prefijo As String = "50" 'Prefijo de los códigos. Los códigos de las empresas tendrán el prefijo 10
        Protected m_dbl_subtotal As Double = 0 'subtotal
        Protected m_dbl_descuento As Double = 0 'descuento
        Protected m_dbl_iva As Double = 0 'iva
        Protected m_dbl_total As Double = 0 'total
        Protected m_dbl_costo As Double = 0 'costo
        Protected m_dbl_rentabilidad As Double = 0 'rentabilidad
        Protected m_dbl_trm As Double = 0 'trm
        Protected m_dat_fecha_fh As Date = New Date(1900, 1, 1) 'Fecha y hora de creacion del documento
        Protected m_dat_fechaSugerida_fh As Date = New Date(1900, 1, 1) 'Fecha y hora sugerida de terminacion
        Protected m_dat_fechaCierre_ff As Date = New Date(1900, 1, 1) 'Fecha real de cierre del documento
        Protected m_dat_fechaLimite_fh As Date = New Date(1900, 1, 1) 'Fecha y hora límite de cierre del documento
        Protected m_int_id_subtipoDocumento As Integer = 0 'Identificador del subtipoDocumento
        Protected m_str_subtipoDocumento_aux As String = "" 'Auxiliar para mostrar en el LIS el código y nombre del subtipoDocumento
        Protected m_int_id_tercero_cliente As Integer = 0 'Identificador del clientedel documento
        Protected m_str_tercero_cliente_aux As String = "" 'Auxiliar para mostrar en el LIS el código y nombre del cliente
        Protected m_int_id_documento As Integer = 0 'Identificador del documento acasociado
        Protected m_str_documento_aux As String = "" 'Auxiliar para mostrar en el LIS el código y nombre del documento
        Protected m_int_id_tercero_proveedor As Integer = 0 'Identificador del proveedor del documento
        Protected m_str_tercero_proveedor_aux As String = "" 'Auxiliar para mostrar en el LIS el código y nombre del proveedor
        Protected m_int_id_prioridadDocumento As Integer = 0 'Identificador de la prioridad del documento
        Protected m_str_prioridadDocumento_aux As String = "" 'Auxiliar para mostrar en el LIS el código y nombre de la prioridad del documento
        Protected m_int_id_moneda As Integer = 0 'Identificador de la moneda del documento
        Protected m_str_moneda_aux As String = "" 'Auxiliar para mostrar en el LIS el código y nombre de la moneda
        Protected m_int_id_estadoTipoDocumento As Integer = 0 'Identificador del estado_actual del documento
        Protected m_str_estadoTipoDocumento_aux As String = "" 'Auxiliar para mostrar en el LIS el código y nombre del estado_actual
        Protected m_int_id_motivoestado As Integer = 0 'Identificador del motivoestado del documento
        Protected m_str_motivoestado_aux As String = "" 'Auxiliar para mostrar en el LIS el código y nombre del motivoestado
        Protected m_dbl_subtotalPlaneado As Double = 0 'subtotalPlaneado
        Protected m_dbl_descuentoPlaneado As Double = 0 'descuentoPlaneado
        Protected m_dbl_ivaPlaneado As Double = 0 'ivaPlaneado
        Protected m_dbl_totalPlaneado As Double = 0 'totalPlaneado
        Protected m_dbl_costoPlaneado As Double = 0 'costoPlaneado
        Protected m_int_id_usuario_asignado As Integer = 0 'Identificador del usuario asignado al documento
        Protected m_str_usuario_asignado_aux As String = "" 'Auxiliar para mostrar en el LIS el código y nombre del usuario asignado
        Protected m_int_id_usuario_enUso As Integer = 0 'Identificador del usuario enUso del documento
        Protected m_str_usuario_enUso_aux As String = "" 'Auxiliar para mostrar en el LIS el código y nombre del usuario enUso


        ''' <summary>
        ''' uid and eid are set by the load constructor or by f_strInsertar, and the eid also by
        ''' f_str_crearDocumento from its insert command; f_str_procesoFinalCrearDocumento sets an
        ''' empty eid to "01".
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Sent as the modifying user by the instance write methods, and as creator too on insert.
        ''' It is also handed to doc_subtipoDocumento and to the end procedure. It is set only by
        ''' the constructors.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' m_db is excluded from serialization, so a deserialized copy has no Database object. Only
        ''' f_strInsertar recreates it; the other instance methods use it as it is.
        ''' </summary>
        <NonSerialized()> _
        Private m_db As Database



#End Region


#Region "Metodos de acceso a DB Get"
        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        ''' <summary>
        ''' Returns the user fixed at construction, which a_int_id_tipodocumento forwards to
        ''' doc_subtipoDocumento.
        ''' </summary>
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Prepares an empty object for a new record. Only the Database object and the modifying
        ''' user are set, and every other field keeps its declared default, including a_int_id = 0.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            m_int_id_usuario_modifico = p_int_idUsuarioModifico

        End Sub

        ''' <summary>
        ''' Loads one document by id through reg_doc_documento, reading only the first row. Each
        ''' non-null column goes both to the a_ field and to its m_ twin, so a freshly loaded object
        ''' shows no differences and f_strActualizar would send only the id and the user. A null
        ''' column leaves both at their defaults. When no row comes back, every field keeps its
        ''' default, including a_int_id = 0, and no error is raised.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            'Establezco la conexion con la base de datos
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_rdr As SqlClient.SqlDataReader = Nothing
            Dim l_dbcmd As DbCommand

            'Defino que voy a usar un procedimiento almacenado
            l_dbcmd = m_db.GetSqlStringCommand("reg_doc_documento")
            l_dbcmd.CommandType = CommandType.StoredProcedure

            'asignacion del modificador 
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            'Aginacion de parametros

            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_id)

            Try
                l_rdr = m_db.ExecuteReader(l_dbcmd)

                If l_rdr.Read() Then

                    'Asignación de propiedades del objeto apartir de un datareader
                    'Datos principales
                    If l_rdr("id").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id = l_rdr("id")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id = Me.a_int_id
                    End If
                    If l_rdr("uid").GetType().ToString <> "System.DBNull" Then
                        ' uid and eid go only into the private fields, which are readable through
                        ' f_str_getUid and f_str_getEid and are not part of the a_/m_ comparison.
                        m_str_uid = l_rdr("uid")
                    End If
                    If l_rdr("eid").GetType().ToString <> "System.DBNull" Then
                        m_str_eid = l_rdr("eid")
                    End If
                    If l_rdr("active").GetType().ToString <> "System.DBNull" Then
                        Me.a_bol_active = l_rdr("active")
                        'inicialización de las propiedades protegidas
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    If l_rdr("documento").GetType().ToString <> "System.DBNull" Then
                        Me.a_str_documento = l_rdr("documento")
                        'inicialización de las propiedades protegidas
                        Me.m_str_documento = Me.a_str_documento
                    End If
                    If l_rdr("documento_codigo").GetType().ToString <> "System.DBNull" Then
                        Me.a_str_documento_codigo = l_rdr("documento_codigo")
                        'inicialización de las propiedades protegidas
                        Me.m_str_documento_codigo = Me.a_str_documento_codigo
                    End If
                    If l_rdr("documento_numero").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_documento_numero = l_rdr("documento_numero")
                        'inicialización de las propiedades protegidas
                        Me.m_int_documento_numero = Me.a_int_documento_numero
                    End If
                    If l_rdr("prefijo").GetType().ToString <> "System.DBNull" Then
                        Me.a_str_prefijo = l_rdr("prefijo")
                        'inicialización de las propiedades protegidas
                        Me.m_str_prefijo = Me.a_str_prefijo
                    End If
                    If l_rdr("subtotal").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_subtotal = l_rdr("subtotal")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_subtotal = Me.a_dbl_subtotal
                    End If
                    If l_rdr("descuento").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_descuento = l_rdr("descuento")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_descuento = Me.a_dbl_descuento
                    End If
                    If l_rdr("iva").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_iva = l_rdr("iva")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_iva = Me.a_dbl_iva
                    End If
                    If l_rdr("total").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_total = l_rdr("total")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_total = Me.a_dbl_total
                    End If
                    If l_rdr("costo").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_costo = l_rdr("costo")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_costo = Me.a_dbl_costo
                    End If
                    If l_rdr("rentabilidad").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_rentabilidad = l_rdr("rentabilidad")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_rentabilidad = Me.a_dbl_rentabilidad
                    End If
                    If l_rdr("trm").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_trm = l_rdr("trm")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_trm = Me.a_dbl_trm
                    End If
                    If l_rdr("fecha_fh").GetType().ToString <> "System.DBNull" Then
                        Me.a_dat_fecha_fh = l_rdr("fecha_fh")
                        'inicialización de las propiedades protegidas
                        Me.m_dat_fecha_fh = Me.a_dat_fecha_fh
                    End If
                    If l_rdr("fechaSugerida_fh").GetType().ToString <> "System.DBNull" Then
                        Me.a_dat_fechaSugerida_fh = l_rdr("fechaSugerida_fh")
                        'inicialización de las propiedades protegidas
                        Me.m_dat_fechaSugerida_fh = Me.a_dat_fechaSugerida_fh
                    End If
                    If l_rdr("fechaCierre_ff").GetType().ToString <> "System.DBNull" Then
                        Me.a_dat_fechaCierre_ff = l_rdr("fechaCierre_ff")
                        'inicialización de las propiedades protegidas
                        Me.m_dat_fechaCierre_ff = Me.a_dat_fechaCierre_ff
                    End If
                    If l_rdr("fechaLimite_fh").GetType().ToString <> "System.DBNull" Then
                        Me.a_dat_fechaLimite_fh = l_rdr("fechaLimite_fh")
                        'inicialización de las propiedades protegidas
                        Me.m_dat_fechaLimite_fh = Me.a_dat_fechaLimite_fh
                    End If
                    If l_rdr("id_subtipoDocumento").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_subtipoDocumento = l_rdr("id_subtipoDocumento")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id_subtipoDocumento = Me.a_int_id_subtipoDocumento
                    End If
                    If l_rdr("id_tercero_cliente").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_tercero_cliente = l_rdr("id_tercero_cliente")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id_tercero_cliente = Me.a_int_id_tercero_cliente
                    End If
                    If l_rdr("id_documento").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_documento = l_rdr("id_documento")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id_documento = Me.a_int_id_documento
                    End If
                    If l_rdr("id_tercero_proveedor").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_tercero_proveedor = l_rdr("id_tercero_proveedor")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id_tercero_proveedor = Me.a_int_id_tercero_proveedor
                    End If
                    If l_rdr("id_prioridadDocumento").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_prioridadDocumento = l_rdr("id_prioridadDocumento")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id_prioridadDocumento = Me.a_int_id_prioridadDocumento
                    End If
                    If l_rdr("id_moneda").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_moneda = l_rdr("id_moneda")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id_moneda = Me.a_int_id_moneda
                    End If
                    If l_rdr("id_estadoTipoDocumento").GetType().ToString <> "System.DBNull" Then
                        ' Loading the state into both copies means that a later change to
                        ' a_int_id_estadoTipoDocumento is detected and sent as
                        ' @p_id_estadoTipoDocumento by f_strActualizar.
                        Me.a_int_id_estadoTipoDocumento = l_rdr("id_estadoTipoDocumento")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id_estadoTipoDocumento = Me.a_int_id_estadoTipoDocumento
                    End If
                    If l_rdr("id_motivoestado").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_motivoestado = l_rdr("id_motivoestado")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id_motivoestado = Me.a_int_id_motivoestado
                    End If
                    If l_rdr("subtotalPlaneado").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_subtotalPlaneado = l_rdr("subtotalPlaneado")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_subtotalPlaneado = Me.a_dbl_subtotalPlaneado
                    End If
                    If l_rdr("descuentoPlaneado").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_descuentoPlaneado = l_rdr("descuentoPlaneado")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_descuentoPlaneado = Me.a_dbl_descuentoPlaneado
                    End If
                    If l_rdr("ivaPlaneado").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_ivaPlaneado = l_rdr("ivaPlaneado")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_ivaPlaneado = Me.a_dbl_ivaPlaneado
                    End If
                    If l_rdr("totalPlaneado").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_totalPlaneado = l_rdr("totalPlaneado")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_totalPlaneado = Me.a_dbl_totalPlaneado
                    End If
                    If l_rdr("costoPlaneado").GetType().ToString <> "System.DBNull" Then
                        Me.a_dbl_costoPlaneado = l_rdr("costoPlaneado")
                        'inicialización de las propiedades protegidas
                        Me.m_dbl_costoPlaneado = Me.a_dbl_costoPlaneado
                    End If
                    If l_rdr("id_usuario_asignado").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_usuario_asignado = l_rdr("id_usuario_asignado")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id_usuario_asignado = Me.a_int_id_usuario_asignado
                    End If
                    If l_rdr("id_usuario_enUso").GetType().ToString <> "System.DBNull" Then
                        Me.a_int_id_usuario_enUso = l_rdr("id_usuario_enUso")
                        'inicialización de las propiedades protegidas
                        Me.m_int_id_usuario_enUso = Me.a_int_id_usuario_enUso
                    End If

                End If

            Catch ex As Exception
                ' The reader is closed before the new exception is built. The Finally block checks
                ' IsClosed, so the second close is skipped.
                If Not l_rdr Is Nothing Then
                    If Not (l_rdr.IsClosed()) Then
                        l_rdr.Close()
                    End If
                End If
                ' The message starts with the runtime type name, so a subclass loading through
                ' this constructor reports its own name. The original exception is not attached.
                Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
            Finally
                If Not l_rdr Is Nothing Then
                    If Not (l_rdr.IsClosed()) Then
                        l_rdr.Close()
                    End If
                End If
            End Try

        End Sub

#End Region

#Region "Metodos de acceso a DB CRUD"

        'Funciòn que me actualiza los datos del doc_documento dentro de la base de datos 
        Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
            Dim l_int_filas_afectadas As Integer
            Dim l_str_err As String = ""
            Dim l_dbcmd As DbCommand

            'Defino que voy a usar un procedimiento almacenado
            l_dbcmd = m_db.GetSqlStringCommand("upd_doc_documento")
            l_dbcmd.CommandType = CommandType.StoredProcedure

            'Parametro indispensable para identificar el registro a modificar
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, Me.a_int_id)

            'Solamente se agregan los campos que se van a modificar 
            If Me.a_bol_active <> Me.m_bol_active Then
                m_db.AddInParameter(l_dbcmd, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            If Me.a_str_documento <> Me.m_str_documento Then
                m_db.AddInParameter(l_dbcmd, "@p_documento", DbType.String, Me.a_str_documento)
            End If
            If Me.a_str_documento_codigo <> Me.m_str_documento_codigo Then
                m_db.AddInParameter(l_dbcmd, "@p_documento_codigo", DbType.String, Me.a_str_documento_codigo)
            End If
            If Me.a_int_documento_numero <> Me.m_int_documento_numero Then
                m_db.AddInParameter(l_dbcmd, "@p_documento_numero", DbType.Int32, Me.a_int_documento_numero)
            End If
            If Me.a_str_prefijo <> Me.m_str_prefijo Then
                m_db.AddInParameter(l_dbcmd, "@p_prefijo", DbType.String, Me.a_str_prefijo)
            End If
            ' Doubles are compared exactly, so any difference in the stored value, however small,
            ' counts as a change and is sent.
            If Me.a_dbl_subtotal <> Me.m_dbl_subtotal Then
                m_db.AddInParameter(l_dbcmd, "@p_subtotal", DbType.Double, Me.a_dbl_subtotal)
            End If
            If Me.a_dbl_descuento <> Me.m_dbl_descuento Then
                m_db.AddInParameter(l_dbcmd, "@p_descuento", DbType.Double, Me.a_dbl_descuento)
            End If
            If Me.a_dbl_iva <> Me.m_dbl_iva Then
                m_db.AddInParameter(l_dbcmd, "@p_iva", DbType.Double, Me.a_dbl_iva)
            End If
            If Me.a_dbl_total <> Me.m_dbl_total Then
                m_db.AddInParameter(l_dbcmd, "@p_total", DbType.Double, Me.a_dbl_total)
            End If
            If Me.a_dbl_costo <> Me.m_dbl_costo Then
                m_db.AddInParameter(l_dbcmd, "@p_costo", DbType.Double, Me.a_dbl_costo)
            End If
            If Me.a_dbl_rentabilidad <> Me.m_dbl_rentabilidad Then
                m_db.AddInParameter(l_dbcmd, "@p_rentabilidad", DbType.Double, Me.a_dbl_rentabilidad)
            End If
            If Me.a_dbl_trm <> Me.m_dbl_trm Then
                m_db.AddInParameter(l_dbcmd, "@p_trm", DbType.Double, Me.a_dbl_trm)
            End If
            ' Dates are compared down to the tick, so a change in the time of day alone is enough
            ' to send the parameter.
            If Me.a_dat_fecha_fh <> Me.m_dat_fecha_fh Then
                m_db.AddInParameter(l_dbcmd, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
            End If
            If Me.a_dat_fechaSugerida_fh <> Me.m_dat_fechaSugerida_fh Then
                m_db.AddInParameter(l_dbcmd, "@p_fechaSugerida_fh", DbType.DateTime, Me.a_dat_fechaSugerida_fh)
            End If
            If Me.a_dat_fechaCierre_ff <> Me.m_dat_fechaCierre_ff Then
                m_db.AddInParameter(l_dbcmd, "@p_fechaCierre_ff", DbType.DateTime, Me.a_dat_fechaCierre_ff)
            End If
            If Me.a_dat_fechaLimite_fh <> Me.m_dat_fechaLimite_fh Then
                m_db.AddInParameter(l_dbcmd, "@p_fechaLimite_fh", DbType.DateTime, Me.a_dat_fechaLimite_fh)
            End If
            ' Changing the subtype or the state here does not run the start or end procedures,
            ' which run only on creation through f_str_crearDocumento.
            If Me.a_int_id_subtipoDocumento <> Me.m_int_id_subtipoDocumento Then
                m_db.AddInParameter(l_dbcmd, "@p_id_subtipoDocumento", DbType.Int32, Me.a_int_id_subtipoDocumento)
            End If
            If Me.a_int_id_tercero_cliente <> Me.m_int_id_tercero_cliente Then
                m_db.AddInParameter(l_dbcmd, "@p_id_tercero_cliente", DbType.Int32, Me.a_int_id_tercero_cliente)
            End If
            If Me.a_int_id_documento <> Me.m_int_id_documento Then
                m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
            End If
            If Me.a_int_id_tercero_proveedor <> Me.m_int_id_tercero_proveedor Then
                m_db.AddInParameter(l_dbcmd, "@p_id_tercero_proveedor", DbType.Int32, Me.a_int_id_tercero_proveedor)
            End If
            If Me.a_int_id_prioridadDocumento <> Me.m_int_id_prioridadDocumento Then
                m_db.AddInParameter(l_dbcmd, "@p_id_prioridadDocumento", DbType.Int32, Me.a_int_id_prioridadDocumento)
            End If
            If Me.a_int_id_moneda <> Me.m_int_id_moneda Then
                m_db.AddInParameter(l_dbcmd, "@p_id_moneda", DbType.Int32, Me.a_int_id_moneda)
            End If
            If Me.a_int_id_estadoTipoDocumento <> Me.m_int_id_estadoTipoDocumento Then
                m_db.AddInParameter(l_dbcmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id_estadoTipoDocumento)
            End If
            If Me.a_int_id_motivoestado <> Me.m_int_id_motivoestado Then
                m_db.AddInParameter(l_dbcmd, "@p_id_motivoestado", DbType.Int32, Me.a_int_id_motivoestado)
            End If
            If Me.a_dbl_subtotalPlaneado <> Me.m_dbl_subtotalPlaneado Then
                m_db.AddInParameter(l_dbcmd, "@p_subtotalPlaneado", DbType.Double, Me.a_dbl_subtotalPlaneado)
            End If
            If Me.a_dbl_descuentoPlaneado <> Me.m_dbl_descuentoPlaneado Then
                m_db.AddInParameter(l_dbcmd, "@p_descuentoPlaneado", DbType.Double, Me.a_dbl_descuentoPlaneado)
            End If
            If Me.a_dbl_ivaPlaneado <> Me.m_dbl_ivaPlaneado Then
                m_db.AddInParameter(l_dbcmd, "@p_ivaPlaneado", DbType.Double, Me.a_dbl_ivaPlaneado)
            End If
            If Me.a_dbl_totalPlaneado <> Me.m_dbl_totalPlaneado Then
                m_db.AddInParameter(l_dbcmd, "@p_totalPlaneado", DbType.Double, Me.a_dbl_totalPlaneado)
            End If
            If Me.a_dbl_costoPlaneado <> Me.m_dbl_costoPlaneado Then
                m_db.AddInParameter(l_dbcmd, "@p_costoPlaneado", DbType.Double, Me.a_dbl_costoPlaneado)
            End If
            If Me.a_int_id_usuario_asignado <> Me.m_int_id_usuario_asignado Then
                m_db.AddInParameter(l_dbcmd, "@p_id_usuario_asignado", DbType.Int32, Me.a_int_id_usuario_asignado)
            End If
            If Me.a_int_id_usuario_enUso <> Me.m_int_id_usuario_enUso Then
                m_db.AddInParameter(l_dbcmd, "@p_id_usuario_enUso", DbType.Int32, Me.a_int_id_usuario_enUso)
            End If

            'atributo para saber el usuario que esta modificando 
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' The command runs even when nothing changed, carrying just the id and the modifier.
            ' The affected-row count is not checked, so an id that matches no row still returns
            ' ""; only an exception produces text. The m_ snapshot is not refreshed afterwards, so
            ' a second call resends the same differences.
            Try
                'Ejecucion 
                If Not (p_trn Is Nothing) Then
                    l_int_filas_afectadas = m_db.ExecuteNonQuery(l_dbcmd, p_trn)
                Else
                    l_int_filas_afectadas = m_db.ExecuteNonQuery(l_dbcmd)
                End If
            Catch ex As Exception
                l_str_err = ex.Message()
            End Try

            Return l_str_err
        End Function

        'Función que recibe los campos de doc_documento a insertar, me inserta los datos del doc_documento y me retorna los errores si los hubiera
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
            ' m_db is rebuilt when it is missing, so this insert also works on an object restored
            ' by deserialization.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim l_rdr As SqlClient.SqlDataReader = Nothing
            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento")
            Dim l_str_err As String = ""
            ' uid and eid are stored before the command runs and stay set even if the insert
            ' fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            'Defino que voy a usar un procedimiento almacenado
            l_dbcmd.CommandType = CommandType.StoredProcedure

            'Aginacion de parametros
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_documento", DbType.String, Me.a_str_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_codigo", DbType.String, Me.a_str_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_numero", DbType.Int32, Me.a_int_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_prefijo", DbType.String, Me.a_str_prefijo)
            m_db.AddInParameter(l_dbcmd, "@p_subtotal", DbType.Double, Me.a_dbl_subtotal)
            m_db.AddInParameter(l_dbcmd, "@p_descuento", DbType.Double, Me.a_dbl_descuento)
            m_db.AddInParameter(l_dbcmd, "@p_iva", DbType.Double, Me.a_dbl_iva)
            m_db.AddInParameter(l_dbcmd, "@p_total", DbType.Double, Me.a_dbl_total)
            m_db.AddInParameter(l_dbcmd, "@p_costo", DbType.Double, Me.a_dbl_costo)
            m_db.AddInParameter(l_dbcmd, "@p_rentabilidad", DbType.Double, Me.a_dbl_rentabilidad)
            m_db.AddInParameter(l_dbcmd, "@p_trm", DbType.Double, Me.a_dbl_trm)
            m_db.AddInParameter(l_dbcmd, "@p_fecha_fh", DbType.DateTime, Me.a_dat_fecha_fh)
            m_db.AddInParameter(l_dbcmd, "@p_fechaSugerida_fh", DbType.DateTime, Me.a_dat_fechaSugerida_fh)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCierre_ff", DbType.DateTime, Me.a_dat_fechaCierre_ff)
            m_db.AddInParameter(l_dbcmd, "@p_fechaLimite_fh", DbType.DateTime, Me.a_dat_fechaLimite_fh)
            m_db.AddInParameter(l_dbcmd, "@p_id_subtipoDocumento", DbType.Int32, Me.a_int_id_subtipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_id_tercero_cliente", DbType.Int32, Me.a_int_id_tercero_cliente)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_tercero_proveedor", DbType.Int32, Me.a_int_id_tercero_proveedor)
            m_db.AddInParameter(l_dbcmd, "@p_id_prioridadDocumento", DbType.Int32, Me.a_int_id_prioridadDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_id_moneda", DbType.Int32, Me.a_int_id_moneda)
            m_db.AddInParameter(l_dbcmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id_estadoTipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_id_motivoestado", DbType.Int32, Me.a_int_id_motivoestado)
            m_db.AddInParameter(l_dbcmd, "@p_subtotalPlaneado", DbType.Double, Me.a_dbl_subtotalPlaneado)
            m_db.AddInParameter(l_dbcmd, "@p_descuentoPlaneado", DbType.Double, Me.a_dbl_descuentoPlaneado)
            m_db.AddInParameter(l_dbcmd, "@p_ivaPlaneado", DbType.Double, Me.a_dbl_ivaPlaneado)
            m_db.AddInParameter(l_dbcmd, "@p_totalPlaneado", DbType.Double, Me.a_dbl_totalPlaneado)
            m_db.AddInParameter(l_dbcmd, "@p_costoPlaneado", DbType.Double, Me.a_dbl_costoPlaneado)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_asignado", DbType.Int32, Me.a_int_id_usuario_asignado)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_enUso", DbType.Int32, Me.a_int_id_usuario_enUso)
            'El p_id_usuario_creo siempre debera ser el mismo que el p_id_usuario_modifico por lo tanto se usara el mismo modificador
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            ' This plain insert runs neither the start nor the end procedure; only
            ' f_str_crearDocumento runs them.
            Try
                'Ejecucion 
                If Not (p_trn Is Nothing) Then
                    l_rdr = m_db.ExecuteReader(l_dbcmd, p_trn)
                Else
                    l_rdr = m_db.ExecuteReader(l_dbcmd)
                End If

                ' The procedure must return the new id in an "id" column of its first row. Only
                ' a_int_id is updated, and m_int_id keeps its earlier value.
                If l_rdr.Read() Then
                    'Obtener el valor del ID que se inserto en la DB
                    Me.a_int_id = l_rdr("id")
                Else
                    l_str_err = "No se insertó el registro"
                End If
            Catch ex As Exception
                ' Errors are returned as text, so a caller checks for "" to know that the insert
                ' worked and that a_int_id holds the new id.
                l_str_err = ex.Message()
            Finally
                If Not l_rdr Is Nothing Then
                    If Not (l_rdr.IsClosed()) Then
                        l_rdr.Close()
                    End If
                End If
            End Try

            Return l_str_err
        End Function

        'Funciòn que me activa o desactiva un doc_documento en la base de datos según a_bol_active
        Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
            Dim l_int_filas_afectadas As Integer
            Dim l_str_err As String = ""
            Dim l_dbcmd As DbCommand

            'Defino que voy a usar un procedimiento almacenado
            l_dbcmd = m_db.GetSqlStringCommand("act_doc_documento")
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, Me.a_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_active", DbType.Boolean, Me.a_bol_active)

            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                'Ejecucion 
                If Not (p_trn Is Nothing) Then
                    l_int_filas_afectadas = m_db.ExecuteNonQuery(l_dbcmd, p_trn)
                Else
                    l_int_filas_afectadas = m_db.ExecuteNonQuery(l_dbcmd)
                End If
            Catch ex As Exception
                ' The error text is prefixed with the runtime type name and the method name. A
                ' successful call returns "" however many rows changed.
                l_str_err = Me.GetType().Name & " - f_strActivar : " & ex.Message
            End Try

            Return l_str_err
        End Function

        'Funciòn que me activa o desactiva un doc_documento por su ID en la base de datos
        Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
            Dim l_int_filas_afectadas As Integer
            Dim l_str_err As String = ""
            Dim l_dbcmd As DbCommand

            ' Being Shared, this method builds its own Database object. p_trn may be Nothing, in
            ' which case the call runs on its own connection.
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            'Defino que voy a usar un procedimiento almacenado
            l_dbcmd = l_db.GetSqlStringCommand("act_doc_documento")
            l_dbcmd.CommandType = CommandType.StoredProcedure

            ' CInt runs before the Try, so a non-numeric id string throws InvalidCastException to
            ' the caller instead of being returned as text.
            l_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive. Any other value, such as "1", "false" or
            ' "", activates the document.
            l_db.AddInParameter(l_dbcmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            l_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

            Try
                'Ejecucion 
                If Not (p_trn Is Nothing) Then
                    l_int_filas_afectadas = l_db.ExecuteNonQuery(l_dbcmd, p_trn)
                Else
                    l_int_filas_afectadas = l_db.ExecuteNonQuery(l_dbcmd)
                End If
            Catch ex As Exception
                ' The message carries only the method name, with no type name, and a success
                ' returns "".
                l_str_err = " - f_strActivarXID : " & ex.Message
            End Try

            Return l_str_err
        End Function

        'Función que me retorna un DT con las filas de la consulta a la DB 
        'sobre la tabla doc_documento según el filtro, el orden y los campos indicados
        Public Shared Function f_dttdoc_documentos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable

            Dim l_dts As New DataSet 'Dataset donde se almacena la tabla retornada con las filas 
            Dim l_dbcmd As DbCommand 'Sentencia utilizar para obtener los datos 
            'Establezco la conexion con la base de datos 
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            'Defino que voy a usar un procedimiento almacenado 
            If p_str_eid = "" Then
                l_dbcmd = l_db.GetSqlStringCommand("sel_doc_documentos")
            Else
                ' A non-empty eid selects the _m procedure and adds @p_eid ahead of the filter
                ' parameters; an empty eid uses the plain procedure and sends no eid at all. The
                ' same switch opens most queries below.
                l_dbcmd = l_db.GetSqlStringCommand("sel_doc_documentos_m")
                l_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If

            l_dbcmd.CommandType = CommandType.StoredProcedure

            ' Filter, order and field list are each sent only when non-empty; otherwise that
            ' parameter is left out of the call. The filter is condition text written by the
            ' caller, like the one built in f_str_procesoInicialCrearDocumento.
            If p_str_filtro <> "" Then l_db.AddInParameter(l_dbcmd, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then l_db.AddInParameter(l_dbcmd, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then l_db.AddInParameter(l_dbcmd, "@p_campos", DbType.String, p_str_campos)

            Try
                l_dts = l_db.ExecuteDataSet(l_dbcmd)
                ' The first result table is renamed doc_documento and returned, and any further
                ' result tables are dropped.
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttdoc_documentos : " & ex.Message)
            End Try
        End Function

        Public Shared Function f_dttListadoc_documentos(p_str_eid As String) As DataTable

            Dim l_dts As New DataSet 'Dataset donde se almacena la tabla retornada con las filas 
            Dim l_dbcmd As DbCommand 'Sentencia utilizar para obtener los datos 
            'Establezco la conexion con la base de datos 
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            'Defino que voy a usar un procedimiento almacenado 
            If p_str_eid = "" Then
                l_dbcmd = l_db.GetSqlStringCommand("lis_doc_documentos")
            Else
                l_dbcmd = l_db.GetSqlStringCommand("lis_doc_documentos_m")
                l_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If

            l_dbcmd.CommandType = CommandType.StoredProcedure

            Try
                l_dts = l_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_documentos : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Fills the ten _aux fields from reg_doc_documento_aux for a_int_id. They are set only
        ''' when the procedure returns exactly one table with exactly one row. With any other result
        ''' shape the fields keep their previous values and no error is raised.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim l_dts As New DataSet

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                If l_dts.Tables.Count = 1 Then
                    If l_dts.Tables(0).Rows.Count = 1 Then
                        'Datos auxiliares
                        Me.a_str_subtipoDocumento_aux = l_dts.Tables(0).Rows(0)("subtipoDocumento")
                        Me.a_str_tercero_cliente_aux = l_dts.Tables(0).Rows(0)("tercero_cliente")
                        Me.a_str_documento_aux = l_dts.Tables(0).Rows(0)("documento")
                        Me.a_str_tercero_proveedor_aux = l_dts.Tables(0).Rows(0)("tercero_proveedor")
                        Me.a_str_prioridadDocumento_aux = l_dts.Tables(0).Rows(0)("prioridadDocumento")
                        Me.a_str_moneda_aux = l_dts.Tables(0).Rows(0)("moneda")
                        Me.a_str_estadoTipoDocumento_aux = l_dts.Tables(0).Rows(0)("estadoTipoDocumento")
                        Me.a_str_motivoestado_aux = l_dts.Tables(0).Rows(0)("motivoestado")
                        Me.a_str_usuario_asignado_aux = l_dts.Tables(0).Rows(0)("usuario_asignado")
                        Me.a_str_usuario_enUso_aux = l_dts.Tables(0).Rows(0)("usuario_enUso")
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub

        Public Function f_dtt_rcentaje_litaprecioestndares(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_esXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_esXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttrcentaje_litaprecioestndar : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Runs sel_esXdocumento, or its _m variant, with this document's id and returns the first
        ''' table renamed doc_documento. Errors carry " - f_dtttalleLiquidacionAlquiler : " after
        ''' the type name.
        ''' </summary>
        Public Function f_dtt_talleLiquidacionAlquileres(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_esXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_esXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dtttalleLiquidacionAlquiler : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' These per-document queries take the eid as an argument instead of using the object's own
        ''' m_str_eid, so the caller chooses which procedure variant runs.
        ''' </summary>
        Public Function f_dtt_pendienteDocumentos(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_pendienteDocumentosXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_pendienteDocumentosXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttpendienteDocumento : " & ex.Message)
            End Try
        End Function

        Public Function f_dtt_trazabilidades(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dtttrazabilidad : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Uses m_db, like the other instance queries. After deserialization m_db is Nothing, and
        ''' GetSqlStringCommand fails before the Try, so that error is not wrapped.
        ''' </summary>
        Public Function f_dtt_documento_contactos(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documento_contactosXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documento_contactosXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumento_contacto : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Only the first result set is returned. If the procedure returns none, Tables(0) throws
        ''' and the message is wrapped with the type and method names.
        ''' </summary>
        Public Function f_dtt_documento_estadoTipoDocumentos(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documento_estadoTipoDocumentosXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documento_estadoTipoDocumentosXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumento_estadoTipoDocumento : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the first table of sel_equ_alquileresXdocumento, or of its _m variant, for
        ''' a_int_id, renamed doc_documento like every query in this group.
        ''' </summary>
        Public Function f_dtt_alquileres(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_equ_alquileresXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_equ_alquileresXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttalquiler : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the first table of sel_doc_documento_evaluacionesXdocumento, or of its _m
        ''' variant, for this document's id.
        ''' </summary>
        Public Function f_dtt_documento_evaluaciones(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documento_evaluacionesXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documento_evaluacionesXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumento_evaluacion : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the first table of sel_doc_documento_opcionRespuestasXdocumento, or of its _m
        ''' variant, for a_int_id. Its errors name f_dttdocumento_opcionRespuesta.
        ''' </summary>
        Public Function f_dtt_documento_opcionRespuestas(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documento_opcionRespuestasXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documento_opcionRespuestasXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumento_opcionRespuesta : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the first table of sel_doc_documentoComentariosXdocumento, or of its _m variant,
        ''' for this document's id.
        ''' </summary>
        Public Function f_dtt_documentoComentarios(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumentoComentario : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the first table of sel_equ_detallePagoAlquileresXdocumento, or of its _m
        ''' variant, for a_int_id.
        ''' </summary>
        Public Function f_dtt_detallePagoAlquileres(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_equ_detallePagoAlquileresXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_equ_detallePagoAlquileresXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdetallePagoAlquiler : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the first table of sel_doc_documentoAtributosXdocumento, or of its _m variant,
        ''' for this document's id.
        ''' </summary>
        Public Function f_dtt_documentoAtributos(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documentoAtributosXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documentoAtributosXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumentoAtributo : " & ex.Message)
            End Try
        End Function

        Public Function f_dtt_documento_catalogo_temparios(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                ' The procedure name contains a dot, so it is wrapped in square brackets. Without
                ' them SQL Server would read the part before the dot as a schema name.
                l_dbcmd = m_db.GetSqlStringCommand("[sel_doc_documento_catalogo.tempariosXdocumento]")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("[sel_doc_documento_catalogo.tempariosXdocumento_m]")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumento_catalogo.tempario : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the first table of sel_doc_documentosXdocumento for this id in a single server
        ''' call. f_dtt_documentoshijos, in contrast, follows links one loaded object at a time.
        ''' </summary>
        Public Function f_dtt_documentos(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documentosXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_documentosXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumento : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the first table of sel_doc_itemDocumentosXdocumento, or of its _m variant, for
        ''' a_int_id.
        ''' </summary>
        Public Function f_dtt_itemDocumentos(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_itemDocumentosXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttitemDocumento : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Returns the first table of sel_doc_tareasXdocumento, or of its _m variant, for this
        ''' document's id.
        ''' </summary>
        Public Function f_dtt_tareas(p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim l_dbcmd As DbCommand
            If p_str_eid = "" Then
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_tareasXdocumento")
            Else
                l_dbcmd = m_db.GetSqlStringCommand("sel_doc_tareasXdocumento_m")
                m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            End If
            l_dbcmd.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, Me.a_int_id)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_dts.Tables(0).TableName = "doc_documento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dtttarea : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Sends name and code texts for the document's subtype, client and provider terceros,
        ''' priority, currency, state and reason to ins_doc_documento_aux under p_str_uid. The
        ''' result is the v_count value from the first row of the last result table, converted to
        ''' text. Any failure returns the exception message instead, so a caller must tell a count
        ''' from an error by its content.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_aux(p_str_uid As String, p_str_documento As String, p_str_documento_codigo As String, p_int_documento_numero As Integer, p_str_documento_subtipoDocumento_subtipoDocumento As String, p_str_documento_subtipoDocumento_subtipoDocumento_codigo As String, p_str_documento_tercero_cliente_tercero As String, p_str_documento_tercero_cliente_tercero_codigo As String, p_str_documento_tercero_cliente_tercero_nit As String, p_str_documento_tercero_cliente_tercero_nombreCorto As String, p_str_documento_tercero_proveedor_tercero As String, p_str_documento_tercero_proveedor_tercero_codigo As String, p_str_documento_tercero_proveedor_tercero_nit As String, p_str_documento_tercero_proveedor_tercero_nombreCorto As String, p_str_documento_prioridadDocumento_prioridadDocumento As String, p_str_documento_prioridadDocumento_prioridadDocumento_codigo As String, p_str_documento_moneda_moneda As String, p_str_documento_moneda_moneda_codigo As String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento As String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_codigo As String, p_str_documento_motivoestado_motivoestado As String, p_str_documento_motivoestado_motivoestado_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento", DbType.String, p_str_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_codigo", DbType.String, p_str_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_numero", DbType.Int32, p_int_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_subtipoDocumento_subtipoDocumento", DbType.String, p_str_documento_subtipoDocumento_subtipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_documento_subtipoDocumento_subtipoDocumento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_cliente_tercero", DbType.String, p_str_documento_tercero_cliente_tercero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_cliente_tercero_codigo", DbType.String, p_str_documento_tercero_cliente_tercero_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_cliente_tercero_nit", DbType.String, p_str_documento_tercero_cliente_tercero_nit)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_cliente_tercero_nombreCorto", DbType.String, p_str_documento_tercero_cliente_tercero_nombreCorto)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_proveedor_tercero", DbType.String, p_str_documento_tercero_proveedor_tercero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_proveedor_tercero_codigo", DbType.String, p_str_documento_tercero_proveedor_tercero_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_proveedor_tercero_nit", DbType.String, p_str_documento_tercero_proveedor_tercero_nit)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_proveedor_tercero_nombreCorto", DbType.String, p_str_documento_tercero_proveedor_tercero_nombreCorto)
            m_db.AddInParameter(l_dbcmd, "@p_documento_prioridadDocumento_prioridadDocumento", DbType.String, p_str_documento_prioridadDocumento_prioridadDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_prioridadDocumento_prioridadDocumento_codigo", DbType.String, p_str_documento_prioridadDocumento_prioridadDocumento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_moneda_moneda", DbType.String, p_str_documento_moneda_moneda)
            m_db.AddInParameter(l_dbcmd, "@p_documento_moneda_moneda_codigo", DbType.String, p_str_documento_moneda_moneda_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_motivoestado_motivoestado", DbType.String, p_str_documento_motivoestado_motivoestado)
            m_db.AddInParameter(l_dbcmd, "@p_documento_motivoestado_motivoestado_codigo", DbType.String, p_str_documento_motivoestado_motivoestado_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                ' Rows(0) throws when the last table is empty, and Item throws when v_count is
                ' missing; both errors land in the catch and become the result.
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Uses ins_doc_documento_aux, the procedure also behind f_strActualizar_doc_documento_aux,
        ''' with identical parameters and the same v_count handling.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_aux(p_str_uid As String, p_str_documento As String, p_str_documento_codigo As String, p_int_documento_numero As Integer, p_str_documento_subtipoDocumento_subtipoDocumento As String, p_str_documento_subtipoDocumento_subtipoDocumento_codigo As String, p_str_documento_tercero_cliente_tercero As String, p_str_documento_tercero_cliente_tercero_codigo As String, p_str_documento_tercero_cliente_tercero_nit As String, p_str_documento_tercero_cliente_tercero_nombreCorto As String, p_str_documento_tercero_proveedor_tercero As String, p_str_documento_tercero_proveedor_tercero_codigo As String, p_str_documento_tercero_proveedor_tercero_nit As String, p_str_documento_tercero_proveedor_tercero_nombreCorto As String, p_str_documento_prioridadDocumento_prioridadDocumento As String, p_str_documento_prioridadDocumento_prioridadDocumento_codigo As String, p_str_documento_moneda_moneda As String, p_str_documento_moneda_moneda_codigo As String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento As String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_codigo As String, p_str_documento_motivoestado_motivoestado As String, p_str_documento_motivoestado_motivoestado_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento", DbType.String, p_str_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_codigo", DbType.String, p_str_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_numero", DbType.Int32, p_int_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_subtipoDocumento_subtipoDocumento", DbType.String, p_str_documento_subtipoDocumento_subtipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_documento_subtipoDocumento_subtipoDocumento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_cliente_tercero", DbType.String, p_str_documento_tercero_cliente_tercero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_cliente_tercero_codigo", DbType.String, p_str_documento_tercero_cliente_tercero_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_cliente_tercero_nit", DbType.String, p_str_documento_tercero_cliente_tercero_nit)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_cliente_tercero_nombreCorto", DbType.String, p_str_documento_tercero_cliente_tercero_nombreCorto)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_proveedor_tercero", DbType.String, p_str_documento_tercero_proveedor_tercero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_proveedor_tercero_codigo", DbType.String, p_str_documento_tercero_proveedor_tercero_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_proveedor_tercero_nit", DbType.String, p_str_documento_tercero_proveedor_tercero_nit)
            m_db.AddInParameter(l_dbcmd, "@p_documento_tercero_proveedor_tercero_nombreCorto", DbType.String, p_str_documento_tercero_proveedor_tercero_nombreCorto)
            m_db.AddInParameter(l_dbcmd, "@p_documento_prioridadDocumento_prioridadDocumento", DbType.String, p_str_documento_prioridadDocumento_prioridadDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_prioridadDocumento_prioridadDocumento_codigo", DbType.String, p_str_documento_prioridadDocumento_prioridadDocumento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_moneda_moneda", DbType.String, p_str_documento_moneda_moneda)
            m_db.AddInParameter(l_dbcmd, "@p_documento_moneda_moneda_codigo", DbType.String, p_str_documento_moneda_moneda_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_motivoestado_motivoestado", DbType.String, p_str_documento_motivoestado_motivoestado)
            m_db.AddInParameter(l_dbcmd, "@p_documento_motivoestado_motivoestado_codigo", DbType.String, p_str_documento_motivoestado_motivoestado_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                ' The DataSet is disposed only on success. Its count is read before disposal, so
                ' the returned text does not depend on the set.
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Sends one doc_documento_catalogo_tempario record through
        ''' ins_doc_documento_catalogo_tempario. The id, uid, eid and both user ids come from the
        ''' caller, not from this object's fields, and the creation date travels as text. Returns
        ''' v_count from the last table as text, or the exception message.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_catalogo_tempario(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_documento_catalogo_tempario As String, p_int_id_catalogo_tempario As Integer, p_int_id_documento As Integer, p_int_id_itemDocumento As Integer) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            ' Nothing here uses a_int_id or m_int_id_usuario_modifico; p_int_id_documento alone
            ' decides which document the record belongs to.
            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_catalogo_tempario")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario", DbType.String, p_str_documento_catalogo_tempario)
            m_db.AddInParameter(l_dbcmd, "@p_id_catalogo_tempario", DbType.Int32, p_int_id_catalogo_tempario)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Calls ins_doc_documento_catalogo_tempario with the same ten caller-supplied values and
        ''' the same v_count-or-message result as the method above.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_catalogo_tempario(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_documento_catalogo_tempario As String, p_int_id_catalogo_tempario As Integer, p_int_id_documento As Integer, p_int_id_itemDocumento As Integer) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_catalogo_tempario")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario", DbType.String, p_str_documento_catalogo_tempario)
            m_db.AddInParameter(l_dbcmd, "@p_id_catalogo_tempario", DbType.Int32, p_int_id_catalogo_tempario)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_itemDocumento", DbType.Int32, p_int_id_itemDocumento)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                ' The procedure must end with a result table whose first row has a v_count column;
                ' otherwise the error message is returned in its place.
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Sends name and code texts of the tempario, the document and the item to
        ''' ins_doc_documento_catalogo_tempario_aux under p_str_uid, and returns v_count as text or
        ''' the exception message.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_catalogo_tempario_aux(p_str_uid As String, p_str_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario As String, p_str_documento_catalogo_tempario_documento_documento As String, p_str_documento_catalogo_tempario_documento_documento_codigo As String, p_int_documento_catalogo_tempario_documento_documento_numero As Integer, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento As String, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_catalogo_tempario_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario", DbType.String, p_str_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_documento_documento", DbType.String, p_str_documento_catalogo_tempario_documento_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_documento_documento_codigo", DbType.String, p_str_documento_catalogo_tempario_documento_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_documento_documento_numero", DbType.Int32, p_int_documento_catalogo_tempario_documento_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_itemDocumento_itemDocumento", DbType.String, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo", DbType.String, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Uses ins_doc_documento_catalogo_tempario_aux with the same seven parameters and the same
        ''' result handling as the method above.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_catalogo_tempario_aux(p_str_uid As String, p_str_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario As String, p_str_documento_catalogo_tempario_documento_documento As String, p_str_documento_catalogo_tempario_documento_documento_codigo As String, p_int_documento_catalogo_tempario_documento_documento_numero As Integer, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento As String, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_catalogo_tempario_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario", DbType.String, p_str_documento_catalogo_tempario_catalogo_tempario_catalogo_tempario)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_documento_documento", DbType.String, p_str_documento_catalogo_tempario_documento_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_documento_documento_codigo", DbType.String, p_str_documento_catalogo_tempario_documento_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_documento_documento_numero", DbType.Int32, p_int_documento_catalogo_tempario_documento_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_itemDocumento_itemDocumento", DbType.String, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo", DbType.String, p_str_documento_catalogo_tempario_itemDocumento_itemDocumento_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Sends one doc_documento_contacto record through ins_doc_documento_contacto. The id, the
        ''' users, the creation date text and the document and contact ids all come from the caller.
        ''' Returns v_count from the last table, or the error text.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_contacto(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_documento_contacto As String, p_int_id_documento As Integer, p_int_id_contacto As Integer) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_contacto")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto", DbType.String, p_str_documento_contacto)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_contacto", DbType.Int32, p_int_id_contacto)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                ' v_count is taken from the first row of the last result table, so earlier result
                ' sets from the procedure are ignored.
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Calls ins_doc_documento_contacto with the same nine parameters and the same
        ''' v_count-or-message result as f_strActualizar_doc_documento_contacto.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_contacto(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_documento_contacto As String, p_int_id_documento As Integer, p_int_id_contacto As Integer) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_contacto")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto", DbType.String, p_str_documento_contacto)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_contacto", DbType.Int32, p_int_id_contacto)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Sends document and contact name and code texts to ins_doc_documento_contacto_aux under
        ''' p_str_uid. Returns v_count as text, or the exception message.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_contacto_aux(p_str_uid As String, p_str_documento_contacto_documento_documento As String, p_str_documento_contacto_documento_documento_codigo As String, p_int_documento_contacto_documento_documento_numero As Integer, p_str_documento_contacto_contacto_contacto As String, p_str_documento_contacto_contacto_contacto_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_contacto_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto_documento_documento", DbType.String, p_str_documento_contacto_documento_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto_documento_documento_codigo", DbType.String, p_str_documento_contacto_documento_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto_documento_documento_numero", DbType.Int32, p_int_documento_contacto_documento_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto_contacto_contacto", DbType.String, p_str_documento_contacto_contacto_contacto)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto_contacto_contacto_codigo", DbType.String, p_str_documento_contacto_contacto_contacto_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Uses ins_doc_documento_contacto_aux with the same six parameters and the same result
        ''' handling as the method above.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_contacto_aux(p_str_uid As String, p_str_documento_contacto_documento_documento As String, p_str_documento_contacto_documento_documento_codigo As String, p_int_documento_contacto_documento_documento_numero As Integer, p_str_documento_contacto_contacto_contacto As String, p_str_documento_contacto_contacto_contacto_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_contacto_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto_documento_documento", DbType.String, p_str_documento_contacto_documento_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto_documento_documento_codigo", DbType.String, p_str_documento_contacto_documento_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto_documento_documento_numero", DbType.Int32, p_int_documento_contacto_documento_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto_contacto_contacto", DbType.String, p_str_documento_contacto_contacto_contacto)
            m_db.AddInParameter(l_dbcmd, "@p_documento_contacto_contacto_contacto_codigo", DbType.String, p_str_documento_contacto_contacto_contacto_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Sends one doc_documento_estadoTipoDocumento record, with notes and a reason id, through
        ''' ins_doc_documento_estadoTipoDocumento. It does not change a_int_id_estadoTipoDocumento,
        ''' so this object's state and the saved record can differ until the document is reloaded.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_estadoTipoDocumento(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_documento_estadoTipoDocumento As String, p_str_notas As String, p_int_id_documento As Integer, p_int_id_estadoTipoDocumento As Integer, p_int_id_motivoestado As Integer) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_estadoTipoDocumento")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento", DbType.String, p_str_documento_estadoTipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_notas", DbType.String, p_str_notas)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_estadoTipoDocumento", DbType.Int32, p_int_id_estadoTipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_id_motivoestado", DbType.Int32, p_int_id_motivoestado)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                ' A missing result table makes Tables.Count - 1 equal -1, so the index fails and
                ' the catch returns its message.
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Calls ins_doc_documento_estadoTipoDocumento with the same eleven caller-supplied
        ''' parameters and the same v_count-or-message result as the method above.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_estadoTipoDocumento(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_documento_estadoTipoDocumento As String, p_str_notas As String, p_int_id_documento As Integer, p_int_id_estadoTipoDocumento As Integer, p_int_id_motivoestado As Integer) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_estadoTipoDocumento")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento", DbType.String, p_str_documento_estadoTipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_notas", DbType.String, p_str_notas)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_estadoTipoDocumento", DbType.Int32, p_int_id_estadoTipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_id_motivoestado", DbType.Int32, p_int_id_motivoestado)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Sends document, state and reason name and code texts to
        ''' ins_doc_documento_estadoTipoDocumento_aux under p_str_uid. Returns v_count as text, or
        ''' the exception message.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_estadoTipoDocumento_aux(p_str_uid As String, p_str_documento_estadoTipoDocumento_documento_documento As String, p_str_documento_estadoTipoDocumento_documento_documento_codigo As String, p_int_documento_estadoTipoDocumento_documento_documento_numero As Integer, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento As String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo As String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado As String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_estadoTipoDocumento_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_documento_documento", DbType.String, p_str_documento_estadoTipoDocumento_documento_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_documento_documento_codigo", DbType.String, p_str_documento_estadoTipoDocumento_documento_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_documento_documento_numero", DbType.Int32, p_int_documento_estadoTipoDocumento_documento_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_motivoestado_motivoestado", DbType.String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo", DbType.String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Uses ins_doc_documento_estadoTipoDocumento_aux with the same eight parameters and the
        ''' same result handling as the method above.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_estadoTipoDocumento_aux(p_str_uid As String, p_str_documento_estadoTipoDocumento_documento_documento As String, p_str_documento_estadoTipoDocumento_documento_documento_codigo As String, p_int_documento_estadoTipoDocumento_documento_documento_numero As Integer, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento As String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo As String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado As String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_estadoTipoDocumento_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_documento_documento", DbType.String, p_str_documento_estadoTipoDocumento_documento_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_documento_documento_codigo", DbType.String, p_str_documento_estadoTipoDocumento_documento_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_documento_documento_numero", DbType.Int32, p_int_documento_estadoTipoDocumento_documento_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_documento_estadoTipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_motivoestado_motivoestado", DbType.String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado)
            m_db.AddInParameter(l_dbcmd, "@p_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo", DbType.String, p_str_documento_estadoTipoDocumento_motivoestado_motivoestado_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Sends one doc_documento_evaluacion record through ins_doc_documento_evaluacion. The
        ''' survey date p_str_fechaEncuesta_ff is sent as DbType.String like the creation date, so
        ''' it reaches the procedure in whatever format the caller wrote it.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_evaluacion(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_documento_evaluacion As String, p_str_personaEncuestada As String, p_str_fechaEncuesta_ff As String, p_int_id_documento As Integer, p_int_id_evaluacion As Integer, p_str_observaciones As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_evaluacion")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion", DbType.String, p_str_documento_evaluacion)
            m_db.AddInParameter(l_dbcmd, "@p_personaEncuestada", DbType.String, p_str_personaEncuestada)
            m_db.AddInParameter(l_dbcmd, "@p_fechaEncuesta_ff", DbType.String, p_str_fechaEncuesta_ff)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_evaluacion", DbType.Int32, p_int_id_evaluacion)
            m_db.AddInParameter(l_dbcmd, "@p_observaciones", DbType.String, p_str_observaciones)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                ' The v_count value is converted implicitly to the String result, so a numeric
                ' count such as 1 comes back as "1".
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Calls ins_doc_documento_evaluacion with the same twelve parameters and the same
        ''' v_count-or-message result as the method above.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_evaluacion(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_documento_evaluacion As String, p_str_personaEncuestada As String, p_str_fechaEncuesta_ff As String, p_int_id_documento As Integer, p_int_id_evaluacion As Integer, p_str_observaciones As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_evaluacion")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion", DbType.String, p_str_documento_evaluacion)
            m_db.AddInParameter(l_dbcmd, "@p_personaEncuestada", DbType.String, p_str_personaEncuestada)
            m_db.AddInParameter(l_dbcmd, "@p_fechaEncuesta_ff", DbType.String, p_str_fechaEncuesta_ff)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_evaluacion", DbType.Int32, p_int_id_evaluacion)
            m_db.AddInParameter(l_dbcmd, "@p_observaciones", DbType.String, p_str_observaciones)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Sends document and evaluation name and code texts to ins_doc_documento_evaluacion_aux
        ''' under p_str_uid. Returns v_count as text, or the exception message.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_evaluacion_aux(p_str_uid As String, p_str_documento_evaluacion_documento_documento As String, p_str_documento_evaluacion_documento_documento_codigo As String, p_int_documento_evaluacion_documento_documento_numero As Integer, p_str_documento_evaluacion_evaluacion_evaluacion As String, p_str_documento_evaluacion_evaluacion_evaluacion_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_evaluacion_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion_documento_documento", DbType.String, p_str_documento_evaluacion_documento_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion_documento_documento_codigo", DbType.String, p_str_documento_evaluacion_documento_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion_documento_documento_numero", DbType.Int32, p_int_documento_evaluacion_documento_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion_evaluacion_evaluacion", DbType.String, p_str_documento_evaluacion_evaluacion_evaluacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion_evaluacion_evaluacion_codigo", DbType.String, p_str_documento_evaluacion_evaluacion_evaluacion_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Uses ins_doc_documento_evaluacion_aux with the same six parameters and the same result
        ''' handling as the method above.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_evaluacion_aux(p_str_uid As String, p_str_documento_evaluacion_documento_documento As String, p_str_documento_evaluacion_documento_documento_codigo As String, p_int_documento_evaluacion_documento_documento_numero As Integer, p_str_documento_evaluacion_evaluacion_evaluacion As String, p_str_documento_evaluacion_evaluacion_evaluacion_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_evaluacion_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion_documento_documento", DbType.String, p_str_documento_evaluacion_documento_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion_documento_documento_codigo", DbType.String, p_str_documento_evaluacion_documento_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion_documento_documento_numero", DbType.Int32, p_int_documento_evaluacion_documento_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion_evaluacion_evaluacion", DbType.String, p_str_documento_evaluacion_evaluacion_evaluacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_evaluacion_evaluacion_evaluacion_codigo", DbType.String, p_str_documento_evaluacion_evaluacion_evaluacion_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Sends one doc_documento_opcionRespuesta record linking a document, an answer option and
        ''' a question through ins_doc_documento_opcionRespuesta. All ids come from the caller.
        ''' Returns v_count as text, or the exception message.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_opcionRespuesta(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_documento_opcionRespuesta As String, p_int_id_documento As Integer, p_int_id_opcionRespuesta As Integer, p_int_id_pregunta As Integer) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_opcionRespuesta")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta", DbType.String, p_str_documento_opcionRespuesta)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_opcionRespuesta", DbType.Int32, p_int_id_opcionRespuesta)
            m_db.AddInParameter(l_dbcmd, "@p_id_pregunta", DbType.Int32, p_int_id_pregunta)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                ' Any error, including a procedure failure or an empty last table, is caught below
                ' and returned as text; nothing from this method is thrown.
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Calls ins_doc_documento_opcionRespuesta with the same ten parameters and the same
        ''' v_count-or-message result as the method above.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_opcionRespuesta(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_documento_opcionRespuesta As String, p_int_id_documento As Integer, p_int_id_opcionRespuesta As Integer, p_int_id_pregunta As Integer) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_opcionRespuesta")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(l_dbcmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(l_dbcmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta", DbType.String, p_str_documento_opcionRespuesta)
            m_db.AddInParameter(l_dbcmd, "@p_id_documento", DbType.Int32, p_int_id_documento)
            m_db.AddInParameter(l_dbcmd, "@p_id_opcionRespuesta", DbType.Int32, p_int_id_opcionRespuesta)
            m_db.AddInParameter(l_dbcmd, "@p_id_pregunta", DbType.Int32, p_int_id_pregunta)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Sends document, answer option and question name and code texts to
        ''' ins_doc_documento_opcionRespuesta_aux under p_str_uid. Returns v_count as text, or the
        ''' exception message.
        ''' </summary>
        Public Function f_strActualizar_doc_documento_opcionRespuesta_aux(p_str_uid As String, p_str_documento_opcionRespuesta_documento_documento As String, p_str_documento_opcionRespuesta_documento_documento_codigo As String, p_int_documento_opcionRespuesta_documento_documento_numero As Integer, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta As String, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo As String, p_str_documento_opcionRespuesta_pregunta_pregunta As String, p_str_documento_opcionRespuesta_pregunta_pregunta_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_opcionRespuesta_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_documento_documento", DbType.String, p_str_documento_opcionRespuesta_documento_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_documento_documento_codigo", DbType.String, p_str_documento_opcionRespuesta_documento_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_documento_documento_numero", DbType.Int32, p_int_documento_opcionRespuesta_documento_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta", DbType.String, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo", DbType.String, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_pregunta_pregunta", DbType.String, p_str_documento_opcionRespuesta_pregunta_pregunta)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_pregunta_pregunta_codigo", DbType.String, p_str_documento_opcionRespuesta_pregunta_pregunta_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

        ''' <summary>
        ''' Uses ins_doc_documento_opcionRespuesta_aux with the same eight parameters and the same
        ''' result handling as the method above.
        ''' </summary>
        Public Function f_strInsertar_doc_documento_opcionRespuesta_aux(p_str_uid As String, p_str_documento_opcionRespuesta_documento_documento As String, p_str_documento_opcionRespuesta_documento_documento_codigo As String, p_int_documento_opcionRespuesta_documento_documento_numero As Integer, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta As String, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo As String, p_str_documento_opcionRespuesta_pregunta_pregunta As String, p_str_documento_opcionRespuesta_pregunta_pregunta_codigo As String) As String
            Dim l_dts As New DataSet
            Dim l_str_err As String = ""

            Dim l_dbcmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_opcionRespuesta_aux")
            l_dbcmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(l_dbcmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_documento_documento", DbType.String, p_str_documento_opcionRespuesta_documento_documento)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_documento_documento_codigo", DbType.String, p_str_documento_opcionRespuesta_documento_documento_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_documento_documento_numero", DbType.Int32, p_int_documento_opcionRespuesta_documento_documento_numero)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta", DbType.String, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo", DbType.String, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_pregunta_pregunta", DbType.String, p_str_documento_opcionRespuesta_pregunta_pregunta)
            m_db.AddInParameter(l_dbcmd, "@p_documento_opcionRespuesta_pregunta_pregunta_codigo", DbType.String, p_str_documento_opcionRespuesta_pregunta_pregunta_codigo)
            Try
                l_dts = m_db.ExecuteDataSet(l_dbcmd)
                ' As in every writer of this group, the first row of the last result table must
                ' carry v_count; if it does not, the returned text is the exception message.
                l_str_err = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0).Item("v_count")
                l_dts.Dispose()
            Catch ex As Exception
                l_str_err = ex.Message
            End Try
            Return l_str_err
        End Function

#End Region

    End Class

End Namespace
