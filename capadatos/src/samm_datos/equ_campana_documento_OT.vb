' Maps one row of the link between a campaign and an OT document to an object, and runs that row's
' stored procedures for reading, inserting, updating and activating it, plus shared queries that
' return filtered or listed tables. Each instance keeps two copies of the editable columns: public
' a_ fields that the caller edits, and private m_ fields filled when the row is loaded.
' f_strActualizar sends only the columns whose two copies differ. Instance methods rely on m_db,
' which both constructors create. The two actualizarX methods combine the filtered query,
' f_strActivar and f_strInsertar in one transaction, so that the active links of a campaign or of
' a document match an array of ids.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data
Namespace capadatos.samm_datos
''' <summary>
''' The class is Serializable, but the database handle is excluded from serialization. A
''' deserialized instance therefore has m_db as Nothing, and f_strInsertar is the only method here
''' that rebuilds it before use.
''' </summary>
<Serializable()>
Public Class equ_campana_documento_OT 

#Region "Atributos y/o Propiedades"

    ''' <summary>
    ''' Editable values. The Integer fields start at 0, because Nothing means 0 for a value type. A
    ''' new instance therefore inserts campaign 0 and document 0 unless the caller sets them. Active
    ''' starts as True.
    ''' </summary>
    Public a_int_id As Integer = Nothing
    Public a_bol_active As Boolean = True
    Public a_str_campana_documento_OT As String = ""
    Public a_int_id_campana As Integer = Nothing
    Public a_str_campana_aux As String = ""
    Public a_int_id_documento_ot As Integer = Nothing
    Public a_str_documento_ot_aux As String = ""


    ''' <summary>
    ''' Values as read by the id constructor. f_strActualizar compares each a_ field with its m_
    ''' twin to decide which optional parameters to send. These copies are not refreshed after an
    ''' update or insert, so a later update on the same instance still compares against the
    ''' originally loaded values.
    ''' </summary>
    Private m_int_id As Integer = Nothing
    Private m_bol_active As Boolean = True
    Private m_str_campana_documento_OT As String = ""
    Private m_int_id_campana As Integer = Nothing
    Private m_str_campana_aux As String = ""
    Private m_int_id_documento_ot As Integer = Nothing
    Private m_str_documento_ot_aux As String = ""

    ''' <summary>
    ''' Set only by the id constructor, from the uid and eid columns, or by f_strInsertar, from its
    ''' arguments. They stay empty otherwise.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' The acting user's id. It is sent as the modifier on update and activation, and as both
    ''' creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = Nothing

    <NonSerialized()> Private m_db As Database


#End Region

#Region "Metodos reservados para habilitar/deshabilitar codigo en las capas de presentacion"
    ''' <summary>
    ''' Plain getters. The stored uid, eid and user id have no setters, so only the constructors and
    ''' f_strInsertar change them.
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
#End Region

#Region "Constructores"

    ''' <summary>
    ''' Builds an empty instance meant for inserting. It makes no database call.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads the row with the given id through reg_equ_campana_documento_OT. If no row comes back,
    ''' every field keeps its default and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim dr As SqlDataReader = Nothing
        ' GetSqlStringCommand only builds the command. Setting CommandType next makes the name run
        ' as a stored procedure.
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_campana_documento_OT")
        comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(comando, "@p_id", DbType.Int32, p_id)

        Try
            dr = CType(m_db.ExecuteReader(comando), SqlDataReader)

            ' Only the first row is read. Each column is copied only when it is not DBNull, so a
            ' null column leaves the default in place. Each editable value goes into both its a_
            ' and m_ copy, so a freshly loaded instance shows no pending changes.
            If dr.Read Then

                If dr("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CType(dr("id"), Integer)
                    m_int_id = a_int_id
                End If
                If dr("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CType(dr("uid"), String)
                If dr("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CType(dr("eid"), String)
                If dr("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CType(dr("active"), Boolean)
                    m_bol_active = a_bol_active
                End If

                ' The result columns use dotted names ("campana_documento.OT", "id_documento.ot"),
                ' while the procedure parameters use underscores.
                If dr("campana_documento.OT").GetType().ToString() <> "System.DBNull" Then
                    a_str_campana_documento_OT = CType(dr("campana_documento.OT"), String)
                    m_str_campana_documento_OT = a_str_campana_documento_OT
                End If

                If dr("id_campana").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_campana = CType(dr("id_campana"), Integer)
                    m_int_id_campana = a_int_id_campana
                End If

                If dr("id_documento.ot").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento_ot = CType(dr("id_documento.ot"), Integer)
                    m_int_id_documento_ot = a_int_id_documento_ot
                End If

            End If

        Catch ex As Exception

            ' The reader is closed here before rethrowing. The Finally block checks IsClosed
            ' again, so it skips a second close.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If

            ' Wraps the error with the type name, giving text such as "equ_campana_documento_OT-
            ' New   : " followed by the original message. The original exception is not kept as an
            ' inner exception.
            Throw New Exception(Me.GetType.Name + "- New   : " & ex.Message)
        Finally

            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If

        End Try

    End Sub
#End Region

#Region "Metodos Generador"

#Region "Metodos de Instancia"
    ''' <summary>
    ''' Updates the row identified by a_int_id. It returns an empty string on success or the
    ''' exception text on failure, and never throws for database errors. The affected-row count is
    ''' not checked, so an id with no matching row still returns empty.
    ''' </summary>
    Public Function f_strActualizar(Optional p_trn As Common.DbTransaction = Nothing) As String
        Dim intReg As Integer
        Dim v_str_resultado As String = ""
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("upd_equ_campana_documento_OT")
        comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(comando, "@p_id", DbType.Int32, a_int_id)
        ' A parameter is added only when its a_ value differs from the loaded m_ value. For
        ' example, changing only a_int_id_campana from 4 to 9 sends just @p_id, @p_id_campana and
        ' the user. The _aux name fields are never sent.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(comando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_campana_documento_OT <> m_str_campana_documento_OT Then m_db.AddInParameter(comando, "@p_campana_documento_OT", DbType.String, a_str_campana_documento_OT)
        If a_int_id_campana <> m_int_id_campana Then m_db.AddInParameter(comando, "@p_id_campana", DbType.Int32, a_int_id_campana)
        If a_int_id_documento_ot <> m_int_id_documento_ot Then m_db.AddInParameter(comando, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)

        m_db.AddInParameter(comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction, the command joins it and the caller decides whether to commit or
            ' roll back. Without one, the command runs on its own connection.
            If Not p_trn Is Nothing Then
                intReg = m_db.ExecuteNonQuery(comando, p_trn)
            Else
                intReg = m_db.ExecuteNonQuery(comando)
            End If
        Catch ex As Exception
            v_str_resultado = ex.Message
        End Try

        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Inserts a new row and stores the generated id in a_int_id. It returns empty on success, "No
    ''' se insertó el registro" when the procedure returns no row, or the exception text. The active
    ''' flag is not sent, so the new row's active value is left to the procedure.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional p_trn As Common.DbTransaction = Nothing) As String

        ' Recreates the database handle when it is missing, as it is after deserialization.
        If m_db Is Nothing Then
            m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        End If

        Dim dr As SqlDataReader = Nothing
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_campana_documento_OT")
        Dim v_str_resultado As String = ""

        ' The given uid and eid are kept on the instance before the call, even if the insert then
        ' fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(comando, "@p_campana_documento_OT", DbType.String, a_str_campana_documento_OT)
        m_db.AddInParameter(comando, "@p_id_campana", DbType.Int32, a_int_id_campana)
        m_db.AddInParameter(comando, "@p_id_documento_ot", DbType.Int32, a_int_id_documento_ot)
        m_db.AddInParameter(comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If Not p_trn Is Nothing Then
                dr = CType(m_db.ExecuteReader(comando, p_trn), SqlDataReader)
            Else
                dr = CType(m_db.ExecuteReader(comando), SqlDataReader)
            End If


            ' The procedure is expected to return the new id in the first row. Only that id is
            ' read back; the m_ copies are left unchanged.
            If dr.Read Then

                a_int_id = CType(dr("id"), Integer)

            Else

                v_str_resultado = "No se insertó el registro"

            End If


        Catch ex As Exception

            v_str_resultado = ex.Message

        Finally

            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
            End If

        End Try

        Return v_str_resultado
    End Function

    ''' <summary>
    ''' Sets the active flag of row a_int_id to a_bol_active, always sending both values, unlike
    ''' f_strActualizar. A failure is returned as text prefixed with the type and method name rather
    ''' than thrown.
    ''' </summary>
    Public Function f_strActivar(Optional p_trn As Common.DbTransaction = Nothing) As String
        Dim intReg As Integer
        Dim v_str_resultado As String = ""
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("act_equ_campana_documento_OT")
        comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(comando, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try

            If Not p_trn Is Nothing Then
                intReg = m_db.ExecuteNonQuery(comando, p_trn)
            Else
                intReg = m_db.ExecuteNonQuery(comando)
            End If

        Catch ex As Exception
            v_str_resultado = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try

        Return v_str_resultado
    End Function
#End Region

#Region "Metodos Estaticos"

    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and flag as strings and creates its own
    ''' database handle. The transaction argument is required but may be Nothing to run without a
    ''' transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, p_trn As Common.DbTransaction) As String

        Dim intReg As Integer
        Dim p_strResultado As String = ""
        Dim m_db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("act_equ_campana_documento_OT")
        comando.CommandType = CommandType.StoredProcedure

        ' The id conversion runs before the Try, so a non-numeric id such as "abc" throws an
        ' exception instead of coming back as text.
        m_db.AddInParameter(comando, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        ' Only the exact string "0" means inactive. "1", "", "False" or any other text all send
        ' True.
        m_db.AddInParameter(comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        m_db.AddInParameter(comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try

            If Not p_trn Is Nothing Then
                intReg = m_db.ExecuteNonQuery(comando, p_trn)
            Else
                intReg = m_db.ExecuteNonQuery(comando)
            End If

        Catch ex As Exception
            p_strResultado = " - f_strActivarXID : " & ex.Message
        End Try

        Return p_strResultado
    End Function

    ''' <summary>
    ''' Returns rows chosen by a filter, an order and a field list, each passed to the procedure as
    ''' text. Errors are rethrown, wrapped with the method name.
    ''' </summary>
    Public Shared Function f_dttequ_campana_documento_OTes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim p_dtsDatos As New DataSet
        Dim m_db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim comando As Common.DbCommand
        ' An empty eid selects the plain procedure. Any other value selects the _m variant and
        ' passes the eid to it.
        If p_str_eid = "" Then
            comando = m_db.GetSqlStringCommand("sel_equ_campana_documento_OTes")
        Else
            comando = m_db.GetSqlStringCommand("sel_equ_campana_documento_OTes_m")
            m_db.AddInParameter(comando, "@p_eid", DbType.String, p_str_eid)
        End If

        comando.CommandType = CommandType.StoredProcedure

        ' Empty arguments are left out, so the procedure applies its own defaults. The filter is
        ' sent as raw text, for example "[id_campana]=7" from f_str_actualizarXcampana.
        If p_str_filtro <> "" Then m_db.AddInParameter(comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then m_db.AddInParameter(comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then m_db.AddInParameter(comando, "@p_campos", DbType.String, p_str_campos)
        Try
            p_dtsDatos = m_db.ExecuteDataSet(comando)
            ' Only the first result table is returned, renamed with a dotted name.
            ' f_dttListaequ_campana_documento_OTes names its table with an underscore instead.
            p_dtsDatos.Tables(0).TableName = "equ_campana_documento.OT"
            Return p_dtsDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttequ_campana_documento.OTes : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the full list for the eid. It picks the plain or _m procedure the same way as the
    ''' filtered query and sends no filter, order or field arguments.
    ''' </summary>
    Public Shared Function f_dttListaequ_campana_documento_OTes(ByVal p_str_eid As String) As DataTable

        Dim p_dtsDatos As New DataSet
        Dim m_db As Database = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim comando As Common.DbCommand
        If p_str_eid = "" Then
            comando = m_db.GetSqlStringCommand("lis_equ_campana_documento_OTes")
        Else
            comando = m_db.GetSqlStringCommand("lis_equ_campana_documento_OTes_m")
            m_db.AddInParameter(comando, "@p_eid", DbType.String, p_str_eid)
        End If
        comando.CommandType = CommandType.StoredProcedure


        Try
            p_dtsDatos = m_db.ExecuteDataSet(comando)
            p_dtsDatos.Tables(0).TableName = "equ_campana_documento_OT"
            Return p_dtsDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaequ_campana_documento.OTes : " & ex.Message)
        End Try

    End Function

#End Region
#End Region

#Region "Metodos Custom"

#Region "Metodos de Instancia"

    ''' <summary>
    ''' Fills a_str_campana_aux and a_str_documento_ot_aux from reg_equ_campana_documento_OT_aux for
    ''' the current a_int_id. Errors are rethrown, wrapped with the type and method name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim m_dtsDatos As New DataSet

        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_campana_documento_OT_aux")
        comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(comando, "@p_id", DbType.Int32, a_int_id)

        Try

            m_dtsDatos = m_db.ExecuteDataSet(comando)
            ' The names are copied only when exactly one table with exactly one row comes back.
            ' Zero or several rows leave the previous values untouched.
            If m_dtsDatos.Tables.Count = 1 Then
                If m_dtsDatos.Tables(0).Rows.Count = 1 Then
                    a_str_campana_aux = CType(m_dtsDatos.Tables(0).Rows(0)("campana"), String)
                    a_str_documento_ot_aux = CType(m_dtsDatos.Tables(0).Rows(0)("documento_ot"), String)

                End If
            End If

        Catch ex As Exception

            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Runs ins_equ_campana_documento_OT_aux with the uid and three text values. It returns the
    ''' v_count column of the first row of the last result table, as text. Errors also come back as
    ''' their message, so a count and an error are both plain strings.
    ''' </summary>
    Public Function f_strActualizar_equ_campana_documento_OT_aux(ByVal p_str_uid As String, ByVal p_str_campana_documento_OT_campana_campana As String, ByVal p_str_campana_documento_OT_campana_campana_codigo As String, ByVal p_str_campana_documento_OT_documento_ot_documento_ot As String) As String

        Dim m_dtsDatos As New DataSet
        Dim p_strResultado As String = ""

        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_campana_documento_OT_aux")
        comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(comando, "@p_campana_documento_OT_campana_campana", DbType.String, p_str_campana_documento_OT_campana_campana)
        m_db.AddInParameter(comando, "@p_campana_documento_OT_campana_campana_codigo", DbType.String, p_str_campana_documento_OT_campana_campana_codigo)
        m_db.AddInParameter(comando, "@p_campana_documento_OT_documento_ot_documento_ot", DbType.String, p_str_campana_documento_OT_documento_ot_documento_ot)

        Try

            m_dtsDatos = m_db.ExecuteDataSet(comando)
            ' Tables.Count - 1 picks the last result set, so any earlier result sets are ignored.
            ' An empty last table raises an error, which is returned as text.
            p_strResultado = CType(m_dtsDatos.Tables(m_dtsDatos.Tables.Count - 1).Rows(0)("v_count"), String)
            m_dtsDatos.Dispose()

        Catch ex As Exception

            p_strResultado = ex.Message

        End Try

        Return p_strResultado

    End Function

    ''' <summary>
    ''' Runs the same procedure with the same parameters as
    ''' f_strActualizar_equ_campana_documento_OT_aux, so both return the same result for the same
    ''' input.
    ''' </summary>
    Public Function f_strInsertar_equ_campana_documento_OT_aux(ByVal p_str_uid As String, ByVal p_str_campana_documento_OT_campana_campana As String, ByVal p_str_campana_documento_OT_campana_campana_codigo As String, ByVal p_str_campana_documento_OT_documento_ot_documento_ot As String) As String

        Dim m_dtsDatos As New DataSet
        Dim p_strResultado As String = ""

        Dim comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_campana_documento_OT_aux")
        comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(comando, "@p_campana_documento_OT_campana_campana", DbType.String, p_str_campana_documento_OT_campana_campana)
        m_db.AddInParameter(comando, "@p_campana_documento_OT_campana_campana_codigo", DbType.String, p_str_campana_documento_OT_campana_campana_codigo)
        m_db.AddInParameter(comando, "@p_campana_documento_OT_documento_ot_documento_ot", DbType.String, p_str_campana_documento_OT_documento_ot_documento_ot)

        Try

            m_dtsDatos = m_db.ExecuteDataSet(comando)
            p_strResultado = CType(m_dtsDatos.Tables(m_dtsDatos.Tables.Count - 1).Rows(0)("v_count"), String)
            m_dtsDatos.Dispose()

        Catch ex As Exception

            p_strResultado = ex.Message

        End Try

        Return p_strResultado

    End Function

    ''' <summary>
    ''' Actualiza las filas necesarias de la tabla equ_campana_documento_OT para indicar los documentos_OT en los que está
    ''' añadida una campaña.
    ''' </summary>
    ''' <param name="documento_OT">Lista con los id's de los documentos_OT</param>
    ''' <param name="p_int_idcampana"></param>
    ''' <param name="p_str_eid"></param>
    ''' <param name="p_str_uid"></param>
    ''' <returns></returns>
    ''' <remarks>15-04-2021</remarks>
    Public Function f_str_actualizarXcampana(ByVal documento_OT As Integer(), ByVal p_int_idcampana As Integer, p_str_eid As String, p_str_uid As String) As String

        ' Error texts from every step are appended here. The transaction commits only if this is
        ' still empty at the end.
        Dim l_str_resultado As String = ""

        Using l_cnt_connection As Common.DbConnection = m_db.CreateConnection()
            l_cnt_connection.Open()

            ' Steps report failures through their returned text, not by throwing, so any text from
            ' a step rolls the transaction back instead of committing. Exceptions raised here
            ' directly (the read, a cast) also reach the Rollback. Callers must treat any non-empty
            ' result as a failure.
            Dim l_trn_transaction = l_cnt_connection.BeginTransaction()

            Try
                ' Reads every link of the campaign, active or not, once before any change. This
                ' read is not part of the transaction. The field list brackets the dotted column
                ' so the loops can match on it.
                Dim m_dtbDatos As DataTable = f_dttequ_campana_documento_OTes("[id_campana]=" & p_int_idcampana, "", "id,[id_documento.OT],active", p_str_eid)

                ' First pass: every existing link of the campaign is deactivated. Any document
                ' missing from the array therefore stays inactive after the call.
                a_bol_active = False
                For Each dr As DataRow In m_dtbDatos.Rows
                    a_int_id = dr("id")
                    l_str_resultado += f_strActivar(l_trn_transaction)
                Next

                ' Second pass: each document id reactivates its existing row or, if none is found,
                ' gets a new row. a_bol_active serves both as the found flag and as the value sent
                ' to f_strActivar. Example: existing rows for documents 3 and 5 with the array {5,
                ' 8} end with 3 inactive, 5 active again and a new row for 8. An empty array just
                ' deactivates every link.
                For Each documento_id As Integer In documento_OT
                    a_bol_active = False
                    For Each dr As DataRow In m_dtbDatos.Rows
                        If documento_id = dr("id_documento.OT") Then
                            a_bol_active = True
                            a_int_id = dr("id")
                            l_str_resultado += f_strActivar(l_trn_transaction)
                            Exit For
                        End If
                    Next
                    ' The table is read only once, so an id with no existing row that appears
                    ' twice in the array is inserted twice.
                    If a_bol_active = False Then
                        a_int_id_campana = p_int_idcampana
                        a_int_id_documento_ot = documento_id
                        ' f_strInsertar overwrites a_int_id with the new id. The campaign and
                        ' document fields stay set on the instance after the call.
                        l_str_resultado += f_strInsertar(p_str_uid, p_str_eid, l_trn_transaction)
                    End If
                Next

                If l_str_resultado = "" Then
                    l_trn_transaction.Commit()
                Else
                    l_trn_transaction.Rollback()
                End If
            Catch rex As Exception
                ' If Rollback itself throws, only the rollback error is appended, and the original
                ' exception message is lost.
                Try
                    l_trn_transaction.Rollback()
                    l_str_resultado += (rex.Message)
                Catch ex2 As Exception
                    l_str_resultado += ("Rollback Exception Type: " & ex2.GetType().ToString)
                    l_str_resultado += (" - Message: " & ex2.Message)
                End Try
            Finally
                ' The connection is closed on every path, after either commit or rollback.
                l_cnt_connection.Close()

            End Try

        End Using

        Return l_str_resultado

    End Function

    ''' <summary>
    ''' Actualiza las filas necesarias de la tabla equ_campana_documento_OT para indicar las campanas en las que está
    ''' añadido un documento_OT.
    ''' </summary>
    ''' <param name="campana">Lista con los id's de las campanas</param>
    ''' <param name="p_int_iddocumento_OT"></param>
    ''' <param name="p_str_eid"></param>
    ''' <param name="p_str_uid"></param>
    ''' <returns></returns>
    ''' <remarks>15-04-2021</remarks>
    Public Function f_str_actualizarXdocumento_OT(ByVal campana As Integer(), ByVal p_int_iddocumento_OT As Integer, p_str_eid As String, p_str_uid As String) As String

        Dim l_str_resultado As String = ""

        Using l_cnt_connection As Common.DbConnection = m_db.CreateConnection()
            l_cnt_connection.Open()

            ' Same sequence as f_str_actualizarXcampana with the roles swapped. Failures are
            ' returned as text, and any such text rolls the transaction back.
            Dim l_trn_transaction = l_cnt_connection.BeginTransaction()

            Try
                ' The filter is built by concatenation, so document 12 gives
                ' "[id_documento.OT]=12". The rows are read once, outside the transaction.
                Dim m_dtbDatos As DataTable = f_dttequ_campana_documento_OTes("[id_documento.OT]=" & p_int_iddocumento_OT, "", "id,[id_campana],active", p_str_eid)

                a_bol_active = False
                For Each dr As DataRow In m_dtbDatos.Rows
                    a_int_id = dr("id")
                    l_str_resultado += f_strActivar(l_trn_transaction)
                Next

                ' Example: existing links to campaigns 2 and 4 with the array {4} leave 2 inactive
                ' and 4 active. A campaign id with no existing row that appears twice in the array
                ' is inserted twice.
                For Each campana_id As Integer In campana
                    a_bol_active = False
                    For Each dr As DataRow In m_dtbDatos.Rows
                        If campana_id = dr("id_campana") Then
                            a_bol_active = True
                            a_int_id = dr("id")
                            l_str_resultado += f_strActivar(l_trn_transaction)
                            Exit For
                        End If
                    Next
                    ' a_bol_active stays False only when no existing row matched. In that case a
                    ' new link is inserted for the current campaign id.
                    If a_bol_active = False Then
                        a_int_id_documento_ot = p_int_iddocumento_OT
                        a_int_id_campana = campana_id
                        l_str_resultado += f_strInsertar(p_str_uid, p_str_eid, l_trn_transaction)
                    End If
                Next

                If l_str_resultado = "" Then
                    l_trn_transaction.Commit()
                Else
                    l_trn_transaction.Rollback()
                End If
            Catch rex As Exception
                Try
                    l_trn_transaction.Rollback()
                    l_str_resultado += (rex.Message)
                Catch ex2 As Exception
                    l_str_resultado += ("Rollback Exception Type: " & ex2.GetType().ToString)
                    l_str_resultado += (" - Message: " & ex2.Message)
                End Try
            Finally
                l_cnt_connection.Close()

            End Try

        End Using

        Return l_str_resultado

    End Function

#End Region

#Region "Metodos Estaticos"

#End Region

#End Region

End Class
End Namespace
