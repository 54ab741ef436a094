' Maps one row of the sector table to an object and runs the stored procedures that load, insert,
' update, activate and list it through the Enterprise Library Database. Callers edit each public
' a_ field, while the matching private m_ field holds the value as last loaded or successfully
' updated; f_strActualizar compares the two to decide which columns to send. The user id given to
' a constructor is sent as the modifying user on every instance write, and also as the creating
' user on insert. Instance writes return an error message string, empty when no exception
' occurred, whereas the loading constructor and the list queries throw wrapped exceptions. The
' Shared methods need no instance and create their own Database.
Namespace capadatos.samm_datos
<Serializable()> _
Public Class ter_sector

    ''' <summary>
    ''' Public working copies of the row's columns; callers set these before calling f_strInsertar,
    ''' f_strActualizar or f_strActivar.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_sector As String = ""
    Public a_str_sector_codigo As String = ""

    ''' <summary>
    ''' Snapshot of the columns, written by the loading constructor and by a successful
    ''' f_strActualizar; f_strInsertar and f_strActivar leave it as it was.
    ''' </summary>
    Dim m_int_id As Integer = 0
    Dim m_bol_active As Boolean = True
    Dim m_str_sector As String = ""
    Dim m_str_sector_codigo As String = ""

    ''' <summary>
    ''' Set from the row in the loading constructor or from f_strInsertar's arguments, and readable
    ''' only through the getters below.
    ''' </summary>
    Dim m_str_uid As String = ""
    Dim m_str_eid As String = ""

    Dim m_int_id_usuario_modifico As Integer = 0


    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    <NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database

    ''' <summary>
    ''' Prepares an empty object for a new record; a_int_id stays 0 until f_strInsertar reads the
    ''' generated id.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the record with id p_id via reg_ter_sector into both the public fields and the
    ''' snapshot. If no row comes back nothing is thrown and every field keeps its default, e.g.
    ''' a_int_id remains 0, so callers must check it.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer,
                   ByVal p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)

        Dim drDatos As SqlClient.SqlDataReader = Nothing
        Dim dbComando As Common.DbCommand
        dbComando = m_db.GetSqlStringCommand("reg_ter_sector")
        dbComando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(dbComando, "@p_id", DbType.Int32, p_id)
        Try
            drDatos = DirectCast(m_db.ExecuteReader(dbComando), SqlClient.SqlDataReader)
            If drDatos.Read Then
                ' A column is copied only when it is not DBNull, so a NULL column leaves both
                ' copies at their initial defaults.
                If drDatos("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = drDatos("id") : m_int_id = a_int_id
                End If
                If drDatos("uid").GetType().ToString() <> "System.DBNull" Then m_str_uid = drDatos("uid")
                If drDatos("eid").GetType().ToString() <> "System.DBNull" Then m_str_eid = drDatos("eid")

                If drDatos("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = drDatos("active") : m_bol_active = a_bol_active
                End If
                If drDatos("sector").GetType().ToString() <> "System.DBNull" Then
                    a_str_sector = drDatos("sector") : m_str_sector = a_str_sector
                End If
                If drDatos("sector_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_sector_codigo = drDatos("sector_codigo") : m_str_sector_codigo = a_str_sector_codigo
                End If

            End If
        Catch ex As Exception
            If drDatos Is Nothing = False Then
                If drDatos.IsClosed = False Then drDatos.Close()
            End If
            ' Any failure, including a column name missing from the result, becomes a new
            ' Exception whose message is prefixed with the class name.
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            ' Finally also runs after the Catch, so the IsClosed check stops a second Close on a
            ' reader already closed there.
            If drDatos Is Nothing = False Then
                If drDatos.IsClosed = False Then drDatos.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes changed columns via upd_ter_sector, inside p_trn when one is given. Returns the
    ''' exception message on failure and an empty string when ExecuteNonQuery raises nothing.
    ''' </summary>
    Public Overloads Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)

        Dim row As Integer
        Dim dbComando As Common.DbCommand
        Dim strError As String = ""

        dbComando = m_db.GetSqlStringCommand("upd_ter_sector")
        dbComando.CommandType = CommandType.StoredProcedure

        ' The row is identified by a_int_id, not the snapshot id, so changing a_int_id targets a
        ' different record.
        m_db.AddInParameter(dbComando, "@p_id", DbType.Int32, a_int_id)

        ' Only fields that differ from the snapshot (as loaded or last updated) become parameters,
        ' so the procedure must treat absent ones as unchanged. A successful update refreshes the
        ' snapshot.
        If a_bol_active <> m_bol_active Then m_db.AddInParameter(dbComando, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_sector <> m_str_sector Then m_db.AddInParameter(dbComando, "@p_sector", DbType.String, a_str_sector)
        If a_str_sector_codigo <> m_str_sector_codigo Then m_db.AddInParameter(dbComando, "@p_sector_codigo", DbType.String, a_str_sector_codigo)

        m_db.AddInParameter(dbComando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing = False Then
                row = m_db.ExecuteNonQuery(dbComando, p_trn)
            Else
                row = m_db.ExecuteNonQuery(dbComando)
            End If
            ' Reached only when ExecuteNonQuery did not throw; on error the snapshot keeps its old
            ' values, so the same fields are sent again next time. Example: loaded sector "A", set
            ' to "B", update fails, and the next call still sends @p_sector.
            m_int_id = a_int_id
            m_bol_active = a_bol_active
            m_str_sector = a_str_sector
            m_str_sector_codigo = a_str_sector_codigo
        Catch ex As Exception
            strError = ex.Message
        End Try
        Return strError

    End Function

    ''' <summary>
    ''' Creates a row via ins_ter_sector and stores the id from the procedure's first result row
    ''' into a_int_id. The active flag is not sent. Returns an error text or an empty string.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String,
                                  ByVal p_str_eid As String,
                                  Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        ' m_db is marked NonSerialized, so after deserialization it is Nothing. Each instance
        ' method recreates it before use.
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)

        Dim drDatos As SqlClient.SqlDataReader = Nothing
        Dim dbComando As Common.DbCommand
        Dim strError As String = ""

        dbComando = m_db.GetSqlStringCommand("ins_ter_sector")

        ' uid and eid stay on the object even if the insert then fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        dbComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbComando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(dbComando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(dbComando, "@p_sector", DbType.String, a_str_sector)
        m_db.AddInParameter(dbComando, "@p_sector_codigo", DbType.String, a_str_sector_codigo)

        ' The same constructor user id fills both creator and modifier.
        m_db.AddInParameter(dbComando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(dbComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing = False Then
                drDatos = DirectCast(m_db.ExecuteReader(dbComando, p_trn), SqlClient.SqlDataReader)
            Else
                drDatos = DirectCast(m_db.ExecuteReader(dbComando), SqlClient.SqlDataReader)
            End If
            ' An empty result means the procedure returned no id; this is reported as an error
            ' string rather than thrown.
            If drDatos.Read Then
                ' The snapshot is not refreshed here, so a later f_strActualizar on this object
                ' compares against the prior m_ values, e.g. a sector inserted as "X" on a new
                ' object is sent again as changed.
                a_int_id = drDatos("id")
            Else
                strError = "No se insertó el registro"
            End If
        Catch ex As Exception
            strError = ex.Message
        Finally
            If drDatos Is Nothing = False Then
                If drDatos.IsClosed = False Then drDatos.Close()
            End If
        End Try

        Return strError

    End Function

    Public Overloads Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)

        Dim row As Integer
        Dim dbComando As Common.DbCommand
        Dim strError As String = ""

        dbComando = m_db.GetSqlStringCommand("act_ter_sector")
        dbComando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(dbComando, "@p_id", DbType.Int32, a_int_id)

        m_db.AddInParameter(dbComando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(dbComando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing = False Then
                row = m_db.ExecuteNonQuery(dbComando, p_trn)
            Else
                row = m_db.ExecuteNonQuery(dbComando)
            End If

        Catch ex As Exception
            ' The error text is prefixed with the class and method name, unlike in
            ' f_strActualizar.
            strError = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try
        Return strError

    End Function
    ''' <summary>
    ''' Shared form of f_strActivar for callers holding string values. p_trn has no default, but
    ''' Nothing is accepted and runs the command outside a transaction.
    ''' </summary>
    Public Overloads Shared Function f_strActivarXID(ByVal p_int_id As String,
                                        ByVal p_bol_active As String,
                                        ByVal p_int_idUsuario As Integer,
                                        ByVal p_trn As Common.DbTransaction) As String
        Dim v_result As Integer
        Dim v_str_respuesta As String = ""
        Dim v_dbc_command As Common.DbCommand
        Dim v_ldb_baseDato = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)

        v_dbc_command = v_ldb_baseDato.GetSqlStringCommand("act_ter_sector")
        v_dbc_command.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try, so a non-numeric id surfaces as an exception instead of a
        ' returned message.
        v_ldb_baseDato.AddInParameter(v_dbc_command, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive; anything else, e.g. "1" or "False", yields
        ' True.
        v_ldb_baseDato.AddInParameter(v_dbc_command, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        v_ldb_baseDato.AddInParameter(v_dbc_command, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn Is Nothing = False Then
                v_result = v_ldb_baseDato.ExecuteNonQuery(v_dbc_command, p_trn)
            Else
                v_result = v_ldb_baseDato.ExecuteNonQuery(v_dbc_command)
            End If
        Catch ex As Exception
            v_str_respuesta = " - f_strActivarXID : " + ex.Message
        End Try
        Return v_str_respuesta

    End Function

    Public Overloads Shared Function f_dttter_sectores(ByVal p_str_filtro As String,
                                                       ByVal p_str_orden As String,
                                                       ByVal p_str_campos As String,
                                                         ByVal p_str_eid As String) As DataTable
        Dim drDatos As New DataSet
        Dim dbComando As Common.DbCommand
        Dim db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        If p_str_eid = "" Then
            dbComando = db.GetSqlStringCommand("sel_ter_sectores")
        Else
            dbComando = db.GetSqlStringCommand("sel_ter_sectores_m")
            db.AddInParameter(dbComando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbComando.CommandType = CommandType.StoredProcedure

        ' Empty filter, order or field-list arguments are left out entirely, so the procedure's
        ' own parameter defaults apply.
        If p_str_filtro <> "" Then db.AddInParameter(dbComando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then db.AddInParameter(dbComando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then db.AddInParameter(dbComando, "@p_campos", DbType.String, p_str_campos)

        Try
            ' Tables(0) throws if the procedure returns no result set; that error is rethrown with
            ' the method name.
            drDatos = db.ExecuteDataSet(dbComando)
            drDatos.Tables(0).TableName = "ter_sector"
            Return drDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttter_sectores : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Chooses the procedure by eid the same way as f_dttter_sectores, but passes no filter, order
    ''' or field arguments.
    ''' </summary>
    Public Overloads Shared Function f_dttListater_sectores(ByVal p_str_eid As String) As DataTable
        Dim drDatos As New DataSet
        Dim dbComando As Common.DbCommand
        Dim db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            dbComando = db.GetSqlStringCommand("lis_ter_sectores")
        Else
            dbComando = db.GetSqlStringCommand("lis_ter_sectores_m")
            db.AddInParameter(dbComando, "@p_eid", DbType.String, p_str_eid)
        End If

        dbComando.CommandType = CommandType.StoredProcedure

        Try
            drDatos = db.ExecuteDataSet(dbComando)
            drDatos.Tables(0).TableName = "ter_sector"
            Return drDatos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListater_sectores : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs reg_ter_sector_aux for the current a_int_id; database errors are rethrown with the
    ''' class and method name.
    ''' </summary>
    Sub f_str_enlazarAuxiliares()
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion)
        Dim v_dts_datos As New DataSet
        Dim v_dbc_cmd As Common.DbCommand
        v_dbc_cmd = m_db.GetSqlStringCommand("reg_ter_sector_aux")
        v_dbc_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(v_dbc_cmd, "@p_id", DbType.Int32, a_int_id)

        Try
            v_dts_datos = m_db.ExecuteDataSet(v_dbc_cmd)
            If v_dts_datos.Tables.Count = 1 AndAlso v_dts_datos.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

End Class
End Namespace
