' Reads and writes one system catalog record through stored procedures, using the data access
' block's Database built from the connection string that conexion supplies. An instance is either
' created empty for an insert or loaded by id. Loading fills both the public a_ fields that
' callers edit and the private m_ fields that keep the loaded values, and f_strActualizar compares
' the two sets to decide which columns to send. Shared methods build their own Database and need
' no instance. Instance methods reuse m_db and key their queries on a_int_id, so that id must
' first be loaded or set by f_strInsertar. Write methods report failure as a returned message
' string, while read methods throw a new exception that puts the method name in front of the
' original message.
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Marked serializable so instances can be stored or passed along; the m_db field is excluded
    ''' from serialization, as its own attribute below shows.
    ''' </summary>
    <Serializable()>
    Public Class cat_sistema
#Region "atributos adicionales"
        ''' <summary>
        ''' Public working values that callers read and change. a_int_id is the record key sent by
        ''' every instance command; it stays 0 until the loading constructor or f_strInsertar sets
        ''' it.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_sistema As String = ""
        Public a_str_sistema_codigo As String = ""
        Public a_int_id_sistema As Integer = 0
        ''' <summary>
        ''' Filled only by f_str_enlazarAuxiliares. It has no m_ twin and is never sent by
        ''' f_strActualizar or f_strInsertar.
        ''' </summary>
        Public a_str_sistema_aux As String = ""
#End Region
#Region "Metodos compartidos"
        ''' <summary>
        ''' Runs _obtenerSistemasXEquipo and returns the first column of the first row as text. It
        ''' returns an empty string when there is no row or that value is DBNull. The integer ids
        ''' are sent as Int64 parameters. Any failure, including a result with no tables, is
        ''' rethrown with the method name in front of the message.
        ''' </summary>
        Public Shared Function f_str_obtenerSistemasXEquipo(ByVal p_int_idEquipo As Integer, ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As String
            Dim _Tabla As New DataSet
            Dim _Comando As DbCommand

            ' Each shared method builds its own Database from a new conexion, so it can be called
            ' without an instance.
            Dim _Db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            _Comando = _Db.GetSqlStringCommand("_obtenerSistemasXEquipo")
            _Comando.CommandType = CommandType.StoredProcedure
            _Db.AddInParameter(_Comando, "@p_idEquipo", DbType.Int64, p_int_idEquipo)
            _Db.AddInParameter(_Comando, "@p_idUsuario", DbType.Int64, p_int_idUsuario)
            _Db.AddInParameter(_Comando, "@p_eid", DbType.String, p_str_eid)
            Try
                _Tabla = _Db.ExecuteDataSet(_Comando)
                If (_Tabla.Tables(0).Rows.Count > 0) Then
                    ' A database null is detected by comparing the runtime type name with
                    ' System.DBNull; CStr on a DBNull value would throw instead.
                    If _Tabla.Tables(0).Rows(0)(0).GetType().ToString() <> "System.DBNull" Then
                        Return CStr(_Tabla.Tables(0).Rows(0)(0))
                    End If
                End If
                ' Both the no-row case and the null case end here with an empty string, so callers
                ' cannot tell them apart.
                Return String.Empty
            Catch ex As Exception
                Throw New Exception("f_str_obtenerSistemasXEquipo: " + ex.Message)
            End Try
        End Function
#End Region
#Region "Propiedades"
        ''' <summary>
        ''' Values as last loaded from the database. f_strActualizar sends a column only when its a_
        ''' field differs from the m_ field here. Only the loading constructor sets them; they are
        ''' not refreshed after an update or insert.
        ''' </summary>
        Dim m_int_id As Integer = 0
        Dim m_bol_active As Boolean = True
        Dim m_str_sistema As String = ""
        Dim m_str_sistema_codigo As String = ""
        Dim m_int_id_sistema As Integer = 0
        Dim m_str_sistema_aux As String = ""
        ''' <summary>
        ''' uid and eid come from the loaded row or from the arguments of f_strInsertar, and are
        ''' exposed only through the getters below.
        ''' </summary>
        Dim m_str_uid As String = ""
        Dim m_str_eid As String = ""
        ''' <summary>
        ''' User id given to the constructor. It is sent as the modifying user on updates and
        ''' activation, and as both creator and modifier on insert.
        ''' </summary>
        Dim m_int_id_usuario_modifico As Integer = 0

#End Region
#Region "Metodos"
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
        ''' Excluded from serialization, so after deserialization it is Nothing. f_strInsertar
        ''' creates it again; the other instance methods use it directly and need it set by a
        ''' constructor.
        ''' </summary>
        <NonSerialized()>
        Dim m_db As Database
        ''' <summary>
        ''' Prepares an empty instance for f_strInsertar. All a_ and m_ fields keep their defaults
        ''' of 0, True and empty strings; only the database and the modifying user are set.
        ''' </summary>
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Me.m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ''' <summary>
        ''' Loads record p_id through reg_cat_sistema and copies each non-null column into both its
        ''' a_ field and its m_ twin, so an untouched instance has nothing to update. If no row
        ''' comes back, nothing is thrown: the fields keep their defaults and a_int_id stays 0.
        ''' </summary>
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)

            Dim _DataReader As SqlDataReader = Nothing
            Dim _Comando As DbCommand = m_db.GetSqlStringCommand("reg_cat_sistema")
            _Comando.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(_Comando, "@p_id", DbType.Int32, p_id)
            Try
                ' The cast to SqlDataReader relies on the SQL Server provider; if the cast fails,
                ' the error ends in the Catch below like any other.
                _DataReader = CType(m_db.ExecuteReader(_Comando), SqlDataReader)
                If _DataReader.Read() Then
                    If _DataReader.Item("id").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id = CInt(_DataReader.Item("id"))
                        m_int_id = Me.a_int_id
                    End If
                    ' uid and eid have no public a_ field; they are kept privately for the
                    ' getters.
                    If _DataReader.Item("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = CStr(_DataReader.Item("uid"))
                    If _DataReader.Item("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = CStr(_DataReader.Item("eid"))
                    If _DataReader.Item("active").GetType().ToString() <> "System.DBNull" Then
                        Me.a_bol_active = CBool(_DataReader.Item("active"))
                        m_bol_active = Me.a_bol_active
                    End If
                    If _DataReader.Item("sistema").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_sistema = CStr(_DataReader.Item("sistema"))
                        m_str_sistema = Me.a_str_sistema
                    End If
                    If _DataReader.Item("sistema_codigo").GetType().ToString() <> "System.DBNull" Then
                        Me.a_str_sistema_codigo = CStr(_DataReader.Item("sistema_codigo"))
                        m_str_sistema_codigo = Me.a_str_sistema_codigo
                    End If
                    If _DataReader.Item("id_sistema").GetType().ToString() <> "System.DBNull" Then
                        Me.a_int_id_sistema = CInt(_DataReader.Item("id_sistema"))
                        m_int_id_sistema = Me.a_int_id_sistema
                    End If
                End If
            Catch ex As Exception
                ' The reader is closed before the new exception is thrown. The Finally block then
                ' sees IsClosed and skips a second Close.
                If Not _DataReader Is Nothing Then
                    If Not _DataReader.IsClosed Then _DataReader.Close()
                End If
                ' Wrapping keeps only the message text of the original error, prefixed with the
                ' type name.
                Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
            Finally
                If Not _DataReader Is Nothing Then
                    If Not _DataReader.IsClosed Then _DataReader.Close()
                End If
            End Try
        End Sub
        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            f_strActualizar = ""
            Dim _int_Ret As Integer

            Dim _Comando As DbCommand = m_db.GetSqlStringCommand("upd_cat_sistema")
            _Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_Comando, "@p_id", DbType.Int32, Me.a_int_id)
            ' On an instance from the empty constructor the m_ fields hold defaults, so any a_
            ' value moved away from its default is sent.
            If (Me.a_bol_active <> m_bol_active) Then
                m_db.AddInParameter(_Comando, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            If (Me.a_str_sistema <> m_str_sistema) Then
                m_db.AddInParameter(_Comando, "@p_sistema", DbType.String, Me.a_str_sistema)
            End If
            If (Me.a_str_sistema_codigo <> m_str_sistema_codigo) Then
                m_db.AddInParameter(_Comando, "@p_sistema_codigo", DbType.String, Me.a_str_sistema_codigo)
            End If
            If (Me.a_int_id_sistema <> m_int_id_sistema) Then
                m_db.AddInParameter(_Comando, "@p_id_sistema", DbType.Int32, Me.a_int_id_sistema)
            End If
            m_db.AddInParameter(_Comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' With a transaction the command runs inside it, so the caller can commit or roll
                ' back together with other work; otherwise it runs outside any caller transaction.
                If p_trn IsNot Nothing Then
                    _int_Ret = m_db.ExecuteNonQuery(_Comando, p_trn)
                Else
                    _int_Ret = m_db.ExecuteNonQuery(_Comando)
                End If
            Catch ex As Exception
                f_strActualizar = ex.Message
            End Try
        End Function
        ''' <summary>
        ''' Inserts a new record through ins_cat_sistema using the current a_ values plus the given
        ''' uid and eid. The new id is read from the id column of the first returned row into
        ''' a_int_id. Returns an empty string on success, a fixed message when no row comes back, or
        ''' the exception text. The active flag is not passed. The m_ fields other than uid and eid
        ''' stay at their defaults, so a later f_strActualizar on this instance compares against
        ''' those defaults.
        ''' </summary>
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            ' Recreates the Database when it is missing, as after deserialization, since m_db is
            ' not serialized.
            If Me.m_db Is Nothing Then
                Me.m_db = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            End If
            Dim _DataReader As SqlDataReader = Nothing
            Dim _Comando As DbCommand = Me.m_db.GetSqlStringCommand("ins_cat_sistema")
            f_strInsertar = ""

            ' uid and eid are stored before the call, so the getters return them even when the
            ' insert fails.
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid

            _Comando.CommandType = CommandType.StoredProcedure
            Me.m_db.AddInParameter(_Comando, "@p_uid", DbType.String, m_str_uid)
            Me.m_db.AddInParameter(_Comando, "@p_eid", DbType.String, Me.m_str_eid)
            Me.m_db.AddInParameter(_Comando, "@p_sistema", DbType.String, Me.a_str_sistema)
            Me.m_db.AddInParameter(_Comando, "@p_sistema_codigo", DbType.String, Me.a_str_sistema_codigo)
            Me.m_db.AddInParameter(_Comando, "@p_id_sistema", DbType.Int32, Me.a_int_id_sistema)
            ' The same user id is recorded as both creator and modifier.
            Me.m_db.AddInParameter(_Comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            Me.m_db.AddInParameter(_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If (p_trn IsNot Nothing) Then
                    _DataReader = CType(Me.m_db.ExecuteReader(_Comando, p_trn), SqlClient.SqlDataReader)
                Else
                    _DataReader = CType(Me.m_db.ExecuteReader(_Comando), SqlClient.SqlDataReader)
                End If
                ' A DBNull in the id column makes CInt throw; that error is returned as the
                ' message and a_int_id keeps its old value.
                If (_DataReader.Read()) Then
                    Me.a_int_id = CInt(_DataReader.Item("id"))
                Else
                    f_strInsertar = "No se insertó el registro"
                End If
            Catch ex As Exception
                f_strInsertar = ex.Message
            Finally
                ' The reader is closed on every path, including after a failed Read, before the
                ' result string is returned.
                If Not _DataReader Is Nothing Then
                    If Not _DataReader.IsClosed Then _DataReader.Close()
                End If
            End Try
        End Function
        ''' <summary>
        ''' Sends the current a_bol_active for record a_int_id through act_cat_sistema whether or
        ''' not it changed, unlike f_strActualizar. Returns an empty string on success, or the type
        ''' name, method name and error text.
        ''' </summary>
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            f_strActivar = ""
            Dim _int_Ret As Integer

            Dim _Comando As DbCommand = m_db.GetSqlStringCommand("act_cat_sistema")
            _Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_Comando, "@p_id", DbType.Int32, Me.a_int_id)
            m_db.AddInParameter(_Comando, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(_Comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    _int_Ret = m_db.ExecuteNonQuery(_Comando, p_trn)
                Else
                    _int_Ret = m_db.ExecuteNonQuery(_Comando)
                End If
            Catch ex As Exception
                f_strActivar = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
        End Function
        ''' <summary>
        ''' Shared form of activation for callers that hold only string values. The id is converted
        ''' with CInt before the Try, so non-numeric text throws to the caller instead of being
        ''' returned as a message. The flag is False only for the exact text 0; any other value
        ''' activates. For example, 0 gives False, while 1, False or an empty string give True.
        ''' p_trn may be Nothing.
        ''' </summary>
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            f_strActivarXID = ""
            Dim _int_Ret As Integer

            Dim _Db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            Dim _Comando As DbCommand = _Db.GetSqlStringCommand("act_cat_sistema")
            _Comando.CommandType = CommandType.StoredProcedure
            _Db.AddInParameter(_Comando, "@p_id", DbType.Int32, CInt(p_int_id))
            _Db.AddInParameter(_Comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            _Db.AddInParameter(_Comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If p_trn IsNot Nothing Then
                    _int_Ret = _Db.ExecuteNonQuery(_Comando, p_trn)
                Else
                    _int_Ret = _Db.ExecuteNonQuery(_Comando)
                End If
            Catch ex As Exception
                f_strActivarXID = " - f_strActivarXID : " + ex.Message
            End Try
        End Function
        Public Shared Function f_dttcat_sistemas(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim _Tabla As New DataSet
            Dim _Comando As DbCommand

            Dim _Db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            If p_str_eid = "" Then
                _Comando = _Db.GetSqlStringCommand("sel_cat_sistemas")
            Else
                _Comando = _Db.GetSqlStringCommand("sel_cat_sistemas_m")
                _Db.AddInParameter(_Comando, "@p_eid", DbType.String, p_str_eid)
            End If
            _Comando.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then _Db.AddInParameter(_Comando, "@p_filtro", DbType.String, p_str_filtro)
            If p_str_orden <> "" Then _Db.AddInParameter(_Comando, "@p_orden", DbType.String, p_str_orden)
            If p_str_campos <> "" Then _Db.AddInParameter(_Comando, "@p_campos", DbType.String, p_str_campos)
            Try
                _Tabla = _Db.ExecuteDataSet(_Comando)
                ' Renaming gives callers the fixed name cat_sistema instead of the default name
                ' that ExecuteDataSet assigns.
                _Tabla.Tables(0).TableName = "cat_sistema"
                Return _Tabla.Tables(0)
            Catch ex As Exception
                Throw New Exception("f_dttcat_sistemas : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Makes the same eid-based choice between the plain and _m list procedures as
        ''' f_dttcat_sistemas, but sends no filter, order or field parameters. Returns the first
        ''' table renamed cat_sistema.
        ''' </summary>
        Public Shared Function f_dttListacat_sistemas(ByVal p_str_eid As String) As DataTable
            Dim _Tabla As New DataSet
            Dim _Comando As DbCommand

            Dim _Db As Database = conexion.CrearBaseDatos((New conexion).f_str_cadenaConexion)
            If p_str_eid = "" Then
                _Comando = _Db.GetSqlStringCommand("lis_cat_sistemas")
            Else
                _Comando = _Db.GetSqlStringCommand("lis_cat_sistemas_m")
                _Db.AddInParameter(_Comando, "@p_eid", DbType.String, p_str_eid)
            End If
            _Comando.CommandType = CommandType.StoredProcedure
            Try
                _Tabla = _Db.ExecuteDataSet(_Comando)
                _Tabla.Tables(0).TableName = "cat_sistema"
                Return _Tabla.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListacat_sistemas : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Runs reg_cat_sistema_aux for a_int_id. It copies the sistema column into
        ''' a_str_sistema_aux only when exactly one table with exactly one row comes back; zero or
        ''' several rows leave the field unchanged. A DBNull sistema makes CStr throw, and that is
        ''' rethrown with the method name.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()

            Dim _Tabla As New DataSet
            Dim _Comando As DbCommand
            _Comando = m_db.GetSqlStringCommand("reg_cat_sistema_aux")
            _Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_Comando, "@p_id", DbType.Int32, Me.a_int_id)
            Try
                _Tabla = m_db.ExecuteDataSet(_Comando)
                If (_Tabla.Tables.Count = 1 AndAlso _Tabla.Tables(0).Rows.Count = 1) Then
                    Me.a_str_sistema_aux = CStr(_Tabla.Tables(0).Rows(0).Item("sistema"))
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub
        Public Function f_dtt_documento_otes(ByVal p_str_eid As String) As DataTable
            Dim _Tabla As New DataSet
            Dim _Comando As DbCommand

            If p_str_eid = "" Then
                _Comando = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (documento_ot)esXsistema")
            Else
                _Comando = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (documento_ot)esXsistema_m")
                m_db.AddInParameter(_Comando, "@p_eid", DbType.String, p_str_eid)
            End If
            _Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_Comando, "@p_id_sistema", DbType.Int32, Me.a_int_id)
            Try
                _Tabla = m_db.ExecuteDataSet(_Comando)
                _Tabla.Tables(0).TableName = "cat_sistema"
                Return _Tabla.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttdocumento.ot : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Related rows from the cat_sistemasXsistema procedures for this record's a_int_id, using
        ''' the same eid choice and error wrapping.
        ''' </summary>
        Public Function f_dtt_sistemas(ByVal p_str_eid As String) As DataTable
            Dim _Tabla As New DataSet
            Dim _Comando As DbCommand

            If p_str_eid = "" Then
                _Comando = m_db.GetSqlStringCommand("sel_cat_sistemasXsistema")
            Else
                _Comando = m_db.GetSqlStringCommand("sel_cat_sistemasXsistema_m")
                m_db.AddInParameter(_Comando, "@p_eid", DbType.String, p_str_eid)
            End If
            _Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_Comando, "@p_id_sistema", DbType.Int32, Me.a_int_id)
            Try
                _Tabla = m_db.ExecuteDataSet(_Comando)
                _Tabla.Tables(0).TableName = "cat_sistema"
                Return _Tabla.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttsistema : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Related equipment catalog rows for a_int_id, chosen by eid the same way.
        ''' </summary>
        Public Function f_dtt_sistema_catalogo_equipos(ByVal p_str_eid As String) As DataTable
            Dim _Tabla As New DataSet
            Dim _Comando As DbCommand

            If p_str_eid = "" Then
                _Comando = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (sistema_catalogo_equipo)esXsistema")
            Else
                _Comando = m_db.GetSqlStringCommand("sel_TABLA NO ENCONTRADA (sistema_catalogo_equipo)esXsistema_m")
                m_db.AddInParameter(_Comando, "@p_eid", DbType.String, p_str_eid)
            End If
            _Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_Comando, "@p_id_sistema", DbType.Int32, Me.a_int_id)
            Try
                _Tabla = m_db.ExecuteDataSet(_Comando)
                _Tabla.Tables(0).TableName = "cat_sistema"
                Return _Tabla.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttsistema_catalogo.equipo : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Related detail rows from the cat_detalleTempariosXsistema procedures for a_int_id.
        ''' </summary>
        Public Function f_dtt_detalleTemparios(ByVal p_str_eid As String) As DataTable
            Dim _Tabla As New DataSet
            Dim _Comando As DbCommand

            If p_str_eid = "" Then
                _Comando = m_db.GetSqlStringCommand("sel_cat_detalleTempariosXsistema")
            Else
                _Comando = m_db.GetSqlStringCommand("sel_cat_detalleTempariosXsistema_m")
                m_db.AddInParameter(_Comando, "@p_eid", DbType.String, p_str_eid)
            End If
            _Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_Comando, "@p_id_sistema", DbType.Int32, Me.a_int_id)
            Try
                _Tabla = m_db.ExecuteDataSet(_Comando)
                _Tabla.Tables(0).TableName = "cat_sistema"
                Return _Tabla.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttdetalleTempario : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Equipment rows from the equ_equiposXsistema procedures that belong to this record's
        ''' a_int_id.
        ''' </summary>
        Public Function f_dtt_equipos(ByVal p_str_eid As String) As DataTable
            Dim _Tabla As New DataSet
            Dim _Comando As DbCommand

            If p_str_eid = "" Then
                _Comando = m_db.GetSqlStringCommand("sel_equ_equiposXsistema")
            Else
                _Comando = m_db.GetSqlStringCommand("sel_equ_equiposXsistema_m")
                m_db.AddInParameter(_Comando, "@p_eid", DbType.String, p_str_eid)
            End If
            _Comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_Comando, "@p_id_sistema", DbType.Int32, Me.a_int_id)
            Try
                _Tabla = m_db.ExecuteDataSet(_Comando)
                _Tabla.Tables(0).TableName = "cat_sistema"
                Return _Tabla.Tables(0)
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_dttequipo : " + ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Calls ins_cat_sistema_aux with the given uid, sistema and codigo. Returns, as text, the
        ''' v_count value in the first row of the last result table. Errors, including an empty last
        ''' table or a missing v_count column, are returned as their message, so the same string
        ''' carries either the count or an error. f_strInsertar_cat_sistema_aux below runs the same
        ''' procedure with the same parameters.
        ''' </summary>
        Public Function f_strActualizar_cat_sistema_aux(ByVal p_str_uid As String, ByVal p_str_sistema As String, ByVal p_str_sistema_codigo As String) As String
            Dim _ds_tmp As New DataSet
            Dim _str_ret As String = ""
            Dim _comando As DbCommand = m_db.GetSqlStringCommand("ins_cat_sistema_aux")
            _comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_comando, "@p_sistema", DbType.String, p_str_sistema)
            m_db.AddInParameter(_comando, "@p_sistema_codigo", DbType.String, p_str_sistema_codigo)
            Try
                _ds_tmp = m_db.ExecuteDataSet(_comando)
                ' Tables.Count - 1 picks the last result set, skipping any earlier ones. With no
                ' tables the index is -1 and the call fails into the Catch.
                _str_ret = CStr(_ds_tmp.Tables(_ds_tmp.Tables.Count - 1).Rows(0).Item("v_count"))
                _ds_tmp.Dispose()
            Catch ex As Exception
                _str_ret = ex.Message
            End Try
            Return _str_ret
        End Function

        ''' <summary>
        ''' Same procedure, parameters and v_count result as f_strActualizar_cat_sistema_aux above.
        ''' </summary>
        Public Function f_strInsertar_cat_sistema_aux(ByVal p_str_uid As String, ByVal p_str_sistema As String, ByVal p_str_sistema_codigo As String) As String
            Dim _ds_tmp As New DataSet
            Dim _str_ret As String = ""
            Dim _comando As DbCommand = m_db.GetSqlStringCommand("ins_cat_sistema_aux")
            _comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_comando, "@p_sistema", DbType.String, p_str_sistema)
            m_db.AddInParameter(_comando, "@p_sistema_codigo", DbType.String, p_str_sistema_codigo)
            Try
                _ds_tmp = m_db.ExecuteDataSet(_comando)
                _str_ret = CStr(_ds_tmp.Tables(_ds_tmp.Tables.Count - 1).Rows(0).Item("v_count"))
                _ds_tmp.Dispose()
            Catch ex As Exception
                _str_ret = ex.Message
            End Try
            Return _str_ret
        End Function
        ''' <summary>
        ''' Sends all ten arguments unchanged to ins_cat_sistema_catalogo_equipo, including the
        ''' creation date as a string. Returns the v_count text of the last result table, or the
        ''' error message. From the instance it uses only m_db, not the a_ fields or the stored
        ''' modifying user.
        ''' </summary>
        Public Function f_strActualizar_cat_sistema_catalogo_equipo(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_sistema_catalogo_equipo As String, ByVal p_int_id_catalogo_equipo As Integer, ByVal p_int_id_sistema As Integer, ByVal p_int_id_versionEquipo As Integer) As String
            Dim _ds_tmp As New DataSet
            Dim _str_ret As String = ""
            Dim _comando As DbCommand = m_db.GetSqlStringCommand("ins_cat_sistema_catalogo_equipo")
            _comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_comando, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_comando, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo", DbType.String, p_str_sistema_catalogo_equipo)
            m_db.AddInParameter(_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)
            m_db.AddInParameter(_comando, "@p_id_sistema", DbType.Int32, p_int_id_sistema)
            m_db.AddInParameter(_comando, "@p_id_versionEquipo", DbType.Int32, p_int_id_versionEquipo)
            Try
                _ds_tmp = m_db.ExecuteDataSet(_comando)
                _str_ret = CStr(_ds_tmp.Tables(_ds_tmp.Tables.Count - 1).Rows(0).Item("v_count"))
                _ds_tmp.Dispose()
            Catch ex As Exception
                _str_ret = ex.Message
            End Try
            Return _str_ret
        End Function

        ''' <summary>
        ''' Same procedure, parameters and result as f_strActualizar_cat_sistema_catalogo_equipo
        ''' above.
        ''' </summary>
        Public Function f_strInsertar_cat_sistema_catalogo_equipo(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_sistema_catalogo_equipo As String, ByVal p_int_id_catalogo_equipo As Integer, ByVal p_int_id_sistema As Integer, ByVal p_int_id_versionEquipo As Integer) As String
            Dim _ds_tmp As New DataSet
            Dim _str_ret As String = ""
            Dim _comando As DbCommand = m_db.GetSqlStringCommand("ins_cat_sistema_catalogo_equipo")
            _comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_comando, "@p_id", DbType.Int32, p_int_id)
            m_db.AddInParameter(_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_comando, "@p_eid", DbType.String, p_str_eid)
            m_db.AddInParameter(_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
            m_db.AddInParameter(_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
            m_db.AddInParameter(_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo", DbType.String, p_str_sistema_catalogo_equipo)
            m_db.AddInParameter(_comando, "@p_id_catalogo_equipo", DbType.Int32, p_int_id_catalogo_equipo)
            m_db.AddInParameter(_comando, "@p_id_sistema", DbType.Int32, p_int_id_sistema)
            m_db.AddInParameter(_comando, "@p_id_versionEquipo", DbType.Int32, p_int_id_versionEquipo)
            Try
                _ds_tmp = m_db.ExecuteDataSet(_comando)
                _str_ret = CStr(_ds_tmp.Tables(_ds_tmp.Tables.Count - 1).Rows(0).Item("v_count"))
                _ds_tmp.Dispose()
            Catch ex As Exception
                _str_ret = ex.Message
            End Try
            Return _str_ret
        End Function
        ''' <summary>
        ''' Passes the uid and five descriptive texts to ins_cat_sistema_catalogo_equipo_aux.
        ''' Returns the v_count text from the first row of the last result table, or the error
        ''' message.
        ''' </summary>
        Public Function f_strActualizar_cat_sistema_catalogo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo As String, ByVal p_str_sistema_catalogo_equipo_sistema_sistema As String, ByVal p_str_sistema_catalogo_equipo_sistema_sistema_codigo As String, ByVal p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo As String, ByVal p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo As String) As String
            Dim _ds_tmp As New DataSet
            Dim _str_ret As String = ""
            Dim _comando As DbCommand = m_db.GetSqlStringCommand("ins_cat_sistema_catalogo_equipo_aux")
            _comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo_sistema_sistema", DbType.String, p_str_sistema_catalogo_equipo_sistema_sistema)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo_sistema_sistema_codigo", DbType.String, p_str_sistema_catalogo_equipo_sistema_sistema_codigo)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo_versionEquipo_versionEquipo", DbType.String, p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo", DbType.String, p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo)
            Try
                _ds_tmp = m_db.ExecuteDataSet(_comando)
                _str_ret = CStr(_ds_tmp.Tables(_ds_tmp.Tables.Count - 1).Rows(0).Item("v_count"))
                _ds_tmp.Dispose()
            Catch ex As Exception
                _str_ret = ex.Message
            End Try
            Return _str_ret
        End Function

        ''' <summary>
        ''' Same call and result as f_strActualizar_cat_sistema_catalogo_equipo_aux above.
        ''' </summary>
        Public Function f_strInsertar_cat_sistema_catalogo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo As String, ByVal p_str_sistema_catalogo_equipo_sistema_sistema As String, ByVal p_str_sistema_catalogo_equipo_sistema_sistema_codigo As String, ByVal p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo As String, ByVal p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo As String) As String
            Dim _ds_tmp As New DataSet
            Dim _str_ret As String = ""
            Dim _comando As DbCommand = m_db.GetSqlStringCommand("ins_cat_sistema_catalogo_equipo_aux")
            _comando.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_comando, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_sistema_catalogo_equipo_catalogo_equipo_catalogo_equipo)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo_sistema_sistema", DbType.String, p_str_sistema_catalogo_equipo_sistema_sistema)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo_sistema_sistema_codigo", DbType.String, p_str_sistema_catalogo_equipo_sistema_sistema_codigo)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo_versionEquipo_versionEquipo", DbType.String, p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo)
            m_db.AddInParameter(_comando, "@p_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo", DbType.String, p_str_sistema_catalogo_equipo_versionEquipo_versionEquipo_codigo)
            Try
                _ds_tmp = m_db.ExecuteDataSet(_comando)
                _str_ret = CStr(_ds_tmp.Tables(_ds_tmp.Tables.Count - 1).Rows(0).Item("v_count"))
                _ds_tmp.Dispose()
            Catch ex As Exception
                _str_ret = ex.Message
            End Try
            Return _str_ret
        End Function
#End Region
    End Class
End Namespace
