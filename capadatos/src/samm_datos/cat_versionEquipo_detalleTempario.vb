Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
    ''' <summary>
    ''' Holds one row that links a versionEquipo to a detalleTempario, and reads and writes it
    ''' through stored procedures run by the Enterprise Library Database object. Shared methods
    ''' query or change rows without an instance. The sync methods rebuild a set of links by turning
    ''' every existing link off and then back on, or inserting it.
    ''' </summary>
    <Serializable()> _
    Public Class cat_versionEquipo_detalleTempario

        ''' <summary>
        ''' Public a_ fields are the working values that callers edit. f_strActualizar compares them
        ''' with the private m_ copies below to decide which columns to send. f_strInsertar and
        ''' f_strActivar send them directly. The _aux strings are display text filled only by
        ''' f_str_enlazarAuxiliares.
        ''' </summary>
        Public a_int_id As Integer = 0
        Public a_bol_active As Boolean = True
        Public a_str_versionEquipo_detalleTempario As String = ""
        Public a_int_id_detalleTempario As Integer = 0
        Public a_str_detalleTempario_aux As String = ""
        Public a_int_id_versionEquipo As Integer = 0
        Public a_str_versionEquipo_aux As String = ""

        ''' <summary>
        ''' These are the values as loaded by the id constructor. They stay at their defaults
        ''' otherwise, and nothing here refreshes them after a save. So a second f_strActualizar
        ''' call with the same edits sends the same columns again.
        ''' </summary>
        Private m_int_id As Integer = 0
        Private m_bol_active As Boolean = True
        Private m_str_versionEquipo_detalleTempario As String = ""
        Private m_int_id_detalleTempario As Integer = 0
        Private m_str_detalleTempario_aux As String = ""
        Private m_int_id_versionEquipo As Integer = 0
        Private m_str_versionEquipo_aux As String = ""

        ''' <summary>
        ''' uid and eid are set only by the id constructor and by f_strInsertar. They are exposed
        ''' read-only through the getters below.
        ''' </summary>
        Private m_str_uid As String = ""
        Private m_str_eid As String = ""
        ''' <summary>
        ''' This user id is stamped on every write as modifier, and on inserts also as creator. It
        ''' comes from the constructor argument.
        ''' </summary>
        Private m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Marked NonSerialized, so a deserialized instance has no m_db. Among the instance
        ''' methods, only f_strInsertar recreates it when it is Nothing.
        ''' </summary>
        <NonSerialized()> Private m_db As Database


        ''' <summary>
        ''' Syncs the links between the active versions of one equipment catalog and the active
        ''' details of one tempario. temparios is a two-row matrix: row 0 holds id_detalleTempario
        ''' and row 1 holds id_versionEquipo, one pair per column. Each call runs on its own without
        ''' a shared transaction. The method returns all error messages concatenated, or "" when
        ''' none.
        ''' </summary>
        Public Function f_str_actualizarXtemparioXversionEquipo(ByVal p_int_id_catalogoEquipo As Integer, ByVal p_int_idTempario As Integer, ByVal temparios(,) As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim _dtt_versionEquipo_detalleTempario As DataTable
            Dim _dtr_versionEquipo_detalleTempario As DataRow
            Dim _int_indice, _int_idversionEquipo, _int_iddetalleTempario As Integer
            Dim _str_mensaje As String = ""

            ' The filter string is passed as @p_filtro to the select procedure. It limits the
            ' lookup to links whose version belongs to p_int_id_catalogoEquipo and whose detail
            ' belongs to p_int_idTempario, with both parents active.
            _dtt_versionEquipo_detalleTempario = f_dttcat_versionEquipo_detalleTemparios("id_versionEquipo in (select id from cat_versionequipo where active=1 and [id_catalogo.equipo]=" & p_int_id_catalogoEquipo & ") and id_detalletempario in (select id from cat_detalletempario where active=1 and [id_catalogo.tempario]=" & p_int_idTempario & ")", "", "id,id_versionEquipo,id_detalleTempario", p_str_eid)

            ' First pass: every link found is set inactive. Pairs still requested are switched
            ' back on in the loop below, so anything left off is a link that was dropped.
            a_bol_active = False
            For Each _dtr_versionEquipo_detalleTempario In _dtt_versionEquipo_detalleTempario.Rows
                a_int_id = _dtr_versionEquipo_detalleTempario("id")
                _str_mensaje = _str_mensaje & f_strActivar()
            Next

            _int_indice = 0
            ' GetLongLength(1) is the number of columns, which is the number of pairs. For
            ' temparios {{5,6},{10,10}} the pairs are (5,10) and (6,10). If only (5,10) exists,
            ' its row is reactivated and (6,10) is inserted.
            Do While _int_indice < temparios.GetLongLength(1)
                ' a_bol_active does double duty: it flags whether the pair was found, and it is
                ' the value f_strActivar sends.
                a_bol_active = False
                For Each _dtr_versionEquipo_detalleTempario In _dtt_versionEquipo_detalleTempario.Rows
                    ' A match needs both ids of the pair. A row with the right detail but another
                    ' version does not count.
                    If temparios(0, _int_indice) = _dtr_versionEquipo_detalleTempario("id_detalleTempario") And _
                       temparios(1, _int_indice) = _dtr_versionEquipo_detalleTempario("id_versionEquipo") Then
                        a_bol_active = True
                        a_int_id = _dtr_versionEquipo_detalleTempario("id")
                        _str_mensaje = _str_mensaje & f_strActivar()
                        Exit For
                    End If
                Next
                ' No existing row matched, so a new link is inserted. The id fields stay set
                ' afterwards, and a_int_id receives the id of the new row.
                If Not a_bol_active Then
                    a_int_id_detalleTempario = temparios(0, _int_indice)
                    a_int_id_versionEquipo = temparios(1, _int_indice)
                    _str_mensaje = _str_mensaje & f_strInsertar(p_str_uid, p_str_eid)

                End If
                _int_indice = _int_indice + 1
            Loop

            Return _str_mensaje
        End Function

        ''' <summary>
        ''' Returns the uid loaded by the id constructor or stored by the last f_strInsertar, or ""
        ''' if neither ran.
        ''' </summary>
        Public Function f_str_getUid() As String
            Return m_str_uid
        End Function

        ''' <summary>
        ''' Returns the eid loaded by the id constructor or stored by the last f_strInsertar, or ""
        ''' if neither ran.
        ''' </summary>
        Public Function f_str_getEid() As String
            Return m_str_eid
        End Function

        ''' <summary>
        ''' Returns the user id given to the constructor, which every write sends as the modifier.
        ''' </summary>
        Public Function f_int_getIdUsuarioModifico() As Integer
            Return m_int_id_usuario_modifico
        End Function

        ' -----------------------------------
        ' Objetivo: construye el objeto con valores por default
        ' Salidas : objeto creado  
        '           Objeto de conexión a la Base de Datos  
        ' -----------------------------------
        Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
            ' The connection string comes from the conexion class. Every instance builds its own
            ' Database object here.
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            ' Saved so later writes can send it as @p_id_usuario_modifico (and @p_id_usuario_creo
            ' on insert).
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
        End Sub

        ' -----------------------------------
        ' Objetivo: construye el objeto cargando un registro
        '           de la tabla cat_versionEquipo_detalleTempario de la Base de Datos
        ' Entradas:
        '    p_id : Serial 
        '           Objeto de conexión a la Base de Datos 
        ' Salidas : objeto creado con los valores de la cat_versionEquipo_detalleTempario leido 
        ' -----------------------------------
        Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
            Dim _cmd_cat_versionEquipo_detalleTempario As DbCommand
            Dim _dtr_cat_versionEquipo_detalleTempario As SqlClient.SqlDataReader

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            _dtr_cat_versionEquipo_detalleTempario = Nothing
            ' GetSqlStringCommand receives the procedure name. Setting CommandType to
            ' StoredProcedure on the next line makes it run as a procedure rather than as SQL
            ' text.
            _cmd_cat_versionEquipo_detalleTempario = m_db.GetSqlStringCommand("reg_cat_versionEquipo_detalleTempario")
            _cmd_cat_versionEquipo_detalleTempario.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico

            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id", DbType.Int32, p_id)

            Try
                _dtr_cat_versionEquipo_detalleTempario = m_db.ExecuteReader(_cmd_cat_versionEquipo_detalleTempario)
                ' If no row comes back, every field keeps its default and no error is raised. The
                ' caller sees an object with a_int_id = 0.
                If _dtr_cat_versionEquipo_detalleTempario.Read() Then
                    ' Each column is checked for DBNull by its type name before assignment. A NULL
                    ' column leaves that field at its default instead of raising a cast error.
                    If _dtr_cat_versionEquipo_detalleTempario.Item("id").GetType.ToString <> "System.DBNull" Then
                        Me.a_int_id = _dtr_cat_versionEquipo_detalleTempario.Item("id")
                        ' Copying into both a_ and m_ makes the two snapshots equal. A following
                        ' f_strActualizar then sends only the fields the caller changed
                        ' afterwards.
                        Me.m_int_id = Me.a_int_id
                    End If
                    If _dtr_cat_versionEquipo_detalleTempario.Item("uid").GetType.ToString <> "System.DBNull" Then
                        m_str_uid = _dtr_cat_versionEquipo_detalleTempario.Item("uid")
                    End If
                    If _dtr_cat_versionEquipo_detalleTempario.Item("eid").GetType.ToString <> "System.DBNull" Then
                        m_str_eid = _dtr_cat_versionEquipo_detalleTempario.Item("eid")
                    End If
                    If _dtr_cat_versionEquipo_detalleTempario.Item("active").GetType.ToString <> "System.DBNull" Then
                        Me.a_bol_active = _dtr_cat_versionEquipo_detalleTempario.Item("active")
                        Me.m_bol_active = Me.a_bol_active
                    End If
                    If _dtr_cat_versionEquipo_detalleTempario.Item("versionEquipo_detalleTempario").GetType.ToString <> "System.DBNull" Then
                        Me.a_str_versionEquipo_detalleTempario = _dtr_cat_versionEquipo_detalleTempario.Item("versionEquipo_detalleTempario")
                        Me.m_str_versionEquipo_detalleTempario = Me.a_str_versionEquipo_detalleTempario
                    End If
                    If _dtr_cat_versionEquipo_detalleTempario.Item("id_detalleTempario").GetType.ToString <> "System.DBNull" Then
                        Me.a_int_id_detalleTempario = _dtr_cat_versionEquipo_detalleTempario.Item("id_detalleTempario")
                        Me.m_int_id_detalleTempario = Me.a_int_id_detalleTempario
                    End If
                    If _dtr_cat_versionEquipo_detalleTempario.Item("id_versionEquipo").GetType.ToString <> "System.DBNull" Then
                        Me.a_int_id_versionEquipo = _dtr_cat_versionEquipo_detalleTempario.Item("id_versionEquipo")
                        Me.m_int_id_versionEquipo = Me.a_int_id_versionEquipo
                    End If
                End If
            Catch ex As Exception
                If _dtr_cat_versionEquipo_detalleTempario IsNot Nothing Then
                    If Not _dtr_cat_versionEquipo_detalleTempario.IsClosed Then
                        _dtr_cat_versionEquipo_detalleTempario.Close()
                    End If
                End If
                ' Load failures are rethrown with the class name prefixed, unlike the write
                ' methods, which return the message as a string.
                Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
            Finally
                ' The Finally closes the reader whether or not the read succeeded, so the
                ' connection is released.
                If _dtr_cat_versionEquipo_detalleTempario IsNot Nothing Then
                    If Not _dtr_cat_versionEquipo_detalleTempario.IsClosed Then
                        _dtr_cat_versionEquipo_detalleTempario.Close()
                    End If
                End If
            End Try
        End Sub

        ' -----------------------------------
        ' Objetivo: Guarda los cambios realizados a un registro:
        '           cat_versionEquipo_detalleTempario         
        ' Salidas : mensaje : sí hay error de base de datos
        '           ""      : sí todo salio bien 
        ' -----------------------------------

        Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim _cmd_cat_versionEquipo_detalleTempario As DbCommand
            Dim _int_id_version_detalleTempario As Integer
            Dim _str_mensaje As String

            _str_mensaje = ""

            '--- Actualizar cat_versionEquipo_detalleTempario         
            '    Objetivo: actualiza un cat_versionEquipo_detalleTempario
            _cmd_cat_versionEquipo_detalleTempario = m_db.GetSqlStringCommand("upd_cat_versionEquipo_detalleTempario")
            _cmd_cat_versionEquipo_detalleTempario.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id", DbType.Int32, Me.a_int_id)
            ' A parameter left out lets the procedure keep that column's current value, assuming
            ' the procedure's own defaults allow it.
            If Me.a_bol_active <> Me.m_bol_active Then
                m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_active", DbType.Boolean, Me.a_bol_active)
            End If
            If Me.a_str_versionEquipo_detalleTempario <> Me.m_str_versionEquipo_detalleTempario Then
                m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_versionEquipo_detalleTempario", DbType.String, Me.a_str_versionEquipo_detalleTempario)
            End If
            If Me.a_int_id_detalleTempario <> Me.m_int_id_detalleTempario Then
                m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id_detalleTempario", DbType.Int32, Me.a_int_id_detalleTempario)
            End If
            If Me.a_int_id_versionEquipo <> Me.m_int_id_versionEquipo Then
                m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id_versionEquipo", DbType.Int32, Me.a_int_id_versionEquipo)
            End If
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' With a transaction, the command joins it. Without one, the Database object opens
                ' and closes its own connection.
                If p_trn IsNot Nothing Then
                    _int_id_version_detalleTempario = m_db.ExecuteNonQuery(_cmd_cat_versionEquipo_detalleTempario, p_trn)
                Else
                    _int_id_version_detalleTempario = m_db.ExecuteNonQuery(_cmd_cat_versionEquipo_detalleTempario)
                End If
            Catch ex As Exception
                ' Errors come back as the message text instead of an exception. "" means success,
                ' and the affected-row count is not checked.
                _str_mensaje = ex.Message
            End Try
            Return _str_mensaje
        End Function

        ' -----------------------------------
        ' Objetivo: Inserta un registro:
        '           cat_versionEquipo_detalleTempario         
        ' Salidas : mensaje : sí hay error de base de datos
        '           ""      : sí todo salio bien 
        ' -----------------------------------
        Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim _dtr_reader As SqlClient.SqlDataReader
            Dim _cmd_cat_versionEquipo_detalleTempario As DbCommand
            Dim _str_mensaje As String

            ' This is the one instance method that rebuilds m_db. It covers instances that lost it
            ' through serialization.
            If m_db Is Nothing Then
                m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            End If
            _dtr_reader = Nothing
            _cmd_cat_versionEquipo_detalleTempario = m_db.GetSqlStringCommand("ins_cat_versionEquipo_detalleTempario")
            _str_mensaje = ""
            ' uid and eid are kept on the object before the call, so the getters return them even
            ' if the insert fails.
            Me.m_str_eid = p_str_eid
            Me.m_str_uid = p_str_uid
            _cmd_cat_versionEquipo_detalleTempario.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_uid", DbType.String, Me.m_str_uid)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_eid", DbType.String, Me.m_str_eid)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_versionEquipo_detalleTempario", DbType.String, Me.a_str_versionEquipo_detalleTempario)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id_detalleTempario", DbType.Int32, Me.a_int_id_detalleTempario)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id_versionEquipo", DbType.Int32, Me.a_int_id_versionEquipo)
            ' Creator and modifier are both the constructor's user id.
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id_usuario_creo", DbType.Int32, Me.m_int_id_usuario_modifico)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    _dtr_reader = m_db.ExecuteReader(_cmd_cat_versionEquipo_detalleTempario, p_trn)
                Else
                    _dtr_reader = m_db.ExecuteReader(_cmd_cat_versionEquipo_detalleTempario)
                End If
                ' An empty result is treated as a failed insert. The message then makes the sync
                ' methods roll back.
                If _dtr_reader.Read Then
                    ' Storing the new id lets a following f_strActivar, f_strActualizar or
                    ' f_str_enlazarAuxiliares act on the row just created.
                    Me.a_int_id = _dtr_reader.Item("id")
                Else
                    ' no se inserto el registro
                    _str_mensaje = "No se insertó el registro"
                End If
            Catch ex As Exception
                _str_mensaje = ex.Message
            Finally
                If _dtr_reader IsNot Nothing Then
                    If Not _dtr_reader.IsClosed Then
                        _dtr_reader.Close()
                    End If
                End If
            End Try
            Return _str_mensaje
        End Function


        ' -----------------------------------
        ' Objetivo: Activa o elimina lógicamente el registro leído de la tabla cat_versionEquipo_detalleTempario
        ' Salidas : mensaje : sí hay error de base de datos
        '           ""      : sí todo salio bien 
        ' -----------------------------------
        Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
            Dim _cmd_cat_versionEquipo_detalleTempario As DbCommand
            Dim _int_id_cat_versionEquipo_detalleTempario As Integer
            Dim _str_mensaje As String


            _str_mensaje = ""
            _cmd_cat_versionEquipo_detalleTempario = m_db.GetSqlStringCommand("act_cat_versionEquipo_detalleTempario")
            _cmd_cat_versionEquipo_detalleTempario.CommandType = CommandType.StoredProcedure

            '--- Activar o eliminar el cat_versionEquipo_detalleTempario
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id", DbType.Int32, Me.a_int_id)
            ' Sent unconditionally, unlike f_strActualizar, so the same call can either activate
            ' or deactivate a row.
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_active", DbType.Boolean, Me.a_bol_active)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id_usuario_modifico", DbType.Int32, Me.m_int_id_usuario_modifico)
            Try
                If p_trn IsNot Nothing Then
                    _int_id_cat_versionEquipo_detalleTempario = m_db.ExecuteNonQuery(_cmd_cat_versionEquipo_detalleTempario, p_trn)
                Else
                    _int_id_cat_versionEquipo_detalleTempario = m_db.ExecuteNonQuery(_cmd_cat_versionEquipo_detalleTempario)
                End If
            Catch ex As Exception
                ' The message is prefixed with the class and method name so that messages
                ' concatenated by the sync methods can be told apart.
                _str_mensaje = Me.GetType.Name & " - f_strActivar : " & ex.Message

            End Try
            Return _str_mensaje
        End Function


        ' -------------------------------------------------------
        ' Objetivo: Activa o elimina lógicamente un registro por su id
        ' Salidas : mensaje : sí hay error de base de datos
        '           ""      : sí todo salio bien 
        '-------------------------------------------------------
        Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
            Dim _cmd_cat_versionEquipo_detalleTempario As DbCommand
            Dim _int_id_cat_versionEquipo_detalleTempario As Integer
            Dim _str_mensaje As String
            Dim m_db As Database

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            _str_mensaje = ""
            _cmd_cat_versionEquipo_detalleTempario = m_db.GetSqlStringCommand("act_cat_versionEquipo_detalleTempario")
            _cmd_cat_versionEquipo_detalleTempario.CommandType = CommandType.StoredProcedure
            '--- Activar o eliminar el cat_versionEquipo_detalleTempario
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id", DbType.Int32,
                                CInt(p_int_id))
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_active",
                                DbType.Boolean, IIf(p_bol_active = "0", False, True))
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                ' A non-Nothing transaction is used as given. Its connection is not tied to the
                ' Database object created above.
                If p_trn IsNot Nothing Then
                    _int_id_cat_versionEquipo_detalleTempario = m_db.ExecuteNonQuery(_cmd_cat_versionEquipo_detalleTempario, p_trn)
                Else
                    _int_id_cat_versionEquipo_detalleTempario = m_db.ExecuteNonQuery(_cmd_cat_versionEquipo_detalleTempario)
                End If
            Catch ex As Exception
                _str_mensaje = " - f_strActivarXID : " & ex.Message
            End Try
            Return _str_mensaje
        End Function

        ' -----------------------------------
        ' Objetivo: consultar y regresar datatable de cat_versionEquipo_detalleTempario
        ' Entradas: filtro, orden, campos y eid de la consulta
        ' Salidas : datatable de cat_versionEquipo_detalleTempario  
        ' -----------------------------------
        Public Shared Function f_dttcat_versionEquipo_detalleTemparios(ByVal p_str_filtro As String, ByVal p_str_orden As String, _
                                                   ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
            Dim _dts_cat_versionEquipo_detalleTempario As New DataSet
            Dim _cmd_dts_temparios As DbCommand
            Dim m_db As Database

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            ' An empty eid selects the unscoped procedure. Any other value uses the _m variant and
            ' passes the eid as @p_eid.
            If p_str_eid = "" Then
                _cmd_dts_temparios = m_db.GetSqlStringCommand("sel_cat_versionEquipo_detalleTemparios")
            Else
                _cmd_dts_temparios = m_db.GetSqlStringCommand("sel_cat_versionEquipo_detalleTemparios_m")
                m_db.AddInParameter(_cmd_dts_temparios, "@p_eid", DbType.String, p_str_eid)
            End If
            _cmd_dts_temparios.CommandType = CommandType.StoredProcedure

            ' Empty strings add no parameter, so the procedure's defaults apply for filter, order
            ' and fields.
            If p_str_filtro <> "" Then
                m_db.AddInParameter(_cmd_dts_temparios, "@p_filtro", DbType.String, p_str_filtro)
            End If
            If p_str_orden <> "" Then
                m_db.AddInParameter(_cmd_dts_temparios, "@p_orden", DbType.String, p_str_orden)
            End If
            If p_str_campos <> "" Then
                m_db.AddInParameter(_cmd_dts_temparios, "@p_campos", DbType.String, p_str_campos)
            End If
            Try
                ' This runs outside any transaction, on a connection the Database object opens for
                ' this call.
                _dts_cat_versionEquipo_detalleTempario = m_db.ExecuteDataSet(_cmd_dts_temparios)
                _dts_cat_versionEquipo_detalleTempario.Tables(0).TableName = "cat_versionEquipo_detalleTempario"
                Return _dts_cat_versionEquipo_detalleTempario.Tables(0)
            Catch ex As Exception
                ' Failures are rethrown with the method name prefixed, so callers in a Try see the
                ' cause.
                Throw New Exception("f_dttcat_versionEquipo_detalleTemparios : " & ex.Message)
            End Try
        End Function
        ' -----------------------------------
        ' Objetivo: consultar y regresar la lista de cat_versionEquipo_detalleTempario
        ' Entradas: p_str_eid : eid de la consulta
        ' Salidas : datatable de cat_versionEquipo_detalleTempario  
        ' -----------------------------------
        Public Shared Function f_dttListacat_versionEquipo_detalleTemparios(ByVal p_str_eid As String) As DataTable
            Dim _dts_cat_versionEquipo_detalleTempario As New DataSet
            Dim _cmd_dts_temparios As DbCommand
            Dim m_db As Database

            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

            If p_str_eid = "" Then
                ' This list path takes no filter or order, so whatever the procedure returns by
                ' default is what the caller gets.
                _cmd_dts_temparios = m_db.GetSqlStringCommand("lis_cat_versionEquipo_detalleTemparios")
            Else
                _cmd_dts_temparios = m_db.GetSqlStringCommand("lis_cat_versionEquipo_detalleTemparios_m")
                m_db.AddInParameter(_cmd_dts_temparios, "@p_eid", DbType.String, p_str_eid)
            End If
            _cmd_dts_temparios.CommandType = CommandType.StoredProcedure
            Try
                _dts_cat_versionEquipo_detalleTempario = m_db.ExecuteDataSet(_cmd_dts_temparios)
                _dts_cat_versionEquipo_detalleTempario.Tables(0).TableName = "cat_versionEquipo_detalleTempario"
                Return _dts_cat_versionEquipo_detalleTempario.Tables(0)
            Catch ex As Exception
                Throw New Exception(" - f_dttListacat_versionEquipo_detalleTemparios : " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Fills the two _aux display strings for the row in a_int_id. Call it after the id
        ''' constructor or after f_strInsertar has set the id.
        ''' </summary>
        Public Sub f_str_enlazarAuxiliares()
            Dim _cmd_cat_versionEquipo_detalleTempario As DbCommand
            Dim _dts_cat_versionEquipo_detalleTempario As New DataSet

            _cmd_cat_versionEquipo_detalleTempario = m_db.GetSqlStringCommand("reg_cat_versionEquipo_detalleTempario_aux")
            _cmd_cat_versionEquipo_detalleTempario.CommandType = CommandType.StoredProcedure

            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_id", DbType.Int32, Me.a_int_id)

            Try
                _dts_cat_versionEquipo_detalleTempario = m_db.ExecuteDataSet(_cmd_cat_versionEquipo_detalleTempario)
                ' Values are copied only when exactly one table with exactly one row returns.
                ' Otherwise the previous _aux values stay as they were, with no error.
                If _dts_cat_versionEquipo_detalleTempario.Tables.Count = 1 AndAlso _dts_cat_versionEquipo_detalleTempario.Tables(0).Rows.Count = 1 Then
                    Me.a_str_detalleTempario_aux = _dts_cat_versionEquipo_detalleTempario.Tables(0).Rows(0).Item("detalleTempario")
                    Me.a_str_versionEquipo_aux = _dts_cat_versionEquipo_detalleTempario.Tables(0).Rows(0).Item("versionEquipo")
                End If
            Catch ex As Exception
                ' Errors are rethrown with the class and method name.
                Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
            End Try
        End Sub
        ' -----------------------------------
        ' Objetivo: Inserta los valores auxiliares
        ' Salidas : p_str_version           : Número de versión 
        ' -----------------------------------
        Public Function f_strActualizar_cat_versionEquipo_detalleTempario_aux(ByVal p_str_uid As String, ByVal p_str_versionEquipo_detalleTempario_detalleTempario_detalleTempario As String, ByVal p_str_versionEquipo_detalleTempario_detalleTempario_detalleTempario_codigo As String, ByVal p_str_versionEquipo_detalleTempario_versionEquipo_versionEquipo As String, ByVal p_str_versionEquipo_detalleTempario_versionEquipo_versionEquipo_codigo As String) As String
            Dim _cmd_cat_versionEquipo_detalleTempario As DbCommand
            Dim _dts_cat_versionEquipo_detalleTempario As New DataSet
            Dim _str_version As String
            _str_version = ""

            _cmd_cat_versionEquipo_detalleTempario = m_db.GetSqlStringCommand("ins_cat_versionEquipo_detalleTempario_aux")
            _cmd_cat_versionEquipo_detalleTempario.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_versionEquipo_detalleTempario_detalleTempario_detalleTempario", DbType.String, p_str_versionEquipo_detalleTempario_detalleTempario_detalleTempario)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_versionEquipo_detalleTempario_detalleTempario_detalleTempario_codigo", DbType.String, p_str_versionEquipo_detalleTempario_detalleTempario_detalleTempario_codigo)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_versionEquipo_detalleTempario_versionEquipo_versionEquipo", DbType.String, p_str_versionEquipo_detalleTempario_versionEquipo_versionEquipo)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_versionEquipo_detalleTempario_versionEquipo_versionEquipo_codigo", DbType.String, p_str_versionEquipo_detalleTempario_versionEquipo_versionEquipo_codigo)
            Try
                'ejecuta la inserción del cat_versionEquipo_detalleTempario 
                _dts_cat_versionEquipo_detalleTempario = m_db.ExecuteDataSet(_cmd_cat_versionEquipo_detalleTempario)
                'Obtiene el valor de la versión del último renglon
                _str_version = _dts_cat_versionEquipo_detalleTempario.Tables(_dts_cat_versionEquipo_detalleTempario.Tables.Count - 1).Rows(0).Item("v_count")
                'Libera el dataset
                _dts_cat_versionEquipo_detalleTempario.Dispose()
            Catch ex As Exception
                _str_version = ex.Message
            End Try

            Return _str_version
        End Function
        ' -----------------------------------
        ' Objetivo: Inserta los valores del grid
        ' Salidas : p_str_version           : Número de versión 
        ' -----------------------------------
        Public Function f_strInsertar_cat_versionEquipo_detalleTempario_aux(ByVal p_str_uid As String, ByVal p_str_versionEquipo_detalleTempario_detalleTempario_detalleTempario As String, ByVal p_str_versionEquipo_detalleTempario_detalleTempario_detalleTempario_codigo As String, ByVal p_str_versionEquipo_detalleTempario_versionEquipo_versionEquipo As String, ByVal p_str_versionEquipo_detalleTempario_versionEquipo_versionEquipo_codigo As String) As String
            Dim _cmd_cat_versionEquipo_detalleTempario As DbCommand
            Dim _dts_cat_versionEquipo_detalleTempario As New DataSet
            Dim _str_version As String

            _str_version = ""

            _cmd_cat_versionEquipo_detalleTempario = m_db.GetSqlStringCommand("ins_cat_versionEquipo_detalleTempario_aux")
            _cmd_cat_versionEquipo_detalleTempario.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_uid", DbType.String, p_str_uid)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_versionEquipo_detalleTempario_detalleTempario_detalleTempario", DbType.String, p_str_versionEquipo_detalleTempario_detalleTempario_detalleTempario)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_versionEquipo_detalleTempario_detalleTempario_detalleTempario_codigo", DbType.String, p_str_versionEquipo_detalleTempario_detalleTempario_detalleTempario_codigo)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_versionEquipo_detalleTempario_versionEquipo_versionEquipo", DbType.String, p_str_versionEquipo_detalleTempario_versionEquipo_versionEquipo)
            m_db.AddInParameter(_cmd_cat_versionEquipo_detalleTempario, "@p_versionEquipo_detalleTempario_versionEquipo_versionEquipo_codigo", DbType.String, p_str_versionEquipo_detalleTempario_versionEquipo_versionEquipo_codigo)
            Try
                'ejecuta la inserción del cat_versionEquipo_detalleTempario 
                _dts_cat_versionEquipo_detalleTempario = m_db.ExecuteDataSet(_cmd_cat_versionEquipo_detalleTempario)
                'Obtiene el valor de la versión del último renglon
                _str_version = _dts_cat_versionEquipo_detalleTempario.Tables(_dts_cat_versionEquipo_detalleTempario.Tables.Count - 1).Rows(0).Item("v_count")
                'Libera el dataset
                _dts_cat_versionEquipo_detalleTempario.Dispose()
            Catch ex As Exception
                _str_version = ex.Message
            End Try
            Return _str_version
        End Function
        ' -----------------------------------
        ' Objetivo: Actualiza las relaciones de un versionEquipo con sus detalleTempario
        ' Salidas : mensajes de error, "" sí todo salio bien 
        ' -----------------------------------
        Public Function f_str_actualizarXversionEquipo(ByVal detalleTempario() As Integer, ByVal p_int_idversionEquipo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim _dtt_versionequipo_detalleTempario As DataTable
            Dim _dtr_versionequipo_detalleTempario As DataRow
            Dim _int_indice, _int_iddetalleTempario As Integer
            Dim _str_mensaje As String
            Dim _cnx_versionequipo_detalleTempario As DbConnection
            Dim _trx_versionequipo_detalleTempario As DbTransaction


            _str_mensaje = ""

            ' The connection comes from m_db, so this method needs m_db set and fails on an
            ' instance that lost it through serialization.
            _cnx_versionequipo_detalleTempario = m_db.CreateConnection()
            Using _cnx_versionequipo_detalleTempario
                _cnx_versionequipo_detalleTempario.Open()
                _trx_versionequipo_detalleTempario = _cnx_versionequipo_detalleTempario.BeginTransaction
                Try

                    ' The lookup runs through the shared query method on its own connection, not
                    ' inside this transaction. It reads all links of the version, active or not,
                    ' as far as the filter shows.
                    _dtt_versionequipo_detalleTempario = f_dttcat_versionEquipo_detalleTemparios("[id_versionEquipo]=" & p_int_idversionEquipo, "", "id,[id_detalleTempario],active", p_str_eid)

                    ' Deactivate every existing link first, within the transaction.
                    a_bol_active = False
                    For Each _dtr_versionequipo_detalleTempario In _dtt_versionequipo_detalleTempario.Rows
                        a_int_id = _dtr_versionequipo_detalleTempario("id")
                        _str_mensaje = _str_mensaje & f_strActivar(_trx_versionequipo_detalleTempario)
                    Next

                    ' The table is not refreshed after an insert. An id repeated in the array that
                    ' had no row is therefore inserted once per repeat, while a repeated id that
                    ' had a row is just reactivated again.
                    For Each _int_iddetalleTempario In detalleTempario
                        a_bol_active = False
                        For Each _dtr_versionequipo_detalleTempario In _dtt_versionequipo_detalleTempario.Rows
                            ' Only the detail id is compared, because every row already belongs to
                            ' p_int_idversionEquipo.
                            If _int_iddetalleTempario = _dtr_versionequipo_detalleTempario("id_detalleTempario") Then
                                a_bol_active = True
                                a_int_id = _dtr_versionequipo_detalleTempario("id")
                                _str_mensaje = _str_mensaje & f_strActivar(_trx_versionequipo_detalleTempario)
                                Exit For
                            End If
                        Next
                        If Not a_bol_active Then
                            ' Both foreign keys are set before the insert, since
                            ' a_int_id_versionEquipo may hold a value from an earlier call.
                            a_int_id_versionEquipo = p_int_idversionEquipo
                            a_int_id_detalleTempario = _int_iddetalleTempario
                            _str_mensaje = _str_mensaje & f_strInsertar(p_str_uid, p_str_eid, _trx_versionequipo_detalleTempario)

                        End If
                    Next
                    ' Any non-empty message, including "No se insertó el registro", undoes all
                    ' deactivations and inserts of this call.
                    If _str_mensaje = "" Then
                        _trx_versionequipo_detalleTempario.Commit()
                    Else
                        _trx_versionequipo_detalleTempario.Rollback()
                    End If
                Catch ex As Exception
                    ' The rollback is guarded. If it also fails, its type and message are appended
                    ' instead of the original exception's message.
                    Try
                        _trx_versionequipo_detalleTempario.Rollback()
                        _str_mensaje = _str_mensaje & ex.Message
                    Catch ex2 As Exception
                        _str_mensaje = _str_mensaje & "Rollback Exception Type: " & ex2.GetType.ToString
                        _str_mensaje += " - Message: " & ex2.Message
                    End Try

                Finally
                    ' Closing here, plus the Using block, releases the connection on every path.
                    _cnx_versionequipo_detalleTempario.Close()
                End Try
            End Using

            Return _str_mensaje
        End Function
        ' -----------------------------------
        ' Objetivo: Actualiza las relaciones de un detalleTempario con sus versionEquipo
        ' Salidas : mensajes de error, "" sí todo salio bien 
        ' -----------------------------------
        Public Function f_str_actualizarXdetalleTempario(ByVal versionEquipo() As Integer, ByVal p_int_iddetalleTempario As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
            Dim _dtt_versionequipo_detalleTempario As DataTable
            Dim _dtr_versionequipo_detalleTempario As DataRow
            Dim _int_indice, _int_idversionEquipo As Integer
            Dim _str_mensaje As String
            Dim _cnx_versionequipo_detalleTempario As DbConnection
            Dim _trx_versionequipo_detalleTempario As DbTransaction
            _str_mensaje = ""

            _cnx_versionequipo_detalleTempario = m_db.CreateConnection()
            Using _cnx_versionequipo_detalleTempario
                _cnx_versionequipo_detalleTempario.Open()
                _trx_versionequipo_detalleTempario = _cnx_versionequipo_detalleTempario.BeginTransaction
                Try

                    ' This lookup also runs outside the transaction. It loads every link of the
                    ' detail, with id_versionEquipo for matching below.
                    _dtt_versionequipo_detalleTempario = f_dttcat_versionEquipo_detalleTemparios("[id_detalleTempario]=" & p_int_iddetalleTempario, "", "id,[id_versionEquipo],active", p_str_eid)

                    ' Every existing link of the detail is turned off first, within the
                    ' transaction.
                    a_bol_active = False
                    For Each _dtr_versionequipo_detalleTempario In _dtt_versionequipo_detalleTempario.Rows
                        a_int_id = _dtr_versionequipo_detalleTempario("id")
                        _str_mensaje = _str_mensaje & f_strActivar(_trx_versionequipo_detalleTempario)
                    Next

                    ' Each requested version reactivates its existing row or inserts a new one.
                    ' Since the table is not refreshed, a repeated missing id is inserted once per
                    ' occurrence.
                    For Each _int_idversionEquipo In versionEquipo
                        a_bol_active = False
                        For Each _dtr_versionequipo_detalleTempario In _dtt_versionequipo_detalleTempario.Rows
                            ' Only id_versionEquipo is compared, because every loaded row already
                            ' has this detail.
                            If _int_idversionEquipo = _dtr_versionequipo_detalleTempario("id_versionEquipo") Then
                                a_bol_active = True
                                a_int_id = _dtr_versionequipo_detalleTempario("id")
                                _str_mensaje = _str_mensaje & f_strActivar(_trx_versionequipo_detalleTempario)
                                Exit For
                            End If
                        Next
                        If Not a_bol_active Then
                            ' Both keys are set explicitly, so values left by earlier calls on
                            ' this instance do not leak into the insert.
                            a_int_id_detalleTempario = p_int_iddetalleTempario
                            a_int_id_versionEquipo = _int_idversionEquipo
                            _str_mensaje = _str_mensaje & f_strInsertar(p_str_uid, p_str_eid, _trx_versionequipo_detalleTempario)

                        End If
                    Next
                    ' The commit happens only when every f_strActivar and f_strInsertar returned
                    ' "". Otherwise all of this call's changes are rolled back.
                    If _str_mensaje = "" Then
                        _trx_versionequipo_detalleTempario.Commit()
                    Else
                        _trx_versionequipo_detalleTempario.Rollback()
                    End If
                Catch ex As Exception
                    ' If the rollback itself throws, its type and message are appended in place of
                    ' the original error text.
                    Try
                        _trx_versionequipo_detalleTempario.Rollback()
                        _str_mensaje = _str_mensaje & ex.Message
                    Catch ex2 As Exception
                        _str_mensaje = _str_mensaje & "Rollback Exception Type: " & ex2.GetType.ToString
                        _str_mensaje += " - Message: " & ex2.Message
                    End Try

                Finally
                    ' Closes the connection on every path before the Using block disposes it.
                    _cnx_versionequipo_detalleTempario.Close()
                End Try
            End Using

            Return _str_mensaje
        End Function

    End Class
End Namespace
