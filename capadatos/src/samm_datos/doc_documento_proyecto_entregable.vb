' Reads and writes the links between a documento_proyecto and an entregable through stored
' procedures, using the Enterprise Library Database object; each link is a row with its own id, an
' active flag and uid/eid values. An instance is either loaded by id or filled by the caller, then
' written with f_strInsertar, f_strActualizar or f_strActivar. The public a_ fields are the
' editable values, while the private m_ fields keep the values as loaded, so an update can send
' only what changed. Shared functions return listings as DataTables, switching to the eid-scoped
' procedures when an eid is given. The two actualizarX methods rewrite a whole set of links inside
' one transaction by deactivating the existing rows and then reactivating or inserting the
' requested ones.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Security.Cryptography
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
''' <summary>
''' Clase que gestiona logica de los datos para la tabla doc_documento_proyecto_entregable Entregable del proceso del documento
''' </summary>
<Serializable()> _
Public Class doc_documento_proyecto_entregable

    'Id Unico del Documento del Proceso del Documento
    Public a_int_id As Integer = 0
    'Estado Activo o Inactivo del Documento del Proceso del Documento
    Public a_bol_active As Boolean = True
    ''' <summary>
    ''' Editable values that callers set before inserting or updating; each one has an m_ twin that
    ''' holds the value as loaded.
    ''' </summary>
    Public a_str_documento_proyecto_entregable As String = ""
    Public a_int_id_documento_proyecto As Integer = 0
    ''' <summary>
    ''' The two _aux descriptions are filled only by f_str_enlazarAuxiliares and are never sent back
    ''' to the database.
    ''' </summary>
    Public a_str_documento_proyecto_aux As String = ""
    Public a_int_id_entregable As Integer = 0
    Public a_str_entregable_aux As String = ""

    'Variables Privadas de la clase
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' Snapshot of the row as read by the id constructor; f_strActualizar compares each a_ field
    ''' against its m_ twin to decide which parameters to send. With the one-argument constructor
    ''' these stay at their defaults.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_documento_proyecto_entregable As String = ""
    Private m_int_id_documento_proyecto As Integer = 0
    Private m_str_documento_proyecto_aux As String = ""
    Private m_int_id_entregable As Integer = 0
    Private m_str_entregable_aux As String = ""
    ''' <summary>
    ''' uid and eid are set either from the loaded row or from the arguments of f_strInsertar, which
    ''' passes them to the insert procedure.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' Set only by the constructors and sent as the modifying user, and on insert also as the
    ''' creating user, on every write.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Read-only accessors, because uid, eid and the user id can only be set through loading,
    ''' inserting or the constructors.
    ''' </summary>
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
    ''' Constructor de la Clase
    ''' </summary>
    ''' <param name="p_int_idUsuarioModifico" type="Integer" >id del Usuario que inicio sesión</param>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' No database read happens here; the record stays at its defaults until the caller fills
        ' the a_ fields, typically before f_strInsertar.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Constructor de la Clase, carga un Documento del Proceso del Documento por Id
    ''' </summary>
    ''' <param name="p_id" tye="Integer">Descri  pcion del parametro</param>
    ''' <param name="p_int_idUsuarioModifico" type="Integer" >id del Usuario que inicio sesión</param>
    ''' <remarks>p_int_id debe ser clave unica</remarks>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        ' The m_db field initializer has already run when this body starts, so m_db is available
        ' here.
        Dim p_dtr As SqlDataReader = Nothing
        Dim p_cmd As DbCommand
        ' The text is a procedure name, and setting CommandType to StoredProcedure makes it run as
        ' one rather than as SQL text.
        p_cmd = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_entregable")
        p_cmd.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(p_cmd, "@p_id", DbType.Int32, p_id)

        Try
            p_dtr = m_db.ExecuteReader(p_cmd)

            ' When no row matches p_id, nothing is assigned and the object keeps its defaults, so
            ' a_int_id stays 0, which lets callers detect a missing record.
            If p_dtr.Read() Then
                ' Each column is copied only when it is not DBNull, detected by comparing the
                ' runtime type name, so a NULL column leaves the field at its default instead of
                ' failing the assignment.
                If p_dtr("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = p_dtr("id")
                    m_int_id = a_int_id
                End If
                If p_dtr("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = p_dtr("uid")
                End If
                If p_dtr("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = p_dtr("eid")
                End If
                If p_dtr("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = p_dtr("active")
                    m_bol_active = a_bol_active
                End If
                ' Column names read here use a dot, as in documento.proyecto_entregable, while the
                ' parameter names use underscores; both must match what the procedures actually
                ' return.
                If p_dtr("documento.proyecto_entregable").GetType().ToString() <> "System.DBNull" Then
                    a_str_documento_proyecto_entregable = p_dtr("documento.proyecto_entregable")
                    m_str_documento_proyecto_entregable = a_str_documento_proyecto_entregable
                End If
                If p_dtr("id_documento.proyecto").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento_proyecto = p_dtr("id_documento.proyecto")
                    m_int_id_documento_proyecto = a_int_id_documento_proyecto
                End If
                If p_dtr("id_entregable").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_entregable = p_dtr("id_entregable")
                    m_int_id_entregable = a_int_id_entregable
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing; the Finally block checks IsClosed, so the
            ' second close is skipped. Only the message of the original exception is carried in
            ' the new one.
            If Not p_dtr Is Nothing Then
                If Not p_dtr.IsClosed Then
                    p_dtr.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            If Not p_dtr Is Nothing Then
                If Not p_dtr.IsClosed Then
                    p_dtr.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza un(a) Documento del Proceso del Documento en la base de datos, (No se actualiza Id Unico)
    ''' </summary>
    ''' <returns>String con el mensaje de la Excepcion en caso de que ocurra</returns>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Returns an empty string on success or the exception message on failure, so callers must
        ' test the returned text because nothing is thrown.
        Dim p_int_regs_afectados As Integer
        Dim p_str_resultado As String = ""
        Dim p_cmd As DbCommand
        p_cmd = m_db.GetSqlStringCommand("upd_doc_documento_proyecto_entregable")
        p_cmd.CommandType = CommandType.StoredProcedure

        ' The id is always sent. Each other column is added only when its a_ value differs from
        ' the loaded m_ value. For example, if the row was loaded with active True and
        ' a_bol_active is set to False, the procedure receives @p_id, @p_active and the user id,
        ' and nothing else.
        m_db.AddInParameter(p_cmd, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(p_cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_documento_proyecto_entregable <> m_str_documento_proyecto_entregable Then
            m_db.AddInParameter(p_cmd, "@p_documento_proyecto_entregable", DbType.String, a_str_documento_proyecto_entregable)
        End If
        If a_int_id_documento_proyecto <> m_int_id_documento_proyecto Then
            m_db.AddInParameter(p_cmd, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        End If
        If a_int_id_entregable <> m_int_id_entregable Then
            m_db.AddInParameter(p_cmd, "@p_id_entregable", DbType.Int32, a_int_id_entregable)
        End If

        m_db.AddInParameter(p_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction the command joins it; without one, Enterprise Library opens and
            ' closes its own connection.
            If Not p_trn Is Nothing Then
                p_int_regs_afectados = m_db.ExecuteNonQuery(p_cmd, p_trn)
            Else
                p_int_regs_afectados = m_db.ExecuteNonQuery(p_cmd)
            End If
        Catch ex As System.Exception
            p_str_resultado = ex.Message
        End Try

        Return p_str_resultado
    End Function


    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' m_db is marked NonSerialized, so an instance that has been deserialized has m_db as
        ' Nothing; it is rebuilt here before use. Only this method performs the check.
        If m_db Is Nothing Then
            Dim p_cnx As capadatos.conexion
            p_cnx = New capadatos.conexion
            m_db = conexion.CrearBaseDatos(p_cnx.f_str_cadenaConexion)
        End If

        Dim p_dtr As SqlDataReader = Nothing
        Dim p_cmd As DbCommand
        p_cmd = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_entregable")
        Dim p_str_respuesta As String = ""
        ' uid and eid are stored on the instance before execution, so they keep the new values
        ' even if the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        p_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(p_cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(p_cmd, "@p_eid", DbType.String, m_str_eid)

        ' All columns are sent whatever their values; active is not passed, so its initial value
        ' is decided by the procedure.
        m_db.AddInParameter(p_cmd, "@p_documento_proyecto_entregable", DbType.String, a_str_documento_proyecto_entregable)
        m_db.AddInParameter(p_cmd, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        m_db.AddInParameter(p_cmd, "@p_id_entregable", DbType.Int32, a_int_id_entregable)

        m_db.AddInParameter(p_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(p_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                p_dtr = m_db.ExecuteReader(p_cmd, p_trn)
            Else
                p_dtr = m_db.ExecuteReader(p_cmd)
            End If
            ' The procedure is expected to return the new row's id in its first row, and that id
            ' is copied into a_int_id. An empty result gives the fixed message "No se insertó el
            ' registro" instead of an error.
            If p_dtr.Read Then
                a_int_id = p_dtr("id")
            Else
                p_str_respuesta = "No se insertó el registro"
            End If
        Catch ex As System.Exception
            p_str_respuesta = ex.Message
        Finally
            If Not p_dtr Is Nothing Then
                If Not p_dtr.IsClosed Then
                    p_dtr.Close()
                End If
            End If
        End Try

        Return p_str_respuesta
    End Function

    ''' <summary>
    ''' Unlike f_strActualizar, this always sends a_int_id and a_bol_active, whatever the loaded
    ''' snapshot holds. The actualizarX methods rely on this by setting those two fields before each
    ''' call. Errors come back as text prefixed with the class name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim p_int_regs_afectados As Integer
        Dim p_str_resultado As String = ""
        Dim p_cmd As DbCommand
        p_cmd = m_db.GetSqlStringCommand("act_doc_documento_proyecto_entregable")
        p_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(p_cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(p_cmd, "@p_active", DbType.Boolean, a_bol_active)


        m_db.AddInParameter(p_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                p_int_regs_afectados = m_db.ExecuteNonQuery(p_cmd, p_trn)
            Else
                p_int_regs_afectados = m_db.ExecuteNonQuery(p_cmd)
            End If
        Catch ex As System.Exception
            p_str_resultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try
        Return p_str_resultado
    End Function

    ''' <summary>
    ''' A shared variant for callers that hold only text values. It builds its own Database, so no
    ''' instance or loading is needed. p_trn may be Nothing, in which case the command runs without
    ''' a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim p_int_regs_afectados As Integer
        Dim p_str_resultado As String = ""
        Dim p_cmd As DbCommand
        Dim p_cnx As capadatos.conexion

        p_cnx = New capadatos.conexion
        Dim m_db As Database = conexion.CrearBaseDatos(p_cnx.f_str_cadenaConexion)
        p_cmd = m_db.GetSqlStringCommand("act_doc_documento_proyecto_entregable")
        p_cmd.CommandType = CommandType.StoredProcedure

        ' The CType conversion runs outside the Try, so a non-numeric p_int_id throws to the
        ' caller instead of being returned as text.
        m_db.AddInParameter(p_cmd, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact text "0" deactivates the row. "1", "" and "false" all produce True.
        m_db.AddInParameter(p_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        m_db.AddInParameter(p_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                p_int_regs_afectados = m_db.ExecuteNonQuery(p_cmd, p_trn)
            Else
                p_int_regs_afectados = m_db.ExecuteNonQuery(p_cmd)
            End If
        Catch ex As System.Exception
            p_str_resultado = " - f_strActivarXID : " + ex.Message
        End Try
        Return p_str_resultado
    End Function

    ''' <summary>
    ''' Obtiene el DataTable de doc_documento_proyecto_entregable
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' <remarks>Debe retornar un listado </remarks>
    Public Shared Function f_dttdoc_documento_proyecto_entregables(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        ' Each call creates its own Database, so this read never joins a caller's transaction.
        Dim p_dts As DataSet = New DataSet
        Dim p_cmd As DbCommand
        Dim p_cnx As capadatos.conexion

        p_cnx = New capadatos.conexion
        Dim m_db As Database = conexion.CrearBaseDatos(p_cnx.f_str_cadenaConexion)
        ' An empty eid selects the general procedure. Any other eid selects the _m variant, which
        ' also receives @p_eid.
        If p_str_eid = "" Then
            p_cmd = m_db.GetSqlStringCommand("sel_doc_documento_proyecto_entregables")
        Else
            p_cmd = m_db.GetSqlStringCommand("sel_doc_documento_proyecto_entregables_m")

            m_db.AddInParameter(p_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        p_cmd.CommandType = CommandType.StoredProcedure

        ' Empty filter, order or field-list strings are left out, so the procedure receives no
        ' value for them. Non-empty strings are passed as text to be interpreted by the procedure.
        If p_str_filtro <> "" Then m_db.AddInParameter(p_cmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(p_cmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(p_cmd, "@p_campos", DbType.String, p_str_campos)

        Try
            p_dts = m_db.ExecuteDataSet(p_cmd)
            ' Only the first result table is returned, renamed. A failure is rethrown with only
            ' its message, prefixed by the function name.
            p_dts.Tables(0).TableName = "doc_documento.proyecto_entregable"
            Return p_dts.Tables(0)
        Catch ex As System.Exception
            Throw New Exception("f_dttdoc_documento.proyecto_entregables : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Obtiene el DataTable para lista de doc_documento_proyecto_entregable
    ''' </summary>
    ''' <returns>DataTable</returns>
    ''' <remarks>Debe retornar solo id unico y un campo descriptivo</remarks>
    Public Shared Function f_dttListadoc_documento_proyecto_entregables(ByVal p_str_eid As String) As DataTable
        Dim p_dts As DataSet = New DataSet
        Dim p_cmd As DbCommand
        Dim p_cnx As capadatos.conexion

        p_cnx = New capadatos.conexion
        Dim m_db As Database = conexion.CrearBaseDatos(p_cnx.f_str_cadenaConexion)


        ' Same eid switch as the full listing, but with the lis_ procedures and no filter or order
        ' parameters.
        If p_str_eid = "" Then
            p_cmd = m_db.GetSqlStringCommand("lis_doc_documento_proyecto_entregables")
        Else
            p_cmd = m_db.GetSqlStringCommand("lis_doc_documento_proyecto_entregables_m")
            m_db.AddInParameter(p_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        p_cmd.CommandType = CommandType.StoredProcedure

        Try
            p_dts = m_db.ExecuteDataSet(p_cmd)
            p_dts.Tables(0).TableName = "doc_documento_proyecto_entregable"
            Return p_dts.Tables(0)
        Catch ex As System.Exception
            Throw New Exception(" - f_dttListadoc_documento.proyecto_entregables : " + ex.Message)
        End Try

    End Function


#Region "Auxliares"
    ''' <summary>
    ''' NonSerialized keeps the Database out of a serialized instance. Each new instance gets one
    ''' built from the connection string of conexion when it is constructed.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database = conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())

    ''' <summary>
    ''' Needs a_int_id to be set first, by loading or by inserting. Both descriptions are copied
    ''' only when the result is exactly one table with exactly one row; otherwise the previous
    ''' values remain.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim p_dts As DataSet = New DataSet
        Dim p_cmd As DbCommand
        p_cmd = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_entregable_aux")
        p_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(p_cmd, "@p_id", DbType.Int32, a_int_id)

        Try
            p_dts = m_db.ExecuteDataSet(p_cmd)
            If p_dts.Tables.Count = 1 AndAlso p_dts.Tables(0).Rows.Count = 1 Then
                a_str_documento_proyecto_aux = p_dts.Tables(0).Rows(0).Item("documento_proyecto")
                a_str_entregable_aux = p_dts.Tables(0).Rows(0).Item("entregable")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same ins_..._aux procedure as f_strInsertar_doc_documento_proyecto_entregable_aux,
    ''' with the same parameters, so the two calls behave the same.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_entregable_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_entregable_documento_proyecto_documento_proyecto As String, ByVal p_str_documento_proyecto_entregable_entregable_entregable As String, ByVal p_str_documento_proyecto_entregable_entregable_entregable_codigo As String) As String
        Dim p_dts As DataSet = New DataSet
        Dim p_str_resp As String = ""
        Dim p_cmd As DbCommand
        p_cmd = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_entregable_aux")
        p_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(p_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(p_cmd, "@p_documento_proyecto_entregable_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_entregable_documento_proyecto_documento_proyecto)
        m_db.AddInParameter(p_cmd, "@p_documento_proyecto_entregable_entregable_entregable", DbType.String, p_str_documento_proyecto_entregable_entregable_entregable)
        m_db.AddInParameter(p_cmd, "@p_documento_proyecto_entregable_entregable_entregable_codigo", DbType.String, p_str_documento_proyecto_entregable_entregable_entregable_codigo)

        Try
            p_dts = m_db.ExecuteDataSet(p_cmd)
            ' The answer is the v_count column from the first row of the last result table. If
            ' that table has no rows, the failed lookup is caught and its message is returned
            ' instead, so callers get either the count as text or an error message.
            p_str_resp = p_dts.Tables(p_dts.Tables.Count - 1).Rows(0).Item("v_count")
            p_dts.Dispose()
        Catch ex As Exception
            p_str_resp = ex.Message
        End Try

        Return p_str_resp
    End Function
    ''' <summary>
    ''' Returns either v_count from the last result table or the exception message. The two cases
    ''' can only be told apart by their content.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_proyecto_entregable_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_entregable_documento_proyecto_documento_proyecto As String, ByVal p_str_documento_proyecto_entregable_entregable_entregable As String, ByVal p_str_documento_proyecto_entregable_entregable_entregable_codigo As String) As String
        Dim p_dts As DataSet = New DataSet
        Dim p_str_resp As String = ""
        Dim p_cmd As DbCommand
        p_cmd = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_entregable_aux")
        p_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(p_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(p_cmd, "@p_documento_proyecto_entregable_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_entregable_documento_proyecto_documento_proyecto)
        m_db.AddInParameter(p_cmd, "@p_documento_proyecto_entregable_entregable_entregable", DbType.String, p_str_documento_proyecto_entregable_entregable_entregable)
        m_db.AddInParameter(p_cmd, "@p_documento_proyecto_entregable_entregable_entregable_codigo", DbType.String, p_str_documento_proyecto_entregable_entregable_entregable_codigo)

        Try
            p_dts = m_db.ExecuteDataSet(p_cmd)
            p_str_resp = p_dts.Tables(p_dts.Tables.Count - 1).Rows(0).Item("v_count")
            p_dts.Dispose()
        Catch ex As Exception
            p_str_resp = ex.Message
        End Try

        Return p_str_resp
    End Function

#End Region


    ''' <summary>
    ''' Makes the active entregables of one documento_proyecto equal to the given array, within one
    ''' transaction on a connection opened here. The a_ fields of this instance are used as scratch
    ''' space and, afterwards, hold the values from the last row processed.
    ''' </summary>
    Public Function f_str_actualizarXdocumento_proyecto(ByVal entregable() As Integer, ByVal p_int_iddocumento_proyecto As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String

        Dim p_str_resp As String = ""
        Dim p_cnx As System.Data.Common.DbConnection
        Dim p_trn As System.Data.Common.DbTransaction

        p_cnx = m_db.CreateConnection
        Using p_cnx
            p_cnx.Open()
            p_trn = p_cnx.BeginTransaction
            Try

                ' For project 12, the filter becomes "[id_documento.proyecto]=12". This read goes
                ' through the shared listing, which uses its own Database, so it runs outside
                ' p_trn and sees only committed rows.
                Dim dtae As DataTable = f_dttdoc_documento_proyecto_entregables("[id_documento.proyecto]=" & p_int_iddocumento_proyecto, "", "id,[id_entregable],active", p_str_eid)
                ' First pass: every existing link of the project is deactivated, so any entregable
                ' missing from the array ends up inactive.
                Me.a_bol_active = False
                For Each dra As DataRow In dtae.Rows
                    Me.a_int_id = dra.Item("id")
                    p_str_resp = p_str_resp & Me.f_strActivar(p_trn)
                Next

                ' Second pass: for existing links to entregables 3 and 5 with input {5, 7}, the
                ' row for 5 is reactivated, 7 is inserted, and 3 stays inactive. An empty array
                ' leaves every link inactive.
                For Each r As Integer In entregable
                    Me.a_bol_active = False
                    For Each dra As DataRow In dtae.Rows
                        ' a_bol_active doubles as the "found" flag: it becomes True only when a
                        ' matching existing row is reactivated.
                        If r = dra.Item("id_entregable") Then
                            Me.a_bol_active = True
                            Me.a_int_id = dra.Item("id")
                            p_str_resp = p_str_resp & Me.f_strActivar(p_trn)
                            Exit For
                        End If
                    Next
                    ' No existing row matched, so a new link is inserted inside the same
                    ' transaction. A value repeated in the array with no existing row is inserted
                    ' once per occurrence, because dtae is not refreshed between iterations.
                    If Me.a_bol_active = False Then
                        Me.a_int_id_documento_proyecto = p_int_iddocumento_proyecto
                        Me.a_int_id_entregable = r
                        p_str_resp = p_str_resp & Me.f_strInsertar(p_str_uid, p_str_eid, p_trn)
                    End If
                Next
                ' f_strActivar and f_strInsertar return errors as text instead of throwing, so a
                ' nonempty result is the only sign that a step failed; then the transaction is rolled back.
                If p_str_resp = "" Then
                    p_trn.Commit()
                Else
                    p_trn.Rollback()
                End If

            Catch ex As Exception
                ' An exception thrown by the listing or the loop rolls back whatever had been
                ' done. If the rollback itself fails, its type and message are appended as well,
                ' so the returned text holds every error.
                Try
                    p_trn.Rollback()
                    p_str_resp = p_str_resp & ex.Message
                Catch ex2 As Exception
                    p_str_resp = p_str_resp & String.Concat("Rollback Exception Type: ", ex2.GetType())
                    p_str_resp = p_str_resp & " - Message: " & ex2.Message
                End Try
            Finally
                ' The connection is closed here, and the Using block then disposes it.
                p_cnx.Close()
            End Try
        End Using

        Return p_str_resp
    End Function

    ''' <summary>
    ''' Mirror of f_str_actualizarXdocumento_proyecto with the roles swapped: it makes the active
    ''' documento_proyecto links of one entregable equal to the given array, in one transaction.
    ''' </summary>
    Public Function f_str_actualizarXentregable(ByVal documento_proyecto() As Integer, ByVal p_int_identregable As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String

        Dim p_str_resp As String = ""
        Dim p_cnx As System.Data.Common.DbConnection
        Dim p_trn As System.Data.Common.DbTransaction

        p_cnx = m_db.CreateConnection
        Using p_cnx
            p_cnx.Open()
            p_trn = p_cnx.BeginTransaction
            Try

                ' The filter selects the rows for this entregable. The listing runs outside p_trn,
                ' and the field list asks for the project column so it can be matched in the
                ' second pass.
                Dim dtae As DataTable = f_dttdoc_documento_proyecto_entregables("[id_entregable]=" & p_int_identregable, "", "id,[id_documento.proyecto],active", p_str_eid)
                Me.a_bol_active = False
                For Each dra As DataRow In dtae.Rows
                    Me.a_int_id = dra.Item("id")
                    p_str_resp = p_str_resp & Me.f_strActivar(p_trn)
                Next

                ' For each requested project, the existing row is reactivated if there is one;
                ' otherwise a new link is inserted. Duplicates in the array behave as in the
                ' project-based version.
                For Each r As Integer In documento_proyecto
                    Me.a_bol_active = False
                    For Each dra As DataRow In dtae.Rows
                        If r = dra.Item("id_documento.proyecto") Then
                            Me.a_bol_active = True
                            Me.a_int_id = dra.Item("id")
                            p_str_resp = p_str_resp & Me.f_strActivar(p_trn)
                            Exit For
                        End If
                    Next
                    If Me.a_bol_active = False Then
                        Me.a_int_id_entregable = p_int_identregable
                        Me.a_int_id_documento_proyecto = r
                        p_str_resp = p_str_resp & Me.f_strInsertar(p_str_uid, p_str_eid, p_trn)
                    End If
                Next
                ' Because errors from f_strActivar and f_strInsertar are accumulated as text, any
                ' non-empty result rolls back the whole set.
                If p_str_resp = "" Then
                    p_trn.Commit()
                Else
                    p_trn.Rollback()
                End If

            Catch ex As Exception
                ' Rollback failures are appended to the returned text instead of being thrown.
                Try
                    p_trn.Rollback()
                    p_str_resp = p_str_resp & ex.Message
                Catch ex2 As Exception
                    p_str_resp = p_str_resp & String.Concat("Rollback Exception Type: ", ex2.GetType())
                    p_str_resp = p_str_resp & " - Message: " & ex2.Message
                End Try
            Finally
                ' The connection is closed whether the transaction was committed or rolled back.
                p_cnx.Close()
            End Try
        End Using

        Return p_str_resp
    End Function

End Class
End Namespace
