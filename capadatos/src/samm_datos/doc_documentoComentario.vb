Imports Microsoft.VisualBasic
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Data

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Data-access object for one comment or reminder row. The public a_ fields hold the values the
    ''' caller edits. The private m_ fields keep the values as they were loaded, and f_strActualizar
    ''' sends only the columns where the two differ. Every call goes through a stored procedure
    ''' named in the command text.
    ''' </summary>
    <Serializable()> Public Class doc_documentoComentario
        ''' <summary>
        ''' Row key. It is 0 until the loading constructor finds a row or f_strInsertar reads the
        ''' new id back. f_strActualizar, f_strActivar, f_str_enlazarAuxiliares and
        ''' f_dtt_documentoComentarios all send it as their id parameter, so an object that was
        ''' never loaded or inserted addresses id 0.
        ''' </summary>
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' f_strInsertar does not pass this field, so its value plays no part in an insert. It
        ''' reaches the database through f_strActivar, or through f_strActualizar when it differs
        ''' from m_bol_active.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_documentoComentario As String = ""
        ''' <summary>
        ''' Sent on insert, and on update when changed. f_str_copiarRecordatorios does not copy it,
        ''' so a copied reminder is inserted with the default "".
        ''' </summary>
        Public a_str_documentoComentario_codigo As String = ""
        Public a_str_comentario As String = ""
        ''' <summary>
        ''' Starts as True on a new object. The copy routine selects only rows with recordar=0 and
        ''' copies that value, so the copies it inserts carry False.
        ''' </summary>
        Public a_bol_recordar As Boolean = True
        Public a_int_id_documento As Integer = 0
        ''' <summary>
        ''' The _aux strings are display values filled by f_str_enlazarAuxiliares. The loading
        ''' constructor, f_strInsertar and f_strActualizar neither read nor write them.
        ''' </summary>
        Public a_str_documento_aux As String = ""
        Public a_int_id_usuario As Integer = 0
        Public a_str_usuario_aux As String = ""
        Public a_int_id_tarea As Integer = 0
        Public a_str_tarea_aux As String = ""
        ''' <summary>
        ''' Dates start at 1/1/1900, and f_strInsertar sends that value when nothing else is set.
        ''' The loading constructor replaces them only when the column is not DBNull.
        ''' </summary>
        Public a_dat_fechaRecordar_fh As Date = #1/1/1900#
        Public a_bol_cerrada As Boolean = False
        ''' <summary>
        ''' Parent comment id. 0 marks a top-level comment and a positive value marks a reply.
        ''' f_str_copiarRecordatorios uses this split both to choose rows and to remap parents.
        ''' </summary>
        Public a_int_id_documentoComentario As Integer = 0
        Public a_str_documentoComentario_aux As String = ""
        Public a_int_id_contacto As Integer = 0
        Public a_str_contacto_aux As String = ""
        ''' <summary>
        ''' Not copied by f_str_copiarRecordatorios, so a copy is inserted with fechaOrden 1/1/1900.
        ''' </summary>
        Public a_dat_fechaOrden As Date = #1/1/1900#
        ''' <summary>
        ''' Copied unchanged by the copy routine, together with a_int_id_usuarioOriginal, so a copy
        ''' keeps the original row's values in both.
        ''' </summary>
        Public a_dat_fechaOriginal As Date = #1/1/1900#
        Public a_int_id_usuarioOriginal As Integer = 0
        Public a_str_usuarioOriginal_aux As String = ""
        Public a_int_conRespuesta As Integer = 0
        ''' <summary>
        ''' Defaults to 1, not 0. The copy routine never sets it, so every copy it inserts sends
        ''' relevante 1 whatever the original held.
        ''' </summary>
        Public a_int_relevante As Integer = 1
        ''' <summary>
        ''' Also left out of the copy routine, so copies carry id_reporteTecnico 0.
        ''' </summary>
        Public a_int_id_reporteTecnico As Integer = 0
        Public a_str_reporteTecnico_aux As String = ""
        Public a_int_finalizado As Integer = 0
        ''' <summary>
        ''' Snapshot of the loaded values. Only the loading constructor writes the m_ data fields,
        ''' and f_strInsertar and f_strActualizar leave them as they are. After a successful update,
        ''' the next f_strActualizar sends the same changed columns again. After an insert on a new
        ''' object, every a_ value that differs from its default counts as changed, for example
        ''' a_int_id_documento 7 against m_ 0.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_documentoComentario As String = ""
        Private m_str_documentoComentario_codigo As String = ""
        Private m_str_comentario As String = ""
        Private m_bol_recordar As Boolean = True
        Private m_int_id_documento As Integer = 0
        Private m_str_documento_aux As String = ""
        Private m_int_id_usuario As Integer = 0
        Private m_str_usuario_aux As String = ""
        Private m_int_id_tarea As Integer = 0
        Private m_str_tarea_aux As String = ""
        Private m_dat_fechaRecordar_fh As Date = #1/1/1900#
        Private m_bol_cerrada As Boolean = False
        Private m_int_id_documentoComentario As Integer = 0
        Private m_str_documentoComentario_aux As String = ""
        Private m_int_id_contacto As Integer = 0
        Private m_str_contacto_aux As String = ""
        Private m_dat_fechaOrden As Date = #1/1/1900#
        Private m_dat_fechaOriginal As Date = #1/1/1900#
        Private m_int_id_usuarioOriginal As Integer = 0
        Private m_str_usuarioOriginal_aux As String = ""
        Private m_int_conRespuesta As Integer = 0
        Private m_int_relevante As Integer = 1
        Private m_int_id_reporteTecnico As Integer = 0
        Private m_str_reporteTecnico_aux As String = ""
        Private m_int_finalizado As Integer = 0
        ''' <summary>
        ''' uid and eid have no a_ counterpart and are not part of the change check, so
        ''' f_strActualizar never sends them. f_strInsertar overwrites both with its arguments.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Set by both constructors. f_strActualizar and f_strActivar send it as the modifying
        ''' user, and f_strInsertar sends it as both creator and modifier.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Lists reminders. p_bln_pasados and p_str_filtro go to a_sel_recordatorios unchanged.
        ''' Like the other shared queries here, it rethrows errors as System.Exception with the
        ''' method name as prefix, keeping only the message.
        ''' </summary>
        Public Shared Function f_dtt_recordatorios(ByVal p_bln_pasados As Boolean, ByVal p_str_filtro As String) As DataTable
            ' Each shared query builds a fresh connection string and Database object from conexion
            ' on every call. Nothing is cached between calls, and the instance field m_db is not
            ' involved.
            Dim v_str_cadenaConexion As String = (New conexion).f_str_cadenaConexion
            Dim v_db As Database = conexion.CrearBaseDatos(v_str_cadenaConexion)
            ' Assigned only inside the Try. Any failure goes to the Catch, which throws, so the
            ' Return below never hands back an unassigned table.
            Dim v_dtt_respuesta As DataTable
            ' The command text is a procedure name. CommandType is set to StoredProcedure before
            ' execution.
            Dim v_cmd As DbCommand = v_db.GetSqlStringCommand("a_sel_recordatorios")
            v_db.AddInParameter(v_cmd, "@p_pasados", DbType.Boolean, p_bln_pasados)
            ' The filter text travels as a parameter value and is not concatenated into the
            ' command text here.
            v_db.AddInParameter(v_cmd, "@p_filtro", DbType.String, p_str_filtro)
            v_cmd.CommandType = CommandType.StoredProcedure
            Try
                ' Only the first result table is returned.
                v_dtt_respuesta = v_db.ExecuteDataSet(v_cmd).Tables(0)
            Catch ex As System.Exception
                Throw New System.Exception("f_dtt_recordatorios : " & ex.Message)
            End Try
            Return v_dtt_respuesta
        End Function
        ''' <summary>
        ''' Lists reminders for one user through a_sel_recordatoriosXFiltroTable, narrowed by
        ''' p_str_filtro, and returns the first result table. Errors are rethrown with the method
        ''' name as prefix, the same way as in f_dtt_recordatorios.
        ''' </summary>
        Public Shared Function f_dtt_recordatoriosXtabla(ByVal p_str_filtro As String, ByVal p_int_usuario As Integer) As DataTable
            Dim v_str_cadenaConexion As String = (New conexion).f_str_cadenaConexion
            Dim v_db As Database = conexion.CrearBaseDatos(v_str_cadenaConexion)
            Dim v_dtt_respuesta As DataTable
            Dim v_cmd As DbCommand = v_db.GetSqlStringCommand("a_sel_recordatoriosXFiltroTable")
            v_db.AddInParameter(v_cmd, "@p_filtro", DbType.String, p_str_filtro)
            ' The integer user id is sent typed as DbType.String.
            v_db.AddInParameter(v_cmd, "@p_id_usuario", DbType.String, p_int_usuario)
            v_cmd.CommandType = CommandType.StoredProcedure
            Try
                v_dtt_respuesta = v_db.ExecuteDataSet(v_cmd).Tables(0)
            Catch ex As System.Exception
                Throw New System.Exception("f_dtt_recordatoriosXtabla : " & ex.Message)
            End Try
            Return v_dtt_respuesta
        End Function
        Public Shared Function f_dtt_recordatoriosXItems(ByVal p_int_id As Integer, ByVal p_str_filtro As String, ByVal p_int_usuario As Integer) As DataTable
            Dim v_str_cadenaConexion As String = (New conexion).f_str_cadenaConexion
            Dim v_db As Database = conexion.CrearBaseDatos(v_str_cadenaConexion)
            Dim v_dtt_respuesta As DataTable
            Dim v_cmd As DbCommand = v_db.GetSqlStringCommand("a_sel_recordatoriosXItems")
            v_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, p_int_id)
            v_db.AddInParameter(v_cmd, "@p_filtro", DbType.String, p_str_filtro)
            v_db.AddInParameter(v_cmd, "@p_usuario", DbType.Int32, p_int_usuario)
            v_cmd.CommandType = CommandType.StoredProcedure
            Try
                v_dtt_respuesta = v_db.ExecuteDataSet(v_cmd).Tables(0)
            Catch ex As System.Exception
                Throw New System.Exception("f_dtt_recordatoriosXItems : " & ex.Message)
            End Try
            Return v_dtt_respuesta
        End Function
        ''' <summary>
        ''' Filter-only variant. p_str_filtro is the single parameter of a_sel_recordatoriosXfiltro,
        ''' and the first result table comes back as is.
        ''' </summary>
        Public Shared Function f_dtt_recordatoriosXFiltro(ByVal p_str_filtro As String) As DataTable
            Dim v_str_cadenaConexion As String = (New conexion).f_str_cadenaConexion
            Dim v_db As Database = conexion.CrearBaseDatos(v_str_cadenaConexion)
            Dim v_dtt_respuesta As DataTable
            Dim v_cmd As DbCommand = v_db.GetSqlStringCommand("a_sel_recordatoriosXfiltro")
            v_db.AddInParameter(v_cmd, "@p_filtro", DbType.String, p_str_filtro)
            v_cmd.CommandType = CommandType.StoredProcedure
            Try
                v_dtt_respuesta = v_db.ExecuteDataSet(v_cmd).Tables(0)
            Catch ex As System.Exception
                Throw New System.Exception("f_dtt_recordatoriosXFiltro : " & ex.Message)
            End Try
            Return v_dtt_respuesta
        End Function
        ''' <summary>
        ''' Returns the first table of a_sel_cantidadComentarios for one user rather than a single
        ''' number, so callers read the figures from its rows.
        ''' </summary>
        Public Shared Function f_dtt_totalComentarios(ByVal p_int_usuario As Integer) As DataTable
            Dim v_str_cadenaConexion As String = (New conexion).f_str_cadenaConexion
            Dim v_db As Database = conexion.CrearBaseDatos(v_str_cadenaConexion)
            Dim v_dtt_respuesta As DataTable
            Dim v_cmd As DbCommand = v_db.GetSqlStringCommand("a_sel_cantidadComentarios")
            ' The user id goes in @p_id, typed as DbType.String.
            v_db.AddInParameter(v_cmd, "@p_id", DbType.String, p_int_usuario)
            v_cmd.CommandType = CommandType.StoredProcedure
            Try
                v_dtt_respuesta = v_db.ExecuteDataSet(v_cmd).Tables(0)
            Catch ex As System.Exception
                Throw New System.Exception("f_dtt_totalComentarios : " & ex.Message)
            End Try
            Return v_dtt_respuesta
        End Function
        ''' <summary>
        ''' Copies reminders from p_int_documentoAnterior to p_int_documentoNuevo. Returns "" when
        ''' every step succeeds, otherwise the first error message. p_bol_relevante picks the row
        ''' set. p_bol_copiar keeps the originals when True and deactivates each one after copying
        ''' when False. Each insert and deactivation is its own call with no transaction, so rows
        ''' handled before a failure stay copied.
        ''' </summary>
        Public Shared Function f_str_copiarRecordatorios(ByVal p_int_documentoAnterior As Integer, ByVal p_int_documentoNuevo As Integer, ByVal p_bol_relevante As Boolean, ByVal p_bol_copiar As Boolean, ByVal p_int_usuario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            ' Doubles as the success flag. Every insert or deactivation below runs only while it
            ' is "", and the first non-empty message is what the function returns.
            Dim v_str_resultado As String = ""
            Dim v_dttRecordatorios As DataTable = Nothing
            ' Built by concatenation. Because p_int_documentoAnterior is an Integer, only its
            ' decimal text enters the filter; for document 15 the relevant-copy filter ends with
            ' id_documento=15.
            Dim v_str_recordatorios_filtro As String = ""
            ' Both objects are replaced on each row. Nothing carries over between iterations
            ' except v_str_resultado and v_dttRespaldo.
            Dim v_doc_recordatorioViejo As doc_documentoComentario = Nothing
            Dim v_doc_recordatorioNuevo As doc_documentoComentario = Nothing
            ' Maps the old id of each top-level comment to the id of its copy, so replies copied
            ' later can point at the new parent. The columns are added without a type, so both
            ' hold strings, which is why the row filters quote the id.
            Dim v_dttRespaldo As DataTable = New DataTable
            ' Only the two non-relevante loops read or write this table. The relevante branches
            ' keep no parent mapping.
            With v_dttRespaldo
                .Columns.Add("viejo")
                .Columns.Add("nuevo")
            End With

            ' Three cases follow. relevante with copiar copies open top-level rows. relevante
            ' without copiar copies all open rows and deactivates their originals. Not relevante
            ' copies a wider set, closed rows included, in parent-first order, with or without
            ' deactivation, and points replies at their parent's copy.
            If p_bol_relevante Then
                If p_bol_copiar Then
                    ' Only open top-level reminders (id_documentocomentario=0) with recordar=0 are
                    ' selected, so replies are not copied in this branch.
                    v_str_recordatorios_filtro = " id_documentocomentario=0 and cerrada=0 and recordar=0 and  id_documento=" & p_int_documentoAnterior
                    ' Only the id column is fetched. Each row is then reloaded in full through the
                    ' constructor below.
                    v_dttRecordatorios = doc_documentoComentario.f_dttdoc_documentoComentarios(v_str_recordatorios_filtro, "", "id", p_str_eid)
                    ' An empty result skips the loop, and the function returns "" without writing
                    ' anything.
                    For Each v_drwRecordatorio As DataRow In v_dttRecordatorios.Rows
                        ' Loads the full original row. p_int_usuario is the modifying user for
                        ' both the read and the insert.
                        v_doc_recordatorioViejo = New doc_documentoComentario(CInt(v_drwRecordatorio.Item("id")), p_int_usuario)
                        ' Uses the constructor that loads nothing. Every field not set in the With
                        ' block keeps its declared default, and a_int_id stays 0 until the insert.
                        v_doc_recordatorioNuevo = New doc_documentoComentario(p_int_usuario)
                        With v_doc_recordatorioNuevo
                            ' Twelve fields come from the original, and id_documento is set to the
                            ' new document. documentoComentario_codigo, fechaOrden, relevante,
                            ' id_reporteTecnico and id_documentoComentario are not copied, so they
                            ' go into the insert with their defaults.
                            .a_bol_cerrada = v_doc_recordatorioViejo.a_bol_cerrada
                            .a_bol_recordar = v_doc_recordatorioViejo.a_bol_recordar
                            .a_dat_fechaRecordar_fh = v_doc_recordatorioViejo.a_dat_fechaRecordar_fh
                            .a_dat_fechaOriginal = v_doc_recordatorioViejo.a_dat_fechaOriginal
                            .a_int_id_usuarioOriginal = v_doc_recordatorioViejo.a_int_id_usuarioOriginal
                            .a_int_id_contacto = v_doc_recordatorioViejo.a_int_id_contacto
                            ' The copy always points at the new document, and the listed fields
                            ' come from the original. The new object's a_int_id stays 0 until
                            ' f_strInsertar sets it.
                            .a_int_id_documento = p_int_documentoNuevo
                            .a_str_documentoComentario = v_doc_recordatorioViejo.a_str_documentoComentario
                            .a_int_id_tarea = v_doc_recordatorioViejo.a_int_id_tarea
                            .a_str_comentario = v_doc_recordatorioViejo.a_str_comentario
                            .a_int_id_usuario = v_doc_recordatorioViejo.a_int_id_usuario
                            .a_int_conRespuesta = v_doc_recordatorioViejo.a_int_conRespuesta
                            .a_int_finalizado = v_doc_recordatorioViejo.a_int_finalizado
                            ' Once a step has returned a message, the loop stops before touching
                            ' any further rows.
                            If v_str_resultado = "" Then
                                ' The copy is created under the caller's p_str_uid and p_str_eid.
                                ' A failure on the last row is simply returned, since no later
                                ' iteration reaches the Exit For.
                                v_str_resultado = .f_strInsertar(p_str_uid, p_str_eid)
                            Else
                                Exit For
                            End If
                        End With
                    Next
                Else
                    ' Without p_bol_copiar, every open recordar=0 row, top-level or reply, is
                    ' moved: first copied, then deactivated.
                    v_str_recordatorios_filtro = "cerrada=0 and recordar=0 and id_documento=" & p_int_documentoAnterior
                    v_dttRecordatorios = doc_documentoComentario.f_dttdoc_documentoComentarios(v_str_recordatorios_filtro, "", "id", p_str_eid)
                    For Each v_drwRecordatorio As DataRow In v_dttRecordatorios.Rows
                        ' Loading each row by id also fills a_int_id, which f_strActivar uses
                        ' below to deactivate that exact original.
                        v_doc_recordatorioViejo = New doc_documentoComentario(CInt(v_drwRecordatorio.Item("id")), p_int_usuario)
                        v_doc_recordatorioNuevo = New doc_documentoComentario(p_int_usuario)
                        With v_doc_recordatorioNuevo
                            .a_bol_cerrada = v_doc_recordatorioViejo.a_bol_cerrada
                            .a_bol_recordar = v_doc_recordatorioViejo.a_bol_recordar
                            .a_dat_fechaOriginal = v_doc_recordatorioViejo.a_dat_fechaOriginal
                            .a_int_id_usuarioOriginal = v_doc_recordatorioViejo.a_int_id_usuarioOriginal
                            .a_dat_fechaRecordar_fh = v_doc_recordatorioViejo.a_dat_fechaRecordar_fh
                            .a_int_id_contacto = v_doc_recordatorioViejo.a_int_id_contacto
                            .a_int_id_documento = p_int_documentoNuevo
                            .a_int_id_tarea = v_doc_recordatorioViejo.a_int_id_tarea
                            .a_str_comentario = v_doc_recordatorioViejo.a_str_comentario
                            .a_int_id_usuario = v_doc_recordatorioViejo.a_int_id_usuario
                            .a_str_documentoComentario = v_doc_recordatorioViejo.a_str_documentoComentario
                            .a_int_conRespuesta = v_doc_recordatorioViejo.a_int_conRespuesta
                            .a_int_finalizado = v_doc_recordatorioViejo.a_int_finalizado
                            If v_str_resultado = "" Then
                                v_str_resultado = .f_strInsertar(p_str_uid, p_str_eid)
                                ' The original is deactivated only after its copy was inserted, so
                                ' a failed insert never leaves a reminder without its copy.
                                If v_str_resultado = "" Then
                                    ' Only a_bol_active changes on the loaded original.
                                    ' f_strActivar sends just a_int_id, this flag and the
                                    ' modifying user.
                                    v_doc_recordatorioViejo.a_bol_active = False
                                    ' A failure here returns a message prefixed with
                                    ' doc_documentoComentario - f_strActivar, and the copy already
                                    ' inserted for this row remains.
                                    v_str_resultado = v_doc_recordatorioViejo.f_strActivar()
                                Else
                                    ' Reached when the insert failed. The original is left with
                                    ' its active state unchanged.
                                    Exit For
                                End If
                            Else
                                Exit For
                            End If
                        End With
                    Next
                End If
            Else
                ' Row set for the non-relevante case: active parents referenced by an open or
                ' closed reply on the old document, plus active rows on that document that are
                ' open, closed replies or closed top-level rows. Every branch requires recordar=0.
                v_str_recordatorios_filtro = " (active=1 and id in(select id_documentocomentario from view_doc_documentoComentario " & _
                    " where(active=1 and cerrada=0 and recordar=0 and id_documento=" & p_int_documentoAnterior & ") or( active=1 and id_documentoComentario >0 and  cerrada=1 and recordar=0 and id_documento=" & p_int_documentoAnterior & ")))or(active=1 and cerrada=0 and" & _
                    " recordar=0 and id_documento=" & p_int_documentoAnterior & ") or( active=1 and id_documentoComentario >0 and cerrada=1 and " & _
                    "recordar=0 and id_documento=" & p_int_documentoAnterior & ") or( active=1 and " & _
                    "id_documentoComentario =0 and cerrada=1 and recordar=0 and id_documento=" & p_int_documentoAnterior & ")"

                ' Sorting by id_documentoComentario ascending puts top-level rows (value 0) first.
                ' That way each parent's new id is in v_dttRespaldo before its replies are
                ' processed.
                v_dttRecordatorios = doc_documentoComentario.f_dttdoc_documentoComentarios(v_str_recordatorios_filtro, "id_documentoComentario asc", "id", p_str_eid)
                ' p_bol_copiar decides only whether the originals are deactivated. Both loops copy
                ' the same fields and remap parents the same way.
                If p_bol_copiar Then
                    For Each v_drwRecordatorio As DataRow In v_dttRecordatorios.Rows
                        v_doc_recordatorioViejo = New doc_documentoComentario(CInt(v_drwRecordatorio.Item("id")), p_int_usuario)
                        v_doc_recordatorioNuevo = New doc_documentoComentario(p_int_usuario)
                        With v_doc_recordatorioNuevo
                            .a_bol_cerrada = v_doc_recordatorioViejo.a_bol_cerrada
                            .a_bol_recordar = v_doc_recordatorioViejo.a_bol_recordar
                            .a_dat_fechaOriginal = v_doc_recordatorioViejo.a_dat_fechaOriginal
                            .a_int_id_usuarioOriginal = v_doc_recordatorioViejo.a_int_id_usuarioOriginal
                            .a_dat_fechaRecordar_fh = v_doc_recordatorioViejo.a_dat_fechaRecordar_fh
                            .a_int_id_contacto = v_doc_recordatorioViejo.a_int_id_contacto
                            .a_int_id_documento = p_int_documentoNuevo
                            .a_int_id_tarea = v_doc_recordatorioViejo.a_int_id_tarea
                            .a_str_comentario = v_doc_recordatorioViejo.a_str_comentario
                            .a_int_id_usuario = v_doc_recordatorioViejo.a_int_id_usuario
                            .a_str_documentoComentario = v_doc_recordatorioViejo.a_str_documentoComentario
                            .a_int_conRespuesta = v_doc_recordatorioViejo.a_int_conRespuesta
                            .a_int_finalizado = v_doc_recordatorioViejo.a_int_finalizado
                            ' A reply looks up the copy of its parent. Example: parent 15 copied
                            ' as 42 gives the row viejo='15', nuevo='42', so the reply's copy gets
                            ' id_documentoComentario 42. If no mapping exists, the copy keeps the
                            ' default 0 and is inserted as a top-level row.
                            If v_doc_recordatorioViejo.a_int_id_documentoComentario > 0 Then
                                ' The DefaultView of v_dttRespaldo is shared, and its RowFilter is
                                ' overwritten on every lookup, so no filter carries over from a
                                ' previous row.
                                With v_dttRespaldo.DefaultView
                                    ' CurrentRows shows added and unchanged rows. Because
                                    ' AcceptChanges is never called on this table, that includes
                                    ' the mappings added below.
                                    .RowStateFilter = DataViewRowState.CurrentRows
                                    .RowFilter = "viejo='" & v_doc_recordatorioViejo.a_int_id_documentoComentario & "'"
                                    ' ToTable builds a new table from the filtered view each time
                                    ' it is called, so this lookup builds up to three copies.
                                    If .ToTable.Rows.Count > 0 Then
                                        ' Takes the last matching row. The Count = 0 check when
                                        ' adding keeps at most one row per old id.
                                        v_doc_recordatorioNuevo.a_int_id_documentoComentario = .ToTable.Rows(.ToTable.Rows.Count - 1).Item("nuevo")
                                    End If
                                End With
                            End If
                            If v_str_resultado = "" Then
                                v_str_resultado = .f_strInsertar(p_str_uid, p_str_eid)
                                ' Only top-level rows are recorded as parents, so only one level
                                ' of nesting is remapped. A reply to a reply finds no mapping.
                                If v_doc_recordatorioViejo.a_int_id_documentoComentario = 0 Then
                                    With v_dttRespaldo.DefaultView
                                        .RowStateFilter = DataViewRowState.CurrentRows
                                        ' Filters on this row's own old id, while the earlier
                                        ' lookup filters on the old parent id.
                                        .RowFilter = "viejo='" & v_doc_recordatorioViejo.a_int_id & "'"
                                        ' Skips an old id that is already mapped.
                                        If .ToTable.Rows.Count = 0 Then
                                            ' NewRow plus Rows.Add appends an empty row, and the
                                            ' last row is then filled. Integers stored in the
                                            ' untyped columns become text, so id 15 is stored as
                                            ' "15" and matches the quoted filter.
                                            v_dttRespaldo.Rows.Add(v_dttRespaldo.NewRow)
                                            v_dttRespaldo.Rows(v_dttRespaldo.Rows.Count - 1).Item("viejo") = v_doc_recordatorioViejo.a_int_id
                                            ' a_int_id was set by f_strInsertar when the insert
                                            ' succeeded and is still 0 otherwise. After a failure
                                            ' the next row leaves the loop before inserting
                                            ' anything.
                                            v_dttRespaldo.Rows(v_dttRespaldo.Rows.Count - 1).Item("nuevo") = v_doc_recordatorioNuevo.a_int_id
                                        End If
                                    End With
                                End If
                            Else
                                ' Reached when an earlier step failed. This row is not inserted
                                ' and no mapping is recorded for it.
                                Exit For
                            End If
                        End With
                    Next
                Else
                    ' Move variant of the loop above: the same selection, order and remapping,
                    ' plus deactivation of each original once its copy exists.
                    For Each v_drwRecordatorio As DataRow In v_dttRecordatorios.Rows
                        v_doc_recordatorioViejo = New doc_documentoComentario(CInt(v_drwRecordatorio.Item("id")), p_int_usuario)
                        v_doc_recordatorioNuevo = New doc_documentoComentario(p_int_usuario)
                        With v_doc_recordatorioNuevo
                            .a_bol_cerrada = v_doc_recordatorioViejo.a_bol_cerrada
                            .a_bol_recordar = v_doc_recordatorioViejo.a_bol_recordar
                            .a_dat_fechaOriginal = v_doc_recordatorioViejo.a_dat_fechaOriginal
                            .a_int_id_usuarioOriginal = v_doc_recordatorioViejo.a_int_id_usuarioOriginal
                            .a_dat_fechaRecordar_fh = v_doc_recordatorioViejo.a_dat_fechaRecordar_fh
                            .a_int_id_contacto = v_doc_recordatorioViejo.a_int_id_contacto
                            .a_int_id_documento = p_int_documentoNuevo
                            .a_int_id_tarea = v_doc_recordatorioViejo.a_int_id_tarea
                            .a_str_comentario = v_doc_recordatorioViejo.a_str_comentario
                            .a_int_id_usuario = v_doc_recordatorioViejo.a_int_id_usuario
                            .a_str_documentoComentario = v_doc_recordatorioViejo.a_str_documentoComentario
                            .a_int_conRespuesta = v_doc_recordatorioViejo.a_int_conRespuesta
                            .a_int_finalizado = v_doc_recordatorioViejo.a_int_finalizado
                            ' Same parent lookup as the copy branch, with the same fallback to 0
                            ' when no mapping exists.
                            If v_doc_recordatorioViejo.a_int_id_documentoComentario > 0 Then
                                With v_dttRespaldo.DefaultView
                                    .RowStateFilter = DataViewRowState.CurrentRows
                                    .RowFilter = "viejo='" & v_doc_recordatorioViejo.a_int_id_documentoComentario & "'"
                                    If .ToTable.Rows.Count > 0 Then
                                        v_doc_recordatorioNuevo.a_int_id_documentoComentario = .ToTable.Rows(.ToTable.Rows.Count - 1).Item("nuevo")
                                    End If
                                End With
                            End If
                            If v_str_resultado = "" Then
                                v_str_resultado = .f_strInsertar(p_str_uid, p_str_eid)
                                ' Same parent recording as the copy branch, done before the
                                ' original is deactivated.
                                If v_doc_recordatorioViejo.a_int_id_documentoComentario = 0 Then
                                    With v_dttRespaldo.DefaultView
                                        .RowStateFilter = DataViewRowState.CurrentRows
                                        .RowFilter = "viejo='" & v_doc_recordatorioViejo.a_int_id & "'"
                                        If .ToTable.Rows.Count = 0 Then
                                            v_dttRespaldo.Rows.Add(v_dttRespaldo.NewRow)
                                            v_dttRespaldo.Rows(v_dttRespaldo.Rows.Count - 1).Item("viejo") = v_doc_recordatorioViejo.a_int_id
                                            v_dttRespaldo.Rows(v_dttRespaldo.Rows.Count - 1).Item("nuevo") = v_doc_recordatorioNuevo.a_int_id
                                        End If
                                    End With
                                End If
                                ' The original is deactivated only after a successful insert. The
                                ' parent mapping above is already stored at this point.
                                If v_str_resultado = "" Then
                                    v_doc_recordatorioViejo.a_bol_active = False
                                    ' If this deactivation fails, the message is returned and the
                                    ' copy stays. Any mapping just recorded is no longer used,
                                    ' because the next row exits the loop.
                                    v_str_resultado = v_doc_recordatorioViejo.f_strActivar()
                                Else
                                    Exit For
                                End If
                            Else
                                Exit For
                            End If
                        End With
                    Next
                End If
            End If
            ' "" means every selected row was handled. Any other value is the first failure, and
            ' rows handled before it remain copied or moved.
            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Lists all comments of one document by its id.
        ''' </summary>
        Public Shared Function f_dtt_recordatoriosXdocumento(ByVal p_int_documento As Integer) As DataTable
            Dim v_str_cadenaConexion As String = (New conexion).f_str_cadenaConexion
            Dim v_db As Database = conexion.CrearBaseDatos(v_str_cadenaConexion)
            Dim v_dtt_respuesta As DataTable
            Dim v_cmd As DbCommand = v_db.GetSqlStringCommand("a_sel_comentariosXDocumento")
            ' The document id is passed as @idDocumento, without the @p_ prefix the other
            ' procedures here use.
            v_db.AddInParameter(v_cmd, "@idDocumento", DbType.Int32, p_int_documento)
            v_cmd.CommandType = CommandType.StoredProcedure
            Try
                v_dtt_respuesta = v_db.ExecuteDataSet(v_cmd).Tables(0)
            Catch ex As System.Exception
                Throw New System.Exception("f_dtt_recordatoriosXdocumento : " & ex.Message)
            End Try
            Return v_dtt_respuesta
        End Function
        ''' <summary>
        ''' uid and eid are set by the loading constructor or by f_strInsertar, and are ""
        ''' otherwise.
        ''' </summary>
        Public Function f_str_getUid() As String
            ' Returns the uid read by the loading constructor, or the one most recently given to
            ' f_strInsertar.
            Return m_str_uid
        End Function
        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function
        ''' <summary>
        ''' Returns the id passed to the constructor. f_strInsertar, f_strActualizar and
        ''' f_strActivar send it as the user making the change.
        ''' </summary>
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function
        ''' <summary>
        ''' Empty object for a new row; only the modifying user is set here. m_db comes from the
        ''' field initializer.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            ' No database call happens here. a_int_id stays 0, so f_strActualizar or f_strActivar
            ' called before f_strInsertar would address id 0.
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads row p_id. If the procedure returns no row, every field keeps its default and
        ''' a_int_id stays 0. A DBNull column leaves the default for that field only. Each value
        ''' goes to both a_ and m_, so a freshly loaded object reports no changes to
        ''' f_strActualizar.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            Dim v_drd_lector As SqlDataReader = Nothing

            Dim v_cmd As DbCommand

            ' m_db is already set by its field initializer when this body runs. The command text
            ' is the procedure name.
            v_cmd = m_db.GetSqlStringCommand("reg_doc_documentoComentario")
            v_cmd.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, p_id)
            Try
                ' The reader stays open while the row is copied into the fields. It is closed in
                ' the Finally, or earlier in the Catch.
                v_drd_lector = m_db.ExecuteReader(v_cmd)
                ' Only the first row is read; further rows, if any, are ignored. When no row comes
                ' back, the object is left as the other constructor leaves it, with a_int_id 0.
                If v_drd_lector.Read Then
                    ' DBNull is detected by its type name. Any other value is assigned through the
                    ' implicit VB conversion to the field's type.
                    If v_drd_lector.Item("id").GetType.ToString <> "System.DBNull" Then
                        ' Also copied to m_int_id. f_strActualizar sends a_int_id and never
                        ' compares the two.
                        a_int_id = v_drd_lector.Item("id")
                        m_int_id = a_int_id
                    End If
                    If v_drd_lector.Item("uid").GetType.ToString <> "System.DBNull" Then
                        ' uid and eid go only to m_ fields and are reached through f_str_getUid
                        ' and f_str_getEid.
                        m_str_uid = v_drd_lector.Item("uid")
                    End If
                    If v_drd_lector.Item("eid").GetType.ToString <> "System.DBNull" Then
                        m_str_eid = v_drd_lector.Item("eid")
                    End If
                    If v_drd_lector.Item("active").GetType.ToString <> "System.DBNull" Then
                        a_bol_active = v_drd_lector.Item("active")
                        m_bol_active = a_bol_active
                    End If
                    If v_drd_lector.Item("documentoComentario").GetType.ToString <> "System.DBNull" Then
                        a_str_documentoComentario = v_drd_lector.Item("documentoComentario")
                        m_str_documentoComentario = a_str_documentoComentario
                    End If
                    If v_drd_lector.Item("documentoComentario_codigo").GetType.ToString <> "System.DBNull" Then
                        a_str_documentoComentario_codigo = v_drd_lector.Item("documentoComentario_codigo")
                        m_str_documentoComentario_codigo = a_str_documentoComentario_codigo
                    End If
                    If v_drd_lector.Item("comentario").GetType.ToString <> "System.DBNull" Then
                        a_str_comentario = v_drd_lector.Item("comentario")
                        m_str_comentario = a_str_comentario
                    End If
                    If v_drd_lector.Item("recordar").GetType.ToString <> "System.DBNull" Then
                        a_bol_recordar = v_drd_lector.Item("recordar")
                        m_bol_recordar = a_bol_recordar
                    End If
                    If v_drd_lector.Item("id_documento").GetType.ToString <> "System.DBNull" Then
                        a_int_id_documento = v_drd_lector.Item("id_documento")
                        m_int_id_documento = a_int_id_documento
                    End If
                    If v_drd_lector.Item("id_usuario").GetType.ToString <> "System.DBNull" Then
                        a_int_id_usuario = v_drd_lector.Item("id_usuario")
                        m_int_id_usuario = a_int_id_usuario
                    End If
                    If v_drd_lector.Item("id_tarea").GetType.ToString <> "System.DBNull" Then
                        a_int_id_tarea = v_drd_lector.Item("id_tarea")
                        m_int_id_tarea = a_int_id_tarea
                    End If
                    If v_drd_lector.Item("fechaRecordar_fh").GetType.ToString <> "System.DBNull" Then
                        a_dat_fechaRecordar_fh = v_drd_lector.Item("fechaRecordar_fh")
                        m_dat_fechaRecordar_fh = a_dat_fechaRecordar_fh
                    End If
                    If v_drd_lector.Item("cerrada").GetType.ToString <> "System.DBNull" Then
                        a_bol_cerrada = v_drd_lector.Item("cerrada")
                        m_bol_cerrada = a_bol_cerrada
                    End If
                    ' Loaded like the other fields. f_str_copiarRecordatorios reads it on each
                    ' original to tell top-level rows (0) from replies.
                    If v_drd_lector.Item("id_documentoComentario").GetType.ToString <> "System.DBNull" Then
                        a_int_id_documentoComentario = v_drd_lector.Item("id_documentoComentario")
                        m_int_id_documentoComentario = a_int_id_documentoComentario
                    End If
                    If v_drd_lector.Item("id_contacto").GetType.ToString <> "System.DBNull" Then
                        a_int_id_contacto = v_drd_lector.Item("id_contacto")
                        m_int_id_contacto = a_int_id_contacto
                    End If
                    If v_drd_lector.Item("fechaOrden").GetType.ToString <> "System.DBNull" Then
                        a_dat_fechaOrden = v_drd_lector.Item("fechaOrden")
                        m_dat_fechaOrden = a_dat_fechaOrden
                    End If
                    If v_drd_lector.Item("fechaOriginal").GetType.ToString <> "System.DBNull" Then
                        a_dat_fechaOriginal = v_drd_lector.Item("fechaOriginal")
                        m_dat_fechaOriginal = a_dat_fechaOriginal
                    End If
                    If v_drd_lector.Item("id_usuarioOriginal").GetType.ToString <> "System.DBNull" Then
                        a_int_id_usuarioOriginal = v_drd_lector.Item("id_usuarioOriginal")
                        m_int_id_usuarioOriginal = a_int_id_usuarioOriginal
                    End If
                    If v_drd_lector.Item("conRespuesta").GetType.ToString <> "System.DBNull" Then
                        a_int_conRespuesta = v_drd_lector.Item("conRespuesta")
                        m_int_conRespuesta = a_int_conRespuesta
                    End If
                    If v_drd_lector.Item("relevante").GetType.ToString <> "System.DBNull" Then
                        a_int_relevante = v_drd_lector.Item("relevante")
                        m_int_relevante = a_int_relevante
                    End If
                    If v_drd_lector.Item("id_reporteTecnico").GetType.ToString <> "System.DBNull" Then
                        a_int_id_reporteTecnico = v_drd_lector.Item("id_reporteTecnico")
                        m_int_id_reporteTecnico = a_int_id_reporteTecnico
                    End If
                    If v_drd_lector.Item("finalizado").GetType.ToString <> "System.DBNull" Then
                        a_int_finalizado = v_drd_lector.Item("finalizado")
                        m_int_finalizado = a_int_finalizado
                    End If
                End If
            Catch ex As Exception
                ' The Catch closes the reader before rethrowing. The IsClosed check in the Finally
                ' then skips a second Close.
                If v_drd_lector IsNot Nothing Then
                    If Not v_drd_lector.IsClosed Then
                        v_drd_lector.Close()
                    End If
                End If
                ' Rethrows with the type name as prefix. Only the message text of the original
                ' error is kept.
                Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
            Finally
                If v_drd_lector IsNot Nothing Then
                    If Not v_drd_lector.IsClosed Then
                        v_drd_lector.Close()
                    End If
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim v_str_resultado As String = ""
            Dim v_int_registrosActualizados As Integer

            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            Dim v_cmd As DbCommand = m_db.GetSqlStringCommand("upd_doc_documentoComentario")
            v_cmd.CommandType = CommandType.StoredProcedure
            ' @p_id is sent whatever changed. On an object built with New(p_int_idUsuarioModifico)
            ' and never inserted, it is 0.
            m_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, a_int_id)
            ' Example: after setting a_str_comentario on a loaded object, only @p_id,
            ' @p_comentario and @p_id_usuario_Modifico are passed.
            If a_bol_active <> m_bol_active Then
                ' Changing a_bol_active and calling f_strActualizar sends @p_active through
                ' upd_doc_documentoComentario, which is a different path from the act_ procedure
                ' used by f_strActivar.
                m_db.AddInParameter(v_cmd, "@p_active", DbType.Boolean, a_bol_active)
            End If
            ' Strings are compared with the VB <> operator, which treats Nothing and "" as equal.
            ' Setting a field to Nothing when it was loaded as "" therefore sends nothing.
            If a_str_documentoComentario <> m_str_documentoComentario Then
                m_db.AddInParameter(v_cmd, "@p_documentoComentario", DbType.String, a_str_documentoComentario)
            End If
            If a_str_documentoComentario_codigo <> m_str_documentoComentario_codigo Then
                m_db.AddInParameter(v_cmd, "@p_documentoComentario_codigo", DbType.String, a_str_documentoComentario_codigo)
            End If
            If a_str_comentario <> m_str_comentario Then
                m_db.AddInParameter(v_cmd, "@p_comentario", DbType.String, a_str_comentario)
            End If
            If a_bol_recordar <> m_bol_recordar Then
                m_db.AddInParameter(v_cmd, "@p_recordar", DbType.Boolean, a_bol_recordar)
            End If
            If a_int_id_documento <> m_int_id_documento Then
                m_db.AddInParameter(v_cmd, "@p_id_documento", DbType.Int32, a_int_id_documento)
            End If
            If a_int_id_usuario <> m_int_id_usuario Then
                m_db.AddInParameter(v_cmd, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
            End If
            If a_int_id_tarea <> m_int_id_tarea Then
                m_db.AddInParameter(v_cmd, "@p_id_tarea", DbType.Int32, a_int_id_tarea)
            End If
            ' Dates are compared down to the tick, so a value that differs only in its time part
            ' counts as changed.
            If a_dat_fechaRecordar_fh <> m_dat_fechaRecordar_fh Then
                m_db.AddInParameter(v_cmd, "@p_fechaRecordar_fh", DbType.DateTime, a_dat_fechaRecordar_fh)
            End If
            If a_bol_cerrada <> m_bol_cerrada Then
                m_db.AddInParameter(v_cmd, "@p_cerrada", DbType.Boolean, a_bol_cerrada)
            End If
            ' Changing the parent here re-parents the comment; 0 makes it a top-level comment, the
            ' convention the copy routine relies on.
            If a_int_id_documentoComentario <> m_int_id_documentoComentario Then
                m_db.AddInParameter(v_cmd, "@p_id_documentoComentario", DbType.Int32, a_int_id_documentoComentario)
            End If
            If a_int_id_contacto <> m_int_id_contacto Then
                m_db.AddInParameter(v_cmd, "@p_id_contacto", DbType.Int32, a_int_id_contacto)
            End If
            If a_dat_fechaOrden <> m_dat_fechaOrden Then
                m_db.AddInParameter(v_cmd, "@p_fechaOrden", DbType.DateTime, a_dat_fechaOrden)
            End If
            If a_dat_fechaOriginal <> m_dat_fechaOriginal Then
                m_db.AddInParameter(v_cmd, "@p_fechaOriginal", DbType.DateTime, a_dat_fechaOriginal)
            End If
            If a_int_id_usuarioOriginal <> m_int_id_usuarioOriginal Then
                m_db.AddInParameter(v_cmd, "@p_id_usuarioOriginal", DbType.Int32, a_int_id_usuarioOriginal)
            End If
            If a_int_conRespuesta <> m_int_conRespuesta Then
                m_db.AddInParameter(v_cmd, "@p_conRespuesta", DbType.Int32, a_int_conRespuesta)
            End If
            If a_int_relevante <> m_int_relevante Then
                m_db.AddInParameter(v_cmd, "@p_relevante", DbType.Int32, a_int_relevante)
            End If
            If a_int_id_reporteTecnico <> m_int_id_reporteTecnico Then
                m_db.AddInParameter(v_cmd, "@p_id_reporteTecnico", DbType.Int32, a_int_id_reporteTecnico)
            End If
            If a_int_finalizado <> m_int_finalizado Then
                m_db.AddInParameter(v_cmd, "@p_finalizado", DbType.Int32, a_int_finalizado)
            End If
            ' Sent on every update, even when no a_ field differs.
            m_db.AddInParameter(v_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' With a transaction the command runs inside it. Without one it runs on its own.
                If p_trn IsNot Nothing Then
                    v_int_registrosActualizados = m_db.ExecuteNonQuery(v_cmd, p_trn)
                Else
                    v_int_registrosActualizados = m_db.ExecuteNonQuery(v_cmd)
                End If
            Catch ex As Exception
                ' Failures come back as the plain exception message, without the type-name prefix
                ' that f_strActivar adds. The snapshot is not refreshed whether the update
                ' succeeds or fails.
                v_str_resultado = ex.Message
            End Try
            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Inserts every field as currently set, whatever the snapshot, and stores the new id in
        ''' a_int_id. p_str_uid and p_str_eid are kept on the object. Returns "" on success, "No se
        ''' insertó el registro" when no row comes back, or the exception message.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            Dim v_drd_lector As SqlDataReader = Nothing
            Dim v_cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documentoComentario")
            Dim v_str_resultado As String = ""

            ' Stored before the call runs, so the object keeps the new uid and eid even when the
            ' insert then fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            v_cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmd, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(v_cmd, "@p_eid", DbType.String, m_str_eid)
            ' Every a_ data field except a_int_id and a_bol_active is passed, regardless of the m_
            ' snapshot.
            m_db.AddInParameter(v_cmd, "@p_documentoComentario", DbType.String, a_str_documentoComentario)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_codigo", DbType.String, a_str_documentoComentario_codigo)
            m_db.AddInParameter(v_cmd, "@p_comentario", DbType.String, a_str_comentario)
            m_db.AddInParameter(v_cmd, "@p_recordar", DbType.Boolean, a_bol_recordar)
            m_db.AddInParameter(v_cmd, "@p_id_documento", DbType.Int32, a_int_id_documento)
            m_db.AddInParameter(v_cmd, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
            m_db.AddInParameter(v_cmd, "@p_id_tarea", DbType.Int32, a_int_id_tarea)
            m_db.AddInParameter(v_cmd, "@p_fechaRecordar_fh", DbType.DateTime, a_dat_fechaRecordar_fh)
            m_db.AddInParameter(v_cmd, "@p_cerrada", DbType.Boolean, a_bol_cerrada)
            m_db.AddInParameter(v_cmd, "@p_id_documentoComentario", DbType.Int32, a_int_id_documentoComentario)
            m_db.AddInParameter(v_cmd, "@p_id_contacto", DbType.Int32, a_int_id_contacto)
            m_db.AddInParameter(v_cmd, "@p_fechaOrden", DbType.DateTime, a_dat_fechaOrden)
            m_db.AddInParameter(v_cmd, "@p_fechaOriginal", DbType.DateTime, a_dat_fechaOriginal)
            m_db.AddInParameter(v_cmd, "@p_id_usuarioOriginal", DbType.Int32, a_int_id_usuarioOriginal)
            m_db.AddInParameter(v_cmd, "@p_conRespuesta", DbType.Int32, a_int_conRespuesta)
            m_db.AddInParameter(v_cmd, "@p_relevante", DbType.Int32, a_int_relevante)
            m_db.AddInParameter(v_cmd, "@p_id_reporteTecnico", DbType.Int32, a_int_id_reporteTecnico)
            m_db.AddInParameter(v_cmd, "@p_finalizado", DbType.Int32, a_int_finalizado)
            ' The modifying user is recorded as both creator and modifier.
            m_db.AddInParameter(v_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(v_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    ' With p_trn the reader runs inside that transaction. The new id read back
                    ' therefore belongs to work the caller can still roll back.
                    v_drd_lector = m_db.ExecuteReader(v_cmd, p_trn)
                Else
                    v_drd_lector = m_db.ExecuteReader(v_cmd)
                End If
                If v_drd_lector.Read Then
                    ' Reads the new id from column id of the first returned row.
                    a_int_id = v_drd_lector.Item("id")
                Else
                    v_str_resultado = "No se insertó el registro"
                End If
            Catch ex As Exception
                ' A missing id column or an id value that does not convert also ends up here,
                ' since the assignment is inside the Try. a_int_id then keeps its previous value.
                v_str_resultado = ex.Message
            Finally
                ' The reader is closed before the return, whether or not the insert succeeded.
                If v_drd_lector IsNot Nothing Then
                    If Not v_drd_lector.IsClosed Then
                        v_drd_lector.Close()
                    End If
                End If
            End Try
            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Writes a_bol_active for row a_int_id. Setting a_bol_active = False before the call
        ''' deactivates the row. Returns "" on success or the error message prefixed with the type
        ''' name.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim v_str_resultado As String = ""
            Dim v_int_registrosActualizados As Integer

            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            Dim v_cmd As DbCommand = m_db.GetSqlStringCommand("act_doc_documentoComentario")
            v_cmd.CommandType = CommandType.StoredProcedure
            ' a_int_id comes from the loading constructor or from a successful f_strInsertar; on a
            ' fresh object it is 0.
            m_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, a_int_id)
            ' Sent whether or not it differs from m_bol_active, and m_bol_active is not updated
            ' afterwards.
            m_db.AddInParameter(v_cmd, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(v_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    v_int_registrosActualizados = m_db.ExecuteNonQuery(v_cmd, p_trn)
                Else
                    v_int_registrosActualizados = m_db.ExecuteNonQuery(v_cmd)
                End If
            Catch ex As Exception
                v_str_resultado = Me.GetType().Name & " - f_strActivar : " & ex.Message
            End Try
            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Same procedure as f_strActivar, but by id. CInt(p_int_id) runs outside the Try, so a
        ''' non-numeric id throws instead of returning a message. p_trn may be Nothing.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            ' Builds its own Database for the call and touches no instance, so objects already
            ' loaded keep their old a_bol_active after it runs.
            Dim v_str_cadenaConexion As String = (New conexion).f_str_cadenaConexion
            Dim v_db As Database = conexion.CrearBaseDatos(v_str_cadenaConexion)
            Dim v_int_registrosActualizados As Integer
            Dim v_str_resultado As String = ""
            Dim v_cmd As DbCommand = v_db.GetSqlStringCommand("act_doc_documentoComentario")
            v_cmd.CommandType = CommandType.StoredProcedure
            ' CInt turns "15" into 15 and rounds numeric text with decimals, so "15.6" addresses
            ' id 16.
            v_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
            ' "0" means False. Any other text, including "" or "false", means True.
            v_db.AddInParameter(v_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            v_db.AddInParameter(v_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    v_int_registrosActualizados = v_db.ExecuteNonQuery(v_cmd, p_trn)
                Else
                    v_int_registrosActualizados = v_db.ExecuteNonQuery(v_cmd)
                End If
            Catch ex As Exception
                ' The message starts with " - f_strActivarXID : ", without the type name that
                ' f_strActivar puts in front.
                v_str_resultado = " - f_strActivarXID : " & ex.Message
            End Try
            Return v_str_resultado
        End Function
        Public Shared Function f_dttdoc_documentoComentarios(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim v_dst_datos As DataSet = New DataSet
            Dim v_str_cadenaConexion As String = (New conexion).f_str_cadenaConexion
            Dim v_db As Database = conexion.CrearBaseDatos(v_str_cadenaConexion)
            Dim v_cmd As DbCommand

            If p_str_eid = "" Then
                v_cmd = v_db.GetSqlStringCommand("sel_doc_documentoComentarios")
            Else
                v_cmd = v_db.GetSqlStringCommand("sel_doc_documentoComentarios_m")
                v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            v_cmd.CommandType = CommandType.StoredProcedure

            ' Each of the three text parameters is added only when it is non-empty. An empty
            ' string means the procedure gets no such parameter at all.
            If p_str_filtro <> "" Then
                v_db.AddInParameter(v_cmd, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                v_db.AddInParameter(v_cmd, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                v_db.AddInParameter(v_cmd, "@p_campos", DbType.String, p_str_campos)
            End If

            Try
                v_dst_datos = v_db.ExecuteDataSet(v_cmd)
                ' Renames the result table to doc_documentoComentario for callers that look it up
                ' by name.
                v_dst_datos.Tables(0).TableName = "doc_documentoComentario"
                Return v_dst_datos.Tables(0)
            Catch ex As Exception
                ' Failures are rethrown with the method name as prefix, including a result that
                ' has no table at index 0.
                Throw New Exception("f_dttdoc_documentoComentarios : " & ex.Message)
            End Try
        End Function
        Public Shared Function f_dttListadoc_documentoComentarios(ByVal p_str_eid As String) As DataTable
            Dim v_dst_datos As DataSet = New DataSet
            Dim v_str_cadenaConexion As String = (New conexion).f_str_cadenaConexion
            Dim v_db As Database = conexion.CrearBaseDatos(v_str_cadenaConexion)
            Dim v_cmd As DbCommand

            If p_str_eid = "" Then
                v_cmd = v_db.GetSqlStringCommand("lis_doc_documentoComentarios")
            Else
                v_cmd = v_db.GetSqlStringCommand("lis_doc_documentoComentarios_m")
                v_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            v_cmd.CommandType = CommandType.StoredProcedure
            Try
                v_dst_datos = v_db.ExecuteDataSet(v_cmd)
                ' Same renaming as in f_dttdoc_documentoComentarios.
                v_dst_datos.Tables(0).TableName = "doc_documentoComentario"
                Return v_dst_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_documentoComentarios : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Fills the _aux display strings only when the procedure returns exactly one table with
        ''' exactly one row; otherwise they keep their current values. A DBNull in any of these
        ''' columns fails the string conversion and is rethrown with the method name.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim v_dst_datos As DataSet = New DataSet
            ' Runs on m_db with this object's a_int_id, so on a fresh object it asks for id 0.
            Dim v_cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_documentoComentario_aux")
            v_cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmd, "@p_id", DbType.Int32, a_int_id)
            Try
                v_dst_datos = m_db.ExecuteDataSet(v_cmd)
                ' Zero rows, several rows or a second result table leave all seven _aux strings as
                ' they were.
                If v_dst_datos.Tables.Count = 1 AndAlso v_dst_datos.Tables(0).Rows.Count = 1 Then
                    ' Values go through the implicit conversion to String. If one assignment fails
                    ' midway, the fields set before it keep their new values.
                    a_str_documento_aux = v_dst_datos.Tables(0).Rows(0).Item("documento")
                    a_str_usuario_aux = v_dst_datos.Tables(0).Rows(0).Item("usuario")
                    a_str_tarea_aux = v_dst_datos.Tables(0).Rows(0).Item("tarea")
                    a_str_documentoComentario_aux = v_dst_datos.Tables(0).Rows(0).Item("documentoComentario")
                    a_str_contacto_aux = v_dst_datos.Tables(0).Rows(0).Item("contacto")
                    a_str_usuarioOriginal_aux = v_dst_datos.Tables(0).Rows(0).Item("usuarioOriginal")
                    a_str_reporteTecnico_aux = v_dst_datos.Tables(0).Rows(0).Item("reporteTecnico")
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Lists the comments whose parent is this one (a_int_id). The _m procedure is used when
        ''' p_str_eid is not empty.
        ''' </summary>
        Public Function f_dtt_documentoComentarios(ByVal p_str_eid As String) As DataTable
            Dim v_dst_datos As DataSet = New DataSet
            Dim v_cmd As DbCommand

            If p_str_eid = "" Then
                v_cmd = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXdocumentoComentario")
            Else
                v_cmd = m_db.GetSqlStringCommand("sel_doc_documentoComentariosXdocumentoComentario_m")
                m_db.AddInParameter(v_cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            v_cmd.CommandType = CommandType.StoredProcedure
            ' This object's a_int_id is the parent key; with a_int_id 0 the procedure receives
            ' parent id 0.
            m_db.AddInParameter(v_cmd, "@p_id_documentoComentario", DbType.Int32, a_int_id)
            Try
                v_dst_datos = m_db.ExecuteDataSet(v_cmd)
                ' Renamed like the two shared list methods, so all three return a table named
                ' doc_documentoComentario.
                v_dst_datos.Tables(0).TableName = "doc_documentoComentario"
                Return v_dst_datos.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumentoComentario : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Calls the same procedure, with the same parameters, as
        ''' f_strInsertar_doc_documentoComentario_aux. Returns the v_count value as text. If the
        ''' call fails or the last table has no rows, returns the exception message instead.
        ''' </summary>
        Public Function f_strActualizar_doc_documentoComentario_aux(ByVal p_str_uid As String, ByVal p_str_documentoComentario As String, ByVal p_str_documentoComentario_codigo As String, ByVal p_str_documentoComentario_documento_documento As String, ByVal p_str_documentoComentario_documento_documento_codigo As String, ByVal p_int_documentoComentario_documento_documento_numero As Integer, ByVal p_str_documentoComentario_usuario_usuario As String, ByVal p_str_documentoComentario_usuario_usuario_codigo As String, ByVal p_str_documentoComentario_tarea_tarea As String, ByVal p_str_documentoComentario_tarea_tarea_codigo As String, ByVal p_str_documentoComentario_contacto_contacto As String, ByVal p_str_documentoComentario_contacto_contacto_codigo As String) As String
            ' None of the object's a_ fields are sent. Every value comes from the arguments, and
            ' m_db is the only instance member used.
            Dim v_dtsDatos As DataSet = New DataSet
            Dim v_str_resultado As String = ""
            Dim v_cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documentoComentario_aux")

            v_cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario", DbType.String, p_str_documentoComentario)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_codigo", DbType.String, p_str_documentoComentario_codigo)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_documento_documento", DbType.String, p_str_documentoComentario_documento_documento)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_documento_documento_codigo", DbType.String, p_str_documentoComentario_documento_documento_codigo)
            ' The document number is the single Int32 among these parameters; the other eleven are
            ' sent as strings.
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_documento_documento_numero", DbType.Int32, p_int_documentoComentario_documento_documento_numero)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_usuario_usuario", DbType.String, p_str_documentoComentario_usuario_usuario)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_usuario_usuario_codigo", DbType.String, p_str_documentoComentario_usuario_usuario_codigo)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_tarea_tarea", DbType.String, p_str_documentoComentario_tarea_tarea)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_tarea_tarea_codigo", DbType.String, p_str_documentoComentario_tarea_tarea_codigo)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_contacto_contacto", DbType.String, p_str_documentoComentario_contacto_contacto)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_contacto_contacto_codigo", DbType.String, p_str_documentoComentario_contacto_contacto_codigo)
            Try
                ' ExecuteDataSet collects every result set the procedure returns, and the read
                ' below uses the last one.
                v_dtsDatos = m_db.ExecuteDataSet(v_cmd)
                ' Only the first row of the last result set is read; earlier result sets are
                ' ignored.
                v_str_resultado = v_dtsDatos.Tables(v_dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                v_dtsDatos.Dispose()
            Catch ex As Exception
                ' A failure, including an empty last table or a missing v_count column, returns
                ' the exception text where the count would be. For example, a count of 3 comes
                ' back as "3", while a failure returns the message.
                v_str_resultado = ex.Message
            End Try
            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Same procedure, parameters and return convention as the method above.
        ''' </summary>
        Public Function f_strInsertar_doc_documentoComentario_aux(ByVal p_str_uid As String, ByVal p_str_documentoComentario As String, ByVal p_str_documentoComentario_codigo As String, ByVal p_str_documentoComentario_documento_documento As String, ByVal p_str_documentoComentario_documento_documento_codigo As String, ByVal p_int_documentoComentario_documento_documento_numero As Integer, ByVal p_str_documentoComentario_usuario_usuario As String, ByVal p_str_documentoComentario_usuario_usuario_codigo As String, ByVal p_str_documentoComentario_tarea_tarea As String, ByVal p_str_documentoComentario_tarea_tarea_codigo As String, ByVal p_str_documentoComentario_contacto_contacto As String, ByVal p_str_documentoComentario_contacto_contacto_codigo As String) As String
            Dim v_dtsDatos As DataSet = New DataSet
            Dim v_str_resultado As String = ""
            Dim v_cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_documentoComentario_aux")

            v_cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(v_cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario", DbType.String, p_str_documentoComentario)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_codigo", DbType.String, p_str_documentoComentario_codigo)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_documento_documento", DbType.String, p_str_documentoComentario_documento_documento)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_documento_documento_codigo", DbType.String, p_str_documentoComentario_documento_documento_codigo)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_documento_documento_numero", DbType.Int32, p_int_documentoComentario_documento_documento_numero)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_usuario_usuario", DbType.String, p_str_documentoComentario_usuario_usuario)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_usuario_usuario_codigo", DbType.String, p_str_documentoComentario_usuario_usuario_codigo)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_tarea_tarea", DbType.String, p_str_documentoComentario_tarea_tarea)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_tarea_tarea_codigo", DbType.String, p_str_documentoComentario_tarea_tarea_codigo)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_contacto_contacto", DbType.String, p_str_documentoComentario_contacto_contacto)
            m_db.AddInParameter(v_cmd, "@p_documentoComentario_contacto_contacto_codigo", DbType.String, p_str_documentoComentario_contacto_contacto_codigo)
            Try
                v_dtsDatos = m_db.ExecuteDataSet(v_cmd)
                ' Example: when the first row of the last result set has v_count 1, the implicit
                ' conversion makes the method return "1".
                v_str_resultado = v_dtsDatos.Tables(v_dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                v_dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try
            Return v_str_resultado
        End Function
        ''' <summary>
        ''' Field initializers run before any constructor body, so m_db is ready inside New(p_id,
        ''' ...). Because it is NonSerialized, it is Nothing on a deserialized copy, and
        ''' f_strInsertar, f_strActualizar and f_strActivar recreate it in that case.
        ''' </summary>
        <NonSerialized()> Private m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
    End Class
End Namespace
