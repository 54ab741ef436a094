Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
    ''' <summary>
    ''' One maintenance contract: its name, its number (the key callers look it up by), the client,
    ''' the subtype of the work orders its visits create and the subtype of the requests that group
    ''' them. Public a_ fields hold the values callers edit; private m_ fields keep the values as
    ''' loaded, and f_strActualizar sends only the fields that differ.
    ''' </summary>
    <Serializable()> _
    Public Class cnt_contrato
        ' PUBLIC VARIABLES
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' A new object starts with active True, empty texts and ids of 0. Insert sends 0 for any
        ''' link that was not set.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_contrato As String = ""
        Public a_str_numero As String = ""
        Public a_int_id_tercero As Integer = 0
        Public a_int_id_subtipoDocumento As Integer = 0
        Public a_int_id_subtipoDocumento_solicitud As Integer = 0

        ' PRIVATE VARIABLES
        Private m_int_id As Integer = 0
        ''' <summary>
        ''' These loaded copies are used only for comparison in f_strActualizar. Neither update nor
        ''' insert writes them, so a second update after a successful one sends the same changed
        ''' fields again.
        ''' </summary>
        Private m_bol_active As Boolean = True
        Private m_str_contrato As String = ""
        Private m_str_numero As String = ""
        Private m_int_id_tercero As Integer = 0
        Private m_int_id_subtipoDocumento As Integer = 0
        Private m_int_id_subtipoDocumento_solicitud As Integer = 0
        ''' <summary>
        ''' Audit codes, read on load or taken from the arguments of f_strInsertar. Only the insert
        ''' sends them.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""

        ''' <summary>
        ''' The user id from the constructor. It is sent as the modifier on update and as both
        ''' creator and modifier on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0

        ''' <summary>
        ''' This field is excluded from serialization and set only in constructors. It is Nothing
        ''' after deserialization until f_strInsertar rebuilds it.
        ''' </summary>
        <NonSerialized()> Private m_db As Database

        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            ' Builds a Database object from the SAMM connection string. No record is read, so an
            ' update from this state sends only the id and the user.
            m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            Dim dtr_results As IDataReader = Nothing

            Dim db_comand As Common.DbCommand
            ' The procedure name is passed as command text. It runs as a procedure only because
            ' CommandType is set on the next line.
            db_comand = m_db.GetSqlStringCommand("reg_cnt_contrato")
            db_comand.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            ' p_id is sent as given. The loaded id comes back from the row, not from this
            ' argument.
            m_db.AddInParameter(db_comand, "@p_id", DbType.Int32, p_id)

            Try
                dtr_results = m_db.ExecuteReader(db_comand)
                ' No row leaves every field at its default: a_int_id stays 0.
                If (dtr_results.Read()) Then
                    ' NULL detection compares the runtime type name of the column value. A NULL
                    ' column leaves both copies at their defaults.
                    If (Not dtr_results("id").GetType().ToString() = "System.DBNull") Then
                        ' CType converts explicitly. A value the target type cannot hold raises an
                        ' exception, which the Catch below rewraps.
                        a_int_id = CType(dtr_results("id"), Integer)
                        m_int_id = a_int_id
                    End If
                    If (Not dtr_results("uid").GetType().ToString() = "System.DBNull") Then
                        m_str_uid = CType(dtr_results("uid"), String)
                    End If
                    If (Not dtr_results("eid").GetType().ToString() = "System.DBNull") Then
                        m_str_eid = CType(dtr_results("eid"), String)
                    End If
                    ' The a_ and m_ fields are assigned together, so every loaded field starts out
                    ' unchanged for f_strActualizar.
                    If (Not dtr_results("active").GetType().ToString() = "System.DBNull") Then
                        a_bol_active = CType(dtr_results("active"), Boolean)
                        m_bol_active = a_bol_active
                    End If
                    If (Not dtr_results("contrato").GetType().ToString() = "System.DBNull") Then
                        a_str_contrato = CType(dtr_results("contrato"), String)
                        m_str_contrato = a_str_contrato
                    End If
                    If (Not dtr_results("numero").GetType().ToString() = "System.DBNull") Then
                        a_str_numero = CType(dtr_results("numero"), String)
                        m_str_numero = a_str_numero
                    End If
                    If (Not dtr_results("id_tercero").GetType().ToString() = "System.DBNull") Then
                        a_int_id_tercero = CType(dtr_results("id_tercero"), Integer)
                        m_int_id_tercero = a_int_id_tercero
                    End If
                    If (Not dtr_results("id_subtipoDocumento").GetType().ToString() = "System.DBNull") Then
                        a_int_id_subtipoDocumento = CType(dtr_results("id_subtipoDocumento"), Integer)
                        m_int_id_subtipoDocumento = a_int_id_subtipoDocumento
                    End If
                    If (Not dtr_results("id_subtipoDocumento_solicitud").GetType().ToString() = "System.DBNull") Then
                        a_int_id_subtipoDocumento_solicitud = CType(dtr_results("id_subtipoDocumento_solicitud"), Integer)
                        m_int_id_subtipoDocumento_solicitud = a_int_id_subtipoDocumento_solicitud
                    End If
                End If
            Catch Excep As Exception
                ' The rethrown exception keeps only the message, prefixed with the runtime type
                ' name. Finally closes the reader on both the success and the failure paths.
                Throw (New Exception(Me.GetType().Name + "- New   : " + Excep.Message))
            Finally
                If (Not dtr_results Is Nothing) Then
                    If (Not dtr_results.IsClosed) Then
                        dtr_results.Close()
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Returns "" on success and the exception message on failure.
        ''' </summary>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim ls_mensaje As String = ""

            Dim db_comand As Common.DbCommand
            db_comand = m_db.GetSqlStringCommand("upd_cnt_contrato")
            db_comand.CommandType = CommandType.StoredProcedure

            ' The id and the modifier always go. Each other field is added only when its a_ value
            ' differs from the loaded m_ value. For example, an id_tercero loaded as 12 and
            ' changed to 15 adds @p_id_tercero with 15, while an unchanged numero is left out.
            m_db.AddInParameter(db_comand, "@p_id", DbType.Int32, a_int_id)
            If (Not a_bol_active = m_bol_active) Then
                m_db.AddInParameter(db_comand, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If (Not a_str_contrato = m_str_contrato) Then
                m_db.AddInParameter(db_comand, "@p_contrato", DbType.String, a_str_contrato)
            End If
            If (Not a_str_numero = m_str_numero) Then
                m_db.AddInParameter(db_comand, "@p_numero", DbType.String, a_str_numero)
            End If
            If (Not a_int_id_tercero = m_int_id_tercero) Then
                m_db.AddInParameter(db_comand, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
            End If
            ' The two subtype ids are compared independently, so changing only the request subtype
            ' sends only @p_id_subtipoDocumento_solicitud.
            If (Not a_int_id_subtipoDocumento = m_int_id_subtipoDocumento) Then
                m_db.AddInParameter(db_comand, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            End If
            If (Not a_int_id_subtipoDocumento_solicitud = m_int_id_subtipoDocumento_solicitud) Then
                m_db.AddInParameter(db_comand, "@p_id_subtipoDocumento_solicitud", DbType.Int32, a_int_id_subtipoDocumento_solicitud)
            End If
            m_db.AddInParameter(db_comand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' A transaction makes the command run on that transaction's connection, so it
                ' commits or rolls back with the caller's other work.
                If (Not p_trn Is Nothing) Then
                    ' The affected row count is discarded, so an id that matches no row still
                    ' returns an empty string.
                    m_db.ExecuteNonQuery(db_comand, p_trn)
                Else
                    m_db.ExecuteNonQuery(db_comand)
                End If
            Catch Excep As Exception
                ' Failures are returned as the exception message rather than thrown.
                ls_mensaje = Excep.Message
            End Try
            Return ls_mensaje
        End Function

        ''' <summary>
        ''' Inserts the a_ values with the given uid and eid; a_int_id receives the new id. Returns ""
        ''' on success and a message otherwise.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Rebuilds the connection dropped by serialization, before the command is created from
            ' it.
            If (m_db Is Nothing) Then
                m_db = conexion.CrearBaseDatos((New capadatos.conexion).f_str_cadenaConexion())
            End If
            Dim dtr_results As IDataReader = Nothing
            Dim ls_mensaje As String = ""

            Dim db_comand As Common.DbCommand
            db_comand = m_db.GetSqlStringCommand("ins_cnt_contrato")
            db_comand.CommandType = CommandType.StoredProcedure

            ' uid and eid are stored before execution and stay set even if the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            m_db.AddInParameter(db_comand, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(db_comand, "@p_eid", DbType.String, m_str_eid)
            ' a_bol_active and a_int_id are not sent on insert. The five other a_ fields are sent
            ' as they stand.
            m_db.AddInParameter(db_comand, "@p_contrato", DbType.String, a_str_contrato)
            m_db.AddInParameter(db_comand, "@p_numero", DbType.String, a_str_numero)
            m_db.AddInParameter(db_comand, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
            m_db.AddInParameter(db_comand, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            m_db.AddInParameter(db_comand, "@p_id_subtipoDocumento_solicitud", DbType.Int32, a_int_id_subtipoDocumento_solicitud)
            ' One user id fills both the creator and the modifier parameters.
            m_db.AddInParameter(db_comand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(db_comand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If (Not p_trn Is Nothing) Then
                    dtr_results = m_db.ExecuteReader(db_comand, p_trn)
                Else
                    dtr_results = m_db.ExecuteReader(db_comand)
                End If
                ' The procedure must return the new id in column "id" of its first row. No row
                ' gives the text message and leaves a_int_id unchanged.
                If (dtr_results.Read()) Then
                    ' A NULL id fails the CType conversion and comes back as the exception
                    ' message. The m_ copies stay at their defaults, so a later update sends every
                    ' a_ field that differs from them.
                    a_int_id = CType(dtr_results("id"), Integer)
                Else
                    ls_mensaje = "No se insertó el registro"
                End If
            Catch Excep As Exception
                ls_mensaje = Excep.Message
            Finally
                ' The reader is closed whether the insert succeeded or failed.
                If (Not dtr_results Is Nothing) Then
                    If (Not dtr_results.IsClosed) Then
                        dtr_results.Close()
                    End If
                End If
            End Try
            Return ls_mensaje
        End Function

    End Class
End Namespace
