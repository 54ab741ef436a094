#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Web
#End Region

Namespace capadatos.samm_datos
    <Serializable()>
    Public Class cat_sistema_catalogo_equipo

#Region " Atributos Publicos "
        ''' <summary>
        ''' These are the values callers edit and the values insert and update send. The _aux
        ''' strings are filled only by f_str_enlazarAuxiliares and are never written back to the
        ''' database.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_sistema_catalogo_equipo As String = ""
        Public a_int_id_catalogo_equipo As Integer = 0
        Public a_str_catalogo_equipo_aux As String = ""
        Public a_int_id_sistema As Integer = 0
        Public a_str_sistema_aux As String = ""
        Public a_int_id_versionEquipo As Integer = 0
        Public a_str_versionEquipo_aux As String = ""
#End Region

#Region "Atributos Privados"
        ''' <summary>
        ''' Snapshot of the values read by New(p_id, ...). f_strActualizar compares each a_ field
        ''' against its twin here to decide which parameters to send. No method in this class
        ''' refreshes the snapshot after a write.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_sistema_catalogo_equipo As String = ""
        Private m_int_id_catalogo_equipo As Integer = 0
        Private m_str_catalogo_equipo_aux As String = ""
        Private m_int_id_sistema As Integer = 0
        Private m_str_sistema_aux As String = ""
        Private m_int_id_versionEquipo As Integer = 0
        Private m_str_versionEquipo_aux As String = ""
        ''' <summary>
        ''' Has no public counterpart. Set only by New(p_id, ...) and f_strInsertar, and read
        ''' through f_str_getUid and f_str_getEid.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' Sent as the modifying user on every write, and also as the creating user on insert.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' The field initializer runs before each constructor body, so New(p_id, ...) can query at
        ''' once. Because the field is NonSerialized, a deserialized copy holds Nothing here.
        ''' </summary>
        <NonSerialized()> Private m_db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion) ' base de datos
#End Region

#Region " Metodos Publicos"

        ''' <summary>
        ''' No transaction is used here. The error texts of the activate and insert calls are
        ''' collected and returned; an empty string means every call succeeded.
        ''' </summary>
        Public Function f_str_actualizarXcatalogo_equipoXSistema(ByVal version_sistema(,) As Integer, ByVal p_int_cat_equipo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim info As DataTable
            ' The filter is raw SQL text handed to the procedure, for example
            ' "[id_catalogo.equipo]=7". The method fetches only the columns the loop below
            ' compares.
            info = f_dttcat_sistema_catalogo_equipos("[id_catalogo.equipo]=" & p_int_cat_equipo, "", "id,id_sistema,id_versionequipo,active", p_str_eid)

            Dim mensaje As String = ""
            ' With a_bol_active False, each f_strActivar call below writes active = False. Every
            ' existing row for this catalogo equipo is therefore deactivated before the requested
            ' pairs are reactivated.
            a_bol_active = False
            For Each Row As DataRow In info.Rows

                Me.a_int_id = Row("id")
                mensaje &= Me.f_strActivar()

            Next

            ' version_sistema is a 2-by-n matrix: row 0 holds sistema ids and row 1 holds version
            ' ids. GetLongLength(1) is n. For example, {{4,5},{1,2}} yields the pairs (4,1) and
            ' (5,2).
            Dim contador As Integer = 0
            While contador < version_sistema.GetLongLength(1)
                a_bol_active = False
                For Each Row As DataRow In info.Rows
                    ' A row matches only when both its sistema and its version equal the pair. The
                    ' first match ends the search, and a_bol_active doubles as the found flag and
                    ' as the value f_strActivar writes.
                    If version_sistema(0, contador) = Row("id_sistema") And version_sistema(1, contador) = Row("id_versionequipo") Then
                        a_bol_active = True
                        Me.a_int_id = Row("id")
                        mensaje &= Me.f_strActivar()
                        Exit For
                    End If
                Next
                ' No existing row matched, so a new one is inserted. a_str_sistema_catalogo_equipo
                ' keeps whatever value the object already held.
                If Not a_bol_active Then
                    a_int_id_catalogo_equipo = p_int_cat_equipo
                    a_int_id_sistema = version_sistema(0, contador)
                    a_int_id_versionEquipo = version_sistema(1, contador)
                    mensaje &= Me.f_strInsertar(p_str_uid, p_str_eid)
                End If
                contador = contador + 1
            End While
            ' Each call above runs on its own connection. Rows written before a failed call
            ' therefore stay written.
            Return mensaje
        End Function


        ''' <summary>
        ''' Returns the uid read by the id constructor or the one passed to the last f_strInsertar,
        ''' and "" otherwise.
        ''' </summary>
        Function f_str_getUid() As String
            Return m_str_uid
        End Function
        Function f_str_getEid() As String
            Return m_str_eid
        End Function
        Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function
#End Region

        ''' <summary>
        ''' Constructor de la Clase 
        ''' </summary>
        ''' <param name="p_int_idUsuarioModifico"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            ' No database read happens here, so every m_ snapshot keeps its default (0, True, "").
            ' A later f_strActualizar then treats any non-default a_ value as changed.
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Constructor de la Clase
        ''' </summary>
        ''' <param name="p_id"></param>
        ''' <param name="p_int_idUsuarioModifico"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            Dim dtrResultado As SqlDataReader = Nothing
            ' GetSqlStringCommand only wraps the name; setting CommandType to StoredProcedure is
            ' what makes it run as a procedure.
            Dim cmdConsulta As DbCommand = m_db.GetSqlStringCommand("reg_cat_sistema_catalogo_equipo")
            cmdConsulta.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdConsulta, "@p_id", DbType.Int32, p_id)
            Try
                dtrResultado = m_db.ExecuteReader(cmdConsulta)
                ' Only the first row is read. If there is no row, every field keeps its default
                ' and no error is raised.
                If dtrResultado.Read() Then
                    ' A NULL column is detected by the type name of its value. A NULL leaves both
                    ' the a_ and m_ fields at their defaults.
                    If dtrResultado("id").GetType().ToString <> "System.DBNull" Then
                        a_int_id = dtrResultado("id")
                        m_int_id = Me.a_int_id
                    End If
                    If dtrResultado("uid").GetType().ToString <> "System.DBNull" Then
                        m_str_uid = dtrResultado("uid")
                    End If
                    If dtrResultado("eid").GetType().ToString <> "System.DBNull" Then
                        m_str_eid = dtrResultado("eid")
                    End If
                    If dtrResultado("active").GetType().ToString <> "System.DBNull" Then
                        a_bol_active = dtrResultado("active")
                        m_bol_active = Me.a_bol_active
                    End If
                    If dtrResultado("sistema_catalogo.equipo").GetType().ToString <> "System.DBNull" Then
                        a_str_sistema_catalogo_equipo = dtrResultado("sistema_catalogo.equipo")
                        m_str_sistema_catalogo_equipo = Me.a_str_sistema_catalogo_equipo
                    End If
                    If dtrResultado("id_catalogo.equipo").GetType().ToString <> "System.DBNull" Then
                        a_int_id_catalogo_equipo = dtrResultado("id_catalogo.equipo")
                        m_int_id_catalogo_equipo = Me.a_int_id_catalogo_equipo
                    End If
                    If dtrResultado("id_sistema").GetType().ToString <> "System.DBNull" Then
                        a_int_id_sistema = dtrResultado("id_sistema")
                        m_int_id_sistema = Me.a_int_id_sistema
                    End If
                    If dtrResultado("id_versionEquipo").GetType().ToString <> "System.DBNull" Then
                        a_int_id_versionEquipo = dtrResultado("id_versionEquipo")
                        m_int_id_versionEquipo = Me.a_int_id_versionEquipo
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before rethrowing. The Finally block then finds it closed
                ' and skips its own Close.
                If Not dtrResultado Is Nothing Then
                    If Not dtrResultado.IsClosed Then
                        dtrResultado.Close()
                    End If
                End If
                ' The original exception is replaced and only its message is kept, prefixed with
                ' the class name.
                Throw New Exception(Me.GetType.Name + "- New   : " & ex.Message)
            Finally
                If Not dtrResultado Is Nothing Then
                    If Not dtrResultado.IsClosed Then
                        dtrResultado.Close()
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Actualiza un objeto cat_sistema_catalogo.equipo en la base de datos.
        ''' </summary>
        ''' <returns>Mensaje vacio si la actualizacion es exitosa o el mensaje de error en caso de excepcion</returns>
        ''' <remarks></remarks>
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim dblResultado As Integer
            Dim strError As String = ""
            ' This rebuild lets a deserialized instance update.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            Dim cmdActualizar As DbCommand = m_db.GetSqlStringCommand("upd_cat_sistema_catalogo_equipo")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            ' @p_id is always sent, but other columns go only when changed. For example, after
            ' New(9, u) loads id_sistema 3, setting a_int_id_sistema = 5 adds only @p_id_sistema =
            ' 5, and unchanged columns are left to the procedure's own handling.
            m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, Me.a_int_id)
            If Me.a_bol_active <> Me.m_bol_active Then
                m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            If Me.a_str_sistema_catalogo_equipo <> Me.m_str_sistema_catalogo_equipo Then
                m_db.AddInParameter(cmdActualizar, "@p_sistema_catalogo_equipo", DbType.String, Me.a_str_sistema_catalogo_equipo)
            End If
            If Me.a_int_id_catalogo_equipo <> Me.m_int_id_catalogo_equipo Then
                m_db.AddInParameter(cmdActualizar, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id_catalogo_equipo)
            End If
            If Me.a_int_id_sistema <> Me.m_int_id_sistema Then
                m_db.AddInParameter(cmdActualizar, "@p_id_sistema", DbType.Int32, Me.a_int_id_sistema)
            End If
            If Me.a_int_id_versionEquipo <> Me.m_int_id_versionEquipo Then
                m_db.AddInParameter(cmdActualizar, "@p_id_versionEquipo", DbType.Int32, Me.a_int_id_versionEquipo)
            End If
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                ' With p_trn, the command joins the caller's transaction and connection; without
                ' it, the library opens its own connection.
                If p_trn IsNot Nothing Then
                    dblResultado = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
                Else
                    dblResultado = m_db.ExecuteNonQuery(cmdActualizar)
                End If
            Catch ex As Exception
                ' Failures are returned as the message instead of thrown. An empty string means
                ' success, and the affected row count is discarded.
                strError = ex.Message
            End Try
            Return strError
        End Function
        ''' <summary>
        ''' Inserta la información de un objeto cat_sistema_catalogo.equipo en la base de datos
        ''' </summary>
        ''' <param name="p_str_uid"></param>
        ''' <param name="p_str_eid"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' m_db is not serialized, so after deserialization it is Nothing. This method,
            ' f_strActualizar, f_strActivar and f_str_enlazarAuxiliares rebuild it; the other
            ' instance methods use it as it is.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            Dim dtrResultado As SqlDataReader = Nothing
            Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_cat_sistema_catalogo_equipo")
            Dim strError As String = ""
            ' Stored on the object so f_str_getUid and f_str_getEid reflect the insert.
            Me.m_str_eid = p_str_eid
            Me.m_str_uid = p_str_uid

            cmdInsertar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(cmdInsertar, "@p_eid", DbType.String, m_str_eid)
            ' Every value is sent whether or not it changed, and active is not passed. The bulk
            ' methods rely on leftover field values such as a_int_id_versionEquipo reaching the
            ' insert.
            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo", DbType.String, Me.a_str_sistema_catalogo_equipo)
            m_db.AddInParameter(cmdInsertar, "@p_id_catalogo_equipo", DbType.Int32, Me.a_int_id_catalogo_equipo)
            m_db.AddInParameter(cmdInsertar, "@p_id_sistema", DbType.Int32, Me.a_int_id_sistema)
            m_db.AddInParameter(cmdInsertar, "@p_id_versionEquipo", DbType.Int32, Me.a_int_id_versionEquipo)
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(cmdInsertar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

            Try
                If p_trn IsNot Nothing Then
                    dtrResultado = m_db.ExecuteReader(cmdInsertar, p_trn)
                Else
                    dtrResultado = m_db.ExecuteReader(cmdInsertar)
                End If
                ' The procedure is expected to return the new id in its first row. That id becomes
                ' a_int_id, so f_strActivar or f_strActualizar can target the new row next.
                If dtrResultado.Read() Then
                    Me.a_int_id = dtrResultado("id")
                Else
                    ' A result with no row is reported as an error without raising an exception.
                    strError = "No se insertó el registro"
                End If
            Catch ex As Exception
                strError = ex.Message
            Finally
                If Not dtrResultado Is Nothing Then
                    If Not dtrResultado.IsClosed Then
                        dtrResultado.Close()
                    End If
                End If
            End Try
            Return strError
        End Function

        ''' <summary>
        ''' Activa un objeto cat_sistema_catalogo.equipo
        ''' </summary>
        ''' <param name="p_trn"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim intResultado As Integer
            Dim strError As String = ""
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            Dim cmdActualizar As DbCommand = m_db.GetSqlStringCommand("act_cat_sistema_catalogo_equipo")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, Me.a_int_id)
            ' The current a_bol_active is sent as given, so this call deactivates as well as
            ' activates. The bulk methods set it to False to switch rows off.
            m_db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(cmdActualizar, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    intResultado = m_db.ExecuteNonQuery(cmdActualizar, p_trn)
                Else
                    intResultado = m_db.ExecuteNonQuery(cmdActualizar)
                End If
            Catch ex As Exception
                ' Unlike f_strActualizar, the message carries the class and method name.
                strError = Me.GetType.Name + " - f_strActivar : " & ex.Message
            End Try
            Return strError
        End Function
        ''' <summary>
        ''' Activa un objeto cat_sistema_catalogo.equipo a través de su id
        ''' </summary>
        ''' <param name="p_int_id"></param>
        ''' <param name="p_bol_active"></param>
        ''' <param name="p_int_idUsuario"></param>
        ''' <param name="p_trn"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim intResultado As Integer
            Dim strError As String = ""
            Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim cmdActualizar As DbCommand = db.GetSqlStringCommand("act_cat_sistema_catalogo_equipo")
            cmdActualizar.CommandType = CommandType.StoredProcedure
            ' CInt runs outside the Try, so a non-numeric p_int_id throws to the caller instead of
            ' returning error text.
            db.AddInParameter(cmdActualizar, "@p_id", DbType.Int32, CInt(p_int_id))
            ' Only the text "0" maps to False; any other text, such as "1" or "false", maps to
            ' True.
            db.AddInParameter(cmdActualizar, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(cmdActualizar, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                ' This method builds its own Database, so it needs no instance and no m_db.
                If p_trn IsNot Nothing Then
                    intResultado = db.ExecuteNonQuery(cmdActualizar, p_trn)
                Else
                    intResultado = db.ExecuteNonQuery(cmdActualizar)
                End If
            Catch ex As Exception
                strError = " - f_strActivarXID : " + ex.Message
            End Try
            Return strError
        End Function
        ''' <summary>
        ''' Función que regresa un DataTable con los objetos cat_sistema_catalogo.equipo según los criterios dados
        ''' </summary>
        ''' <param name="p_str_filtro"></param>
        ''' <param name="p_str_orden"></param>
        ''' <param name="p_str_campos"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function f_dttcat_sistema_catalogo_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim dtsResultado As New DataSet
            Dim cmdConsulta As DbCommand
            Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            ' A non-empty eid switches to the _m procedure and passes it; an empty eid calls the
            ' procedure without @p_eid.
            If p_str_eid = "" Then
                cmdConsulta = db.GetSqlStringCommand("sel_cat_sistema_catalogo_equipos")
            Else
                cmdConsulta = db.GetSqlStringCommand("sel_cat_sistema_catalogo_equipos_m")
                db.AddInParameter(cmdConsulta, "@p_eid", DbType.String, p_str_eid)
            End If

            cmdConsulta.CommandType = CommandType.StoredProcedure

            ' Empty filter, order or field arguments are omitted entirely, leaving those
            ' parameters to the procedure's defaults.
            If p_str_filtro <> "" Then
                db.AddInParameter(cmdConsulta, "@p_filtro", DbType.String, p_str_filtro)
            End If

            If p_str_orden <> "" Then
                db.AddInParameter(cmdConsulta, "@p_orden", DbType.String, p_str_orden)
            End If

            If p_str_campos <> "" Then
                db.AddInParameter(cmdConsulta, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                dtsResultado = db.ExecuteDataSet(cmdConsulta)
                ' Only the first result set is returned, renamed with a dot in the table name.
                dtsResultado.Tables(0).TableName = "cat_sistema_catalogo.equipo"
                Return dtsResultado.Tables(0)
            Catch ex As Exception
                ' The message is kept but the original exception type and stack are lost.
                Throw New Exception("f_dttcat_sistema_catalogo.equipos : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Función que regresa un DataTable con los objetos cat_sistema_catalogo.equipo según los criterios dados
        ''' </summary>
        ''' <param name="p_str_eid"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function f_dttListacat_sistema_catalogo_equipos(ByVal p_str_eid As String) As DataTable
            Dim dtsResultado As New DataSet
            Dim cmdConsulta As DbCommand
            Dim db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            If p_str_eid = "" Then
                cmdConsulta = db.GetSqlStringCommand("lis_cat_sistema_catalogo_equipos")
            Else
                cmdConsulta = db.GetSqlStringCommand("lis_cat_sistema_catalogo_equipos_m")
                db.AddInParameter(cmdConsulta, "@p_eid", DbType.String, p_str_eid)
            End If

            cmdConsulta.CommandType = CommandType.StoredProcedure
            Try
                dtsResultado = db.ExecuteDataSet(cmdConsulta)
                ' This table is named with an underscore, unlike the dotted name used by
                ' f_dttcat_sistema_catalogo_equipos.
                dtsResultado.Tables(0).TableName = "cat_sistema_catalogo_equipo"
                Return dtsResultado.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListacat_sistema_catalogo.equipos : " & ex.Message)
            End Try
        End Function

#Region " Metodos Publicos"
        ''' <summary>
        ''' Método publico para la lectura de los auxiliares
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub f_str_enlazarAuxiliares()
            Dim dtsResultado As New DataSet
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            Dim cmdConsulta As DbCommand = m_db.GetSqlStringCommand("reg_cat_sistema_catalogo_equipo_aux")
            cmdConsulta.CommandType = CommandType.StoredProcedure
            ' The lookup uses a_int_id, so the id must be set first, through New(p_id, ...),
            ' f_strInsertar or direct assignment.
            m_db.AddInParameter(cmdConsulta, "@p_id", DbType.Int32, Me.a_int_id)

            Try
                dtsResultado = m_db.ExecuteDataSet(cmdConsulta)
                ' The three names are copied only when exactly one table with exactly one row
                ' comes back. Otherwise the previous _aux values stay in place.
                If dtsResultado.Tables.Count = 1 AndAlso dtsResultado.Tables(0).Rows.Count = 1 Then
                    Me.a_str_catalogo_equipo_aux = dtsResultado.Tables(0).Rows(0)("catalogo_equipo")
                    Me.a_str_sistema_aux = dtsResultado.Tables(0).Rows(0)("sistema")
                    Me.a_str_versionEquipo_aux = dtsResultado.Tables(0).Rows(0)("versionEquipo")
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try

        End Sub
#End Region

#Region " Metodos Privados "

#End Region
        Public Function f_strActualizar_cat_sistema_catalogo_equipo_aux(ByVal p_str_uid As String, _
                                                    ByVal p_str_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo As String, _
                                    ByVal p_str_sistema_catalogo_equipo_sistema_sistema As String, _
                                    ByVal p_str_sistema_catalogo_equipo_sistema_sistema_codigo As String, _
                                    ByVal p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo As String, _
                                    ByVal p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo As String) As String
            Dim dtsResultado As New DataSet
            Dim strError As String = ""
            ' Uses m_db as it is, so an instance restored by deserialization must first call a
            ' method that rebuilds it.
            Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_cat_sistema_catalogo_equipo_aux")

            cmdInsertar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo)


            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo_sistema_sistema", DbType.String, p_str_sistema_catalogo_equipo_sistema_sistema)
            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo_sistema_sistema_codigo", DbType.String, p_str_sistema_catalogo_equipo_sistema_sistema_codigo)

            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo_versionEquipo_versionEquipo", DbType.String, p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo)
            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo", DbType.String, p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo)

            Try
                dtsResultado = m_db.ExecuteDataSet(cmdInsertar)
                ' On success, the result is the v_count value from the first row of the last
                ' result set, converted to text, so it is not empty. A last table with no rows
                ' raises an exception whose message is returned instead.
                strError = dtsResultado.Tables(dtsResultado.Tables.Count - 1).Rows(0)("v_count")
                dtsResultado.Dispose()
            Catch ex As Exception
                strError = ex.Message
            End Try
            Return strError
        End Function
        Public Function f_strInsertar_cat_sistema_catalogo_equipo_aux(ByVal p_str_uid As String, _
                                                   ByVal p_str_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo As String, _
                                    ByVal p_str_sistema_catalogo_equipo_sistema_sistema As String, _
                                    ByVal p_str_sistema_catalogo_equipo_sistema_sistema_codigo As String, _
                                    ByVal p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo As String, _
                                    ByVal p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo As String) As String
            Dim dtsResultado As New DataSet
            Dim strError As String = ""
            ' Calls the same procedure with the same parameters as
            ' f_strActualizar_cat_sistema_catalogo_equipo_aux, and returns its result the same
            ' way.
            Dim cmdInsertar As DbCommand = m_db.GetSqlStringCommand("ins_cat_sistema_catalogo_equipo_aux")

            cmdInsertar.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(cmdInsertar, "@p_uid", DbType.String, p_str_uid)

            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo)


            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo_sistema_sistema", DbType.String, p_str_sistema_catalogo_equipo_sistema_sistema)
            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo_sistema_sistema_codigo", DbType.String, p_str_sistema_catalogo_equipo_sistema_sistema_codigo)

            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo_versionEquipo_versionEquipo", DbType.String, p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo)
            m_db.AddInParameter(cmdInsertar, "@p_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo", DbType.String, p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo)

            Try
                dtsResultado = m_db.ExecuteDataSet(cmdInsertar)
                strError = dtsResultado.Tables(dtsResultado.Tables.Count - 1).Rows(0)("v_count")
                dtsResultado.Dispose()
            Catch ex As Exception
                strError = ex.Message
            End Try
            Return strError
        End Function

        ''' <summary>
        ''' Failures inside f_strActivar and f_strInsertar come back as text, not as exceptions.
        ''' They are appended to the result and the transaction rolls back, as it does for thrown
        ''' exceptions. An empty result means every step succeeded.
        ''' </summary>
        Public Function f_str_actualizarXsistema(ByVal catalogo_equipo() As Integer, ByVal p_int_idsistema As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim mensaje As String = ""
            ' The connection comes from m_db, which this method does not rebuild. Every
            ' f_strActivar and f_strInsertar call below receives trn, so they share this
            ' connection.
            Dim cnx As DbConnection = m_db.CreateConnection
            Using cnx
                cnx.Open()
                Dim trn As DbTransaction = cnx.BeginTransaction
                Try
                    Dim info As DataTable
                    ' This read is not given trn and runs on its own connection before any write.
                    info = f_dttcat_sistema_catalogo_equipos("[id_sistema]=" & p_int_idsistema, "", "id,[id_catalogo.equipo],active", p_str_eid)

                    ' Every existing row for the sistema is written inactive first, inside the
                    ' transaction.
                    a_bol_active = False
                    For Each Row As DataRow In info.Rows

                        Me.a_int_id = Row("id")
                        mensaje &= Me.f_strActivar(trn)

                    Next

                    ' For example, sistema 4 has rows id 100 for catalog 10 and id 101 for catalog
                    ' 11, and the input is {11, 12}. Both rows are deactivated, 101 is
                    ' reactivated, and a new row (4, 12) is inserted, leaving 100 inactive.
                    For Each sist As Integer In catalogo_equipo
                        a_bol_active = False
                        For Each Row As DataRow In info.Rows

                            ' info is never refreshed, so a catalog id repeated in the input
                            ' reactivates the same row again. A repeated id that was not in info
                            ' is inserted twice.
                            If sist = Row("id_catalogo.equipo") Then
                                a_bol_active = True
                                Me.a_int_id = Row("id")
                                mensaje &= Me.f_strActivar(trn)
                                Exit For
                            End If

                        Next
                        If Not a_bol_active Then
                            a_int_id_sistema = p_int_idsistema
                            a_int_id_catalogo_equipo = sist
                            mensaje &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If

                    Next

                    ' Any text returned by f_strActivar or f_strInsertar rolls back the
                    ' transaction.
                    If mensaje = "" Then
                        trn.Commit()
                    Else
                        trn.Rollback()
                    End If
                Catch ex As Exception
                    ' Rollback is wrapped in its own Try. If it fails, its type and message are
                    ' appended instead of escaping.
                    Try
                        trn.Rollback()
                        mensaje &= ex.Message
                    Catch ex2 As Exception
                        mensaje &= "Rollback Exception Type: " & ex2.GetType.ToString()
                        mensaje &= " - Message: " & ex2.Message
                    End Try
                Finally
                    ' Closes the connection before Using disposes it.
                    cnx.Close()
                End Try
            End Using
            Return mensaje
        End Function
        Public Function f_str_actualizarXcatalogo_equipo(ByVal sistema() As Integer, ByVal p_int_idcatalogo_equipo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim mensaje As String = ""
            ' Mirrors f_str_actualizarXsistema with the roles swapped: the catalogo equipo is
            ' fixed and the sistema ids vary.
            Dim cnx As DbConnection = m_db.CreateConnection
            Using cnx
                cnx.Open()
                Dim trn As DbTransaction = cnx.BeginTransaction
                Try
                    Dim info As DataTable
                    ' Fetches id_sistema, which the matching loop below compares against each
                    ' requested sistema.
                    info = f_dttcat_sistema_catalogo_equipos("[id_catalogo.equipo]=" & p_int_idcatalogo_equipo, "", "id,[id_sistema],active", p_str_eid)

                    a_bol_active = False
                    For Each Row As DataRow In info.Rows

                        Me.a_int_id = Row("id")
                        mensaje &= Me.f_strActivar(trn)

                    Next

                    For Each sist As Integer In sistema
                        a_bol_active = False
                        For Each Row As DataRow In info.Rows

                            ' The first row with the same sistema is reactivated. A sistema with
                            ' no row is inserted, using the current a_int_id_versionEquipo.
                            If sist = Row("id_sistema") Then
                                a_bol_active = True
                                Me.a_int_id = Row("id")
                                mensaje &= Me.f_strActivar(trn)
                                Exit For
                            End If

                        Next
                        If Not a_bol_active Then
                            a_int_id_catalogo_equipo = p_int_idcatalogo_equipo
                            a_int_id_sistema = sist
                            mensaje &= Me.f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If

                    Next

                    ' Commits only when every activate and insert returned an empty string.
                    If mensaje = "" Then
                        trn.Commit()
                    Else
                        trn.Rollback()
                    End If
                Catch ex As Exception
                    Try
                        trn.Rollback()
                        mensaje &= ex.Message
                    Catch ex2 As Exception
                        mensaje &= "Rollback Exception Type: " & ex2.GetType.ToString()
                        mensaje &= " - Message: " & ex2.Message
                    End Try
                Finally
                    cnx.Close()
                End Try
            End Using
            Return mensaje
        End Function

    End Class

End Namespace
