' Maps one row of the subtype-document table to an object and writes it back through stored
' procedures run with the Enterprise Library Database object. An instance is either blank, for
' inserting, or loaded by id through reg_doc_subtipoDocumento, which fills both the public a_
' fields callers edit and a private m_ snapshot. f_strActualizar then sends only the fields whose
' a_ value differs from that snapshot. The instance queries for related tables and the auxiliary
' lookup key on a_int_id, so they need a loaded or inserted id. Shared functions open their own
' Database to list or toggle rows without an instance, and the importer functions pass flat values
' to procedures that report a v_count.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports Microsoft.Practices.EnterpriseLibrary.Data

Namespace capadatos.samm_datos
''' <summary>
''' The class is marked Serializable, so the a_ values, the m_ snapshot, uid, eid and the user id
''' travel with the object. m_db does not travel, so a deserialized instance keeps its change
''' snapshot but has no database handle until one is created again.
''' </summary>
<Serializable>
Public Class doc_subtipoDocumento

    ''' <summary>
    ''' Callers edit the public a_ fields before calling f_strInsertar or f_strActualizar. Each
    ''' default equals the default of its m_ twin, so on a blank instance f_strActualizar sees no
    ''' change until a field is assigned. a_int_id is the key used by update, activation, the
    ''' auxiliary lookup and every child-table query.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_subtipoDocumento As String = ""
    Public a_str_subtipoDocumento_codigo As String = ""
    Public a_str_prefijo As String = ""
    Public a_int_consecutivo As Integer = 1
    Public a_int_id_tipoDocumento As Integer = 0
    ''' <summary>
    ''' Has no m_ twin and is never sent to the database. Only f_str_enlazarAuxiliares fills it,
    ''' from the tipoDocumento column of its lookup, and it stays empty until that call succeeds
    ''' with exactly one row.
    ''' </summary>
    Public a_str_tipoDocumento_aux As String = ""
    Public a_bol_programarPlaneadas As Boolean = False
    Public a_bol_cargarSolicitante As Boolean = False
    Public a_bol_verCentroCosto As Boolean = False
    Public a_bol_verIncoterm As Boolean = False
    Public a_bol_valUrgente As Boolean = False
    Public a_bol_bloquearDespacho As Boolean = False
    Public a_bol_cerrarSol As Boolean = True
    Public a_bol_ejecutaDevolucion As Boolean = True
    Public a_int_tipoCobro As Integer = 0
    Public a_int_mostrarPendienteDocumento As Integer = 0
    Public a_bol_cantidadAuxiliar As Boolean = True
    Public a_bol_mostrarValoresEjecutados As Boolean = True
    Public a_int_archivosAdjuntosApp As Integer = 1
    ''' <summary>
    ''' Hold the values as the loading constructor read them. f_strActualizar compares each a_ field
    ''' with its twin here to decide which parameters to send. No method writes them after loading,
    ''' so they keep their load-time values across later updates, inserts and activations.
    ''' </summary>
    Dim m_int_id As Integer = 0
    Dim m_bol_active As Boolean = True
    Dim m_str_subtipoDocumento As String = ""
    Dim m_str_subtipoDocumento_codigo As String = ""
    Dim m_str_prefijo As String = ""
    Dim m_int_consecutivo As Integer = 1
    Dim m_int_id_tipoDocumento As Integer = 0
    Dim m_str_tipoDocumento_aux As String = ""
    Dim m_bol_programarPlaneadas As Boolean = False
    Dim m_bol_cargarSolicitante As Boolean = False
    Dim m_bol_verCentroCosto As Boolean = False
    Dim m_bol_verIncoterm As Boolean = False
    Dim m_bol_valUrgente As Boolean = False
    Dim m_bol_bloquearDespacho As Boolean = False
    Dim m_bol_cerrarSol As Boolean = True
    Dim m_bol_ejecutaDevolucion As Boolean = True
    Dim m_int_tipoCobro As Integer = 0
    Dim m_int_mostrarPendienteDocumento As Integer = 0
    Dim m_bol_cantidadAuxiliar As Boolean = True
    Dim m_bol_mostrarValoresEjecutados As Boolean = True
    Dim m_int_archivosAdjuntosApp As Integer = 1
    ''' <summary>
    ''' Set either from the loaded row or from the arguments of f_strInsertar, and exposed only
    ''' through the getter functions, so callers cannot change them directly.
    ''' </summary>
    Dim m_str_uid As String = ""
    Dim m_str_eid As String = ""
    ''' <summary>
    ''' Set by both constructors. It is sent as the modifying user on update and activation, and as
    ''' both the creating and the modifying user on insert.
    ''' </summary>
    Dim m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Excluded from serialization, so it is Nothing after deserialization. Only f_strInsertar
    ''' creates it again when it is missing. The other instance methods call m_db directly, so they
    ''' need an instance built by a constructor, or one on which f_strInsertar has already run.
    ''' </summary>
    <NonSerialized> Dim m_db As Database

    ''' <summary>
    ''' Returns the uid read by the loading constructor or passed to f_strInsertar. On a blank
    ''' instance that has not been inserted, it is the empty string.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    ''' <summary>
    ''' Returns the eid, following the same rule as the uid: it comes from the loaded row or from
    ''' the last f_strInsertar call, and is otherwise empty.
    ''' </summary>
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Builds a blank instance for inserting. Only the database handle and the user id are set.
    ''' Every a_ field keeps its declared default, so a_int_id is 0 until f_strInsertar reads the
    ''' generated id.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        Dim cnf As New conexion
        m_db = conexion.CrearBaseDatos(cnf.f_str_cadenaConexion)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub

    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        Dim cnf As New conexion
        m_db = conexion.CrearBaseDatos(cnf.f_str_cadenaConexion)

        Dim dtr As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_subtipoDocumento")

        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

        Try
            dtr = m_db.ExecuteReader(cmd)
            ' Only the first row is read; any further rows the procedure returns are ignored.
            If dtr.Read Then

                ' Each column is copied only when its value is not DBNull, tested through the
                ' runtime type name. A NULL column leaves the field at its declared default; for
                ' example, a NULL consecutivo leaves both consecutivo fields at 1. A column
                ' missing from the result makes Item throw, and that ends in the wrapped exception
                ' below.
                If dtr.Item("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = dtr.Item("id")
                    ' The id pair is set together, but f_strActualizar always sends @p_id from
                    ' a_int_id, so m_int_id plays no part in change detection.
                    m_int_id = a_int_id
                End If

                ' uid and eid go only into private fields with no public copy, so nothing the
                ' caller edits can alter them after loading.
                If dtr.Item("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = dtr.Item("uid")
                End If

                If dtr.Item("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = dtr.Item("eid")
                End If

                If dtr.Item("active").GetType().ToString <> "System.DBNull" Then
                    ' The same value goes into the public field and then its private twin, so the
                    ' pair starts out equal. A field the caller never touches is therefore left
                    ' out of the next f_strActualizar call.
                    a_bol_active = dtr.Item("active")
                    m_bol_active = a_bol_active
                End If

                If dtr.Item("subtipoDocumento").GetType().ToString <> "System.DBNull" Then
                    a_str_subtipoDocumento = dtr.Item("subtipoDocumento")
                    m_str_subtipoDocumento = a_str_subtipoDocumento
                End If

                If dtr.Item("subtipoDocumento_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_subtipoDocumento_codigo = dtr.Item("subtipoDocumento_codigo")
                    m_str_subtipoDocumento_codigo = a_str_subtipoDocumento_codigo
                End If

                If dtr.Item("prefijo").GetType().ToString <> "System.DBNull" Then
                    a_str_prefijo = dtr.Item("prefijo")
                    m_str_prefijo = a_str_prefijo
                End If

                If dtr.Item("consecutivo").GetType().ToString <> "System.DBNull" Then
                    ' For example, if the row holds consecutivo 57, both fields become 57.
                    ' f_strActualizar sends @p_consecutivo only after a caller assigns a different
                    ' number.
                    a_int_consecutivo = dtr.Item("consecutivo")
                    m_int_consecutivo = a_int_consecutivo
                End If

                If dtr.Item("id_tipoDocumento").GetType().ToString <> "System.DBNull" Then
                    a_int_id_tipoDocumento = dtr.Item("id_tipoDocumento")
                    m_int_id_tipoDocumento = a_int_id_tipoDocumento
                End If

                If dtr.Item("programarPlaneadas").GetType().ToString <> "System.DBNull" Then
                    a_bol_programarPlaneadas = dtr.Item("programarPlaneadas")
                    m_bol_programarPlaneadas = a_bol_programarPlaneadas
                End If

                If dtr.Item("cargarSolicitante").GetType().ToString <> "System.DBNull" Then
                    a_bol_cargarSolicitante = dtr.Item("cargarSolicitante")
                    m_bol_cargarSolicitante = a_bol_cargarSolicitante
                End If

                If dtr.Item("verCentroCosto").GetType().ToString <> "System.DBNull" Then
                    a_bol_verCentroCosto = dtr.Item("verCentroCosto")
                    m_bol_verCentroCosto = a_bol_verCentroCosto
                End If

                If dtr.Item("verIncoterm").GetType().ToString <> "System.DBNull" Then
                    a_bol_verIncoterm = dtr.Item("verIncoterm")
                    m_bol_verIncoterm = a_bol_verIncoterm
                End If

                If dtr.Item("valUrgente").GetType().ToString <> "System.DBNull" Then
                    a_bol_valUrgente = dtr.Item("valUrgente")
                    m_bol_valUrgente = a_bol_valUrgente
                End If

                If dtr.Item("bloquearDespacho").GetType().ToString <> "System.DBNull" Then
                    a_bol_bloquearDespacho = dtr.Item("bloquearDespacho")
                    m_bol_bloquearDespacho = a_bol_bloquearDespacho
                End If

                If dtr.Item("cerrarSol").GetType().ToString <> "System.DBNull" Then
                    a_bol_cerrarSol = dtr.Item("cerrarSol")
                    m_bol_cerrarSol = a_bol_cerrarSol
                End If

                If dtr.Item("ejecutaDevolucion").GetType().ToString <> "System.DBNull" Then
                    a_bol_ejecutaDevolucion = dtr.Item("ejecutaDevolucion")
                    m_bol_ejecutaDevolucion = a_bol_ejecutaDevolucion
                End If

                If dtr.Item("tipoCobro").GetType().ToString <> "System.DBNull" Then
                    ' The integer columns use the same pattern. The assignment converts implicitly
                    ' from the column's type, so a stored value that does not fit an Integer
                    ' throws and reaches the catch block.
                    a_int_tipoCobro = dtr.Item("tipoCobro")
                    m_int_tipoCobro = a_int_tipoCobro
                End If

                If dtr.Item("mostrarPendienteDocumento").GetType().ToString <> "System.DBNull" Then
                    a_int_mostrarPendienteDocumento = dtr.Item("mostrarPendienteDocumento")
                    m_int_mostrarPendienteDocumento = a_int_mostrarPendienteDocumento
                End If

                If dtr.Item("cantidadAuxiliar").GetType().ToString <> "System.DBNull" Then
                    a_bol_cantidadAuxiliar = dtr.Item("cantidadAuxiliar")
                    m_bol_cantidadAuxiliar = a_bol_cantidadAuxiliar
                End If

                If dtr.Item("mostrarValoresEjecutados").GetType().ToString <> "System.DBNull" Then
                    a_bol_mostrarValoresEjecutados = dtr.Item("mostrarValoresEjecutados")
                    m_bol_mostrarValoresEjecutados = a_bol_mostrarValoresEjecutados
                End If

                If dtr.Item("archivosAdjuntosApp").GetType().ToString <> "System.DBNull" Then
                    ' This is the last column read. Any new column needs the same three parts: a
                    ' public field, a private twin set here, and a comparison in f_strActualizar.
                    ' Otherwise edits to it are never sent.
                    a_int_archivosAdjuntosApp = dtr.Item("archivosAdjuntosApp")
                    m_int_archivosAdjuntosApp = a_int_archivosAdjuntosApp
                End If

            End If

        Catch ex As Exception
            ' Closes the reader before rethrowing. The Finally block runs as well, and its
            ' IsClosed check stops a second Close. The new exception keeps only the message,
            ' prefixed with the type name and "- New", so the original exception type and stack
            ' trace are not passed on.
            If dtr IsNot Nothing Then If Not dtr.IsClosed Then dtr.Close()
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)
        Finally
            ' Runs on both success and failure. The Nothing check covers the case where
            ' ExecuteReader itself threw and no reader exists.
            If dtr IsNot Nothing Then If Not dtr.IsClosed Then dtr.Close()
        End Try

    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String

        Dim li_retorno As Integer
        Dim ls_str_mensaje As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_doc_subtipoDocumento")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        ' Comparison binds tighter than Not in Visual Basic, so this reads as "the values differ",
        ' not as a negated a_bol_active compared with the snapshot.
        If Not a_bol_active = m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If

        ' Strings compare by value. If a caller sets a_str_subtipoDocumento back to the loaded
        ' text, no parameter is sent for it.
        If a_str_subtipoDocumento <> m_str_subtipoDocumento Then
            m_db.AddInParameter(cmd, "@p_subtipoDocumento", DbType.String, a_str_subtipoDocumento)
        End If

        If a_str_subtipoDocumento_codigo <> m_str_subtipoDocumento_codigo Then
            m_db.AddInParameter(cmd, "@p_subtipoDocumento_codigo", DbType.String, a_str_subtipoDocumento_codigo)
        End If

        If a_str_prefijo <> m_str_prefijo Then
            m_db.AddInParameter(cmd, "@p_prefijo", DbType.String, a_str_prefijo)
        End If

        ' Only the final value counts: changing a_int_consecutivo from 57 to 58 and back to 57
        ' before the call sends nothing for it.
        If Not a_int_consecutivo = m_int_consecutivo Then
            m_db.AddInParameter(cmd, "@p_consecutivo", DbType.Int32, a_int_consecutivo)
        End If

        If Not a_int_id_tipoDocumento = m_int_id_tipoDocumento Then
            m_db.AddInParameter(cmd, "@p_id_tipoDocumento", DbType.Int32, a_int_id_tipoDocumento)
        End If

        If Not a_bol_programarPlaneadas = m_bol_programarPlaneadas Then
            m_db.AddInParameter(cmd, "@p_programarPlaneadas", DbType.Boolean, a_bol_programarPlaneadas)
        End If

        If Not a_bol_cargarSolicitante = m_bol_cargarSolicitante Then
            m_db.AddInParameter(cmd, "@p_cargarSolicitante", DbType.Boolean, a_bol_cargarSolicitante)
        End If

        If Not a_bol_verCentroCosto = m_bol_verCentroCosto Then
            m_db.AddInParameter(cmd, "@p_verCentroCosto", DbType.Boolean, a_bol_verCentroCosto)
        End If

        If Not a_bol_verIncoterm = m_bol_verIncoterm Then
            m_db.AddInParameter(cmd, "@p_verIncoterm", DbType.Boolean, a_bol_verIncoterm)
        End If

        If Not a_bol_valUrgente = m_bol_valUrgente Then
            m_db.AddInParameter(cmd, "@p_valUrgente", DbType.Boolean, a_bol_valUrgente)
        End If

        If Not a_bol_bloquearDespacho = m_bol_bloquearDespacho Then
            m_db.AddInParameter(cmd, "@p_bloquearDespacho", DbType.Boolean, a_bol_bloquearDespacho)
        End If

        If Not a_bol_cerrarSol = m_bol_cerrarSol Then
            m_db.AddInParameter(cmd, "@p_cerrarSol", DbType.Boolean, a_bol_cerrarSol)
        End If

        If Not a_bol_ejecutaDevolucion = m_bol_ejecutaDevolucion Then
            m_db.AddInParameter(cmd, "@p_ejecutaDevolucion", DbType.Boolean, a_bol_ejecutaDevolucion)
        End If

        If Not a_int_tipoCobro = m_int_tipoCobro Then
            m_db.AddInParameter(cmd, "@p_tipoCobro", DbType.Int32, a_int_tipoCobro)
        End If

        If Not a_int_mostrarPendienteDocumento = m_int_mostrarPendienteDocumento Then
            m_db.AddInParameter(cmd, "@p_mostrarPendienteDocumento", DbType.Int32, a_int_mostrarPendienteDocumento)
        End If

        If Not a_bol_cantidadAuxiliar = m_bol_cantidadAuxiliar Then
            m_db.AddInParameter(cmd, "@p_cantidadAuxiliar", DbType.Boolean, a_bol_cantidadAuxiliar)
        End If

        If Not a_bol_mostrarValoresEjecutados = m_bol_mostrarValoresEjecutados Then
            m_db.AddInParameter(cmd, "@p_mostrarValoresEjecutados", DbType.Boolean, a_bol_mostrarValoresEjecutados)
        End If

        If Not a_int_archivosAdjuntosApp = m_int_archivosAdjuntosApp Then
            m_db.AddInParameter(cmd, "@p_archivosAdjuntosApp", DbType.Int32, a_int_archivosAdjuntosApp)
        End If

        ' Sent on every call. Even with no changed fields, the procedure still runs with just
        ' @p_id and this user id.
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        ' On an exception the message is returned rather than thrown, and an empty string means
        ' success. The snapshot is not refreshed after success, so a second call on the same
        ' instance sends the same changed fields again.
        Try
            If p_trn IsNot Nothing Then
                li_retorno = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_retorno = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ls_str_mensaje = ex.Message
        End Try

        Return ls_str_mensaje

    End Function

    ''' <summary>
    ''' Insert: makes sure a database handle exists, which also covers a deserialized instance, and
    ''' records uid and eid. It sends every editable field except a_bol_active, then reads the
    ''' generated id into a_int_id. The m_ snapshot, including m_int_id, is left as it was, so a
    ''' later f_strActualizar on this instance compares the a_ fields against those earlier values.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String

        If m_db Is Nothing Then
            Dim cnf As New conexion
            m_db = conexion.CrearBaseDatos(cnf.f_str_cadenaConexion)
        End If

        Dim dtr As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_subtipoDocumento")
        Dim ls_str_mensaje As String = ""

        ' uid and eid are stored before the call runs, so the getters return them even when the
        ' insert fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(cmd, "@p_subtipoDocumento", DbType.String, a_str_subtipoDocumento)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_codigo", DbType.String, a_str_subtipoDocumento_codigo)
        m_db.AddInParameter(cmd, "@p_prefijo", DbType.String, a_str_prefijo)
        m_db.AddInParameter(cmd, "@p_consecutivo", DbType.Int32, a_int_consecutivo)
        m_db.AddInParameter(cmd, "@p_id_tipoDocumento", DbType.Int32, a_int_id_tipoDocumento)
        m_db.AddInParameter(cmd, "@p_programarPlaneadas", DbType.Boolean, a_bol_programarPlaneadas)
        m_db.AddInParameter(cmd, "@p_cargarSolicitante", DbType.Boolean, a_bol_cargarSolicitante)
        m_db.AddInParameter(cmd, "@p_verCentroCosto", DbType.Boolean, a_bol_verCentroCosto)
        m_db.AddInParameter(cmd, "@p_verIncoterm", DbType.Boolean, a_bol_verIncoterm)
        m_db.AddInParameter(cmd, "@p_valUrgente", DbType.Boolean, a_bol_valUrgente)
        m_db.AddInParameter(cmd, "@p_bloquearDespacho", DbType.Boolean, a_bol_bloquearDespacho)
        m_db.AddInParameter(cmd, "@p_cerrarSol", DbType.Boolean, a_bol_cerrarSol)
        m_db.AddInParameter(cmd, "@p_ejecutaDevolucion", DbType.Boolean, a_bol_ejecutaDevolucion)
        m_db.AddInParameter(cmd, "@p_tipoCobro", DbType.Int32, a_int_tipoCobro)
        m_db.AddInParameter(cmd, "@p_mostrarPendienteDocumento", DbType.Int32, a_int_mostrarPendienteDocumento)
        m_db.AddInParameter(cmd, "@p_cantidadAuxiliar", DbType.Boolean, a_bol_cantidadAuxiliar)
        m_db.AddInParameter(cmd, "@p_mostrarValoresEjecutados", DbType.Boolean, a_bol_mostrarValoresEjecutados)
        m_db.AddInParameter(cmd, "@p_archivosAdjuntosApp", DbType.Int32, a_int_archivosAdjuntosApp)
        ' The creating and the modifying user both get the id given to the constructor.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                dtr = m_db.ExecuteReader(cmd, p_trn)
            Else
                dtr = m_db.ExecuteReader(cmd)
            End If
            ' The procedure's first row must carry an "id" column. A DBNull id cannot convert to
            ' Integer; that exception is caught and its message returned. If no row comes back,
            ' the fixed Spanish message is returned and a_int_id keeps its previous value.
            If dtr.Read Then
                a_int_id = dtr.Item("id")
            Else
                ls_str_mensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            ls_str_mensaje = ex.Message
        Finally
            ' Runs on both paths. The Nothing check covers ExecuteReader throwing before any
            ' reader exists.
            If dtr IsNot Nothing Then If Not dtr.IsClosed Then dtr.Close()
        End Try

        Return ls_str_mensaje

    End Function

    Public Function f_strActivar(Optional ByVal p_trn As Data.Common.DbTransaction = Nothing) As String

        Dim li_retorno As Integer
        Dim ls_str_mensaje As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_doc_subtipoDocumento")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                li_retorno = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_retorno = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ls_str_mensaje = Me.GetType.Name + " - f_strActivar : " + ex.Message
        End Try

        Return ls_str_mensaje

    End Function

    ''' <summary>
    ''' Shared activation by id that needs no instance and builds its own Database. The id and the
    ''' flag arrive as strings. p_trn has no default but may be Nothing, in which case the command
    ''' runs without a transaction.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Data.Common.DbTransaction) As String

        Dim li_retorno As Integer
        Dim ls_str_mensaje As String = ""
        Dim cnf As New conexion
        Dim db As Database = conexion.CrearBaseDatos(cnf.f_str_cadenaConexion)
        Dim cmd As DbCommand = db.GetSqlStringCommand("act_doc_subtipoDocumento")

        cmd.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try block, so an id such as "abc" throws InvalidCastException to
        ' the caller instead of coming back as a message string. An id such as "12" becomes 12.
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" gives False; "1", "", "false" and "true" all give True.
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                li_retorno = db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_retorno = db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' Unlike f_strActivar, the message has no type-name prefix, only the method label.
            ls_str_mensaje = " - f_strActivarXID : " + ex.Message
        End Try

        Return ls_str_mensaje

    End Function

    Public Shared Function f_dttdoc_subtipoDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        Dim cnf As New conexion
        Dim db As Database = conexion.CrearBaseDatos(cnf.f_str_cadenaConexion)

        ' Visual Basic string equality treats Nothing as equal to "", so a Nothing eid also
        ' selects the procedure without @p_eid.
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_doc_subtipoDocumentos")
        Else
            cmd = db.GetSqlStringCommand("sel_doc_subtipoDocumentos_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then
            db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        End If

        If p_str_orden <> "" Then
            db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        End If

        If p_str_campos <> "" Then
            db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            ds = db.ExecuteDataSet(cmd)
            ' The first table is renamed doc_subtipoDocumento before it is returned. If the
            ' procedure returned no result set, Tables(0) throws, and the rethrown exception keeps
            ' only the message, prefixed with the function label.
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_subtipoDocumentos : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same eid selection as f_dttdoc_subtipoDocumentos, but it calls the lis_ procedures and never
    ''' sends a filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListadoc_subtipoDocumentos(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        Dim cnf As New conexion
        Dim db As Database = conexion.CrearBaseDatos(cnf.f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_doc_subtipoDocumentos")
        Else
            cmd = db.GetSqlStringCommand("lis_doc_subtipoDocumentos_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure

        Try
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_subtipoDocumentos : " + ex.Message)
        End Try

    End Function

#Region "Auxiliares para enlaces sql"

    ''' <summary>
    ''' Runs reg_doc_subtipoDocumento_aux for the current a_int_id. It copies tipoDocumento into
    ''' a_str_tipoDocumento_aux only when the result has exactly one table with exactly one row. Two
    ''' rows, zero rows or extra tables leave the previous value in place, which is "" on a fresh
    ''' instance. Errors are rethrown with the type and method names prefixed.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim ds As New DataSet
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_subtipoDocumento_aux")

        cmd.CommandType = CommandType.StoredProcedure
        ' Uses a_int_id as it stands now, so a caller who edited a_int_id after loading looks up
        ' the edited id, not the loaded one.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            If ds.Tables.Count = 1 AndAlso ds.Tables(0).Rows.Count = 1 Then
                a_str_tipoDocumento_aux = ds.Tables(0).Rows(0).Item("tipoDocumento")
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try

    End Sub


#End Region

#Region "Tablas hijas"

    Public Function f_dtt_cumentosPadreAsociares(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_esXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_esXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        ' SqlClient binds stored-procedure parameters by name, so adding @p_eid before
        ' @p_id_subtipoDocumento has no effect on the call.
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttcumentosPadreAsociar : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern using the priority procedures. Failures carry the label
    ''' f_dttprioridadSubtipoDocumento, so search logs for that text rather than the method name.
    ''' </summary>
    Public Function f_dtt_prioridadSubtipoDocumentos(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_doc_prioridadSubtipoDocumentosXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_doc_prioridadSubtipoDocumentosXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttprioridadSubtipoDocumento : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern using the sel_doc_subtipoLecturas procedures. Failures carry the label
    ''' f_dttsubtipoLectura.
    ''' </summary>
    Public Function f_dtt_subtipoLecturas(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_doc_subtipoLecturasXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_doc_subtipoLecturasXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttsubtipoLectura : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern. The procedure name carries the XsubtipoDocumento suffix like its siblings, and
    ''' only the eid decides whether the _m form is used.
    ''' </summary>
    Public Function f_dtt_estadoTipoDocumento_subtipoDocumentos(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_doc_estadoTipoDocumento_subtipoDocumentosXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_doc_estadoTipoDocumento_subtipoDocumentosXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttestadoTipoDocumento_subtipoDocumento : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Queries through the equ_ procedure family rather than doc_, yet the result is still named
    ''' doc_subtipoDocumento. Callers therefore cannot tell the child tables apart by TableName and
    ''' must track which method produced each one.
    ''' </summary>
    Public Function f_dtt_alquileres(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_equ_alquileresXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_equ_alquileresXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttalquiler : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern using the evaluation procedures. Failures carry the label f_dttevaluacion.
    ''' </summary>
    Public Function f_dtt_evaluaciones(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_doc_evaluacionesXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_doc_evaluacionesXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttevaluacion : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern through the cnt_ procedure family. Failures carry the label f_dttcontrato.
    ''' </summary>
    Public Function f_dtt_contratos(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_cnt_contratosXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_cnt_contratosXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttcontrato : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern using the attribute procedures. The importer functions further down write rows
    ''' to the doc_subtipoDocumento_atributo table that this query reads per subtype.
    ''' </summary>
    Public Function f_dtt_subtipoDocumento_atributos(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_doc_subtipoDocumento_atributosXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_doc_subtipoDocumento_atributosXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttsubtipoDocumento_atributo : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern through the seg_ procedure family. Failures carry the label
    ''' f_dttperfil_subtipoDocumento.
    ''' </summary>
    Public Function f_dtt_perfil_subtipoDocumentos(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_seg_perfil_subtipoDocumentosXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_seg_perfil_subtipoDocumentosXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttperfil_subtipoDocumento : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern using the document procedures. Failures carry the label f_dttdocumento.
    ''' </summary>
    Public Function f_dtt_documentos(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_doc_documentosXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_doc_documentosXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttdocumento : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern through the gen_ procedure family. It is the last child query, and its failures
    ''' carry the label f_dttenvioCorreo.
    ''' </summary>
    Public Function f_dtt_envioCorreos(ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand

        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_gen_envioCorreosXsubtipoDocumento")
        Else
            cmd = m_db.GetSqlStringCommand("sel_gen_envioCorreosXsubtipoDocumento_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_subtipoDocumento"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttenvioCorreo : " + ex.Message)
        End Try

    End Function

#End Region

#Region "Importador"

    ''' <summary>
    ''' Función que actualiza un registro en la tabla doc_subtipoDocumento_atributo de la base de datos
    ''' </summary>
    ''' <param name="p_int_id">integer con el valor para el campo id de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_str_uid">string para validar existencia del registro</param>
    ''' <param name="p_str_eid">string para validar existencia del registro</param>
    ''' <param name="p_int_id_usuario_modifico">integer con el valor para el campo id_usuario_modifico de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_int_id_usuario_creo">integer con el valor para el campo id_usuario_creo de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_str_fechaCreacion">date/time con el valor para el campo fechaCreacion de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_str_subtipoDocumento_atributo">string con el valor para el campo subtipoDocumento_atributo de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_int_id_subtipoDocumento">integer con el valor para el campo id_subtipoDocumento de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_int_id_atributo">integer con el valor para el campo id_atributo de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_int_orden">integer con el valor para el campo orden de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_bol_mostrarAPI">boolean con el valor para el campo mostrarAPI de la tabla doc_subtipoDocumento_atributo</param>
    ''' <returns>string con el resultado de la ejecucion de la función</returns>
    Public Function f_strActualizar_doc_subtipoDocumento_atributo(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_subtipoDocumento_atributo As String, ByVal p_int_id_subtipoDocumento As Integer, ByVal p_int_id_atributo As Integer, ByVal p_int_orden As Integer, ByVal p_bol_mostrarAPI As Boolean) As String

        ' Uses no instance field except m_db and sends all eleven arguments as given to
        ' ins_doc_subtipoDocumento_atributo. That is the same procedure, with the same parameters,
        ' as f_strInsertar_doc_subtipoDocumento_atributo, so the two calls behave the same from
        ' this side.
        Dim ds As New DataSet
        Dim ls_str_mensaje As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_subtipoDocumento_atributo")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date is sent as DbType.String, so the text reaches the procedure without
        ' any conversion on this side.
        m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_atributo", DbType.String, p_str_subtipoDocumento_atributo)
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, p_int_id_subtipoDocumento)
        m_db.AddInParameter(cmd, "@p_id_atributo", DbType.Int32, p_int_id_atributo)
        m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, p_int_orden)
        m_db.AddInParameter(cmd, "@p_mostrarAPI", DbType.Boolean, p_bol_mostrarAPI)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ' The result is the v_count column of the first row in the last returned table,
            ' converted implicitly to String; a one-row final table with v_count 1 gives "1". An
            ' empty last table makes Rows(0) throw, and a DBNull v_count fails the conversion.
            ' Both are caught, so the caller gets either the count text or an error message in the
            ' same string.
            ls_str_mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ' The DataSet is disposed only on the success path; on failure it is left to the
            ' garbage collector.
            ds.Dispose()
        Catch ex As Exception
            ls_str_mensaje = ex.Message
        End Try

        Return ls_str_mensaje

    End Function

    ''' <summary>
    ''' Función que inserta un registro en la tabla doc_subtipoDocumento_atributo de la base de datos
    ''' </summary>
    ''' <param name="p_int_id">integer con el valor para el campo id de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_str_uid">string identificador del registro</param>
    ''' <param name="p_str_eid">string identificador de la empresa</param>
    ''' <param name="p_int_id_usuario_modifico">integer con el valor para el campo id_usuario_modifico de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_int_id_usuario_creo">integer con el valor para el campo id_usuario_creo de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_str_fechaCreacion">date/time con el valor para el campo fechaCreacion de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_str_subtipoDocumento_atributo">string con el valor para el campo subtipoDocumento_atributo de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_int_id_subtipoDocumento">integer con el valor para el campo id_subtipoDocumento de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_int_id_atributo">integer con el valor para el campo id_atributo de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_int_orden">integer con el valor para el campo orden de la tabla doc_subtipoDocumento_atributo</param>
    ''' <param name="p_bol_mostrarAPI">boolean con el valor para el campo mostrarAPI de la tabla doc_subtipoDocumento_atributo</param>
    ''' <returns>string con el resultado de la ejecucion de la función</returns>
    Public Function f_strInsertar_doc_subtipoDocumento_atributo(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_subtipoDocumento_atributo As String, ByVal p_int_id_subtipoDocumento As Integer, ByVal p_int_id_atributo As Integer, ByVal p_int_orden As Integer, ByVal p_bol_mostrarAPI As Boolean) As String

        ' p_int_id is sent as given, so an importer can supply the id. Any difference in what the
        ' procedure does with 0 compared with a real id is decided inside the procedure.
        Dim ds As New DataSet
        Dim ls_str_mensaje As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_subtipoDocumento_atributo")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(cmd, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_atributo", DbType.String, p_str_subtipoDocumento_atributo)
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, p_int_id_subtipoDocumento)
        m_db.AddInParameter(cmd, "@p_id_atributo", DbType.Int32, p_int_id_atributo)
        m_db.AddInParameter(cmd, "@p_orden", DbType.Int32, p_int_orden)
        m_db.AddInParameter(cmd, "@p_mostrarAPI", DbType.Boolean, p_bol_mostrarAPI)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ' Reads the result the same way as the function above, from the v_count of the last
            ' table's first row, with the same error-to-message handling.
            ls_str_mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            ls_str_mensaje = ex.Message
        End Try

        Return ls_str_mensaje

    End Function

    ''' <summary>
    ''' Función que actualiza un registro en la tabla doc_subtipoDocumento_atributo de la base de datos
    ''' </summary>
    ''' <param name="p_str_uid">string identificador del registro</param>
    ''' <param name="p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento">string con el valor para el campo subtipoDocumento de la tabla subtipoDocumento</param>
    ''' <param name="p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo">string con el valor para el campo subtipoDocumento_codigo de la tabla subtipoDocumento</param>
    ''' <param name="p_str_subtipoDocumento_atributo_atributo_atributo">string con el valor para el campo atributo de la tabla atributo</param>
    ''' <param name="p_str_subtipoDocumento_atributo_atributo_atributo_codigo">string para validar existencia del registro</param>
    ''' <returns>string con el resultado de la ejecucion de la función</returns>
    Public Function f_strActualizar_doc_subtipoDocumento_atributo_aux(ByVal p_str_uid As String, ByVal p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento As String, ByVal p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo As String, ByVal p_str_subtipoDocumento_atributo_atributo_atributo As String, ByVal p_str_subtipoDocumento_atributo_atributo_atributo_codigo As String) As String

        ' Identifies the attribute link by texts only: the uid plus the subtype name and code and
        ' the attribute name and code, with no numeric ids. The same procedure and parameters
        ' serve f_strInsertar_doc_subtipoDocumento_atributo_aux.
        Dim ds As New DataSet
        Dim ls_str_mensaje As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_subtipoDocumento_atributo_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento", DbType.String, p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_atributo_atributo_atributo", DbType.String, p_str_subtipoDocumento_atributo_atributo_atributo)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_atributo_atributo_atributo_codigo", DbType.String, p_str_subtipoDocumento_atributo_atributo_atributo_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ' Returns the v_count text from the last table, or the exception message when the
            ' call, the row lookup or the conversion fails.
            ls_str_mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            ls_str_mensaje = ex.Message
        End Try

        Return ls_str_mensaje

    End Function

    ''' <summary>
    ''' Función que inserta un registro en la tabla doc_subtipoDocumento_atributo de la base de datos
    ''' </summary>
    ''' <param name="p_str_uid">string identificador del registro</param>
    ''' <param name="p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento">string con el valor para el campo subtipoDocumento de la tabla subtipoDocumento</param>
    ''' <param name="p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo">string con el valor para el campo subtipoDocumento_codigo de la tabla subtipoDocumento</param>
    ''' <param name="p_str_subtipoDocumento_atributo_atributo_atributo">string con el valor para el campo atributo de la tabla atributo</param>
    ''' <param name="p_str_subtipoDocumento_atributo_atributo_atributo_codigo">string identificador del registro</param>
    ''' <returns>string con el resultado de la ejecucion de la función</returns>
    Public Function f_strInsertar_doc_subtipoDocumento_atributo_aux(ByVal p_str_uid As String, ByVal p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento As String, ByVal p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo As String, ByVal p_str_subtipoDocumento_atributo_atributo_atributo As String, ByVal p_str_subtipoDocumento_atributo_atributo_atributo_codigo As String) As String

        ' Body identical to f_strActualizar_doc_subtipoDocumento_atributo_aux. It sends five
        ' strings to ins_doc_subtipoDocumento_atributo_aux and relies on m_db being set.
        Dim ds As New DataSet
        Dim ls_str_mensaje As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_subtipoDocumento_atributo_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento", DbType.String, p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo", DbType.String, p_str_subtipoDocumento_atributo_subtipoDocumento_subtipoDocumento_codigo)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_atributo_atributo_atributo", DbType.String, p_str_subtipoDocumento_atributo_atributo_atributo)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_atributo_atributo_atributo_codigo", DbType.String, p_str_subtipoDocumento_atributo_atributo_atributo_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ' Same v_count read. A caller that needs to tell success from failure must check the
            ' content of the returned text, since both come back as a string.
            ls_str_mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            ls_str_mensaje = ex.Message
        End Try

        Return ls_str_mensaje

    End Function

    ''' <summary>
    ''' Función que actualiza un registro en la tabla doc_subtipoDocumento de la base de datos
    ''' </summary>
    ''' <param name="p_str_uid">string identificador del registro</param>
    ''' <param name="p_str_subtipoDocumento">string con el valor para el campo subtipoDocumento de la tabla subtipoDocumento</param>
    ''' <param name="p_str_subtipoDocumento_codigo">string con el valor para el campo subtipoDocumento_codigo de la tabla subtipoDocumento</param>
    ''' <param name="p_str_subtipoDocumento_tipoDocumento_tipoDocumento">string con el valor para el campo tipoDocumento de la tabla tipoDocumento</param>
    ''' <param name="p_str_subtipoDocumento_tipoDocumento_tipoDocumento_codigo">string para validar existencia del registro</param>
    ''' <returns>string con el resultado de la ejecucion de la función</returns>
    Public Function f_strActualizar_doc_subtipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_subtipoDocumento As String, ByVal p_str_subtipoDocumento_codigo As String, ByVal p_str_subtipoDocumento_tipoDocumento_tipoDocumento As String, ByVal p_str_subtipoDocumento_tipoDocumento_tipoDocumento_codigo As String) As String

        ' Sends the uid, the subtype name and code, and the parent document type's name and code
        ' to ins_doc_subtipoDocumento_aux. The parent type is identified by text rather than by
        ' a_int_id_tipoDocumento, and no a_ field of this instance is used.
        Dim ds As New DataSet
        Dim ls_str_mensaje As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_subtipoDocumento_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento", DbType.String, p_str_subtipoDocumento)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_codigo", DbType.String, p_str_subtipoDocumento_codigo)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_tipoDocumento_tipoDocumento", DbType.String, p_str_subtipoDocumento_tipoDocumento_tipoDocumento)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_tipoDocumento_tipoDocumento_codigo", DbType.String, p_str_subtipoDocumento_tipoDocumento_tipoDocumento_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ' Same last-table v_count read as the other importer functions. An empty final table
            ' or a NULL count comes back as an exception message instead of a number.
            ls_str_mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ds.Dispose()
        Catch ex As Exception
            ls_str_mensaje = ex.Message
        End Try

        Return ls_str_mensaje

    End Function

    ''' <summary>
    ''' Función que inserta un registro en la tabla doc_subtipoDocumento de la base de datos
    ''' </summary>
    ''' <param name="p_str_uid">string identificador del registro</param>
    ''' <param name="p_str_subtipoDocumento">string con el valor para el campo subtipoDocumento de la tabla subtipoDocumento</param>
    ''' <param name="p_str_subtipoDocumento_codigo">string con el valor para el campo subtipoDocumento_codigo de la tabla subtipoDocumento</param>
    ''' <param name="p_str_subtipoDocumento_tipoDocumento_tipoDocumento">string con el valor para el campo tipoDocumento de la tabla tipoDocumento</param>
    ''' <param name="p_str_subtipoDocumento_tipoDocumento_tipoDocumento_codigo">string identificador del registro</param>
    ''' <returns>string con el resultado de la ejecucion de la función</returns>
    Public Function f_strInsertar_doc_subtipoDocumento_aux(ByVal p_str_uid As String, ByVal p_str_subtipoDocumento As String, ByVal p_str_subtipoDocumento_codigo As String, ByVal p_str_subtipoDocumento_tipoDocumento_tipoDocumento As String, ByVal p_str_subtipoDocumento_tipoDocumento_tipoDocumento_codigo As String) As String

        ' Same command, parameters and result handling as
        ' f_strActualizar_doc_subtipoDocumento_aux, so the two are interchangeable from this side.
        Dim ds As New DataSet
        Dim ls_str_mensaje As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_subtipoDocumento_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento", DbType.String, p_str_subtipoDocumento)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_codigo", DbType.String, p_str_subtipoDocumento_codigo)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_tipoDocumento_tipoDocumento", DbType.String, p_str_subtipoDocumento_tipoDocumento_tipoDocumento)
        m_db.AddInParameter(cmd, "@p_subtipoDocumento_tipoDocumento_tipoDocumento_codigo", DbType.String, p_str_subtipoDocumento_tipoDocumento_tipoDocumento_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ' Returns the v_count text of the last table's first row, or the caught exception's
            ' message.
            ls_str_mensaje = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ' Disposal happens only after a successful read. On an exception the DataSet is not
            ' disposed here.
            ds.Dispose()
        Catch ex As Exception
            ls_str_mensaje = ex.Message
        End Try

        Return ls_str_mensaje

    End Function

#End Region

End Class
End Namespace
