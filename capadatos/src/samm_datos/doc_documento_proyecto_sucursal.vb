' Maps one row of a table that links a documento_proyecto id to a sucursal id onto an object, and
' runs the stored procedures that read, insert, update, activate and list such rows through the
' Enterprise Library Database wrapper. Callers edit the public a_ fields, while the private m_
' fields keep the values last read from or written to the database; f_strActualizar compares the
' two sets to decide which parameters to send. Writing methods report failure by returning a
' message string, with an empty string meaning success, while reading methods throw. The two bulk
' methods at the end reuse this one instance as a cursor, setting a_int_id and a_bol_active before
' each call to f_strActivar or f_strInsertar inside one shared transaction.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports capadatos.conexion
Namespace capadatos.samm_datos
<Serializable()>
Public Class doc_documento_proyecto_sucursal
    ''' <summary>
    ''' Editable values: callers change these and then call a write method. The _aux strings are
    ''' filled only by f_str_enlazarAuxiliares, and no write method sends them.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_documento_proyecto_sucursal As String = ""
    Public a_int_id_documento_proyecto As Integer = 0
    Public a_str_documento_proyecto_aux As String = ""
    Public a_int_id_sucursal As Integer = 0
    Public a_str_sucursal_aux As String = ""
    ''' <summary>
    ''' Snapshot of the values as last loaded or last sent by f_strActualizar; a field whose a_
    ''' value equals its m_ value is left out of the update.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_documento_proyecto_sucursal As String = ""
    Private m_int_id_documento_proyecto As Integer = 0
    Private m_str_documento_proyecto_aux As String = ""
    Private m_int_id_sucursal As Integer = 0
    Private m_str_sucursal_aux As String = ""
    ''' <summary>
    ''' Set either from the loaded row or from the arguments of f_strInsertar; no other method here
    ''' writes them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id fixed at construction and sent by every instance write method as the modifying user,
    ''' and as the creator on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Excluded from serialization, so after an instance is deserialized this is Nothing; only
    ''' f_strInsertar rebuilds it before use.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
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
    ''' Prepares an empty instance for a new record: only the database handle and the user id are
    ''' set, so a_int_id stays 0 until f_strInsertar fills it.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads the row whose id is p_id. When the procedure returns no row, no field changes and no
    ''' error is raised, so a_int_id stays 0 and callers can test that to detect a missing record.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim l_drw_reader As SqlDataReader = Nothing
        Dim l_dbc_comando As DbCommand
        l_dbc_comando = m_db.GetSqlStringCommand("reg_doc_documento_proyecto_sucursal")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, p_id)

        Try
            l_drw_reader = m_db.ExecuteReader(l_dbc_comando)
            ' Only the first row is read; any further rows are ignored.
            If l_drw_reader.Read() = True Then
                ' A null column is detected by comparing the value's type name with
                ' "System.DBNull"; a null leaves the field at its default, so for example a null
                ' active keeps True.
                If l_drw_reader("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CInt(l_drw_reader("id"))
                    m_int_id = a_int_id
                End If
                If l_drw_reader("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = CStr(l_drw_reader("uid"))
                End If
                If l_drw_reader("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = CStr(l_drw_reader("eid"))
                End If
                If l_drw_reader("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CBool(l_drw_reader("active"))
                    m_bol_active = a_bol_active
                End If
                ' Column names containing a dot must match the result set exactly, while the
                ' update and insert parameters use underscores instead.
                If l_drw_reader("documento.proyecto_sucursal").GetType().ToString() <> "System.DBNull" Then
                    a_str_documento_proyecto_sucursal = CStr(l_drw_reader("documento.proyecto_sucursal"))
                    m_str_documento_proyecto_sucursal = a_str_documento_proyecto_sucursal
                End If
                If l_drw_reader("id_documento.proyecto").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento_proyecto = CInt(l_drw_reader("id_documento.proyecto"))
                    m_int_id_documento_proyecto = a_int_id_documento_proyecto
                End If
                If l_drw_reader("id_sucursal").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_sucursal = CInt(l_drw_reader("id_sucursal"))
                    m_int_id_sucursal = a_int_id_sucursal
                End If
            End If
        Catch ex As Exception
            ' Closing here and again in Finally does no harm because IsClosed is checked first.
            If l_drw_reader IsNot Nothing Then
                If Not l_drw_reader.IsClosed Then l_drw_reader.Close()
            End If
            ' The caught exception is replaced by a new one whose message starts with the type
            ' name; its stack trace and inner exception are not kept.
            Throw New Exception(Me.GetType().Name + "- New " + "  : " & ex.Message)
        Finally
            If l_drw_reader IsNot Nothing Then
                If Not l_drw_reader.IsClosed Then l_drw_reader.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sends the id, the changed fields and the user id. Returns "" on success or the exception
    ''' text; the affected-row count is stored in a local and never checked, so an id that matches
    ''' no row still returns "".
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing
        ) As String
        Dim l_dbc_comando As DbCommand
        Dim l_int_resultado As Integer
        Dim l_str_resultado As String = ""
        l_dbc_comando = m_db.GetSqlStringCommand("upd_doc_documento_proyecto_sucursal")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id)
        ' Only fields that differ from the loaded values are sent. The m_ copies are refreshed
        ' after a successful call, so a second call sends only newer changes.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_documento_proyecto_sucursal <> m_str_documento_proyecto_sucursal Then
            m_db.AddInParameter(l_dbc_comando, "@p_documento_proyecto_sucursal", DbType.String, a_str_documento_proyecto_sucursal)
        End If
        If a_int_id_documento_proyecto <> m_int_id_documento_proyecto Then
            m_db.AddInParameter(l_dbc_comando, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        End If
        If a_int_id_sucursal <> m_int_id_sucursal Then
            m_db.AddInParameter(l_dbc_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        End If
        ' The user id is always sent, so a call with no changed field still runs the procedure
        ' with only the id and the user.
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                l_int_resultado = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                l_int_resultado = m_db.ExecuteNonQuery(l_dbc_comando)
            End If
            ' These copies are refreshed only when ExecuteNonQuery did not throw; after a failure,
            ' the next call sends the same changes again.
            m_bol_active = a_bol_active
            m_str_documento_proyecto_sucursal = a_str_documento_proyecto_sucursal
            m_int_id_documento_proyecto = a_int_id_documento_proyecto
            m_int_id_sucursal = a_int_id_sucursal
        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try

        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Inserts a row built from the a_ fields plus the given uid and eid, and on success stores the
    ''' id returned by the procedure in a_int_id. The active flag is not sent. The m_ snapshot is
    ''' not updated, so a later f_strActualizar still compares against the values held before the
    ''' insert.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing
        ) As String
        If m_db Is Nothing Then m_db = CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim l_drw_reader As SqlDataReader = Nothing
        Dim l_dbc_comando As DbCommand = m_db.GetSqlStringCommand("ins_doc_documento_proyecto_sucursal")
        Dim l_str_resultado As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(l_dbc_comando, "@p_documento_proyecto_sucursal", DbType.String, a_str_documento_proyecto_sucursal)
        m_db.AddInParameter(l_dbc_comando, "@p_id_documento_proyecto", DbType.Int32, a_int_id_documento_proyecto)
        m_db.AddInParameter(l_dbc_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        ' Creator and modifier are both the instance's user id.
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                l_drw_reader = m_db.ExecuteReader(l_dbc_comando, p_trn)
            Else
                l_drw_reader = m_db.ExecuteReader(l_dbc_comando)
            End If
            ' The procedure must return the new id in a column named id; when it returns no row, a
            ' fixed Spanish message is returned instead of an error.
            If l_drw_reader.Read() = True Then
                a_int_id = CInt(l_drw_reader("id"))
            Else
                l_str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            l_str_resultado = ex.Message
        Finally
            If l_drw_reader IsNot Nothing Then
                If Not l_drw_reader.IsClosed Then
                    l_drw_reader.Close()
                End If
            End If
        End Try
        Return l_str_resultado
    End Function

    ''' <summary>
    ''' Sets the active flag of row a_int_id to a_bol_active. Unlike f_strActualizar, it always
    ''' sends the flag and leaves the m_ snapshot untouched; error text is prefixed with the type
    ''' and method names.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing
        ) As String
        Dim l_dbc_comando As DbCommand
        Dim l_int_resultado As Integer
        Dim l_str_resultado As String = ""
        l_dbc_comando = m_db.GetSqlStringCommand("act_doc_documento_proyecto_sucursal")
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                l_int_resultado = m_db.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                l_int_resultado = m_db.ExecuteNonQuery(l_dbc_comando)
            End If
        Catch ex As Exception
            l_str_resultado = Me.GetType().Name + " - " + "f_strActivar : " & ex.Message
        End Try
        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Shared form of f_strActivar for callers that hold only text values. It builds its own
    ''' Database from the connection string; when p_trn is Nothing, the command runs outside any
    ''' transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction
        ) As String
        Dim l_int_resultado As Integer
        Dim l_str_resultado As String = ""
        Dim l_dbd_baseDatos As Database = CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim l_dbc_comando As DbCommand = l_dbd_baseDatos.GetSqlStringCommand("act_doc_documento_proyecto_sucursal")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try, so a non-numeric id throws instead of being returned as text.
        l_dbd_baseDatos.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only "0" gives False; every other string, including "" and "1", gives True.
        l_dbd_baseDatos.AddInParameter(l_dbc_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        l_dbd_baseDatos.AddInParameter(l_dbc_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                l_int_resultado = l_dbd_baseDatos.ExecuteNonQuery(l_dbc_comando, p_trn)
            Else
                l_int_resultado = l_dbd_baseDatos.ExecuteNonQuery(l_dbc_comando)
            End If
        Catch ex As Exception
            l_str_resultado = " - f_strActivarXID : " & ex.Message
        End Try
        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Returns a table of rows chosen by the procedure. An empty eid selects the plain procedure
    ''' without an eid parameter, and a non-empty one selects the _m procedure and passes it.
    ''' Filter, order and field list are each added only when non-empty, so an empty value is simply
    ''' omitted from the call. The bulk methods below pass a bracketed column filter and a
    ''' comma-separated column list here.
    ''' </summary>
    Public Shared Function f_dttdoc_documento_proyecto_sucursales(ByVal p_str_filtro As String,
                                      ByVal p_str_orden As String,
                                      ByVal p_str_campos As String,
                                      ByVal p_str_eid As String
                                      ) As DataTable

        Dim l_dts_datos As New DataSet
        Dim l_dbc_comando As DbCommand
        Dim l_dbd_baseDatos As Database = CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc_comando = l_dbd_baseDatos.GetSqlStringCommand("sel_doc_documento_proyecto_sucursales")
        Else
            l_dbc_comando = l_dbd_baseDatos.GetSqlStringCommand("sel_doc_documento_proyecto_sucursales_m")
            l_dbd_baseDatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            l_dbd_baseDatos.AddInParameter(l_dbc_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            l_dbd_baseDatos.AddInParameter(l_dbc_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            l_dbd_baseDatos.AddInParameter(l_dbc_comando, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            l_dts_datos = l_dbd_baseDatos.ExecuteDataSet(l_dbc_comando)
            ' Only the first result table is returned, after being renamed; any further tables
            ' from the procedure are dropped.
            l_dts_datos.Tables(0).TableName = "doc_documento.proyecto_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_documento.proyecto_sucursales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same eid rule as the method above, but calls the lis_ procedures and takes no
    ''' filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_proyecto_sucursales(ByVal p_str_eid As String) As DataTable
        Dim l_dts_datos As New DataSet
        Dim l_dbc_comando As DbCommand
        Dim l_dbd_baseDatos As Database = CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_dbc_comando = l_dbd_baseDatos.GetSqlStringCommand("lis_doc_documento_proyecto_sucursales")
        Else
            l_dbc_comando = l_dbd_baseDatos.GetSqlStringCommand("lis_doc_documento_proyecto_sucursales_m")
            l_dbd_baseDatos.AddInParameter(l_dbc_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_comando.CommandType = CommandType.StoredProcedure
        Try
            l_dts_datos = l_dbd_baseDatos.ExecuteDataSet(l_dbc_comando)
            ' This table name uses an underscore where the selection method uses a dot, so callers
            ' that look tables up by name must use the matching form.
            l_dts_datos.Tables(0).TableName = "doc_documento_proyecto_sucursal"
            Return l_dts_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_documento.proyecto_sucursales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads the display names of the linked project document and sucursal for a_int_id into the
    ''' _aux fields. They are set only when exactly one table with exactly one row comes back;
    ''' otherwise they keep their previous values. A null in either column makes CStr throw, and
    ''' that error is rethrown with the type name.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_ds_registro_aux As DataSet = New DataSet
        Dim l_dbd_baseDatos As Database = m_db
        Dim l_dbc_comando As DbCommand

        l_dbc_comando = l_dbd_baseDatos.GetSqlStringCommand("reg_doc_documento_proyecto_sucursal_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        l_dbd_baseDatos.AddInParameter(l_dbc_comando, "@p_id", DbType.Int32, a_int_id)

        Try
            l_ds_registro_aux = l_dbd_baseDatos.ExecuteDataSet(l_dbc_comando)
            If l_ds_registro_aux.Tables.Count = 1 Then
                If l_ds_registro_aux.Tables(0).Rows.Count = 1 Then
                    a_str_documento_proyecto_aux = CStr(l_ds_registro_aux.Tables(0).Rows(0).Item("documento_proyecto"))
                    a_str_sucursal_aux = CStr(l_ds_registro_aux.Tables(0).Rows(0).Item("sucursal"))
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same ins_ _aux procedure with the same four parameters as the next method. It
    ''' returns the v_count column of the first row of the last result table as text, or else the
    ''' exception message; both are strings, so a caller cannot tell them apart by type.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_proyecto_sucursal_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_sucursal_documento_proyecto_documento_proyecto As String, ByVal p_str_documento_proyecto_sucursal_sucursal_sucursal As String, ByVal p_str_documento_proyecto_sucursal_sucursal_sucursal_codigo As String) As String
        Dim l_dts_datos As New DataSet
        Dim l_database As Database = m_db
        Dim l_dbc_comando As DbCommand
        Dim l_str_resultado As String = ""

        l_dbc_comando = l_database.GetSqlStringCommand("ins_doc_documento_proyecto_sucursal_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        l_database.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        l_database.AddInParameter(l_dbc_comando, "@p_documento_proyecto_sucursal_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_sucursal_documento_proyecto_documento_proyecto)
        l_database.AddInParameter(l_dbc_comando, "@p_documento_proyecto_sucursal_sucursal_sucursal", DbType.String, p_str_documento_proyecto_sucursal_sucursal_sucursal)
        l_database.AddInParameter(l_dbc_comando, "@p_documento_proyecto_sucursal_sucursal_sucursal_codigo", DbType.String, p_str_documento_proyecto_sucursal_sucursal_sucursal_codigo)
        Try
            l_dts_datos = l_database.ExecuteDataSet(l_dbc_comando)
            ' When the last table has no rows, Rows(0) throws and that message becomes the result.
            l_str_resultado = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dts_datos.Dispose()
        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try
        Return l_str_resultado
    End Function
    Public Function f_strInsertar_doc_documento_proyecto_sucursal_aux(ByVal p_str_uid As String, ByVal p_str_documento_proyecto_sucursal_documento_proyecto_documento_proyecto As String, ByVal p_str_documento_proyecto_sucursal_sucursal_sucursal As String, ByVal p_str_documento_proyecto_sucursal_sucursal_sucursal_codigo As String) As String
        Dim l_dts_datos As New DataSet
        Dim l_database As Database = m_db
        Dim l_dbc_comando As DbCommand
        Dim l_str_resultado As String = ""

        l_dbc_comando = l_database.GetSqlStringCommand("ins_doc_documento_proyecto_sucursal_aux")
        l_dbc_comando.CommandType = CommandType.StoredProcedure

        l_database.AddInParameter(l_dbc_comando, "@p_uid", DbType.String, p_str_uid)
        l_database.AddInParameter(l_dbc_comando, "@p_documento_proyecto_sucursal_documento_proyecto_documento_proyecto", DbType.String, p_str_documento_proyecto_sucursal_documento_proyecto_documento_proyecto)
        l_database.AddInParameter(l_dbc_comando, "@p_documento_proyecto_sucursal_sucursal_sucursal", DbType.String, p_str_documento_proyecto_sucursal_sucursal_sucursal)
        l_database.AddInParameter(l_dbc_comando, "@p_documento_proyecto_sucursal_sucursal_sucursal_codigo", DbType.String, p_str_documento_proyecto_sucursal_sucursal_sucursal_codigo)
        Try
            l_dts_datos = l_database.ExecuteDataSet(l_dbc_comando)
            ' As above, an empty last table turns into an exception message returned as the
            ' result.
            l_str_resultado = l_dts_datos.Tables(l_dts_datos.Tables.Count - 1).Rows(0).Item("v_count")
            l_dts_datos.Dispose()
        Catch ex As Exception
            l_str_resultado = ex.Message
        End Try
        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Makes the set of active sucursales for one project document match the given array, inside
    ''' one transaction on a new connection. Every existing link row for the project is first
    ''' deactivated; then each id in sucursal reactivates its row if one exists, or gets a new row
    ''' from f_strInsertar. Example: rows exist for sucursales 3 and 5 and the array is {5, 7}; rows
    ''' 3 and 5 are deactivated, 5 is reactivated and 7 is inserted, so 3 ends inactive. An empty
    ''' array leaves every link inactive.
    ''' </summary>
    Public Function f_str_actualizarXdocumento_proyecto(ByVal sucursal As Integer(), ByVal p_int_iddocumento_proyecto As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_resultado As String = ""
        Dim l_dbc_conexion As DbConnection = m_db.CreateConnection
        Dim l_dbt_trn As System.Data.Common.DbTransaction
        Using l_dbc_conexion
            l_dbc_conexion.Open()
            l_dbt_trn = l_dbc_conexion.BeginTransaction
            Try
                Dim l_str_filtro As String = "[id_documento.proyecto]=" & p_int_iddocumento_proyecto

                ' The listing uses its own Database and connection rather than l_dbt_trn, and is
                ' read only once. Rows inserted in the loop below never appear in it, so an id
                ' repeated in the array without an existing row is inserted twice.
                Dim l_dtt_documento_proyecto_sucursales As DataTable = doc_documento_proyecto_sucursal.f_dttdoc_documento_proyecto_sucursales(l_str_filtro, "", "id,[id_sucursal],active", p_str_eid)
                ' a_bol_active serves both as the value f_strActivar sends and, in the next loop,
                ' as the flag that records whether a matching row was found.
                a_bol_active = False
                For Each l_drw_documento_proyecto_sucursales As DataRow In l_dtt_documento_proyecto_sucursales.Rows
                    a_int_id = CInt(l_drw_documento_proyecto_sucursales.Item("id"))
                    l_str_resultado &= f_strActivar(l_dbt_trn)
                Next

                For Each l_dbl_sucursal In sucursal
                    a_bol_active = False
                    For Each l_drw_documento_proyecto_sucursales As DataRow In l_dtt_documento_proyecto_sucursales.Rows
                        ' Compares the array element with the column's Object value through a
                        ' late-bound comparison.
                        If l_dbl_sucursal = l_drw_documento_proyecto_sucursales.Item("id_sucursal") Then
                            a_bol_active = True
                            a_int_id = CInt(l_drw_documento_proyecto_sucursales.Item("id"))
                            l_str_resultado &= f_strActivar(l_dbt_trn)

                            Exit For
                        End If
                    Next

                    ' The flag stays False only when no row matched, and then a new link is
                    ' inserted; f_strInsertar does not send that flag.
                    If Not a_bol_active Then
                        a_int_id_documento_proyecto = p_int_iddocumento_proyecto
                        a_int_id_sucursal = l_dbl_sucursal
                        ' After this call a_int_id holds the new id; once the method returns, the
                        ' instance keeps whatever ids and flags the last iteration set.
                        l_str_resultado &= f_strInsertar(p_str_uid, p_str_eid, l_dbt_trn)
                    End If
                Next

                ' f_strActivar and f_strInsertar report failures as returned text, not exceptions.
                ' When any text was returned, the transaction is rolled back instead of
                ' committed.
                If l_str_resultado <> "" Then
                    l_dbt_trn.Rollback()
                Else
                    l_dbt_trn.Commit()
                End If
            Catch ex As Exception
                ' Rollback can itself throw; in that case its type and message are appended in
                ' place of the original error text.
                Try
                    l_dbt_trn.Rollback()
                    l_str_resultado &= ex.Message
                Catch rollbackException As Exception
                    l_str_resultado &= "Rollback Exception Type: " & rollbackException.GetType().ToString()
                    l_str_resultado &= " - Message: " & rollbackException.Message
                End Try
            Finally
                ' Close runs before the Dispose done by Using; either one ends the connection.
                l_dbc_conexion.Close()
            End Try
        End Using

        Return l_str_resultado
    End Function
    ''' <summary>
    ''' Mirror of the method above with the roles swapped: for one sucursal, the given project
    ''' document ids end active and all its other links end inactive, with new links inserted where
    ''' none exist, all in one transaction.
    ''' </summary>
    Public Function f_str_actualizarXsucursal(ByVal documento_proyecto As Integer(), ByVal p_int_idsucursal As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String
        Dim l_str_resultado As String = ""
        Dim l_dbc_conexion As DbConnection = m_db.CreateConnection
        Dim l_dbt_trn As System.Data.Common.DbTransaction
        Using l_dbc_conexion
            l_dbc_conexion.Open()
            l_dbt_trn = l_dbc_conexion.BeginTransaction
            Try
                Dim l_str_filtro As String = "[id_sucursal]=" & p_int_idsucursal

                ' As above, this listing runs outside the transaction and is read once, so a
                ' project document id repeated in the array without an existing row is inserted
                ' twice.
                Dim l_dtt_documento_proyecto_sucursales As DataTable = doc_documento_proyecto_sucursal.f_dttdoc_documento_proyecto_sucursales(l_str_filtro, "", "id,[id_documento.proyecto],active", p_str_eid)
                a_bol_active = False
                For Each l_drw_documento_proyecto_sucursales As DataRow In l_dtt_documento_proyecto_sucursales.Rows
                    a_int_id = CInt(l_drw_documento_proyecto_sucursales.Item("id"))
                    l_str_resultado &= f_strActivar(l_dbt_trn)
                Next
                For Each l_dbl_documento_proyecto In documento_proyecto
                    a_bol_active = False
                    For Each l_drw_documento_proyecto_sucursales As DataRow In l_dtt_documento_proyecto_sucursales.Rows
                        ' The column name with a dot must match the field list requested in the
                        ' call above.
                        If l_dbl_documento_proyecto = l_drw_documento_proyecto_sucursales.Item("id_documento.proyecto") Then
                            a_bol_active = True
                            a_int_id = CInt(l_drw_documento_proyecto_sucursales.Item("id"))
                            l_str_resultado &= f_strActivar(l_dbt_trn)
                            Exit For
                        End If
                    Next

                    If Not a_bol_active Then
                        a_int_id_sucursal = p_int_idsucursal
                        a_int_id_documento_proyecto = l_dbl_documento_proyecto
                        ' f_strInsertar stores the new id in a_int_id and leaves a_int_id_sucursal
                        ' at p_int_idsucursal for the next iteration.
                        l_str_resultado &= f_strInsertar(p_str_uid, p_str_eid, l_dbt_trn)
                    End If
                Next
                If l_str_resultado <> "" Then
                    l_dbt_trn.Rollback()
                Else
                    l_dbt_trn.Commit()
                End If
            Catch ex As Exception
                Try
                    l_dbt_trn.Rollback()
                    l_str_resultado &= ex.Message
                Catch rollbackException As Exception
                    l_str_resultado &= "Rollback Exception Type: " & rollbackException.GetType().ToString()
                    l_str_resultado &= " - Message: " & rollbackException.Message
                End Try
            Finally
                l_dbc_conexion.Close()
            End Try
        End Using

        Return l_str_resultado
    End Function


End Class
End Namespace
