Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Namespace capadatos.samm_datos
''' <summary>
''' Data access for one downtime event row. Each a_ field is the editable value, and the matching m_
''' field holds the value as loaded or last saved, so the update can tell which columns changed.
''' The class is serializable but m_db is not, so after deserialization the connection is Nothing.
''' Of the instance methods, only f_strInsertar rebuilds it; the others need an instance built by a
''' constructor.
''' </summary>
<Serializable()> Public Class dis_evento

    ''' <summary>
    ''' Shared, so it needs no instance or snapshot. Each call builds its own Database from
    ''' conexion, runs ejf_evento once and hands back the first cell of the result as text. Nothing
    ''' on any dis_evento instance is read or changed.
    ''' </summary>
    Public Shared Function f_str_ejecucionFinal(p_int_idEvento As Integer, p_int_idUsuario As Integer, p_str_eid As String) As String
        ' A new conexion object supplies the connection string on every call, and nothing is
        ' cached here between calls.
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' GetSqlStringCommand only carries the procedure name. The next line switches the command
        ' to StoredProcedure, so the name runs as a procedure and the parameters below bind by
        ' name.
        Dim l_cmd = l_db.GetSqlStringCommand("ejf_evento")
        l_cmd.CommandType = CommandType.StoredProcedure
        ' An id of 0 leaves @p_id_evento out of the call entirely instead of sending 0. The
        ' parameters are declared Int64 although the arguments are Integer.
        If p_int_idEvento <> 0 Then
            l_db.AddInParameter(l_cmd, "@p_id_evento", DbType.Int64, p_int_idEvento)
        End If
        ' The user and eid values are always sent, so only the event id is optional. For example,
        ' id 0 with user 9 sends only @p_id_usuario = 9 and @p_eid.
        l_db.AddInParameter(l_cmd, "@p_id_usuario", DbType.Int64, p_int_idUsuario)
        ' An empty eid is sent as an empty string here, unlike the list methods, which drop @p_eid
        ' when the eid text is empty.
        l_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        Try
            ' ExecuteDataSet fills every result set at once, so the checks below can inspect
            ' Tables.Count and Rows.Count with no reader left open.
            Dim lds As DataSet = l_db.ExecuteDataSet(l_cmd)
            ' An empty string comes back when there is no result set, no row, or a NULL first
            ' cell. Otherwise the first cell of the first row is converted to String on return.
            If lds.Tables.Count > 0 Then
                If lds.Tables(0).Rows.Count > 0 Then
                    If Not IsDBNull(lds.Tables(0).Rows(0)(0)) Then
                        ' Worked case: a first cell holding the integer 42 comes back as the text
                        ' "42".
                        Return lds.Tables(0).Rows(0)(0)
                    End If
                End If
            End If
            Return String.Empty
        Catch ex As Exception
            ' The error is rethrown with the method name prefixed. Only the message is carried
            ' over.
            Throw New Exception(String.Format("{0} : {1}", "f_str_ejecucionFinal", ex.Message))
        End Try
    End Function

    ' Atributos *************************************************************
    '
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Defaults to True. f_strActivar always sends this value, f_strActualizar sends it only when
    ''' it differs from m_bol_active, and f_strInsertar never sends it.
    ''' </summary>
    Public a_bol_active As Boolean = True
    ''' <summary>
    ''' The a_ fields are public and not validated. A change here reaches the database only through
    ''' f_strActualizar, when it differs from the snapshot, or f_strInsertar, which always sends it.
    ''' </summary>
    Public a_str_evento As String = ""
    Public a_str_evento_codigo As String = ""
    ''' <summary>
    ''' 1900-01-01 is the value kept when the column is NULL or the row is not loaded. f_strInsertar
    ''' sends it as a real date, because insert parameters are always added.
    ''' </summary>
    Public a_dat_fechaHoraInicio_ff As Date = New Date(1900, 1, 1)
    ''' <summary>
    ''' Held as a Date and sent with DbType.DateTime by both the update and the insert. A NULL
    ''' column on load leaves it at 1900-01-01.
    ''' </summary>
    Public a_dat_duracion_hh As Date = New Date(1900, 1, 1)
    ''' <summary>
    ''' Both flags default to True, so an insert built on the first constructor records True unless
    ''' the caller sets them to False.
    ''' </summary>
    Public a_bol_afectaProduccion As Boolean = True
    Public a_str_notas As String = ""
    ''' <summary>
    ''' Foreign-key ids default to 0. The insert sends 0 rather than NULL for any id the caller
    ''' leaves unset, and the loading constructor leaves 0 where the column is NULL.
    ''' </summary>
    Public a_int_id_equipo As Integer = 0
    ''' <summary>
    ''' The _aux texts are never sent by f_strActualizar or f_strInsertar. Only
    ''' f_str_enlazarAuxiliares fills them, by reading them back for the current id.
    ''' </summary>
    Public a_str_equipo_aux As String = ""
    Public a_int_id_motivoEvento As Integer = 0
    Public a_str_motivoEvento_aux As String = ""
    ''' <summary>
    ''' This is the event's own user column. It is separate from m_int_id_usuario_modifico, which
    ''' records the user making the change.
    ''' </summary>
    Public a_int_id_usuario As Integer = 0
    Public a_str_usuario_aux As String = ""
    Public a_int_id_estadoEquipo As Integer = 0
    Public a_str_estadoEquipo_aux As String = ""
    Public a_int_id_falla As Integer = 0
    Public a_str_falla_aux As String = ""
    Public a_int_id_falla_causa As Integer = 0
    Public a_str_falla_causa_aux As String = ""
    Public a_int_id_metodoDeteccion As Integer = 0
    Public a_str_metodoDeteccion_aux As String = ""
    Public a_dat_fechaHoraEstimada_fh As Date = New Date(1900, 1, 1)
    ''' <summary>
    ''' An Integer sent as Int32. 0 is both the default and what a NULL column leaves after loading.
    ''' </summary>
    Public a_int_eventoTipo As Integer = 0
    Public a_bol_afectaCliente As Boolean = True
    Public a_int_id_estadoEvento As Integer = 0
    Public a_str_estadoEvento_aux As String = ""
    Public a_str_codigo As String = ""

    ''' <summary>
    ''' The m_ snapshot fields paired with a_ fields change only in the loading constructor and in
    ''' p_copiarInstantanea, plus m_bol_active in f_strActualizar. f_strActualizar compares each of
    ''' them against its a_ field.
    ''' </summary>
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' m_bol_active is left out of p_copiarInstantanea, so only f_strActualizar refreshes it. After
    ''' f_strInsertar or f_strActivar it keeps its earlier value.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_evento As String = ""
    Private m_str_evento_codigo As String = ""
    Private m_dat_fechaHoraInicio_ff As Date = New Date(1900, 1, 1)
    Private m_dat_duracion_hh As Date = New Date(1900, 1, 1)
    Private m_bol_afectaProduccion As Boolean = True
    Private m_str_notas As String = ""
    Private m_int_id_equipo As Integer = 0
    Private m_str_equipo_aux As String = ""
    Private m_int_id_motivoEvento As Integer = 0
    Private m_str_motivoEvento_aux As String = ""
    Private m_int_id_usuario As Integer = 0
    Private m_str_usuario_aux As String = ""
    Private m_int_id_estadoEquipo As Integer = 0
    Private m_str_estadoEquipo_aux As String = ""
    Private m_int_id_falla As Integer = 0
    Private m_str_falla_aux As String = ""
    Private m_int_id_falla_causa As Integer = 0
    Private m_str_falla_causa_aux As String = ""
    Private m_int_id_metodoDeteccion As Integer = 0
    Private m_str_metodoDeteccion_aux As String = ""
    Private m_dat_fechaHoraEstimada_fh As Date = New Date(1900, 1, 1)
    Private m_int_eventoTipo As Integer = 0
    Private m_bol_afectaCliente As Boolean = True
    Private m_int_id_estadoEvento As Integer = 0
    Private m_str_estadoEvento_aux As String = ""
    Private m_str_codigo As String = ""

    ''' <summary>
    ''' uid and eid are set only by the loading constructor or by f_strInsertar. The update never
    ''' sends them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' Set once at construction from the caller's argument and never changed afterward. The update
    ''' and f_strActivar send it as the modifier, and the insert sends it as both creator and
    ''' modifier. Unlike m_db, it is serialized, so it survives deserialization.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' This is not serialized and is Nothing after deserialization.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
    ''' <summary>
    ''' uid and eid change only through loading or f_strInsertar. The modifier id changes only
    ''' through the constructor.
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
    ''' The first constructor loads nothing. Every a_ field equals its m_ snapshot here, so a later
    ''' update sends only the fields the caller changes from the defaults.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' The connection is created once per instance here. f_strActualizar, f_strActivar and the
        ' relation methods then use it without a Nothing check.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' This loads the event p_id through reg_dis_evento and copies each non-NULL column into both
    ''' the a_ field and its m_ snapshot.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        ' Same connection setup as the first constructor. The load then reads a single row from
        ' reg_dis_evento by id.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' Declared as Nothing before the Try, so the Catch and Finally can tell whether
        ' ExecuteReader got as far as returning a reader.
        Dim lgtr_dtr As SqlClient.SqlDataReader = Nothing
        Dim l_cmd = m_db.GetSqlStringCommand("reg_dis_evento")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        ' The id is sent as Int32 and passed through unchanged even when it is 0 or negative.
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, p_id)

        Try
            ' The reader keeps the connection busy until it is closed, which is why both the Catch
            ' and the Finally close it.
            lgtr_dtr = m_db.ExecuteReader(l_cmd)

            ' When no row matches p_id, no error is raised. Every field keeps its default and
            ' a_int_id stays 0, so callers must check the id to know whether the load worked.
            If lgtr_dtr.Read Then
                ' A NULL column leaves both the a_ and m_ field at their defaults, so the update
                ' does not treat it as changed. A non-NULL value is converted implicitly, and a
                ' column whose type cannot convert throws into the Catch.
                If lgtr_dtr("id").GetType().ToString() <> "System.DBNull" Then
                    ' The DBNull test compares the runtime type name as text. For a row whose id
                    ' is 17, a_int_id and m_int_id both become 17, and a later f_strActualizar
                    ' sends @p_id = 17.
                    a_int_id = lgtr_dtr("id")
                    m_int_id = a_int_id
                End If
                If lgtr_dtr("uid").GetType().ToString() <> "System.DBNull" Then
                    ' uid and eid have no public a_ field, so only the private value is set.
                    ' Callers read them through the getters.
                    m_str_uid = lgtr_dtr("uid")
                End If
                If lgtr_dtr("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = lgtr_dtr("eid")
                End If
                If lgtr_dtr("active").GetType().ToString() <> "System.DBNull" Then
                    ' Only the first row is read. If reg_dis_evento returned further rows, they
                    ' are dropped when the reader is closed.
                    a_bol_active = lgtr_dtr("active")
                    m_bol_active = a_bol_active
                End If
                If lgtr_dtr("evento").GetType().ToString() <> "System.DBNull" Then
                    a_str_evento = lgtr_dtr("evento")
                    m_str_evento = a_str_evento
                End If
                If lgtr_dtr("evento_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_evento_codigo = lgtr_dtr("evento_codigo")
                    m_str_evento_codigo = a_str_evento_codigo
                End If
                If lgtr_dtr("fechaHoraInicio_ff").GetType().ToString() <> "System.DBNull" Then
                    ' A NULL start date leaves both fields at 1900-01-01, so the update sees no
                    ' change unless the caller assigns a different date.
                    a_dat_fechaHoraInicio_ff = lgtr_dtr("fechaHoraInicio_ff")
                    m_dat_fechaHoraInicio_ff = a_dat_fechaHoraInicio_ff
                End If
                If lgtr_dtr("duracion_hh").GetType().ToString() <> "System.DBNull" Then
                    a_dat_duracion_hh = lgtr_dtr("duracion_hh")
                    m_dat_duracion_hh = a_dat_duracion_hh
                End If
                If lgtr_dtr("afectaProduccion").GetType().ToString() <> "System.DBNull" Then
                    a_bol_afectaProduccion = lgtr_dtr("afectaProduccion")
                    m_bol_afectaProduccion = a_bol_afectaProduccion
                End If
                If lgtr_dtr("notas").GetType().ToString() <> "System.DBNull" Then
                    a_str_notas = lgtr_dtr("notas")
                    m_str_notas = a_str_notas
                End If
                If lgtr_dtr("id_equipo").GetType().ToString() <> "System.DBNull" Then
                    ' With a NULL equipment id both fields stay 0. If the caller then sets 5, the
                    ' update sends @p_id_equipo = 5, because 5 differs from the 0 snapshot.
                    a_int_id_equipo = lgtr_dtr("id_equipo")
                    m_int_id_equipo = a_int_id_equipo
                End If
                If lgtr_dtr("id_motivoEvento").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_motivoEvento = lgtr_dtr("id_motivoEvento")
                    m_int_id_motivoEvento = a_int_id_motivoEvento
                End If
                If lgtr_dtr("id_usuario").GetType().ToString() <> "System.DBNull" Then
                    ' This reads the event's id_usuario column. The constructor argument
                    ' p_int_idUsuarioModifico is a different value, kept in
                    ' m_int_id_usuario_modifico.
                    a_int_id_usuario = lgtr_dtr("id_usuario")
                    m_int_id_usuario = a_int_id_usuario
                End If
                If lgtr_dtr("id_estadoEquipo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_estadoEquipo = lgtr_dtr("id_estadoEquipo")
                    m_int_id_estadoEquipo = a_int_id_estadoEquipo
                End If
                If lgtr_dtr("id_falla").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_falla = lgtr_dtr("id_falla")
                    m_int_id_falla = a_int_id_falla
                End If
                If lgtr_dtr("id_falla_causa").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_falla_causa = lgtr_dtr("id_falla_causa")
                    m_int_id_falla_causa = a_int_id_falla_causa
                End If
                If lgtr_dtr("id_metodoDeteccion").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_metodoDeteccion = lgtr_dtr("id_metodoDeteccion")
                    m_int_id_metodoDeteccion = a_int_id_metodoDeteccion
                End If
                If lgtr_dtr("fechaHoraEstimada_fh").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fechaHoraEstimada_fh = lgtr_dtr("fechaHoraEstimada_fh")
                    m_dat_fechaHoraEstimada_fh = a_dat_fechaHoraEstimada_fh
                End If
                If lgtr_dtr("eventoTipo").GetType().ToString() <> "System.DBNull" Then
                    a_int_eventoTipo = lgtr_dtr("eventoTipo")
                    m_int_eventoTipo = a_int_eventoTipo
                End If
                If lgtr_dtr("afectaCliente").GetType().ToString() <> "System.DBNull" Then
                    a_bol_afectaCliente = lgtr_dtr("afectaCliente")
                    m_bol_afectaCliente = a_bol_afectaCliente
                End If
                If lgtr_dtr("id_estadoEvento").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_estadoEvento = lgtr_dtr("id_estadoEvento")
                    m_int_id_estadoEvento = a_int_id_estadoEvento
                End If
                If lgtr_dtr("codigo").GetType().ToString() <> "System.DBNull" Then
                    ' If a column name is missing from the result, the reader indexer throws and
                    ' the constructor fails as a whole rather than loading part of the row.
                    a_str_codigo = lgtr_dtr("codigo")
                    m_str_codigo = a_str_codigo
                End If

            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing. Finally checks IsClosed, so the second close
            ' is skipped. Only the message is kept; the original exception is not attached as
            ' inner.
            If lgtr_dtr IsNot Nothing Then
                If Not lgtr_dtr.IsClosed Then lgtr_dtr.Close()
            End If
            ' For a dis_evento instance the message reads "dis_evento- New   : " followed by the
            ' original message. Me.GetType.Name gives the runtime type's name.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            ' On the normal path this Finally is the only place the reader is closed, once all
            ' columns have been copied.
            If lgtr_dtr IsNot Nothing Then
                If Not lgtr_dtr.IsClosed Then lgtr_dtr.Close()
            End If
        End Try
    End Sub

    ' Actualizar un registro en la base de datos
    '
    Public Function f_strActualizar(Optional p_trn As DbTransaction = Nothing) As String
        ' Sends upd_dis_evento with @p_id, then one parameter per column whose a_ value differs
        ' from its snapshot, then the modifier id. It returns an empty string on success and the
        ' exception message on failure. Code before the Try, including GetSqlStringCommand on
        ' m_db, throws to the caller instead of returning text.
        Dim lint_numReg As Integer
        Dim lstr_limpiar As String
        ' An empty result means success, so callers test the returned text rather than catching
        ' exceptions.
        lstr_limpiar = ""

        Dim l_cmd = m_db.GetSqlStringCommand("upd_dis_evento")
        l_cmd.CommandType = CommandType.StoredProcedure
        ' @p_id comes from a_int_id and is always sent. On an instance from the first constructor
        ' that was never inserted, it is 0.
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, a_int_id)
        ' Only fields whose a_ value differs from the m_ snapshot become parameters, so an
        ' unchanged column is never sent. A successful update or insert refreshes the snapshot,
        ' so a later update compares against the values last saved.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(l_cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_evento <> m_str_evento Then
            m_db.AddInParameter(l_cmd, "@p_evento", DbType.String, a_str_evento)
        End If
        If a_str_evento_codigo <> m_str_evento_codigo Then
            m_db.AddInParameter(l_cmd, "@p_evento_codigo", DbType.String, a_str_evento_codigo)
        End If
        If a_dat_fechaHoraInicio_ff <> m_dat_fechaHoraInicio_ff Then
            ' Dates compare exactly. Assigning the same date and time again counts as no change,
            ' while any difference in the time part sends the parameter.
            m_db.AddInParameter(l_cmd, "@p_fechaHoraInicio_ff", DbType.DateTime, a_dat_fechaHoraInicio_ff)
        End If
        If a_dat_duracion_hh <> m_dat_duracion_hh Then
            m_db.AddInParameter(l_cmd, "@p_duracion_hh", DbType.DateTime, a_dat_duracion_hh)
        End If
        If a_bol_afectaProduccion <> m_bol_afectaProduccion Then
            m_db.AddInParameter(l_cmd, "@p_afectaProduccion", DbType.Boolean, a_bol_afectaProduccion)
        End If
        ' VB string comparison treats Nothing as equal to "", so setting a_str_notas to Nothing
        ' when the snapshot is "" sends no parameter.
        If a_str_notas <> m_str_notas Then
            ' Worked case: load event 17 and change only a_str_notas from "a" to "b". The command
            ' then carries @p_id = 17, @p_notas = "b" and the modifier, and no other column
            ' parameter.
            m_db.AddInParameter(l_cmd, "@p_notas", DbType.String, a_str_notas)
        End If
        If a_int_id_equipo <> m_int_id_equipo Then
            m_db.AddInParameter(l_cmd, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        End If
        If a_int_id_motivoEvento <> m_int_id_motivoEvento Then
            m_db.AddInParameter(l_cmd, "@p_id_motivoEvento", DbType.Int32, a_int_id_motivoEvento)
        End If
        If a_int_id_usuario <> m_int_id_usuario Then
            ' This is the event's user column. The modifier is sent separately below as
            ' @p_id_usuario_Modifico.
            m_db.AddInParameter(l_cmd, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
        End If
        If a_int_id_estadoEquipo <> m_int_id_estadoEquipo Then
            m_db.AddInParameter(l_cmd, "@p_id_estadoEquipo", DbType.Int32, a_int_id_estadoEquipo)
        End If
        If a_int_id_falla <> m_int_id_falla Then
            m_db.AddInParameter(l_cmd, "@p_id_falla", DbType.Int32, a_int_id_falla)
        End If
        If a_int_id_falla_causa <> m_int_id_falla_causa Then
            m_db.AddInParameter(l_cmd, "@p_id_falla_causa", DbType.Int32, a_int_id_falla_causa)
        End If
        If a_int_id_metodoDeteccion <> m_int_id_metodoDeteccion Then
            m_db.AddInParameter(l_cmd, "@p_id_metodoDeteccion", DbType.Int32, a_int_id_metodoDeteccion)
        End If
        If a_dat_fechaHoraEstimada_fh <> m_dat_fechaHoraEstimada_fh Then
            m_db.AddInParameter(l_cmd, "@p_fechaHoraEstimada_fh", DbType.DateTime, a_dat_fechaHoraEstimada_fh)
        End If
        If a_int_eventoTipo <> m_int_eventoTipo Then
            m_db.AddInParameter(l_cmd, "@p_eventoTipo", DbType.Int32, a_int_eventoTipo)
        End If
        If a_bol_afectaCliente <> m_bol_afectaCliente Then
            m_db.AddInParameter(l_cmd, "@p_afectaCliente", DbType.Boolean, a_bol_afectaCliente)
        End If
        If a_int_id_estadoEvento <> m_int_id_estadoEvento Then
            m_db.AddInParameter(l_cmd, "@p_id_estadoEvento", DbType.Int32, a_int_id_estadoEvento)
        End If
        If a_str_codigo <> m_str_codigo Then
            m_db.AddInParameter(l_cmd, "@p_codigo", DbType.String, a_str_codigo)
        End If

        ' The modifier id is sent even when no column changed. An update with nothing changed
        ' still calls the procedure, with only @p_id and this parameter.
        m_db.AddInParameter(l_cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' The affected-row count is read but not checked. An update that matches no row still
        ' returns an empty string, and any execution error comes back as its message instead of
        ' being thrown.
        Try
            If p_trn IsNot Nothing Then
                ' With a transaction, the command runs on that transaction's connection and commit
                ' or rollback stays with the caller. Without one, ExecuteNonQuery uses its own
                ' connection.
                lint_numReg = m_db.ExecuteNonQuery(l_cmd, p_trn)
            Else
                lint_numReg = m_db.ExecuteNonQuery(l_cmd)
            End If
            ' The snapshot is refreshed only after the call succeeds. On failure the a_ values
            ' still differ from m_, so a retry sends the same columns again.
            p_copiarInstantanea()
            m_bol_active = a_bol_active
        Catch e As Exception
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function

    ''' <summary>
    ''' Copies each a_ column value into its m_ snapshot, except active and the _aux texts, so the
    ''' next f_strActualizar sends only later changes. It is called after a successful update and
    ''' after a successful insert.
    ''' </summary>
    Private Sub p_copiarInstantanea()
        ' The id is copied as well, though f_strActualizar never compares it. After an insert,
        ' this stores the new id in the snapshot.
        m_int_id = a_int_id
        m_str_evento = a_str_evento
        m_str_evento_codigo = a_str_evento_codigo
        m_dat_fechaHoraInicio_ff = a_dat_fechaHoraInicio_ff
        m_dat_duracion_hh = a_dat_duracion_hh
        m_bol_afectaProduccion = a_bol_afectaProduccion
        m_str_notas = a_str_notas
        m_int_id_equipo = a_int_id_equipo
        m_int_id_motivoEvento = a_int_id_motivoEvento
        m_int_id_usuario = a_int_id_usuario
        m_int_id_estadoEquipo = a_int_id_estadoEquipo
        m_int_id_falla = a_int_id_falla
        m_int_id_falla_causa = a_int_id_falla_causa
        m_int_id_metodoDeteccion = a_int_id_metodoDeteccion
        m_dat_fechaHoraEstimada_fh = a_dat_fechaHoraEstimada_fh
        m_int_eventoTipo = a_int_eventoTipo
        m_bol_afectaCliente = a_bol_afectaCliente
        m_int_id_estadoEvento = a_int_id_estadoEvento
        m_str_codigo = a_str_codigo
    End Sub

    ' Insertar un registro en la base de datos
    '
    Public Function f_strInsertar(ByVal p_str_uid As String, p_str_eid As String, Optional p_trn As DbTransaction = Nothing) As String
        ' This rebuilds the connection when the instance came from deserialization or lost m_db,
        ' so an insert still works where the other instance methods would not.
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' Inserts through ins_dis_evento, sending every column from the a_ fields regardless of
        ' the snapshot, plus uid, eid and the modifier. It returns "" on success, a fixed message
        ' when no row comes back, or the exception message for errors raised inside the Try.
        Dim lgtr_dtr As SqlClient.SqlDataReader = Nothing
        Dim lint_id As Integer
        Dim lstr_limpiar As String
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento")
        lstr_limpiar = ""
        ' uid and eid are stored on the instance before the procedure runs, so they stay set even
        ' when the insert fails.
        m_str_eid = p_str_eid
        ' New uid and eid values overwrite whatever the loading constructor read, and f_str_getUid
        ' and f_str_getEid return the new values from then on.
        m_str_uid = p_str_uid
        l_cmd.CommandType = CommandType.StoredProcedure

        ' No @p_id is added. The new id is read from the "id" column of the result row below.
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, m_str_eid)
        ' No @p_active parameter is added, so a_bol_active does not reach the insert. f_strActivar
        ' is the call that sends it.
        m_db.AddInParameter(l_cmd, "@p_evento", DbType.String, a_str_evento)
        m_db.AddInParameter(l_cmd, "@p_evento_codigo", DbType.String, a_str_evento_codigo)
        m_db.AddInParameter(l_cmd, "@p_fechaHoraInicio_ff", DbType.DateTime, a_dat_fechaHoraInicio_ff)
        m_db.AddInParameter(l_cmd, "@p_duracion_hh", DbType.DateTime, a_dat_duracion_hh)
        m_db.AddInParameter(l_cmd, "@p_afectaProduccion", DbType.Boolean, a_bol_afectaProduccion)
        m_db.AddInParameter(l_cmd, "@p_notas", DbType.String, a_str_notas)
        m_db.AddInParameter(l_cmd, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        m_db.AddInParameter(l_cmd, "@p_id_motivoEvento", DbType.Int32, a_int_id_motivoEvento)
        ' @p_id_usuario carries the event's user column from a_int_id_usuario. The modifier goes
        ' in the two parameters below.
        m_db.AddInParameter(l_cmd, "@p_id_usuario", DbType.Int32, a_int_id_usuario)
        m_db.AddInParameter(l_cmd, "@p_id_estadoEquipo", DbType.Int32, a_int_id_estadoEquipo)
        m_db.AddInParameter(l_cmd, "@p_id_falla", DbType.Int32, a_int_id_falla)
        m_db.AddInParameter(l_cmd, "@p_id_falla_causa", DbType.Int32, a_int_id_falla_causa)
        m_db.AddInParameter(l_cmd, "@p_id_metodoDeteccion", DbType.Int32, a_int_id_metodoDeteccion)
        m_db.AddInParameter(l_cmd, "@p_fechaHoraEstimada_fh", DbType.DateTime, a_dat_fechaHoraEstimada_fh)
        m_db.AddInParameter(l_cmd, "@p_eventoTipo", DbType.Int32, a_int_eventoTipo)
        m_db.AddInParameter(l_cmd, "@p_afectaCliente", DbType.Boolean, a_bol_afectaCliente)
        m_db.AddInParameter(l_cmd, "@p_id_estadoEvento", DbType.Int32, a_int_id_estadoEvento)
        m_db.AddInParameter(l_cmd, "@p_codigo", DbType.String, a_str_codigo)

        ' The same user id is recorded as both creator and modifier of the new row.
        m_db.AddInParameter(l_cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                ' ExecuteReader is used rather than ExecuteNonQuery because the new id comes back
                ' as a row. With a transaction, the reader runs on that transaction's connection.
                lgtr_dtr = m_db.ExecuteReader(l_cmd, p_trn)
            Else
                lgtr_dtr = m_db.ExecuteReader(l_cmd)
            End If
            ' The new id is taken from column "id" of the first row returned, and the snapshot
            ' takes the inserted values. With no row, a_int_id and the snapshot keep their previous
            ' values and the fixed message below is returned.
            If lgtr_dtr.Read Then
                ' A NULL id fails the conversion to Integer and comes back as the exception
                ' message, leaving a_int_id unchanged.
                lint_id = lgtr_dtr("id")
                a_int_id = lint_id
                ' Example: insert with a_str_notas "x" and get id 31, then set a_str_notas to "y".
                ' The next f_strActualizar sends @p_id = 31 and @p_notas only.
                p_copiarInstantanea()
            Else
                ' This fixed Spanish text, meaning the record was not inserted, is the only
                ' failure message that is not an exception message. Callers tell success apart
                ' only by an empty result.
                lstr_limpiar = "No se insertó el registro"
            End If
        Catch e As Exception
            lstr_limpiar = e.Message
        Finally
            If lgtr_dtr IsNot Nothing Then
                ' Closed on every path, including success, so the connection or transaction is
                ' free for the caller's next command.
                If Not lgtr_dtr.IsClosed Then lgtr_dtr.Close()
            End If
        End Try
        Return lstr_limpiar
    End Function

    ' Activar un registro inactivo
    Public Function f_strActivar(Optional p_trn As DbTransaction = Nothing) As String
        ' Sends act_dis_evento with the id, the current a_bol_active and the modifier every time,
        ' without consulting the snapshot. It neither reads nor refreshes m_bol_active. Load an
        ' active event, set a_bol_active to False and call this, and a later f_strActualizar still
        ' sees False against a True snapshot and sends @p_active = False again.
        Dim lint_numReg As Integer
        Dim lstr_limpiar As String
        lstr_limpiar = ""
        Dim l_cmd = m_db.GetSqlStringCommand("act_dis_evento")
        l_cmd.CommandType = CommandType.StoredProcedure
        ' With a_int_id at 0, because nothing was loaded or inserted, the call is still made with
        ' id 0.
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, a_int_id)
        ' The value comes from the instance, so the caller sets a_bol_active before this call to
        ' choose what is sent.
        m_db.AddInParameter(l_cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                lint_numReg = m_db.ExecuteNonQuery(l_cmd, p_trn)
            Else
                lint_numReg = m_db.ExecuteNonQuery(l_cmd)
            End If
        Catch e As Exception
            ' Errors come back as text prefixed with the type name, for example "dis_evento -
            ' f_strActivar : " plus the message. The result is "" on success, whether or not any
            ' row matched.
            lstr_limpiar = Me.GetType.Name + " - f_strActivar : " + e.Message
        End Try
        Return lstr_limpiar
    End Function
    ''' <summary>
    ''' This is the static variant for callers holding only text values. The transaction may be
    ''' Nothing, in which case the call runs on its own.
    ''' </summary>
    Public Shared Function f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario As Integer, p_trn As DbTransaction) As String
        ' Works without an instance. Id and active arrive as text, and the database comes from a
        ' new conexion.
        Dim lint_numReg As Integer
        Dim lstr_limpiar As String
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        lstr_limpiar = ""
        Dim l_cmd = l_db.GetSqlStringCommand("act_dis_evento")
        l_cmd.CommandType = CommandType.StoredProcedure
        ' CInt runs before the Try block. A non-numeric id therefore throws to the caller instead
        ' of being returned as a message, unlike a database error.
        l_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" gives False. Any other text, including "", "false" or "1", gives
        ' True.
        l_db.AddInParameter(l_cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        ' The user id comes from the argument, not from any instance's modifier field.
        l_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                lint_numReg = l_db.ExecuteNonQuery(l_cmd, p_trn)
            Else
                lint_numReg = l_db.ExecuteNonQuery(l_cmd)
            End If
        Catch ex As Exception
            ' Unlike f_strActivar, the prefix carries no type name and starts with a space, as in
            ' " - f_strActivarXID : " followed by the message.
            lstr_limpiar = " - f_strActivarXID : " + ex.Message
        End Try
        Return lstr_limpiar
    End Function


#Region "CRUD"
    ''' <summary>
    ''' Returns the list as a DataTable named dis_evento. The eid text chooses between the plain
    ''' procedure and the _m procedure, and the filter, order and field list are passed only when
    ''' non-empty. Failures throw, unlike the insert and update methods, which return text.
    ''' </summary>
    Public Shared Function f_dttdis_eventos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        ' This empty DataSet is replaced by the one ExecuteDataSet returns.
        Dim l_dts As New DataSet
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_cmd As DbCommand
        ' In Visual Basic, a Nothing string compares equal to "". Both values select the procedure
        ' without the _m suffix, and @p_eid is not sent.
        If p_str_eid = "" Then
            l_cmd = l_db.GetSqlStringCommand("sel_dis_eventos")
        Else
            ' A non-empty eid selects the _m procedure. For example, eid "A1" runs
            ' sel_dis_eventos_m with @p_eid = "A1".
            l_cmd = l_db.GetSqlStringCommand("sel_dis_eventos_m")
            l_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        l_cmd.CommandType = CommandType.StoredProcedure
        ' Empty filter, order or field-list texts are left out as parameters instead of being sent
        ' as empty strings.
        If p_str_filtro <> "" Then
            l_db.AddInParameter(l_cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            l_db.AddInParameter(l_cmd, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            l_db.AddInParameter(l_cmd, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            ' When the procedure returns no result set, Tables(0) throws and the error surfaces as
            ' the wrapped exception. Callers get the first table only, renamed "dis_evento".
            l_dts = l_db.ExecuteDataSet(l_cmd)
            ' Only Tables(0) is renamed and returned, and any further result sets in the DataSet
            ' are dropped.
            l_dts.Tables(0).TableName = "dis_evento"
            Return l_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdis_eventos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same eid switch as f_dttdis_eventos, between lis_dis_eventos and lis_dis_eventos_m,
    ''' but sends no filter, order or field-list parameters.
    ''' </summary>
    Public Shared Function f_dttListadis_eventos(p_str_eid As String) As DataTable
        Dim l_dts As New DataSet
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_cmd As DbCommand
        If p_str_eid = "" Then
            l_cmd = l_db.GetSqlStringCommand("lis_dis_eventos")
        Else
            l_cmd = l_db.GetSqlStringCommand("lis_dis_eventos_m")
            l_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        l_cmd.CommandType = CommandType.StoredProcedure
        Try
            l_dts = l_db.ExecuteDataSet(l_cmd)
            ' The table is renamed dis_evento here too, so callers see the same table name from
            ' both list methods.
            l_dts.Tables(0).TableName = "dis_evento"
            Return l_dts.Tables(0)
        Catch ex As Exception
            ' Errors are rethrown with the method name prefixed, and only the message text
            ' survives.
            Throw New Exception(" - f_dttListadis_eventos : " + ex.Message)
        End Try
    End Function


#End Region
#Region "RELACIONES"
    ''' <summary>
    ''' The _aux name fields are filled only by this call. Neither constructor nor the insert sets
    ''' them.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        ' Reads the descriptive names for the current event from reg_dis_evento_aux using
        ' a_int_id. It needs m_db from a constructor and a loaded or inserted id to return that
        ' event's names.
        Dim l_dts As New DataSet
        Dim l_cmd = m_db.GetSqlStringCommand("reg_dis_evento_aux")
        l_cmd.CommandType = CommandType.StoredProcedure
        ' a_int_id is read at call time, so calling this after f_strInsertar uses the new id.
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, a_int_id)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            ' The descriptive names are filled only when exactly one table with exactly one row
            ' comes back. In every other case the _aux fields keep their earlier values without
            ' any error. A NULL in any of these columns fails the String conversion and is
            ' rethrown.
            If l_dts.Tables.Count = 1 AndAlso l_dts.Tables(0).Rows.Count = 1 Then
                ' Each Item returns Object, and the assignment converts it to String. A numeric
                ' value 12 would become "12".
                a_str_equipo_aux = l_dts.Tables(0).Rows(0).Item("equipo")
                a_str_motivoEvento_aux = l_dts.Tables(0).Rows(0).Item("motivoEvento")
                a_str_usuario_aux = l_dts.Tables(0).Rows(0).Item("usuario")
                a_str_estadoEquipo_aux = l_dts.Tables(0).Rows(0).Item("estadoEquipo")
                a_str_falla_aux = l_dts.Tables(0).Rows(0).Item("falla")
                a_str_falla_causa_aux = l_dts.Tables(0).Rows(0).Item("falla_causa")
                a_str_metodoDeteccion_aux = l_dts.Tables(0).Rows(0).Item("metodoDeteccion")
                ' The eight fields are assigned in order. If one conversion fails, the fields
                ' assigned before it keep their new values and the rest keep their old ones.
                a_str_estadoEvento_aux = l_dts.Tables(0).Rows(0).Item("estadoEvento")
            End If
        Catch ex As Exception
            ' The rethrown message starts with the type name, for example "dis_evento -
            ' f_str_enlazarAuxiliares : ".
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' This lists rows for a_int_id. On an instance that was never loaded or inserted, that id is
    ''' 0. The returned table is named "dis_evento" whatever it holds.
    ''' </summary>
    Public Function f_dtt_evento_estadoEventos(p_str_eid As String) As DataTable
        Dim l_dts As New DataSet
        Dim l_cmd As DbCommand
        If p_str_eid = "" Then
            ' With an empty or Nothing eid, the plain procedure runs and no @p_eid is sent.
            l_cmd = m_db.GetSqlStringCommand("sel_dis_evento_estadoEventosXevento")
        Else
            l_cmd = m_db.GetSqlStringCommand("sel_dis_evento_estadoEventosXevento_m")
            m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd.CommandType = CommandType.StoredProcedure
        ' Parameters of a stored procedure bind by name, so adding @p_id_evento after @p_eid does
        ' not change the call.
        m_db.AddInParameter(l_cmd, "@p_id_evento", DbType.Int32, a_int_id)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            ' When the procedure returns no result set, Tables(0) throws and the wrapped exception
            ' reaches the caller.
            l_dts.Tables(0).TableName = "dis_evento"
            Return l_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttevento_estadoEvento : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the other relation lists: the eid text picks the _m procedure, and the event
    ''' id comes from a_int_id.
    ''' </summary>
    Public Function f_dtt_trazabilidades(p_str_eid As String) As DataTable
        Dim l_dts As New DataSet
        Dim l_cmd As DbCommand
        If p_str_eid = "" Then
            l_cmd = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXevento")
        Else
            l_cmd = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXevento_m")
            m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_id_evento", DbType.Int32, a_int_id)
        Try
            ' Only the first result set is returned, so tables from the three relation lists all
            ' arrive named dis_evento.
            l_dts = m_db.ExecuteDataSet(l_cmd)
            l_dts.Tables(0).TableName = "dis_evento"
            Return l_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dtttrazabilidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the other relation lists: the eid text picks the _m procedure, and the event
    ''' id comes from a_int_id.
    ''' </summary>
    Public Function f_dtt_evento_catalogos(p_str_eid As String) As DataTable
        Dim l_dts As New DataSet
        Dim l_cmd As DbCommand
        If p_str_eid = "" Then
            l_cmd = m_db.GetSqlStringCommand("sel_dis_evento_catalogosXevento")
        Else
            l_cmd = m_db.GetSqlStringCommand("sel_dis_evento_catalogosXevento_m")
            m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_id_evento", DbType.Int32, a_int_id)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            l_dts.Tables(0).TableName = "dis_evento"
            Return l_dts.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttevento_catalogo : " + ex.Message)
        End Try
    End Function


    'Consulta para importar información de la relacion dis_evento_aux
    Public Function f_strActualizar_dis_evento_aux(p_str_uid As String, p_str_evento As String, p_str_evento_codigo As String, p_str_evento_equipo_equipo As String, p_str_evento_equipo_equipo_codigo As String, p_str_evento_equipo_equipo_serial As String, p_str_evento_motivoEvento_motivoEvento As String, p_str_evento_motivoEvento_motivoEvento_codigo As String, p_str_evento_usuario_usuario As String, p_str_evento_usuario_usuario_codigo As String, p_str_evento_estadoEquipo_estadoEquipo As String, p_str_evento_estadoEquipo_estadoEquipo_codigo As String, p_str_evento_falla_falla As String, p_str_evento_falla_falla_codigo As String, p_str_evento_falla_causa_falla As String, p_str_evento_falla_causa_falla_codigo As String, p_str_evento_metodoDeteccion_metodoDeteccion As String, p_str_evento_metodoDeteccion_metodoDeteccion_codigo As String, p_str_evento_estadoEvento_estadoEvento As String, p_str_evento_estadoEvento_estadoEvento_codigo As String) As String
        ' Sends twenty text values to ins_dis_evento_aux, none of them taken from the instance's
        ' fields; only m_db is used. The result is the v_count column of the first row of the last
        ' result set, converted to text, or the exception message.
        Dim l_dts As New DataSet
        Dim lstr_limpiar As String = ""
        ' This calls the same ins_dis_evento_aux procedure as f_strInsertar_dis_evento_aux.
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento_aux")
        l_cmd.CommandType = CommandType.StoredProcedure
        ' Every parameter is sent, including empty strings, so the procedure receives all twenty
        ' values on each call.
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_evento", DbType.String, p_str_evento)
        m_db.AddInParameter(l_cmd, "@p_evento_codigo", DbType.String, p_str_evento_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_equipo_equipo", DbType.String, p_str_evento_equipo_equipo)
        m_db.AddInParameter(l_cmd, "@p_evento_equipo_equipo_codigo", DbType.String, p_str_evento_equipo_equipo_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_equipo_equipo_serial", DbType.String, p_str_evento_equipo_equipo_serial)
        m_db.AddInParameter(l_cmd, "@p_evento_motivoEvento_motivoEvento", DbType.String, p_str_evento_motivoEvento_motivoEvento)
        m_db.AddInParameter(l_cmd, "@p_evento_motivoEvento_motivoEvento_codigo", DbType.String, p_str_evento_motivoEvento_motivoEvento_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_usuario_usuario", DbType.String, p_str_evento_usuario_usuario)
        m_db.AddInParameter(l_cmd, "@p_evento_usuario_usuario_codigo", DbType.String, p_str_evento_usuario_usuario_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEquipo_estadoEquipo", DbType.String, p_str_evento_estadoEquipo_estadoEquipo)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEquipo_estadoEquipo_codigo", DbType.String, p_str_evento_estadoEquipo_estadoEquipo_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_falla_falla", DbType.String, p_str_evento_falla_falla)
        m_db.AddInParameter(l_cmd, "@p_evento_falla_falla_codigo", DbType.String, p_str_evento_falla_falla_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_falla_causa_falla", DbType.String, p_str_evento_falla_causa_falla)
        m_db.AddInParameter(l_cmd, "@p_evento_falla_causa_falla_codigo", DbType.String, p_str_evento_falla_causa_falla_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_metodoDeteccion_metodoDeteccion", DbType.String, p_str_evento_metodoDeteccion_metodoDeteccion)
        m_db.AddInParameter(l_cmd, "@p_evento_metodoDeteccion_metodoDeteccion_codigo", DbType.String, p_str_evento_metodoDeteccion_metodoDeteccion_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_estadoEvento", DbType.String, p_str_evento_estadoEvento_estadoEvento)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_estadoEvento_codigo", DbType.String, p_str_evento_estadoEvento_estadoEvento_codigo)
        Try
            ' Example: if the procedure returns two result sets and the last one's first row has
            ' v_count 3, the method returns "3".
            l_dts = m_db.ExecuteDataSet(l_cmd)
            ' The DataSet is disposed only on success. A failed call leaves disposal to the
            ' garbage collector.
            lstr_limpiar = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0)("v_count")
            l_dts.Dispose()
        Catch e As Exception
            ' Errors inside the Try come back as their message. A result with no tables makes
            ' Tables(-1) throw, and that message is returned instead of a count.
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function

    ''' <summary>
    ''' Identical to f_strActualizar_dis_evento_aux: same procedure, same twenty parameters in the
    ''' same order, and the same v_count-or-message result.
    ''' </summary>
    Public Function f_strInsertar_dis_evento_aux(p_str_uid As String, p_str_evento As String, p_str_evento_codigo As String, p_str_evento_equipo_equipo As String, p_str_evento_equipo_equipo_codigo As String, p_str_evento_equipo_equipo_serial As String, p_str_evento_motivoEvento_motivoEvento As String, p_str_evento_motivoEvento_motivoEvento_codigo As String, p_str_evento_usuario_usuario As String, p_str_evento_usuario_usuario_codigo As String, p_str_evento_estadoEquipo_estadoEquipo As String, p_str_evento_estadoEquipo_estadoEquipo_codigo As String, p_str_evento_falla_falla As String, p_str_evento_falla_falla_codigo As String, p_str_evento_falla_causa_falla As String, p_str_evento_falla_causa_falla_codigo As String, p_str_evento_metodoDeteccion_metodoDeteccion As String, p_str_evento_metodoDeteccion_metodoDeteccion_codigo As String, p_str_evento_estadoEvento_estadoEvento As String, p_str_evento_estadoEvento_estadoEvento_codigo As String) As String
        Dim l_dts As New DataSet
        Dim lstr_limpiar As String = ""
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento_aux")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_evento", DbType.String, p_str_evento)
        m_db.AddInParameter(l_cmd, "@p_evento_codigo", DbType.String, p_str_evento_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_equipo_equipo", DbType.String, p_str_evento_equipo_equipo)
        m_db.AddInParameter(l_cmd, "@p_evento_equipo_equipo_codigo", DbType.String, p_str_evento_equipo_equipo_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_equipo_equipo_serial", DbType.String, p_str_evento_equipo_equipo_serial)
        m_db.AddInParameter(l_cmd, "@p_evento_motivoEvento_motivoEvento", DbType.String, p_str_evento_motivoEvento_motivoEvento)
        m_db.AddInParameter(l_cmd, "@p_evento_motivoEvento_motivoEvento_codigo", DbType.String, p_str_evento_motivoEvento_motivoEvento_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_usuario_usuario", DbType.String, p_str_evento_usuario_usuario)
        m_db.AddInParameter(l_cmd, "@p_evento_usuario_usuario_codigo", DbType.String, p_str_evento_usuario_usuario_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEquipo_estadoEquipo", DbType.String, p_str_evento_estadoEquipo_estadoEquipo)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEquipo_estadoEquipo_codigo", DbType.String, p_str_evento_estadoEquipo_estadoEquipo_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_falla_falla", DbType.String, p_str_evento_falla_falla)
        m_db.AddInParameter(l_cmd, "@p_evento_falla_falla_codigo", DbType.String, p_str_evento_falla_falla_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_falla_causa_falla", DbType.String, p_str_evento_falla_causa_falla)
        m_db.AddInParameter(l_cmd, "@p_evento_falla_causa_falla_codigo", DbType.String, p_str_evento_falla_causa_falla_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_metodoDeteccion_metodoDeteccion", DbType.String, p_str_evento_metodoDeteccion_metodoDeteccion)
        m_db.AddInParameter(l_cmd, "@p_evento_metodoDeteccion_metodoDeteccion_codigo", DbType.String, p_str_evento_metodoDeteccion_metodoDeteccion_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_estadoEvento", DbType.String, p_str_evento_estadoEvento_estadoEvento)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_estadoEvento_codigo", DbType.String, p_str_evento_estadoEvento_estadoEvento_codigo)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            ' A NULL v_count cannot convert to String, so the conversion throws and the caller
            ' gets that exception's message instead of a count.
            lstr_limpiar = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0)("v_count")
            l_dts.Dispose()
        Catch e As Exception
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function

    'Consulta para importar información de la relacion dis_evento_catalogo
    Public Function f_strActualizar_dis_evento_catalogo(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_evento_catalogo As String, p_bol_equipoAuxiliar As Boolean, p_dbl_cantidad As Double, p_dbl_valorUnitario As Double, p_dbl_total As Double, p_int_id_evento As Integer, p_int_id_catalogo As Integer, p_str_observaciones As String) As String
        ' Sends one catalog line for an event to ins_dis_evento_catalogo. Every argument passes
        ' straight through and none comes from the instance. The result is the last table's
        ' v_count text or the exception message.
        Dim l_dts As New DataSet
        Dim lstr_limpiar As String = ""
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento_catalogo")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date arrives and is sent as String, so its format is whatever the caller
        ' passes. No date parsing happens here.
        m_db.AddInParameter(l_cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_cmd, "@p_evento_catalogo", DbType.String, p_str_evento_catalogo)
        m_db.AddInParameter(l_cmd, "@p_equipoAuxiliar", DbType.Boolean, p_bol_equipoAuxiliar)
        ' Quantity, unit value and total are each passed as given, and the total is not computed
        ' here. For example, 2 and 5.5 with a total of 0 are sent as 2, 5.5 and 0.
        m_db.AddInParameter(l_cmd, "@p_cantidad", DbType.Double, p_dbl_cantidad)
        m_db.AddInParameter(l_cmd, "@p_valorUnitario", DbType.Double, p_dbl_valorUnitario)
        m_db.AddInParameter(l_cmd, "@p_total", DbType.Double, p_dbl_total)
        m_db.AddInParameter(l_cmd, "@p_id_evento", DbType.Int32, p_int_id_evento)
        m_db.AddInParameter(l_cmd, "@p_id_catalogo", DbType.Int32, p_int_id_catalogo)
        m_db.AddInParameter(l_cmd, "@p_observaciones", DbType.String, p_str_observaciones)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            ' The last result set is read rather than the first, so any earlier result sets from
            ' the procedure are skipped.
            lstr_limpiar = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0)("v_count")
            l_dts.Dispose()
        Catch e As Exception
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function

    ''' <summary>
    ''' This is identical to f_strActualizar_dis_evento_catalogo, including the returned v_count
    ''' text or error message.
    ''' </summary>
    Public Function f_strInsertar_dis_evento_catalogo(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_evento_catalogo As String, p_bol_equipoAuxiliar As Boolean, p_dbl_cantidad As Double, p_dbl_valorUnitario As Double, p_dbl_total As Double, p_int_id_evento As Integer, p_int_id_catalogo As Integer, p_str_observaciones As String) As String
        Dim l_dts As New DataSet
        Dim lstr_limpiar As String = ""
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento_catalogo")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_cmd, "@p_evento_catalogo", DbType.String, p_str_evento_catalogo)
        m_db.AddInParameter(l_cmd, "@p_equipoAuxiliar", DbType.Boolean, p_bol_equipoAuxiliar)
        m_db.AddInParameter(l_cmd, "@p_cantidad", DbType.Double, p_dbl_cantidad)
        m_db.AddInParameter(l_cmd, "@p_valorUnitario", DbType.Double, p_dbl_valorUnitario)
        m_db.AddInParameter(l_cmd, "@p_total", DbType.Double, p_dbl_total)
        m_db.AddInParameter(l_cmd, "@p_id_evento", DbType.Int32, p_int_id_evento)
        m_db.AddInParameter(l_cmd, "@p_id_catalogo", DbType.Int32, p_int_id_catalogo)
        m_db.AddInParameter(l_cmd, "@p_observaciones", DbType.String, p_str_observaciones)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            lstr_limpiar = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0)("v_count")
            l_dts.Dispose()
        Catch e As Exception
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function

    'Consulta para importar información de la relacion dis_evento_catalogo_aux
    Public Function f_strActualizar_dis_evento_catalogo_aux(p_str_uid As String, p_str_evento_catalogo_evento_evento As String, p_str_evento_catalogo_evento_evento_codigo As String, p_str_evento_catalogo_catalogo_catalogo As String, p_str_evento_catalogo_catalogo_catalogo_codigo As String) As String
        ' Sends five lookup texts to ins_dis_evento_catalogo_aux: uid plus the event and catalog
        ' names and codes. It returns the v_count text or the exception message.
        Dim l_dts As New DataSet
        Dim lstr_limpiar As String = ""
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento_catalogo_aux")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_evento_catalogo_evento_evento", DbType.String, p_str_evento_catalogo_evento_evento)
        m_db.AddInParameter(l_cmd, "@p_evento_catalogo_evento_evento_codigo", DbType.String, p_str_evento_catalogo_evento_evento_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_catalogo_catalogo_catalogo", DbType.String, p_str_evento_catalogo_catalogo_catalogo)
        m_db.AddInParameter(l_cmd, "@p_evento_catalogo_catalogo_catalogo_codigo", DbType.String, p_str_evento_catalogo_catalogo_catalogo_codigo)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            lstr_limpiar = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0)("v_count")
            l_dts.Dispose()
        Catch e As Exception
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function

    ''' <summary>
    ''' Identical to f_strActualizar_dis_evento_catalogo_aux: the same procedure and five
    ''' parameters, with the same result.
    ''' </summary>
    Public Function f_strInsertar_dis_evento_catalogo_aux(p_str_uid As String, p_str_evento_catalogo_evento_evento As String, p_str_evento_catalogo_evento_evento_codigo As String, p_str_evento_catalogo_catalogo_catalogo As String, p_str_evento_catalogo_catalogo_catalogo_codigo As String) As String
        Dim l_dts As New DataSet
        Dim lstr_limpiar As String = ""
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento_catalogo_aux")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_evento_catalogo_evento_evento", DbType.String, p_str_evento_catalogo_evento_evento)
        m_db.AddInParameter(l_cmd, "@p_evento_catalogo_evento_evento_codigo", DbType.String, p_str_evento_catalogo_evento_evento_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_catalogo_catalogo_catalogo", DbType.String, p_str_evento_catalogo_catalogo_catalogo)
        m_db.AddInParameter(l_cmd, "@p_evento_catalogo_catalogo_catalogo_codigo", DbType.String, p_str_evento_catalogo_catalogo_catalogo_codigo)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            lstr_limpiar = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0)("v_count")
            l_dts.Dispose()
        Catch e As Exception
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function

    'Consulta para importar información de la relacion dis_evento_estadoEvento
    Public Function f_strActualizar_dis_evento_estadoEvento(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_evento_estadoEvento As String, p_int_id_evento As Integer, p_int_id_estadoEvento As Integer, p_str_fechaHoraRegistro_fh As String, p_bol_afectaCliente As Boolean, p_int_id_sistema As Integer) As String
        ' Sends twelve values for an event status entry to ins_dis_evento_estadoEvento, all taken
        ' from the arguments. The creation date and the registration time go as text. The result
        ' is the v_count text or the exception message.
        Dim l_dts As New DataSet
        Dim lstr_limpiar As String = ""
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento_estadoEvento")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento", DbType.String, p_str_evento_estadoEvento)
        m_db.AddInParameter(l_cmd, "@p_id_evento", DbType.Int32, p_int_id_evento)
        m_db.AddInParameter(l_cmd, "@p_id_estadoEvento", DbType.Int32, p_int_id_estadoEvento)
        ' Sent as String, like the creation date, so the procedure receives the caller's text
        ' unchanged.
        m_db.AddInParameter(l_cmd, "@p_fechaHoraRegistro_fh", DbType.String, p_str_fechaHoraRegistro_fh)
        m_db.AddInParameter(l_cmd, "@p_afectaCliente", DbType.Boolean, p_bol_afectaCliente)
        m_db.AddInParameter(l_cmd, "@p_id_sistema", DbType.Int32, p_int_id_sistema)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            ' If the last result set has no rows, Rows(0) throws and that message becomes the
            ' result.
            lstr_limpiar = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0)("v_count")
            l_dts.Dispose()
        Catch e As Exception
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function

    ''' <summary>
    ''' This is identical to f_strActualizar_dis_evento_estadoEvento.
    ''' </summary>
    Public Function f_strInsertar_dis_evento_estadoEvento(p_int_id As Integer, p_str_uid As String, p_str_eid As String, p_int_id_usuario_modifico As Integer, p_int_id_usuario_creo As Integer, p_str_fechaCreacion As String, p_str_evento_estadoEvento As String, p_int_id_evento As Integer, p_int_id_estadoEvento As Integer, p_str_fechaHoraRegistro_fh As String, p_bol_afectaCliente As Boolean, p_int_id_sistema As Integer) As String
        Dim l_dts As New DataSet
        Dim lstr_limpiar As String = ""
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento_estadoEvento")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento", DbType.String, p_str_evento_estadoEvento)
        m_db.AddInParameter(l_cmd, "@p_id_evento", DbType.Int32, p_int_id_evento)
        m_db.AddInParameter(l_cmd, "@p_id_estadoEvento", DbType.Int32, p_int_id_estadoEvento)
        m_db.AddInParameter(l_cmd, "@p_fechaHoraRegistro_fh", DbType.String, p_str_fechaHoraRegistro_fh)
        m_db.AddInParameter(l_cmd, "@p_afectaCliente", DbType.Boolean, p_bol_afectaCliente)
        m_db.AddInParameter(l_cmd, "@p_id_sistema", DbType.Int32, p_int_id_sistema)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            lstr_limpiar = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0)("v_count")
            l_dts.Dispose()
        Catch e As Exception
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function

    'Consulta para importar información de la relacion dis_evento_estadoEvento_aux
    Public Function f_strActualizar_dis_evento_estadoEvento_aux(p_str_uid As String, p_str_evento_estadoEvento_evento_evento As String, p_str_evento_estadoEvento_evento_evento_codigo As String, p_str_evento_estadoEvento_estadoEvento_estadoEvento As String, p_str_evento_estadoEvento_estadoEvento_estadoEvento_codigo As String, p_str_evento_estadoEvento_sistema_sistema As String, p_str_evento_estadoEvento_sistema_sistema_codigo As String) As String
        ' Sends seven lookup texts to ins_dis_evento_estadoEvento_aux: uid plus the event, status
        ' and system names and codes. It returns the v_count text or the exception message.
        Dim l_dts As New DataSet
        Dim lstr_limpiar As String = ""
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento_estadoEvento_aux")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_evento_evento", DbType.String, p_str_evento_estadoEvento_evento_evento)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_evento_evento_codigo", DbType.String, p_str_evento_estadoEvento_evento_evento_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_estadoEvento_estadoEvento", DbType.String, p_str_evento_estadoEvento_estadoEvento_estadoEvento)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_estadoEvento_estadoEvento_codigo", DbType.String, p_str_evento_estadoEvento_estadoEvento_estadoEvento_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_sistema_sistema", DbType.String, p_str_evento_estadoEvento_sistema_sistema)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_sistema_sistema_codigo", DbType.String, p_str_evento_estadoEvento_sistema_sistema_codigo)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            lstr_limpiar = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0)("v_count")
            l_dts.Dispose()
        Catch e As Exception
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function

    ''' <summary>
    ''' This is identical to f_strActualizar_dis_evento_estadoEvento_aux.
    ''' </summary>
    Public Function f_strInsertar_dis_evento_estadoEvento_aux(p_str_uid As String, p_str_evento_estadoEvento_evento_evento As String, p_str_evento_estadoEvento_evento_evento_codigo As String, p_str_evento_estadoEvento_estadoEvento_estadoEvento As String, p_str_evento_estadoEvento_estadoEvento_estadoEvento_codigo As String, p_str_evento_estadoEvento_sistema_sistema As String, p_str_evento_estadoEvento_sistema_sistema_codigo As String) As String
        Dim l_dts As New DataSet
        Dim lstr_limpiar As String = ""
        Dim l_cmd = m_db.GetSqlStringCommand("ins_dis_evento_estadoEvento_aux")
        l_cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_evento_evento", DbType.String, p_str_evento_estadoEvento_evento_evento)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_evento_evento_codigo", DbType.String, p_str_evento_estadoEvento_evento_evento_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_estadoEvento_estadoEvento", DbType.String, p_str_evento_estadoEvento_estadoEvento_estadoEvento)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_estadoEvento_estadoEvento_codigo", DbType.String, p_str_evento_estadoEvento_estadoEvento_estadoEvento_codigo)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_sistema_sistema", DbType.String, p_str_evento_estadoEvento_sistema_sistema)
        m_db.AddInParameter(l_cmd, "@p_evento_estadoEvento_sistema_sistema_codigo", DbType.String, p_str_evento_estadoEvento_sistema_sistema_codigo)
        Try
            l_dts = m_db.ExecuteDataSet(l_cmd)
            lstr_limpiar = l_dts.Tables(l_dts.Tables.Count - 1).Rows(0)("v_count")
            l_dts.Dispose()
        Catch e As Exception
            lstr_limpiar = e.Message
        End Try
        Return lstr_limpiar
    End Function


#End Region

End Class
End Namespace
