' Reads and writes link rows that tie a replacement to catalog equipment, and optionally to an
' equipment version, through stored procedures. The write methods report failures as returned text
' rather than by throwing. Each instance holds public working fields and private backup copies.
' The loading constructor fills both, so f_strActualizar can send only the columns that changed.
' f_strActivar and f_strInsertar act on the working fields, and the three sync methods drive them:
' they load the current rows with the shared query, deactivate existing rows, then reactivate each
' requested match or insert a new row. Two of the sync methods run inside one transaction and
' commit only when no error text was gathered.
Imports System.Xml.Serialization
Imports System.Data.Common
Imports System.Data
Imports System.Data.SqlClient
Namespace capadatos.samm_datos
''' <summary>
''' The class is marked Serializable, but the database field m_db is NonSerialized, so a
''' deserialized instance arrives without a database object.
''' </summary>
<Serializable()> Public Class cat_reemplazo_catalogo_equipo
#Region "Declaraciones"
    'Variables publicas
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' Working values read and written by the public methods; the matching m_ backups below hold
    ''' what was loaded, and f_strActualizar compares the two.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_reemplazo_catalogo_equipo As String = ""
    Public a_int_id_reemplazo As Integer = 0
    ''' <summary>
    ''' The _aux strings are display values filled only by f_str_enlazarAuxiliares; no write method
    ''' sends them.
    ''' </summary>
    Public a_str_reemplazo_aux As String = ""
    Public a_int_id_versionEquipo As Integer = 0
    Public a_str_versionEquipo_aux As String = ""
    Public a_int_id_catalogo_equipo As Integer = 0
    Public a_str_catalogo_equipo_aux As String = ""

    'Variables de respaldo
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' Backups are set only by the loading constructor, which copies each loaded column into both
    ''' the working field and its backup. With the one-argument constructor they keep their
    ''' defaults, so f_strActualizar sends each working field that differs from those defaults.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_reemplazo_catalogo_equipo As String = ""
    Private m_int_id_reemplazo As Integer = 0
    Private m_str_reemplazo_aux As String = ""
    Private m_int_id_versionEquipo As Integer = 0
    Private m_str_versionEquipo_aux As String = ""
    Private m_int_id_catalogo_equipo As Integer = 0
    Private m_str_catalogo_equipo_aux As String = ""
    ''' <summary>
    ''' uid and eid exist only as backups: they are set from the loaded row or by f_strInsertar, and
    ''' read through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""

    ''' <summary>
    ''' User id passed to every write as the modifying user, and to f_strInsertar as the creating
    ''' user too.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    'Variables de acceso a datos
    <NonSerialized()> Private m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
#End Region
    'Funciones públicas
#Region "Funciones Públicas"
    ''' <summary>
    ''' version_equipo is a two-row array: row 0 holds version ids and row 1 catalog equipment ids,
    ''' one pair per column. Unlike the other two sync methods it passes no transaction, so each
    ''' activation or insert takes effect on its own and a failure midway leaves earlier changes in
    ''' place.
    ''' </summary>
    Public Function f_str_actualizarXVersionXReemplazo(ByVal version_equipo(,) As Integer, ByVal p_int_cat_reemplazo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String

        ' The column list aliases [id_catalogo.equipo] as id_equipo, the name the matching loop
        ' reads; the filter is built as condition text, e.g. [id_reemplazo]=4.
        Dim p_dttBDReemplazoCatalogo As DataTable = f_dttcat_reemplazo_catalogo_equipos("[id_reemplazo]=" & p_int_cat_reemplazo, "", "id,[id_catalogo.equipo] as id_equipo,id_versionequipo,active", p_str_eid)
        Dim p_str_error As String = ""
        ' a_bol_active is set once before the loop, so every f_strActivar call here sends False.
        ' Only rows with a nonzero version are deactivated; rows with version 0 keep their state.
        a_bol_active = False
        For Each fila_bd As DataRow In p_dttBDReemplazoCatalogo.Rows
            If fila_bd.Item("id_versionequipo") <> 0 Then
                a_int_id = CInt(fila_bd.Item("id"))
                p_str_error &= f_strActivar()
            End If
        Next

        Dim i As Integer = 0
        ' GetLongLength(1) counts columns, so a 2x3 array gives three pairs; an array with zero
        ' columns skips the loop and only the deactivation above happens.
        While i < version_equipo.GetLongLength(1)

            ' a_bol_active doubles as the found flag and the value f_strActivar sends, so it must
            ' be False before searching and True before the reactivation call.
            a_bol_active = False
            For Each fila_bd As DataRow In p_dttBDReemplazoCatalogo.Rows
                ' A row matches only when both ids agree; e.g. column (3, 12) reactivates the row
                ' with id_versionequipo 3 and id_equipo 12, and Exit For stops at the first such
                ' row.
                If version_equipo(0, i) = fila_bd.Item("id_versionequipo") And version_equipo(1, i) = fila_bd.Item("id_equipo") Then
                    a_bol_active = True
                    a_int_id = CInt(fila_bd.Item("id"))
                    p_str_error &= f_strActivar()
                    Exit For
                End If
            Next
            If Not a_bol_active Then
                ' No match: the working fields are reused to insert a new row, and
                ' a_str_reemplazo_catalogo_equipo keeps whatever value the instance already holds.
                a_int_id_reemplazo = p_int_cat_reemplazo
                a_int_id_catalogo_equipo = version_equipo(1, i)
                a_int_id_versionEquipo = version_equipo(0, i)
                ' A pair with equipment id 0 or below is skipped, so it neither inserts a row nor
                ' adds error text.
                If (a_int_id_catalogo_equipo > 0) Then
                    p_str_error &= f_strInsertar(p_str_uid, p_str_eid)
                End If
            End If

            i += 1
        End While

        ' Returns the messages gathered from f_strActivar and f_strInsertar, or an empty string
        ' when none failed.
        Return p_str_error
    End Function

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
    ''' Creates an empty instance for inserts; all working and backup fields keep their defaults.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads one record by id through the reg_ procedure; if no row comes back, the fields keep
    ''' their defaults and no error is raised.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim dtrLector As SqlDataReader = Nothing

        Dim p_dbcSelect As DbCommand
        ' The command text is the procedure name; setting CommandType to StoredProcedure makes it
        ' run as a procedure call rather than as SQL text.
        p_dbcSelect = m_db.GetSqlStringCommand("reg_cat_reemplazo_catalogo_equipo")
        p_dbcSelect.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(p_dbcSelect, "@p_id", DbType.Int32, p_id)

        Try
            dtrLector = m_db.ExecuteReader(p_dbcSelect)
            If dtrLector.Read Then
                ' Each column is copied only when it is not DBNull, so a null leaves the field at
                ' its default; the type-name check is how DBNull is detected here.
                If dtrLector("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = CInt(dtrLector("id"))
                    m_int_id = a_int_id
                End If
                If dtrLector("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = dtrLector("uid")
                End If
                If dtrLector("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = dtrLector("eid")
                End If
                If dtrLector("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = CBool(dtrLector("active"))
                    m_bol_active = a_bol_active
                End If
                If dtrLector("reemplazo_catalogo.equipo").GetType.ToString <> "System.DBNull" Then
                    a_str_reemplazo_catalogo_equipo = dtrLector("reemplazo_catalogo.equipo")
                    m_str_reemplazo_catalogo_equipo = a_str_reemplazo_catalogo_equipo
                End If
                If dtrLector("id_reemplazo").GetType.ToString <> "System.DBNull" Then
                    a_int_id_reemplazo = CInt(dtrLector("id_reemplazo"))
                    m_int_id_reemplazo = a_int_id_reemplazo
                End If
                If dtrLector("id_versionEquipo").GetType.ToString <> "System.DBNull" Then
                    a_int_id_versionEquipo = CInt(dtrLector("id_versionEquipo"))
                    m_int_id_versionEquipo = a_int_id_versionEquipo
                End If
                If dtrLector("id_catalogo.equipo").GetType.ToString <> "System.DBNull" Then
                    a_int_id_catalogo_equipo = CInt(dtrLector("id_catalogo.equipo"))
                    m_int_id_catalogo_equipo = a_int_id_catalogo_equipo
                End If
            End If
        Catch ex As Exception
            If dtrLector IsNot Nothing Then
                If Not dtrLector.IsClosed Then dtrLector.Close()
            End If
            ' Wraps the failure with the class name. The reader was already closed above, and the
            ' IsClosed check in Finally keeps it from being closed twice.
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If dtrLector IsNot Nothing Then
                If Not dtrLector.IsClosed Then dtrLector.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Always sends the id and the modifying user; every other column is sent only when its working
    ''' value differs from its backup. Failures come back as the bare exception message. An empty
    ''' result means no exception was raised, not that a row changed, since the affected count is
    ''' not checked.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim p_int_registros As Integer
        Dim p_str_error As String = ""
        ' Creación del comando para llamar al procedimiento almacenado
        Dim p_dbcUpdate As DbCommand
        p_dbcUpdate = m_db.GetSqlStringCommand("upd_cat_reemplazo_catalogo_equipo")
        p_dbcUpdate.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(p_dbcUpdate, "@p_id", DbType.Int32, a_int_id)
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(p_dbcUpdate, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If (a_str_reemplazo_catalogo_equipo <> m_str_reemplazo_catalogo_equipo) Then
            m_db.AddInParameter(p_dbcUpdate, "@p_reemplazo_catalogo_equipo", DbType.String, a_str_reemplazo_catalogo_equipo)
        End If
        If a_int_id_reemplazo <> m_int_id_reemplazo Then
            m_db.AddInParameter(p_dbcUpdate, "@p_id_reemplazo", DbType.Int32, a_int_id_reemplazo)
        End If
        If a_int_id_versionEquipo <> m_int_id_versionEquipo Then
            m_db.AddInParameter(p_dbcUpdate, "@p_id_versionEquipo", DbType.Int32, a_int_id_versionEquipo)
        End If
        If a_int_id_catalogo_equipo <> m_int_id_catalogo_equipo Then
            m_db.AddInParameter(p_dbcUpdate, "@p_id_catalogo_equipo", DbType.Int32, a_int_id_catalogo_equipo)
        End If
        m_db.AddInParameter(p_dbcUpdate, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' With a transaction the update joins it and is committed or rolled back by the
            ' transaction's owner; without one it runs by itself.
            If p_trn IsNot Nothing Then
                p_int_registros = m_db.ExecuteNonQuery(p_dbcUpdate, p_trn)
            Else
                p_int_registros = m_db.ExecuteNonQuery(p_dbcUpdate)
            End If
        Catch ex As Exception
            ' Manejo de errores en caso de excepción
            p_str_error = ex.Message
        End Try
        Return p_str_error
    End Function
    ''' <summary>
    ''' Inserts a new row from the working fields and stores the returned id in a_int_id; the given
    ''' uid and eid also replace the instance's stored ones. The backups are not updated, so a later
    ''' f_strActualizar compares against the previous values.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Because m_db is NonSerialized, an instance restored from serialization arrives without
        ' it; this is the only method here that rebuilds it.
        If m_db Is Nothing Then m_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())
        Dim p_dtrReader As SqlDataReader = Nothing
        Dim p_dbcInsert As DbCommand
        Dim p_str_Error As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        p_dbcInsert = m_db.GetSqlStringCommand("ins_cat_reemplazo_catalogo_equipo")
        p_dbcInsert.CommandType = CommandType.StoredProcedure

        ' Definición de parámetros de entrada

        m_db.AddInParameter(p_dbcInsert, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(p_dbcInsert, "@p_eid", DbType.String, m_str_eid)

        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo", DbType.String, a_str_reemplazo_catalogo_equipo)
        m_db.AddInParameter(p_dbcInsert, "@p_id_reemplazo", DbType.Int32, a_int_id_reemplazo)
        m_db.AddInParameter(p_dbcInsert, "@p_id_versionEquipo", DbType.Int32, a_int_id_versionEquipo)
        m_db.AddInParameter(p_dbcInsert, "@p_id_catalogo_equipo", DbType.Int32, a_int_id_catalogo_equipo)
        m_db.AddInParameter(p_dbcInsert, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(p_dbcInsert, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            ' Ejecución del comando SQL
            If p_trn IsNot Nothing Then
                ' The procedure returns the new id as a result row, so ExecuteReader is used
                ' instead of ExecuteNonQuery.
                p_dtrReader = m_db.ExecuteReader(p_dbcInsert, p_trn)
            Else
                p_dtrReader = m_db.ExecuteReader(p_dbcInsert)
            End If
            If p_dtrReader.Read Then
                a_int_id = p_dtrReader.Item("id")
            Else
                ' Finishing without an exception but with no row is still reported as text, so
                ' callers that check for empty text treat it as a failure.
                p_str_Error = "No se insertó el registro"
            End If
        Catch ex As Exception
            ' Manejo de errores en caso de excepción
            p_str_Error = ex.Message
        Finally
            ' Bloque que siempre se ejecuta, haya o no error
            If p_dtrReader IsNot Nothing Then
                If Not p_dtrReader.IsClosed Then
                    p_dtrReader.Close()
                End If
            End If
        End Try

        Return p_str_Error
    End Function

    ''' <summary>
    ''' Sets only the active flag of row a_int_id to the current a_bol_active; the sync methods set
    ''' both fields before each call. Errors come back prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim p_int_registros As Integer
        Dim p_str_error As String = ""

        ' Creación del comando para llamar al procedimiento almacenado
        Dim p_dbcUpdate As DbCommand
        p_dbcUpdate = m_db.GetSqlStringCommand("act_cat_reemplazo_catalogo_equipo")
        p_dbcUpdate.CommandType = CommandType.StoredProcedure

        ' Definición de parámetros de entrada
        m_db.AddInParameter(p_dbcUpdate, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(p_dbcUpdate, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(p_dbcUpdate, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' Ejecución del comando SQL
            If p_trn IsNot Nothing Then
                p_int_registros = m_db.ExecuteNonQuery(p_dbcUpdate, p_trn)
            Else
                p_int_registros = m_db.ExecuteNonQuery(p_dbcUpdate)
            End If
        Catch ex As Exception
            ' Manejo de errores en caso de excepción
            p_str_error = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try

        Return p_str_error
    End Function

    ''' <summary>
    ''' Shared variant for callers that hold only raw values: the id and flag arrive as strings, and
    ''' it builds its own Database object instead of using an instance.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim p_int_registros As Integer
        Dim p_str_error As String = ""

        ' Creación del objeto de base de datos local
        Dim p_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        p_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())

        ' Creación del comando para llamar al procedimiento almacenado
        Dim p_dbcUpdate As DbCommand
        p_dbcUpdate = p_db.GetSqlStringCommand("act_cat_reemplazo_catalogo_equipo")
        p_dbcUpdate.CommandType = CommandType.StoredProcedure

        ' Definición de parámetros de entrada
        p_db.AddInParameter(p_dbcUpdate, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive; "1", "" or "false" all become True.
        p_db.AddInParameter(p_dbcUpdate, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        p_db.AddInParameter(p_dbcUpdate, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            ' Ejecución del comando SQL
            If p_trn IsNot Nothing Then
                p_int_registros = p_db.ExecuteNonQuery(p_dbcUpdate, p_trn)
            Else
                p_int_registros = p_db.ExecuteNonQuery(p_dbcUpdate)
            End If
        Catch ex As Exception
            ' Manejo de errores en caso de excepción
            p_str_error = " - f_strActivarXID : " & ex.Message
        End Try

        Return p_str_error
    End Function

    Public Shared Function f_dttcat_reemplazo_catalogo_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim p_dtsReemplazo_catalogo_equipos As New DataSet
        Dim p_dbcSelect As DbCommand
        ' Creación del objeto de base de datos local
        Dim p_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        p_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            p_dbcSelect = p_db.GetSqlStringCommand("sel_cat_reemplazo_catalogo_equipos")
        Else
            p_dbcSelect = p_db.GetSqlStringCommand("sel_cat_reemplazo_catalogo_equipos_m")
            p_db.AddInParameter(p_dbcSelect, "@p_eid", DbType.String, p_str_eid)
        End If

        p_dbcSelect.CommandType = CommandType.StoredProcedure
        If p_str_filtro <> "" Then
            p_db.AddInParameter(p_dbcSelect, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            p_db.AddInParameter(p_dbcSelect, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            p_db.AddInParameter(p_dbcSelect, "@p_campos", DbType.String, p_str_campos)
        End If
        Try
            p_dtsReemplazo_catalogo_equipos = p_db.ExecuteDataSet(p_dbcSelect)
            ' Only the first result table is returned, renamed; any further tables from the
            ' procedure are dropped.
            p_dtsReemplazo_catalogo_equipos.Tables(0).TableName = "cat_reemplazo_catalogo.equipo"
            Return p_dtsReemplazo_catalogo_equipos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttcat_reemplazo_catalogo.equipos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same eid switch as the select method but takes no filter, order or column list, and
    ''' names the table with an underscore instead of a dot.
    ''' </summary>
    Public Shared Function f_dttListacat_reemplazo_catalogo_equipos(ByVal p_str_eid As String) As DataTable
        Dim p_dtsReemplazo_catalogo_equipos As New DataSet
        Dim p_dbcSelect As DbCommand
        ' Creación del objeto de base de datos local
        Dim p_db As Microsoft.Practices.EnterpriseLibrary.Data.Database
        p_db = capadatos.conexion.CrearBaseDatos(New capadatos.conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            p_dbcSelect = p_db.GetSqlStringCommand("lis_cat_reemplazo_catalogo_equipos")
        Else
            p_dbcSelect = p_db.GetSqlStringCommand("lis_cat_reemplazo_catalogo_equipos_m")
            p_db.AddInParameter(p_dbcSelect, "@p_eid", DbType.String, p_str_eid)
        End If
        p_dbcSelect.CommandType = CommandType.StoredProcedure
        Try
            p_dtsReemplazo_catalogo_equipos = p_db.ExecuteDataSet(p_dbcSelect)
            p_dtsReemplazo_catalogo_equipos.Tables(0).TableName = "cat_reemplazo_catalogo_equipo"
            Return p_dtsReemplazo_catalogo_equipos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListacat_reemplazo_catalogo.equipos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills the three _aux display strings for a_int_id; they change only when the result is
    ''' exactly one table with one row, otherwise earlier values remain.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim p_dtsAuxiliarReemplazoCatalogoEquipos As New DataSet
        Dim p_dbcSelect As DbCommand
        p_dbcSelect = m_db.GetSqlStringCommand("reg_cat_reemplazo_catalogo_equipo_aux")
        p_dbcSelect.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(p_dbcSelect, "@p_id", DbType.Int32, a_int_id)
        Try
            p_dtsAuxiliarReemplazoCatalogoEquipos = m_db.ExecuteDataSet(p_dbcSelect)
            If p_dtsAuxiliarReemplazoCatalogoEquipos.Tables.Count = 1 AndAlso _
                p_dtsAuxiliarReemplazoCatalogoEquipos.Tables(0).Rows.Count = 1 Then
                ' A DBNull in any of these columns fails the implicit string conversion and
                ' surfaces as the wrapped exception below.
                a_str_reemplazo_aux = p_dtsAuxiliarReemplazoCatalogoEquipos.Tables(0).Rows(0)("reemplazo")
                a_str_versionEquipo_aux = p_dtsAuxiliarReemplazoCatalogoEquipos.Tables(0).Rows(0)("versionEquipo")
                a_str_catalogo_equipo_aux = p_dtsAuxiliarReemplazoCatalogoEquipos.Tables(0).Rows(0)("catalogo_equipo")
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Calls the same ins_..._aux procedure with the same parameters as
    ''' f_strInsertar_cat_reemplazo_catalogo_equipo_aux, so the two behave alike.
    ''' </summary>
    Public Function f_strActualizar_cat_reemplazo_catalogo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo As String, ByVal p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo As String, ByVal p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo As String, ByVal p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo As String, ByVal p_str_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo As String) As String
        Dim p_dtsAuxiliarReemplazoCatalogoEquipos As New DataSet
        Dim p_str_resultado_insert_aux As String = ""
        Dim p_dbcInsert As DbCommand
        p_dbcInsert = m_db.GetSqlStringCommand("ins_cat_reemplazo_catalogo_equipo_aux")
        p_dbcInsert.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(p_dbcInsert, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo_reemplazo_reemplazo", DbType.String, p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo)
        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo", DbType.String, p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo)
        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo_versionEquipo_versionEquipo", DbType.String, p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo)
        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo", DbType.String, p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo)
        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo)
        Try
            p_dtsAuxiliarReemplazoCatalogoEquipos = m_db.ExecuteDataSet(p_dbcInsert)
            ' v_count comes from the first row of the last result table. The returned string holds
            ' either that value or an exception message, and an empty last table also ends up as a
            ' message.
            p_str_resultado_insert_aux = p_dtsAuxiliarReemplazoCatalogoEquipos.Tables.Item(p_dtsAuxiliarReemplazoCatalogoEquipos.Tables.Count - 1).Rows(0).Item("v_count")
            p_dtsAuxiliarReemplazoCatalogoEquipos.Dispose()
        Catch EX As Exception
            p_str_resultado_insert_aux = EX.Message
        End Try

        Return p_str_resultado_insert_aux
    End Function

    ''' <summary>
    ''' Sends the uid plus the replacement, version and equipment names and codes, all as text; it
    ''' returns v_count from the last result table, or the exception message.
    ''' </summary>
    Public Function f_strInsertar_cat_reemplazo_catalogo_equipo_aux(ByVal p_str_uid As String, ByVal p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo As String, ByVal p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo As String, ByVal p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo As String, ByVal p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo As String, ByVal p_str_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo As String) As String
        Dim p_dtsAuxiliarReemplazoCatalogoEquipos As New DataSet
        Dim p_str_resultado_insert_aux As String = ""
        Dim p_dbcInsert As DbCommand
        p_dbcInsert = m_db.GetSqlStringCommand("ins_cat_reemplazo_catalogo_equipo_aux")
        p_dbcInsert.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(p_dbcInsert, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo_reemplazo_reemplazo", DbType.String, p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo)
        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo", DbType.String, p_str_reemplazo_catalogo_equipo_reemplazo_reemplazo_codigo)
        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo_versionEquipo_versionEquipo", DbType.String, p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo)
        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo", DbType.String, p_str_reemplazo_catalogo_equipo_versionEquipo_versionEquipo_codigo)
        m_db.AddInParameter(p_dbcInsert, "@p_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_reemplazo_catalogo_equipo_catalogo_equipo_catalogo_equipo)
        Try
            p_dtsAuxiliarReemplazoCatalogoEquipos = m_db.ExecuteDataSet(p_dbcInsert)
            p_str_resultado_insert_aux = p_dtsAuxiliarReemplazoCatalogoEquipos.Tables.Item(p_dtsAuxiliarReemplazoCatalogoEquipos.Tables.Count - 1).Rows(0).Item("v_count")
            p_dtsAuxiliarReemplazoCatalogoEquipos.Dispose()
        Catch EX As Exception
            p_str_resultado_insert_aux = EX.Message
        End Try

        Return p_str_resultado_insert_aux
    End Function

    ''' <summary>
    ''' Makes the active links for one replacement match catalogo_equipo inside one transaction:
    ''' existing rows are deactivated, requested ids found among them are reactivated, and the rest
    ''' are inserted. E.g. with rows for equipment 5 and 7 and input {7, 9}, row 5 stays inactive,
    ''' row 7 is reactivated and a row for 9 is inserted.
    ''' </summary>
    Public Function f_str_actualizarXreemplazo(ByVal catalogo_equipo() As Integer, ByVal p_int_idreemplazo As Integer, p_str_eid As String, ByVal p_str_uid As String) As String
        Dim p_dtbConexion As System.Data.Common.DbConnection
        Dim p_trnTransaccion As System.Data.Common.DbTransaction
        Dim p_str_error As String = ""

        p_dtbConexion = m_db.CreateConnection()
        Using p_dtbConexion
            Try
                p_dtbConexion.Open()
                ' If Open throws, the transaction is never assigned, which is why the Catch checks
                ' it for Nothing.
                p_trnTransaccion = p_dtbConexion.BeginTransaction

                'LOGICA PROPIA DEL NEGOCIO################################################
                Dim p_dttBDReemplazoCatalogo As DataTable = f_dttcat_reemplazo_catalogo_equipos("[id_reemplazo]=" & p_int_idreemplazo, "", "id,[id_catalogo.equipo],active", p_str_eid)
                ' Set once, so every call in this loop sends False: all rows for the replacement
                ' are deactivated before any reactivation.
                a_bol_active = False
                For Each fila_bd As DataRow In p_dttBDReemplazoCatalogo.Rows
                    a_int_id = CInt(fila_bd.Item("id"))
                    ' f_strActivar and f_strInsertar return failures as text instead of throwing.
                    ' Their messages are appended, and any message leads to a Rollback instead
                    ' of the Commit.
                    p_str_error &= f_strActivar(p_trnTransaccion)
                Next
                ' Duplicate ids in the input reactivate the same row twice or, if no row matches,
                ' insert twice, since the loaded table is not refreshed after an insert.
                For Each catalogo_equipo_id As Integer In catalogo_equipo
                    a_bol_active = False
                    For Each fila_bd As DataRow In p_dttBDReemplazoCatalogo.Rows
                        If catalogo_equipo_id = fila_bd.Item("id_catalogo.equipo") Then
                            a_bol_active = True
                            a_int_id = CInt(fila_bd.Item("id"))
                            p_str_error &= f_strActivar(p_trnTransaccion)
                            Exit For
                        End If
                    Next
                    If Not a_bol_active Then
                        ' Only the replacement and equipment are set before inserting; the version
                        ' id and name keep whatever the instance holds, and f_strInsertar
                        ' overwrites a_int_id with the new row's id.
                        a_int_id_reemplazo = p_int_idreemplazo
                        a_int_id_catalogo_equipo = catalogo_equipo_id
                        p_str_error &= f_strInsertar(p_str_uid, p_str_eid, p_trnTransaccion)
                    End If
                Next


                '########################################################################
                If p_str_error = "" Then
                    ' Commit happens only when every call returned empty text; a single message
                    ' rolls back all deactivations, reactivations and inserts together.
                    p_trnTransaccion.Commit()
                Else
                    p_trnTransaccion.Rollback()
                End If
            Catch EX As Exception
                Try
                    If p_trnTransaccion IsNot Nothing Then p_trnTransaccion.Rollback()
                    ' The exception message is appended after any text already gathered; if
                    ' Rollback itself fails, its type and message are added instead.
                    p_str_error &= EX.Message
                Catch exRollback As Exception
                    p_str_error &= "Rollback Exception Type: " & exRollback.GetType.ToString
                    p_str_error &= " - Message: " & exRollback.Message
                End Try
            Finally
                p_dtbConexion.Close()
            End Try
        End Using
        Return p_str_error
    End Function
    ''' <summary>
    ''' Mirrors f_str_actualizarXreemplazo with the roles swapped: rows are loaded by catalog
    ''' equipment, reemplazo lists the replacement ids to keep active, and missing ones are inserted
    ''' for this equipment in the same transaction.
    ''' </summary>
    Public Function f_str_actualizarXcatalogo_equipo(ByVal reemplazo() As Integer, ByVal p_int_idcatalogo_equipo As Integer, p_str_eid As String, ByVal p_str_uid As String) As String
        Dim p_dtbConexion As System.Data.Common.DbConnection
        Dim p_trnTransaccion As System.Data.Common.DbTransaction
        Dim p_str_error As String = ""

        p_dtbConexion = m_db.CreateConnection()
        Using p_dtbConexion
            Try
                p_dtbConexion.Open()
                p_trnTransaccion = p_dtbConexion.BeginTransaction

                'LOGICA PROPIA DEL NEGOCIO################################################
                Dim p_dttBDcatalogo_equipo As DataTable = f_dttcat_reemplazo_catalogo_equipos("[id_catalogo.equipo]=" & p_int_idcatalogo_equipo, "", "id,[id_reemplazo],active", p_str_eid)
                a_bol_active = False
                For Each fila_bd As DataRow In p_dttBDcatalogo_equipo.Rows
                    a_int_id = CInt(fila_bd.Item("id"))
                    p_str_error &= f_strActivar(p_trnTransaccion)
                Next
                For Each reemplazo_id As Integer In reemplazo
                    a_bol_active = False
                    For Each fila_bd As DataRow In p_dttBDcatalogo_equipo.Rows
                        ' Compares the Integer with the DataRow value, an Object, and Exit For
                        ' reactivates only the first matching row.
                        If reemplazo_id = fila_bd.Item("id_reemplazo") Then
                            a_bol_active = True
                            a_int_id = CInt(fila_bd.Item("id"))
                            p_str_error &= f_strActivar(p_trnTransaccion)
                            Exit For
                        End If
                    Next
                    If Not a_bol_active Then
                        a_int_id_catalogo_equipo = p_int_idcatalogo_equipo
                        a_int_id_reemplazo = reemplazo_id
                        p_str_error &= f_strInsertar(p_str_uid, p_str_eid, p_trnTransaccion)
                    End If
                Next


                '########################################################################
                If p_str_error = "" Then
                    p_trnTransaccion.Commit()
                Else
                    p_trnTransaccion.Rollback()
                End If
            Catch EX As Exception
                Try
                    If p_trnTransaccion IsNot Nothing Then p_trnTransaccion.Rollback()
                    p_str_error &= EX.Message
                Catch exRollback As Exception
                    p_str_error &= "Rollback Exception Type: " & exRollback.GetType.ToString
                    p_str_error &= " - Message: " & exRollback.Message
                End Try
            Finally
                p_dtbConexion.Close()
            End Try
        End Using
        Return p_str_error
    End Function

#End Region

End Class
End Namespace
