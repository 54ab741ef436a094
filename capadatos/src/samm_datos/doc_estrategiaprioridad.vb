' Maps one priority-strategy row onto an object and runs the stored procedures that read, insert,
' update, activate and list it. The row holds a name, a code, and a start and end time for each
' weekday and for holidays. Each column has a public a_ field that callers edit and a private m_
' copy that the loading constructor fills with the same value, and f_strActualizar compares the
' two to send only changed columns. The id loaded by the constructor, or returned by
' f_strInsertar, lands in a_int_id, which the update, activation and related-table queries use as
' their key. Shared functions build their own connection and need no instance, while the
' constructor and the read methods throw wrapped exceptions rather than returning error text.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Namespace capadatos.samm_datos
''' <summary>
''' Serialization copies every field except m_db, including both the a_ values and the m_ copies, so
''' pending changes survive a round trip.
''' </summary>
<Serializable()> _
Public Class doc_estrategiaPrioridad

#Region "Atributos"

    ''' <summary>
    ''' Working values that callers set before f_strInsertar or f_strActualizar; a_int_id stays 0
    ''' until a row is loaded or an insert returns its id.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_estrategiaPrioridad As String = ""
    Public a_str_estrategiaPrioridad_codigo As String = ""
    ''' <summary>
    ''' Every time field starts at 1/1/1900 and keeps that value when the loaded column is DBNull;
    ''' f_strInsertar sends whatever is here, so a day never set is stored with this default.
    ''' </summary>
    Public a_dat_lunesIni_hh As Date = #1/1/1900#
    Public a_dat_lunesFin_hh As Date = #1/1/1900#
    Public a_dat_martesIni_hh As Date = #1/1/1900#
    Public a_dat_martesFin_hh As Date = #1/1/1900#
    Public a_dat_miercolesIni_hh As Date = #1/1/1900#
    Public a_dat_miercolesFin_hh As Date = #1/1/1900#
    Public a_dat_juevesIni_hh As Date = #1/1/1900#
    Public a_dat_juevesFin_hh As Date = #1/1/1900#
    Public a_dat_viernesIni_hh As Date = #1/1/1900#
    Public a_dat_viernesFin_hh As Date = #1/1/1900#
    Public a_dat_sabadoIni_hh As Date = #1/1/1900#
    Public a_dat_sabadoFin_hh As Date = #1/1/1900#
    Public a_dat_domingoIni_hh As Date = #1/1/1900#
    Public a_dat_domingoFin_hh As Date = #1/1/1900#
    Public a_dat_festivoIni_hh As Date = #1/1/1900#
    Public a_dat_festivoFin_hh As Date = #1/1/1900#
    ''' <summary>
    ''' Copies of the values as loaded by the constructor; f_strActualizar treats any a_ field that
    ''' no longer equals its m_ copy as changed.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_estrategiaPrioridad As String = ""
    Private m_str_estrategiaPrioridad_codigo As String = ""
    Private m_dat_lunesIni_hh As Date = #1/1/1900#
    Private m_dat_lunesFin_hh As Date = #1/1/1900#
    Private m_dat_martesIni_hh As Date = #1/1/1900#
    Private m_dat_martesFin_hh As Date = #1/1/1900#
    Private m_dat_miercolesIni_hh As Date = #1/1/1900#
    Private m_dat_miercolesFin_hh As Date = #1/1/1900#
    Private m_dat_juevesIni_hh As Date = #1/1/1900#
    Private m_dat_juevesFin_hh As Date = #1/1/1900#
    Private m_dat_viernesIni_hh As Date = #1/1/1900#
    Private m_dat_viernesFin_hh As Date = #1/1/1900#
    Private m_dat_sabadoIni_hh As Date = #1/1/1900#
    Private m_dat_sabadoFin_hh As Date = #1/1/1900#
    Private m_dat_domingoIni_hh As Date = #1/1/1900#
    Private m_dat_domingoFin_hh As Date = #1/1/1900#
    Private m_dat_festivoIni_hh As Date = #1/1/1900#
    Private m_dat_festivoFin_hh As Date = #1/1/1900#

    ''' <summary>
    ''' Set only by the loading constructor or by f_strInsertar; there is no setter, so the getters
    ''' below return empty strings on an instance built with the one-argument constructor.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' Sent as the modifying user on update and activation, and as both creator and modifier on
    ''' insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

#End Region

    ''' <summary>
    ''' This field is not serialized, so a deserialized instance has m_db = Nothing. f_strInsertar,
    ''' f_strActualizar, f_strActivar and f_str_enlazarAuxiliares rebuild it; every other instance
    ''' method uses it as is.
    ''' </summary>
    <NonSerialized> _
    Private m_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

#Region "metodos"
    ''' <summary>
    ''' Descripcion: regresa el uid de un doc_estrategiaPrioridad
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    Public Function f_int_getIdUsuarioModifico() As Integer
        f_int_getIdUsuarioModifico = m_int_id_usuario_modifico
    End Function

#End Region

#Region "Constructores"
    ''' <summary>
    ''' Builds an unloaded instance: every a_ field equals its m_ copy and a_int_id is 0, which is
    ''' the state f_strInsertar expects.
    ''' </summary>
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub
    ''' <summary>
    ''' Loads row p_id and copies each non-null column into both the a_ field and its m_ copy, so a
    ''' freshly loaded instance has no pending changes. When the procedure returns no row, the
    ''' instance keeps its defaults and a_int_id stays 0 without any error.
    ''' </summary>
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        Dim dr As SqlDataReader = Nothing
        ' Setting CommandType to StoredProcedure makes this text run as a procedure name; every
        ' command in the class follows the same pattern.
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_estrategiaPrioridad")

        cmd.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)

        Try
            dr = m_db.ExecuteReader(cmd)
            If dr.Read Then
                ' A DBNull column is detected by its type name and leaves the default in place; a
                ' column missing from the result raises an error that the Catch below rewraps.
                If dr.Item("id").GetType.ToString <> "System.DBNull" Then
                    ' The assignment relies on implicit conversion from Object, so a column of an
                    ' incompatible type throws here and is rewrapped.
                    a_int_id = dr.Item("id")
                    m_int_id = a_int_id
                End If
                If dr.Item("uid").GetType.ToString <> "System.DBNull" Then
                    m_str_uid = dr.Item("uid")
                End If
                If dr.Item("eid").GetType.ToString <> "System.DBNull" Then
                    m_str_eid = dr.Item("eid")
                End If
                If dr.Item("active").GetType.ToString <> "System.DBNull" Then
                    a_bol_active = dr.Item("active")
                    m_bol_active = a_bol_active
                End If
                If dr.Item("estrategiaPrioridad").GetType.ToString <> "System.DBNull" Then
                    a_str_estrategiaPrioridad = dr.Item("estrategiaPrioridad")
                    m_str_estrategiaPrioridad = a_str_estrategiaPrioridad
                End If
                If dr.Item("estrategiaPrioridad_codigo").GetType.ToString <> "System.DBNull" Then
                    a_str_estrategiaPrioridad_codigo = dr.Item("estrategiaPrioridad_codigo")
                    m_str_estrategiaPrioridad_codigo = a_str_estrategiaPrioridad_codigo
                End If
                If dr.Item("lunesIni_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_lunesIni_hh = dr.Item("lunesIni_hh")
                    m_dat_lunesIni_hh = a_dat_lunesIni_hh
                End If
                If dr.Item("lunesFin_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_lunesFin_hh = dr.Item("lunesFin_hh")
                    m_dat_lunesFin_hh = a_dat_lunesFin_hh
                End If
                If dr.Item("martesIni_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_martesIni_hh = dr.Item("martesIni_hh")
                    m_dat_martesIni_hh = a_dat_martesIni_hh
                End If
                If dr.Item("martesFin_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_martesFin_hh = dr.Item("martesFin_hh")
                    m_dat_martesFin_hh = a_dat_martesFin_hh
                End If
                If dr.Item("miercolesIni_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_miercolesIni_hh = dr.Item("miercolesIni_hh")
                    m_dat_miercolesIni_hh = a_dat_miercolesIni_hh
                End If
                If dr.Item("miercolesFin_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_miercolesFin_hh = dr.Item("miercolesFin_hh")
                    m_dat_miercolesFin_hh = a_dat_miercolesFin_hh
                End If
                If dr.Item("juevesIni_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_juevesIni_hh = dr.Item("juevesIni_hh")
                    m_dat_juevesIni_hh = a_dat_juevesIni_hh
                End If
                If dr.Item("juevesFin_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_juevesFin_hh = dr.Item("juevesFin_hh")
                    m_dat_juevesFin_hh = a_dat_juevesFin_hh
                End If
                If dr.Item("viernesIni_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_viernesIni_hh = dr.Item("viernesIni_hh")
                    m_dat_viernesIni_hh = a_dat_viernesIni_hh
                End If
                If dr.Item("viernesFin_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_viernesFin_hh = dr.Item("viernesFin_hh")
                    m_dat_viernesFin_hh = a_dat_viernesFin_hh
                End If
                If dr.Item("sabadoIni_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_sabadoIni_hh = dr.Item("sabadoIni_hh")
                    m_dat_sabadoIni_hh = a_dat_sabadoIni_hh
                End If
                If dr.Item("sabadoFin_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_sabadoFin_hh = dr.Item("sabadoFin_hh")
                    m_dat_sabadoFin_hh = a_dat_sabadoFin_hh
                End If
                If dr.Item("domingoIni_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_domingoIni_hh = dr.Item("domingoIni_hh")
                    m_dat_domingoIni_hh = a_dat_domingoIni_hh
                End If
                If dr.Item("domingoFin_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_domingoFin_hh = dr.Item("domingoFin_hh")
                    m_dat_domingoFin_hh = a_dat_domingoFin_hh
                End If
                If dr.Item("festivoIni_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_festivoIni_hh = dr.Item("festivoIni_hh")
                    m_dat_festivoIni_hh = a_dat_festivoIni_hh
                End If
                If dr.Item("festivoFin_hh").GetType.ToString <> "System.DBNull" Then
                    a_dat_festivoFin_hh = dr.Item("festivoFin_hh")
                    m_dat_festivoFin_hh = a_dat_festivoFin_hh
                End If


            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, and Finally checks IsClosed before closing
            ' again. The new exception carries only the message text, prefixed with the class
            ' name.
            If Not (dr Is Nothing) Then
                If Not dr.IsClosed Then dr.Close()
            End If
            Throw New Exception(Me.GetType().Name + "- New   : " + ex.Message)
        Finally
            If Not (dr Is Nothing) Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try
    End Sub
#End Region

#Region "metodos"

    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intFilasAfectadas As Integer
        Dim p_str_error As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("upd_doc_estrategiaPrioridad")


        cmd.CommandType = CommandType.StoredProcedure


        ' The key comes from a_int_id, so an instance that was neither loaded nor inserted sends
        ' 0.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)


        If a_bol_active <> m_bol_active Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If a_str_estrategiaPrioridad <> m_str_estrategiaPrioridad Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_estrategiaPrioridad", DbType.String, a_str_estrategiaPrioridad)
        End If
        If a_str_estrategiaPrioridad_codigo <> m_str_estrategiaPrioridad_codigo Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_estrategiaPrioridad_codigo", DbType.String, a_str_estrategiaPrioridad_codigo)
        End If
        If a_dat_lunesIni_hh <> m_dat_lunesIni_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_lunesIni_hh", DbType.DateTime, a_dat_lunesIni_hh)
        End If
        If a_dat_lunesFin_hh <> m_dat_lunesFin_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_lunesFin_hh", DbType.DateTime, a_dat_lunesFin_hh)
        End If
        If a_dat_martesIni_hh <> m_dat_martesIni_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_martesIni_hh", DbType.DateTime, a_dat_martesIni_hh)
        End If
        If a_dat_martesFin_hh <> m_dat_martesFin_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_martesFin_hh", DbType.DateTime, a_dat_martesFin_hh)
        End If
        If a_dat_miercolesIni_hh <> m_dat_miercolesIni_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_miercolesIni_hh", DbType.DateTime, a_dat_miercolesIni_hh)
        End If
        If a_dat_miercolesFin_hh <> m_dat_miercolesFin_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_miercolesFin_hh", DbType.DateTime, a_dat_miercolesFin_hh)
        End If
        If a_dat_juevesIni_hh <> m_dat_juevesIni_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_juevesIni_hh", DbType.DateTime, a_dat_juevesIni_hh)
        End If
        If a_dat_juevesFin_hh <> m_dat_juevesFin_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_juevesFin_hh", DbType.DateTime, a_dat_juevesFin_hh)
        End If
        If a_dat_viernesIni_hh <> m_dat_viernesIni_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_viernesIni_hh", DbType.DateTime, a_dat_viernesIni_hh)
        End If
        If a_dat_viernesFin_hh <> m_dat_viernesFin_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_viernesFin_hh", DbType.DateTime, a_dat_viernesFin_hh)
        End If
        If a_dat_sabadoIni_hh <> m_dat_sabadoIni_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_sabadoIni_hh", DbType.DateTime, a_dat_sabadoIni_hh)
        End If
        If a_dat_sabadoFin_hh <> m_dat_sabadoFin_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_sabadoFin_hh", DbType.DateTime, a_dat_sabadoFin_hh)
        End If
        If a_dat_domingoIni_hh <> m_dat_domingoIni_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_domingoIni_hh", DbType.DateTime, a_dat_domingoIni_hh)
        End If
        If a_dat_domingoFin_hh <> m_dat_domingoFin_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_domingoFin_hh", DbType.DateTime, a_dat_domingoFin_hh)
        End If
        If a_dat_festivoIni_hh <> m_dat_festivoIni_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_festivoIni_hh", DbType.DateTime, a_dat_festivoIni_hh)
        End If
        If a_dat_festivoFin_hh <> m_dat_festivoFin_hh Then
            'PARAMETRO
            m_db.AddInParameter(cmd, "@p_festivoFin_hh", DbType.DateTime, a_dat_festivoFin_hh)
        End If

        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction, the command joins it and commit or rollback is left to the
            ' caller; without one, the command runs on its own.
            If Not p_trn Is Nothing Then
                intFilasAfectadas = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                intFilasAfectadas = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' Any failure is reduced to its message and returned, so the caller must check for a
            ' non-empty string; an empty string means success.
            p_str_error = ex.Message
        End Try

        Return p_str_error
    End Function

    ''' <summary>
    ''' Records uid and eid on the instance before executing, so they stay set even if the insert
    ''' fails. Every column is sent except active, and the same user id fills both creator and
    ''' modifier. The procedure must return a row with an id column.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim dr As SqlDataReader = Nothing

        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estrategiaPrioridad")

        Dim f_str_mensaje As String = ""

        m_str_eid = p_str_eid

        m_str_uid = p_str_uid


        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(cmd, "@p_estrategiaPrioridad", DbType.String, a_str_estrategiaPrioridad)
        m_db.AddInParameter(cmd, "@p_estrategiaPrioridad_codigo", DbType.String, a_str_estrategiaPrioridad_codigo)
        m_db.AddInParameter(cmd, "@p_lunesIni_hh", DbType.DateTime, a_dat_lunesIni_hh)
        m_db.AddInParameter(cmd, "@p_lunesFin_hh", DbType.DateTime, a_dat_lunesFin_hh)
        m_db.AddInParameter(cmd, "@p_martesIni_hh", DbType.DateTime, a_dat_martesIni_hh)
        m_db.AddInParameter(cmd, "@p_martesFin_hh", DbType.DateTime, a_dat_martesFin_hh)
        m_db.AddInParameter(cmd, "@p_miercolesIni_hh", DbType.DateTime, a_dat_miercolesIni_hh)
        m_db.AddInParameter(cmd, "@p_miercolesFin_hh", DbType.DateTime, a_dat_miercolesFin_hh)
        m_db.AddInParameter(cmd, "@p_juevesIni_hh", DbType.DateTime, a_dat_juevesIni_hh)
        m_db.AddInParameter(cmd, "@p_juevesFin_hh", DbType.DateTime, a_dat_juevesFin_hh)
        m_db.AddInParameter(cmd, "@p_viernesIni_hh", DbType.DateTime, a_dat_viernesIni_hh)
        m_db.AddInParameter(cmd, "@p_viernesFin_hh", DbType.DateTime, a_dat_viernesFin_hh)
        m_db.AddInParameter(cmd, "@p_sabadoIni_hh", DbType.DateTime, a_dat_sabadoIni_hh)
        m_db.AddInParameter(cmd, "@p_sabadoFin_hh", DbType.DateTime, a_dat_sabadoFin_hh)
        m_db.AddInParameter(cmd, "@p_domingoIni_hh", DbType.DateTime, a_dat_domingoIni_hh)
        m_db.AddInParameter(cmd, "@p_domingoFin_hh", DbType.DateTime, a_dat_domingoFin_hh)
        m_db.AddInParameter(cmd, "@p_festivoIni_hh", DbType.DateTime, a_dat_festivoIni_hh)
        m_db.AddInParameter(cmd, "@p_festivoFin_hh", DbType.DateTime, a_dat_festivoFin_hh)
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                dr = CType(m_db.ExecuteReader(cmd, p_trn), SqlDataReader)
            Else
                dr = CType(m_db.ExecuteReader(cmd), SqlDataReader)
            End If

            ' A result with no row yields a message and leaves a_int_id unchanged. The m_ copies
            ' are not touched, so a later f_strActualizar on this instance sees each field that
            ' differs from its default as changed.
            If dr.Read Then
                a_int_id = dr.Item("id")
            Else
                f_str_mensaje = "No se insertó el registro"
            End If
        Catch ex As Exception
            f_str_mensaje = ex.Message
        Finally
            If Not (dr Is Nothing) Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try
        Return f_str_mensaje
    End Function

    ''' <summary>
    ''' Unlike f_strActualizar, sends a_bol_active without comparing it to m_bol_active, so the flag
    ''' is written even when unchanged; errors come back prefixed with the class and method name.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim intFilasAfectadas As Integer
        Dim p_str_error As String = ""
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_doc_estrategiaPrioridad")


        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                intFilasAfectadas = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                intFilasAfectadas = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            p_str_error = Me.GetType().Name + " - f_strActivar : " + ex.Message
        End Try

        Return p_str_error
    End Function

    ''' <summary>
    ''' Activates or deactivates a row by id without an instance, using its own connection; p_trn
    ''' may be Nothing. p_int_id is converted with CInt before the Try, so non-numeric text throws
    ''' to the caller instead of returning an error string.
    ''' </summary>
    Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim intFilasAfectadas As Integer
        Dim p_str_error As String = ""
        Dim local_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = local_db.GetSqlStringCommand("act_doc_estrategiaPrioridad")


        cmd.CommandType = CommandType.StoredProcedure

        'asignar valores a parámetros
        local_db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" means inactive: "0" gives False, while "1", "false" or an empty
        ' string all give True.
        local_db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        local_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            If Not p_trn Is Nothing Then
                intFilasAfectadas = local_db.ExecuteNonQuery(cmd, p_trn)
            Else
                'ejecutar la actualizacion
                intFilasAfectadas = local_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' A shared method has no instance, so the message is prefixed with the method name
            ' only.
            p_str_error = " - f_strActivarXID : " + ex.Message
        End Try

        Return p_str_error
    End Function


    Shared Function f_dttdoc_estrategiaPrioridades(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim local_dst As New DataSet
        Dim local_cmd As DbCommand
        Dim local_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        'Obtiene el comando según la base de datos
        If p_str_eid = "" Then
            local_cmd = local_db.GetSqlStringCommand("sel_doc_estrategiaPrioridades")
        Else
            local_cmd = local_db.GetSqlStringCommand("sel_doc_estrategiaPrioridades_m")
            local_db.AddInParameter(local_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        local_cmd.CommandType = CommandType.StoredProcedure

        'asignar parametros
        If p_str_filtro <> "" Then local_db.AddInParameter(local_cmd, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then local_db.AddInParameter(local_cmd, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then local_db.AddInParameter(local_cmd, "@p_campos", DbType.String, p_str_campos)

        Try
            local_dst = local_db.ExecuteDataSet(local_cmd)
            ' The returned table is renamed, so callers can find it by this name whatever the
            ' procedure called it. A result with no table makes Tables(0) fail, and that error is
            ' wrapped below.
            local_dst.Tables(0).TableName = "doc_estrategiaPrioridad"

            Return local_dst.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttdoc_estrategiaPrioridades : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same eid rule as f_dttdoc_estrategiaPrioridades but takes no filter, order or field
    ''' parameters.
    ''' </summary>
    Shared Function f_dttListadoc_estrategiaPrioridades(ByVal p_str_eid As String) As DataTable
        Dim local_dst As New DataSet
        Dim local_cmd As DbCommand
        Dim local_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        'Obtiene el comando según la base de datos
        If p_str_eid = "" Then
            local_cmd = local_db.GetSqlStringCommand("lis_doc_estrategiaPrioridades")
        Else
            local_cmd = local_db.GetSqlStringCommand("lis_doc_estrategiaPrioridades_m")
            local_db.AddInParameter(local_cmd, "@p_eid", DbType.String, p_str_eid)
        End If

        local_cmd.CommandType = CommandType.StoredProcedure

        Try
            local_dst = local_db.ExecuteDataSet(local_cmd)
            local_dst.Tables(0).TableName = "doc_estrategiaPrioridad"

            Return local_dst.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListadoc_estrategiaPrioridades : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the auxiliary read for a_int_id, rebuilding m_db first if needed, and rethrows any
    ''' failure with the class and method name prefixed.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()
        Dim l_dst_resultados As New DataSet
        If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_estrategiaPrioridad_aux")
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        Try
            l_dst_resultados = m_db.ExecuteDataSet(cmd)

            If l_dst_resultados.Tables.Count = 1 AndAlso l_dst_resultados.Tables(0).Rows.Count = 1 Then
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists related rows for the strategy in a_int_id, so the instance must be loaded or inserted
    ''' first. The eid rule matches the shared list functions, and the table is renamed
    ''' doc_estrategiaPrioridad as they do.
    ''' </summary>
    Function f_dtt_tiempoRespuestas(ByVal p_str_eid As String) As DataTable
        Dim local_dst As New DataSet
        Dim local_cmd As DbCommand

        'parametros
        'Obtiene el comando según la base de datos
        If p_str_eid = "" Then
            local_cmd = m_db.GetSqlStringCommand("sel_cnt_tiempoRespuestasXestrategiaPrioridad")
        Else
            local_cmd = m_db.GetSqlStringCommand("sel_cnt_tiempoRespuestasXestrategiaPrioridad_m")
            m_db.AddInParameter(local_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        local_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(local_cmd, "@p_id_estrategiaPrioridad", DbType.Int32, a_int_id)

        'ejecución
        Try
            local_dst = m_db.ExecuteDataSet(local_cmd)
            local_dst.Tables(0).TableName = "doc_estrategiaPrioridad"

            Return local_dst.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dtttiempoRespuesta : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like f_dtt_tiempoRespuestas: it keys on a_int_id, applies the same eid rule and
    ''' renames the table, but calls the document-priority procedures.
    ''' </summary>
    Function f_dtt_prioridadDocumentos(ByVal p_str_eid As String) As DataTable
        Dim local_dst As New DataSet
        Dim local_cmd As DbCommand

        'parametros
        'Obtiene el comando según la base de datos
        If p_str_eid = "" Then
            local_cmd = m_db.GetSqlStringCommand("sel_doc_prioridadDocumentosXestrategiaPrioridad")
        Else
            local_cmd = m_db.GetSqlStringCommand("sel_doc_prioridadDocumentosXestrategiaPrioridad_m")
            m_db.AddInParameter(local_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        local_cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(local_cmd, "@p_id_estrategiaPrioridad", DbType.Int32, a_int_id)

        'ejecución
        Try
            local_dst = m_db.ExecuteDataSet(local_cmd)
            local_dst.Tables(0).TableName = "doc_estrategiaPrioridad"

            Return local_dst.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name + " - f_dttprioridadDocumento : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the given uid, name and code rather than the instance fields. On success it returns
    ''' the v_count value from the last result table as text, not an empty string; on failure it
    ''' returns the exception message.
    ''' </summary>
    Public Function f_strActualizar_doc_estrategiaPrioridad_aux(ByVal p_str_uid As String, ByVal p_str_estrategiaPrioridad As String, ByVal p_str_estrategiaPrioridad_codigo As String) As String
        Dim dst As New DataSet
        Dim p_str_error As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estrategiaPrioridad_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_estrategiaPrioridad", DbType.String, p_str_estrategiaPrioridad)
        m_db.AddInParameter(cmd, "@p_estrategiaPrioridad_codigo", DbType.String, p_str_estrategiaPrioridad_codigo)

        Try
            dst = m_db.ExecuteDataSet(cmd)
            ' Reads the last table in the result: with three tables returned, that is index 2. If
            ' that table has no rows, Rows(0) throws and the message is returned instead.
            p_str_error = dst.Tables(dst.Tables.Count - 1).Rows(0).Item("v_count")
            dst.Dispose()
        Catch ex As Exception
            p_str_error = ex.Message
        End Try
        Return p_str_error
    End Function

    ''' <summary>
    ''' Uses the same procedure, parameters and return handling as
    ''' f_strActualizar_doc_estrategiaPrioridad_aux, so its result is likewise a v_count string or
    ''' an error message.
    ''' </summary>
    Public Function f_strInsertar_doc_estrategiaPrioridad_aux(ByVal p_str_uid As String, ByVal p_str_estrategiaPrioridad As String, ByVal p_str_estrategiaPrioridad_codigo As String) As String
        Dim dst As New DataSet
        Dim p_str_error As String = ""
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("ins_doc_estrategiaPrioridad_aux")

        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd, "@p_estrategiaPrioridad", DbType.String, p_str_estrategiaPrioridad)
        m_db.AddInParameter(cmd, "@p_estrategiaPrioridad_codigo", DbType.String, p_str_estrategiaPrioridad_codigo)

        Try
            dst = m_db.ExecuteDataSet(cmd)
            p_str_error = dst.Tables(dst.Tables.Count - 1).Rows(0).Item("v_count")
            dst.Dispose()
        Catch ex As Exception
            p_str_error = ex.Message
        End Try
        Return p_str_error
    End Function
#End Region
End Class
End Namespace
