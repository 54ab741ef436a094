' Data access for one condition record, done entirely through stored procedures. An instance holds
' public a_ fields that callers edit and private m_ snapshots of the stored values. The loading
' constructor fills both sets, and f_strActualizar sends only the fields whose a_ value differs
' from its snapshot. Instance methods need m_db, which a constructor sets and which only
' f_strInsertar and f_strActualizar recreate. Shared methods open their own Database and pick the
' "_m" procedure variant, with @p_eid, whenever the eid argument is not empty.
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Configuration
Imports System.Data.SqlClient
Imports System.Data.Common

Namespace capadatos.samm_datos
''' <summary>
''' Every field except m_db is serialized, including the a_ edits and the m_ snapshot, so pending
''' changes and the change detection survive a round trip.
''' </summary>
<Serializable()> _
Public Class doc_condicion
#Region " CONEXIÓN "
    ''' <summary>
    ''' Not serialized, so a deserialized instance has no database until one is created again;
    ''' f_strInsertar and f_strActualizar recreate it.
    ''' </summary>
    <NonSerialized()> _
    Private m_db As Database
#End Region
#Region " VARIABLES PRIVADAS DE LA PROPIEDAD "
    ''' <summary>
    ''' Snapshot of the values as loaded. The loading constructor fills them and a successful
    ''' f_strActualizar refreshes them; otherwise, with the one-argument constructor, they keep these defaults.
    ''' </summary>
    Private m_int_id As Int32 = 0
    Private m_bol_active As Boolean = True
    Private m_str_condicion As String = ""
    Private m_str_condicion_codigo As String = ""
    Private m_bol_textoLibre As Boolean = False
    ''' <summary>
    ''' uid and eid have no public field; only the loading constructor and f_strInsertar set them,
    ''' and the getters below expose them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Set by both constructors and sent as the modifying user on every write; f_strInsertar also
    ''' sends it as the creating user.
    ''' </summary>
    Private m_int_id_usuario_modifico As Int32 = 0
#End Region
#Region " METODOS PÚBLICOS "
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Int32
        Return m_int_id_usuario_modifico
    End Function
#End Region
#Region " VARIABLES PUBLICAS DE LA PROPIEDAD "
    ''' <summary>
    ''' Edit buffer read by every write. a_int_id is the key passed to all per-instance procedures
    ''' and has no snapshot comparison, so changing it redirects the next update or lookup to
    ''' another row.
    ''' </summary>
    Public a_int_id As Int32 = 0
    Public a_bol_active As Boolean = True
    Public a_str_condicion As String = ""
    Public a_str_condicion_codigo As String = ""
    Public a_bol_textoLibre As Boolean = False
#End Region
#Region " CONSTRUCTOR "
    'doc_condicion: Constructor
    Public Sub New(ByVal p_int_idUsuarioModifico As Int32)
        ' Builds an empty instance without touching the database, so all fields keep their
        ' defaults and a_int_id stays 0 until f_strInsertar fills it.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    'doc_condicion: Constructor
    Public Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Int32)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_drd_doc_condicions As SqlDataReader = Nothing
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("reg_doc_condicion")
        l_dbc.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, p_id)

        Try
            l_drd_doc_condicions = m_db.ExecuteReader(l_dbc)
            ' When reg_doc_condicion returns no row, no error is raised and the instance keeps its
            ' defaults, with a_int_id still 0.
            If l_drd_doc_condicions.Read Then
                ' Each column is copied only when it is not DBNull, and always into both the a_
                ' field and its snapshot. For example, a NULL condicion leaves both at "", so an
                ' immediate f_strActualizar sees no change for it.
                If l_drd_doc_condicions("id").GetType.ToString <> "System.DBNull" Then a_int_id = l_drd_doc_condicions("id") : m_int_id = a_int_id
                If l_drd_doc_condicions("uid").GetType.ToString <> "System.DBNull" Then m_str_uid = l_drd_doc_condicions("uid")
                If l_drd_doc_condicions("eid").GetType.ToString <> "System.DBNull" Then m_str_eid = l_drd_doc_condicions("eid")
                If l_drd_doc_condicions("active").GetType.ToString <> "System.DBNull" Then a_bol_active = l_drd_doc_condicions("active") : m_bol_active = a_bol_active
                If l_drd_doc_condicions("condicion").GetType.ToString <> "System.DBNull" Then a_str_condicion = l_drd_doc_condicions("condicion") : m_str_condicion = a_str_condicion
                If l_drd_doc_condicions("condicion_codigo").GetType.ToString <> "System.DBNull" Then a_str_condicion_codigo = l_drd_doc_condicions("condicion_codigo") : m_str_condicion_codigo = a_str_condicion_codigo
                If l_drd_doc_condicions("textoLibre").GetType.ToString <> "System.DBNull" Then a_bol_textoLibre = l_drd_doc_condicions("textoLibre") : m_bol_textoLibre = a_bol_textoLibre
            End If
        Catch ex As Exception
            ' Closes the reader before rethrowing. Only the message is carried into the new
            ' exception, prefixed with the type name; the original exception is not attached.
            If Not l_drd_doc_condicions Is Nothing Then
                If Not l_drd_doc_condicions.IsClosed Then l_drd_doc_condicions.Close()
            End If
            Throw New Exception(Me.GetType.Name + "- New   : " & ex.Message)
        Finally
            ' The IsClosed check makes this a no-op after the catch branch has already closed the
            ' reader.
            If Not l_drd_doc_condicions Is Nothing Then
                If Not l_drd_doc_condicions.IsClosed Then l_drd_doc_condicions.Close()
            End If
        End Try
    End Sub
#End Region
#Region " CRUD Y METODOS COMPARTIDOS "
    ''' <summary>
    ''' Returns "" on success or the exception message on failure; errors during execution are never
    ''' thrown to the caller. When p_trn is given, the command runs inside that transaction.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_int_filasAfectadas As Integer
        Dim l_str_retorno As String = ""
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("upd_doc_condicion")
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, a_int_id)
        ' Only changed fields become parameters. For example, with a_str_condicion "B" and
        ' m_str_condicion "A", @p_condicion is sent, while an unchanged code sends no
        ' @p_condicion_codigo at all.
        If Not a_bol_active = m_bol_active Then m_db.AddInParameter(l_dbc, "@p_active", DbType.Boolean, a_bol_active)
        If a_str_condicion <> m_str_condicion Then
            m_db.AddInParameter(l_dbc, "@p_condicion", DbType.String, a_str_condicion)
        End If
        If a_str_condicion_codigo <> m_str_condicion_codigo Then
            m_db.AddInParameter(l_dbc, "@p_condicion_codigo", DbType.String, a_str_condicion_codigo)
        End If
        If Not a_bol_textoLibre = m_bol_textoLibre Then m_db.AddInParameter(l_dbc, "@p_textoLibre", DbType.Boolean, a_bol_textoLibre)

        m_db.AddInParameter(l_dbc, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing Then
                ' The affected-row count is not inspected, so an update that matches no row still
                ' returns "" and refreshes the snapshot.
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc)
            Else
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc, p_trn)
            End If
            ' The snapshot is refreshed only after the command runs without an exception. A failed
            ' call therefore resends the same changes on retry. The refresh does not wait for
            ' p_trn to commit.
            m_bol_active = a_bol_active
            m_str_condicion = a_str_condicion
            m_str_condicion_codigo = a_str_condicion_codigo
            m_bol_textoLibre = a_bol_textoLibre
        Catch ex As Exception
            l_str_retorno = ex.Message
        End Try
        Return l_str_retorno
    End Function

    ''' <summary>
    ''' Sends every field regardless of the snapshot, except active, and returns "" or a message.
    ''' The new id comes back as the first row's "id" column.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_drd_doc_condicion As SqlDataReader = Nothing
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_condicion")
        Dim l_str_retorno As String = ""
        ' Assigned before the try block, so uid and eid stay set even when the insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(l_dbc, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(l_dbc, "@p_condicion", DbType.String, a_str_condicion)

        m_db.AddInParameter(l_dbc, "@p_condicion_codigo", DbType.String, a_str_condicion_codigo)

        m_db.AddInParameter(l_dbc, "@p_textoLibre", DbType.Boolean, a_bol_textoLibre)

        m_db.AddInParameter(l_dbc, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(l_dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing Then
                l_drd_doc_condicion = m_db.ExecuteReader(l_dbc)
            Else
                l_drd_doc_condicion = m_db.ExecuteReader(l_dbc, p_trn)
            End If

            If l_drd_doc_condicion.Read Then
                ' Only a_int_id is set; the m_ snapshot keeps its defaults. A later
                ' f_strActualizar therefore resends condicion, code and textoLibre: after
                ' inserting condicion "X", m_str_condicion is still "", so @p_condicion goes out
                ' again.
                a_int_id = l_drd_doc_condicion("id")
            Else
                ' A result with no row is reported as a failure message even though no exception
                ' occurred.
                l_str_retorno = "No se insertó el registro"
            End If
        Catch ex As Exception
            l_str_retorno = ex.Message
        Finally
            If Not l_drd_doc_condicion Is Nothing Then
                If Not l_drd_doc_condicion.IsClosed Then l_drd_doc_condicion.Close()
            End If
        End Try
        Return l_str_retorno
    End Function

    ''' <summary>
    ''' Uses m_db with no null check, so on a deserialized instance one of the constructors,
    ''' f_strInsertar or f_strActualizar must have run first. It sends a_bol_active without
    ''' refreshing m_bol_active, so a following f_strActualizar still sees active as changed.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As System.Data.Common.DbTransaction = Nothing) As String
        Dim l_int_filasAfectadas As Integer
        Dim l_str_retorno As String = ""
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("act_doc_condicion")
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(l_dbc, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(l_dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn Is Nothing Then
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc)
            Else
                l_int_filasAfectadas = m_db.ExecuteNonQuery(l_dbc, p_trn)
            End If
        Catch ex As Exception
            l_str_retorno = Me.GetType.Name + " - f_strActivar : " & ex.Message
        End Try
        Return l_str_retorno
    End Function

    ''' <summary>
    ''' A shared version of f_strActivar that takes the id and flag as strings. p_trn must be
    ''' passed, but Nothing runs the command without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String _
                                            , ByVal p_bol_active As String _
                                           , ByVal p_int_idUsuario As Int32 _
                                           , ByVal p_trn As System.Data.Common.DbTransaction) As String
        Dim l_int_filasAfectadas As Integer
        Dim l_str_retorno As String = ""
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim l_dbc As DbCommand = l_db.GetSqlStringCommand("act_doc_condicion")
        l_dbc.CommandType = CommandType.StoredProcedure

        ' CInt runs outside the try block, so a non-numeric id throws to the caller instead of
        ' coming back as a message.
        l_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, CInt(p_int_id))

        ' Only "0" maps to False; any other text, including "" or "false", maps to True.
        l_db.AddInParameter(l_dbc, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        l_db.AddInParameter(l_dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn Is Nothing Then
                l_int_filasAfectadas = l_db.ExecuteNonQuery(l_dbc)
            Else
                l_int_filasAfectadas = l_db.ExecuteNonQuery(l_dbc, p_trn)
            End If
        Catch ex As Exception
            l_str_retorno = " - f_strActivarXID : " & ex.Message
        End Try
        Return l_str_retorno
    End Function

    Public Shared Function f_dttdoc_condiciones(ByVal p_str_filtro As String, _
                                              ByVal p_str_orden As String, _
                                              ByVal p_str_campos As String, _
                                              ByVal p_str_eid As String) As DataTable

        Dim l_dst_doc_condiciones As New DataSet
        Dim l_dbc As DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            l_dbc = l_db.GetSqlStringCommand("sel_doc_condiciones")
        Else
            l_dbc = l_db.GetSqlStringCommand("sel_doc_condiciones_m")
            l_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If

        l_dbc.CommandType = CommandType.StoredProcedure

        ' Empty filter, order or field-list strings add no parameter at all, rather than an empty
        ' one.
        If Not p_str_filtro = "" Then l_db.AddInParameter(l_dbc, "@p_filtro", DbType.String, p_str_filtro)
        If Not p_str_orden = "" Then l_db.AddInParameter(l_dbc, "@p_orden", DbType.String, p_str_orden)
        If Not p_str_campos = "" Then l_db.AddInParameter(l_dbc, "@p_campos", DbType.String, p_str_campos)

        Try
            l_dst_doc_condiciones = l_db.ExecuteDataSet(l_dbc)
            ' When the procedure returns no result set, Tables(0) throws, and the error is
            ' rethrown below with the method name.
            l_dst_doc_condiciones.Tables(0).TableName = "doc_condicion"
            f_dttdoc_condiciones = l_dst_doc_condiciones.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_condiciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid-based choice as f_dttdoc_condiciones, but with no filter, order or field
    ''' parameters.
    ''' </summary>
    Public Shared Function f_dttListadoc_condiciones(ByVal p_str_eid As String) As DataTable
        Dim l_dst_doc_condiciones As New DataSet
        Dim l_dbc As DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            l_dbc = l_db.GetSqlStringCommand("lis_doc_condiciones")
        Else
            l_dbc = l_db.GetSqlStringCommand("lis_doc_condiciones_m")
            l_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc.CommandType = CommandType.StoredProcedure

        Try
            l_dst_doc_condiciones = l_db.ExecuteDataSet(l_dbc)
            l_dst_doc_condiciones.Tables(0).TableName = "doc_condicion"
            f_dttListadoc_condiciones = l_dst_doc_condiciones.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_condiciones : " & ex.Message)
        End Try
    End Function
    'PROCESO REG
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dst_doc_condicion As New DataSet
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("reg_doc_condicion_aux")
        l_dbc.CommandType = CommandType.StoredProcedure

        ' Keyed by a_int_id, so it follows whichever id was loaded or assigned by f_strInsertar.
        m_db.AddInParameter(l_dbc, "@p_id", DbType.Int32, a_int_id)
        Try
            l_dst_doc_condicion = m_db.ExecuteDataSet(l_dbc)
            If l_dst_doc_condicion.Tables.Count = 1 AndAlso l_dst_doc_condicion.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub
    Public Function f_dtt_opcionCondiciones(ByVal p_str_eid As String) As DataTable
        Dim l_dst_condiciones As New DataSet
        Dim l_dbc As DbCommand
        If p_str_eid = "" Then

            l_dbc = m_db.GetSqlStringCommand("sel_doc_opcionCondicionesXcondicion")
        Else
            l_dbc = m_db.GetSqlStringCommand("sel_doc_opcionCondicionesXcondicion_m")
            m_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)

        End If
        l_dbc.CommandType = CommandType.StoredProcedure
        ' Adding this after CommandType is set does not matter; the parameter collection is
        ' independent of the command type.
        m_db.AddInParameter(l_dbc, "@p_id_condicion", DbType.Int32, a_int_id)

        Try
            l_dst_condiciones = m_db.ExecuteDataSet(l_dbc)
            l_dst_condiciones.Tables(0).TableName = "doc_condicion"
            f_dtt_opcionCondiciones = l_dst_condiciones.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttopcionCondicion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as f_dtt_opcionCondiciones, keyed by a_int_id, with the eid choosing the
    ''' bracket-quoted "_m" procedure.
    ''' </summary>
    Public Function f_dtt_documento_cotizacion_condiciones(ByVal p_str_eid As String) As DataTable
        Dim l_dst_condiciones As New DataSet
        Dim l_dbc As DbCommand
        If p_str_eid = "" Then

            ' The procedure name contains a dot, so it is bracket-quoted to be read as one name.
            l_dbc = m_db.GetSqlStringCommand("[sel_doc_documento.cotizacion_condicionesXcondicion]")
        Else
            l_dbc = m_db.GetSqlStringCommand("[sel_doc_documento.cotizacion_condicionesXcondicion_m]")
            m_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)

        End If
        l_dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc, "@p_id_condicion", DbType.Int32, a_int_id)

        Try
            l_dst_condiciones = m_db.ExecuteDataSet(l_dbc)
            l_dst_condiciones.Tables(0).TableName = "doc_condicion"
            f_dtt_documento_cotizacion_condiciones = l_dst_condiciones.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttdocumento.cotizacion_condicion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern, returning the rows tied to this condition from the "XCondicion" procedures,
    ''' renamed "doc_condicion".
    ''' </summary>
    Public Function f_dtt_comisiones(ByVal p_str_eid As String) As DataTable
        Dim l_dst_condicion As New DataSet
        Dim l_dbc As DbCommand
        If p_str_eid = "" Then
            l_dbc = m_db.GetSqlStringCommand("sel_com_comisionesXcondicion")
        Else
            l_dbc = m_db.GetSqlStringCommand("sel_com_comisionesXcondicion_m")
            m_db.AddInParameter(l_dbc, "@p_eid", DbType.String, p_str_eid)

        End If

        l_dbc.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_dbc, "@p_id_condicion", DbType.Int32, a_int_id)

        Try
            l_dst_condicion = m_db.ExecuteDataSet(l_dbc)
            l_dst_condicion.Tables(0).TableName = "doc_condicion"
            f_dtt_comisiones = l_dst_condicion.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttcomision : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calls ins_doc_condicion_aux with the given values rather than the instance fields. It
    ''' returns the "v_count" column of the first row of the last result table, as a string.
    ''' </summary>
    Public Function f_strActualizar_doc_condicion_aux(ByVal p_str_uid As String, ByVal p_str_condicion As String, ByVal p_str_condicion_codigo As String) As String
        Dim l_dst_doc_condicion As New DataSet
        Dim l_str_retorno As String = ""
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_condicion_aux")
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc, "@p_condicion", DbType.String, p_str_condicion)
        m_db.AddInParameter(l_dbc, "@p_condicion_codigo", DbType.String, p_str_condicion_codigo)

        Try
            l_dst_doc_condicion = m_db.ExecuteDataSet(l_dbc)
            ' Reading the last table allows the procedure to emit earlier result sets. If that
            ' table has no rows, the exception message is returned instead of a count.
            l_str_retorno = l_dst_doc_condicion.Tables(l_dst_doc_condicion.Tables.Count - 1).Rows(0).Item("v_count")
            ' Dispose runs only on the success path; on an exception the DataSet is left for the
            ' garbage collector.
            l_dst_doc_condicion.Dispose()
        Catch ex As Exception
            l_str_retorno = ex.Message
        End Try
        Return l_str_retorno
    End Function

    ''' <summary>
    ''' Runs the same procedure with the same parameters as f_strActualizar_doc_condicion_aux, and
    ''' returns the same v_count string or exception message.
    ''' </summary>
    Public Function f_strInsertar_doc_condicion_aux(ByVal p_str_uid As String, ByVal p_str_condicion As String, ByVal p_str_condicion_codigo As String) As String
        Dim l_dst_doc_condicion As New DataSet
        Dim l_str_retorno As String = ""
        Dim l_dbc As DbCommand = m_db.GetSqlStringCommand("ins_doc_condicion_aux")
        l_dbc.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(l_dbc, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_dbc, "@p_condicion", DbType.String, p_str_condicion)
        m_db.AddInParameter(l_dbc, "@p_condicion_codigo", DbType.String, p_str_condicion_codigo)

        Try
            l_dst_doc_condicion = m_db.ExecuteDataSet(l_dbc)
            l_str_retorno = l_dst_doc_condicion.Tables(l_dst_doc_condicion.Tables.Count - 1).Rows(0).Item("v_count")
            l_dst_doc_condicion.Dispose()
        Catch ex As Exception
            l_str_retorno = ex.Message
        End Try
        Return l_str_retorno
    End Function
#End Region

End Class
End Namespace
