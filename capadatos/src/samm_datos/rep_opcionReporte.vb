' Maps one row of a report-option table to an object and runs the stored procedures that read,
' insert, update, activate, list and link it. Each public a_ field is an editable value, and its
' private m_ twin keeps the value as it was loaded. An update sends only the fields whose two
' copies differ. The id constructor fills both copies from reg_rep_opcionReporte, while the
' one-argument constructor starts from defaults for a new record that f_strInsertar then stores
' and numbers. Instance methods rebuild the database handle when it is missing and accept an
' optional transaction, while the shared methods build their own handle.
Imports System.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Web

Namespace capadatos.samm_datos
''' <summary>
''' Every public a_ field below has a private m_ twin with the same default. f_strActualizar
''' compares each pair, so writing an a_ field directly is how callers mark a change.
''' </summary>
<Serializable()> _
Public Class rep_opcionReporte
    'Campos publicos
	Public a_int_id As Integer =0
	Public a_bol_active As Boolean =true
	Public a_str_opcionReporte As String =""
	Public a_str_opcionReporte_codigo As String =""
	Public a_int_id_reporte As Integer =0
	''' <summary>
	''' Filled only by f_str_enlazarAuxiliares; neither insert nor update ever sends it.
	''' </summary>
	Public a_str_reporte_aux As String=""
	Public a_bol_defecto As Boolean =false

    'Campos Privados
	Private m_int_id As Integer =0
	Private m_bol_active As Boolean =true
	Private m_str_opcionReporte As String =""
	Private m_str_opcionReporte_codigo As String =""
	Private m_int_id_reporte As Integer =0
	Private m_str_reporte_aux As String =""
	Private m_bol_defecto As Boolean =false

	''' <summary>
	''' Set only from the row in the id constructor or from the arguments of f_strInsertar, and read
	''' back through the getters below; there is no setter.
	''' </summary>
	Private m_str_uid As String =""
	Private m_str_eid As String =""
    ''' <summary>
    ''' Supplied at construction. It is sent as the modifier on update and activate, and as both
    ''' creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ' Instanciar la base de datos
    <NonSerialized()> _
    Private m_db As Database

    ' Funciones publicas get
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    ' Metodos de la clase
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' Reads nothing, so every field keeps its default and a_int_id stays 0 until f_strInsertar
        ' sets it.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub

    ''' <summary>
    ''' Loads the record with the given id, reading only the first row returned. If the procedure
    ''' returns no row, no field is touched, so the object looks like a new one with a_int_id 0.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim cmd As DbCommand
        Dim m_lectorReader As SqlDataReader = Nothing

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' The procedure name is passed as command text, and setting CommandType to StoredProcedure
        ' makes it run as a procedure call.
        cmd = m_db.GetSqlStringCommand("reg_rep_opcionReporte")
        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

		m_db.AddInParameter(cmd, "@p_id", DbType.Int32,p_id)

        Try
            m_lectorReader = m_db.ExecuteReader(cmd)
            If m_lectorReader.Read Then

                ' Each column is copied only when its value's type name is not DBNull; a null
                ' column leaves both copies at their default, so a null opcionReporte reads as "".
                ' Giving both copies the same value is what makes a freshly loaded object report
                ' no changes to f_strActualizar.
                If m_lectorReader.Item("id").GetType.ToString <> "System.DBNull" Then
                    a_int_id = m_lectorReader.Item("id")
                    m_int_id = a_int_id
                End If
                If m_lectorReader.Item("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = m_lectorReader.Item("uid")
                End If
                If m_lectorReader.Item("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = m_lectorReader.Item("eid")
                End If
                If m_lectorReader.Item("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = m_lectorReader.Item("active")
                    m_bol_active = a_bol_active
                End If
                If m_lectorReader.Item("opcionReporte").GetType.ToString <> "System.DBNull" Then
                    a_str_opcionReporte = m_lectorReader.Item("opcionReporte")
                    m_str_opcionReporte = a_str_opcionReporte
                End If
                If m_lectorReader.Item("opcionReporte_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_opcionReporte_codigo = m_lectorReader.Item("opcionReporte_codigo")
                    m_str_opcionReporte_codigo = a_str_opcionReporte_codigo
                End If
                If m_lectorReader.Item("id_reporte").GetType.ToString <> "System.DBNull" Then
                    a_int_id_reporte = m_lectorReader.Item("id_reporte")
                    m_int_id_reporte = a_int_id_reporte
                End If
                If m_lectorReader.Item("defecto").GetType.ToString <> "System.DBNull" Then
                    a_bol_defecto = m_lectorReader.Item("defecto")
                    m_bol_defecto = a_bol_defecto
                End If
            End If

        Catch ex As Exception
            ' The reader is closed before the exception is rethrown with the class name in front
            ' of the message; the Finally block then finds it closed and skips a second Close.
            If Not (m_lectorReader Is Nothing) Then
                If Not m_lectorReader.IsClosed Then
                    m_lectorReader.Close()
                End If
            End If
            Throw New Exception(Me.GetType.Name & "- New   : " & ex.Message)
        Finally
            If Not (m_lectorReader Is Nothing) Then
                If Not m_lectorReader.IsClosed Then
                    m_lectorReader.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Updates record a_int_id and returns "" on success or the error message from the call. Errors
    ''' raised while executing are not thrown.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim f_str_cadena As String = ""
        Dim cmd As DbCommand

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("upd_rep_opcionReporte")
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        ' Optional parameters are added only for changed fields. Example: the record loaded with
        ' opcionReporte "A" and active True, then the caller sets a_str_opcionReporte to "B"; the
        ' command carries only @p_id, @p_opcionReporte and @p_id_usuario_Modifico. The m_ copies
        ' are not refreshed here, so a second call sends the same fields again.
        If a_bol_active <> m_bol_active Then
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_opcionReporte <> m_str_opcionReporte Then
            m_db.AddInParameter(cmd, "@p_opcionReporte", DbType.String, a_str_opcionReporte)
        End If
        If a_str_opcionReporte_codigo <> m_str_opcionReporte_codigo Then
            m_db.AddInParameter(cmd, "@p_opcionReporte_codigo", DbType.String, a_str_opcionReporte_codigo)
        End If
        If a_int_id_reporte <> m_int_id_reporte Then
            m_db.AddInParameter(cmd, "@p_id_reporte", DbType.Int32, a_int_id_reporte)
        End If
        If a_bol_defecto <> m_bol_defecto Then
            m_db.AddInParameter(cmd, "@p_defecto", DbType.Boolean, a_bol_defecto)
        End If
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        Dim resp As Integer

        Try
            If p_trn IsNot Nothing Then
                resp = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                resp = m_db.ExecuteNonQuery(cmd)
            End If

        Catch ex As Exception
            f_str_cadena = ex.Message
        End Try

        Return (f_str_cadena)
    End Function

    ''' <summary>
    ''' Inserts a new record from the a_ fields, storing the given uid and eid on the object first,
    ''' and returns "" on success. a_bol_active is not sent. Only a_int_id receives the new id; the
    ''' m_ copies keep their values, so a later f_strActualizar sends every a_ field that differs
    ''' from them.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        Dim m_lectorReader As SqlDataReader = Nothing

		' m_db is not serialized, so it is Nothing after deserialization. Each instance method
		' rebuilds it before use.
		If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_rep_opcionReporte")
        Dim f_str_cadena As String = ""
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd, "@p_opcionReporte", DbType.String, a_str_opcionReporte)
        m_db.AddInParameter(cmd, "@p_opcionReporte_codigo", DbType.String, a_str_opcionReporte_codigo)
        m_db.AddInParameter(cmd, "@p_id_reporte", DbType.Int32, a_int_id_reporte)
        m_db.AddInParameter(cmd, "@p_defecto", DbType.Boolean, a_bol_defecto)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                m_lectorReader = m_db.ExecuteReader(cmd, p_trn)
            Else
                m_lectorReader = m_db.ExecuteReader(cmd)
            End If

            If (m_lectorReader.Read) Then
                ' The new id is read from the "id" column of the first row the procedure returns.
                a_int_id = m_lectorReader.Item("id")
            Else
                ' A result with no row is reported through the same string as exceptions, so
                ' callers test the result for "".
                f_str_cadena = "No se insertó el registro"
            End If
        Catch ex As Exception
            f_str_cadena = ex.Message
        Finally
            If Not (m_lectorReader Is Nothing) Then
                If Not m_lectorReader.IsClosed Then
                    m_lectorReader.Close()
                End If
            End If
        End Try

        Return (f_str_cadena)
    End Function

    ''' <summary>
    ''' Writes a_bol_active for record a_int_id on every call, whereas f_strActualizar sends it only
    ''' when it changed. Errors come back prefixed with the class name and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim f_str_cadena As String = ""
        Dim cmd As DbCommand
        Dim resp As Integer

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("act_rep_opcionReporte")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        Try
            If p_trn IsNot Nothing Then
                resp = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                resp = m_db.ExecuteNonQuery(cmd)
            End If

        Catch ex As Exception
            f_str_cadena = Me.GetType.Name & " - f_strActivar : " & ex.Message
        End Try

        Return (f_str_cadena)
    End Function

    ''' <summary>
    ''' Shared form that needs no loaded object. The id arrives as a string and is converted before
    ''' the Try, so a non-numeric id such as "abc" throws to the caller instead of returning a
    ''' message. Active "0" becomes False, and any other text, including "1" or "false", becomes
    ''' True. p_trn must be passed, but it may be Nothing.
    ''' </summary>
    Public Overloads Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim f_str_cadena As String = ""
        Dim cmd As DbCommand
        Dim resp As Integer
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        cmd = db.GetSqlStringCommand("act_rep_opcionReporte")
        cmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CType(p_int_id, Integer))
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                resp = db.ExecuteNonQuery(cmd, p_trn)
            Else
                resp = db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            f_str_cadena = " - f_strActivarXID : " & ex.Message
        End Try

        Return (f_str_cadena)
    End Function

    Public Overloads Shared Function f_dttrep_opcionReportes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim ds As DataSet = New DataSet
        Dim cmd As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_rep_opcionReportes")
        Else
            cmd = db.GetSqlStringCommand("sel_rep_opcionReportes_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure

        ' An empty filter, order or field list is left off the command entirely rather than sent
        ' as "".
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
            ' If the procedure returns no table, Tables(0) throws, and the error is rethrown with
            ' the method name in front.
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "rep_opcionReporte"

            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttrep_opcionReportes : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid-based choice between the plain and _m procedures as f_dttrep_opcionReportes, with
    ''' no filter, order or field parameters.
    ''' </summary>
    Public Overloads Shared Function f_dttListarep_opcionReportes(ByVal p_str_eid As String) As DataTable
        Dim ds As DataSet = New DataSet
        Dim cmd As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If (p_str_eid = "") Then
            cmd = db.GetSqlStringCommand("lis_rep_opcionReportes")
        Else
            cmd = db.GetSqlStringCommand("lis_rep_opcionReportes_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd.CommandType = CommandType.StoredProcedure

        Try
            ds = db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "rep_opcionReporte"

            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListarep_opcionReportes : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Reads the linked report text for a_int_id into a_str_reporte_aux. It is set only when the
    ''' procedure returns exactly one table with exactly one row; zero or several rows keep the
    ''' previous value. m_str_reporte_aux is not changed.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim ds As New DataSet
        Dim cmd As DbCommand

        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("reg_rep_opcionReporte_aux")
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        Try

            ds = m_db.ExecuteDataSet(cmd)
            If ds.Tables.Count = 1 Then
                If ds.Tables(0).Rows.Count = 1 Then
                    a_str_reporte_aux = ds.Tables(0).Rows(0).Item("reporte")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType.Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Runs ins_rep_opcionReporte_aux with the given names and codes and returns v_count as a
    ''' string. It uses none of the a_ fields, only the database handle.
    ''' </summary>
    Public Function f_strActualizar_rep_opcionReporte_aux(ByVal p_str_uid As String, ByVal p_str_opcionReporte As String, ByVal p_str_opcionReporte_codigo As String, ByVal p_str_opcionReporte_reporte_reporte As String, ByVal p_str_opcionReporte_reporte_reporte_codigo As String) As String
        Dim ds As DataSet = New DataSet
        Dim p_str_resp As String = ""

        Dim cmd As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("ins_rep_opcionReporte_aux")

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_opcionReporte", DbType.String, p_str_opcionReporte)
        m_db.AddInParameter(cmd, "@p_opcionReporte_codigo", DbType.String, p_str_opcionReporte_codigo)
        m_db.AddInParameter(cmd, "@p_opcionReporte_reporte_reporte", DbType.String, p_str_opcionReporte_reporte_reporte)
        m_db.AddInParameter(cmd, "@p_opcionReporte_reporte_reporte_codigo", DbType.String, p_str_opcionReporte_reporte_reporte_codigo)


        Try

            ds = m_db.ExecuteDataSet(cmd)

            ' Tables.Count - 1 picks the last result table, so any earlier result sets are
            ' ignored. If that table has no rows, the index error is caught below and its message
            ' is returned, so the result is either a count or error text.
            p_str_resp = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            p_str_resp = ex.Message

        End Try
        Return p_str_resp
    End Function

    ''' <summary>
    ''' Same procedure, parameters and result handling as f_strActualizar_rep_opcionReporte_aux; the
    ''' two differ only in name.
    ''' </summary>
    Public Function f_strInsertar_rep_opcionReporte_aux(ByVal p_str_uid As String, ByVal p_str_opcionReporte As String, ByVal p_str_opcionReporte_codigo As String, ByVal p_str_opcionReporte_reporte_reporte As String, ByVal p_str_opcionReporte_reporte_reporte_codigo As String) As String
        Dim ds As DataSet = New DataSet
        Dim p_str_resp As String = ""

        Dim cmd As DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If
        cmd = m_db.GetSqlStringCommand("ins_rep_opcionReporte_aux")

        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_opcionReporte", DbType.String, p_str_opcionReporte)
        m_db.AddInParameter(cmd, "@p_opcionReporte_codigo", DbType.String, p_str_opcionReporte_codigo)
        m_db.AddInParameter(cmd, "@p_opcionReporte_reporte_reporte", DbType.String, p_str_opcionReporte_reporte_reporte)
        m_db.AddInParameter(cmd, "@p_opcionReporte_reporte_reporte_codigo", DbType.String, p_str_opcionReporte_reporte_reporte_codigo)


        Try

            ds = m_db.ExecuteDataSet(cmd)

            p_str_resp = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            p_str_resp = ex.Message

        End Try
        Return p_str_resp
    End Function
End Class
End Namespace
