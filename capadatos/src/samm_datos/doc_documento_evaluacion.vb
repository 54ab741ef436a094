' Reads and writes one row that links a document to an evaluation, calling stored procedures
' through an Enterprise Library Database. Each stored column has a public a_ field that callers
' edit and a private m_ copy holding the value as loaded, so an update sends only the columns
' whose two copies differ. The one-argument constructor only opens the database handle, while the
' two-argument one also loads a row by id. Shared functions list rows and pick a procedure variant
' by whether an eid is given. Two batch methods rebuild the active links for one document or one
' evaluation inside a single transaction.
Imports System.Data.SqlClient
Imports Microsoft.practices.enterpriselibrary.data

Namespace capadatos.samm_datos
''' <summary>
''' Serializable, but m_db is excluded, so a deserialized instance has no Database handle; only
''' f_strInsertar recreates it, and the other instance methods use m_db as it stands.
''' </summary>
<Serializable()> _
Public Class doc_documento_evaluacion

#Region "Atributos"

    ''' <summary>
    ''' Public a_ fields are the values callers read and edit. Their defaults match the m_ copies,
    ''' so a fresh instance reports no changes to f_strActualizar.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_documento_evaluacion As String = ""
    Public a_str_personaEncuestada As String = ""
    Public a_dat_fechaEncuesta_ff As Date = #1/1/1900#
    Public a_int_id_documento As Integer = 0
    Public a_str_documento_aux As String = ""
    Public a_int_id_evaluacion As Integer = 0
    Public a_str_evaluacion_aux As String = ""
    Public a_str_observaciones As String = ""
    
    ''' <summary>
    ''' Private m_ copies hold the values as read by the loading constructor. No other method writes
    ''' them, so after f_strActualizar or f_strInsertar they still hold the old loaded (or default)
    ''' values.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documento_evaluacion As String = ""
    Private m_str_personaEncuestada As String = ""
    Private m_dat_fechaEncuesta_ff As Date = #1/1/1900#
    Private m_int_id_documento As Integer = 0
    Private m_str_documento_aux As String = ""
    Private m_int_id_evaluacion As Integer = 0
    Private m_str_evaluacion_aux As String = ""
    Private m_str_observaciones As String = ""
    ''' <summary>
    ''' uid and eid have getters but no setters; they come either from the loaded row or from the
    ''' arguments of f_strInsertar.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user id given to either constructor is sent as the modifying user by every write, and as
    ''' the creating user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    
    ''' <summary>
    ''' Excluded from serialization because the Database object is a live connection factory, not
    ''' row data.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Microsoft.practices.enterpriselibrary.data.Database

#End Region

#Region "Metodos"

    ' <summary>
    ' regresa el valor del campo m_str_uid
    ' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    ' <summary>
    ' regresa el valor del campo m_str_eid
    ' </summary>
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    ' <summary>
    ' regresa el valor del campo m_int_id_usuario_modifico
    ' </summary>
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    ' <summary>
    ' constructor que crea la conexión a la base de datos
    ' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' No row is read here, so all fields keep their defaults; this is the constructor to use
        ' before filling the a_ fields and calling f_strInsertar.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ' <summary>
    ' constructor que recibe como parámetro el identificador y lee de la base de datos ese registro
    ' </summary>
    ' <param name= "p_id"></param>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dr As SqlDataReader = Nothing
        ' The command text is the stored procedure name; the row is selected by @p_id.
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_evaluacion")
        cmd.CommandType = CommandType.StoredProcedure
        'Almacena el ID del usuario que modifica 
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

        Try

            dr = m_db.ExecuteReader(cmd)

            ' If the procedure returns no row, nothing is copied and no error is raised, so
            ' a_int_id stays 0 and callers must check it.
            If dr.Read() Then

                ' A column is copied only when its value is not DBNull, tested by type name; a
                ' null column leaves the field at its default. Each column sets both copies to the
                ' same value, so a freshly loaded object has no pending changes.
                If dr("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = dr("id")
                    m_int_id = a_int_id
                End If
                ' uid and eid go only to private fields, since they are not editable through the
                ' a_ fields.
                If dr("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = dr("uid")
                End If
                If dr("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = dr("eid")
                End If
                If dr("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = dr("active")
                    m_bol_active = a_bol_active
                End If
                If dr("documento_evaluacion").GetType().ToString() <> "System.DBNull" Then
                    a_str_documento_evaluacion = dr("documento_evaluacion")
                    m_str_documento_evaluacion = a_str_documento_evaluacion
                End If
                If dr("personaEncuestada").GetType().ToString() <> "System.DBNull" Then
                    a_str_personaEncuestada = dr("personaEncuestada")
                    m_str_personaEncuestada = a_str_personaEncuestada
                End If
                If dr("fechaEncuesta_ff").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fechaEncuesta_ff = dr("fechaEncuesta_ff")
                    m_dat_fechaEncuesta_ff = a_dat_fechaEncuesta_ff
                End If
                If dr("id_documento").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento = dr("id_documento")
                    m_int_id_documento = a_int_id_documento
                End If
                If dr("id_evaluacion").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_evaluacion = dr("id_evaluacion")
                    m_int_id_evaluacion = a_int_id_evaluacion
                End If
                If dr("observaciones").GetType().ToString() <> "System.DBNull" Then
                    a_str_observaciones = dr("observaciones")
                    m_str_observaciones = a_str_observaciones
                End If

            End If

        Catch ex As Exception
            ' The reader is closed before the exception is rethrown with the class name prefixed
            ' to the original message.
            If Not dr Is Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            ' Reached on success as well; the IsClosed check stops a second Close after the catch
            ' block has already closed the reader.
            If Not dr Is Nothing AndAlso Not dr.IsClosed Then

                dr.Close()
            End If
        End Try
    End Sub

    ' <summary>
    ' actualizar un registro ne la tabla doc_documento_evaluacion
    ' </summary>
    ' <returns>Si devuelve un string vacio es porque salio bien, de lo contrario devuelve el error</returns>
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        Dim v_int_affectedRows As Integer
        Dim v_str_retorno As String = ""

        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("upd_doc_documento_evaluacion")
        cmd.CommandType = CommandType.StoredProcedure

        ' The id is always sent. Every other column is sent only when its a_ value differs from
        ' the loaded m_ value. Example: loaded observaciones "x", caller sets "y" → only
        ' @p_observaciones is added. On an instance built with the one-argument constructor, the
        ' comparison is against the defaults, so a field set to its default value is not sent.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_documento_evaluacion <> m_str_documento_evaluacion Then
            m_db.AddInParameter(cmd, "@p_documento_evaluacion", DbType.String, a_str_documento_evaluacion)
        End If
        If a_str_personaEncuestada <> m_str_personaEncuestada Then
            m_db.AddInParameter(cmd, "@p_personaEncuestada", DbType.String, a_str_personaEncuestada)
        End If
        If a_dat_fechaEncuesta_ff <> m_dat_fechaEncuesta_ff Then
            m_db.AddInParameter(cmd, "@p_fechaEncuesta_ff", DbType.DateTime, a_dat_fechaEncuesta_ff)
        End If
        If a_int_id_documento <> m_int_id_documento Then
            m_db.AddInParameter(cmd, "@p_id_documento", DbType.Int32, a_int_id_documento)
        End If
        If a_int_id_evaluacion <> m_int_id_evaluacion Then
            m_db.AddInParameter(cmd, "@p_id_evaluacion", DbType.Int32, a_int_id_evaluacion)
        End If
        If a_str_observaciones <> m_str_observaciones Then
            m_db.AddInParameter(cmd, "@p_observaciones", DbType.String, a_str_observaciones)
        End If
        'Almacena el ID del usuario que modifica 
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command runs on that transaction's connection; without one
            ' the library opens its own connection.
            If p_trn IsNot Nothing Then
                v_int_affectedRows = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                v_int_affectedRows = m_db.ExecuteNonQuery(cmd)
            End If

        Catch ex As Exception
            ' Errors come back as the message text and success as an empty string. The affected
            ' row count is not checked, so an id that matches no row still returns "".
            v_str_retorno = ex.Message
        End Try

        Return v_str_retorno

    End Function

    ' <summary>
    ' inserta un registro en la tabla doc_documento_evaluacion
    ' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        ' Rebuilds the handle when m_db is Nothing, as it is after deserialization.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dr As SqlDataReader = Nothing
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_evaluacion")
        Dim v_str_retorno As String = ""
        ' uid and eid are stored before the procedure runs, so they remain set even if the insert
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure
        ' Unlike the update, every column is sent regardless of change; active is not passed, so
        ' its initial value is left to the procedure.
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)


        m_db.AddInParameter(cmd, "@p_documento_evaluacion", DbType.String, a_str_documento_evaluacion)
        m_db.AddInParameter(cmd, "@p_personaEncuestada", DbType.String, a_str_personaEncuestada)
        m_db.AddInParameter(cmd, "@p_fechaEncuesta_ff", DbType.DateTime, a_dat_fechaEncuesta_ff)
        m_db.AddInParameter(cmd, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(cmd, "@p_id_evaluacion", DbType.Int32, a_int_id_evaluacion)
        m_db.AddInParameter(cmd, "@p_observaciones", DbType.String, a_str_observaciones)
        'Almacena el ID del usuario que creo
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        'Almacena el ID del usuario que modifica 
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                dr = m_db.ExecuteReader(cmd, p_trn)
            Else
                dr = m_db.ExecuteReader(cmd)
            End If
            ' The procedure is expected to return the new row's "id". It is written to a_int_id
            ' only, and m_int_id keeps its previous value.
            If dr.Read() Then
                a_int_id = dr("id")
            Else
                ' A result with no row is reported as a failure message rather than an empty
                ' string.
                v_str_retorno = "No se insertó el registro"
            End If

        Catch ex As Exception
            v_str_retorno = ex.Message
        Finally
            If Not dr Is Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
        End Try
        Return v_str_retorno
    End Function

    ' <summary>
    ' Establece el valor del campo active
    ' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        ' Sends a_bol_active for a_int_id whether or not it differs from m_bol_active; the batch
        ' methods rely on this to set active on rows they never loaded.
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("act_doc_documento_evaluacion")
        Dim v_str_retorno As String = ""
        Dim v_int_affectedRows As Integer
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        'Almacena el ID del usuario que modifica 
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                v_int_affectedRows = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                v_int_affectedRows = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' Failure messages carry the class and method name; success returns an empty string,
            ' which lets the batch methods concatenate results.
            v_str_retorno = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return v_str_retorno
    End Function

    ' <summary>
    ' Función que se usa dentro del find y que permite eliminar un registro utilizando el ID 
    ' </summary>
    ' <param name="p_int_id">Identificador del registro a eliminar</param>
    ' <param name="p_bol_active">Si vale uno se activa, de lo contrario se desactiva</param>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String

        Dim v_int_affectedRows As Integer
        Dim v_str_retorno As String = ""

        ' A Shared variant that builds its own Database, so it needs no instance. A given
        ' transaction must still belong to a connection on the same database.
        Dim db As Microsoft.practices.enterpriselibrary.data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmd As Common.DbCommand = db.GetSqlStringCommand("act_doc_documento_evaluacion")
        cmd.CommandType = CommandType.StoredProcedure
        ' The id arrives as a string; CInt runs before the Try, so non-numeric text raises an
        ' exception instead of being returned as a message.
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" deactivates; any other text, including "" or "false",
        ' activates. Example: "0" → False, "1" → True.
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                v_int_affectedRows = db.ExecuteNonQuery(cmd, p_trn)
            Else
                v_int_affectedRows = db.ExecuteNonQuery(cmd)
            End If

        Catch ex As Exception
            ' The message has no class name, only the method name.
            v_str_retorno = " - f_strActivarXID : " + ex.Message
        End Try

        Return v_str_retorno
    End Function

    ' <summary>
    ' Función que regresa un datatable de tipo doc_documento_evaluacion
    ' </summary>
    ' <param name="p_str_filtro"></param>
    ' <param name="p_str_orden"></param>
    ' <param name="p_str_campos"></param>
    ' <returns>datatable de tipo doc_documento_evaluacion</returns>
    Public Shared Function f_dttdoc_documento_evaluaciones(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim v_dts_datos As New DataSet
        Dim db As Microsoft.practices.enterpriselibrary.data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmd As Common.DbCommand
        ' An empty eid selects sel_doc_documento_evaluaciones. Any other value selects the _m
        ' variant and passes @p_eid to it.
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_doc_documento_evaluaciones")
        Else
            cmd = db.GetSqlStringCommand("sel_doc_documento_evaluaciones_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure

        ' Filter, order and field list are optional and omitted when empty. The batch methods in
        ' this class pass a filter such as "[id_documento]=5" and a field list such as
        ' "id,[id_evaluacion],active".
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
            v_dts_datos = db.ExecuteDataSet(cmd)
            ' Only the first result table is returned, renamed to the entity name; a result with
            ' no tables raises an exception that is rethrown with the method name.
            v_dts_datos.Tables(0).TableName = "doc_documento_evaluacion"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_documento_evaluaciones : " + ex.Message)
        End Try
    End Function

    'Devolver multi lenguaje
    Public Shared Function f_dttListadoc_documento_evaluaciones(ByVal p_str_eid As String) As DataTable

        Dim v_dts_datos As New DataSet
        Dim db As Microsoft.practices.enterpriselibrary.data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmd As Common.DbCommand
        ' Uses the same eid branching as f_dttdoc_documento_evaluaciones, but takes no filter,
        ' order or field list.
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_doc_documento_evaluaciones")
        Else
            cmd = db.GetSqlStringCommand("lis_doc_documento_evaluaciones_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure

        Try
            v_dts_datos = db.ExecuteDataSet(cmd)
            v_dts_datos.Tables(0).TableName = "doc_documento_evaluacion"
            Return v_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_documento_evaluaciones : " + ex.Message)
        End Try
    End Function

    ' <summary>
    ' Función que recupera los valores de las tablas auxiliares
    ' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim v_dts_datos As New DataSet
        ' Fills the two _aux fields for the current a_int_id, using the reg_..._aux procedure.
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_evaluacion_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        Try
            v_dts_datos = m_db.ExecuteDataSet(cmd)

            ' The _aux fields are filled only when exactly one table with exactly one row comes
            ' back; any other shape leaves them unchanged without an error.
            If v_dts_datos.Tables.Count = 1 AndAlso v_dts_datos.Tables(0).Rows.Count = 1 Then

                a_str_documento_aux = v_dts_datos.Tables(0).Rows(0)("documento")
                a_str_evaluacion_aux = v_dts_datos.Tables(0).Rows(0)("evaluacion")

            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ' <summary>
    ' actualizar un registro ne la tabla doc_documento_evaluacion_aux
    ' </summary>
    ' <returns>Si devuelve un string vacio es porque salio bien, de lo contrario devuelve el error</returns>
    Public Function f_strActualizar_doc_documento_evaluacion_aux(ByVal p_str_uid As String, ByVal p_str_documento_evaluacion_documento_documento As String, ByVal p_str_documento_evaluacion_documento_documento_codigo As String, ByVal p_int_documento_evaluacion_documento_documento_numero As Integer, ByVal p_str_documento_evaluacion_evaluacion_evaluacion As String, ByVal p_str_documento_evaluacion_evaluacion_evaluacion_codigo As String) As String

        Dim v_dts_datos As New DataSet
        Dim v_str_retorno As String = "",
        v_int_affectedRows As Integer
        ' Calls the same ins_..._aux procedure as f_strInsertar_doc_documento_evaluacion_aux, with
        ' identical parameters.
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_evaluacion_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_documento_evaluacion_documento_documento", DbType.String, p_str_documento_evaluacion_documento_documento)
        m_db.AddInParameter(cmd, "@p_documento_evaluacion_documento_documento_codigo", DbType.String, p_str_documento_evaluacion_documento_documento_codigo)
        m_db.AddInParameter(cmd, "@p_documento_evaluacion_documento_documento_numero", DbType.Int32, p_int_documento_evaluacion_documento_documento_numero)
        m_db.AddInParameter(cmd, "@p_documento_evaluacion_evaluacion_evaluacion", DbType.String, p_str_documento_evaluacion_evaluacion_evaluacion)
        m_db.AddInParameter(cmd, "@p_documento_evaluacion_evaluacion_evaluacion_codigo", DbType.String, p_str_documento_evaluacion_evaluacion_evaluacion_codigo)

        Try
            v_dts_datos = m_db.ExecuteDataSet(cmd)
            ' On success this returns the "v_count" value from the first row of the last result
            ' table, converted to a string, so success is not an empty string here. An empty
            ' result raises an exception whose message becomes the return value.
            v_str_retorno = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            v_dts_datos.Dispose()
        Catch ex As Exception
            v_str_retorno = ex.Message
        End Try

        Return v_str_retorno
    End Function

    ' <summary>
    ' inserta un registro en la tabla doc_documento_evaluacion_aux
    ' </summary>
    Public Function f_strInsertar_doc_documento_evaluacion_aux(ByVal p_str_uid As String, ByVal p_str_documento_evaluacion_documento_documento As String, ByVal p_str_documento_evaluacion_documento_documento_codigo As String, ByVal p_int_documento_evaluacion_documento_documento_numero As Integer, ByVal p_str_documento_evaluacion_evaluacion_evaluacion As String, ByVal p_str_documento_evaluacion_evaluacion_evaluacion_codigo As String) As String

        Dim v_dts_datos As New DataSet
        Dim v_str_retorno As String = "",
        v_int_affectedRows As Integer
        ' Builds the same command as f_strActualizar_doc_documento_evaluacion_aux, with the same
        ' parameter order.
        Dim cmd As Common.DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_evaluacion_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_documento_evaluacion_documento_documento", DbType.String, p_str_documento_evaluacion_documento_documento)
        m_db.AddInParameter(cmd, "@p_documento_evaluacion_documento_documento_codigo", DbType.String, p_str_documento_evaluacion_documento_documento_codigo)
        m_db.AddInParameter(cmd, "@p_documento_evaluacion_documento_documento_numero", DbType.Int32, p_int_documento_evaluacion_documento_documento_numero)
        m_db.AddInParameter(cmd, "@p_documento_evaluacion_evaluacion_evaluacion", DbType.String, p_str_documento_evaluacion_evaluacion_evaluacion)
        m_db.AddInParameter(cmd, "@p_documento_evaluacion_evaluacion_evaluacion_codigo", DbType.String, p_str_documento_evaluacion_evaluacion_evaluacion_codigo)

        Try
            v_dts_datos = m_db.ExecuteDataSet(cmd)
            ' Returns v_count from the last table on success, or the exception message on failure.
            v_str_retorno = v_dts_datos.Tables(v_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            v_dts_datos.Dispose()
        Catch ex As Exception
            v_str_retorno = ex.Message
        End Try

        Return v_str_retorno
    End Function
    
    ''' <summary>
    ''' Makes the given evaluation ids the set of active links for one document. It first
    ''' deactivates every existing row, then reactivates the rows that match and inserts the missing
    ''' ones. This uses this instance's fields as scratch state and leaves them holding the values
    ''' from the last iteration.
    ''' </summary>
    Public Function f_str_actualizarXdocumento(ByVal evaluacion As Integer(), ByVal p_int_iddocumento As Integer,
  ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_str_retorno As String = ""
        ' One connection and transaction are opened here and passed to each f_strActivar and
        ' f_strInsertar call, so all writes commit or roll back together.
        Dim dbConnection As Data.Common.DbConnection = m_db.CreateConnection
        Using (dbConnection)
            dbConnection.Open()
            Dim dbTransaction As Data.Common.DbTransaction = dbConnection.BeginTransaction
            Try
                ' The existing rows are read once, before any change, through a separate
                ' connection outside the transaction; the table is not refreshed during the loops.
                Dim dttEvaluaciones As DataTable = f_dttdoc_documento_evaluaciones("[id_documento]=" + p_int_iddocumento.ToString(), "", "id,[id_evaluacion],active", p_str_eid)
                ' First pass: sets every existing row for the document to inactive.
                a_bol_active = False
                For Each row As DataRow In dttEvaluaciones.Rows
                    a_int_id = row.Item("id")
                    v_str_retorno += f_strActivar(dbTransaction)
                Next
                ' Second pass: for each requested evaluation, the first row with that evaluation
                ' is reactivated. Example: existing rows for evaluations 3 and 7 with input {7, 9}
                ' → 7 is reactivated, 9 is inserted, and 3 stays inactive.
                For Each cod_eva As Integer In evaluacion
                    a_bol_active = False
                    For Each row As DataRow In dttEvaluaciones.Rows
                        If cod_eva = row.Item("id_evaluacion") Then
                            a_bol_active = True
                            a_int_id = row.Item("id")
                            v_str_retorno += f_strActivar(dbTransaction)
                            Exit For
                        End If
                    Next
                    ' A_bol_active doubles as the "match found" flag. When it is still False, no
                    ' row matched and a new link is inserted. A repeated id in the input with no
                    ' existing row is inserted once per repeat, since the table is not re-read.
                    If a_bol_active = False Then
                        a_int_id_documento = p_int_iddocumento
                        a_int_id_evaluacion = cod_eva
                        v_str_retorno += f_strInsertar(p_str_uid, p_str_eid, dbTransaction)
                    End If
                Next
                ' The commit runs even when the concatenated result is non-empty, because
                ' f_strActivar and f_strInsertar return their failures as strings; only exceptions
                ' lead to the rollback.
                dbTransaction.Commit()
            Catch ex As Exception
                Try
                    ' The exception message is appended to any messages already collected. If the
                    ' rollback itself fails, its type and message are appended instead.
                    dbTransaction.Rollback()
                    v_str_retorno += ex.Message
                Catch exRollback As Exception
                    v_str_retorno += "Rollback Exception Type: " & exRollback.GetType.ToString()
                    v_str_retorno += " - Message: " & exRollback.Message
                End Try

            Finally
                ' The connection is closed explicitly, and disposed again by the Using block.
                dbConnection.Close()
            End Try
        End Using

        Return v_str_retorno
    End Function
    
    ''' <summary>
    ''' Same reconciliation as f_str_actualizarXdocumento with the roles swapped: the given document
    ''' ids become the active links for one evaluation.
    ''' </summary>
    Public Function f_str_actualizarXevaluacion(ByVal documento As Integer(), ByVal p_int_idevaluacion As Integer,
  ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim v_str_retorno As String = ""
        Dim dbConnection As Data.Common.DbConnection = m_db.CreateConnection
        Using (dbConnection)
            dbConnection.Open()
            Dim dbTransaction As Data.Common.DbTransaction = dbConnection.BeginTransaction
            Try
                ' The existing rows for the evaluation are read once, before any change, outside
                ' the transaction.
                Dim dttDocumentos As DataTable = f_dttdoc_documento_evaluaciones("[id_evaluacion]=" + p_int_idevaluacion.ToString(), "", "id,[id_documento],active", p_str_eid)
                a_bol_active = False
                For Each row As DataRow In dttDocumentos.Rows
                    a_int_id = row.Item("id")
                    v_str_retorno += f_strActivar(dbTransaction)
                Next
                ' For each requested document, the first matching row is reactivated; if none
                ' matches, a_bol_active stays False and a new link is inserted.
                For Each cod_doc As Integer In documento
                    a_bol_active = False
                    For Each row As DataRow In dttDocumentos.Rows
                        If cod_doc = row.Item("id_documento") Then
                            a_bol_active = True
                            a_int_id = row.Item("id")
                            v_str_retorno += f_strActivar(dbTransaction)
                            Exit For
                        End If
                    Next
                    If a_bol_active = False Then
                        a_int_id_evaluacion = p_int_idevaluacion
                        a_int_id_documento = cod_doc
                        v_str_retorno += f_strInsertar(p_str_uid, p_str_eid, dbTransaction)
                    End If
                Next
                ' The commit happens unless an exception was raised; failures returned as strings
                ' are still committed.
                dbTransaction.Commit()
            Catch ex As Exception
                Try
                    dbTransaction.Rollback()
                    v_str_retorno += ex.Message
                Catch exRollback As Exception
                    v_str_retorno += "Rollback Exception Type: " & exRollback.GetType.ToString()
                    v_str_retorno += " - Message: " & exRollback.Message
                End Try

            Finally
                dbConnection.Close()
            End Try
        End Using

        Return v_str_retorno
    End Function
    
#End Region

End Class
End Namespace
