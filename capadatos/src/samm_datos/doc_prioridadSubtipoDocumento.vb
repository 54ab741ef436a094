' Maps one row of the doc_prioridadSubtipoDocumento table onto an object and runs stored
' procedures to load, insert, update, activate and list rows. Callers read and edit the public a_
' fields, while the private m_ fields keep a copy of the values as loaded, which the update
' compares against to decide which columns to send. An instance is built either with only the
' modifying user id, for a new row, or with a row id as well, which loads that row at once.
' Instance methods share the m_db object; the shared methods build their own. Write methods report
' failure as a message string that is empty on success, while load and listing methods throw.
Imports capadatos.conexion
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
    ''' <summary>
    ''' m_db is marked NonSerialized, so a deserialized instance has it as Nothing; the update,
    ''' insert and activate methods rebuild it before use.
    ''' </summary>
    <Serializable()>
    Public Class doc_prioridadSubtipoDocumento

        '  Mapeo de la tabla [doc_prioridadSubtipoDocumento] 
        '09/07/2024 
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_prioridadSubtipoDocumento As String = ""
        Public a_str_prioridadSubtipoDocumento_codigo As String = ""
        Public a_int_id_subtipoDocumento As Integer = 0
        ''' <summary>
        ''' The two _aux strings have no m_ copy and are never sent to the database; only
        ''' f_str_enlazarAuxiliares fills them.
        ''' </summary>
        Public a_str_subtipoDocumento_aux As String = ""
        Public a_int_id_prioridadDocumento As Integer = 0
        Public a_str_prioridadDocumento_aux As String = ""

        ''' <summary>
        ''' The m_ fields are the snapshot of the loaded values, set by the loading constructor and
        ''' refreshed by f_strActualizar after it succeeds. m_int_id is set on load but no method
        ''' compares it; every command takes its key from a_int_id.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_prioridadSubtipoDocumento As String = ""
        Private m_str_prioridadSubtipoDocumento_codigo As String = ""
        Private m_int_id_subtipoDocumento As Integer = 0
        Private m_str_subtipoDocumento_aux As String = ""
        Private m_int_id_prioridadDocumento As Integer = 0
        Private m_str_prioridadDocumento_aux As String = ""

        ''' <summary>
        ''' uid and eid are filled from the loaded row or by f_strInsertar, and are exposed only
        ''' through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Sent as the modifying user on update and activate, and as both creator and modifier on
        ''' insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        '
        <NonSerialized>
        Dim m_db As Database = Nothing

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
        ''' Makes no database call: all fields keep their defaults until the caller sets the a_
        ''' fields and calls f_strInsertar.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            '
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads the row with id p_id into both the a_ fields and the m_ snapshot, so that a later
        ''' f_strActualizar sends only what the caller changes afterwards.
        ''' </summary>
        Public Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            '
            Dim dr As SqlDataReader = Nothing
            Dim vcmd_DbCommand As DbCommand = m_db.GetSqlStringCommand("reg_doc_prioridadSubtipoDocumento")
            ' 4 is CommandType.StoredProcedure, so the command text is taken as a procedure name;
            ' every command in this class is set up the same way.
            vcmd_DbCommand.CommandType = 4
            '
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            '
            m_db.AddInParameter(vcmd_DbCommand, "@p_id", DbType.Int32, p_id)
            '
            Try
                dr = m_db.ExecuteReader(vcmd_DbCommand)
                ' If no row matches, no error is raised and every field keeps its default, so
                ' a_int_id stays 0; callers can test that to detect a missing row.
                If dr.Read Then
                    ' A NULL column is detected by the type name of the value and skipped, leaving
                    ' the field's default; for example, a NULL prioridadSubtipoDocumento leaves
                    ' both copies as "".
                    If dr.Item("id").GetType().ToString <> "System.DBNull" Then
                        a_int_id = dr("id")
                        m_int_id = a_int_id
                    End If
                    If dr.Item("uid").GetType().ToString <> "System.DBNull" Then
                        m_str_uid = dr("uid")
                    End If
                    If dr.Item("eid").GetType().ToString <> "System.DBNull" Then
                        m_str_eid = dr("eid")
                    End If
                    If dr.Item("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = dr("active")
                        m_bol_active = a_bol_active
                    End If
                    If dr.Item("prioridadSubtipoDocumento").GetType().ToString <> "System.DBNull" Then
                        a_str_prioridadSubtipoDocumento = dr("prioridadSubtipoDocumento")
                        m_str_prioridadSubtipoDocumento = a_str_prioridadSubtipoDocumento
                    End If
                    If dr.Item("prioridadSubtipoDocumento_codigo").GetType().ToString <> "System.DBNull" Then
                        a_str_prioridadSubtipoDocumento_codigo = dr("prioridadSubtipoDocumento_codigo")
                        m_str_prioridadSubtipoDocumento_codigo = a_str_prioridadSubtipoDocumento_codigo
                    End If
                    If dr.Item("id_subtipoDocumento").GetType().ToString <> "System.DBNull" Then
                        a_int_id_subtipoDocumento = dr("id_subtipoDocumento")
                        m_int_id_subtipoDocumento = a_int_id_subtipoDocumento
                    End If
                    If dr.Item("id_prioridadDocumento").GetType().ToString <> "System.DBNull" Then
                        a_int_id_prioridadDocumento = dr("id_prioridadDocumento")
                        m_int_id_prioridadDocumento = a_int_id_prioridadDocumento
                    End If

                End If

            Catch ex As Exception
                ' The reader is closed here and again in Finally; the IsClosed test makes the
                ' second close a no-op.
                If dr IsNot Nothing Then
                    If dr.IsClosed = False Then
                        dr.Close()
                    End If
                End If
                ' The message is prefixed with the class name so the caller can tell which loader
                ' failed.
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If dr IsNot Nothing Then
                    If dr.IsClosed = False Then
                        dr.Close()
                    End If
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Returns "" when the procedure runs without an exception and the exception message
        ''' otherwise. The affected-row count is stored but not checked, so an id that matches no
        ''' row still returns "".
        ''' </summary>
        Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim r_int_resultado As Integer
            Dim r_str_resultado As String = ""
            Dim vcmd_DbCommand As DbCommand '
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            vcmd_DbCommand = m_db.GetSqlStringCommand("upd_doc_prioridadSubtipoDocumento")
            vcmd_DbCommand.CommandType = 4

            ' The key and, below, the modifying user are always sent, even when no other field has
            ' changed.
            m_db.AddInParameter(vcmd_DbCommand, "@p_id", DbType.Int32, a_int_id)
            ' Only fields whose public value differs from the snapshot taken at load time are
            ' sent, so the procedure receives just the changed columns. The snapshot is
            ' refreshed after a successful update, so a second call sends only newer changes. On
            ' an instance built with only the user id, the snapshot holds the defaults, and any
            ' value that differs from them is sent.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(vcmd_DbCommand, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_prioridadSubtipoDocumento <> m_str_prioridadSubtipoDocumento Then
                m_db.AddInParameter(vcmd_DbCommand, "@p_prioridadSubtipoDocumento", DbType.String, a_str_prioridadSubtipoDocumento)
            End If
            If a_str_prioridadSubtipoDocumento_codigo <> m_str_prioridadSubtipoDocumento_codigo Then
                m_db.AddInParameter(vcmd_DbCommand, "@p_prioridadSubtipoDocumento_codigo", DbType.String, a_str_prioridadSubtipoDocumento_codigo)
            End If
            If a_int_id_subtipoDocumento <> m_int_id_subtipoDocumento Then
                m_db.AddInParameter(vcmd_DbCommand, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            End If
            If a_int_id_prioridadDocumento <> m_int_id_prioridadDocumento Then
                m_db.AddInParameter(vcmd_DbCommand, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
            End If

            m_db.AddInParameter(vcmd_DbCommand, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    r_int_resultado = m_db.ExecuteNonQuery(vcmd_DbCommand, p_trn)
                Else
                    r_int_resultado = m_db.ExecuteNonQuery(vcmd_DbCommand)
                End If
                ' The snapshot is refreshed only after the command succeeds, so a failed call
                ' leaves the differences in place and a retry sends them again. For example,
                ' active loads as True and the caller sets it to False: @p_active is sent,
                ' m_bol_active becomes False, and the next call omits @p_active.
                m_bol_active = a_bol_active
                m_str_prioridadSubtipoDocumento = a_str_prioridadSubtipoDocumento
                m_str_prioridadSubtipoDocumento_codigo = a_str_prioridadSubtipoDocumento_codigo
                m_int_id_subtipoDocumento = a_int_id_subtipoDocumento
                m_int_id_prioridadDocumento = a_int_id_prioridadDocumento
            Catch ex As Exception
                r_str_resultado = ex.Message
            End Try
            Return r_str_resultado
        End Function

        ''' <summary>
        ''' Sends every data field except active, tagging the row with the given uid and eid, and
        ''' reads the new key back from the procedure's result set. Only a_int_id is updated; the m_
        ''' snapshot keeps its defaults, so a later f_strActualizar on the same instance sends every
        ''' field that differs from those defaults.
        ''' </summary>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            Dim dr As SqlDataReader = Nothing
            Dim vcmd_DbCommand As DbCommand = m_db.GetSqlStringCommand("ins_doc_prioridadSubtipoDocumento")
            Dim sError As String = ""

            ' uid and eid are stored before the command runs, so they keep the new values even
            ' when the insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            vcmd_DbCommand.CommandType = 4
            m_db.AddInParameter(vcmd_DbCommand, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(vcmd_DbCommand, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(vcmd_DbCommand, "@p_prioridadSubtipoDocumento", DbType.String, a_str_prioridadSubtipoDocumento)
            m_db.AddInParameter(vcmd_DbCommand, "@p_prioridadSubtipoDocumento_codigo", DbType.String, a_str_prioridadSubtipoDocumento_codigo)
            m_db.AddInParameter(vcmd_DbCommand, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
            m_db.AddInParameter(vcmd_DbCommand, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)

            m_db.AddInParameter(vcmd_DbCommand, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(vcmd_DbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try

                If p_trn IsNot Nothing Then
                    dr = m_db.ExecuteReader(vcmd_DbCommand, p_trn)
                Else
                    dr = m_db.ExecuteReader(vcmd_DbCommand)
                End If
                If dr.Read Then
                    ' The procedure is expected to return the new key in a column named id in its
                    ' first row.
                    a_int_id = dr("id")
                Else
                    ' An empty result set is reported as a failure even though no exception was
                    ' raised.
                    sError = "No se insertó el registro"
                End If
            Catch ex As Exception
                sError = ex.Message
            Finally
                If dr IsNot Nothing Then
                    If dr.IsClosed = False Then
                        dr.Close()
                    End If
                End If
            End Try

            Return sError
        End Function

        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim r_int_resultado As Integer
            Dim r_str_resultado As String = ""
            Dim vcmd_DbCommand As DbCommand '
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            vcmd_DbCommand = m_db.GetSqlStringCommand("act_doc_prioridadSubtipoDocumento")
            vcmd_DbCommand.CommandType = 4

            m_db.AddInParameter(vcmd_DbCommand, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(vcmd_DbCommand, "@p_active", DbType.Boolean, a_bol_active)

            m_db.AddInParameter(vcmd_DbCommand, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    r_int_resultado = m_db.ExecuteNonQuery(vcmd_DbCommand, p_trn)
                Else
                    r_int_resultado = m_db.ExecuteNonQuery(vcmd_DbCommand)
                End If
            Catch ex As Exception
                ' The error is returned, not thrown, prefixed with the class and method name;
                ' success returns "".
                r_str_resultado = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
            Return r_str_resultado
        End Function

        ''' <summary>
        ''' Shared form of f_strActivar for callers that hold only an id and a flag, both as
        ''' strings. A Nothing transaction runs the command on its own connection.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim r_int_resultado As Integer
            Dim r_str_resultado As String = ""
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim vcmd_DbCommand As DbCommand = l_db.GetSqlStringCommand("act_doc_prioridadSubtipoDocumento")
            vcmd_DbCommand.CommandType = 4

            ' CInt runs before the Try block, so a non-numeric id throws to the caller instead of
            ' returning a message.
            l_db.AddInParameter(vcmd_DbCommand, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" means inactive; any other value, including "" or "false",
            ' sends True.
            l_db.AddInParameter(vcmd_DbCommand, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

            l_db.AddInParameter(vcmd_DbCommand, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    r_int_resultado = l_db.ExecuteNonQuery(vcmd_DbCommand, p_trn)
                Else
                    r_int_resultado = l_db.ExecuteNonQuery(vcmd_DbCommand)
                End If
            Catch ex As Exception
                r_str_resultado = " - f_strActivarXID : " + ex.Message
            End Try
            Return r_str_resultado
        End Function

        ''' <summary>
        ''' Returns the rows chosen by the procedure as a DataTable. A non-empty eid switches to the
        ''' _m procedure and passes eid to it, while an empty eid calls the unscoped one.
        ''' </summary>
        Public Shared Function f_dttdoc_prioridadSubtipoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim vcmd_DbCommand As DbCommand '
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                vcmd_DbCommand = l_db.GetSqlStringCommand("sel_doc_prioridadSubtipoDocumentos")
            Else
                vcmd_DbCommand = l_db.GetSqlStringCommand("sel_doc_prioridadSubtipoDocumentos_m")
                l_db.AddInParameter(vcmd_DbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            vcmd_DbCommand.CommandType = 4
            ' An empty filter, order or field list is left out entirely, so the procedure's own
            ' default for that parameter applies.
            If p_str_filtro <> "" Then l_db.AddInParameter(vcmd_DbCommand, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then l_db.AddInParameter(vcmd_DbCommand, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then l_db.AddInParameter(vcmd_DbCommand, "@p_campos", DbType.String, p_str_campos)
            Try
                l_dts = l_db.ExecuteDataSet(vcmd_DbCommand)
                ' Only the first result table is returned, renamed to the entity name so that
                ' consumers binding by table name find it.
                l_dts.Tables(0).TableName = "doc_prioridadSubtipoDocumento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttdoc_prioridadSubtipoDocumentos : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same eid switch as f_dttdoc_prioridadSubtipoDocumentos, but with no filter, order or
        ''' field parameters.
        ''' </summary>
        Public Shared Function f_dttListadoc_prioridadSubtipoDocumentos(ByVal p_str_eid As String) As DataTable
            Dim l_dts As New DataSet
            Dim vcmd_DbCommand As DbCommand '
            Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            If p_str_eid = "" Then
                vcmd_DbCommand = l_db.GetSqlStringCommand("lis_doc_prioridadSubtipoDocumentos")
            Else
                vcmd_DbCommand = l_db.GetSqlStringCommand("lis_doc_prioridadSubtipoDocumentos_m")
                l_db.AddInParameter(vcmd_DbCommand, "@p_eid", DbType.String, p_str_eid)
            End If
            vcmd_DbCommand.CommandType = 4
            Try
                l_dts = l_db.ExecuteDataSet(vcmd_DbCommand)
                l_dts.Tables(0).TableName = "doc_prioridadSubtipoDocumento"
                Return l_dts.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListadoc_prioridadSubtipoDocumentos : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Fills the two _aux display names for the row in a_int_id, so it expects the row to be
        ''' loaded or inserted first. It uses m_db directly and, unlike the write methods, does not
        ''' rebuild it.
        ''' </summary>
        Sub f_str_enlazarAuxiliares()
            Dim vds_Datos As New DataSet
            Dim vcmd_DbCommand As DbCommand
            vcmd_DbCommand = m_db.GetSqlStringCommand("reg_doc_prioridadSubtipoDocumento_aux")
            vcmd_DbCommand.CommandType = 4
            m_db.AddInParameter(vcmd_DbCommand, "@p_id", DbType.Int32, a_int_id)
            Try
                vds_Datos = m_db.ExecuteDataSet(vcmd_DbCommand)
                ' The names are copied only when the procedure returns exactly one table with
                ' exactly one row; otherwise both _aux fields keep their previous values.
                If vds_Datos.Tables.Count = 1 Then
                    If vds_Datos.Tables(0).Rows.Count() = 1 Then
                        a_str_subtipoDocumento_aux = vds_Datos.Tables(0).Rows(0)("subtipoDocumento")

                        a_str_prioridadDocumento_aux = vds_Datos.Tables(0).Rows(0)("prioridadDocumento")


                    End If
                End If
            Catch ex As Exception
                ' Errors are thrown, not returned, with the class and method name prefixed to the
                ' message.
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub
    End Class
End Namespace
