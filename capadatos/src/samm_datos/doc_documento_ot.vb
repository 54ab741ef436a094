Imports capadatos.samm_datos
Imports System.Math
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
''' <summary>
''' Serializable order record. Each public a_ field is the value being edited, and each private m_
''' field holds that value as last read from the database or sent by a successful f_strActualizar.
''' f_strActualizar compares the two sets and sends only the order columns that differ.
''' </summary>
<Serializable()>
Public Class doc_documento_ot
    Inherits capadatos.samm_datos.doc_documento
    Public a_str_documento_ot As String = ""
    Public a_str_motivoServicio As String = ""
    ''' <summary>
    ''' Starts as True, and m_bol_enTaller starts as True too. On a new record, enTaller reaches
    ''' f_strActualizar only after it is set to False. f_strInsertar sends the flag whatever its
    ''' value, so a new order goes out as True unless the caller changes it first.
    ''' </summary>
    Public a_bol_enTaller As Boolean = True
    Public a_str_diagnosticoInicial As String = ""
    ''' <summary>
    ''' The contact strings start as "" rather than Nothing. Visual Basic's = treats Nothing and ""
    ''' as equal, so assigning Nothing to one of them is not seen as a change by f_strActualizar.
    ''' f_strInsertar passes the Nothing on as the parameter value.
    ''' </summary>
    Public a_str_contacto As String = ""
    Public a_str_cargo As String = ""
    Public a_str_telefono As String = ""
    Public a_str_fax As String = ""
    Public a_str_email As String = ""
    Public a_str_direccionUbicacion As String = ""
    ''' <summary>
    ''' Compared with its m_ partner by exact Double equality. A value computed as 0.1 + 0.2 gives
    ''' 0.30000000000000004, which differs from a typed 0.3, so it is sent as a change.
    ''' </summary>
    Public a_dbl_duracionEstimada As Double = 0
    ''' <summary>
    ''' The default dates are 1 Jan 1900 rather than Date.MinValue. Year 1 lies outside the SQL
    ''' Server datetime range, which starts in 1753. Insert sends this value whenever no date was
    ''' set.
    ''' </summary>
    Public a_dat_fechaGarantia_ff As Date = New Date(1900, 1, 1)
    ''' <summary>
    ''' Shares the 1 Jan 1900 default with fechaGarantia_ff and with its m_ partner. An unset
    ''' commitment date is left out of an update, yet f_strInsertar sends 1 Jan 1900 for it.
    ''' </summary>
    Public a_dat_fechaCompromiso_fh As Date = New Date(1900, 1, 1)
    Public a_str_trabajos As String = ""
    Public a_str_recomendaciones As String = ""
    Public a_str_compromisos As String = ""
    ''' <summary>
    ''' The a_ fields here are the editable copy of the order's own columns. Each one is paired with
    ''' an m_ field of the same suffix and the same declared default in the private region. Adding a
    ''' column means changing five places together: the a_ field, its m_ partner, the load step in
    ''' the loading constructor, the change test in f_strActualizar and the baseline copy after a
    ''' successful update. f_strInsertar also needs a parameter for it.
    ''' </summary>
    Public a_str_reclamacionFabrica As String = ""
    ''' <summary>
    ''' The defaults give the whole share to the client, 100 + 0 + 0 = 100. Nothing in this class
    ''' checks that the three percentages add up to 100.
    ''' </summary>
    Public a_dbl_porcentajeCliente As Double = 100
    Public a_dbl_porcentajeDistribuidor As Double = 0
    Public a_dbl_porcentajeFabricante As Double = 0
    ''' <summary>
    ''' segunTempario and distribuyeCentros default to False on both the a_ and m_ side. On a new
    ''' record they reach an update only after they become True.
    ''' </summary>
    Public a_bol_segunTempario As Boolean = False
    Public a_bol_distribuyeCentros As Boolean = False
    ''' <summary>
    ''' Foreign-key ids default to 0, and both insert and update send them as 0 rather than NULL
    ''' when unset. Each id has a matching _aux text. Changing the id does not refresh that text,
    ''' which only f_str_enlazarAuxiliares fills.
    ''' </summary>
    Public a_int_id_tipoServicio As Integer = 0
    ''' <summary>
    ''' The _aux strings are for display. Neither f_strInsertar nor f_strActualizar sends them, and
    ''' the loading constructor does not read them. After a load they stay "" until
    ''' f_str_enlazarAuxiliares runs.
    ''' </summary>
    Public a_str_tipoServicio_aux As String = ""
    Public a_int_id_equipo As Integer = 0
    Public a_str_equipo_aux As String = ""
    ''' <summary>
    ''' The coordinator id is a separate value from the modifying user kept in
    ''' m_int_id_usuario_modifico. Setting it does not change who is recorded as modifier on update
    ''' or insert.
    ''' </summary>
    Public a_int_id_usuario_coordinador As Integer = 0
    Public a_str_usuario_coordinador_aux As String = ""
    Public a_int_id_motivoCancelacion As Integer = 0
    Public a_str_motivoCancelacion_aux As String = ""
    Public a_int_id_sucursal As Integer = 0
    Public a_str_sucursal_aux As String = ""
    Public a_int_id_sistema As Integer = 0
    Public a_str_sistema_aux As String = ""
    Public a_int_id_departamentoSolicitud As Integer = 0
    Public a_str_departamentoSolicitud_aux As String = ""
    Public a_int_id_contrato As Integer = 0
    Public a_str_contrato_aux As String = ""
    Public a_int_id_zona As Integer = 0
    Public a_str_zona_aux As String = ""

#Region "Private Variables"
    ''' <summary>
    ''' The m_ fields are the baseline that f_strActualizar compares against. In this class they are
    ''' written by the loading constructor and by a successful f_strActualizar, and by nothing else.
    ''' </summary>
    Private m_str_documento_ot As String = ""
    Private m_str_motivoServicio As String = ""
    Private m_bol_enTaller As Boolean = True
    Private m_str_diagnosticoInicial As String = ""
    Private m_str_contacto As String = ""
    Private m_str_cargo As String = ""
    Private m_str_telefono As String = ""
    Private m_str_fax As String = ""
    Private m_str_email As String = ""
    Private m_str_direccionUbicacion As String = ""
    Private m_dbl_duracionEstimada As Double = 0
    ''' <summary>
    ''' Same 1 Jan 1900 default as a_dat_fechaGarantia_ff, so an untouched warranty date compares
    ''' equal and stays out of the update.
    ''' </summary>
    Private m_dat_fechaGarantia_ff As Date = New Date(1900, 1, 1)
    Private m_dat_fechaCompromiso_fh As Date = New Date(1900, 1, 1)
    Private m_str_trabajos As String = ""
    Private m_str_recomendaciones As String = ""
    Private m_str_compromisos As String = ""
    Private m_str_reclamacionFabrica As String = ""
    ''' <summary>
    ''' Must stay at 100 while a_dbl_porcentajeCliente defaults to 100. The two starting equal is
    ''' what keeps an untouched client share out of an update.
    ''' </summary>
    Private m_dbl_porcentajeCliente As Double = 100
    Private m_dbl_porcentajeDistribuidor As Double = 0
    Private m_dbl_porcentajeFabricante As Double = 0
    Private m_bol_segunTempario As Boolean = False
    Private m_bol_distribuyeCentros As Boolean = False
    Private m_int_id_tipoServicio As Integer = 0
    Private m_str_tipoServicio_aux As String = ""
    Private m_int_id_equipo As Integer = 0
    Private m_str_equipo_aux As String = ""
    Private m_int_id_usuario_coordinador As Integer = 0
    Private m_str_usuario_coordinador_aux As String = ""
    Private m_int_id_motivoCancelacion As Integer = 0
    Private m_str_motivoCancelacion_aux As String = ""
    Private m_int_id_sucursal As Integer = 0
    Private m_str_sucursal_aux As String = ""
    Private m_int_id_sistema As Integer = 0
    Private m_str_sistema_aux As String = ""
    Private m_int_id_departamentoSolicitud As Integer = 0
    Private m_str_departamentoSolicitud_aux As String = ""
    Private m_int_id_contrato As Integer = 0
    Private m_str_contrato_aux As String = ""
    Private m_int_id_zona As Integer = 0
    Private m_str_zona_aux As String = ""
    'Variables Movilidad
    Private m_str_uid As String = ""
    ''' <summary>
    ''' Set from the eid column when loading and from the argument of f_strInsertar. f_strActualizar
    ''' and the activation calls do not send it. It is read back through f_str_getEid.
    ''' </summary>
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The user recorded as modifier. Both constructors set it from their argument and nothing else
    ''' in this class writes it. One instance therefore records the same user on every update,
    ''' insert and activation it runs.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' Excluded from serialization, so m_db is Nothing after an instance is deserialized. Only
    ''' f_strInsertar rebuilds it. Every other instance method expects it already set, as both
    ''' constructors leave it.
    ''' </summary>
    <NonSerialized()>
    Private m_db As Database
#End Region ' Mapeo de campos
#Enable Warning IDE1006 ' Estilo de nombre de accesos


    ''' <summary>
    ''' Returns id_tercero_fabricante from the first row for the given order, or 0 when no row comes
    ''' back. Failures are rethrown with only the method name and message.
    ''' </summary>
    Public Function f_int_RetornaFabricante(ByVal p_int_idOT As Integer) As Integer

        'Crear el Datareader para cargar los datos
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As DbCommand
        ' Builds its own Database from a new connection string rather than using m_db. This method
        ' therefore works on an instance whose m_db is Nothing after deserialization.
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        cmd = db.GetSqlStringCommand("a_sel_doc_FabricanteXOT")
        ' The order id travels as @p_id. The parameter name has to match the one declared by
        ' a_sel_doc_FabricanteXOT, or execution fails and the error comes back as the wrapped
        ' exception.
        db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_idOT)
        ' GetSqlStringCommand creates a text command. Switching it to StoredProcedure makes the
        ' text run as a procedure name and passes the added parameters to it. Without this line
        ' the parameters would not reach the procedure.
        cmd.CommandType = CommandType.StoredProcedure

        Try
            ' Execution sits inside the Try. A connection or procedure error is rewrapped by the
            ' Catch, and the Finally closes the reader both after the Return below and after a
            ' failure.
            dr = db.ExecuteReader(cmd)
            ' Only the first row is read; any further rows are ignored.
            If dr.Read Then
                ' The column value is converted to Integer on return. A NULL there fails the
                ' conversion and is reported through the Catch below.
                Return dr.Item("id_tercero_fabricante")

            End If
        Catch ex As Exception
            ' Wrapping with only ex.Message drops the original exception type, for example
            ' SqlException, along with its stack trace. Callers see a plain Exception whose text
            ' starts with the method name.
            Throw New Exception("f_int_RetornaFabricante : " & ex.Message)
        Finally
            ' Return has already evaluated the column value when Finally runs, so closing the
            ' reader here does not affect the value handed back.
            If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try
        ' Reached when the procedure returns no row. A stored fabricante id of 0 would also return
        ' 0, so the caller cannot tell that case apart from a missing row.
        Return 0
    End Function

    Public Shared Function f_dtt_CMM(ByVal p_int_idDocumento As Integer, ByVal p_str_procedimiento As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand
        ' Being Shared, it cannot reach m_db, so it builds a Database of its own for the call.
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        cmd = db.GetSqlStringCommand(p_str_procedimiento)
        cmd.CommandType = CommandType.StoredProcedure

        db.AddInParameter(cmd, "@p_id_documento", DbType.Int32, p_int_idDocumento)

        Try
            ' ExecuteDataSet reads the results into memory. No reader stays open, so no Finally
            ' block is needed here.
            ds = db.ExecuteDataSet(cmd)
            ' Only the first result set is returned, even if the procedure produces more.
            Dim dt As DataTable = ds.Tables(0)
            Return dt
        Catch ex As Exception
            ' The wrapper adds a single space and no method name. A procedure that returns no
            ' result set makes Tables(0) throw, and that error also ends up here.
            Throw New Exception(" " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds a SQL fragment that keeps rows whose id_zona is one of the listed zones or any zone
    ''' whose code contains that zone's code anywhere. Example: "3, 7" gives two "id_zona in(...)"
    ''' clauses joined by "or" and wrapped as "and (... or ...)". The result starts with "and", so
    ''' it can only be appended to a WHERE clause that already has a condition. An empty input, or
    ''' one with no numeric entries, returns an empty string.
    ''' </summary>
    Public Shared Function f_str_consultaZonasHijas(ByVal p_str_ids As String) As String


        ' Stays "" unless at least one id parses. That empty string is what the method returns for
        ' unusable input.
        Dim sql As String = ""

        ' In Visual Basic a Nothing string compares equal to "", so a Nothing argument also skips
        ' straight to the empty result.
        If p_str_ids <> "" Then
            ' Split keeps empty entries. "3,,7" gives three entries, and the blank middle one is
            ' dropped by the check below. In "3, 7" the second entry " 7" is trimmed before
            ' parsing.
            Dim ids As String() = p_str_ids.Split(",")
            For Each id As String In ids
                ' TryParse writes int_id on every pass, setting it to 0 on failure, so no value
                ' carries over from an earlier entry.
                Dim int_id As Integer
                ' Only entries that parse as Integer are used, and the number written into the SQL
                ' comes from int_id.ToString(), not from the raw text. Blank or non-numeric
                ' entries are dropped without error.
                If id <> "" AndAlso Integer.TryParse(id.Trim(), int_id) Then
                    ' If an id has no row in view_gen_zona, the subquery gives NULL. With SQL
                    ' Server's default null concatenation the whole pattern is then NULL, so that
                    ' clause matches nothing.
                    sql = sql & "  id_zona in(select id from  view_gen_zona where zona_codigo like '%'+ cast((select zona_codigo from view_gen_zona where id=" & int_id.ToString() & ") as varchar(100) )  +'%') or "
                End If
            Next

            ' For input such as "a,b" no clause is added and sql is still "". The method then
            ' returns "" with no "and (" wrapper.
            If sql <> "" Then
                ' Every clause ends in " or ", so the last "or" in the string is always the
                ' trailing one. Removing those two characters leaves only a space before the
                ' closing parenthesis.
                sql = "and (" & sql.Remove(sql.LastIndexOf("or"), 2) + ")"
            End If
        End If
        ' Example: "3" builds one clause. After the trailing "or" is removed, the result reads
        ' "and (  id_zona in(select id from  view_gen_zona where zona_codigo like '%'+
        ' cast((select zona_codigo from view_gen_zona where id=3) as varchar(100) )  +'%')  )".
        Return sql
    End Function

    ''' <summary>
    ''' Returns the duracion column from the first row as text. When no row comes back, the Integer
    ''' 0 at the end is converted to the string "0".
    ''' </summary>
    Public Shared Function f_str_duracionOT(ByVal p_int_idOT As Integer) As String

        'Crear el Datareader para cargar los datos
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As DbCommand
        ' Shared and independent of m_db, like f_int_RetornaFabricante, whose open, read and close
        ' pattern it repeats with another procedure.
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        cmd = db.GetSqlStringCommand("a_sel_doc_duracionXOT")
        db.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_idOT)
        cmd.CommandType = CommandType.StoredProcedure

        Try
            dr = db.ExecuteReader(cmd)
            If dr.Read Then
                ' The value returns through the String result type, so a numeric duracion comes
                ' back in the current culture's text form, for example "2.5" or "2,5". A NULL
                ' fails that conversion and is reported through the Catch.
                Return dr.Item("duracion")

            End If
        Catch ex As Exception
            ' Same wrapping as f_int_RetornaFabricante: only the method name and the message reach
            ' the caller.
            Throw New Exception("f_str_duracionOT : " & ex.Message)
        Finally
            ' The reader is closed here after the Return value has been taken, and also after a
            ' failure.
            If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Returns the whole DataSet, so every result set of _datosOTGarantia reaches the caller, not
    ''' just the first.
    ''' </summary>
    Public Shared Function f_dts_datosOTGarantia(ByVal p_int_idOT As Integer) As DataSet
        Dim ds As New DataSet
        Dim cmd As DbCommand
        ' Shared, so it opens its own Database rather than using m_db.
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        cmd = db.GetSqlStringCommand("_datosOTGarantia")
        cmd.CommandType = CommandType.StoredProcedure

        ' This procedure takes the order id as @p_idOT, not @p_id as the other single-order
        ' lookups do. The name must match the one the procedure declares.
        db.AddInParameter(cmd, "@p_idOT", DbType.Int32, p_int_idOT)

        Try
            ' No table is renamed here, unlike the list methods. The tables keep the names the
            ' data adapter gives them, "Table", "Table1" and so on.
            ds = db.ExecuteDataSet(cmd)

            Return ds
        Catch ex As Exception
            Throw New Exception("f_dts_datosOTGarantia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No setter exists, so the uid changes only through the loading constructor or f_strInsertar.
    ''' </summary>
    Public Function f_str_getUid() As String
        Return m_str_uid
    End Function
    ''' <summary>
    ''' Like the uid, the eid changes only when loading or inserting.
    ''' </summary>
    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function
    ''' <summary>
    ''' Returns the user id given to the constructor, the one these calls send as modifier.
    ''' </summary>
    Public Function f_int_getIdUsuarioModifico() As Integer
        Return m_int_id_usuario_modifico
    End Function

    ''' <summary>
    ''' Constructor for a record that is not loaded. The a_ and m_ fields start with equal defaults,
    ''' so an update from this state sends only the fields changed since construction.
    ''' </summary>
    Sub New(ByVal p_int_idUsuarioModifico As Integer)
        ' The base constructor receives the same user id. This class also keeps its own copy in
        ' m_int_id_usuario_modifico, and that copy is what the calls here send.
        MyBase.New(p_int_idUsuarioModifico)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' This user id is sent as the modifier on update and activation, and as both creator and
        ' modifier on insert.
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
    End Sub

    ''' <summary>
    ''' Loading constructor. It reads one row from reg_doc_documento_ot and copies each non-NULL
    ''' column into both the a_ and the m_ field. A NULL column leaves both at their declared
    ''' defaults, for example 1 Jan 1900 for the dates or 100 for porcentajeCliente. If no row comes
    ''' back, none of these fields is touched. Every column named below must exist in the result
    ''' set, or the lookup throws and the constructor fails.
    ''' </summary>
    Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)
        ' The base constructor receives the id as well. The inherited a_int_id, m_int_id,
        ' a_bol_active and m_bol_active are then overwritten from the row below wherever their
        ' columns are not NULL.
        MyBase.New(p_id, p_int_idUsuarioModifico)
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        'Crear el Datareader para cargar los datos
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As DbCommand
        ' The reader loop reads id, uid, eid, active and the order's own columns. It does not set
        ' the other inherited document fields, such as totals and dates, so their content comes
        ' from the base constructor. f_strActualizar nevertheless sends them on every update.
        cmd = m_db.GetSqlStringCommand("reg_doc_documento_ot")
        cmd.CommandType = CommandType.StoredProcedure

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

        ' The id argument is passed directly. a_int_id is set from the row's id column further
        ' down.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, p_id)
        Try
            dr = m_db.ExecuteReader(cmd)
            ' A single Read call, so if the procedure returns several rows only the first is
            ' loaded.
            If dr.Read Then
                ' A NULL column comes back as DBNull.Value, whose type name is "System.DBNull".
                ' This string test therefore lets every non-NULL value through, and the same test
                ' guards each column below.
                If Not dr("id").GetType().ToString() = "System.DBNull" Then
                    ' The inherited id pair is set together, so the loaded id also becomes the
                    ' baseline.
                    a_int_id = dr.Item("id")
                    m_int_id = a_int_id
                End If
                If Not dr("uid").GetType().ToString() = "System.DBNull" Then
                    ' uid and eid have no a_ copy and no change test. After loading they are read
                    ' back only through the getters.
                    m_str_uid = dr.Item("uid")
                End If
                If Not dr("eid").GetType().ToString() = "System.DBNull" Then
                    m_str_eid = dr.Item("eid")
                End If
                If Not dr("active").GetType().ToString() = "System.DBNull" Then
                    ' Loading active into both fields means f_strActualizar sends @p_active only
                    ' when the flag has been toggled since this load.
                    a_bol_active = dr.Item("active")
                    m_bol_active = a_bol_active
                End If
                ' The column name contains a dot, so the lookup must match the name returned by
                ' the procedure exactly.
                If Not dr("documento.ot").GetType().ToString() = "System.DBNull" Then
                    a_str_documento_ot = dr.Item("documento.ot")
                    m_str_documento_ot = a_str_documento_ot
                End If
                If Not dr("motivoServicio").GetType().ToString() = "System.DBNull" Then
                    a_str_motivoServicio = dr.Item("motivoServicio")
                    m_str_motivoServicio = a_str_motivoServicio
                End If
                If Not dr("enTaller").GetType().ToString() = "System.DBNull" Then
                    ' Converted to Boolean on assignment, so the column must hold a bit or another
                    ' value that converts to Boolean.
                    a_bol_enTaller = dr.Item("enTaller")
                    m_bol_enTaller = a_bol_enTaller
                End If
                If Not dr("diagnosticoInicial").GetType().ToString() = "System.DBNull" Then
                    a_str_diagnosticoInicial = dr.Item("diagnosticoInicial")
                    m_str_diagnosticoInicial = a_str_diagnosticoInicial
                End If
                If Not dr("contacto").GetType().ToString() = "System.DBNull" Then
                    a_str_contacto = dr.Item("contacto")
                    m_str_contacto = a_str_contacto
                End If
                If Not dr("cargo").GetType().ToString() = "System.DBNull" Then
                    a_str_cargo = dr.Item("cargo")
                    m_str_cargo = a_str_cargo
                End If
                If Not dr("telefono").GetType().ToString() = "System.DBNull" Then
                    a_str_telefono = dr.Item("telefono")
                    m_str_telefono = a_str_telefono
                End If
                If Not dr("fax").GetType().ToString() = "System.DBNull" Then
                    a_str_fax = dr.Item("fax")
                    m_str_fax = a_str_fax
                End If
                If Not dr("email").GetType().ToString() = "System.DBNull" Then
                    a_str_email = dr.Item("email")
                    m_str_email = a_str_email
                End If
                If Not dr("direccionUbicacion").GetType().ToString() = "System.DBNull" Then
                    a_str_direccionUbicacion = dr.Item("direccionUbicacion")
                    m_str_direccionUbicacion = a_str_direccionUbicacion
                End If
                If Not dr("duracionEstimada").GetType().ToString() = "System.DBNull" Then
                    ' The column value is converted to Double on assignment, so the column's SQL
                    ' type must convert to Double without error.
                    a_dbl_duracionEstimada = dr.Item("duracionEstimada")
                    ' The baseline is copied from the already converted Double. The exact
                    ' comparison in f_strActualizar then matches as long as the edited value is
                    ' not reassigned.
                    m_dbl_duracionEstimada = a_dbl_duracionEstimada
                End If
                If Not dr("fechaGarantia_ff").GetType().ToString() = "System.DBNull" Then
                    ' A stored 1 Jan 1900 and a NULL end in the same state here, because a NULL
                    ' leaves the 1 Jan 1900 default in place.
                    a_dat_fechaGarantia_ff = dr.Item("fechaGarantia_ff")
                    m_dat_fechaGarantia_ff = a_dat_fechaGarantia_ff
                End If
                If Not dr("fechaCompromiso_fh").GetType().ToString() = "System.DBNull" Then
                    ' Same conversion for the commitment date. A time part stored in the column is
                    ' kept in the Date value.
                    a_dat_fechaCompromiso_fh = dr.Item("fechaCompromiso_fh")
                    m_dat_fechaCompromiso_fh = a_dat_fechaCompromiso_fh
                End If
                If Not dr("trabajos").GetType().ToString() = "System.DBNull" Then
                    a_str_trabajos = dr.Item("trabajos")
                    m_str_trabajos = a_str_trabajos
                End If
                If Not dr("recomendaciones").GetType().ToString() = "System.DBNull" Then
                    a_str_recomendaciones = dr.Item("recomendaciones")
                    m_str_recomendaciones = a_str_recomendaciones
                End If
                If Not dr("compromisos").GetType().ToString() = "System.DBNull" Then
                    a_str_compromisos = dr.Item("compromisos")
                    m_str_compromisos = a_str_compromisos
                End If
                If Not dr("reclamacionFabrica").GetType().ToString() = "System.DBNull" Then
                    a_str_reclamacionFabrica = dr.Item("reclamacionFabrica")
                    m_str_reclamacionFabrica = a_str_reclamacionFabrica
                End If
                If Not dr("porcentajeCliente").GetType().ToString() = "System.DBNull" Then
                    ' A NULL keeps 100 in both fields. A record loaded with NULL percentages shows
                    ' the whole share on the client, and with the other two at 0 the shares still
                    ' add to 100.
                    a_dbl_porcentajeCliente = dr.Item("porcentajeCliente")
                    m_dbl_porcentajeCliente = a_dbl_porcentajeCliente
                End If
                If Not dr("porcentajeDistribuidor").GetType().ToString() = "System.DBNull" Then
                    a_dbl_porcentajeDistribuidor = dr.Item("porcentajeDistribuidor")
                    m_dbl_porcentajeDistribuidor = a_dbl_porcentajeDistribuidor
                End If
                If Not dr("porcentajeFabricante").GetType().ToString() = "System.DBNull" Then
                    a_dbl_porcentajeFabricante = dr.Item("porcentajeFabricante")
                    m_dbl_porcentajeFabricante = a_dbl_porcentajeFabricante
                End If
                If Not dr("segunTempario").GetType().ToString() = "System.DBNull" Then
                    a_bol_segunTempario = dr.Item("segunTempario")
                    m_bol_segunTempario = a_bol_segunTempario
                End If
                If Not dr("distribuyeCentros").GetType().ToString() = "System.DBNull" Then
                    a_bol_distribuyeCentros = dr.Item("distribuyeCentros")
                    m_bol_distribuyeCentros = a_bol_distribuyeCentros
                End If
                If Not dr("id_tipoServicio").GetType().ToString() = "System.DBNull" Then
                    ' Each id is converted to Integer. A NULL leaves 0, the same value as an id
                    ' never set, so after loading 0 can mean either.
                    a_int_id_tipoServicio = dr.Item("id_tipoServicio")
                    m_int_id_tipoServicio = a_int_id_tipoServicio
                End If
                If Not dr("id_equipo").GetType().ToString() = "System.DBNull" Then
                    a_int_id_equipo = dr.Item("id_equipo")
                    m_int_id_equipo = a_int_id_equipo
                End If
                If Not dr("id_usuario_coordinador").GetType().ToString() = "System.DBNull" Then
                    ' The coordinator id is loaded into both fields like the other ids. It plays
                    ' no part in who is recorded as modifier.
                    a_int_id_usuario_coordinador = dr.Item("id_usuario_coordinador")
                    m_int_id_usuario_coordinador = a_int_id_usuario_coordinador
                End If
                If Not dr("id_motivoCancelacion").GetType().ToString() = "System.DBNull" Then
                    a_int_id_motivoCancelacion = dr.Item("id_motivoCancelacion")
                    m_int_id_motivoCancelacion = a_int_id_motivoCancelacion
                End If
                If Not dr("id_sucursal").GetType().ToString() = "System.DBNull" Then
                    a_int_id_sucursal = dr.Item("id_sucursal")
                    m_int_id_sucursal = a_int_id_sucursal
                End If
                If Not dr("id_sistema").GetType().ToString() = "System.DBNull" Then
                    a_int_id_sistema = dr.Item("id_sistema")
                    m_int_id_sistema = a_int_id_sistema
                End If
                If Not dr("id_departamentoSolicitud").GetType().ToString() = "System.DBNull" Then
                    a_int_id_departamentoSolicitud = dr.Item("id_departamentoSolicitud")
                    m_int_id_departamentoSolicitud = a_int_id_departamentoSolicitud
                End If
                If Not dr("id_contrato").GetType().ToString() = "System.DBNull" Then
                    a_int_id_contrato = dr.Item("id_contrato")
                    m_int_id_contrato = a_int_id_contrato
                End If
                If Not dr("id_zona").GetType().ToString() = "System.DBNull" Then
                    a_int_id_zona = dr.Item("id_zona")
                    m_int_id_zona = a_int_id_zona
                End If
            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing. The Finally block checks IsClosed first, so
            ' it does not close the reader a second time.
            If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
            ' The new exception carries only the message text, prefixed with the type name. The
            ' original exception type and stack trace are not kept.
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            If dr IsNot Nothing Then If Not dr.IsClosed Then dr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string on success, or the exception message if the call fails. Execution
    ''' errors are never thrown to the caller. The affected row count is read but not checked, so an
    ''' id that matches no row still returns an empty string. When a transaction is passed, the
    ''' command joins it, and commit or rollback stays with the caller.
    ''' </summary>
    Public Function f_strActualizar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim m_int_row As Integer


        ' Stays "" unless the Catch fills it, which is how success reaches the caller.
        Dim str_Identificador As String = ""

        Dim cmd As DbCommand
        ' Building the command and adding parameters happen before the Try. An error there, for
        ' example m_db being Nothing after deserialization, is thrown rather than returned as a
        ' message.
        cmd = m_db.GetSqlStringCommand("upd_doc_documento_ot")
        cmd.CommandType = CommandType.StoredProcedure

        ' @p_id is sent outside the change tests, so the procedure receives the row id on every
        ' update.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        ' Each comparison is an exact equality, Double and Date included. A field that was changed
        ' and then set back to its loaded or last updated value counts as unchanged and is left
        ' out. A parameter that is left out takes whatever default upd_doc_documento_ot declares
        ' for it.
        If Not (a_bol_active = m_bol_active) Then m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        ' String tests use Visual Basic's =, which treats Nothing and "" as equal. Replacing ""
        ' with Nothing in a text field is therefore not sent.
        If Not (a_str_documento_ot = m_str_documento_ot) Then m_db.AddInParameter(cmd, "@p_documento_ot", DbType.String, a_str_documento_ot)
        If Not (a_str_motivoServicio = m_str_motivoServicio) Then m_db.AddInParameter(cmd, "@p_motivoServicio", DbType.String, a_str_motivoServicio)
        If Not (a_bol_enTaller = m_bol_enTaller) Then m_db.AddInParameter(cmd, "@p_enTaller", DbType.Boolean, a_bol_enTaller)
        If Not (a_str_diagnosticoInicial = m_str_diagnosticoInicial) Then m_db.AddInParameter(cmd, "@p_diagnosticoInicial", DbType.String, a_str_diagnosticoInicial)
        If Not (a_str_contacto = m_str_contacto) Then m_db.AddInParameter(cmd, "@p_contacto", DbType.String, a_str_contacto)
        If Not (a_str_cargo = m_str_cargo) Then m_db.AddInParameter(cmd, "@p_cargo", DbType.String, a_str_cargo)
        If Not (a_str_telefono = m_str_telefono) Then m_db.AddInParameter(cmd, "@p_telefono", DbType.String, a_str_telefono)
        If Not (a_str_fax = m_str_fax) Then m_db.AddInParameter(cmd, "@p_fax", DbType.String, a_str_fax)
        If Not (a_str_email = m_str_email) Then m_db.AddInParameter(cmd, "@p_email", DbType.String, a_str_email)
        If Not (a_str_direccionUbicacion = m_str_direccionUbicacion) Then m_db.AddInParameter(cmd, "@p_direccionUbicacion", DbType.String, a_str_direccionUbicacion)
        ' Example: a duration loaded as 2.5 and edited to 3 sends @p_duracionEstimada = 3. After
        ' success the baseline becomes 3, so a second update with no edit leaves it out.
        If Not (a_dbl_duracionEstimada = m_dbl_duracionEstimada) Then m_db.AddInParameter(cmd, "@p_duracionEstimada", DbType.Double, a_dbl_duracionEstimada)
        ' Setting a loaded real date back to 1 Jan 1900 sends that date as a value, not NULL,
        ' because the DateTime parameter carries the Date as it is.
        If Not (a_dat_fechaGarantia_ff = m_dat_fechaGarantia_ff) Then m_db.AddInParameter(cmd, "@p_fechaGarantia_ff", DbType.DateTime, a_dat_fechaGarantia_ff)
        If Not (a_dat_fechaCompromiso_fh = m_dat_fechaCompromiso_fh) Then m_db.AddInParameter(cmd, "@p_fechaCompromiso_fh", DbType.DateTime, a_dat_fechaCompromiso_fh)
        If Not (a_str_trabajos = m_str_trabajos) Then m_db.AddInParameter(cmd, "@p_trabajos", DbType.String, a_str_trabajos)
        If Not (a_str_recomendaciones = m_str_recomendaciones) Then m_db.AddInParameter(cmd, "@p_recomendaciones", DbType.String, a_str_recomendaciones)
        If Not (a_str_compromisos = m_str_compromisos) Then m_db.AddInParameter(cmd, "@p_compromisos", DbType.String, a_str_compromisos)
        If Not (a_str_reclamacionFabrica = m_str_reclamacionFabrica) Then m_db.AddInParameter(cmd, "@p_reclamacionFabrica", DbType.String, a_str_reclamacionFabrica)
        If Not (a_dbl_porcentajeCliente = m_dbl_porcentajeCliente) Then m_db.AddInParameter(cmd, "@p_porcentajeCliente", DbType.Double, a_dbl_porcentajeCliente)
        If Not (a_dbl_porcentajeDistribuidor = m_dbl_porcentajeDistribuidor) Then m_db.AddInParameter(cmd, "@p_porcentajeDistribuidor", DbType.Double, a_dbl_porcentajeDistribuidor)
        If Not (a_dbl_porcentajeFabricante = m_dbl_porcentajeFabricante) Then m_db.AddInParameter(cmd, "@p_porcentajeFabricante", DbType.Double, a_dbl_porcentajeFabricante)
        ' The Boolean tests work like the others. A flag toggled twice before the update matches
        ' its baseline again and is not sent.
        If Not (a_bol_segunTempario = m_bol_segunTempario) Then m_db.AddInParameter(cmd, "@p_segunTempario", DbType.Boolean, a_bol_segunTempario)
        If Not (a_bol_distribuyeCentros = m_bol_distribuyeCentros) Then m_db.AddInParameter(cmd, "@p_distribuyeCentros", DbType.Boolean, a_bol_distribuyeCentros)
        ' A changed id is sent even when the new value is 0. Moving from tipoServicio 5 to 0 sends
        ' @p_id_tipoServicio = 0.
        If Not (a_int_id_tipoServicio = m_int_id_tipoServicio) Then m_db.AddInParameter(cmd, "@p_id_tipoServicio", DbType.Int32, a_int_id_tipoServicio)
        If Not (a_int_id_equipo = m_int_id_equipo) Then m_db.AddInParameter(cmd, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        If Not (a_int_id_usuario_coordinador = m_int_id_usuario_coordinador) Then m_db.AddInParameter(cmd, "@p_id_usuario_coordinador", DbType.Int32, a_int_id_usuario_coordinador)
        If Not (a_int_id_motivoCancelacion = m_int_id_motivoCancelacion) Then m_db.AddInParameter(cmd, "@p_id_motivoCancelacion", DbType.Int32, a_int_id_motivoCancelacion)
        If Not (a_int_id_sucursal = m_int_id_sucursal) Then m_db.AddInParameter(cmd, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        If Not (a_int_id_sistema = m_int_id_sistema) Then m_db.AddInParameter(cmd, "@p_id_sistema", DbType.Int32, a_int_id_sistema)
        If Not (a_int_id_departamentoSolicitud = m_int_id_departamentoSolicitud) Then m_db.AddInParameter(cmd, "@p_id_departamentoSolicitud", DbType.Int32, a_int_id_departamentoSolicitud)
        If Not (a_int_id_contrato = m_int_id_contrato) Then m_db.AddInParameter(cmd, "@p_id_contrato", DbType.Int32, a_int_id_contrato)
        If Not (a_int_id_zona = m_int_id_zona) Then m_db.AddInParameter(cmd, "@p_id_zona", DbType.Int32, a_int_id_zona)

        ' From here on, the inherited document fields and the modifying user are sent on every
        ' update, whether or not they changed. Only the order-specific columns above are filtered
        ' by change.
        m_db.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' These parameters carry whatever the inherited a_ fields hold at call time. The loading
        ' constructor in this class does not read them from its row, so their content comes from
        ' the base class or from the caller.
        m_db.AddInParameter(cmd, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
        m_db.AddInParameter(cmd, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
        m_db.AddInParameter(cmd, "@p_prefijo", DbType.String, a_str_prefijo)
        m_db.AddInParameter(cmd, "@p_subtotal", DbType.Double, a_dbl_subtotal)
        m_db.AddInParameter(cmd, "@p_descuento", DbType.Double, a_dbl_descuento)
        m_db.AddInParameter(cmd, "@p_iva", DbType.Double, a_dbl_iva)
        m_db.AddInParameter(cmd, "@p_total", DbType.Double, a_dbl_total)
        m_db.AddInParameter(cmd, "@p_costo", DbType.Double, a_dbl_costo)
        m_db.AddInParameter(cmd, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
        m_db.AddInParameter(cmd, "@p_trm", DbType.Double, a_dbl_trm)
        m_db.AddInParameter(cmd, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
        m_db.AddInParameter(cmd, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
        m_db.AddInParameter(cmd, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
        m_db.AddInParameter(cmd, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
        m_db.AddInParameter(cmd, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
        m_db.AddInParameter(cmd, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(cmd, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
        m_db.AddInParameter(cmd, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
        m_db.AddInParameter(cmd, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
        m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(cmd, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
        m_db.AddInParameter(cmd, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
        m_db.AddInParameter(cmd, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
        m_db.AddInParameter(cmd, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
        m_db.AddInParameter(cmd, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
        m_db.AddInParameter(cmd, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
        m_db.AddInParameter(cmd, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
        m_db.AddInParameter(cmd, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)
        Try

            ' With a transaction, the command runs on that transaction's connection and becomes
            ' part of it. Without one, the library opens a connection for this call alone.
            If p_trn IsNot Nothing Then
                m_int_row = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                m_int_row = m_db.ExecuteNonQuery(cmd)
            End If
            ' The baseline copy runs only after ExecuteNonQuery returns without error. A failed
            ' update leaves the m_ fields unchanged, and a retry sends the same changes again. The
            ' copy also happens before the caller commits p_trn. After a rollback, the m_ fields
            ' already match the edited values, so those edits are not sent again.
            m_int_id = a_int_id
            m_bol_active = a_bol_active
            m_str_documento_ot = a_str_documento_ot
            m_str_motivoServicio = a_str_motivoServicio
            m_bol_enTaller = a_bol_enTaller
            m_str_diagnosticoInicial = a_str_diagnosticoInicial
            m_str_contacto = a_str_contacto
            m_str_cargo = a_str_cargo
            m_str_telefono = a_str_telefono
            m_str_fax = a_str_fax
            m_str_email = a_str_email
            m_str_direccionUbicacion = a_str_direccionUbicacion
            m_dbl_duracionEstimada = a_dbl_duracionEstimada
            m_dat_fechaGarantia_ff = a_dat_fechaGarantia_ff
            m_dat_fechaCompromiso_fh = a_dat_fechaCompromiso_fh
            m_str_trabajos = a_str_trabajos
            m_str_recomendaciones = a_str_recomendaciones
            m_str_compromisos = a_str_compromisos
            m_str_reclamacionFabrica = a_str_reclamacionFabrica
            m_dbl_porcentajeCliente = a_dbl_porcentajeCliente
            m_dbl_porcentajeDistribuidor = a_dbl_porcentajeDistribuidor
            m_dbl_porcentajeFabricante = a_dbl_porcentajeFabricante
            m_bol_segunTempario = a_bol_segunTempario
            m_bol_distribuyeCentros = a_bol_distribuyeCentros
            m_int_id_tipoServicio = a_int_id_tipoServicio
            m_int_id_equipo = a_int_id_equipo
            m_int_id_usuario_coordinador = a_int_id_usuario_coordinador
            m_int_id_motivoCancelacion = a_int_id_motivoCancelacion
            m_int_id_sucursal = a_int_id_sucursal
            m_int_id_sistema = a_int_id_sistema
            m_int_id_departamentoSolicitud = a_int_id_departamentoSolicitud
            m_int_id_contrato = a_int_id_contrato
            m_int_id_zona = a_int_id_zona
            ' The inherited m_ fields get the same copy, even though these columns were sent
            ' without a change test.
            m_str_documento_codigo = a_str_documento_codigo
            m_int_documento_numero = a_int_documento_numero
            m_str_prefijo = a_str_prefijo
            m_dbl_subtotal = a_dbl_subtotal
            m_dbl_descuento = a_dbl_descuento
            m_dbl_iva = a_dbl_iva
            m_dbl_total = a_dbl_total
            m_dbl_costo = a_dbl_costo
            m_dbl_rentabilidad = a_dbl_rentabilidad
            m_dbl_trm = a_dbl_trm
            m_dat_fecha_fh = a_dat_fecha_fh
            m_dat_fechaSugerida_fh = a_dat_fechaSugerida_fh
            m_dat_fechaCierre_ff = a_dat_fechaCierre_ff
            m_dat_fechaLimite_fh = a_dat_fechaLimite_fh
            m_int_id_subtipoDocumento = a_int_id_subtipoDocumento
            m_int_id_tercero_cliente = a_int_id_tercero_cliente
            m_int_id_documento = a_int_id_documento
            m_int_id_tercero_proveedor = a_int_id_tercero_proveedor
            m_int_id_prioridadDocumento = a_int_id_prioridadDocumento
            m_int_id_moneda = a_int_id_moneda
            m_int_id_estadoTipoDocumento = a_int_id_estadoTipoDocumento
            m_int_id_motivoestado = a_int_id_motivoestado
            m_dbl_subtotalPlaneado = a_dbl_subtotalPlaneado
            m_dbl_descuentoPlaneado = a_dbl_descuentoPlaneado
            m_dbl_ivaPlaneado = a_dbl_ivaPlaneado
            m_dbl_totalPlaneado = a_dbl_totalPlaneado
            m_dbl_costoPlaneado = a_dbl_costoPlaneado
            m_int_id_usuario_asignado = a_int_id_usuario_asignado
            m_int_id_usuario_enUso = a_int_id_usuario_enUso

        Catch ex As Exception
            ' The message is returned as is, with no method or type prefix.
            str_Identificador = ex.Message
        End Try
        Return str_Identificador

    End Function

    ''' <summary>
    ''' Sends every field, changed or not, and passes the constructor's user id as both creator and
    ''' modifier. The uid and eid are stored on the instance before the call runs, so they keep the
    ''' new values even if the insert fails.
    ''' </summary>
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As DbTransaction = Nothing) As String

        ' Rebuilds the connection when the instance came from deserialization, because m_db is not
        ' serialized.
        If (m_db Is Nothing) Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        End If

        Dim dr As SqlDataReader = Nothing
        Dim cmd As DbCommand
        cmd = m_db.GetSqlStringCommand("ins_doc_documento_ot")

        Dim identificador As String = ""

        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmd.CommandType = CommandType.StoredProcedure
        ' uid and eid are sent from the m_ fields just assigned, so the values kept on the
        ' instance and the ones sent are the same.
        m_db.AddInParameter(cmd, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd, "@p_eid", DbType.String, m_str_eid)
        ' Insert sends a_ values and leaves every m_ field as it was. A later f_strActualizar on
        ' the same instance compares against the pre-insert baseline, so it sends only fields that
        ' differ from that baseline.
        m_db.AddInParameter(cmd, "@p_documento_ot", DbType.String, a_str_documento_ot)
        m_db.AddInParameter(cmd, "@p_motivoServicio", DbType.String, a_str_motivoServicio)
        m_db.AddInParameter(cmd, "@p_enTaller", DbType.Boolean, a_bol_enTaller)
        m_db.AddInParameter(cmd, "@p_diagnosticoInicial", DbType.String, a_str_diagnosticoInicial)
        m_db.AddInParameter(cmd, "@p_contacto", DbType.String, a_str_contacto)
        m_db.AddInParameter(cmd, "@p_cargo", DbType.String, a_str_cargo)
        m_db.AddInParameter(cmd, "@p_telefono", DbType.String, a_str_telefono)
        m_db.AddInParameter(cmd, "@p_fax", DbType.String, a_str_fax)
        m_db.AddInParameter(cmd, "@p_email", DbType.String, a_str_email)
        m_db.AddInParameter(cmd, "@p_direccionUbicacion", DbType.String, a_str_direccionUbicacion)
        m_db.AddInParameter(cmd, "@p_duracionEstimada", DbType.Double, a_dbl_duracionEstimada)
        m_db.AddInParameter(cmd, "@p_fechaGarantia_ff", DbType.DateTime, a_dat_fechaGarantia_ff)
        m_db.AddInParameter(cmd, "@p_fechaCompromiso_fh", DbType.DateTime, a_dat_fechaCompromiso_fh)
        m_db.AddInParameter(cmd, "@p_trabajos", DbType.String, a_str_trabajos)
        m_db.AddInParameter(cmd, "@p_recomendaciones", DbType.String, a_str_recomendaciones)
        m_db.AddInParameter(cmd, "@p_compromisos", DbType.String, a_str_compromisos)
        m_db.AddInParameter(cmd, "@p_reclamacionFabrica", DbType.String, a_str_reclamacionFabrica)
        ' Percentages go out as held. An order inserted without setting them sends 100, 0 and 0.
        m_db.AddInParameter(cmd, "@p_porcentajeCliente", DbType.Double, a_dbl_porcentajeCliente)
        m_db.AddInParameter(cmd, "@p_porcentajeDistribuidor", DbType.Double, a_dbl_porcentajeDistribuidor)
        m_db.AddInParameter(cmd, "@p_porcentajeFabricante", DbType.Double, a_dbl_porcentajeFabricante)
        m_db.AddInParameter(cmd, "@p_segunTempario", DbType.Boolean, a_bol_segunTempario)
        m_db.AddInParameter(cmd, "@p_distribuyeCentros", DbType.Boolean, a_bol_distribuyeCentros)
        ' Unset ids go out as 0, not NULL, as in the update.
        m_db.AddInParameter(cmd, "@p_id_tipoServicio", DbType.Int32, a_int_id_tipoServicio)
        m_db.AddInParameter(cmd, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        m_db.AddInParameter(cmd, "@p_id_usuario_coordinador", DbType.Int32, a_int_id_usuario_coordinador)
        m_db.AddInParameter(cmd, "@p_id_motivoCancelacion", DbType.Int32, a_int_id_motivoCancelacion)
        m_db.AddInParameter(cmd, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        m_db.AddInParameter(cmd, "@p_id_sistema", DbType.Int32, a_int_id_sistema)
        m_db.AddInParameter(cmd, "@p_id_departamentoSolicitud", DbType.Int32, a_int_id_departamentoSolicitud)
        m_db.AddInParameter(cmd, "@p_id_contrato", DbType.Int32, a_int_id_contrato)
        m_db.AddInParameter(cmd, "@p_id_zona", DbType.Int32, a_int_id_zona)
        ' The inherited document fields go out from their a_ values, the same set f_strActualizar
        ' sends.
        m_db.AddInParameter(cmd, "@p_documento_codigo", DbType.String, a_str_documento_codigo)
        m_db.AddInParameter(cmd, "@p_documento_numero", DbType.Int32, a_int_documento_numero)
        m_db.AddInParameter(cmd, "@p_prefijo", DbType.String, a_str_prefijo)
        m_db.AddInParameter(cmd, "@p_subtotal", DbType.Double, a_dbl_subtotal)
        m_db.AddInParameter(cmd, "@p_descuento", DbType.Double, a_dbl_descuento)
        m_db.AddInParameter(cmd, "@p_iva", DbType.Double, a_dbl_iva)
        m_db.AddInParameter(cmd, "@p_total", DbType.Double, a_dbl_total)
        m_db.AddInParameter(cmd, "@p_costo", DbType.Double, a_dbl_costo)
        m_db.AddInParameter(cmd, "@p_rentabilidad", DbType.Double, a_dbl_rentabilidad)
        m_db.AddInParameter(cmd, "@p_trm", DbType.Double, a_dbl_trm)
        m_db.AddInParameter(cmd, "@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh)
        m_db.AddInParameter(cmd, "@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh)
        m_db.AddInParameter(cmd, "@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff)
        m_db.AddInParameter(cmd, "@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh)
        m_db.AddInParameter(cmd, "@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento)
        m_db.AddInParameter(cmd, "@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente)
        m_db.AddInParameter(cmd, "@p_id_documento", DbType.Int32, a_int_id_documento)
        m_db.AddInParameter(cmd, "@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor)
        m_db.AddInParameter(cmd, "@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento)
        m_db.AddInParameter(cmd, "@p_id_moneda", DbType.Int32, a_int_id_moneda)
        m_db.AddInParameter(cmd, "@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento)
        m_db.AddInParameter(cmd, "@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado)
        m_db.AddInParameter(cmd, "@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado)
        m_db.AddInParameter(cmd, "@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado)
        m_db.AddInParameter(cmd, "@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado)
        m_db.AddInParameter(cmd, "@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado)
        m_db.AddInParameter(cmd, "@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado)
        m_db.AddInParameter(cmd, "@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado)
        m_db.AddInParameter(cmd, "@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso)
        ' The constructor's user id fills both the creator and the modifier parameters.
        m_db.AddInParameter(cmd, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
        ' The result, and how failure is reported, come from the inherited f_str_crearDocumento.
        Return f_str_crearDocumento(cmd, p_trn)
    End Function


    ''' <summary>
    ''' Sends only the id, a_bol_active and the modifying user. Returns an empty string on success,
    ''' or the type name and exception message on failure.
    ''' </summary>
    Public Function f_strActivar(Optional ByVal p_trn As DbTransaction = Nothing) As String
        Dim m_int_row As Integer

        Dim str_Identificador As String = ""

        ' The same procedure serves f_strActivarXID. This variant takes the id and the flag from
        ' the instance and the user from the constructor.
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("act_doc_documento_ot")
        cmd.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)
        ' a_bol_active is sent, but m_bol_active is not updated afterwards. If the two differ, a
        ' later f_strActualizar still sees the flag as changed and sends @p_active again.
        m_db.AddInParameter(cmd, "@p_active", DbType.Boolean, a_bol_active)
        m_db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If p_trn IsNot Nothing Then
                m_int_row = m_db.ExecuteNonQuery(cmd, p_trn)
            Else
                m_int_row = m_db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' The message starts with the runtime type name, so an instance of a derived class
            ' reports that class's name.
            str_Identificador = Me.GetType().Name & " - f_strActivar : " & ex.Message

        End Try
        Return str_Identificador
    End Function
    ''' <summary>
    ''' Static variant of f_strActivar for callers that have only the id and the flag as text. It
    ''' opens its own Database, and the transaction may be Nothing.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As DbTransaction) As String
        Dim m_int_row As Integer

        Dim str_Identificador As String = ""
        ' Shared, so it builds its own Database and does not depend on an instance.
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        ' Same procedure as f_strActivar, with the same three parameter names.
        Dim cmd As DbCommand = db.GetSqlStringCommand("act_doc_documento_ot")

        cmd.CommandType = CommandType.StoredProcedure

        ' CInt runs before the Try block, so a non-numeric id throws InvalidCastException to the
        ' caller instead of coming back as a message string.
        db.AddInParameter(cmd, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact string "0" means inactive. Any other value, including "", "false" or "1",
        ' activates the order.
        db.AddInParameter(cmd, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
        ' The modifier is an argument here because a shared method has no instance to take it
        ' from.
        db.AddInParameter(cmd, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
        Try
            If p_trn IsNot Nothing Then
                m_int_row = db.ExecuteNonQuery(cmd, p_trn)
            Else
                m_int_row = db.ExecuteNonQuery(cmd)
            End If
        Catch ex As Exception
            ' The message starts with " - f_strActivarXID" and has no type name, unlike
            ' f_strActivar.
            str_Identificador = " - f_strActivarXID : " & ex.Message
        End Try

        ' Returns "" on success, or the prefixed message when execution fails.
        Return str_Identificador
    End Function

    ''' <summary>
    ''' Empty filter, order or field strings are left out as parameters, so the procedure's own
    ''' defaults apply. A non-empty eid switches to the _m procedure and passes it.
    ''' </summary>
    Public Shared Function f_dttdoc_documento_otes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable

        Dim ds As New DataSet
        Dim cmd As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("sel_doc_documento_otes")
        Else
            cmd = db.GetSqlStringCommand("sel_doc_documento_otes_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure

        ' The filter, order and field texts reach the procedure as plain strings. What they may
        ' contain, and how they are applied, is decided by the procedure.
        If (p_str_filtro <> "") Then db.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)
        If (p_str_orden <> "") Then db.AddInParameter(cmd, "@p_orden", DbType.String, p_str_orden)
        If (p_str_campos <> "") Then db.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)

        Try
            ds = db.ExecuteDataSet(cmd)
            ' This table name contains a dot. The list method below and the child lists use an
            ' underscore instead, so code that looks up the table by name must match the one
            ' returned here.
            ds.Tables(0).TableName = "doc_documento.ot"
            Return ds.Tables(0)
        Catch ex As Exception
            ' The error prefix uses the dotted text "f_dttdoc_documento.otes", not the method's
            ' own name, so that is the text to look for in logs.
            Throw New Exception("f_dttdoc_documento.otes : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists orders through the lis_ procedures, choosing the _m variant when an eid is given.
    ''' Unlike f_dttdoc_documento_otes, it takes no filter, order or field list.
    ''' </summary>
    Public Shared Function f_dttListadoc_documento_otes(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("lis_doc_documento_otes")
        Else
            cmd = db.GetSqlStringCommand("lis_doc_documento_otes_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure

        Try
            ds = db.ExecuteDataSet(cmd)
            ' Unlike f_dttdoc_documento_otes, this table is named with an underscore.
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            ' The message prefix here is " - f_dttListadoc_documento.otes", again with a dot where
            ' the method name has an underscore.
            Throw New Exception(" - f_dttListadoc_documento.otes : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the a_ display-name fields for the linked lookups. It does so only when the procedure
    ''' returns exactly one table with exactly one row. Any other shape leaves the aux fields as
    ''' they were, without error.
    ''' </summary>
    Public Sub f_str_enlazarAuxiliares()

        Dim ds As New DataSet
        Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_ot_aux")
        cmd.CommandType = CommandType.StoredProcedure

        ' The id comes from a_int_id at call time, so call this after the id is set, for example
        ' after the loading constructor.
        m_db.AddInParameter(cmd, "@p_id", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)

            If (ds.Tables.Count = 1) AndAlso (ds.Tables(0).Rows.Count = 1) Then
                ' Each value is assigned to a String field. A NULL in any of these columns fails
                ' that assignment and surfaces as the wrapped exception. Fields assigned before
                ' the failing one keep their new values.
                a_str_tipoServicio_aux = ds.Tables(0).Rows(0).Item("tipoServicio")
                a_str_equipo_aux = ds.Tables(0).Rows(0).Item("equipo")
                a_str_usuario_coordinador_aux = ds.Tables(0).Rows(0).Item("usuario_coordinador")
                a_str_motivoCancelacion_aux = ds.Tables(0).Rows(0).Item("motivoCancelacion")
                a_str_sucursal_aux = ds.Tables(0).Rows(0).Item("sucursal")
                a_str_sistema_aux = ds.Tables(0).Rows(0).Item("sistema")
                a_str_departamentoSolicitud_aux = ds.Tables(0).Rows(0).Item("departamentoSolicitud")
                a_str_contrato_aux = ds.Tables(0).Rows(0).Item("contrato")
                a_str_zona_aux = ds.Tables(0).Rows(0).Item("zona")
            End If
        Catch ex As Exception
            ' Wrapped with the runtime type name and the method name. Only the message of the
            ' original error is kept.
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try

    End Sub

    Public Function f_dtt_overhalles(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_equ_overhallesXdocumento_ot")
        Else
            cmd = m_db.GetSqlStringCommand("sel_equ_overhallesXdocumento_ot_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        ' The order id comes from a_int_id at call time. Changing a_int_id before calling switches
        ' which order's rows are listed.
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            ' The message names it "f_dttoverhall", not the method's own name, so that is the text
            ' to look for in logs.
            Throw New Exception(Me.GetType().Name & " - f_dttoverhall : " & ex.Message)
        End Try
    End Function
    Public Function f_dtt_documento_ot_centroCostos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            ' The procedure name contains a dot, so it is bracketed. Without brackets, SQL Server
            ' would read the part before the dot as a schema name.
            cmd = m_db.GetSqlStringCommand("[sel_doc_documento.ot_centroCostosXdocumento_ot]")
        Else
            cmd = m_db.GetSqlStringCommand("[sel_doc_documento.ot_centroCostosXdocumento_ot_m]")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            ' The message prefix is "f_dttdocumento.ot_centroCosto", which differs from the method
            ' name.
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.ot_centroCosto : " & ex.Message)
        End Try
    End Function
    Public Function f_dtt_documento_ot_pruebaCheckListes(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            ' Bracketed for the same reason as the cost-centre list: the procedure name contains a
            ' dot.
            cmd = m_db.GetSqlStringCommand("[sel_doc_documento.ot_pruebaCheckListesXdocumento_ot]")
        Else
            cmd = m_db.GetSqlStringCommand("[sel_doc_documento.ot_pruebaCheckListesXdocumento_ot_m]")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        ' The order id is read from a_int_id when the call runs, like every other child list.
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.ot_pruebaCheckList : " & ex.Message)
        End Try
    End Function
    Public Function f_dtt_visitaFijas(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            ' This name has no dot, so it needs no brackets.
            cmd = m_db.GetSqlStringCommand("sel_cnt_visitaFijasXdocumento_ot")
        Else
            cmd = m_db.GetSqlStringCommand("sel_cnt_visitaFijasXdocumento_ot_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttvisitaFija : " & ex.Message)
        End Try
    End Function
    Public Function f_dtt_documento_ot_detalleGastos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            ' The expense-detail procedures contain a dot and are bracketed as well.
            cmd = m_db.GetSqlStringCommand("[sel_gas_documento.ot_detalleGastosXdocumento_ot]")
        Else
            cmd = m_db.GetSqlStringCommand("[sel_gas_documento.ot_detalleGastosXdocumento_ot_m]")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.ot_detalleGasto : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The procedure name uses an upper-case "OTes". SQL Server matches names without regard to
    ''' case under a case-insensitive collation, but under a case-sensitive one the text must match
    ''' exactly.
    ''' </summary>
    Public Function f_dtt_campana_documento_OTes(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("[sel_equ_campana_documento.OTesXdocumento_ot]")
        Else
            cmd = m_db.GetSqlStringCommand("[sel_equ_campana_documento.OTesXdocumento_ot_m]")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttcampana_documento.OT : " & ex.Message)
        End Try
    End Function
    Public Function f_dtt_programaciones(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_ort_programacionesXdocumento_ot")
        Else
            cmd = m_db.GetSqlStringCommand("sel_ort_programacionesXdocumento_ot_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            ' The message prefix is "f_dttprogramacion", which differs from the method name.
            Throw New Exception(Me.GetType().Name & " - f_dttprogramacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only the order id is passed. a_int_id_equipo is not sent, so the procedure finds the
    ''' equipment from the order itself.
    ''' </summary>
    Public Function f_dtt_equipoAtributos(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_equ_equipoAtributosXdocumento_ot")
        Else
            cmd = m_db.GetSqlStringCommand("sel_equ_equipoAtributosXdocumento_ot_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttequipoAtributo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' a_int_id is passed as it is, even when it is 0. What an order id of 0 returns is up to the
    ''' procedure.
    ''' </summary>
    Public Function f_dtt_vales(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_ort_valesXdocumento_ot")
        Else
            cmd = m_db.GetSqlStringCommand("sel_ort_valesXdocumento_ot_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttvale : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The last child list. As with the others, a procedure that returns no result set makes
    ''' Tables(0) throw, and the caller gets the wrapped message.
    ''' </summary>
    Public Function f_dtt_reporteTecnico_otes(ByVal p_str_eid As String) As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand
        If p_str_eid = "" Then
            cmd = m_db.GetSqlStringCommand("sel_ort_reporteTecnico_otesXdocumento_ot")
        Else
            cmd = m_db.GetSqlStringCommand("sel_ort_reporteTecnico_otesXdocumento_ot_m")
            m_db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd, "@p_id_documento_ot", DbType.Int32, a_int_id)

        Try
            ds = m_db.ExecuteDataSet(cmd)
            ds.Tables(0).TableName = "doc_documento_ot"
            Return ds.Tables(0)
        Catch ex As Exception
            ' The message prefix is "f_dttreporteTecnico_ot", which differs from the method name.
            Throw New Exception(Me.GetType().Name & " - f_dttreporteTecnico_ot : " & ex.Message)
        End Try
    End Function

#Region "Auxiliares"

    ''' <summary>
    ''' Runs the same ins_doc_documento_ot_aux call with the same parameters as
    ''' f_strInsertar_doc_documento_ot_aux.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_ot_aux(ByVal p_str_uid As String, ByVal p_str_documento_ot As String, ByVal p_str_documento_ot_tipoServicio_tipoServicio As String, ByVal p_str_documento_ot_tipoServicio_tipoServicio_codigo As String, ByVal p_str_documento_ot_equipo_equipo As String, ByVal p_str_documento_ot_equipo_equipo_codigo As String, ByVal p_str_documento_ot_equipo_equipo_serial As String, ByVal p_str_documento_ot_usuario_coordinador_usuario As String, ByVal p_str_documento_ot_usuario_coordinador_usuario_codigo As String, ByVal p_str_documento_ot_motivoCancelacion_motivoCancelacion As String, ByVal p_str_documento_ot_motivoCancelacion_motivoCancelacion_codigo As String, ByVal p_str_documento_ot_sucursal_sucursal As String, ByVal p_str_documento_ot_sucursal_sucursal_codigo As String, ByVal p_str_documento_ot_sistema_sistema As String, ByVal p_str_documento_ot_sistema_sistema_codigo As String, ByVal p_str_documento_ot_departamentoSolicitud_departamentoSolicitud As String, ByVal p_str_documento_ot_departamentoSolicitud_departamentoSolicitud_codigo As String, ByVal p_str_documento_ot_contrato_contrato As String, ByVal p_str_documento_ot_contrato_contrato_codigo As String, ByVal p_str_documento_ot_zona_zona As String, ByVal p_str_documento_ot_zona_zona_codigo As String) As String

        ' The Actualizar and Insertar variants of this call take the same 21 strings in the same
        ' order. A caller can switch between them without changing its arguments.
        Dim ds As New DataSet
        Dim cmd_ins As DbCommand
        Dim strIdentificador_ins As String = ""

        ' Runs on m_db, so the instance must come from one of the constructors, or from
        ' f_strInsertar after deserialization.
        cmd_ins = m_db.GetSqlStringCommand("ins_doc_documento_ot_aux")
        cmd_ins.CommandType = CommandType.StoredProcedure
        ' Every value goes in as DbType.String, lookup names and codes alike, so the procedure
        ' receives text only.
        m_db.AddInParameter(cmd_ins, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot", DbType.String, p_str_documento_ot)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_tipoServicio_tipoServicio", DbType.String, p_str_documento_ot_tipoServicio_tipoServicio)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_tipoServicio_tipoServicio_codigo", DbType.String, p_str_documento_ot_tipoServicio_tipoServicio_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_equipo_equipo", DbType.String, p_str_documento_ot_equipo_equipo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_equipo_equipo_codigo", DbType.String, p_str_documento_ot_equipo_equipo_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_equipo_equipo_serial", DbType.String, p_str_documento_ot_equipo_equipo_serial)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_usuario_coordinador_usuario", DbType.String, p_str_documento_ot_usuario_coordinador_usuario)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_usuario_coordinador_usuario_codigo", DbType.String, p_str_documento_ot_usuario_coordinador_usuario_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_motivoCancelacion_motivoCancelacion", DbType.String, p_str_documento_ot_motivoCancelacion_motivoCancelacion)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_motivoCancelacion_motivoCancelacion_codigo", DbType.String, p_str_documento_ot_motivoCancelacion_motivoCancelacion_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_sucursal_sucursal", DbType.String, p_str_documento_ot_sucursal_sucursal)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_sucursal_sucursal_codigo", DbType.String, p_str_documento_ot_sucursal_sucursal_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_sistema_sistema", DbType.String, p_str_documento_ot_sistema_sistema)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_sistema_sistema_codigo", DbType.String, p_str_documento_ot_sistema_sistema_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_departamentoSolicitud_departamentoSolicitud", DbType.String, p_str_documento_ot_departamentoSolicitud_departamentoSolicitud)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_departamentoSolicitud_departamentoSolicitud_codigo", DbType.String, p_str_documento_ot_departamentoSolicitud_departamentoSolicitud_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_contrato_contrato", DbType.String, p_str_documento_ot_contrato_contrato)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_contrato_contrato_codigo", DbType.String, p_str_documento_ot_contrato_contrato_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_zona_zona", DbType.String, p_str_documento_ot_zona_zona)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_zona_zona_codigo", DbType.String, p_str_documento_ot_zona_zona_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmd_ins)
            ' The result is v_count from the first row of the last result set, returned as text.
            ' On any failure, including an empty last table, the exception message is returned
            ' instead. Callers can only tell the two apart by the content of the string.
            strIdentificador_ins = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ' Dispose is reached only on success; the Catch path returns without it.
            ds.Dispose()
        Catch ex As Exception
            strIdentificador_ins = ex.Message
        End Try
        Return strIdentificador_ins
    End Function
    ''' <summary>
    ''' Stores one auxiliary row through ins_doc_documento_ot_aux. It pairs the order with the
    ''' display name and code of each linked lookup, plus the equipment serial.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_ot_aux(ByVal p_str_uid As String, ByVal p_str_documento_ot As String, ByVal p_str_documento_ot_tipoServicio_tipoServicio As String, ByVal p_str_documento_ot_tipoServicio_tipoServicio_codigo As String, ByVal p_str_documento_ot_equipo_equipo As String, ByVal p_str_documento_ot_equipo_equipo_codigo As String, ByVal p_str_documento_ot_equipo_equipo_serial As String, ByVal p_str_documento_ot_usuario_coordinador_usuario As String, ByVal p_str_documento_ot_usuario_coordinador_usuario_codigo As String, ByVal p_str_documento_ot_motivoCancelacion_motivoCancelacion As String, ByVal p_str_documento_ot_motivoCancelacion_motivoCancelacion_codigo As String, ByVal p_str_documento_ot_sucursal_sucursal As String, ByVal p_str_documento_ot_sucursal_sucursal_codigo As String, ByVal p_str_documento_ot_sistema_sistema As String, ByVal p_str_documento_ot_sistema_sistema_codigo As String, ByVal p_str_documento_ot_departamentoSolicitud_departamentoSolicitud As String, ByVal p_str_documento_ot_departamentoSolicitud_departamentoSolicitud_codigo As String, ByVal p_str_documento_ot_contrato_contrato As String, ByVal p_str_documento_ot_contrato_contrato_codigo As String, ByVal p_str_documento_ot_zona_zona As String, ByVal p_str_documento_ot_zona_zona_codigo As String) As String

        Dim ds As New DataSet
        Dim cmd_ins As DbCommand
        Dim strIdentificador_ins As String = ""

        ' The Insertar variant runs the same procedure with the same parameter list as the
        ' Actualizar variant above.
        cmd_ins = m_db.GetSqlStringCommand("ins_doc_documento_ot_aux")
        cmd_ins.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_ins, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot", DbType.String, p_str_documento_ot)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_tipoServicio_tipoServicio", DbType.String, p_str_documento_ot_tipoServicio_tipoServicio)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_tipoServicio_tipoServicio_codigo", DbType.String, p_str_documento_ot_tipoServicio_tipoServicio_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_equipo_equipo", DbType.String, p_str_documento_ot_equipo_equipo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_equipo_equipo_codigo", DbType.String, p_str_documento_ot_equipo_equipo_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_equipo_equipo_serial", DbType.String, p_str_documento_ot_equipo_equipo_serial)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_usuario_coordinador_usuario", DbType.String, p_str_documento_ot_usuario_coordinador_usuario)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_usuario_coordinador_usuario_codigo", DbType.String, p_str_documento_ot_usuario_coordinador_usuario_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_motivoCancelacion_motivoCancelacion", DbType.String, p_str_documento_ot_motivoCancelacion_motivoCancelacion)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_motivoCancelacion_motivoCancelacion_codigo", DbType.String, p_str_documento_ot_motivoCancelacion_motivoCancelacion_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_sucursal_sucursal", DbType.String, p_str_documento_ot_sucursal_sucursal)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_sucursal_sucursal_codigo", DbType.String, p_str_documento_ot_sucursal_sucursal_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_sistema_sistema", DbType.String, p_str_documento_ot_sistema_sistema)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_sistema_sistema_codigo", DbType.String, p_str_documento_ot_sistema_sistema_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_departamentoSolicitud_departamentoSolicitud", DbType.String, p_str_documento_ot_departamentoSolicitud_departamentoSolicitud)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_departamentoSolicitud_departamentoSolicitud_codigo", DbType.String, p_str_documento_ot_departamentoSolicitud_departamentoSolicitud_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_contrato_contrato", DbType.String, p_str_documento_ot_contrato_contrato)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_contrato_contrato_codigo", DbType.String, p_str_documento_ot_contrato_contrato_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_zona_zona", DbType.String, p_str_documento_ot_zona_zona)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_zona_zona_codigo", DbType.String, p_str_documento_ot_zona_zona_codigo)


        Try
            ds = m_db.ExecuteDataSet(cmd_ins)
            ' ds.Tables.Count - 1 picks the last result set. With no result set the index is -1
            ' and Tables(-1) throws, so the caller receives the exception message instead of a
            ' count.
            strIdentificador_ins = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strIdentificador_ins = ex.Message
        End Try
        Return strIdentificador_ins
    End Function

    ''' <summary>
    ''' Runs the same ins_doc_documento_ot_centroCosto call as
    ''' f_strInsertar_doc_documento_ot_centroCosto, with identical parameters.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_ot_centroCosto(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_ot_centroCosto As String, ByVal p_dbl_porcentaje As Double, ByVal p_int_id_centroCosto As Integer, ByVal p_int_id_documento_ot As Integer) As String

        Dim ds As New DataSet
        Dim cmd_ins As DbCommand
        Dim strIdentificador_ins As String = ""

        ' Although named Actualizar, this also runs the ins_ procedure. Whether it updates or
        ' inserts depends on what that procedure does with @p_id.
        cmd_ins = m_db.GetSqlStringCommand("ins_doc_documento_ot_centroCosto")
        cmd_ins.CommandType = CommandType.StoredProcedure
        ' The row id goes first. The cost-centre id and the order id travel separately, as
        ' @p_id_centroCosto and @p_id_documento_ot.
        m_db.AddInParameter(cmd_ins, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(cmd_ins, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_ins, "@p_eid", DbType.String, p_str_eid)
        ' Creator and modifier are separate arguments here. The order's own f_strInsertar instead
        ' uses the constructor's user for both.
        m_db.AddInParameter(cmd_ins, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(cmd_ins, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date is passed as a string, so its format must be one the procedure can
        ' convert.
        m_db.AddInParameter(cmd_ins, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_centroCosto", DbType.String, p_str_documento_ot_centroCosto)
        ' The percentage goes as a Double. Nothing in this method checks it against the other
        ' cost-centre rows of the same order.
        m_db.AddInParameter(cmd_ins, "@p_porcentaje", DbType.Double, p_dbl_porcentaje)
        m_db.AddInParameter(cmd_ins, "@p_id_centroCosto", DbType.Int32, p_int_id_centroCosto)
        ' The order id is an argument, not a_int_id, so these calls can target an order other than
        ' the one this instance holds.
        m_db.AddInParameter(cmd_ins, "@p_id_documento_ot", DbType.Int32, p_int_id_documento_ot)

        Try
            ds = m_db.ExecuteDataSet(cmd_ins)
            ' v_count is assigned to a String, so a numeric result such as 1 comes back as "1".
            strIdentificador_ins = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strIdentificador_ins = ex.Message
        End Try
        Return strIdentificador_ins
    End Function
    ''' <summary>
    ''' Stores one cost-centre row for an order, with its percentage. The return value follows the
    ''' same v_count-or-message rule as the auxiliary inserts.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_ot_centroCosto(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_ot_centroCosto As String, ByVal p_dbl_porcentaje As Double, ByVal p_int_id_centroCosto As Integer, ByVal p_int_id_documento_ot As Integer) As String

        Dim ds As New DataSet
        Dim cmd_ins As DbCommand
        Dim strIdentificador_ins As String = ""

        cmd_ins = m_db.GetSqlStringCommand("ins_doc_documento_ot_centroCosto")
        cmd_ins.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_ins, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(cmd_ins, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_ins, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(cmd_ins, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(cmd_ins, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        ' The creation date again goes as text, so the same format rule applies as in the
        ' Actualizar variant.
        m_db.AddInParameter(cmd_ins, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_centroCosto", DbType.String, p_str_documento_ot_centroCosto)
        m_db.AddInParameter(cmd_ins, "@p_porcentaje", DbType.Double, p_dbl_porcentaje)
        m_db.AddInParameter(cmd_ins, "@p_id_centroCosto", DbType.Int32, p_int_id_centroCosto)
        m_db.AddInParameter(cmd_ins, "@p_id_documento_ot", DbType.Int32, p_int_id_documento_ot)

        Try
            ds = m_db.ExecuteDataSet(cmd_ins)
            ' The same last-table v_count rule applies. An empty last table makes Rows(0) throw,
            ' and the message is returned instead.
            strIdentificador_ins = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strIdentificador_ins = ex.Message
        End Try
        Return strIdentificador_ins
    End Function
    ''' <summary>
    ''' Runs the same ins_doc_documento_ot_centroCosto_aux call as the Insertar variant below.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_ot_centroCosto_aux(ByVal p_str_uid As String, ByVal p_str_documento_ot_centroCosto_centroCosto_centroCosto As String, ByVal p_str_documento_ot_centroCosto_centroCosto_centroCosto_codigo As String, ByVal p_str_documento_ot_centroCosto_documento_ot_documento_ot As String) As String

        Dim ds As New DataSet
        Dim cmd_ins As DbCommand
        Dim strIdentificador_ins As String = ""

        ' The three texts carry the cost centre's name and code and the order's text. The
        ' Actualizar and Insertar variants send the same four parameters.
        cmd_ins = m_db.GetSqlStringCommand("ins_doc_documento_ot_centroCosto_aux")
        cmd_ins.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_ins, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_centroCosto_centroCosto_centroCosto", DbType.String, p_str_documento_ot_centroCosto_centroCosto_centroCosto)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_centroCosto_centroCosto_centroCosto_codigo", DbType.String, p_str_documento_ot_centroCosto_centroCosto_centroCosto_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_centroCosto_documento_ot_documento_ot", DbType.String, p_str_documento_ot_centroCosto_documento_ot_documento_ot)

        Try
            ds = m_db.ExecuteDataSet(cmd_ins)
            strIdentificador_ins = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strIdentificador_ins = ex.Message
        End Try
        Return strIdentificador_ins
    End Function
    ''' <summary>
    ''' The Insertar variant of the cost-centre aux call, with the same procedure, the same four
    ''' strings and the same v_count-or-message result.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_ot_centroCosto_aux(ByVal p_str_uid As String, ByVal p_str_documento_ot_centroCosto_centroCosto_centroCosto As String, ByVal p_str_documento_ot_centroCosto_centroCosto_centroCosto_codigo As String, ByVal p_str_documento_ot_centroCosto_documento_ot_documento_ot As String) As String

        Dim ds As New DataSet
        Dim cmd_ins As DbCommand
        Dim strIdentificador_ins As String = ""

        cmd_ins = m_db.GetSqlStringCommand("ins_doc_documento_ot_centroCosto_aux")
        cmd_ins.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_ins, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_centroCosto_centroCosto_centroCosto", DbType.String, p_str_documento_ot_centroCosto_centroCosto_centroCosto)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_centroCosto_centroCosto_centroCosto_codigo", DbType.String, p_str_documento_ot_centroCosto_centroCosto_centroCosto_codigo)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_centroCosto_documento_ot_documento_ot", DbType.String, p_str_documento_ot_centroCosto_documento_ot_documento_ot)

        Try
            ds = m_db.ExecuteDataSet(cmd_ins)
            strIdentificador_ins = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strIdentificador_ins = ex.Message
        End Try
        Return strIdentificador_ins
    End Function
    ''' <summary>
    ''' Runs the same ins_doc_documento_ot_pruebaCheckList call as
    ''' f_strInsertar_doc_documento_ot_pruebaCheckList.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_ot_pruebaCheckList(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_ot_pruebaCheckList As String, ByVal p_int_id_documento_ot As Integer, ByVal p_int_id_pruebaCheckList As Integer) As String

        Dim ds As New DataSet
        Dim cmd_ins As DbCommand
        Dim strIdentificador_ins As String = ""

        ' Although named Actualizar, this runs the ins_ checklist procedure. What happens to an
        ' existing @p_id is decided there.
        cmd_ins = m_db.GetSqlStringCommand("ins_doc_documento_ot_pruebaCheckList")
        cmd_ins.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_ins, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(cmd_ins, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_ins, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(cmd_ins, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(cmd_ins, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(cmd_ins, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_pruebaCheckList", DbType.String, p_str_documento_ot_pruebaCheckList)
        ' The order id comes before the checklist id here, in both the parameters and the
        ' arguments. Parameters are matched by name, so the order matters only to callers passing
        ' positional arguments.
        m_db.AddInParameter(cmd_ins, "@p_id_documento_ot", DbType.Int32, p_int_id_documento_ot)
        m_db.AddInParameter(cmd_ins, "@p_id_pruebaCheckList", DbType.Int32, p_int_id_pruebaCheckList)

        Try
            ds = m_db.ExecuteDataSet(cmd_ins)
            strIdentificador_ins = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strIdentificador_ins = ex.Message
        End Try
        Return strIdentificador_ins
    End Function
    ''' <summary>
    ''' Stores one checklist-test row for an order. The creation date goes in as a string, and the
    ''' result is v_count or the exception message.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_ot_pruebaCheckList(ByVal p_int_id As Integer, ByVal p_str_uid As String, ByVal p_str_eid As String, ByVal p_int_id_usuario_modifico As Integer, ByVal p_int_id_usuario_creo As Integer, ByVal p_str_fechaCreacion As String, ByVal p_str_documento_ot_pruebaCheckList As String, ByVal p_int_id_documento_ot As Integer, ByVal p_int_id_pruebaCheckList As Integer) As String

        Dim ds As New DataSet
        Dim cmd_ins As DbCommand
        Dim strIdentificador_ins As String = ""

        ' Same procedure and parameter list as the Actualizar checklist call above.
        cmd_ins = m_db.GetSqlStringCommand("ins_doc_documento_ot_pruebaCheckList")
        cmd_ins.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_ins, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(cmd_ins, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_ins, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(cmd_ins, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(cmd_ins, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(cmd_ins, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_pruebaCheckList", DbType.String, p_str_documento_ot_pruebaCheckList)
        m_db.AddInParameter(cmd_ins, "@p_id_documento_ot", DbType.Int32, p_int_id_documento_ot)
        m_db.AddInParameter(cmd_ins, "@p_id_pruebaCheckList", DbType.Int32, p_int_id_pruebaCheckList)

        Try
            ds = m_db.ExecuteDataSet(cmd_ins)
            ' The last result set's first row must hold a v_count column. If it does not, the
            ' lookup throws and the message is returned.
            strIdentificador_ins = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strIdentificador_ins = ex.Message
        End Try
        Return strIdentificador_ins
    End Function
    ''' <summary>
    ''' Runs the same ins_doc_documento_ot_pruebaCheckList_aux call as the Insertar variant below.
    ''' </summary>
    Public Function f_strActualizar_doc_documento_ot_pruebaCheckList_aux(ByVal p_str_uid As String, ByVal p_str_documento_ot_pruebaCheckList_documento_ot_documento_ot As String, ByVal p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList As String, ByVal p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo As String) As String

        Dim ds As New DataSet
        Dim cmd_ins As DbCommand
        Dim strIdentificador_ins As String = ""

        ' Checklist aux call: the order's text and the checklist's name and code, all as strings.
        cmd_ins = m_db.GetSqlStringCommand("ins_doc_documento_ot_pruebaCheckList_aux")
        cmd_ins.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_ins, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_pruebaCheckList_documento_ot_documento_ot", DbType.String, p_str_documento_ot_pruebaCheckList_documento_ot_documento_ot)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList", DbType.String, p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmd_ins)
            strIdentificador_ins = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strIdentificador_ins = ex.Message
        End Try
        Return strIdentificador_ins
    End Function
    ''' <summary>
    ''' The Insertar variant of the checklist aux call, identical in procedure, parameters and
    ''' result rule to the Actualizar variant above.
    ''' </summary>
    Public Function f_strInsertar_doc_documento_ot_pruebaCheckList_aux(ByVal p_str_uid As String, ByVal p_str_documento_ot_pruebaCheckList_documento_ot_documento_ot As String, ByVal p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList As String, ByVal p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo As String) As String

        Dim ds As New DataSet
        Dim cmd_ins As DbCommand
        Dim strIdentificador_ins As String = ""

        cmd_ins = m_db.GetSqlStringCommand("ins_doc_documento_ot_pruebaCheckList_aux")
        cmd_ins.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_ins, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_pruebaCheckList_documento_ot_documento_ot", DbType.String, p_str_documento_ot_pruebaCheckList_documento_ot_documento_ot)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList", DbType.String, p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList)
        m_db.AddInParameter(cmd_ins, "@p_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo", DbType.String, p_str_documento_ot_pruebaCheckList_pruebaCheckList_pruebaCheckList_codigo)

        Try
            ds = m_db.ExecuteDataSet(cmd_ins)
            ' Like the other aux inserts, the return value is v_count from the last result set, or
            ' the exception message on failure.
            strIdentificador_ins = ds.Tables(ds.Tables.Count - 1).Rows(0).Item("v_count")
            ds.Dispose()
        Catch ex As Exception
            strIdentificador_ins = ex.Message
        End Try
        Return strIdentificador_ins
    End Function

#End Region
End Class
End Namespace
