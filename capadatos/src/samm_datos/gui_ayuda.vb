' Maps one help record (text, code, parent help id, active flag) to stored procedures through an
' Enterprise Library Database built from conexion. The public a_ fields hold the values callers
' edit, and the private m_ fields keep the values last loaded by the id constructor, so
' f_strActualizar can send only the columns that changed. A record is loaded with the id
' constructor, created with f_strInsertar (which fills a_int_id), and switched on or off with
' f_strActivar or the shared f_strActivarXID. The shared f_dtt functions return lists, and the eid
' argument chooses between a plain procedure and its _m variant. Write methods return an error
' message or an empty string, while read methods wrap the error in a new Exception and throw it.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
    <Serializable()> _
    Public Class gui_ayuda

        ' Propiedades Publicas del objeto
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' Editable values. f_strInsertar sends them as they are, and f_strActualizar compares each
        ''' one with its m_ counterpart.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_ayuda As String = ""
        Public a_str_ayuda_codigo As String = ""
        Public a_int_id_ayuda As Integer = 0
        Public a_str_ayuda_aux As String = ""
        ' Variables Miembros del objeto
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_ayuda As String = ""
        Private m_str_ayuda_codigo As String = ""
        Private m_int_id_ayuda As Integer = 0
        Private m_str_ayuda_aux As String = ""
        ''' <summary>
        ''' Set by the id constructor or by f_strInsertar, and exposed only through the getters
        ''' below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' The user id given to the constructor. It is sent as the modifying user, and on insert
        ''' also as the creating user, on every write.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        <NonSerialized()> _
        Private m_db As Database

        ' Propiedades del Objeto
        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        ' Metodos del Objeto
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

            ' The m_db field is NonSerialized, so a deserialized copy has no database until
            ' f_strInsertar, f_strActualizar, f_strActivar or f_str_enlazarAuxiliares creates one again.
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub
        ''' <summary>
        ''' Loads a record by id with reg_gui_ayuda. If no row comes back, no error is raised and
        ''' the object keeps its defaults, with a_int_id 0.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim dtrDatos As SqlDataReader = Nothing
            Dim cmdComando As DbCommand

            ' GetSqlStringCommand is used with a procedure name, and setting CommandType to
            ' StoredProcedure on the next line is what makes it run as a procedure call.
            cmdComando = m_db.GetSqlStringCommand("reg_gui_ayuda")
            cmdComando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(cmdComando, "@p_id", DbType.Int32, p_id)

            Try
                dtrDatos = m_db.ExecuteReader(cmdComando)
                If dtrDatos.Read Then
                    ' A DBNull column is detected by its type name and skipped, so the field keeps
                    ' its default. Each non-null value is copied to both the a_ and m_ fields,
                    ' which makes a freshly loaded object show no changes.
                    If dtrDatos("id").GetType().ToString <> "System.DBNull" Then
                        a_int_id = dtrDatos("id")
                        m_int_id = a_int_id
                    End If


                    ' uid and eid are only kept privately. They have no a_ field, so callers
                    ' cannot edit them.
                    If dtrDatos("uid").GetType().ToString <> "System.DBNull" Then m_str_uid = dtrDatos("uid")
                    If dtrDatos("eid").GetType().ToString <> "System.DBNull" Then m_str_eid = dtrDatos("eid")
                    If dtrDatos("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = dtrDatos("active")
                        m_bol_active = a_bol_active
                    End If


                    If dtrDatos("ayuda").GetType().ToString <> "System.DBNull" Then
                        a_str_ayuda = dtrDatos("ayuda")
                        m_str_ayuda = a_str_ayuda
                    End If

                    If dtrDatos("ayuda_codigo").GetType().ToString <> "System.DBNull" Then
                        a_str_ayuda_codigo = dtrDatos("ayuda_codigo")
                        m_str_ayuda_codigo = a_str_ayuda_codigo
                    End If

                    If dtrDatos("id_ayuda").GetType().ToString <> "System.DBNull" Then
                        a_int_id_ayuda = dtrDatos("id_ayuda")
                        m_int_id_ayuda = a_int_id_ayuda
                    End If


                End If
            Catch excepcion As Exception
                ' Closes the reader before rethrowing. The new exception keeps only the message,
                ' prefixed with the type name, for example "gui_ayuda- New   : <message>".
                If Not dtrDatos Is Nothing Then
                    If dtrDatos.IsClosed = False Then dtrDatos.Close()
                End If
                Throw New Exception(Me.GetType.Name & "- New   : " & excepcion.Message)
            Finally
                ' Runs after the Catch as well. The IsClosed check keeps the reader from being
                ' closed a second time.
                If Not dtrDatos Is Nothing Then
                    If dtrDatos.IsClosed = False Then dtrDatos.Close()
                End If
            End Try
        End Sub

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim intRegistros As Integer
            Dim strMensaje As String = ""
            Dim cmdComando As DbCommand

            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            cmdComando = m_db.GetSqlStringCommand("upd_gui_ayuda")
            cmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdComando, "@p_id", DbType.Int32, a_int_id)
            ' Example: the record loaded with active True, and the caller set a_bol_active to
            ' False. Then @p_active False is added, while an unchanged a_str_ayuda adds no
            ' @p_ayuda.
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(cmdComando, "@p_active", DbType.Boolean, a_bol_active)
            End If
            If a_str_ayuda <> m_str_ayuda Then
                m_db.AddInParameter(cmdComando, "@p_ayuda", DbType.String, a_str_ayuda)
            End If
            If a_str_ayuda_codigo <> m_str_ayuda_codigo Then
                m_db.AddInParameter(cmdComando, "@p_ayuda_codigo", DbType.String, a_str_ayuda_codigo)
            End If
            If a_int_id_ayuda <> m_int_id_ayuda Then
                m_db.AddInParameter(cmdComando, "@p_id_ayuda", DbType.Int32, a_int_id_ayuda)
            End If
            m_db.AddInParameter(cmdComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' With a transaction, the command joins the caller's transaction, and commit or
                ' rollback stays with the caller.
                If p_trn IsNot Nothing Then
                    intRegistros = m_db.ExecuteNonQuery(cmdComando, p_trn)
                Else
                    intRegistros = m_db.ExecuteNonQuery(cmdComando)
                End If
            Catch excepcion As Exception
                ' intRegistros is never checked, so an update that touches zero rows still returns
                ' "". Only an exception produces a message.
                strMensaje = excepcion.Message
            End Try

            Return strMensaje
        End Function
        ''' <summary>
        ''' Inserts a new record and stores the id the procedure returns. uid and eid are saved into
        ''' m_ before the call runs, so they remain set even if the insert fails.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, _
                                      ByVal p_str_eid As String, _
                                      Optional ByVal p_trn As DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim dtrDatos As SqlDataReader = Nothing
            Dim cmdComando As DbCommand
            cmdComando = m_db.GetSqlStringCommand("ins_gui_ayuda")
            Dim strMensaje As String = ""

            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            cmdComando.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(cmdComando, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmdComando, "@p_eid", DbType.String, m_str_eid)
            ' All editable values are sent whatever their m_ snapshot holds. No active flag is
            ' passed.
            m_db.AddInParameter(cmdComando, "@p_ayuda", DbType.String, a_str_ayuda)
            m_db.AddInParameter(cmdComando, "@p_ayuda_codigo", DbType.String, a_str_ayuda_codigo)
            m_db.AddInParameter(cmdComando, "@p_id_ayuda", DbType.Int32, a_int_id_ayuda)
            m_db.AddInParameter(cmdComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmdComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    dtrDatos = m_db.ExecuteReader(cmdComando, p_trn)
                Else
                    dtrDatos = m_db.ExecuteReader(cmdComando)
                End If
                ' The procedure's first row must contain an "id" column. Only a_int_id is updated:
                ' m_int_id and the other m_ fields keep their earlier values, which affects what a
                ' later f_strActualizar on this object sends.
                If dtrDatos.Read() Then
                    ' Actualiza el ID del objeto
                    a_int_id = dtrDatos("id")
                Else
                    ' The procedure ran but returned no row, so a fixed message is returned
                    ' instead of an empty string.
                    strMensaje = "No se insertó el registro"
                End If
            Catch excepcion As Exception
                strMensaje = excepcion.Message
            Finally
                If Not dtrDatos Is Nothing Then
                    If dtrDatos.IsClosed = False Then dtrDatos.Close()
                End If
            End Try
            Return strMensaje
        End Function

        ''' <summary>
        ''' Sends a_bol_active unconditionally, unlike f_strActualizar, which compares it with
        ''' m_bol_active. The error message carries the type name.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim intRegistros As Integer
            Dim strMensaje As String = ""
            Dim cmdComando As DbCommand

            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            cmdComando = m_db.GetSqlStringCommand("act_gui_ayuda")
            cmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdComando, "@p_id", DbType.Int32, a_int_id)
            m_db.AddInParameter(cmdComando, "@p_active", DbType.Boolean, a_bol_active)
            m_db.AddInParameter(cmdComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    intRegistros = m_db.ExecuteNonQuery(cmdComando, p_trn)
                Else
                    intRegistros = m_db.ExecuteNonQuery(cmdComando)
                End If
            Catch excepcion As Exception
                strMensaje = Me.GetType.Name & " - f_strActivar : " & excepcion.Message
            End Try

            Return strMensaje
        End Function

        ' Sub Shared:    Activa o desactiva un objeto por su identificador
        ' Parámetros:    El identificador, el estado, el usuario y el DbTransaction
        ' Retorno:       Mensaje de error o cadena vacía
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, _
                                               ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, _
                                               ByVal p_trn As DbTransaction) As String
            ' Builds its own Database on every call, so no instance or loaded record is needed.
            Dim intRegistros As Integer
            Dim strMensaje As String = ""
            Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim cmdComando As DbCommand
            cmdComando = db.GetSqlStringCommand("act_gui_ayuda")
            cmdComando.CommandType = CommandType.StoredProcedure
            ' CInt runs outside the Try, so a non-numeric id throws to the caller instead of being
            ' returned as a message.
            db.AddInParameter(cmdComando, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the exact string "0" gives False. Any other value, including "", "false" or
            ' "1", gives True.
            db.AddInParameter(cmdComando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmdComando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    intRegistros = db.ExecuteNonQuery(cmdComando, p_trn)
                Else
                    intRegistros = db.ExecuteNonQuery(cmdComando)
                End If
            Catch excepcion As Exception
                ' Unlike the instance methods, this message has no type name prefix.
                strMensaje = " - f_strActivarXID : " & excepcion.Message
            End Try

            Return strMensaje
        End Function

        ' Sub Shared: 	 Otenemos todos los objetos
        ' Parámetros:    La sentencia SQL, o un fltro, el campo de ordenamiento y los campos a seleccionar
        ' Retorno:       DataStable con la información o nada
        Public Shared Function f_dttgui_ayudas(ByVal p_str_filtro As String,
                                               ByVal p_str_orden As String,
                                               ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            ' Returns the first result table, renamed "gui_ayuda". An empty eid selects
            ' sel_gui_ayudas; any other value selects sel_gui_ayudas_m with @p_eid.
            Dim dtsDatos As New DataSet
            Dim cmdComando As DbCommand

            Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmdComando = db.GetSqlStringCommand("sel_gui_ayudas")
            Else
                cmdComando = db.GetSqlStringCommand("sel_gui_ayudas_m")
                db.AddInParameter(cmdComando, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdComando.CommandType = CommandType.StoredProcedure
            ' Filter, order and field list are added only when non-empty, so the empty string
            ' means "not given".
            If p_str_filtro <> "" Then
                db.AddInParameter(cmdComando, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(cmdComando, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(cmdComando, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                dtsDatos = db.ExecuteDataSet(cmdComando)
                ' If the procedure returns no table, Tables(0) throws inside the Try and the
                ' caller gets the wrapped message.
                dtsDatos.Tables(0).TableName = "gui_ayuda"
                Return dtsDatos.Tables(0)
            Catch excepcion As Exception
                'Assigna mensaje proveniente de la base de datos
                Throw New Exception("f_dttgui_ayudas : " & excepcion.Message)
            End Try
        End Function

        ''' <summary>
        ''' Same eid rule as f_dttgui_ayudas, with no filter, order or field arguments. The name of
        ''' the procedure chosen is the only difference.
        ''' </summary>
        Public Shared Function f_dttListagui_ayudas(ByVal p_str_eid As String) As DataTable
            Dim dtsDatos As New DataSet
            Dim cmdComando As DbCommand

            Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmdComando = db.GetSqlStringCommand("lis_gui_ayudas")
            Else
                cmdComando = db.GetSqlStringCommand("lis_gui_ayudas_m")
                db.AddInParameter(cmdComando, "@p_eid", DbType.String, p_str_eid)
            End If
            cmdComando.CommandType = CommandType.StoredProcedure
            Try
                dtsDatos = db.ExecuteDataSet(cmdComando)
                dtsDatos.Tables(0).TableName = "gui_ayuda"
                Return dtsDatos.Tables(0)
            Catch excepcion As Exception
                'Assigna mensaje proveniente de la base de datos
                Throw New Exception(" - f_dttListagui_ayudas : " & excepcion.Message)
            End Try
        End Function

        ''' <summary>
        ''' Fills a_str_ayuda_aux from reg_gui_ayuda_aux for this record's a_int_id.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            ' Enlaza los objetos con sus ayudas y auxiliares
            Dim dtsDatos As New DataSet
            Dim cmdComando As DbCommand
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            cmdComando = m_db.GetSqlStringCommand("reg_gui_ayuda_aux")
            cmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdComando, "@p_id", DbType.Int32, a_int_id)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmdComando)
                ' The value is taken only when the result has exactly one table with exactly one
                ' row. Any other shape leaves a_str_ayuda_aux unchanged without an error.
                If dtsDatos.Tables.Count = 1 Then
                    If dtsDatos.Tables(0).Rows.Count = 1 Then
                        a_str_ayuda_aux = dtsDatos.Tables(0).Rows(0).Item("ayuda")
                    End If
                End If
            Catch excepcion As Exception
                ' Asigna mensaje proveniente de la base de datos
                Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & excepcion.Message)
            End Try
        End Sub
        Public Function f_dtt_ayudas(ByVal p_str_eid As String) As DataTable
            ' Obtiene las ayudas relacionadas con esta ayuda
            Dim dtsDatos As New DataSet
            Dim cmdComando As DbCommand
            ' Same eid rule as the shared list functions: empty selects the plain procedure, and
            ' anything else selects the _m one with @p_eid.
            If p_str_eid = "" Then
                cmdComando = m_db.GetSqlStringCommand("sel_gui_ayudasXayuda")
            Else
                cmdComando = m_db.GetSqlStringCommand("sel_gui_ayudasXayuda_m")
                m_db.AddInParameter(cmdComando, "@p_eid", DbType.String, p_str_eid)
            End If

            cmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdComando, "@p_id_ayuda", DbType.Int32, a_int_id)
            Try
                dtsDatos = m_db.ExecuteDataSet(cmdComando)
                dtsDatos.Tables(0).TableName = "gui_ayuda"
                Return dtsDatos.Tables(0)
            Catch excepcion As Exception
                ' Asigna mensaje proveniente de la base de datos
                Throw New Exception(Me.GetType.Name & " - f_dttayuda : " & excepcion.Message)
            End Try
        End Function

        ''' <summary>
        ''' Calls ins_gui_ayuda_aux, the same procedure and parameters as
        ''' f_strInsertar_gui_ayuda_aux, and also relies on m_db already being set.
        ''' </summary>
        Public Function f_strActualizar_gui_ayuda_aux(ByVal p_str_uid As String, _
                                               ByVal p_str_ayuda As String, ByVal p_str_ayuda_codigo As String) As String
            Dim dtsDatos As New DataSet
            Dim strMensaje As String = ""
            Dim cmdComando As DbCommand

            cmdComando = m_db.GetSqlStringCommand("ins_gui_ayuda_aux")
            cmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmdComando, "@p_ayuda", DbType.String, p_str_ayuda)
            m_db.AddInParameter(cmdComando, "@p_ayuda_codigo", DbType.String, p_str_ayuda_codigo)

            Try
                dtsDatos = m_db.ExecuteDataSet(cmdComando)
                ' The result is the "v_count" value from the first row of the last table,
                ' converted to a string. A count and an exception message come back through the
                ' same string, so callers tell them apart only by content.
                strMensaje = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0)("v_count")
                ' Dispose runs only on the success path. When an exception occurs, the DataSet is
                ' left to be collected.
                dtsDatos.Dispose()
            Catch excepcion As Exception
                strMensaje = excepcion.Message
            End Try

            Return strMensaje
        End Function

        ''' <summary>
        ''' Identical in body to f_strActualizar_gui_ayuda_aux: same procedure, parameters and
        ''' v_count result.
        ''' </summary>
        Public Function f_strInsertar_gui_ayuda_aux(ByVal p_str_uid As String, _
                                               ByVal p_str_ayuda As String, ByVal p_str_ayuda_codigo As String) As String
            Dim dtsDatos As New DataSet
            Dim strMensaje As String = ""
            Dim cmdComando As DbCommand

            cmdComando = m_db.GetSqlStringCommand("ins_gui_ayuda_aux")
            cmdComando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdComando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(cmdComando, "@p_ayuda", DbType.String, p_str_ayuda)
            m_db.AddInParameter(cmdComando, "@p_ayuda_codigo", DbType.String, p_str_ayuda_codigo)


            Try
                dtsDatos = m_db.ExecuteDataSet(cmdComando)

                ' If the last table has no rows, Rows(0) throws, and that exception's message is
                ' returned instead of a count.
                strMensaje = dtsDatos.Tables(dtsDatos.Tables.Count - 1).Rows(0)("v_count")
                dtsDatos.Dispose()

            Catch excepcion As Exception
                strMensaje = excepcion.Message
            End Try

            Return strMensaje
        End Function

    End Class
End Namespace
