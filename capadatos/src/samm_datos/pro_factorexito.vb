' Reads, inserts, updates and switches the active flag of one success-factor record tied to a
' project document id, all through stored procedures on an Enterprise Library Database. A record
' loaded by id fills both the public a_ fields and their private m_ twins, and the m_ copies act
' as a snapshot so that f_strActualizar sends only the columns whose a_ value has changed.
' Instance methods use the m_db built in the constructors, while the shared methods build their
' own Database on each call. Save methods return an error message, empty on success, whereas
' loading and listing methods throw.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' Serialization copies every field except m_db, which is marked NonSerialized below.
''' </summary>
<Serializable()> _
Public Class pro_factorexito
#Region "attributes"
    ''' <summary>
    ''' The a_ fields are the values callers read and edit; the save methods send them to the
    ''' database.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_factorexito As String = ""
    Public a_str_factorexito_codigo As String = ""
    Public a_int_id_documento_proyecto As Integer = 0
    ''' <summary>
    ''' Filled only by f_str_enlazarAuxiliares; no save method sends it.
    ''' </summary>
    Public a_str_documento_proyecto_aux As String = ""
    ''' <summary>
    ''' The m_ fields are assigned only in the loading constructor, so after the one-argument
    ''' constructor they keep these defaults, and f_strActualizar compares against them. No method
    ''' refreshes them after a save, so a second f_strActualizar on the same object sends the same
    ''' changed columns again.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_factorexito As String = ""
    Private m_str_factorexito_codigo As String = ""
    Private m_int_id_documento_proyecto As Integer = 0
    Private m_str_documento_proyecto_aux As String = ""

    ''' <summary>
    ''' Set from the loaded row or from the arguments of f_strInsertar, and exposed only through the
    ''' getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Given to every constructor; sent as the modifying user on update and activate, and as both
    ''' creating and modifying user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' After deserialization this is Nothing; only f_strInsertar rebuilds it, so the other instance
    ''' methods need an object built by a constructor.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database
#End Region

    Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

#Region "Constructor"
    ''' <summary>
    ''' Prepares a new record: only the connection and user are set, all fields keep their defaults,
    ''' and f_strInsertar is the expected next call.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        'creo la base de datos
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with the given id. If the procedure returns no row, no error is raised and
    ''' every field keeps its default, so a_int_id stays 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        'creo la base de datos
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim dtrReader As SqlClient.SqlDataReader = Nothing
        ' The procedure name goes through GetSqlStringCommand, and switching CommandType to
        ' StoredProcedure makes it run as a procedure call.
        Dim objCommand As DbCommand = m_db.GetSqlStringCommand("reg_pro_factorexito")
        objCommand.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        ' se añade los parametros
        m_db.AddInParameter(objCommand, "@p_id", DbType.Int32, p_id)
        Try
            'se ejecuta la función
            dtrReader = m_db.ExecuteReader(objCommand)

            ' Only the first row is read; any further rows are ignored.
            If dtrReader.Read() Then  'si el registro existe
                'Proceso de asignación de resultados a variables locales
                If (dtrReader("id").GetType().ToString() <> "System.DBNull") Then
                    a_int_id = dtrReader("id")
                    m_int_id = a_int_id
                End If
                If (dtrReader("uid").GetType().ToString() <> "System.DBNull") Then
                    m_str_uid = dtrReader("uid")
                End If
                If (dtrReader("eid").GetType().ToString() <> "System.DBNull") Then
                    m_str_eid = dtrReader("eid")
                End If
                If (dtrReader("active").GetType().ToString() <> "System.DBNull") Then
                    a_bol_active = dtrReader("active")
                    m_bol_active = a_bol_active
                End If
                If (dtrReader("factorexito").GetType().ToString() <> "System.DBNull") Then
                    a_str_factorexito = dtrReader("factorexito")
                    m_str_factorexito = a_str_factorexito
                End If
                If (dtrReader("factorexito_codigo").GetType().ToString() <> "System.DBNull") Then
                    a_str_factorexito_codigo = dtrReader("factorexito_codigo")
                    m_str_factorexito_codigo = a_str_factorexito_codigo
                End If
                ' The column name contains a dot and must match the name in the procedure's result
                ' set exactly.
                If (dtrReader("id_documento.proyecto").GetType().ToString() <> "System.DBNull") Then
                    a_int_id_documento_proyecto = dtrReader("id_documento.proyecto")
                    m_int_id_documento_proyecto = a_int_id_documento_proyecto
                End If
            End If
        Catch ex As Exception
            ' The reader is closed here before rethrowing, and the IsClosed check in Finally keeps
            ' it from being closed twice. The new exception carries only the message, prefixed
            ' with the class name.
            If Not dtrReader Is Nothing Then
                If Not dtrReader.IsClosed Then
                    dtrReader.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message())
        Finally
            If Not dtrReader Is Nothing Then
                If Not dtrReader.IsClosed Then dtrReader.Close()
            End If
        End Try
    End Sub

#End Region

#Region " Metodos Generador "

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim iresultado As Integer
        Dim strError As String = ""
        Dim objCommand As DbCommand

        objCommand = m_db.GetSqlStringCommand("upd_pro_factorexito")
        objCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(objCommand, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(objCommand, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_factorexito <> m_str_factorexito Then m_db.AddInParameter(objCommand, "@p_factorexito", DbType.String, a_str_factorexito)
        If a_str_factorexito_codigo <> m_str_factorexito_codigo Then m_db.AddInParameter(objCommand, "@p_factorexito_codigo", DbType.String, a_str_factorexito_codigo)
        If a_int_id_documento_proyecto <> m_int_id_documento_proyecto Then m_db.AddInParameter(objCommand, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        m_db.AddInParameter(objCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        ' The affected-row count in iresultado is never checked, so an update that touches no row
        ' still returns an empty string.
        Try
            ' When a transaction is passed, the command runs inside it and committing or rolling
            ' back is left to the caller.
            If Not p_trn Is Nothing Then
                iresultado = m_db.ExecuteNonQuery(objCommand, p_trn)
            Else
                'la manda actualizar
                iresultado = m_db.ExecuteNonQuery(objCommand)
            End If
        Catch e As Exception
            strError = e.Message()
        End Try
        Return strError
    End Function

    ''' <summary>
    ''' Stores uid and eid on the object, sends every editable field except active, and passes the
    ''' same user as creator and modifier. The new id is read from the first row the procedure
    ''' returns.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        ' Rebuilds the connection when it is missing, as it is after deserialization.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim dtrConsulta As SqlClient.SqlDataReader = Nothing
        Dim objCommand As DbCommand = m_db.GetSqlStringCommand("ins_pro_factorexito")
        Dim strError As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        objCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(objCommand, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(objCommand, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(objCommand, "@p_factorexito", DbType.String, a_str_factorexito)
        m_db.AddInParameter(objCommand, "@p_factorexito_codigo", DbType.String, a_str_factorexito_codigo)
        m_db.AddInParameter(objCommand, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        m_db.AddInParameter(objCommand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(objCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                dtrConsulta = m_db.ExecuteReader(objCommand, p_trn)
            Else
                dtrConsulta = m_db.ExecuteReader(objCommand)
            End If
            ' If no row comes back, the insert is reported as failed through the returned message.
            If dtrConsulta.Read Then
                a_int_id = dtrConsulta("id")
            Else
                strError = "No se insertó el registro"
            End If
        Catch ex As Exception
            strError = ex.Message
        Finally
            If Not dtrConsulta Is Nothing Then
                If dtrConsulta.IsClosed = False Then
                    dtrConsulta.Close()
                End If
            End If
        End Try
        Return strError
    End Function

    ''' <summary>
    ''' Unlike f_strActualizar, this always sends a_bol_active, whether or not it has changed.
    ''' Errors are returned prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim iresultado As Integer
        Dim strError As String = ""
        Dim objCommand As DbCommand

        objCommand = m_db.GetSqlStringCommand("act_pro_factorexito")
        objCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(objCommand, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(objCommand, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(objCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                iresultado = m_db.ExecuteNonQuery(objCommand, p_trn)
            Else
                'la manda activar
                iresultado = m_db.ExecuteNonQuery(objCommand)
            End If
        Catch e As Exception
            strError = Me.GetType.Name & " - f_strActivar : " & e.Message()
        End Try

        Return strError
    End Function


    ''' <summary>
    ''' Shared form for callers that only have an id. The id arrives as a string and CInt runs
    ''' outside the Try, so a non-numeric id throws instead of returning a message. The flag string
    ''' "0" means False and every other value, "" included, means True. p_trn must be given but may
    ''' be Nothing.
    ''' </summary>
    Public Overloads Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim iresultado As Integer
        Dim strError As String = ""

        'se crea la base de datos
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim objCommand As DbCommand = db.GetSqlStringCommand("act_pro_factorexito")
        objCommand.CommandType = CommandType.StoredProcedure

        db.AddInParameter(objCommand, "@p_id", DbType.Int32, CInt(p_int_id))
        db.AddInParameter(objCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(objCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                iresultado = db.ExecuteNonQuery(objCommand, p_trn)
            Else
                'la manda activar
                iresultado = db.ExecuteNonQuery(objCommand)
            End If
        Catch e As Exception
            strError = " - f_strActivarXID : " & e.Message()
        End Try

        Return strError
    End Function

    ''' <summary>
    ''' A non-empty eid picks the variant procedure ending in _m and passes the eid; an empty eid
    ''' uses the plain procedure. Filter, order and field list are each sent only when non-empty, so
    ''' "" means the parameter is left out. Only the first result table is returned, renamed to
    ''' pro_factorexito.
    ''' </summary>
    Public Shared Function f_dttpro_factorexitos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim dtsResultado As New DataSet
        Dim objCommand As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            objCommand = db.GetSqlStringCommand("sel_pro_factorexitos")
        Else
            objCommand = db.GetSqlStringCommand("sel_pro_factorexitos_m")
            db.AddInParameter(objCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        objCommand.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then
            db.AddInParameter(objCommand, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(objCommand, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(objCommand, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            dtsResultado = db.ExecuteDataSet(objCommand)
            dtsResultado.Tables(0).TableName = "pro_factorexito"
            f_dttpro_factorexitos = dtsResultado.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttpro_factorexitos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses between the two procedures by eid in the same way as f_dttpro_factorexitos, with no
    ''' filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListapro_factorexitos(ByVal p_str_eid As String) As DataTable
        Dim dtsResultado As New DataSet
        Dim objCommand As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            objCommand = db.GetSqlStringCommand("lis_pro_factorexitos")
        Else
            objCommand = db.GetSqlStringCommand("lis_pro_factorexitos_m")
            db.AddInParameter(objCommand, "@p_eid", DbType.String, p_str_eid)
        End If
        objCommand.CommandType = CommandType.StoredProcedure

        Try
            dtsResultado = db.ExecuteDataSet(objCommand)
            dtsResultado.Tables(0).TableName = "pro_factorexito"
            Return dtsResultado.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListapro_factorexitos : " & ex.Message)
        End Try

    End Function

#End Region

#Region " Metodos de Enlazar Auxiliares "

    ''' <summary>
    ''' Loads the display text of the related project document for the record in a_int_id, so the id
    ''' must be set first. The field is updated only when the result has exactly one table holding
    ''' exactly one row; any other shape leaves it unchanged.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim dtsAuxiliares As New DataSet
        Dim objCommand As DbCommand = m_db.GetSqlStringCommand("reg_pro_factorexito_aux")
        objCommand.CommandType = CommandType.StoredProcedure
        '' se añade los parametros
        m_db.AddInParameter(objCommand, "@p_id", DbType.Int32, a_int_id)

        Try
            'se ejecuta la función
            dtsAuxiliares = m_db.ExecuteDataSet(objCommand)
            If dtsAuxiliares.Tables.Count = 1 Then
                If dtsAuxiliares.Tables(0).Rows.Count = 1 Then

                    'Proceso de asignación de resultados a variables locales
                    a_str_documento_proyecto_aux = dtsAuxiliares.Tables(0).Rows(0).Item("documento_proyecto")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Metodos Otros"
    ''' <summary>
    ''' Calls the same procedure with the same three parameters as
    ''' f_strInsertar_pro_factorexito_aux, so the two methods behave alike.
    ''' </summary>
    Public Function f_strActualizar_pro_factorexito_aux(ByVal p_str_uid As String, ByVal p_str_factorexito As String, ByVal p_str_factorexito_codigo As String) As String
        Dim dtsResultado As New DataSet
        Dim Resultado As String = ""
        Dim objCommand As DbCommand

        objCommand = m_db.GetSqlStringCommand("ins_pro_factorexito_aux")
        objCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(objCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(objCommand, "@p_factorexito", DbType.String, p_str_factorexito)
        m_db.AddInParameter(objCommand, "@p_factorexito_codigo", DbType.String, p_str_factorexito_codigo)

        Try
            dtsResultado = m_db.ExecuteDataSet(objCommand)
            ' The result is the v_count column of the first row in the last table returned,
            ' converted to a string. When that table has no rows, Rows(0) throws and the exception
            ' message is returned instead, so a caller sees a string in either case.
            Resultado = dtsResultado.Tables(dtsResultado.Tables.Count - 1).Rows(0).Item("v_count")
            ' The DataSet is disposed only on the success path.
            dtsResultado.Dispose()
        Catch ex As Exception
            Resultado = ex.Message
        End Try

        Return Resultado
    End Function

    ''' <summary>
    ''' Returns either v_count or an exception message as a string, so a caller has to tell a count
    ''' from an error by its content.
    ''' </summary>
    Public Function f_strInsertar_pro_factorexito_aux(ByVal p_str_uid As String, ByVal p_str_factorexito As String, ByVal p_str_factorexito_codigo As String) As String
        Dim dtsResultado As New DataSet
        Dim Resultado As String = ""
        Dim objCommand As DbCommand

        objCommand = m_db.GetSqlStringCommand("ins_pro_factorexito_aux")
        objCommand.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(objCommand, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(objCommand, "@p_factorexito", DbType.String, p_str_factorexito)
        m_db.AddInParameter(objCommand, "@p_factorexito_codigo", DbType.String, p_str_factorexito_codigo)

        Try
            dtsResultado = m_db.ExecuteDataSet(objCommand)
            Resultado = dtsResultado.Tables(dtsResultado.Tables.Count - 1).Rows(0).Item("v_count")
            dtsResultado.Dispose()
        Catch ex As Exception
            Resultado = ex.Message
        End Try

        Return Resultado
    End Function

#End Region

End Class
End Namespace
