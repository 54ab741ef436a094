' Data-access class for one ejecutor–archivo link row, mapping its columns to public fields and
' calling SQL Server stored procedures through an Enterprise Library Database built from the
' conexion connection string. The load constructor reads a row and copies each column into both a
' public a_ field and a private m_ snapshot. f_strActualizar then sends only the fields whose a_
' value differs from that snapshot. f_strActualizar, f_strInsertar and the activation methods
' return an empty string when the database call succeeds and the error text when it fails, while
' the load constructor, the listing functions and f_str_enlazarAuxiliares throw wrapped
' exceptions. The two actualizarX methods reuse the instance fields as working variables to
' rebuild all the links of one ejecutor or one archivo inside a single transaction.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Namespace capadatos.samm_datos

<Serializable()>
Public Class pro_ejecutor_archivo

    ''' <summary>
    ''' Public a_ fields are the values callers read and edit, and every write method takes its
    ''' inputs from them. Dates are kept as strings with a 1/1/1900 default, and the two _aux
    ''' strings are display text filled only by f_str_enlazarAuxiliares.
    ''' </summary>
    Public a_int_id As Int32 = 0
    Public a_bol_active As Boolean = True
    Public a_str_ejecutor_archivo As String = ""
    Public a_bol_revisado As Boolean = False
    Public a_bol_aprobado As Boolean = False
    Public a_str_fecha_revision As String = "1/1/1900"
    Public a_str_fecha_aprobacion As String = "1/1/1900"
    Public a_int_id_archivo As Int32 = 0
    Public a_str_archivo_aux As String = ""
    Public a_int_id_ejecutores As Int32 = 0
    Public a_str_ejecutores_aux As String = ""

    ''' <summary>
    ''' The m_ fields that mirror a_ fields hold the values as loaded by the id constructor, and
    ''' f_strActualizar compares each pair to decide which parameters to send. Neither insert nor
    ''' update refreshes them, so they keep the loaded values, or these defaults, for the object's
    ''' lifetime.
    ''' </summary>
    Private m_int_id As Int32 = 0
    Private m_bol_active As Boolean = True
    Private m_str_ejecutor_archivo As String = ""
    Private m_bol_revisado As Boolean = False
    Private m_bol_aprobado As Boolean = False
    Private m_str_fecha_revision As String = "1/1/1900"
    Private m_str_fecha_aprobacion As String = "1/1/1900"
    Private m_int_id_archivo As Int32 = 0
    Private m_str_archivo_aux As String = ""
    Private m_int_id_ejecutores As Int32 = 0
    Private m_str_ejecutores_aux As String = ""
    ''' <summary>
    ''' Set only by the load constructor or by f_strInsertar, and exposed through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Passed to every write procedure as the modifying user, and by f_strInsertar as the creating
    ''' user too.
    ''' </summary>
    Private m_int_id_usuario_modifico As Int32 = 0

    ''' <summary>
    ''' Excluded from serialization, so a deserialized object has no Database. Only f_strInsertar
    ''' rebuilds it when missing; every other instance method needs it set by a constructor.
    ''' </summary>
    <NonSerialized()> Private m_db As Database = Nothing

    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function

    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Int32
        Return m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Builds an empty object for inserting: only the connection and the modifying user are set,
    ''' and all fields keep their defaults.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Int32)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loads one row by id through reg_pro_ejecutor_archivo. If no row comes back, nothing is
    ''' copied and a_int_id stays 0. A database error is rethrown with the class name prefixed after
    ''' the reader is closed.
    ''' </summary>
    Sub New(ByVal p_id As Int32, ByVal p_int_idUsuarioModifico As Int32)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim dr As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_pro_ejecutor_archivo")
        cmd.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

        Try
            dr = m_db.ExecuteReader(cmd)

            If dr.Read Then

                ' Each column is copied only when it is not DBNull, which is tested by the runtime
                ' type name. A null column leaves both the a_ field and its m_ snapshot at the
                ' default.
                If dr("id").GetType().ToString() <> "System.DBNull" Then
                    a_int_id = CInt(dr("id"))
                    ' Copying into the snapshot as well makes the a_ and m_ values equal, so a
                    ' field the caller leaves untouched is not sent by f_strActualizar.
                    m_int_id = a_int_id
                End If
                ' uid and eid have no public field and are reachable only through f_str_getUid and
                ' f_str_getEid.
                If dr("uid").GetType().ToString() <> "System.DBNull" Then
                    m_str_uid = CStr(dr("uid"))
                End If
                If dr("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = CStr(dr("eid"))
                End If
                If dr("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = CBool(dr("active"))
                    m_bol_active = a_bol_active
                End If
                If dr("ejecutor_archivo").GetType().ToString() <> "System.DBNull" Then
                    a_str_ejecutor_archivo = CStr(dr("ejecutor_archivo"))
                    m_str_ejecutor_archivo = a_str_ejecutor_archivo
                End If
                If dr("revisado").GetType().ToString() <> "System.DBNull" Then
                    a_bol_revisado = CBool(dr("revisado"))
                    m_bol_revisado = a_bol_revisado
                End If
                If dr("aprobado").GetType().ToString() <> "System.DBNull" Then
                    a_bol_aprobado = CBool(dr("aprobado"))
                    m_bol_aprobado = a_bol_aprobado
                End If
                If dr("fecha_revision").GetType().ToString() <> "System.DBNull" Then
                    a_str_fecha_revision = CStr(dr("fecha_revision"))
                    m_str_fecha_revision = a_str_fecha_revision
                End If
                If dr("fecha_aprobacion").GetType().ToString() <> "System.DBNull" Then
                    a_str_fecha_aprobacion = CStr(dr("fecha_aprobacion"))
                    m_str_fecha_aprobacion = a_str_fecha_aprobacion
                End If
                If dr("id_archivo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_archivo = CInt(dr("id_archivo"))
                    m_int_id_archivo = a_int_id_archivo
                End If
                If dr("id_ejecutores").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_ejecutores = CInt(dr("id_ejecutores"))
                    m_int_id_ejecutores = a_int_id_ejecutores
                End If
            End If
        Catch ex As System.Exception
            If dr IsNot Nothing Then
                If Not dr.IsClosed() Then
                    dr.Close()
                End If
            End If

            Throw New System.Exception(Me.GetType().Name & "- New   : " + ex.Message)
        Finally
            If dr IsNot Nothing Then
                If Not dr.IsClosed() Then
                    dr.Close()
                End If
            End If
        End Try

    End Sub

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim li_afectadas As Integer
        Dim ls_sql As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_pro_ejecutor_archivo")

        cmd.CommandType = CommandType.StoredProcedure

        ' The id is always sent, even when unchanged, because it identifies the row.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_ejecutor_archivo <> m_str_ejecutor_archivo Then
            m_db.AddInParameter(cmd, "@p_ejecutor_archivo", DbType.String, a_str_ejecutor_archivo)
        End If
        If a_bol_revisado <> m_bol_revisado Then
            m_db.AddInParameter(cmd, "@p_revisado", DbType.Boolean, a_bol_revisado)
        End If
        If a_bol_aprobado <> m_bol_aprobado Then
            m_db.AddInParameter(cmd, "@p_aprobado", DbType.Boolean, a_bol_aprobado)
        End If
        If a_str_fecha_revision <> m_str_fecha_revision Then
            m_db.AddInParameter(cmd, "@p_fecha_revision", DbType.String, a_str_fecha_revision)
        End If
        If a_str_fecha_aprobacion <> m_str_fecha_aprobacion Then
            m_db.AddInParameter(cmd, "@p_fecha_aprobacion", DbType.String, a_str_fecha_aprobacion)
        End If
        If a_int_id_archivo <> m_int_id_archivo Then
            m_db.AddInParameter(cmd, "@p_id_archivo", DbType.Int32, a_int_id_archivo)
        End If
        If a_int_id_ejecutores <> m_int_id_ejecutores Then
            m_db.AddInParameter(cmd, "@p_id_ejecutores", DbType.Int32, a_int_id_ejecutores)
        End If

        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        ' With a transaction the command joins it; otherwise the library opens and closes its own
        ' connection.
        Try
            If p_trn IsNot Nothing Then
                li_afectadas = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_afectadas = m_db.ExecuteNonQuery(cmd)
            End If

        Catch ex As System.Exception
            ' Any error becomes the return value. The affected-row count is not checked, so an id
            ' that matches no row still returns an empty string.
            ls_sql = ex.Message
        Finally

        End Try

        Return ls_sql
    End Function

    ''' <summary>
    ''' Inserts a new row through ins_pro_ejecutor_archivo from the current a_ fields and stores the
    ''' new id in a_int_id. The uid and eid arguments are kept in the object before the call.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Rebuilds the Database when it is missing, as happens after deserialization, since m_db
        ' is not serialized.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If

        Dim ldr_datos As SqlDataReader = Nothing
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_pro_ejecutor_archivo")
        Dim ls_msg As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)

        ' a_bol_active is not sent, so the procedure decides the active state of a new row.
        m_db.AddInParameter(cmd, "@p_ejecutor_archivo", DbType.String, a_str_ejecutor_archivo)
        m_db.AddInParameter(cmd, "@p_revisado", DbType.Boolean, a_bol_revisado)
        m_db.AddInParameter(cmd, "@p_aprobado", DbType.Boolean, a_bol_aprobado)
        m_db.AddInParameter(cmd, "@p_fecha_revision", DbType.String, a_str_fecha_revision)
        m_db.AddInParameter(cmd, "@p_fecha_aprobacion", DbType.String, a_str_fecha_aprobacion)
        m_db.AddInParameter(cmd, "@p_id_archivo", DbType.Int32, a_int_id_archivo)
        m_db.AddInParameter(cmd, "@p_id_ejecutores", DbType.Int32, a_int_id_ejecutores)

        ' The same user is recorded as both creator and modifier.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                ldr_datos = m_db.ExecuteReader(cmd, p_trn)
            Else
                ldr_datos = m_db.ExecuteReader(cmd)
            End If

            ' Success is shown by the procedure returning a row whose id column becomes a_int_id.
            ' An empty result returns the fixed message instead, which also makes the actualizarX
            ' callers roll back.
            If ldr_datos.Read Then
                a_int_id = CInt(ldr_datos("id"))
            Else
                ls_msg = "No se insertó el registro"
            End If

        Catch ex As Exception
            ls_msg = ex.Message
        Finally
            If ldr_datos IsNot Nothing Then
                If Not ldr_datos.IsClosed() Then
                    ldr_datos.Close()
                End If
            End If
        End Try

        Return ls_msg
    End Function

    ''' <summary>
    ''' Sets the active flag of row a_int_id to a_bol_active through act_pro_ejecutor_archivo.
    ''' Unlike f_strActualizar, it sends the flag unconditionally. This lets the actualizarX methods
    ''' switch rows on and off by changing only a_int_id and a_bol_active between calls.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim li_afectadas As Integer
        Dim ls_sql As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_pro_ejecutor_archivo")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                li_afectadas = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_afectadas = m_db.ExecuteNonQuery(cmd)
            End If

        Catch ex As System.Exception
            ' The error text is prefixed with the class and method name, so a non-empty return
            ' shows where it failed.
            ls_sql = Me.GetType().Name & " - f_strActivar : " + ex.Message
        Finally

        End Try

        Return ls_sql
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar for callers that hold the id and flag as strings and have no
    ''' loaded object. It builds its own Database, and p_trn may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim li_afectadas As Integer
        Dim ls_sql As String = ""
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        Dim cmd As DbCommand = db.GetSqlStringCommand("act_pro_ejecutor_archivo")

        cmd.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try, so a non-numeric id throws to the caller instead of being
        ' returned as text.
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" deactivates; any other value, such as "1" or "false", activates
        ' the row.
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If p_trn IsNot Nothing Then
                li_afectadas = db.ExecuteNonQuery(cmd, p_trn)
            Else
                li_afectadas = db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ls_sql = " - f_strActivarXID : " + ex.Message
        Finally

        End Try

        Return ls_sql
    End Function

    ''' <summary>
    ''' Returns the rows as a DataTable named pro_ejecutor_archivo. An empty eid selects
    ''' sel_pro_ejecutor_archivos, and any other value selects sel_pro_ejecutor_archivos_m with that
    ''' eid. Filter, order and field list are passed to the procedure as text, and each is left out
    ''' when empty. The actualizarX methods pass a bracketed column condition such as
    ''' [id_archivo]=12.
    ''' </summary>
    Public Shared Function f_dttpro_ejecutor_archivos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim ds As DataSet = New DataSet()
        Dim cmd As DbCommand = Nothing
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_pro_ejecutor_archivos")
        Else
            cmd = db.GetSqlStringCommand("sel_pro_ejecutor_archivos_m")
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
            ' Only the first result set is returned; errors are rethrown with the method name
            ' prefixed.
            ds.Tables(0).TableName = "pro_ejecutor_archivo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New System.Exception("f_dttpro_ejecutor_archivos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same eid rule as f_dttpro_ejecutor_archivos, using the lis_ procedures with no
    ''' filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListapro_ejecutor_archivos(ByVal p_str_eid As String) As DataTable

        Dim ds As DataSet = New DataSet()
        Dim cmd As DbCommand = Nothing
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_pro_ejecutor_archivos")
        Else
            cmd = db.GetSqlStringCommand("lis_pro_ejecutor_archivos_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure

        Try
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "pro_ejecutor_archivo"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New System.Exception(" - f_dttListapro_ejecutor_archivos : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the two _aux display strings for row a_int_id from reg_pro_ejecutor_archivo_aux.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim lds_Ds As DataSet = New DataSet()
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_pro_ejecutor_archivo_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        Try
            lds_Ds = m_db.ExecuteDataSet(cmd)
            ' The fields change only when exactly one table with exactly one row comes back; any
            ' other shape leaves their previous values. A DBNull in archivo or ejecutores makes
            ' CStr throw, and the error is rethrown with the method name.
            If lds_Ds.Tables.Count = 1 Then
                If lds_Ds.Tables(0).Rows.Count = 1 Then
                    a_str_archivo_aux = CStr(lds_Ds.Tables(0).Rows(0)("archivo"))
                    a_str_ejecutores_aux = CStr(lds_Ds.Tables(0).Rows(0)("ejecutores"))
                End If
            End If

        Catch ex As System.Exception
            Throw New System.Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the uid with two name/code pairs to ins_pro_ejecutor_archivo_aux, the same procedure
    ''' f_strInsertar_pro_ejecutor_archivo_aux calls. It returns v_count from the first row of the
    ''' last result table as text.
    ''' </summary>
    Public Function f_strActualizar_pro_ejecutor_archivo_aux(ByVal p_str_uid As String, ByVal p_str_ejecutor_archivo_archivo_archivo As String, ByVal p_str_ejecutor_archivo_archivo_archivo_codigo As String, ByVal p_str_ejecutor_archivo_ejecutores_ejecutores As String, ByVal p_str_ejecutor_archivo_ejecutores_ejecutores_codigo As String) As String
        Dim lds_Ds As DataSet = New DataSet()
        Dim ls_sql As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_pro_ejecutor_archivo_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_ejecutor_archivo_archivo_archivo", DbType.String, p_str_ejecutor_archivo_archivo_archivo)
        m_db.AddInParameter(cmd, "@p_ejecutor_archivo_archivo_archivo_codigo", DbType.String, p_str_ejecutor_archivo_archivo_archivo_codigo)
        m_db.AddInParameter(cmd, "@p_ejecutor_archivo_ejecutores_ejecutores", DbType.String, p_str_ejecutor_archivo_ejecutores_ejecutores)
        m_db.AddInParameter(cmd, "@p_ejecutor_archivo_ejecutores_ejecutores_codigo", DbType.String, p_str_ejecutor_archivo_ejecutores_ejecutores_codigo)

        Try
            lds_Ds = m_db.ExecuteDataSet(cmd)
            ' If the last table is empty, Rows(0) throws and the exception message is returned in
            ' place of the count.
            ls_sql = CStr(lds_Ds.Tables(lds_Ds.Tables.Count - 1).Rows(0)("v_count"))

            lds_Ds.Dispose()
        Catch ex As System.Exception
            ls_sql = ex.Message
        Finally
        End Try

        Return ls_sql
    End Function

    ''' <summary>
    ''' Uses the same call and return rule as f_strActualizar_pro_ejecutor_archivo_aux.
    ''' </summary>
    Public Function f_strInsertar_pro_ejecutor_archivo_aux(ByVal p_str_uid As String, ByVal p_str_ejecutor_archivo_archivo_archivo As String, ByVal p_str_ejecutor_archivo_archivo_archivo_codigo As String, ByVal p_str_ejecutor_archivo_ejecutores_ejecutores As String, ByVal p_str_ejecutor_archivo_ejecutores_ejecutores_codigo As String) As String
        Dim lds_Ds As DataSet = New DataSet()
        Dim ls_sql As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_pro_ejecutor_archivo_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_ejecutor_archivo_archivo_archivo", DbType.String, p_str_ejecutor_archivo_archivo_archivo)
        m_db.AddInParameter(cmd, "@p_ejecutor_archivo_archivo_archivo_codigo", DbType.String, p_str_ejecutor_archivo_archivo_archivo_codigo)
        m_db.AddInParameter(cmd, "@p_ejecutor_archivo_ejecutores_ejecutores", DbType.String, p_str_ejecutor_archivo_ejecutores_ejecutores)
        m_db.AddInParameter(cmd, "@p_ejecutor_archivo_ejecutores_ejecutores_codigo", DbType.String, p_str_ejecutor_archivo_ejecutores_ejecutores_codigo)

        Try
            lds_Ds = m_db.ExecuteDataSet(cmd)
            ls_sql = CStr(lds_Ds.Tables(lds_Ds.Tables.Count - 1).Rows(0)("v_count"))

            lds_Ds.Dispose()
        Catch ex As System.Exception
            ls_sql = ex.Message
        Finally
        End Try

        Return ls_sql
    End Function

    ''' <summary>
    ''' Makes the active links of ejecutor p_int_idejecutor match the archivo ids given, inside one
    ''' transaction on a connection opened here. Example: with row 10 for archivo 3, row 11 for
    ''' archivo 5 and input {5, 7}, rows 10 and 11 are deactivated, row 11 is reactivated, and a new
    ''' row for archivo 7 is inserted, so archivo 3 stays inactive.
    ''' </summary>
    Public Function f_str_actualizarXejecutor(ByVal archivo() As Integer, ByVal p_int_idejecutor As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String

        Dim ls_msg As String = ""
        Dim lobj_Tran As DbTransaction
        Dim lobj_Conn As DbConnection = m_db.CreateConnection()
        Using lobj_Conn
            lobj_Conn.Open()
            lobj_Tran = lobj_Conn.BeginTransaction()
            Try
                ' The current rows are read by f_dttpro_ejecutor_archivos on its own connection,
                ' outside the transaction, and are not re-read after inserts. A duplicate id in
                ' archivo with no existing row is therefore inserted twice.
                Dim ldt As DataTable = f_dttpro_ejecutor_archivos("[id_ejecutor]=" & p_int_idejecutor, "", "id,[id_archivo],active", p_str_eid)

                ' a_bol_active stays False through this whole loop, so every listed row is sent to
                ' f_strActivar as inactive.
                a_bol_active = False
                For Each lrow As DataRow In ldt.Rows
                    a_int_id = CInt(lrow("id"))
                    ls_msg += f_strActivar(lobj_Tran)
                Next

                ' An empty archivo array skips this loop and leaves all of the ejecutor's links
                ' inactive.
                For Each idCargo As Integer In archivo
                    ' a_bol_active doubles as the found flag: it is reset for each requested id
                    ' and set True only when a matching row is reactivated.
                    a_bol_active = False
                    For Each lrow As DataRow In ldt.Rows
                        ' The first matching row ends the search, so a second row for the same
                        ' archivo stays inactive.
                        If idCargo = lrow("id_archivo") Then
                            a_bol_active = True
                            a_int_id = CInt(lrow("id"))
                            ls_msg += f_strActivar(lobj_Tran)

                            Exit For
                        End If
                    Next

                    ' No existing row matched, so a new link is inserted for this ejecutor and
                    ' archivo. f_strInsertar also overwrites a_int_id and the object's uid and
                    ' eid.
                    If a_bol_active = False Then
                        a_int_id_ejecutores = p_int_idejecutor
                        a_int_id_archivo = idCargo
                        ls_msg += f_strInsertar(p_str_uid, p_str_eid, lobj_Tran)
                    End If
                Next

                ' Error text returned by f_strActivar or f_strInsertar is appended to ls_msg, and
                ' any such text rolls the transaction back instead of committing it.
                If ls_msg = "" Then
                    lobj_Tran.Commit()
                Else
                    lobj_Tran.Rollback()
                End If

            Catch ex As Exception
                ' An exception rolls the transaction back and appends its message. If the rollback
                ' itself throws, that exception's type and message are appended too.
                Try
                    lobj_Tran.Rollback()
                    ls_msg += ex.Message
                Catch ex2 As Exception
                    ' Este catch se plantea por si el Rollback lanza una Exception 
                    ls_msg += "Rollback Exception Type: " & ex2.GetType().ToString()
                    ls_msg += " - Message: " & ex2.Message
                End Try

            Finally


                ' Closed here on every path; the Using block disposes it afterwards as well.
                lobj_Conn.Close()
            End Try

        End Using

        ' An empty string means the transaction committed. The instance fields keep the values
        ' from the last iteration, so a_int_id and the flags describe the last row touched rather
        ' than the row originally loaded.
        Return ls_msg
    End Function

    ''' <summary>
    ''' Mirror of f_str_actualizarXejecutor with the roles swapped: the links of archivo
    ''' p_int_idarchivo are rebuilt to match the ejecutor ids given. Example: with input {4} and
    ''' existing rows for ejecutores 2 and 4, both rows are deactivated and the one for 4 is then
    ''' reactivated.
    ''' </summary>
    Public Function f_str_actualizarXarchivo(ByVal ejecutor() As Integer, ByVal p_int_idarchivo As Integer, ByVal p_str_eid As String, ByVal p_str_uid As String) As String

        Dim ls_msg As String = ""
        Dim lobj_Tran As DbTransaction
        Dim lobj_Conn As DbConnection = m_db.CreateConnection()
        Using lobj_Conn
            lobj_Conn.Open()
            lobj_Tran = lobj_Conn.BeginTransaction()
            Try
                ' The filter is on [id_archivo], and the field list includes [id_ejecutor] for the
                ' matching below. As in the sibling method, this read runs outside the
                ' transaction.
                Dim ldt As DataTable = f_dttpro_ejecutor_archivos("[id_archivo]=" & p_int_idarchivo, "", "id,[id_ejecutor],active", p_str_eid)

                ' Held False for the whole first loop, so every existing link of this archivo is
                ' deactivated first.
                a_bol_active = False
                For Each lrow As DataRow In ldt.Rows
                    a_int_id = CInt(lrow("id"))
                    ls_msg += f_strActivar(lobj_Tran)
                Next

                ' Here idCargo holds an ejecutor id.
                For Each idCargo As Integer In ejecutor
                    a_bol_active = False
                    For Each lrow As DataRow In ldt.Rows
                        If idCargo = lrow("id_ejecutor") Then
                            a_bol_active = True
                            a_int_id = CInt(lrow("id"))
                            ls_msg += f_strActivar(lobj_Tran)

                            Exit For
                        End If
                    Next

                    ' Runs only when no row matched: a new link with this archivo and ejecutor is
                    ' inserted in the transaction.
                    If a_bol_active = False Then
                        a_int_id_archivo = p_int_idarchivo
                        a_int_id_ejecutores = idCargo
                        ls_msg += f_strInsertar(p_str_uid, p_str_eid, lobj_Tran)
                    End If
                Next

                ' Any activation or insert error text collected in ls_msg discards every change
                ' made by this call, including the initial deactivations.
                If ls_msg = "" Then
                    lobj_Tran.Commit()
                Else
                    lobj_Tran.Rollback()
                End If

            Catch ex As Exception
                Try
                    lobj_Tran.Rollback()
                    ls_msg += ex.Message
                Catch ex2 As Exception
                    ' Este catch se plantea por si el Rollback lanza una Exception 
                    ls_msg += "Rollback Exception Type: " & ex2.GetType().ToString()
                    ls_msg += " - Message: " & ex2.Message
                End Try

            Finally

                lobj_Conn.Close()
            End Try

        End Using

        Return ls_msg
    End Function

End Class
End Namespace
