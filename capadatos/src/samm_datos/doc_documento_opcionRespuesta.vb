' Reads and writes one record linking a documento to an opcionRespuesta and a pregunta, entirely
' through named stored procedures run with the Enterprise Library Database object that conexion
' builds. Callers edit the public a_ fields. The id constructor fills both those fields and the
' private m_ copies, and f_strActualizar compares the two so that it sends only changed columns.
' Instance write methods report failure by returning the error text, where an empty string means
' success, and take an optional transaction; the constructor, the listing methods and
' f_str_enlazarAuxiliares throw instead. The two f_str_actualizarX methods reuse the same instance
' as a cursor, rewriting a_int_id, a_bol_active and the foreign keys between calls to f_strActivar
' and f_strInsertar inside one transaction.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Web
Namespace capadatos.samm_datos
<Serializable()> _
Public Class doc_documento_opcionRespuesta

    ''' <summary>
    ''' Current values that callers read and set, and that the write methods send. The _aux strings
    ''' are filled only by f_str_enlazarAuxiliares and are never written back.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_documento_opcionRespuesta As String = ""
    Public a_int_id_documento As Integer = 0
    Public a_str_documento_aux As String = ""
    Public a_int_id_opcionRespuesta As Integer = 0
    Public a_str_opcionRespuesta_aux As String = ""
    Public a_int_id_pregunta As Integer = 0
    Public a_str_pregunta_aux As String = ""

    ''' <summary>
    ''' Snapshot of the values as loaded by the id constructor. f_strActualizar sends a column only
    ''' when its a_ field differs from this copy. Nothing here refreshes the snapshot after an
    ''' update, so a second call resends the same changes.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documento_opcionRespuesta As String = ""
    Private m_int_id_documento As Integer = 0
    Private m_str_documento_aux As String = ""
    Private m_int_id_opcionRespuesta As Integer = 0
    Private m_str_opcionRespuesta_aux As String = ""
    Private m_int_id_pregunta As Integer = 0
    Private m_str_pregunta_aux As String = ""
    ''' <summary>
    ''' Set from the uid and eid columns by the id constructor, or from its arguments by
    ''' f_strInsertar before the insert runs, so they keep the new values even if the insert fails.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given to every constructor. Each instance write sends it as the modifying user, and
    ''' on insert also as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Not serialized, so after deserialization m_db is Nothing. f_strInsertar, f_strActualizar and
    ''' f_strActivar recreate it; every other instance member uses it as is.
    ''' </summary>
    <NonSerialized()> Private m_db As Database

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
    ''' Creates an empty instance for a new record. All a_ and m_ fields keep their defaults, so the
    ''' id stays 0 until f_strInsertar sets it.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads record p_id through reg_doc_documento_opcionRespuesta and reads only the first row. If
    ''' no row comes back, the fields keep their defaults (id 0, active True) and no error is
    ''' raised, so callers must check a_int_id to detect a missing record.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Me.m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim dr As SqlClient.SqlDataReader = Nothing

        Dim dbc As Common.DbCommand
        dbc = m_db.GetSqlStringCommand("reg_doc_documento_opcionRespuesta")
        dbc.CommandType = CommandType.StoredProcedure

        Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, p_id)

        Try
            dr = m_db.ExecuteReader(dbc)
            If dr.Read Then
                ' A column is copied only when its runtime type name is not System.DBNull; a null
                ' column leaves both the a_ and m_ field at its default. Each value is stored
                ' twice, so f_strActualizar sees no difference until a caller changes an a_ field.
                If dr("id").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id = dr("id")
                    Me.m_int_id = Me.a_int_id
                End If

                If dr("uid").GetType().ToString() <> "System.DBNull" Then
                    Me.m_str_uid = dr("uid")
                End If

                If dr("eid").GetType().ToString() <> "System.DBNull" Then
                    Me.m_str_eid = dr("eid")
                End If

                If dr("active").GetType().ToString() <> "System.DBNull" Then
                    Me.a_bol_active = dr("active")
                    Me.m_bol_active = Me.a_bol_active
                End If

                If dr("documento_opcionRespuesta").GetType().ToString() <> "System.DBNull" Then
                    Me.a_str_documento_opcionRespuesta = dr("documento_opcionRespuesta")
                    Me.m_str_documento_opcionRespuesta = Me.a_str_documento_opcionRespuesta
                End If

                If dr("id_documento").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_documento = dr("id_documento")
                    Me.m_int_id_documento = Me.a_int_id_documento
                End If

                If dr("id_opcionRespuesta").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_opcionRespuesta = dr("id_opcionRespuesta")
                    Me.m_int_id_opcionRespuesta = Me.a_int_id_opcionRespuesta
                End If

                If dr("id_pregunta").GetType().ToString() <> "System.DBNull" Then
                    Me.a_int_id_pregunta = dr("id_pregunta")
                    Me.m_int_id_pregunta = Me.a_int_id_pregunta
                End If

            End If
        Catch ex As Exception
            ' Closes the reader before wrapping the error with the class name. The Finally block
            ' checks IsClosed, so it skips a second close.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try

    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        Dim int_numero_filas_afectadas As Integer
        Dim str_error_actualizar As String = ""

        Dim dbc As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        dbc = m_db.GetSqlStringCommand("upd_doc_documento_opcionRespuesta")
        dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, Me.a_int_id)


        If Not Me.a_bol_active = Me.m_bol_active Then
            m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, Me.a_bol_active)
        End If

        If Me.a_str_documento_opcionRespuesta <> Me.m_str_documento_opcionRespuesta Then
            m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta", DbType.String, Me.a_str_documento_opcionRespuesta)
        End If

        If Not Me.a_int_id_documento = Me.m_int_id_documento Then
            m_db.AddInParameter(dbc, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
        End If

        If Not Me.a_int_id_opcionRespuesta = Me.m_int_id_opcionRespuesta Then
            m_db.AddInParameter(dbc, "@p_id_opcionRespuesta", DbType.Int32, Me.a_int_id_opcionRespuesta)
        End If

        If Not Me.a_int_id_pregunta = Me.m_int_id_pregunta Then
            m_db.AddInParameter(dbc, "@p_id_pregunta", DbType.Int32, Me.a_int_id_pregunta)
        End If

        m_db.AddInParameter(dbc, "@p_id_usuario_Modifico", DbType.Int32, Me.m_int_id_usuario_modifico)

        Try
            ' With a transaction the command runs on that transaction's connection; without one
            ' the Database object opens its own. The affected row count is never checked, so an
            ' update that matches no row still returns an empty string.
            If Not (p_trn Is Nothing) Then
                int_numero_filas_afectadas = m_db.ExecuteNonQuery(dbc, p_trn)
            Else
                int_numero_filas_afectadas = m_db.ExecuteNonQuery(dbc)
            End If
        Catch ex As Exception
            str_error_actualizar = ex.Message
        End Try

        Return str_error_actualizar
    End Function
    ''' <summary>
    ''' Inserts through ins_doc_documento_opcionRespuesta and stores the id from the first result
    ''' row in a_int_id. Active is not sent. Returns an empty string on success, a fixed message
    ''' when no row comes back, or the exception message.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim dr As SqlClient.SqlDataReader = Nothing

        Dim dbc As Common.DbCommand
        dbc = m_db.GetSqlStringCommand("ins_doc_documento_opcionRespuesta")

        Dim str_error_insertar As String = ""

        Me.m_str_eid = p_str_eid
        Me.m_str_uid = p_str_uid


        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_uid", DbType.String, Me.m_str_uid)
        m_db.AddInParameter(dbc, "@p_eid", DbType.String, Me.m_str_eid)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta", DbType.String, Me.a_str_documento_opcionRespuesta)
        m_db.AddInParameter(dbc, "@p_id_documento", DbType.Int32, Me.a_int_id_documento)
        m_db.AddInParameter(dbc, "@p_id_opcionRespuesta", DbType.Int32, Me.a_int_id_opcionRespuesta)
        m_db.AddInParameter(dbc, "@p_id_pregunta", DbType.Int32, Me.a_int_id_pregunta)
        m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
        Try
            If Not (p_trn Is Nothing) Then
                ' ExecuteReader is used rather than ExecuteNonQuery because the new id comes back
                ' as a result row.
                dr = m_db.ExecuteReader(dbc, p_trn)
            Else
                dr = m_db.ExecuteReader(dbc)
            End If
            If dr.Read Then
                Me.a_int_id = dr("id")

            Else
                str_error_insertar = "No se insertó el registro"

            End If
        Catch ex As Exception
            str_error_insertar = ex.Message
        Finally
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If
        End Try

        Return str_error_insertar
    End Function
    ''' <summary>
    ''' Sets the active flag of record a_int_id to a_bol_active through
    ''' act_doc_documento_opcionRespuesta, so the same method both activates and deactivates. The
    ''' row count is not checked, and errors are returned with the class and method names prefixed.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim int_numero_filas_afectadas As Integer
        Dim str_error_al_activar As String = ""


        Dim dbc As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        dbc = m_db.GetSqlStringCommand("act_doc_documento_opcionRespuesta")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, Me.a_int_id)
        m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, Me.a_bol_active)
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)


        Try

            If Not (p_trn Is Nothing) Then
                int_numero_filas_afectadas = m_db.ExecuteNonQuery(dbc, p_trn)
            Else
                int_numero_filas_afectadas = m_db.ExecuteNonQuery(dbc)
            End If
        Catch ex As Exception
            str_error_al_activar = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try

        Return str_error_al_activar
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and flag as text and builds its own Database.
    ''' CInt runs before the Try, so a non-numeric id throws instead of returning an error string;
    ''' for example "12" becomes 12. Pass Nothing for p_trn to run without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Int32, ByVal p_trn As Common.DbTransaction) As String
        Dim int_numero_filas_afectadas As Integer
        Dim str_error_al_activar As String = ""
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbc As Common.DbCommand
        dbc = m_db.GetSqlStringCommand("act_doc_documento_opcionRespuesta")
        dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" means inactive; "1", "false", an empty string or Nothing all
        ' send True.
        m_db.AddInParameter(dbc, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try

            If Not (p_trn Is Nothing) Then
                int_numero_filas_afectadas = m_db.ExecuteNonQuery(dbc, p_trn)
            Else
                int_numero_filas_afectadas = m_db.ExecuteNonQuery(dbc)
            End If
        Catch ex As Exception
            str_error_al_activar = " - f_strActivarXID : " + ex.Message
        End Try
        Return str_error_al_activar
    End Function

    Public Shared Function f_dttdoc_documento_opcionRespuestas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim dbc As Common.DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)


        If p_str_eid = "" Then
            dbc = m_db.GetSqlStringCommand("sel_doc_documento_opcionRespuestas")
        Else
            dbc = m_db.GetSqlStringCommand("sel_doc_documento_opcionRespuestas_m")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc.CommandType = CommandType.StoredProcedure

        If Not p_str_filtro = "" Then
            m_db.AddInParameter(dbc, "@p_filtro", DbType.String, p_str_filtro)
        End If

        If Not p_str_orden = "" Then
            m_db.AddInParameter(dbc, "@p_orden", DbType.String, p_str_orden)
        End If

        If Not p_str_campos = "" Then
            m_db.AddInParameter(dbc, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            ds = m_db.ExecuteDataSet(dbc)
            ds.Tables(0).TableName = "doc_documento_opcionRespuesta"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_documento_opcionRespuestas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Makes the same eid-based choice between the plain and _m procedures as the method above, but
    ''' takes no filter, order or column arguments.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_opcionRespuestas(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim dbc As Common.DbCommand
        Dim m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            dbc = m_db.GetSqlStringCommand("lis_doc_documento_opcionRespuestas")
        Else
            dbc = m_db.GetSqlStringCommand("lis_doc_documento_opcionRespuestas_m")
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        dbc.CommandType = CommandType.StoredProcedure
        Try
            ds = m_db.ExecuteDataSet(dbc)
            ds.Tables(0).TableName = "doc_documento_opcionRespuesta"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_documento_opcionRespuestas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the three _aux display strings for record a_int_id from
    ''' reg_doc_documento_opcionRespuesta_aux. A DBNull in any of those columns cannot convert to
    ''' String, so the assignment throws and the error is rethrown with the method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim ds As New DataSet

        Dim dbc As Common.DbCommand
        dbc = m_db.GetSqlStringCommand("reg_doc_documento_opcionRespuesta_aux")
        dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc, "@p_id", DbType.Int32, Me.a_int_id)

        Try
            ds = m_db.ExecuteDataSet(dbc)

            ' Each Not x <> 1 reads as x = 1, so the strings change only when exactly one table
            ' with exactly one row comes back; otherwise they keep their previous values. AndAlso
            ' skips Tables(0) when no table exists.
            If Not ds.Tables.Count <> 1 AndAlso Not ds.Tables(0).Rows.Count <> 1 Then
                Me.a_str_documento_aux = ds.Tables(0).Rows(0)("documento")
                Me.a_str_opcionRespuesta_aux = ds.Tables(0).Rows(0)("opcionRespuesta")
                Me.a_str_pregunta_aux = ds.Tables(0).Rows(0)("pregunta")
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Runs ins_doc_documento_opcionRespuesta_aux, the same procedure with the same parameters as
    ''' f_strInsertar_doc_documento_opcionRespuesta_aux. Returns the v_count column of the first row
    ''' of the last table as text, or the exception message on failure, so the caller must tell the
    ''' two apart by content.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_opcionRespuesta_aux(ByVal p_str_uid As String, ByVal p_str_documento_opcionRespuesta_documento_documento As String, ByVal p_str_documento_opcionRespuesta_documento_documento_codigo As String, ByVal p_int_documento_opcionRespuesta_documento_documento_numero As Integer, ByVal p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta As String, ByVal p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo As String, ByVal p_str_documento_opcionRespuesta_pregunta_pregunta As String, ByVal p_str_documento_opcionRespuesta_pregunta_pregunta_codigo As String) As String

        Dim ds As New DataSet

        Dim str_error_insertar As String = ""

        Dim dbc As Common.DbCommand
        dbc = m_db.GetSqlStringCommand("ins_doc_documento_opcionRespuesta_aux")
        dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_documento_documento", DbType.String, p_str_documento_opcionRespuesta_documento_documento)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_documento_documento_codigo", DbType.String, p_str_documento_opcionRespuesta_documento_documento_codigo)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_documento_documento_numero", DbType.Int32, p_int_documento_opcionRespuesta_documento_documento_numero)

        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta", DbType.String, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo", DbType.String, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo)

        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_pregunta_pregunta", DbType.String, p_str_documento_opcionRespuesta_pregunta_pregunta)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_pregunta_pregunta_codigo", DbType.String, p_str_documento_opcionRespuesta_pregunta_pregunta_codigo)

        Try
            ds = m_db.ExecuteDataSet(dbc)

            ' Using the last table ignores any earlier result sets. If that table is empty,
            ' Rows(0) throws and its message becomes the result.
            str_error_insertar = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")

            'Limpiando
            ds.Dispose()
        Catch ex As Exception
            str_error_insertar = ex.Message

        End Try
        Return str_error_insertar
    End Function
    ''' <summary>
    ''' Same body as f_strActualizar_doc_documento_opcionRespuesta_aux. Both run
    ''' ins_doc_documento_opcionRespuesta_aux and return v_count as text or the exception message.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_opcionRespuesta_aux(ByVal p_str_uid As String, ByVal p_str_documento_opcionRespuesta_documento_documento As String, ByVal p_str_documento_opcionRespuesta_documento_documento_codigo As String, ByVal p_int_documento_opcionRespuesta_documento_documento_numero As Integer, ByVal p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta As String, ByVal p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo As String, ByVal p_str_documento_opcionRespuesta_pregunta_pregunta As String, ByVal p_str_documento_opcionRespuesta_pregunta_pregunta_codigo As String) As String

        Dim ds As New DataSet

        Dim str_error_insertar As String = ""

        Dim dbc As Common.DbCommand
        dbc = m_db.GetSqlStringCommand("ins_doc_documento_opcionRespuesta_aux")
        dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_documento_documento", DbType.String, p_str_documento_opcionRespuesta_documento_documento)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_documento_documento_codigo", DbType.String, p_str_documento_opcionRespuesta_documento_documento_codigo)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_documento_documento_numero", DbType.Int32, p_int_documento_opcionRespuesta_documento_documento_numero)

        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta", DbType.String, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo", DbType.String, p_str_documento_opcionRespuesta_opcionRespuesta_opcionRespuesta_codigo)

        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_pregunta_pregunta", DbType.String, p_str_documento_opcionRespuesta_pregunta_pregunta)
        m_db.AddInParameter(dbc, "@p_documento_opcionRespuesta_pregunta_pregunta_codigo", DbType.String, p_str_documento_opcionRespuesta_pregunta_pregunta_codigo)

        Try
            ds = m_db.ExecuteDataSet(dbc)

            str_error_insertar = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")

            'Limpiando
            ds.Dispose()
        Catch ex As Exception
            str_error_insertar = ex.Message

        End Try
        Return str_error_insertar
    End Function
    ''' <summary>
    ''' Makes the active links of document p_int_iddocumento match the option ids in
    ''' opcionRespuesta, all in one transaction. It first deactivates every existing link, then each
    ''' requested option either reactivates its row or gets a new one. Example: rows id 10 (option
    ''' 1) and id 11 (option 2) with input {2, 3} deactivate 10 and 11, reactivate 11 and insert
    ''' option 3, leaving option 1 inactive. An empty array deactivates every link.
    ''' </summary>
    Public Function f_str_actualizarXdocumento(ByVal opcionRespuesta() As Integer, ByVal p_int_iddocumento As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim dbconnection As Common.DbConnection
        Dim dbtransaction As Common.DbTransaction
        Dim str_error As String = ""
        ' The connection belongs to this method only, and the Finally and Using blocks close it
        ' however the work ends.
        dbconnection = m_db.CreateConnection()
        Using dbconnection
            Try
                dbconnection.Open()
                dbtransaction = dbconnection.BeginTransaction()
                Try
                    Dim dftdoc_documento_opcionRespuestas As DataTable
                    ' This read runs on its own connection, outside dbtransaction, and only once
                    ' before any change. The loops below therefore never see rows inserted in this
                    ' call, so a repeated option id that has no row is inserted once per
                    ' occurrence.
                    dftdoc_documento_opcionRespuestas = f_dttdoc_documento_opcionRespuestas("[id_documento]=" & p_int_iddocumento, "", "id,[id_opcionRespuesta],active", p_str_eid)
                    ' Deactivation pass: a_bol_active stays False while a_int_id steps through
                    ' every existing row.
                    Me.a_bol_active = False
                    For Each drtdoc_documento_opcionRespuestas As DataRow In dftdoc_documento_opcionRespuestas.Rows
                        Me.a_int_id = drtdoc_documento_opcionRespuestas("id")
                        str_error &= Me.f_strActivar(dbtransaction)
                    Next
                    For Each int_idopcionRespuesta As Integer In opcionRespuesta
                        ' a_bol_active doubles as the found flag. It is reset to False for each
                        ' option and set True when a matching row is reactivated.
                        Me.a_bol_active = False
                        For Each drtdoc_documento_opcionRespuestas As DataRow In dftdoc_documento_opcionRespuestas.Rows
                            If int_idopcionRespuesta = drtdoc_documento_opcionRespuestas("id_opcionRespuesta") Then
                                Me.a_bol_active = True
                                Me.a_int_id = drtdoc_documento_opcionRespuestas("id")
                                str_error &= Me.f_strActivar(dbtransaction)
                                Exit For
                            End If
                        Next
                        If Not Me.a_bol_active Then
                            ' f_strInsertar also sends whatever a_str_documento_opcionRespuesta
                            ' and a_int_id_pregunta the instance already holds, and it overwrites
                            ' a_int_id with the new id.
                            Me.a_int_id_documento = p_int_iddocumento
                            Me.a_int_id_opcionRespuesta = int_idopcionRespuesta
                            str_error &= Me.f_strInsertar(p_str_uid, p_str_eid, dbtransaction)
                        End If
                    Next
                    ' Returned error texts, not exceptions, decide the outcome. Any non-empty text
                    ' from any step rolls back everything, deactivations included.
                    If str_error <> "" Then
                        dbtransaction.Rollback()
                    Else
                        dbtransaction.Commit()
                    End If
                Catch ex As Exception
                    ' Only thrown exceptions reach this rollback. f_strActivar and f_strInsertar
                    ' return their errors as text; those are appended to the result and roll the
                    ' transaction back above. If Rollback itself throws, only the rollback
                    ' error is appended, not the original message.
                    Try
                        dbtransaction.Rollback()
                        str_error &= ex.Message
                    Catch ex2 As Exception
                        str_error &= ("Rollback Exception Type: " & ex2.GetType().ToString())
                        str_error &= " - Message: " & ex2.Message
                    End Try
                End Try
            Finally
                dbconnection.Close()
            End Try
        End Using
        Return str_error
    End Function
    ''' <summary>
    ''' Mirrors f_str_actualizarXdocumento with the roles swapped. It makes the active links of
    ''' option p_int_idopcionRespuesta match the document ids in documento, deactivating all,
    ''' reactivating matches and inserting missing pairs in one transaction. The same rules hold for
    ''' the read outside the transaction, for repeated ids and for the leftover fields sent on
    ''' insert.
    ''' </summary>
    Public Function f_str_actualizarXopcionRespuesta(ByVal documento() As Integer, ByVal p_int_idopcionRespuesta As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim dbconnection As Common.DbConnection
        Dim dbtransaction As Common.DbTransaction
        Dim str_error As String = ""
        dbconnection = m_db.CreateConnection()
        Using dbconnection
            Try
                dbconnection.Open()
                dbtransaction = dbconnection.BeginTransaction()
                Try
                    Dim dftdoc_documento_opcionRespuestas As DataTable
                    dftdoc_documento_opcionRespuestas = f_dttdoc_documento_opcionRespuestas("[id_opcionRespuesta]=" & p_int_idopcionRespuesta, "", "id,[id_documento],active", p_str_eid)
                    Me.a_bol_active = False
                    For Each drtdoc_documento_opcionRespuestas As DataRow In dftdoc_documento_opcionRespuestas.Rows
                        Me.a_int_id = drtdoc_documento_opcionRespuestas("id")
                        str_error &= Me.f_strActivar(dbtransaction)
                    Next
                    For Each int_iddocumento As Integer In documento
                        Me.a_bol_active = False
                        For Each drtdoc_documento_opcionRespuestas As DataRow In dftdoc_documento_opcionRespuestas.Rows
                            If int_iddocumento = drtdoc_documento_opcionRespuestas("id_documento") Then
                                Me.a_bol_active = True
                                Me.a_int_id = drtdoc_documento_opcionRespuestas("id")
                                str_error &= Me.f_strActivar(dbtransaction)
                                Exit For
                            End If
                        Next
                        If Not Me.a_bol_active Then
                            Me.a_int_id_opcionRespuesta = p_int_idopcionRespuesta
                            Me.a_int_id_documento = int_iddocumento
                            str_error &= Me.f_strInsertar(p_str_uid, p_str_eid, dbtransaction)
                        End If
                    Next
                    ' Any returned error text rolls back every step. Only a thrown exception
                    ' reaches the Catch below, which rolls back and then appends its message.
                    If str_error <> "" Then
                        dbtransaction.Rollback()
                    Else
                        dbtransaction.Commit()
                    End If
                Catch ex As Exception
                    Try
                        dbtransaction.Rollback()
                        str_error &= ex.Message
                    Catch ex2 As Exception
                        str_error &= ("Rollback Exception Type: " & ex2.GetType().ToString())
                        str_error &= " - Message: " & ex2.Message
                    End Try
                End Try
            Finally
                dbconnection.Close()
            End Try
        End Using
        Return str_error
    End Function
End Class
End Namespace
