' Holds one rental-detail record as public a_ fields that callers edit, each paired with a private
' m_ snapshot of the value last read from the database. The loading constructor fills both copies
' from one stored-procedure row, and f_strActualizar compares them so it sends only the columns
' that differ, while f_strInsertar sends every field and stores the new id back in a_int_id. Write
' methods report failure as a returned message string, with an empty string meaning success. Read
' and lookup methods instead throw a wrapped exception. Instance methods run through m_db and key
' on a_int_id, so a record must be loaded or inserted before its related lists or auxiliary names
' are fetched. Shared methods open their own Database.
Imports capadatos
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
Partial Class equ_detalleAlquiler

#Region "Propiedades"

    ''' <summary>
    ''' Public working copy of each column; callers change these before calling f_strActualizar or
    ''' f_strInsertar. The _aux strings are not read from the main row; they are filled only by
    ''' f_str_enlazarAuxiliares.
    ''' </summary>
    Public a_int_id As Integer = 0
    Public a_bol_active As Boolean = True
    Public a_str_detalleAlquiler As String = ""
    Public a_str_detalleAlquiler_codigo As String = ""
    ''' <summary>
    ''' Dates default to #1/1/1900# rather than Nothing. f_strInsertar sends that value as-is when
    ''' the caller never sets the field.
    ''' </summary>
    Public a_dat_fechaDevolucion_ff As Date = #1/1/1900#
    Public a_dbl_valorHora As Double = 0
    Public a_dbl_ValorHoraStandBy As Double = 0
    Public a_dbl_valorPeriodo As Double = 0
    Public a_dbl_valorMulta As Double = 0
    Public a_dat_fechaDespacho_ff As Date = #1/1/1900#
    Public a_int_id_equipo As Integer = 0
    Public a_str_equipo_aux As String = ""

    Public a_int_id_documento_alquiler As Integer = 0
    Public a_str_documento_alquiler_aux As String = ""

    Public a_int_id_sucursal As Integer = 0
    Public a_str_sucursal_aux As String = ""

    Public a_int_id_tercero As Integer = 0
    Public a_str_tercero_aux As String = ""

    Public a_dat_fechaUltimaFactura_fh As Date = #1/1/1900#
    Public a_dbl_valorMes As Double = 0
    Public a_dat_fechaInicioFactura_fh As Date = #1/1/1900#
    Public a_int_cantidadSolicitada As Integer = 0
    Public a_int_cantidadAlquilada As Integer = 0
    Public a_int_id_catalogo As Integer = 0
    Public a_str_catalogo_aux As String = ""

    ''' <summary>
    ''' Rental state as an Integer; the values it may take are decided outside this code.
    ''' </summary>
    Public a_int_estadoalquiler As Integer = 0
    Public a_bol_bloquearDespacho As Boolean = False
    Public a_bol_esSerializado As Boolean = False


#Region "Administrativas"

    ''' <summary>
    ''' Snapshot of the values read by the loading constructor. It is never written after loading,
    ''' so f_strActualizar treats any a_ field that differs from its m_ twin as changed.
    ''' </summary>
    Private m_int_id As Integer = 0
    Private m_bol_active As Boolean = True
    Private m_str_detalleAlquiler As String = ""
    Private m_str_detalleAlquiler_codigo As String = ""
    Private m_dat_fechaDevolucion_ff As Date = #1/1/1900#
    Private m_dbl_valorHora As Double = 0
    Private m_dbl_ValorHoraStandBy As Double = 0
    Private m_dbl_valorPeriodo As Double = 0
    Private m_dbl_valorMulta As Double = 0
    Private m_dat_fechaDespacho_ff As Date = #1/1/1900#
    Private m_int_id_equipo As Integer = 0
    Private m_str_equipo_aux As String = ""

    Private m_int_id_documento_alquiler As Integer = 0
    Private m_str_documento_alquiler_aux As String = ""

    Private m_int_id_sucursal As Integer = 0
    Private m_str_sucursal_aux As String = ""

    Private m_int_id_tercero As Integer = 0
    Private m_str_tercero_aux As String = ""

    Private m_dat_fechaUltimaFactura_fh As Date = #1/1/1900#
    Private m_dbl_valorMes As Double = 0
    Private m_dat_fechaInicioFactura_fh As Date = #1/1/1900#
    Private m_int_cantidadSolicitada As Integer = 0
    Private m_int_cantidadAlquilada As Integer = 0
    Private m_int_id_catalogo As Integer = 0
    Private m_str_catalogo_aux As String = ""

    Private m_int_estadoalquiler As Integer = 0
    Private m_bol_bloquearDespacho As Boolean = False
    Private m_bol_esSerializado As Boolean = False

    ''' <summary>
    ''' uid and eid have no public twin. They are set only by the loading constructor or by
    ''' f_strInsertar and are exposed through the getters below.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' User id given to the constructor. It is sent as the modifying user on update and activation,
    ''' and as both creator and modifier on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0

    ''' <summary>
    ''' Excluded from serialization, so after deserialization m_db is Nothing. Only f_strInsertar
    ''' recreates it; the other instance methods use it as they find it.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database

    ''' <summary>
    ''' Returns the uid read from the row or passed to f_strInsertar; it is empty for a record that
    ''' was neither loaded nor inserted.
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

#End Region

#End Region

#Region "Constructores"

    ''' <summary>
    ''' Prepares an empty record for insertion: it opens the Database and stores the user id, but it
    ''' reads no row, so every a_ and m_ field keeps its default.
    ''' </summary>
    Sub New(p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub

    ''' <summary>
    ''' Loads the record with id p_id through reg_equ_detalleAlquiler into both the a_ fields and
    ''' the m_ snapshot, so a fresh load reports no changes to f_strActualizar.
    ''' </summary>
    Sub New(p_id As Integer, p_int_idUsuarioModifico As Integer)

        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim L_drw_lector As SqlDataReader = Nothing
        Dim L_cmm_comando As DbCommand

        ' GetSqlStringCommand is given a procedure name, and the next line switches the command to
        ' StoredProcedure so the name is executed as a procedure call.
        L_cmm_comando = m_db.GetSqlStringCommand("reg_equ_detalleAlquiler")
        L_cmm_comando.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        m_db.AddInParameter(L_cmm_comando, "@p_id", DbType.Int32, p_id)

        Try
            L_drw_lector = m_db.ExecuteReader(L_cmm_comando)
            ' Only the first row is read. If the id matches nothing, no field is touched and
            ' a_int_id stays 0, so later keyed calls would target id 0.
            If L_drw_lector.Read() Then

                ' Each column is tested for DBNull by comparing its type name. A NULL column
                ' leaves both copies at their default; for example, a NULL valorHora keeps both at
                ' 0, and a later change to 5 makes f_strActualizar send @p_valorHora = 5.
                If L_drw_lector("id").GetType().ToString() <> "System.DBNull" Then
                    ' The Object from the reader is assigned straight to a typed field, which
                    ' relies on VB implicit conversion; a value of an incompatible type fails here
                    ' and is rethrown by the Catch below.
                    a_int_id = L_drw_lector("id")
                    m_int_id = a_int_id
                End If

                If L_drw_lector("uid").GetType().ToString() <> "System.DBNull" Then
                    ' uid and eid go only into private fields, since no public copy exists for
                    ' them.
                    m_str_uid = L_drw_lector("uid")
                End If

                If L_drw_lector("eid").GetType().ToString() <> "System.DBNull" Then
                    m_str_eid = L_drw_lector("eid")
                End If

                If L_drw_lector("active").GetType().ToString() <> "System.DBNull" Then
                    a_bol_active = L_drw_lector("active")
                    m_bol_active = a_bol_active
                End If

                If L_drw_lector("detalleAlquiler").GetType().ToString() <> "System.DBNull" Then
                    a_str_detalleAlquiler = L_drw_lector("detalleAlquiler")
                    m_str_detalleAlquiler = a_str_detalleAlquiler
                End If

                If L_drw_lector("detalleAlquiler_codigo").GetType().ToString() <> "System.DBNull" Then
                    a_str_detalleAlquiler_codigo = L_drw_lector("detalleAlquiler_codigo")
                    m_str_detalleAlquiler_codigo = a_str_detalleAlquiler_codigo
                End If

                If L_drw_lector("fechaDevolucion_ff").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fechaDevolucion_ff = L_drw_lector("fechaDevolucion_ff")
                    m_dat_fechaDevolucion_ff = a_dat_fechaDevolucion_ff
                End If

                If L_drw_lector("valorHora").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_valorHora = L_drw_lector("valorHora")
                    m_dbl_valorHora = a_dbl_valorHora
                End If

                If L_drw_lector("ValorHoraStandBy").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_ValorHoraStandBy = L_drw_lector("ValorHoraStandBy")
                    m_dbl_ValorHoraStandBy = a_dbl_ValorHoraStandBy
                End If

                If L_drw_lector("valorPeriodo").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_valorPeriodo = L_drw_lector("valorPeriodo")
                    m_dbl_valorPeriodo = a_dbl_valorPeriodo
                End If

                If L_drw_lector("valorMulta").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_valorMulta = L_drw_lector("valorMulta")
                    m_dbl_valorMulta = a_dbl_valorMulta
                End If

                If L_drw_lector("fechaDespacho_ff").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fechaDespacho_ff = L_drw_lector("fechaDespacho_ff")
                    m_dat_fechaDespacho_ff = a_dat_fechaDespacho_ff
                End If

                If L_drw_lector("id_equipo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_equipo = L_drw_lector("id_equipo")
                    m_int_id_equipo = a_int_id_equipo
                End If

                ' The column is read under the name "id_documento.alquiler", dot included,
                ' although the update and insert parameters use "_alquiler".
                If L_drw_lector("id_documento.alquiler").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_documento_alquiler = L_drw_lector("id_documento.alquiler")
                    m_int_id_documento_alquiler = a_int_id_documento_alquiler
                End If

                If L_drw_lector("id_sucursal").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_sucursal = L_drw_lector("id_sucursal")
                    m_int_id_sucursal = a_int_id_sucursal
                End If

                If L_drw_lector("id_tercero").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_tercero = L_drw_lector("id_tercero")
                    m_int_id_tercero = a_int_id_tercero
                End If

                If L_drw_lector("fechaUltimaFactura_fh").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fechaUltimaFactura_fh = L_drw_lector("fechaUltimaFactura_fh")
                    m_dat_fechaUltimaFactura_fh = a_dat_fechaUltimaFactura_fh
                End If

                If L_drw_lector("valorMes").GetType().ToString() <> "System.DBNull" Then
                    a_dbl_valorMes = L_drw_lector("valorMes")
                    m_dbl_valorMes = a_dbl_valorMes
                End If

                If L_drw_lector("fechaInicioFactura_fh").GetType().ToString() <> "System.DBNull" Then
                    a_dat_fechaInicioFactura_fh = L_drw_lector("fechaInicioFactura_fh")
                    m_dat_fechaInicioFactura_fh = a_dat_fechaInicioFactura_fh
                End If

                If L_drw_lector("cantidadSolicitada").GetType().ToString() <> "System.DBNull" Then
                    a_int_cantidadSolicitada = L_drw_lector("cantidadSolicitada")
                    m_int_cantidadSolicitada = a_int_cantidadSolicitada
                End If

                If L_drw_lector("cantidadAlquilada").GetType().ToString() <> "System.DBNull" Then
                    a_int_cantidadAlquilada = L_drw_lector("cantidadAlquilada")
                    m_int_cantidadAlquilada = a_int_cantidadAlquilada
                End If

                If L_drw_lector("id_catalogo").GetType().ToString() <> "System.DBNull" Then
                    a_int_id_catalogo = L_drw_lector("id_catalogo")
                    m_int_id_catalogo = a_int_id_catalogo
                End If

                If L_drw_lector("estadoalquiler").GetType().ToString() <> "System.DBNull" Then
                    a_int_estadoalquiler = L_drw_lector("estadoalquiler")
                    m_int_estadoalquiler = a_int_estadoalquiler
                End If

                If L_drw_lector("bloquearDespacho").GetType().ToString() <> "System.DBNull" Then
                    a_bol_bloquearDespacho = L_drw_lector("bloquearDespacho")
                    m_bol_bloquearDespacho = a_bol_bloquearDespacho
                End If

                If L_drw_lector("esSerializado").GetType().ToString() <> "System.DBNull" Then
                    a_bol_esSerializado = L_drw_lector("esSerializado")
                    m_bol_esSerializado = a_bol_esSerializado
                End If

            End If

        Catch ex As Exception

            ' The reader is closed before rethrowing. The Finally block checks IsClosed again, so
            ' it does not close the reader a second time.
            If L_drw_lector IsNot Nothing AndAlso Not L_drw_lector.IsClosed Then
                L_drw_lector.Close()
            End If

            ' The new exception carries only the type name and the original message, not the
            ' original exception object.
            Throw New Exception(Me.GetType.Name + "- New   : " + ex.Message)

        Finally

            If L_drw_lector IsNot Nothing AndAlso Not L_drw_lector.IsClosed Then
                L_drw_lector.Close()
            End If

        End Try

    End Sub

#End Region

#Region "Metodos Generador"

    ''' <summary>
    ''' Saves the changed fields of the record keyed by a_int_id. It returns an empty string on
    ''' success and the raw exception message on failure. A row count of zero is not reported.
    ''' </summary>
    Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        f_strActualizar = ""

        Dim L_int_resultado As Integer
        Dim L_cmm_comando As DbCommand

        L_cmm_comando = m_db.GetSqlStringCommand("upd_equ_detalleAlquiler")

        L_cmm_comando.CommandType = CommandType.StoredProcedure

        ' The id is always sent as the key, whether or not it changed, so a_int_id must hold the
        ' target row's id.
        m_db.AddInParameter(L_cmm_comando, "@p_id", DbType.Int32, a_int_id)
        ' Each optional parameter is added only when the working value differs from the loaded
        ' snapshot. Unchanged columns are therefore absent from the command, and the procedure
        ' receives only what the caller edited.
        If Not Me.a_bol_active = m_bol_active Then
            m_db.AddInParameter(L_cmm_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If
        If Not Me.a_str_detalleAlquiler = m_str_detalleAlquiler Then
            m_db.AddInParameter(L_cmm_comando, "@p_detalleAlquiler", DbType.String, a_str_detalleAlquiler)
        End If
        If Not Me.a_str_detalleAlquiler_codigo = m_str_detalleAlquiler_codigo Then
            m_db.AddInParameter(L_cmm_comando, "@p_detalleAlquiler_codigo", DbType.String, a_str_detalleAlquiler_codigo)
        End If
        ' Dates are compared by full value, so changing only the time part still counts as a
        ' change and sends the parameter.
        If Not Me.a_dat_fechaDevolucion_ff = m_dat_fechaDevolucion_ff Then
            m_db.AddInParameter(L_cmm_comando, "@p_fechaDevolucion_ff", DbType.DateTime, a_dat_fechaDevolucion_ff)
        End If
        If Not Me.a_dbl_valorHora = m_dbl_valorHora Then
            m_db.AddInParameter(L_cmm_comando, "@p_valorHora", DbType.Double, a_dbl_valorHora)
        End If
        If Not Me.a_dbl_ValorHoraStandBy = m_dbl_ValorHoraStandBy Then
            m_db.AddInParameter(L_cmm_comando, "@p_ValorHoraStandBy", DbType.Double, a_dbl_ValorHoraStandBy)
        End If
        If Not Me.a_dbl_valorPeriodo = m_dbl_valorPeriodo Then
            m_db.AddInParameter(L_cmm_comando, "@p_valorPeriodo", DbType.Double, a_dbl_valorPeriodo)
        End If
        If Not Me.a_dbl_valorMulta = m_dbl_valorMulta Then
            m_db.AddInParameter(L_cmm_comando, "@p_valorMulta", DbType.Double, a_dbl_valorMulta)
        End If
        If Not Me.a_dat_fechaDespacho_ff = m_dat_fechaDespacho_ff Then
            m_db.AddInParameter(L_cmm_comando, "@p_fechaDespacho_ff", DbType.DateTime, a_dat_fechaDespacho_ff)
        End If
        If Not Me.a_int_id_equipo = m_int_id_equipo Then
            m_db.AddInParameter(L_cmm_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        End If

        If Not Me.a_int_id_documento_alquiler = m_int_id_documento_alquiler Then
            m_db.AddInParameter(L_cmm_comando, "@p_id_documento_alquiler", DbType.Int32, a_int_id_documento_alquiler)
        End If

        If Not Me.a_int_id_sucursal = m_int_id_sucursal Then
            m_db.AddInParameter(L_cmm_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        End If

        If Not Me.a_int_id_tercero = m_int_id_tercero Then
            m_db.AddInParameter(L_cmm_comando, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
        End If

        If Not Me.a_dat_fechaUltimaFactura_fh = m_dat_fechaUltimaFactura_fh Then
            m_db.AddInParameter(L_cmm_comando, "@p_fechaUltimaFactura_fh", DbType.DateTime, a_dat_fechaUltimaFactura_fh)
        End If

        If Not Me.a_dbl_valorMes = m_dbl_valorMes Then
            m_db.AddInParameter(L_cmm_comando, "@p_valorMes", DbType.Double, a_dbl_valorMes)
        End If

        If Not Me.a_dat_fechaInicioFactura_fh = m_dat_fechaInicioFactura_fh Then
            m_db.AddInParameter(L_cmm_comando, "@p_fechaInicioFactura_fh", DbType.DateTime, a_dat_fechaInicioFactura_fh)
        End If

        If Not Me.a_int_cantidadSolicitada = m_int_cantidadSolicitada Then
            m_db.AddInParameter(L_cmm_comando, "@p_cantidadSolicitada", DbType.Int32, a_int_cantidadSolicitada)
        End If

        If Not Me.a_int_cantidadAlquilada = m_int_cantidadAlquilada Then
            m_db.AddInParameter(L_cmm_comando, "@p_cantidadAlquilada", DbType.Int32, a_int_cantidadAlquilada)
        End If

        If Not Me.a_int_id_catalogo = m_int_id_catalogo Then
            m_db.AddInParameter(L_cmm_comando, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)
        End If

        ' The snapshot is not refreshed after a successful save, so calling f_strActualizar again
        ' sends the same changed columns once more.
        If Not Me.a_int_estadoalquiler = m_int_estadoalquiler Then
            m_db.AddInParameter(L_cmm_comando, "@p_estadoalquiler", DbType.Int32, a_int_estadoalquiler)
        End If

        If Not Me.a_bol_bloquearDespacho = m_bol_bloquearDespacho Then
            m_db.AddInParameter(L_cmm_comando, "@p_bloquearDespacho", DbType.Boolean, a_bol_bloquearDespacho)
        End If

        If Not Me.a_bol_esSerializado = m_bol_esSerializado Then
            m_db.AddInParameter(L_cmm_comando, "@p_esSerializado", DbType.Boolean, a_bol_esSerializado)
        End If


        ' The modifying user is always sent, even when no other column changed.
        m_db.AddInParameter(L_cmm_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            ' With a transaction the command joins the caller's transaction, and committing or
            ' rolling back stays with the caller. Without one it runs on its own connection.
            If p_trn IsNot Nothing Then
                L_int_resultado = m_db.ExecuteNonQuery(L_cmm_comando, p_trn)
            Else
                L_int_resultado = m_db.ExecuteNonQuery(L_cmm_comando)
            End If

        Catch ex As Exception

            ' Unlike f_strActivar, the message is returned with no method prefix.
            Return ex.Message

        End Try
    End Function

    ''' <summary>
    ''' Creates a new row from every a_ field, tagging it with the given uid and eid. It returns an
    ''' empty string on success, a fixed message when the procedure returns no row, or the exception
    ''' message.
    ''' </summary>
    Function f_strInsertar(ByVal p_str_uid As String,
                            ByVal p_str_eid As String,
                           Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Recreates the Database when m_db was lost, for example after the object was
        ' deserialized.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim L_drw_lector As SqlDataReader = Nothing
        Dim L_cmm_comando As DbCommand
        Dim L_str_resultado As String = ""

        L_cmm_comando = m_db.GetSqlStringCommand("ins_equ_detalleAlquiler")

        ' uid and eid are stored on the instance before sending, so the getters return them even
        ' if the insert then fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        L_cmm_comando.CommandType = CommandType.StoredProcedure

        ' All fields are sent regardless of the snapshot. a_bol_active is not among the
        ' parameters.
        m_db.AddInParameter(L_cmm_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(L_cmm_comando, "@p_eid", DbType.String, m_str_eid)
        m_db.AddInParameter(L_cmm_comando, "@p_detalleAlquiler", DbType.String, a_str_detalleAlquiler)
        m_db.AddInParameter(L_cmm_comando, "@p_detalleAlquiler_codigo", DbType.String, a_str_detalleAlquiler_codigo)
        m_db.AddInParameter(L_cmm_comando, "@p_fechaDevolucion_ff", DbType.DateTime, a_dat_fechaDevolucion_ff)
        m_db.AddInParameter(L_cmm_comando, "@p_valorHora", DbType.Double, a_dbl_valorHora)
        m_db.AddInParameter(L_cmm_comando, "@p_ValorHoraStandBy", DbType.Double, a_dbl_ValorHoraStandBy)
        m_db.AddInParameter(L_cmm_comando, "@p_valorPeriodo", DbType.Double, a_dbl_valorPeriodo)
        m_db.AddInParameter(L_cmm_comando, "@p_valorMulta", DbType.Double, a_dbl_valorMulta)
        m_db.AddInParameter(L_cmm_comando, "@p_fechaDespacho_ff", DbType.DateTime, a_dat_fechaDespacho_ff)
        m_db.AddInParameter(L_cmm_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)

        m_db.AddInParameter(L_cmm_comando, "@p_id_documento_alquiler", DbType.Int32, a_int_id_documento_alquiler)

        m_db.AddInParameter(L_cmm_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)

        m_db.AddInParameter(L_cmm_comando, "@p_id_tercero", DbType.Int32, a_int_id_tercero)

        m_db.AddInParameter(L_cmm_comando, "@p_fechaUltimaFactura_fh", DbType.DateTime, a_dat_fechaUltimaFactura_fh)
        m_db.AddInParameter(L_cmm_comando, "@p_valorMes", DbType.Double, a_dbl_valorMes)
        m_db.AddInParameter(L_cmm_comando, "@p_fechaInicioFactura_fh", DbType.DateTime, a_dat_fechaInicioFactura_fh)
        m_db.AddInParameter(L_cmm_comando, "@p_cantidadSolicitada", DbType.Int32, a_int_cantidadSolicitada)
        m_db.AddInParameter(L_cmm_comando, "@p_cantidadAlquilada", DbType.Int32, a_int_cantidadAlquilada)
        m_db.AddInParameter(L_cmm_comando, "@p_id_catalogo", DbType.Int32, a_int_id_catalogo)

        m_db.AddInParameter(L_cmm_comando, "@p_estadoalquiler", DbType.Int32, a_int_estadoalquiler)
        m_db.AddInParameter(L_cmm_comando, "@p_bloquearDespacho", DbType.Boolean, a_bol_bloquearDespacho)
        m_db.AddInParameter(L_cmm_comando, "@p_esSerializado", DbType.Boolean, a_bol_esSerializado)

        ' The same constructor-supplied user id is sent as both creator and last modifier.
        m_db.AddInParameter(L_cmm_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(L_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                L_drw_lector = m_db.ExecuteReader(L_cmm_comando, p_trn)
            Else
                L_drw_lector = m_db.ExecuteReader(L_cmm_comando)
            End If
            ' The procedure is expected to return the new id in an "id" column of its first row.
            ' Only a_int_id is set; m_int_id stays at its old value. Because f_strActualizar keys
            ' on a_int_id, an update after insert targets the new row.
            If L_drw_lector.Read Then
                a_int_id = L_drw_lector("id")
            Else
                ' No row back is treated as failure, and a_int_id is left unchanged.
                L_str_resultado = "No se insertó el registro"
            End If

        Catch ex As Exception
            L_str_resultado = ex.Message

        Finally
            ' The reader is closed in every case, so an open reader never holds the connection
            ' after the method returns.
            If L_drw_lector IsNot Nothing AndAlso Not L_drw_lector.IsClosed Then
                L_drw_lector.Close()
            End If
        End Try

        Return L_str_resultado

    End Function

    ''' <summary>
    ''' Writes only the active flag in a_bol_active for the row a_int_id. It returns an empty string
    ''' on success or a message prefixed with the type and method name.
    ''' </summary>
    Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String

        f_strActivar = ""
        Dim L_int_resultado As Integer
        Dim L_cmm_comando As DbCommand

        L_cmm_comando = m_db.GetSqlStringCommand("act_equ_detalleAlquiler")

        L_cmm_comando.CommandType = CommandType.StoredProcedure

        ' m_bol_active is not updated here, so a later f_strActualizar still sees a_bol_active as
        ' changed and sends @p_active again.
        m_db.AddInParameter(L_cmm_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(L_cmm_comando, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(L_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                L_int_resultado = m_db.ExecuteNonQuery(L_cmm_comando, p_trn)
            Else
                L_int_resultado = m_db.ExecuteNonQuery(L_cmm_comando)
            End If

        Catch ex As Exception

            f_strActivar = Me.GetType.Name + " - f_strActivar : " + ex.Message

        End Try

    End Function

    ''' <summary>
    ''' Shared variant of f_strActivar that takes the id and flag as strings and opens its own
    ''' Database.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, _
                                           ByVal p_bol_active As String, _
                                           ByVal p_int_idUsuario As Integer, _
                                           ByVal p_trn As DbTransaction) As String

        f_strActivarXID = ""
        Dim L_int_resultado As Integer
        Dim L_str_cadenaConexion As String
        Dim L_db_baseDatos As Database
        Dim L_cmm_comando As DbCommand

        L_str_cadenaConexion = New conexion().f_str_cadenaConexion
        L_db_baseDatos = conexion.CrearBaseDatos(L_str_cadenaConexion)

        L_cmm_comando = L_db_baseDatos.GetSqlStringCommand("act_equ_detalleAlquiler")

        L_cmm_comando.CommandType = CommandType.StoredProcedure

        ' CInt runs outside the Try, so a non-numeric id such as "abc" throws to the caller
        ' instead of being returned as a message.
        L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive. For example, "0" gives False, while "1",
        ' "false" or "" all give True.
        L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)

        Try
            ' p_trn is required in the signature but may be Nothing, in which case the command
            ' runs without a transaction.
            If p_trn IsNot Nothing Then
                L_int_resultado = L_db_baseDatos.ExecuteNonQuery(L_cmm_comando, p_trn)
            Else
                L_int_resultado = L_db_baseDatos.ExecuteNonQuery(L_cmm_comando)
            End If

        Catch ex As Exception

            ' The message is prefixed with the method name only, without the type name used by the
            ' instance methods.
            f_strActivarXID = " - f_strActivarXID : " + ex.Message

        End Try

    End Function

    ''' <summary>
    ''' Returns a table of records from a listing procedure. Filter, order and field list are passed
    ''' as strings to the procedure, and eid selects which procedure variant runs.
    ''' </summary>
    Public Shared Function f_dttequ_detalleAlquileres(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim L_dts_base As New DataSet
        Dim L_dtt_retorno As DataTable
        Dim L_str_cadenaConexion As String
        Dim L_db_baseDatos As Database
        Dim L_cmm_comando As DbCommand

        L_str_cadenaConexion = New conexion().f_str_cadenaConexion

        L_db_baseDatos = conexion.CrearBaseDatos(L_str_cadenaConexion)
        ' An empty eid selects the base procedure with no @p_eid. Any other eid selects the "_m"
        ' variant and passes it through.
        If p_str_eid = "" Then
            L_cmm_comando = L_db_baseDatos.GetSqlStringCommand("sel_equ_detalleAlquileres")
        Else
            L_cmm_comando = L_db_baseDatos.GetSqlStringCommand("sel_equ_detalleAlquileres_m")
            L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        L_cmm_comando.CommandType = CommandType.StoredProcedure
        ' Empty filter, order and field strings are left off the command entirely instead of being
        ' sent as empty strings.
        If Not p_str_filtro = "" Then
            L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If Not p_str_orden = "" Then
            L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If Not p_str_campos = "" Then
            L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            L_dts_base = L_db_baseDatos.ExecuteDataSet(L_cmm_comando)
            ' The first result table is renamed "equ_detalleAlquiler" so callers can find it by a
            ' fixed name whatever the procedure called it.
            L_dts_base.Tables(0).TableName = "equ_detalleAlquiler"
            L_dtt_retorno = L_dts_base.Tables(0)
            Return L_dtt_retorno
        Catch ex As Exception
            ' Failures are rethrown, not returned, unlike the write methods; only the message text
            ' is kept.
            Throw New Exception("f_dttequ_detalleAlquileres : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same eid-based choice of procedure as f_dttequ_detalleAlquileres, but with no filter, order
    ''' or field parameters.
    ''' </summary>
    Public Shared Function f_dttListaequ_detalleAlquileres(ByVal p_str_eid As String) As DataTable

        Dim L_dts_base As New DataSet
        Dim L_dtt_retorno As DataTable
        Dim L_str_cadenaConexion As String
        Dim L_db_baseDatos As Database
        Dim L_cmm_comando As DbCommand

        L_str_cadenaConexion = New conexion().f_str_cadenaConexion

        L_db_baseDatos = conexion.CrearBaseDatos(L_str_cadenaConexion)
        If p_str_eid = "" Then
            L_cmm_comando = L_db_baseDatos.GetSqlStringCommand("lis_equ_detalleAlquileres")
        Else
            L_cmm_comando = L_db_baseDatos.GetSqlStringCommand("lis_equ_detalleAlquileres_m")
            L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        L_cmm_comando.CommandType = CommandType.StoredProcedure

        Try
            L_dts_base = L_db_baseDatos.ExecuteDataSet(L_cmm_comando)
            L_dts_base.Tables(0).TableName = "equ_detalleAlquiler"
            L_dtt_retorno = L_dts_base.Tables(0)
            Return L_dtt_retorno
        Catch ex As Exception
            Throw New Exception(" - f_dttListaequ_detalleAlquileres : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Funciones Complemento"

    ''' <summary>
    ''' Fills the five _aux display strings for the record a_int_id from
    ''' reg_equ_detalleAlquiler_aux. a_int_id must be set first, by loading or inserting.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim L_dts_equ_detalleAlquiler As DataSet = New Data.DataSet
        Dim L_cmm_transaccionSQL As DbCommand

        L_cmm_transaccionSQL = m_db.GetSqlStringCommand("reg_equ_detalleAlquiler_aux")
        L_cmm_transaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_id", DbType.Int32, a_int_id)

        Try
            L_dts_equ_detalleAlquiler = m_db.ExecuteDataSet(L_cmm_transaccionSQL)
            ' The names are copied only when exactly one table with exactly one row comes back.
            ' Any other shape leaves the _aux fields as they were, without an error.
            If L_dts_equ_detalleAlquiler.Tables.Count = 1 AndAlso _
               L_dts_equ_detalleAlquiler.Tables(0).Rows.Count = 1 Then
                ' Each Item value is assigned to a String field. A value that cannot convert
                ' raises an error, which the Catch wraps with the type and method name.
                a_str_equipo_aux = L_dts_equ_detalleAlquiler.Tables(0).Rows(0).Item("equipo")
                a_str_documento_alquiler_aux = L_dts_equ_detalleAlquiler.Tables(0).Rows(0).Item("documento_alquiler")
                a_str_sucursal_aux = L_dts_equ_detalleAlquiler.Tables(0).Rows(0).Item("sucursal")
                a_str_tercero_aux = L_dts_equ_detalleAlquiler.Tables(0).Rows(0).Item("tercero")
                a_str_catalogo_aux = L_dts_equ_detalleAlquiler.Tables(0).Rows(0).Item("catalogo")
            End If

        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Returns the liquidation rows linked to this rental detail, keyed on a_int_id, with the same
    ''' empty-or-not eid choice of procedure.
    ''' </summary>
    Public Function f_dtt_detalleLiquidaciones(ByVal p_str_eid As String) As DataTable

        Dim L_dts_equ_detalleAlquiler As DataSet = New DataSet
        Dim L_cmm_transaccionSQL As DbCommand

        If p_str_eid = "" Then
            L_cmm_transaccionSQL = m_db.GetSqlStringCommand("sel_alq_detalleLiquidacionesXdetalleAlquiler")
        Else
            L_cmm_transaccionSQL = m_db.GetSqlStringCommand("sel_alq_detalleLiquidacionesXdetalleAlquiler_m")
            m_db.AddInParameter(L_cmm_transaccionSQL, "@p_eid", DbType.String, p_str_eid)
        End If

        ' The command type is set after @p_eid may already have been added; parameters do not
        ' depend on the command type, so this order is fine.
        L_cmm_transaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_id_detalleAlquiler", DbType.Int32, a_int_id)


        Try

            L_dts_equ_detalleAlquiler = m_db.ExecuteDataSet(L_cmm_transaccionSQL)
            ' Renamed to "equ_detalleAlquiler" like the other lookups, even though the rows come
            ' from a different procedure.
            L_dts_equ_detalleAlquiler.Tables(0).TableName = "equ_detalleAlquiler"
            f_dtt_detalleLiquidaciones = L_dts_equ_detalleAlquiler.Tables(0)

        Catch ex As Exception
            ' The method name in the message, f_dttdetalleLiquidacion, differs from the function's
            ' own name, so search for this text when tracing errors.
            Throw New Exception(Me.GetType.Name + " - f_dttdetalleLiquidacion : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the item-document rows linked to this rental detail, keyed on a_int_id, using the
    ''' base or "_m" procedure depending on whether eid is empty.
    ''' </summary>
    Public Function f_dtt_detallealquiler_itemdocumentos(ByVal p_str_eid As String) As DataTable

        Dim L_dts_equ_detalleAlquiler As DataSet = New DataSet
        Dim L_cmm_transaccionSQL As DbCommand

        If p_str_eid = "" Then
            L_cmm_transaccionSQL = m_db.GetSqlStringCommand("sel_alq_detallealquiler_itemdocumentosXdetalleAlquiler")
        Else
            L_cmm_transaccionSQL = m_db.GetSqlStringCommand("sel_alq_detallealquiler_itemdocumentosXdetalleAlquiler_m")
            m_db.AddInParameter(L_cmm_transaccionSQL, "@p_eid", DbType.String, p_str_eid)
        End If

        L_cmm_transaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_id_detalleAlquiler", DbType.Int32, a_int_id)


        Try

            L_dts_equ_detalleAlquiler = m_db.ExecuteDataSet(L_cmm_transaccionSQL)
            L_dts_equ_detalleAlquiler.Tables(0).TableName = "equ_detalleAlquiler"
            f_dtt_detallealquiler_itemdocumentos = L_dts_equ_detalleAlquiler.Tables(0)

        Catch ex As Exception
            Throw New Exception(Me.GetType.Name + " - f_dttdetallealquiler_itemdocumento : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the rows of sel_esXdetalleAlquiler (or its "_m" variant when eid is not empty) for
    ''' this rental detail, keyed on a_int_id.
    ''' </summary>
    Public Function f_dtt_tarifas(ByVal p_str_eid As String) As DataTable

        Dim L_dts_equ_detalleAlquiler As DataSet = New DataSet
        Dim L_cmm_transaccionSQL As DbCommand

        If p_str_eid = "" Then
            L_cmm_transaccionSQL = m_db.GetSqlStringCommand("sel_esXdetalleAlquiler")
        Else
            L_cmm_transaccionSQL = m_db.GetSqlStringCommand("sel_esXdetalleAlquiler_m")
            m_db.AddInParameter(L_cmm_transaccionSQL, "@p_eid", DbType.String, p_str_eid)
        End If

        L_cmm_transaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_id_detalleAlquiler", DbType.Int32, a_int_id)


        Try

            L_dts_equ_detalleAlquiler = m_db.ExecuteDataSet(L_cmm_transaccionSQL)
            L_dts_equ_detalleAlquiler.Tables(0).TableName = "equ_detalleAlquiler"
            f_dtt_tarifas = L_dts_equ_detalleAlquiler.Tables(0)

        Catch ex As Exception
            ' The method name in the message, f_dtttarifa, differs from the function name.
            Throw New Exception(Me.GetType.Name + " - f_dtttarifa : " + ex.Message)
        End Try

    End Function

#End Region


#Region "Migracion"

    ''' <summary>
    ''' Runs ins_equ_detalleAlquiler_aux with the given descriptive strings and returns the
    ''' "v_count" value from the procedure as a string, or the exception message on failure. It uses
    ''' none of the instance's a_ or m_ fields, only m_db.
    ''' </summary>
    Function f_strActualizar_equ_detalleAlquiler_aux(ByVal p_str_uid As String, _
                 ByVal p_str_detalleAlquiler As String, _
                 ByVal p_str_detalleAlquiler_codigo As String, _
                 ByVal p_str_detalleAlquiler_equipo_equipo As String, _
                 ByVal p_str_detalleAlquiler_equipo_equipo_codigo As String, _
                 ByVal p_str_detalleAlquiler_equipo_equipo_serial As String, _
                 ByVal p_str_detalleAlquiler_alquiler_alquiler As String, _
                 ByVal p_str_detalleAlquiler_alquiler_alquiler_codigo As String, _
                 ByVal p_int_detalleAlquiler_alquiler_alquiler_numero As Integer, _
                 ByVal p_str_detalleAlquiler_sucursal_sucursal As String, _
                 ByVal p_str_detalleAlquiler_sucursal_sucursal_codigo As String, _
                 ByVal p_str_detalleAlquiler_tercero_tercero As String, _
                 ByVal p_str_detalleAlquiler_tercero_tercero_codigo As String, _
                 ByVal p_str_detalleAlquiler_tercero_tercero_nit As String, _
                 ByVal p_str_detalleAlquiler_tercero_tercero_nombreCorto As String) As String

        Dim L_dts_equ_detalleAlquiler As New DataSet
        Dim L_cmm_transaccionSQL As DbCommand
        Dim L_str_resultado As String = ""

        ' The procedure name is the same one used by f_strInsertar_equ_detalleAlquiler_aux below,
        ' with the same parameters.
        L_cmm_transaccionSQL = m_db.GetSqlStringCommand("ins_equ_detalleAlquiler_aux")

        L_cmm_transaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler", DbType.String, p_str_detalleAlquiler)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_codigo", DbType.String, p_str_detalleAlquiler_codigo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_equipo_equipo", DbType.String, p_str_detalleAlquiler_equipo_equipo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_equipo_equipo_codigo", DbType.String, p_str_detalleAlquiler_equipo_equipo_codigo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_equipo_equipo_serial", DbType.String, p_str_detalleAlquiler_equipo_equipo_serial)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_alquiler_alquiler", DbType.String, p_str_detalleAlquiler_alquiler_alquiler)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_alquiler_alquiler_codigo", DbType.String, p_str_detalleAlquiler_alquiler_alquiler_codigo)
        ' The only numeric parameter here; every other value goes as a string.
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_alquiler_alquiler_numero", DbType.Int32, p_int_detalleAlquiler_alquiler_alquiler_numero)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_sucursal_sucursal", DbType.String, p_str_detalleAlquiler_sucursal_sucursal)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_sucursal_sucursal_codigo", DbType.String, p_str_detalleAlquiler_sucursal_sucursal_codigo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_tercero_tercero", DbType.String, p_str_detalleAlquiler_tercero_tercero)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_tercero_tercero_codigo", DbType.String, p_str_detalleAlquiler_tercero_tercero_codigo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_tercero_tercero_nit", DbType.String, p_str_detalleAlquiler_tercero_tercero_nit)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_tercero_tercero_nombreCorto", DbType.String, p_str_detalleAlquiler_tercero_tercero_nombreCorto)

        Try
            L_dts_equ_detalleAlquiler = m_db.ExecuteDataSet(L_cmm_transaccionSQL)
            ' Reads "v_count" from the first row of the last table returned. If that table is
            ' empty or lacks the column, the error is caught and its message becomes the result.
            L_str_resultado = L_dts_equ_detalleAlquiler.Tables(L_dts_equ_detalleAlquiler.Tables.Count - 1).Rows(0).Item("v_count")
            ' The DataSet is disposed only on the success path.
            L_dts_equ_detalleAlquiler.Dispose()
        Catch ex As Exception
            L_str_resultado = ex.Message
        End Try

        Return L_str_resultado

    End Function

    ''' <summary>
    ''' Same procedure, parameters and return contract as f_strActualizar_equ_detalleAlquiler_aux:
    ''' "v_count" from the last table on success, or the exception message on failure.
    ''' </summary>
    Function f_strInsertar_equ_detalleAlquiler_aux(ByVal p_str_uid As String, _
             ByVal p_str_detalleAlquiler As String, _
                 ByVal p_str_detalleAlquiler_codigo As String, _
                 ByVal p_str_detalleAlquiler_equipo_equipo As String, _
                 ByVal p_str_detalleAlquiler_equipo_equipo_codigo As String, _
                 ByVal p_str_detalleAlquiler_equipo_equipo_serial As String, _
                 ByVal p_str_detalleAlquiler_alquiler_alquiler As String, _
                 ByVal p_str_detalleAlquiler_alquiler_alquiler_codigo As String, _
                 ByVal p_int_detalleAlquiler_alquiler_alquiler_numero As Integer, _
                 ByVal p_str_detalleAlquiler_sucursal_sucursal As String, _
                 ByVal p_str_detalleAlquiler_sucursal_sucursal_codigo As String, _
                 ByVal p_str_detalleAlquiler_tercero_tercero As String, _
                 ByVal p_str_detalleAlquiler_tercero_tercero_codigo As String, _
                 ByVal p_str_detalleAlquiler_tercero_tercero_nit As String, _
                 ByVal p_str_detalleAlquiler_tercero_tercero_nombreCorto As String) As String

        Dim L_dts_equ_detalleAlquiler As New DataSet
        Dim L_cmm_transaccionSQL As DbCommand
        Dim L_str_resultado As String = ""

        L_cmm_transaccionSQL = m_db.GetSqlStringCommand("ins_equ_detalleAlquiler_aux")

        L_cmm_transaccionSQL.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler", DbType.String, p_str_detalleAlquiler)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_codigo", DbType.String, p_str_detalleAlquiler_codigo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_equipo_equipo", DbType.String, p_str_detalleAlquiler_equipo_equipo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_equipo_equipo_codigo", DbType.String, p_str_detalleAlquiler_equipo_equipo_codigo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_equipo_equipo_serial", DbType.String, p_str_detalleAlquiler_equipo_equipo_serial)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_alquiler_alquiler", DbType.String, p_str_detalleAlquiler_alquiler_alquiler)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_alquiler_alquiler_codigo", DbType.String, p_str_detalleAlquiler_alquiler_alquiler_codigo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_alquiler_alquiler_numero", DbType.Int32, p_int_detalleAlquiler_alquiler_alquiler_numero)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_sucursal_sucursal", DbType.String, p_str_detalleAlquiler_sucursal_sucursal)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_sucursal_sucursal_codigo", DbType.String, p_str_detalleAlquiler_sucursal_sucursal_codigo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_tercero_tercero", DbType.String, p_str_detalleAlquiler_tercero_tercero)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_tercero_tercero_codigo", DbType.String, p_str_detalleAlquiler_tercero_tercero_codigo)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_tercero_tercero_nit", DbType.String, p_str_detalleAlquiler_tercero_tercero_nit)
        m_db.AddInParameter(L_cmm_transaccionSQL, "@p_detalleAlquiler_tercero_tercero_nombreCorto", DbType.String, p_str_detalleAlquiler_tercero_tercero_nombreCorto)

        Try
            L_dts_equ_detalleAlquiler = m_db.ExecuteDataSet(L_cmm_transaccionSQL)
            ' The last table is used because the procedure may return several result sets; only
            ' the first row of that table is read.
            L_str_resultado = L_dts_equ_detalleAlquiler.Tables(L_dts_equ_detalleAlquiler.Tables.Count - 1).Rows(0).Item("v_count")
            L_dts_equ_detalleAlquiler.Dispose()
        Catch ex As Exception
            ' Any failure, including an empty last table, is returned as text, so callers must
            ' tell a count from an error message themselves.
            L_str_resultado = ex.Message
        End Try

        Return L_str_resultado

    End Function

#End Region

End Class
End Namespace
