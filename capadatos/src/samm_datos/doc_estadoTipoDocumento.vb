' Reads and writes document type state records and their related rows through SQL Server stored
' procedures, called with the Enterprise Library Database. A caller loads a record with the id
' constructor or starts from the user-id constructor, then edits the public a_ fields. It saves
' with f_strInsertar, which sends every editable field, or with f_strActualizar, which sends only
' the fields that differ from the m_ snapshot and then refreshes it. f_strActivar and the shared
' f_strActivarXID change only the active flag. Write methods return failures as message strings,
' while the lists, the lookups and the id constructor throw.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports capadatos
Namespace capadatos.samm_datos
    ''' <summary>
    ''' Serializable data-access object for one document type state. Public a_ fields hold the
    ''' values the caller edits. Private m_ fields hold the values last read or saved, and that comparison
    ''' drives partial updates. Shared methods open their own Database; instance methods use m_db.
    ''' </summary>
    <System.Serializable()> Public Class doc_estadoTipoDocumento

        ''' <summary>
        ''' Key of the record. It stays 0 until the id constructor finds a row or f_strInsertar
        ''' reads back the new id. f_strActualizar, f_strActivar, f_str_enlazarAuxiliares and every
        ''' f_dtt_ related-list method send this value, so an unsaved object queries and updates
        ''' with key 0.
        ''' </summary>
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' f_strActivar stores this flag, and f_strActualizar compares it with m_bol_active.
        ''' f_strInsertar never sends it, so a new record's active state comes from the insert
        ''' procedure.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_estadoTipoDocumento As String = ""
        Public a_str_estadoTipoDocumento_codigo As String = ""
        Public a_bol_afectaIndicador As Boolean = True
        Public a_bol_editaDocumento As Boolean = True
        Public a_int_orden As Integer = 0
        Public a_bol_puedeRegresar As Boolean = True
        ''' <summary>
        ''' The default literal includes the single quote characters. m_str_color starts with the
        ''' same literal, so f_strActualizar never sees an untouched default as a change, while
        ''' f_strInsertar sends it exactly as written.
        ''' </summary>
        Public a_str_color As String = "'FFFFFF'"
        Public a_bol_afectaInventario As Boolean = False
        ''' <summary>
        ''' Foreign key that insert always sends and update sends when changed. The matching display
        ''' text goes into a_str_tipoDocumento_aux, which f_str_enlazarAuxiliares fills from a
        ''' lookup keyed by a_int_id, not by this field.
        ''' </summary>
        Public a_int_id_tipoDocumento As Integer = 0
        ''' <summary>
        ''' Display-only text with no m_ copy. Neither insert nor update sends it, and the id
        ''' constructor does not read it; only f_str_enlazarAuxiliares sets it.
        ''' </summary>
        Public a_str_tipoDocumento_aux As String = ""
        Public a_str_descripcion As String = ""
        ''' <summary>
        ''' The two required-input flags default to False, like their m_ copies. They follow the
        ''' same change detection as the other booleans.
        ''' </summary>
        Public a_bol_observacionesObligatorio As Boolean = False
        Public a_bol_motivoObligatorio As Boolean = False


        ''' <summary>
        ''' Snapshot of the values read by the id constructor. f_strActualizar compares against it
        ''' to decide which a_ fields changed. That constructor writes these fields only for columns
        ''' that are not null; a successful update copies the a_ values into them, and a successful
        ''' insert all but active, which the insert does not send.
        ''' </summary>
        Dim m_int_id As Integer = 0
        Dim m_bol_active As Boolean = True
        Dim m_str_estadoTipoDocumento As String = ""
        Dim m_str_estadoTipoDocumento_codigo As String = ""
        Dim m_bol_afectaIndicador As Boolean = True
        Dim m_bol_editaDocumento As Boolean = True
        Dim m_int_orden As Integer = 0
        Dim m_bol_puedeRegresar As Boolean = True
        Dim m_str_color As String = "'FFFFFF'"
        Dim m_bol_afectaInventario As Boolean = False
        Dim m_int_id_tipoDocumento As Integer = 0
        Dim m_str_tipoDocumento_aux As String = ""
        Dim m_str_descripcion As String = ""
        Dim m_bol_observacionesObligatorio As Boolean = False
        Dim m_bol_motivoObligatorio As Boolean = False


        ''' <summary>
        ''' Record uid with no a_ counterpart. The id constructor sets it when the column is not
        ''' null. f_strInsertar sets it from its argument before the insert runs, so it keeps that
        ''' argument even if the insert fails. f_str_getUid reads it back.
        ''' </summary>
        Dim m_str_uid As String = ""
        ''' <summary>
        ''' Same lifecycle as m_str_uid, for eid, and f_str_getEid reads it back. The list methods
        ''' take their eid as an argument rather than reading this field.
        ''' </summary>
        Dim m_str_eid As String = ""

        Dim m_int_id_usuario_modifico As Integer = 0


        ' Shared consultas para reportes
        Public Shared Function f_str_textoEstadoTipoDocumento(ByVal p_int_idDocumento As Integer, ByVal p_int_idEstadoDocumento As Integer, ByVal p_int_idUsuario As Integer) As String
            ' Returns the first column of the first result row as text, or "" when the procedure
            ' returns no rows or a null value. Errors are rethrown as a plain Exception prefixed
            ' with the method name.
            Dim drt As New DataSet
            Dim cmd As DbCommand
            ' The method is Shared, so each call builds a new Database from a fresh connection
            ' string rather than using an instance.
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            cmd = db.GetSqlStringCommand("syn_textoEstadoTipoDocumento")
            cmd.CommandType = CommandType.StoredProcedure
            db.AddInParameter(cmd, "@p_id_documento", DbType.Int32, p_int_idDocumento)
            db.AddInParameter(cmd, "@p_id_estadoDocumento", DbType.Int32, p_int_idEstadoDocumento)
            db.AddInParameter(cmd, "@p_id_usuario", DbType.Int32, p_int_idUsuario)
            Try
                drt = db.ExecuteDataSet(cmd)
                ' The table is renamed, but only its first cell is read, so the name never reaches
                ' the caller.
                drt.Tables(0).TableName = "doc_itemDocumento"
                Dim dat_table As DataTable
                dat_table = drt.Tables(0)
                ' AndAlso stops before reading Rows(0) when the result is empty. An empty result
                ' therefore returns "" instead of raising an index error.
                If dat_table.Rows.Count > 0 AndAlso Not IsDBNull(dat_table.Rows(0).Item(0)) Then
                    ' The cell passes through the String return type, so a numeric or other value
                    ' comes back as its text form.
                    Return dat_table.Rows(0).Item(0)
                Else
                    ' A null first cell ends here as well as an empty result, and the caller
                    ' cannot tell the two cases apart.
                    Return ""
                End If
            Catch ex As Exception
                Throw New Exception("f_str_textoEstadoTipoDocumento : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Runs the procedure with the document id, a JSON payload, the user id and the eid. It
        ''' returns the first cell of the first row as text, or String.Empty when there is no row or
        ''' the cell is null. The JSON string is passed unchanged, and any error is rethrown with
        ''' the method name as prefix.
        ''' </summary>
        Public Shared Function f_str_obtenerIdEstadoDocumentoXOrdenUltimoCatalogo(ByVal p_int_idDocumento As Integer, p_str_dataObjectJSON As String, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String
            Dim dtsDatos As New DataSet
            Dim cmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            cmd = db.GetSqlStringCommand("_obtenerIdEstadoDocumentoXOrdenUltimoCatalogo")
            cmd.CommandType = CommandType.StoredProcedure
            ' Both ids widen from Integer to 64-bit parameters, unlike the 32-bit ids used
            ' elsewhere in the class. Every Integer fits, so no value is lost.
            db.AddInParameter(cmd, "@p_idDocumento", DbType.Int64, p_int_idDocumento)
            db.AddInParameter(cmd, "@p_dataObjectJSON", DbType.String, p_str_dataObjectJSON)
            db.AddInParameter(cmd, "@p_idUsuario", DbType.Int64, p_int_idUsuario)
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            Try
                dtsDatos = db.ExecuteDataSet(cmd)
                ' The null test compares the runtime type name with "System.DBNull", which has the
                ' same effect as IsDBNull above. AndAlso keeps Rows(0) from being read on an empty
                ' table.
                If dtsDatos.Tables(0).Rows.Count > 0 AndAlso dtsDatos.Tables(0).Rows(0).Item(0).GetType().ToString() <> "System.DBNull" Then
                    Return dtsDatos.Tables(0).Rows(0).Item(0)
                Else
                    Return String.Empty
                End If
            Catch ex As Exception
                Throw New Exception("f_str_obtenerIdEstadoDocumentoXOrdenUltimoCatalogo: " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Returns m_str_uid. For an object built with only a user id, this is "" until
        ''' f_strInsertar runs; otherwise it is the loaded or inserted value.
        ''' </summary>
        Public Function f_str_getUid() As String
            Return Me.m_str_uid
        End Function

        ''' <summary>
        ''' Returns m_str_eid under the same rules as f_str_getUid.
        ''' </summary>
        Public Function f_str_getEid() As String
            Return Me.m_str_eid
        End Function

        ''' <summary>
        ''' Returns the user id passed to the constructor, which every instance write sends as the
        ''' modifying user.
        ''' </summary>
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return Me.m_int_id_usuario_modifico
        End Function
        ' ****************************************************************************************
        '   CONSTRUCTOR de la clase. Coloca los valores 
        ' por defecto en los argumentos de salida
        ' ****************************************************************************************
        <NonSerialized()> Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())


        ''' <summary>
        ''' Starts a new, unsaved record: every a_ field equals its m_ copy, a_int_id is 0, and the
        ''' field initializer has already created m_db. Callers fill the a_ fields and then call
        ''' f_strInsertar. Calling f_strActualizar instead targets key 0.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads the record with key p_id and reads only the first row returned. If the procedure
        ''' returns no row, nothing is copied and no error is raised. a_int_id then stays 0 even
        ''' though p_id was given, so callers that need the record should check a_int_id afterwards.
        ''' a_str_tipoDocumento_aux is not loaded here.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, p_int_idUsuarioModifico As Integer)
            Dim v_drd_datos As SqlDataReader = Nothing

            ' 
            ' Obtiene un registro en la base de datos
            '
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_estadoTipoDocumento")
            cmd.CommandType = CommandType.StoredProcedure
            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
            Try

                ' Reading Item by column name throws when the result lacks that column, so every
                ' column read below must be present. Such an error goes to the Catch and is
                ' rethrown.
                v_drd_datos = m_db.ExecuteReader(cmd)
                If v_drd_datos.Read Then
                    ' Each column is copied only when not null. A null column leaves both the a_
                    ' field and its m_ copy at the declared default, so the pair still matches for
                    ' change detection.
                    If (v_drd_datos.Item("id").GetType().ToString() <> "System.DBNull") Then
                        Me.a_int_id = v_drd_datos("id")
                        Me.m_int_id = Me.a_int_id
                    End If
                    If (v_drd_datos.Item("uid").GetType().ToString() <> "System.DBNull") Then
                        ' uid and eid have no public counterpart and go only into the private
                        ' fields that the getters return.
                        Me.m_str_uid = v_drd_datos.Item("uid")
                    End If
                    If (v_drd_datos.Item("eid").GetType().ToString() <> "System.DBNull") Then
                        Me.m_str_eid = v_drd_datos.Item("eid")
                    End If
                    If (v_drd_datos.Item("active").GetType().ToString() <> "System.DBNull") Then
                        ' CType converts the stored value to Boolean. A bit column already arrives
                        ' as Boolean, and a numeric value converts with zero as False.
                        Me.a_bol_active = CType(v_drd_datos("active"), Boolean)
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    If (v_drd_datos.Item("estadoTipoDocumento").GetType().ToString() <> "System.DBNull") Then
                        Me.a_str_estadoTipoDocumento = v_drd_datos("estadoTipoDocumento")
                        Me.m_str_estadoTipoDocumento = Me.a_str_estadoTipoDocumento
                    End If
                    If (v_drd_datos.Item("estadoTipoDocumento_codigo").GetType().ToString() <> "System.DBNull") Then
                        Me.a_str_estadoTipoDocumento_codigo = v_drd_datos("estadoTipoDocumento_codigo")
                        Me.m_str_estadoTipoDocumento_codigo = Me.a_str_estadoTipoDocumento_codigo
                    End If
                    If (v_drd_datos.Item("afectaIndicador").GetType().ToString() <> "System.DBNull") Then
                        Me.a_bol_afectaIndicador = CType(v_drd_datos("afectaIndicador"), Boolean)
                        Me.m_bol_afectaIndicador = Me.a_bol_afectaIndicador
                    End If
                    If (v_drd_datos.Item("editaDocumento").GetType().ToString() <> "System.DBNull") Then
                        Me.a_bol_editaDocumento = CType(v_drd_datos("editaDocumento"), Boolean)
                        Me.m_bol_editaDocumento = Me.a_bol_editaDocumento
                    End If
                    If (v_drd_datos.Item("orden").GetType().ToString() <> "System.DBNull") Then
                        ' orden, and id_tipoDocumento below, go through CType to Integer. A stored
                        ' value outside the Integer range makes the conversion fail, and the
                        ' constructor throws.
                        Me.a_int_orden = CType(v_drd_datos("orden"), Integer)
                        Me.m_int_orden = Me.a_int_orden
                    End If
                    If (v_drd_datos.Item("puedeRegresar").GetType().ToString() <> "System.DBNull") Then
                        Me.a_bol_puedeRegresar = CType(v_drd_datos("puedeRegresar"), Boolean)
                        Me.m_bol_puedeRegresar = Me.a_bol_puedeRegresar
                    End If
                    If (v_drd_datos.Item("color").GetType().ToString() <> "System.DBNull") Then
                        Me.a_str_color = v_drd_datos("color")
                        Me.m_str_color = Me.a_str_color
                    End If
                    If (v_drd_datos.Item("afectaInventario").GetType().ToString() <> "System.DBNull") Then
                        Me.a_bol_afectaInventario = CType(v_drd_datos("afectaInventario"), Boolean)
                        Me.m_bol_afectaInventario = Me.a_bol_afectaInventario
                    End If
                    If (v_drd_datos.Item("id_tipoDocumento").GetType().ToString() <> "System.DBNull") Then
                        Me.a_int_id_tipoDocumento = CType(v_drd_datos("id_tipoDocumento"), Integer)
                        Me.m_int_id_tipoDocumento = Me.a_int_id_tipoDocumento
                    End If
                    If (v_drd_datos.Item("descripcion").GetType().ToString() <> "System.DBNull") Then
                        Me.a_str_descripcion = v_drd_datos("descripcion")
                        Me.m_str_descripcion = Me.a_str_descripcion
                    End If
                    If (v_drd_datos.Item("observacionesObligatorio").GetType().ToString() <> "System.DBNull") Then
                        Me.a_bol_observacionesObligatorio = CType(v_drd_datos("observacionesObligatorio"), Boolean)
                        Me.m_bol_observacionesObligatorio = Me.a_bol_observacionesObligatorio
                    End If
                    If (v_drd_datos.Item("motivoObligatorio").GetType().ToString() <> "System.DBNull") Then
                        Me.a_bol_motivoObligatorio = CType(v_drd_datos("motivoObligatorio"), Boolean)
                        Me.m_bol_motivoObligatorio = Me.a_bol_motivoObligatorio
                    End If
                End If

            Catch exc As Exception
                ' The reader is closed here before the new exception is thrown. The Finally block
                ' still runs but checks IsClosed, so the reader is not closed twice.
                If Not v_drd_datos Is Nothing Then
                    If Not v_drd_datos.IsClosed() Then
                        v_drd_datos.Close()
                    End If
                End If
                ' The message starts with the runtime type name and "- New". Only the original
                ' message text is carried over.
                Throw New Exception(Me.GetType().Name & "- New   : " & exc.Message)
            Finally
                If Not v_drd_datos Is Nothing Then
                    If Not v_drd_datos.IsClosed() Then
                        v_drd_datos.Close()
                    End If
                End If
            End Try
        End Sub
        '  Fin del método Constructor

        ' ****************************************************************************************
        '   Actualizar
        ' ****************************************************************************************
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Writes this record's changed fields through upd_doc_estadoTipoDocumento. It returns
            ' "" on success or the exception message on failure, and does not throw for database
            ' errors. The result depends only on whether the command throws, so an update that
            ' matches no row still returns "" and refreshes the snapshot. Pass p_trn to enlist the
            ' command in a caller's transaction.
            Dim v_int_filasafectadas As Integer
            Dim v_str_resultado As String = ""

            '
            ' Actualiza un registro en la base de datos
            '
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_doc_estadoTipoDocumento")
            cmd.CommandType = CommandType.StoredProcedure
            ' The row is found by a_int_id, not m_int_id, so assigning a_int_id before the call
            ' targets whatever row has that key.
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            ' Only fields whose a_ value differs from the m_ value captured at load are sent, so
            ' columns the caller did not change are never passed to the procedure. An object built
            ' with only a user id sends just @p_id and @p_id_usuario_Modifico unless fields were
            ' assigned. The m_ copies are refreshed after a successful call, so calling again
            ' sends only the fields changed since then.
            If Me.a_bol_active <> Me.m_bol_active Then
                m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            ' String fields use VB's <> operator, under which Nothing and "" are equal. Setting a
            ' field that was loaded as an empty string to Nothing therefore sends nothing for it.
            If Me.a_str_estadoTipoDocumento <> Me.m_str_estadoTipoDocumento Then
                m_db.AddInParameter(cmd, "@p_estadoTipoDocumento", DbType.String, Me.a_str_estadoTipoDocumento)
            End If
            If Me.a_str_estadoTipoDocumento_codigo <> Me.m_str_estadoTipoDocumento_codigo Then
                m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_codigo", DbType.String, Me.a_str_estadoTipoDocumento_codigo)
            End If
            If Me.a_bol_afectaIndicador <> Me.m_bol_afectaIndicador Then
                m_db.AddInParameter(cmd, "@p_afectaIndicador", DbType.Boolean, Me.a_bol_afectaIndicador)
            End If
            If Me.a_bol_editaDocumento <> Me.m_bol_editaDocumento Then
                m_db.AddInParameter(cmd, "@p_editaDocumento", DbType.Boolean, Me.a_bol_editaDocumento)
            End If
            ' Example: a record loaded with orden 3 and set to 5 sends @p_orden 5. Setting it back
            ' to 3 before the call sends nothing for orden, because it again equals m_int_orden.
            If Me.a_int_orden <> Me.m_int_orden Then
                m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, Me.a_int_orden)
            End If
            If Me.a_bol_puedeRegresar <> Me.m_bol_puedeRegresar Then
                m_db.AddInParameter(cmd, "@p_puedeRegresar", DbType.Boolean, Me.a_bol_puedeRegresar)
            End If
            If Me.a_str_color <> Me.m_str_color Then
                m_db.AddInParameter(cmd, "@p_color", DbType.String, Me.a_str_color)
            End If
            If Me.a_bol_afectaInventario <> Me.m_bol_afectaInventario Then
                m_db.AddInParameter(cmd, "@p_afectaInventario", DbType.Boolean, Me.a_bol_afectaInventario)
            End If
            If Me.a_int_id_tipoDocumento <> Me.m_int_id_tipoDocumento Then
                m_db.AddInParameter(cmd, "@p_id_tipoDocumento", DbType.Int32, Me.a_int_id_tipoDocumento)
            End If
            If Me.a_str_descripcion <> Me.m_str_descripcion Then
                m_db.AddInParameter(cmd, "@p_descripcion", DbType.String, Me.a_str_descripcion)
            End If
            If Me.a_bol_observacionesObligatorio <> Me.m_bol_observacionesObligatorio Then
                m_db.AddInParameter(cmd, "@p_observacionesObligatorio", DbType.Boolean, Me.a_bol_observacionesObligatorio)
            End If
            If Me.a_bol_motivoObligatorio <> Me.m_bol_motivoObligatorio Then
                m_db.AddInParameter(cmd, "@p_motivoObligatorio", DbType.Boolean, Me.a_bol_motivoObligatorio)
            End If
            ' The modifying user is sent on every call, even when no field changed.
            m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
            Try
                ' With p_trn, the command runs on the transaction's connection, and committing or
                ' rolling back stays with the caller. Without it, the Database opens and closes
                ' its own connection for this single call.
                If (p_trn IsNot Nothing) Then
                    v_int_filasafectadas = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    v_int_filasafectadas = m_db.ExecuteNonQuery(cmd)
                End If
                ' The snapshot is refreshed as soon as the command returns, before any caller
                ' transaction is committed. p_refrescarCopias skips the active flag, so the next
                ' line copies it.
                p_refrescarCopias()
                Me.m_bol_active = Me.a_bol_active
            Catch ex As Exception
                ' On failure the m_ copies stay as they were, so a retry sends the same set of
                ' changed fields.
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método Actualizar

        Private Sub p_refrescarCopias()
            ' Copies the a_ values into the m_ snapshot after a successful insert or update, so
            ' the next f_strActualizar compares against what was just written. The active flag is
            ' left out because f_strInsertar does not send it; f_strActualizar copies it itself.
            ' uid, eid and a_str_tipoDocumento_aux have no a_ and m_ pair and are not touched.
            Me.m_int_id = Me.a_int_id
            Me.m_str_estadoTipoDocumento = Me.a_str_estadoTipoDocumento
            Me.m_str_estadoTipoDocumento_codigo = Me.a_str_estadoTipoDocumento_codigo
            Me.m_bol_afectaIndicador = Me.a_bol_afectaIndicador
            Me.m_bol_editaDocumento = Me.a_bol_editaDocumento
            Me.m_int_orden = Me.a_int_orden
            Me.m_bol_puedeRegresar = Me.a_bol_puedeRegresar
            Me.m_str_color = Me.a_str_color
            Me.m_bol_afectaInventario = Me.a_bol_afectaInventario
            Me.m_int_id_tipoDocumento = Me.a_int_id_tipoDocumento
            Me.m_str_descripcion = Me.a_str_descripcion
            Me.m_bol_observacionesObligatorio = Me.a_bol_observacionesObligatorio
            Me.m_bol_motivoObligatorio = Me.a_bol_motivoObligatorio
        End Sub

        ' ****************************************************************************************
        '   Insertar
        ' ****************************************************************************************
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' m_db is marked NonSerialized, so an instance restored from serialization has Nothing
            ' here. This method, f_strActualizar, f_strActivar and the f_dtt_ related-list methods
            ' rebuild it before use; the other instance methods use m_db as it is.
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            ' Creates the record through ins_doc_estadoTipoDocumento, with the given uid and eid.
            ' It returns "" on success, or "No se insertó el registro" when the procedure returns
            ' no row. On an exception it returns the message instead of throwing.
            Dim v_drd_datos As SqlDataReader = Nothing
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento")
            Dim v_str_resultado As String = ""
            ' uid and eid are stored before the insert runs, so they keep the passed values even
            ' when the insert fails.
            Me.m_str_eid = p_str_eid
            Me.m_str_uid = p_str_uid
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, Me.m_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, Me.m_str_eid)
            ' Every editable field is sent from its a_ value, whether or not it changed. The m_
            ' snapshot is not consulted.
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento", DbType.String, Me.a_str_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_codigo", DbType.String, Me.a_str_estadoTipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_afectaIndicador", DbType.Boolean, Me.a_bol_afectaIndicador)
            m_db.AddInParameter(cmd, "@p_editaDocumento", DbType.Boolean, Me.a_bol_editaDocumento)
            m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, Me.a_int_orden)
            m_db.AddInParameter(cmd, "@p_puedeRegresar", DbType.Boolean, Me.a_bol_puedeRegresar)
            m_db.AddInParameter(cmd, "@p_color", DbType.String, Me.a_str_color)
            m_db.AddInParameter(cmd, "@p_afectaInventario", DbType.Boolean, Me.a_bol_afectaInventario)
            m_db.AddInParameter(cmd, "@p_id_tipoDocumento", DbType.Int32, Me.a_int_id_tipoDocumento)
            m_db.AddInParameter(cmd, "@p_descripcion", DbType.String, Me.a_str_descripcion)
            m_db.AddInParameter(cmd, "@p_observacionesObligatorio", DbType.Boolean, Me.a_bol_observacionesObligatorio)
            m_db.AddInParameter(cmd, "@p_motivoObligatorio", DbType.Boolean, Me.a_bol_motivoObligatorio)

            ' The same user id is sent as both creator and modifier.
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
            Try
                If (p_trn IsNot Nothing) Then
                    ' A reader is used rather than ExecuteNonQuery because the new id comes back
                    ' as a result row.
                    v_drd_datos = m_db.ExecuteReader(cmd, p_trn)
                Else
                    v_drd_datos = m_db.ExecuteReader(cmd)
                End If
                ' The new id is read from column "id" of the first returned row. With no row, the
                ' method reports "No se insertó el registro" and a_int_id keeps its previous
                ' value. On success the m_ snapshot is refreshed with the values sent (active is not
                ' sent), so a later f_strActualizar on this object compares against them.
                If (v_drd_datos.Read) Then
                    ' The id cell is converted to Integer on assignment. a_int_id must be set
                    ' before p_refrescarCopias so that m_int_id receives the new key.
                    Me.a_int_id = v_drd_datos("id")
                    p_refrescarCopias()
                Else
                    v_str_resultado = "No se insertó el registro"
                End If

            Catch ex As Exception
                v_str_resultado = ex.Message
            Finally
                ' The Finally block closes the reader on every path, including the no-row and
                ' error paths.
                If Not v_drd_datos Is Nothing Then
                    If Not v_drd_datos.IsClosed Then
                        v_drd_datos.Close()
                    End If
                End If
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método Insertar

        ' ****************************************************************************************
        '   Activar
        ' ****************************************************************************************
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim v_int_filasafectadas As Integer
            Dim v_str_resultado As String = ""

            ' 
            ' Actualiza un registro en la base de datos
            '
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_doc_estadoTipoDocumento")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
            Try
                If (p_trn IsNot Nothing) Then
                    v_int_filasafectadas = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    v_int_filasafectadas = m_db.ExecuteNonQuery(cmd)
                End If

            Catch ex As Exception
                v_str_resultado = Me.GetType().Name & " - f_strActivar : " & ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método Activar

        ' ****************************************************************************************
        '   Activar
        ' ****************************************************************************************
        Public Overloads Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim v_int_filasafectadas As Integer
            Dim v_str_resultado As String = ""
            Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            ' 
            ' Actualiza un registro en la base de datos
            '
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_doc_estadoTipoDocumento")
            cmd.CommandType = CommandType.StoredProcedure
            ' The id string is converted before the Try block. Text that is not a whole number
            ' therefore raises a conversion error to the caller instead of being returned as a
            ' message.
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, CType(p_int_id, Integer))
            ' Only the exact string "0" stores False. Any other text stores True, including "",
            ' "false", "1" and "00"; for example, "0" deactivates and "00" activates.
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If (p_trn IsNot Nothing) Then
                    v_int_filasafectadas = m_db.ExecuteNonQuery(cmd, p_trn)
                Else
                    v_int_filasafectadas = m_db.ExecuteNonQuery(cmd)
                End If

            Catch ex As Exception
                ' The message here starts with " - " and the method name, without the type name
                ' that f_strActivar adds.
                v_str_resultado = " - f_strActivarXID : " & ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método Activar

        ' ****************************************************************************************
        '   lista las doc_estadoTipoDocumentos que están almacenadas en la base de datos en un dataset 
        ' ****************************************************************************************
        Public Shared Overloads Function f_dttdoc_estadoTipoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("sel_doc_estadoTipoDocumentos")
            Else
                cmd = db.GetSqlStringCommand("sel_doc_estadoTipoDocumentos_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            ' Filter, order and column list are added only when not empty, so the procedure's own
            ' parameter defaults apply to any that are omitted. The strings are passed unchanged;
            ' the procedure decides how to apply them.
            If p_str_filtro <> "" Then
                db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                drt = db.ExecuteDataSet(cmd)
                ' Only the first table is returned, under the name doc_estadoTipoDocumento; any
                ' further result sets are dropped.
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttdoc_estadoTipoDocumentos : " & ex.Message)
            End Try
        End Function
        '  Fin del método f_dttdoc_estadoTipoDocumentos 

        ' ****************************************************************************************
        '   lista las doc_estadoTipoDocumentos que están almacenadas en la base de datos en un dataset 
        ' ****************************************************************************************
        Public Shared Overloads Function f_dttListadoc_estadoTipoDocumentos(ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                cmd = db.GetSqlStringCommand("lis_doc_estadoTipoDocumentos")
            Else
                cmd = db.GetSqlStringCommand("lis_doc_estadoTipoDocumentos_m")
                db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            Try
                drt = db.ExecuteDataSet(cmd)
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_estadoTipoDocumentos : " & ex.Message)
            End Try
        End Function

        ' ****************************************************************************************
        '   Transforma las llaves foráneas en sus respectivos valores
        '   y los coloca en los atributos auxiliares
        ' ****************************************************************************************
        Public Sub f_str_enlazarAuxiliares()
            Dim dtsDatos As New DataSet
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_estadoTipoDocumento_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, Me.a_int_id)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)

                If dtsDatos.Tables.Count = 1 AndAlso dtsDatos.Tables(0).Rows.Count = 1 Then
                    ' Assigning a null cell to the String field raises a conversion error, which
                    ' the Catch rethrows.
                    Me.a_str_tipoDocumento_aux = dtsDatos.Tables(0).Rows(0).Item("tipoDocumento")
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub
        '  Fin del método f_str_enlazarAuxiliares

        ' ****************************************************************************************
        '   Método que retorna la información de motivoestado asociadas  
        ' ****************************************************************************************
        Public Function f_dtt_motivoestados(ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_doc_motivoestadosXestadoTipoDocumento")
            Else
                cmd = m_db.GetSqlStringCommand("sel_doc_motivoestadosXestadoTipoDocumento_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            ' An unsaved object sends 0 here.
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id)
            Try
                drt = m_db.ExecuteDataSet(cmd)
                ' The table is named doc_estadoTipoDocumento even though its rows come from the
                ' related query; every related-list method uses this same name.
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttmotivoestado : " & ex.Message)
            End Try
        End Function
        '  Fin del método  f_dtt_motivoestados 


        ' ****************************************************************************************
        '   Método que retorna la información de estado_perfiles asociadas  
        ' ****************************************************************************************
        Public Function f_dtt_estadoTipoDocumento_perfiles(ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            ' The eid check picks the procedure before any parameter is added. Parameters are
            ' bound by name, so adding @p_eid ahead of the key does not matter to the procedure.
            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_doc_estadoTipoDocumento_perfilesXestadoTipoDocumento")
            Else
                cmd = m_db.GetSqlStringCommand("sel_doc_estadoTipoDocumento_perfilesXestadoTipoDocumento_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id)
            Try
                drt = m_db.ExecuteDataSet(cmd)
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttestadoTipoDocumento_perfil : " & ex.Message)
            End Try
        End Function
        '  Fin del método  f_dtt_estadoTipoDocumento_perfiles 

        ' ****************************************************************************************
        '   Método que retorna la información de syn_puntoIntegracion_estadoTipoDocumentos asociadas  
        ' ****************************************************************************************
        Public Function f_dtt_puntoIntegracion_estadoTipoDocumentos(ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_syn_puntoIntegracion_estadoTipoDocumentosXestadoTipoDocumento")
            Else
                cmd = m_db.GetSqlStringCommand("sel_syn_puntoIntegracion_estadoTipoDocumentosXestadoTipoDocumento_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id)
            Try
                drt = m_db.ExecuteDataSet(cmd)
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttpuntoIntegracion_estadoTipoDocumento : " & ex.Message)
            End Try
        End Function
        '  Fin del método  f_dtt_puntoIntegracion_estadoTipoDocumentos 

        ' ****************************************************************************************
        '   Método que retorna la información de doc_cumentosPadreAsociares asociadas  
        ' ****************************************************************************************
        Public Function f_dtt_cumentosPadreAsociares(ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_esXestadoTipoDocumento")
            Else
                cmd = m_db.GetSqlStringCommand("sel_esXestadoTipoDocumento_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id)
            Try
                drt = m_db.ExecuteDataSet(cmd)
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttcumentosPadreAsociar : " & ex.Message)
            End Try
        End Function
        '  Fin del método  f_dtt_cumentosPadreAsociares 

        ' ****************************************************************************************
        '   Método que retorna la información de estado_subtipoDocumentos asociadas  
        ' ****************************************************************************************
        Public Function f_dtt_estadoTipoDocumento_subtipoDocumentos(ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_doc_estadoTipoDocumento_subtipoDocumentosXestadoTipoDocumento")
            Else
                cmd = m_db.GetSqlStringCommand("sel_doc_estadoTipoDocumento_subtipoDocumentosXestadoTipoDocumento_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id)
            Try
                drt = m_db.ExecuteDataSet(cmd)
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttestadoTipoDocumento_subtipoDocumento : " & ex.Message)
            End Try
        End Function
        '  Fin del método  f_dtt_estadoTipoDocumento_subtipoDocumentos 

        ' ****************************************************************************************
        '   Método que retorna la información de gastos asociadas  
        ' ****************************************************************************************
        Public Function f_dtt_gastos(ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_gas_gastosXestadoTipoDocumento")
            Else
                cmd = m_db.GetSqlStringCommand("sel_gas_gastosXestadoTipoDocumento_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id)
            Try
                drt = m_db.ExecuteDataSet(cmd)
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttgasto : " & ex.Message)
            End Try
        End Function
        '  Fin del método  f_dtt_gastos 

        ' ****************************************************************************************
        '   Método que retorna la información de documento_estadoTipoDocumentos asociadas  
        ' ****************************************************************************************
        Public Function f_dtt_documento_estadoTipoDocumentos(ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_doc_documento_estadoTipoDocumentosXestadoTipoDocumento")
            Else
                cmd = m_db.GetSqlStringCommand("sel_doc_documento_estadoTipoDocumentosXestadoTipoDocumento_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id)
            Try
                drt = m_db.ExecuteDataSet(cmd)
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumento_estadoTipoDocumento : " & ex.Message)
            End Try
        End Function
        '  Fin del método  f_dtt_documento_estadoTipoDocumentos 

        ' ****************************************************************************************
        '   Método que retorna la información de documentos asociadas  
        ' ****************************************************************************************
        Public Function f_dtt_documentos(ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_doc_documentosXestadoTipoDocumento")
            Else
                cmd = m_db.GetSqlStringCommand("sel_doc_documentosXestadoTipoDocumento_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id)
            Try
                drt = m_db.ExecuteDataSet(cmd)
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttdocumento : " & ex.Message)
            End Try
        End Function
        '  Fin del método  f_dtt_documentos 

        ' ****************************************************************************************
        '   Método que retorna la información de envioCorreos asociadas  
        ' ****************************************************************************************
        Public Function f_dtt_envioCorreos(ByVal p_str_eid As String) As DataTable
            Dim drt As New DataSet
            Dim cmd As DbCommand
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            End If
            If p_str_eid = "" Then
                cmd = m_db.GetSqlStringCommand("sel_gen_envioCorreosXestadoTipoDocumento")
            Else
                cmd = m_db.GetSqlStringCommand("sel_gen_envioCorreosXestadoTipoDocumento_m")
                m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            End If
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, Me.a_int_id)
            Try
                drt = m_db.ExecuteDataSet(cmd)
                drt.Tables(0).TableName = "doc_estadoTipoDocumento"
                Return drt.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType().Name & " - f_dttenvioCorreo : " & ex.Message)
            End Try
        End Function
        '  Fin del método  f_dtt_envioCorreos 


        ' ****************************************************************************************
        '   Actualiza la tabla de auxiliares para optimizar el SQL  
        ' ****************************************************************************************
        Public Function f_strActualizar_doc_estadoTipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_tipoDocumento_tipoDocumento As String, ByVal p_str_estadoTipoDocumento_tipoDocumento_tipoDocumento_codigo As String) As String
            Dim dtsDatos As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_tipoDocumento_tipoDocumento", DbType.String, p_str_estadoTipoDocumento_tipoDocumento_tipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_tipoDocumento_tipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_tipoDocumento_tipoDocumento_codigo)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)
                ' The count comes from the first row of the last result table; with two tables,
                ' that is Tables(1).Rows(0). With no table the index is -1, and with no row
                ' Rows(0) fails. Either error's message is then returned in place of a count.
                v_str_resultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                ' The DataSet is disposed only on this success path.
                dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método f_strActualizar_doc_estadoTipoDocumento_aux

        ' ****************************************************************************************
        '   Actualiza la tabla de auxiliares para optimizar el SQL  
        ' ****************************************************************************************
        Public Function f_strInsertar_doc_estadoTipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_tipoDocumento_tipoDocumento As String, ByVal p_str_estadoTipoDocumento_tipoDocumento_tipoDocumento_codigo As String) As String
            Dim dtsDatos As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_tipoDocumento_tipoDocumento", DbType.String, p_str_estadoTipoDocumento_tipoDocumento_tipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_tipoDocumento_tipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_tipoDocumento_tipoDocumento_codigo)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)
                ' As in the update form, the returned string is either the v_count value or an
                ' error message. The two can be told apart only by content.
                v_str_resultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método f_strInsertar_doc_estadoTipoDocumento_aux


        ' ****************************************************************************************
        '   Actualiza la tabla de estado_perfiles
        ' ****************************************************************************************
        Public Function f_strActualizar_doc_estadoTipoDocumento_perfil(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_estadoTipoDocumento_perfil As String, ByVal p_int_id_estadoTipoDocumento As Integer, ByVal p_int_id_perfil As Integer) As String
            Dim dtsDatos As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_perfil")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            ' The creation date travels as a string parameter, so its format is whatever the
            ' caller passes and the procedure accepts.
            m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_perfil", DbType.String, p_str_estadoTipoDocumento_perfil)
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, p_int_id_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_id_perfil", DbType.Int32, p_int_id_perfil)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)
                ' Reads v_count the same way as the aux methods: from the first row of the last
                ' table.
                v_str_resultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método f_strActualizar_doc_estadoTipoDocumento_perfil

        ' ****************************************************************************************
        '   Actualiza la tabla de estado_perfiles
        ' ****************************************************************************************
        Public Function f_strInsertar_doc_estadoTipoDocumento_perfil(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_estadoTipoDocumento_perfil As String, ByVal p_int_id_estadoTipoDocumento As Integer, ByVal p_int_id_perfil As Integer) As String
            Dim dtsDatos As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_perfil")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_perfil", DbType.String, p_str_estadoTipoDocumento_perfil)
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, p_int_id_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_id_perfil", DbType.Int32, p_int_id_perfil)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)
                v_str_resultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método f_strInsertar_doc_estadoTipoDocumento_perfil

        ' ****************************************************************************************
        '   Actualiza la tabla de estado_perfiles para optimizar el SQL  
        ' ****************************************************************************************
        Public Function f_strActualizar_doc_estadoTipoDocumento_perfil_aux(ByVal p_str_uid As String, ByVal p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_perfil_perfil_perfil As String, ByVal p_str_estadoTipoDocumento_perfil_perfil_perfil_codigo As String) As String
            Dim dtsDatos As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_perfil_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_perfil_perfil_perfil", DbType.String, p_str_estadoTipoDocumento_perfil_perfil_perfil)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_perfil_perfil_perfil_codigo", DbType.String, p_str_estadoTipoDocumento_perfil_perfil_perfil_codigo)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)
                v_str_resultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método f_strActualizar_doc_estadoTipoDocumento_perfil_aux

        ' ****************************************************************************************
        '   Actualiza la tabla de estado_perfiles para optimizar el SQL  
        ' ****************************************************************************************
        Public Function f_strInsertar_doc_estadoTipoDocumento_perfil_aux(ByVal p_str_uid As String, ByVal p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_perfil_perfil_perfil As String, ByVal p_str_estadoTipoDocumento_perfil_perfil_perfil_codigo As String) As String
            Dim dtsDatos As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_perfil_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_perfil_estadoTipoDocumento_estadoTipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_perfil_perfil_perfil", DbType.String, p_str_estadoTipoDocumento_perfil_perfil_perfil)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_perfil_perfil_perfil_codigo", DbType.String, p_str_estadoTipoDocumento_perfil_perfil_perfil_codigo)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)
                v_str_resultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método f_strInsertar_doc_estadoTipoDocumento_perfil_aux

        ' ****************************************************************************************
        '   Actualiza la tabla de estado_subtipoDocumentos
        ' ****************************************************************************************
        Public Function f_strActualizar_doc_estadoTipoDocumento_subtipoDocumento(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento As String, ByVal p_int_id_estadoTipoDocumento As Integer, ByVal p_int_id_subtipoDocumento As Integer, ByVal p_int_id_estadoTipoDocumento_destino As Integer, ByVal p_str_sp_ejecucionfinal As String) As String
            Dim dtsDatos As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_subtipoDocumento")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento)
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, p_int_id_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, p_int_id_subtipoDocumento)
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento_destino", DbType.Int32, p_int_id_estadoTipoDocumento_destino)
            ' The procedure name is sent as plain text, and this class never runs it.
            m_db.AddInParameter(cmd, "@p_sp_ejecucionfinal", DbType.String, p_str_sp_ejecucionfinal)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)
                v_str_resultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método f_strActualizar_doc_estadoTipoDocumento_subtipoDocumento

        ' ****************************************************************************************
        '   Actualiza la tabla de estado_subtipoDocumentos
        ' ****************************************************************************************
        Public Function f_strInsertar_doc_estadoTipoDocumento_subtipoDocumento(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento As String, ByVal p_int_id_estadoTipoDocumento As Integer, ByVal p_int_id_subtipoDocumento As Integer, ByVal p_int_id_estadoTipoDocumento_destino As Integer, ByVal p_str_sp_ejecucionfinal As String) As String
            Dim dtsDatos As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_subtipoDocumento")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento)
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, p_int_id_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, p_int_id_subtipoDocumento)
            m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento_destino", DbType.Int32, p_int_id_estadoTipoDocumento_destino)
            m_db.AddInParameter(cmd, "@p_sp_ejecucionfinal", DbType.String, p_str_sp_ejecucionfinal)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)
                v_str_resultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método f_strInsertar_doc_estadoTipoDocumento_subtipoDocumento

        ' ****************************************************************************************
        '   Actualiza la tabla de estado_subtipoDocumentos para optimizar el SQL  
        ' ****************************************************************************************
        Public Function f_strActualizar_doc_estadoTipoDocumento_subtipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo As String) As String
            Dim dtsDatos As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_subtipoDocumento_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)
                ' The result is read the same way as in the other aux methods.
                v_str_resultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método f_strActualizar_doc_estadoTipoDocumento_subtipoDocumento_aux

        ' ****************************************************************************************
        '   Actualiza la tabla de estado_subtipoDocumentos para optimizar el SQL  
        ' ****************************************************************************************
        Public Function f_strInsertar_doc_estadoTipoDocumento_subtipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento As String, ByVal p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo As String) As String
            Dim dtsDatos As New DataSet
            Dim v_str_resultado As String = ""
            Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estadoTipoDocumento_subtipoDocumento_aux")
            cmd.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_estadoTipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_subtipoDocumento_subtipoDocumento_codigo)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento)
            m_db.AddInParameter(cmd, "@p_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo", DbType.String, p_str_estadoTipoDocumento_subtipoDocumento_estadoTipoDocumento_destino_estadoTipoDocumento_codigo)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmd)
                v_str_resultado = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0).Item("v_count")
                dtsDatos.Dispose()
            Catch ex As Exception
                v_str_resultado = ex.Message
            End Try

            Return v_str_resultado
        End Function
        '  Fin del método f_strInsertar_doc_estadoTipoDocumento_subtipoDocumento_aux


        ' Fin del Shared 
        ' ************************************************************************************************
    End Class
End Namespace
