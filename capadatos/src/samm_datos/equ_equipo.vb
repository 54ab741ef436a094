' Maps one row of the equ_equipo table to an object and wraps the stored procedures around it,
' using the Enterprise Library Database class over a connection string built by conexion. Each
' public a_ field is paired with a private m_ snapshot. The by-id constructor fills both from
' reg_equ_equipo, callers then edit the a_ fields, and f_strActualizar sends only the fields whose
' a_ value differs from its snapshot. f_strInsertar and f_strActivar send the a_ values wholesale,
' and the per-equipment instance queries use a_int_id as the equipment key, so a_int_id must be
' loaded or set first. Shared query functions build their own Database on each call and mostly
' return the first result table, while the write methods hand errors back as a message string
' instead of throwing.
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient

Namespace capadatos.samm_datos
''' <summary>
''' Binary serialization carries the a_ fields and the m_ snapshots together, so a deserialized
''' instance still knows which fields changed since load; only the connection object is left out.
''' </summary>
<Serializable()> _
Public Class equ_equipo
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' ATRIBUTOS
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Atributos de la clase equ_equipo.
    Public a_int_id As Integer = 0
    ''' <summary>
    ''' The public a_ fields are the editable values callers read and write. The load constructor
    ''' sets each one together with its m_ twin, so a freshly loaded object has no pending changes.
    ''' a_int_id is the key that update, activation and every per-equipment query send.
    ''' </summary>
    Public a_bol_active As Boolean = True
    Public a_str_equipo As String = ""
    Public a_str_equipo_codigo As String = ""
    Public a_str_equipo_serial As String = ""
    Public a_str_nombreContacto As String = ""
    Public a_str_telefonoContacto As String = ""
    Public a_str_ubicacion As String = ""
    Public a_str_observaciones As String = ""
    ''' <summary>
    ''' Dates start at 1/1/1900. A date that is never set, or that is NULL at load, keeps this
    ''' value, and f_strInsertar sends it as is.
    ''' </summary>
    Public a_dat_fechaPuestaMarcha_fh As Date = #1/1/1900#
    Public a_dat_vencimientoGarantiaFabrica_ff As Date = #1/1/1900#
    Public a_dat_vencimientoGarantiaDistribuidor_ff As Date = #1/1/1900#
    ''' <summary>
    ''' f_strActualizar compares these Double values with exact equality, so any difference at all,
    ''' however small, counts as an edit and is sent.
    ''' </summary>
    Public a_dbl_horasGarantia As Double = 0
    Public a_dat_ultimaLectura_fh As Date = #1/1/1900#
    Public a_dbl_horometroActual As Double = 0
    Public a_dbl_promedioHoras As Double = 0
    Public a_dbl_costo As Double = 0
    Public a_dat_fechaImportacion_ff As Date = #1/1/1900#
    Public a_str_garantiaCancelada As String = ""
    Public a_int_id_catalogo_equipo As Integer = 0
    ''' <summary>
    ''' Each _aux string holds display text for the id beside it. Only f_str_enlazarAuxiliares fills
    ''' them, and no insert or update sends them.
    ''' </summary>
    Public a_str_catalogo_equipo_aux As String = ""
    Public a_int_id_sistema As Integer = 0
    Public a_str_sistema_aux As String = ""
    Public a_int_id_sucursal As Integer = 0
    Public a_str_sucursal_aux As String = ""
    Public a_int_id_zona As Integer = 0
    Public a_str_zona_aux As String = ""
    Public a_int_id_versionEquipo As Integer = 0
    Public a_str_versionEquipo_aux As String = ""
    Public a_int_id_tercero_comprador As Integer = 0
    Public a_str_tercero_comprador_aux As String = ""
    Public a_int_id_tercero As Integer = 0
    Public a_str_tercero_aux As String = ""
    Public a_int_id_tercero_servicio As Integer = 0
    Public a_str_tercero_servicio_aux As String = ""
    ''' <summary>
    ''' a_int_id_equipo refers to another equ_equipo row. The recursive query in
    ''' f_dtt_obtenercomponentes follows this column from parent to child.
    ''' </summary>
    Public a_int_id_equipo As Integer = 0
    Public a_str_equipo_aux As String = ""
    Public a_int_id_estadoEquipo As Integer = 0
    Public a_str_estadoEquipo_aux As String = ""
    Public a_int_id_centroCosto As Integer = 0
    Public a_str_centroCosto_aux As String = ""

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' ATRIBUTOS PRIVADOS
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Atributos privados de la clase equ_equipo.
    Private m_int_id As Integer = 0
    ''' <summary>
    ''' The data m_ fields hold the values as the id constructor loaded them. No other method writes
    ''' them, so they stay the baseline f_strActualizar compares against for the life of the
    ''' instance.
    ''' </summary>
    Private m_bol_active As Boolean = True
    Private m_str_equipo As String = ""
    Private m_str_equipo_codigo As String = ""
    Private m_str_equipo_serial As String = ""
    Private m_str_nombreContacto As String = ""
    Private m_str_telefonoContacto As String = ""
    Private m_str_ubicacion As String = ""
    Private m_str_observaciones As String = ""
    Private m_dat_fechaPuestaMarcha_fh As Date = #1/1/1900#
    Private m_dat_vencimientoGarantiaFabrica_ff As Date = #1/1/1900#
    Private m_dat_vencimientoGarantiaDistribuidor_ff As Date = #1/1/1900#
    Private m_dbl_horasGarantia As Double = 0
    Private m_dat_ultimaLectura_fh As Date = #1/1/1900#
    Private m_dbl_horometroActual As Double = 0
    Private m_dbl_promedioHoras As Double = 0
    Private m_dbl_costo As Double = 0
    Private m_dat_fechaImportacion_ff As Date = #1/1/1900#
    Private m_str_garantiaCancelada As String = ""
    Private m_int_id_catalogo_equipo As Integer = 0
    Private m_str_catalogo_equipo_aux As String = ""
    Private m_int_id_sistema As Integer = 0
    Private m_str_sistema_aux As String = ""
    Private m_int_id_sucursal As Integer = 0
    Private m_str_sucursal_aux As String = ""
    Private m_int_id_zona As Integer = 0
    Private m_str_zona_aux As String = ""
    Private m_int_id_versionEquipo As Integer = 0
    Private m_str_versionEquipo_aux As String = ""
    Private m_int_id_tercero_comprador As Integer = 0
    Private m_str_tercero_comprador_aux As String = ""
    Private m_int_id_tercero As Integer = 0
    Private m_str_tercero_aux As String = ""
    Private m_int_id_tercero_servicio As Integer = 0
    Private m_str_tercero_servicio_aux As String = ""
    Private m_int_id_equipo As Integer = 0
    Private m_str_equipo_aux As String = ""
    Private m_int_id_estadoEquipo As Integer = 0
    Private m_str_estadoEquipo_aux As String = ""
    Private m_int_id_centroCosto As Integer = 0
    Private m_str_centroCosto_aux As String = ""
    ''' <summary>
    ''' m_str_uid and m_str_eid come from the uid and eid columns at load or from the arguments of
    ''' f_strInsertar. They have no a_ twin, and f_strActualizar never sends them.
    ''' </summary>
    Private m_str_uid As String = ""
    Private m_str_eid As String = ""
    ''' <summary>
    ''' The constructor receives this user id. It goes out as the modifying user on update and
    ''' activate, and as both the creating and the modifying user on insert.
    ''' </summary>
    Private m_int_id_usuario_modifico As Integer = 0
    ''' <summary>
    ''' NonSerialized, so a deserialized instance has m_db = Nothing. f_strInsertar, f_strActualizar,
    ''' f_strActivar and the f_dtt_ instance queries recreate it. Every other instance method calls
    ''' m_db outside its Try, so each one throws NullReferenceException until a new instance is
    ''' built or one of those methods has run.
    ''' </summary>
    <NonSerialized()> Private m_db As Database
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' SUB Y FUNCIONES
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Shared Function f_dtt_CMM(ByVal p_int_idEquipo As Integer, ByVal p_str_procedimiento As String) As DataTable
        ' Runs whatever stored procedure name the caller passes, adding only @p_id_equipo, so that
        ' procedure must accept that single parameter and needs no others without defaults. The
        ' first result table is returned unchanged. A procedure that returns no result set fails
        ' at Tables(0), and the error is rethrown with a one-space prefix.
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        cmd_comando = db.GetSqlStringCommand(p_str_procedimiento)
        ' GetSqlStringCommand creates a text command. Switching CommandType to StoredProcedure
        ' makes that text be taken as a procedure name, which is why no EXEC appears anywhere in
        ' this class.
        cmd_comando.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, p_int_idEquipo)
        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)
            Dim dtt_tabla As DataTable = ds_datos.Tables(0)
            Return dtt_tabla
        Catch ex As Exception
            Throw New Exception(" " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row from sel_equ_CMM_serial as a string, or
    ''' String.Empty when that value is DBNull or blank. For example, a value of "  " gives "", and
    ''' "A1" gives "A1". With no rows, Rows(0) throws, and the message is rethrown prefixed with the
    ''' method name.
    ''' </summary>
    Public Shared Function f_str_CMMSerial(ByVal p_int_idEquipo As Integer, ByVal p_int_idUsuario As Integer) As String
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        cmd_comando = db.GetSqlStringCommand("sel_equ_CMM_serial")
        cmd_comando.CommandType = CommandType.StoredProcedure

        db.AddInParameter(cmd_comando, "@p_idEquipo", DbType.Int32, p_int_idEquipo)
        db.AddInParameter(cmd_comando, "@p_idUsuario", DbType.Int32, p_int_idUsuario)
        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)
            Dim dtt_tabla As DataTable = ds_datos.Tables(0)
            ' The DBNull test has to come first. OrElse short-circuits, so IsNullOrWhiteSpace only
            ' receives a real value, which is converted implicitly to String for the check and
            ' again for the return.
            If dtt_tabla.Rows(0).Item(0).GetType().ToString = "System.DBNull" OrElse String.IsNullOrWhiteSpace(dtt_tabla.Rows(0).Item(0)) Then
                Return String.Empty
            Else
                Return dtt_tabla.Rows(0).Item(0)
            End If
        Catch ex As Exception
            Throw New Exception("f_str_CMMSerial: " & ex.Message)
        End Try
    End Function

    Public Shared Function f_dttequ_equipos_reporte(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        ' Funcion de tipo DataTable que retorna los resultados obtenidos
        ' mediante la ejecucion del Procedimiento Almacenado sel_equ_equipos_reporte
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        cmd_comando = db.GetSqlStringCommand("sel_equ_equipos_reporte")
        db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)


        cmd_comando.CommandType = CommandType.StoredProcedure

        ' VB string equality treats Nothing as equal to "", so a Nothing argument is skipped here
        ' exactly like an empty one.
        If p_str_filtro <> "" Then
            db.AddInParameter(cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(cmd_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(cmd_comando, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttequ_equipos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Single-parameter read of a_sel_datosAplicacionTemparioXEquipo. The first result table is
    ''' returned without renaming it.
    ''' </summary>
    Public Shared Function f_dtt_datosAplicacionTempario(ByVal p_int_idEquipo As Integer) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        cmd_comando = db.GetSqlStringCommand("a_sel_datosAplicacionTemparioXEquipo")
        cmd_comando.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, p_int_idEquipo)
        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)

            Dim dtt_tabla As DataTable = ds_datos.Tables(0)

            Return dtt_tabla
        Catch ex As Exception
            Throw New Exception(" " & ex.Message)
        End Try
    End Function

    Public Shared Function f_dtt_resumenEquipo(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            cmd_comando = db.GetSqlStringCommand("a_sel_equ_resumenEquipo")
        Else
            cmd_comando = db.GetSqlStringCommand("a_sel_equ_resumenEquipo_m")
            db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        cmd_comando.CommandType = CommandType.StoredProcedure

        db.AddInParameter(cmd_comando, "@p_idEquipo", DbType.Int32, p_int_idEquipo)
        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)

            Return f_dtt_combinarTablas(ds_datos)
        Catch ex As Exception
            Throw New Exception("f_dtt_resumenEquipo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes a comma-separated id list and returns those equipments together with every descendant
    ''' reached through the id_equipo column. Each result row holds id, id_equipo and id_sistema.
    ''' </summary>
    Public Shared Function f_dtt_obtenercomponentes(ByVal p_str_equipos As String) As DataTable
        Dim ds_datos As New DataSet

        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Try
            ' Solo se admiten identificadores numericos en la lista de equipos.
            Dim lst_ids As New List(Of String)
            ' Entries that do not parse as Integer are dropped, so "12, x, 7" becomes 12,7. The
            ' kept values are written back with the invariant culture, so the text placed into the
            ' SQL holds only digits and an optional minus sign.
            If p_str_equipos IsNot Nothing Then
                For Each str_id As String In p_str_equipos.Split(","c)
                    Dim int_id As Integer
                    If Integer.TryParse(str_id.Trim(), int_id) Then
                        lst_ids.Add(int_id.ToString(Globalization.CultureInfo.InvariantCulture))
                    End If
                Next
            End If
            ' The recursive CTE starts from the listed ids and then repeatedly adds rows whose
            ' id_equipo matches an id already found. Because it uses UNION ALL, passing "1,2" when
            ' row 2 has id_equipo 1 returns row 2 twice: once as a seed and once as a child. With
            ' Nothing or no valid ids the IN list is empty, the server rejects the statement, and
            ' the Catch rethrows the error.
            ds_datos = db.ExecuteDataSet(CommandType.Text, "WITH equiposHijos(id,id_equipo,id_sistema) AS (select id,id_equipo,id_sistema from equ_equipo where  id in (" & String.Join(",", lst_ids) & " )   union all select equ_equipo.id,equ_equipo.id_equipo,equ_equipo.id_sistema from equ_equipo inner join equiposHijos on  equ_equipo.id_equipo=equiposHijos.id where   equ_equipo.id_equipo>0   )  select *from equiposhijos;")
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_resumenEquipo : " & ex.Message)
        End Try

    End Function
    ' Se crea una tabla en segundo plano que se obtiene de combinar 
    ' todas las demas tablas que existan en el dataset.
    Private Shared Function f_dtt_combinarTablas(ByVal p_dts As DataSet) As DataTable
        ' The merge starts from an empty table with no primary key, so each source table's columns
        ' are added to the schema and its rows are appended. Example: a first result with columns
        ' a,b and one row, followed by a second with column c and two rows, gives three rows over
        ' a,b,c. The first row has c empty, and the other two have a and b empty. An empty DataSet
        ' gives a table with no columns.
        Dim dtt_auxiliar As New DataTable
        For Each dtt_tabla As DataTable In p_dts.Tables
            dtt_auxiliar.Merge(dtt_tabla, True)
        Next
        Return dtt_auxiliar
    End Function

    ''' <summary>
    ''' Calls act_inactivarEquipo by id and returns its first result table, so the procedure must
    ''' return a result set. One that returns none fails at Tables(0), and the error is rethrown
    ''' with the method name.
    ''' </summary>
    Public Shared Function f_dtt_inactivarEquipo(ByVal p_int_idEquipo As Integer) As DataTable

        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database ' Definicion de la BD a utilizar

        ' Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        cmd_comando = db.GetSqlStringCommand("act_inactivarEquipo")
        cmd_comando.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd_comando, "@p_idEquipo", DbType.Int32, p_int_idEquipo)

        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_inactivarEquipo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Reads sel_serviciosEquipo for one equipment. Renaming the table to serviciosEquipo is the
    ''' only change made to the result.
    ''' </summary>
    Public Shared Function f_dtt_serviciosEquipo(ByVal p_int_idEquipo As Integer) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        cmd_comando = db.GetSqlStringCommand("sel_serviciosEquipo")
        cmd_comando.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd_comando, "@p_idEquipo", DbType.Int32, p_int_idEquipo)
        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "serviciosEquipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_serviciosEquipo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same single-id pattern against sel_infoBasicaEquipo. The table is named infoBasicaEquipo,
    ''' and a missing result set is rethrown with the method name.
    ''' </summary>
    Public Shared Function f_dtt_infoBasicaEquipo(ByVal p_int_idEquipo As Integer) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        cmd_comando = db.GetSqlStringCommand("sel_infoBasicaEquipo")
        cmd_comando.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd_comando, "@p_idEquipo", DbType.Int32, p_int_idEquipo)
        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)

            ds_datos.Tables(0).TableName = "infoBasicaEquipo"

            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_infoBasicaEquipo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same single-id pattern against sel_planesMttoEquipo. The table is named planesMttoEquipo.
    ''' </summary>
    Public Shared Function f_dtt_planesMttoEquipo(ByVal p_int_idEquipo As Integer) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        cmd_comando = db.GetSqlStringCommand("sel_planesMttoEquipo")
        cmd_comando.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd_comando, "@p_idEquipo", DbType.Int32, p_int_idEquipo)
        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)

            ds_datos.Tables(0).TableName = "planesMttoEquipo"

            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_planesMttoEquipo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same single-id pattern against sel_datosComponentes. The table is named
    ''' datosComponentesEquipo.
    ''' </summary>
    Public Shared Function f_dtt_datosComponentesEquipo(ByVal p_int_idEquipo As Integer) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        cmd_comando = db.GetSqlStringCommand("sel_datosComponentes")
        cmd_comando.CommandType = CommandType.StoredProcedure
        db.AddInParameter(cmd_comando, "@p_idEquipo", DbType.Int32, p_int_idEquipo)
        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)

            ds_datos.Tables(0).TableName = "datosComponentesEquipo"

            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_datosComponentesEquipo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the first row as a string, and String.Empty when there is no row
    ''' or the value is DBNull. Unlike f_str_CMMSerial, a blank but non-null string comes back
    ''' unchanged.
    ''' </summary>
    Public Shared Function f_str_variablesXEquipo(ByVal p_int_idEquipo As Integer, ByVal p_str_eid As String) As String
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        cmd_comando = db.GetSqlStringCommand("sp_configuracionVariables")

        cmd_comando.CommandType = CommandType.StoredProcedure
        ' The Integer id is sent as DbType.Int64, and the value widens without loss.
        db.AddInParameter(cmd_comando, "@p_idEquipo", DbType.Int64, p_int_idEquipo)
        db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)

        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)
            If ds_datos.Tables(0).Rows.Count > 0 Then
                If ds_datos.Tables(0).Rows(0).Item(0).GetType().ToString <> "System.DBNull" Then
                    Return ds_datos.Tables(0).Rows(0).Item(0)
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If

        Catch ex As Exception
            Throw New Exception("f_str_variablesXEquipo: " & ex.Message)
        End Try
    End Function

#Region "Metodos de acceso"

    ''''''''''''''''''''''''''''
    'UID 
    ''''''''''''''''''''''''''''

    Public Function f_str_getUid() As String
        ' uid is set by the id constructor from the uid column or by f_strInsertar from its
        ' argument; until then it keeps its initial value.
        Return m_str_uid
    End Function

    ''''''''''''''''''''''''''''
    'EID
    ''''''''''''''''''''''''''''

    Public Function f_str_getEid() As String
        Return m_str_eid
    End Function

    ''''''''''''''''''''''''''''
    'variable id_usuario_modifico
    ''''''''''''''''''''''''''''
    Public Function f_int_getIdUsuarioModifico() As Integer
        ' Returns the user id the constructor received, which insert, update and activate send
        ' with their calls.
        Return m_int_id_usuario_modifico
    End Function
#End Region

#Region "Constructores"

    '———————————————————————–
    ' Campos por defecto
    '———————————————————————–
    Public Sub New(ByVal p_int_idUsuarioModifico As Integer)

        ' Builds a blank instance. The m_ snapshots and the a_ fields share the same defaults, so
        ' a later f_strActualizar sends only the fields the caller moved off their defaults, while
        ' f_strInsertar sends them all.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        m_int_id_usuario_modifico = p_int_idUsuarioModifico

    End Sub
    '—————————————————————————–
    ' Constructor por código
    '—————————————————————————–
    Public Sub New(ByVal p_id As Integer, ByVal p_int_idUsuarioModifico As Integer)

        ' Loads one row by id through reg_equ_equipo. Only the first row is read. If there is
        ' none, every field keeps its default and a_int_id stays 0, with no error raised.
        m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        Dim dbr_configuracion As SqlDataReader = Nothing
        Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_equipo")
        cmd_comando.CommandType = CommandType.StoredProcedure
        m_int_id_usuario_modifico = p_int_idUsuarioModifico
        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, p_id)

        Try
            dbr_configuracion = m_db.ExecuteReader(cmd_comando)

            ' Each column is copied only when it is not DBNull, and it goes into both the a_ field
            ' and its m_ twin, so the loaded object starts with no differences for
            ' f_strActualizar. Values are converted implicitly, so a column of an incompatible
            ' type throws and ends up in the Catch.
            If dbr_configuracion.Read() Then
                If dbr_configuracion.Item("id").GetType().ToString <> "System.DBNull" Then
                    a_int_id = dbr_configuracion.Item("id")
                    m_int_id = a_int_id
                End If
                If dbr_configuracion.Item("uid").GetType().ToString <> "System.DBNull" Then
                    m_str_uid = dbr_configuracion.Item("uid")
                End If
                If dbr_configuracion.Item("eid").GetType().ToString <> "System.DBNull" Then
                    m_str_eid = dbr_configuracion.Item("eid")
                End If
                If dbr_configuracion.Item("active").GetType().ToString <> "System.DBNull" Then
                    a_bol_active = dbr_configuracion.Item("active")
                    m_bol_active = a_bol_active
                End If
                If dbr_configuracion.Item("equipo").GetType().ToString <> "System.DBNull" Then
                    a_str_equipo = dbr_configuracion.Item("equipo")
                    m_str_equipo = a_str_equipo
                End If
                If dbr_configuracion.Item("equipo_codigo").GetType().ToString <> "System.DBNull" Then
                    a_str_equipo_codigo = dbr_configuracion.Item("equipo_codigo")
                    m_str_equipo_codigo = a_str_equipo_codigo
                End If
                If dbr_configuracion.Item("equipo_serial").GetType().ToString <> "System.DBNull" Then
                    a_str_equipo_serial = dbr_configuracion.Item("equipo_serial")
                    m_str_equipo_serial = a_str_equipo_serial
                End If
                If dbr_configuracion.Item("nombreContacto").GetType().ToString <> "System.DBNull" Then
                    a_str_nombreContacto = dbr_configuracion.Item("nombreContacto")
                    m_str_nombreContacto = a_str_nombreContacto
                End If
                If dbr_configuracion.Item("telefonoContacto").GetType().ToString <> "System.DBNull" Then
                    a_str_telefonoContacto = dbr_configuracion.Item("telefonoContacto")
                    m_str_telefonoContacto = a_str_telefonoContacto
                End If
                If dbr_configuracion.Item("ubicacion").GetType().ToString <> "System.DBNull" Then
                    a_str_ubicacion = dbr_configuracion.Item("ubicacion")
                    m_str_ubicacion = a_str_ubicacion
                End If
                If dbr_configuracion.Item("observaciones").GetType().ToString <> "System.DBNull" Then
                    a_str_observaciones = dbr_configuracion.Item("observaciones")
                    m_str_observaciones = a_str_observaciones
                End If
                If dbr_configuracion.Item("fechaPuestaMarcha_fh").GetType().ToString <> "System.DBNull" Then
                    a_dat_fechaPuestaMarcha_fh = dbr_configuracion.Item("fechaPuestaMarcha_fh")
                    m_dat_fechaPuestaMarcha_fh = a_dat_fechaPuestaMarcha_fh
                End If
                If dbr_configuracion.Item("vencimientoGarantiaFabrica_ff").GetType().ToString <> "System.DBNull" Then
                    a_dat_vencimientoGarantiaFabrica_ff = dbr_configuracion.Item("vencimientoGarantiaFabrica_ff")
                    m_dat_vencimientoGarantiaFabrica_ff = a_dat_vencimientoGarantiaFabrica_ff
                End If
                If dbr_configuracion.Item("vencimientoGarantiaDistribuidor_ff").GetType().ToString <> "System.DBNull" Then
                    a_dat_vencimientoGarantiaDistribuidor_ff = dbr_configuracion.Item("vencimientoGarantiaDistribuidor_ff")
                    m_dat_vencimientoGarantiaDistribuidor_ff = a_dat_vencimientoGarantiaDistribuidor_ff
                End If
                If dbr_configuracion.Item("horasGarantia").GetType().ToString <> "System.DBNull" Then
                    a_dbl_horasGarantia = dbr_configuracion.Item("horasGarantia")
                    m_dbl_horasGarantia = a_dbl_horasGarantia
                End If
                If dbr_configuracion.Item("ultimaLectura_fh").GetType().ToString <> "System.DBNull" Then
                    a_dat_ultimaLectura_fh = dbr_configuracion.Item("ultimaLectura_fh")
                    m_dat_ultimaLectura_fh = a_dat_ultimaLectura_fh
                End If
                If dbr_configuracion.Item("horometroActual").GetType().ToString <> "System.DBNull" Then
                    a_dbl_horometroActual = dbr_configuracion.Item("horometroActual")
                    m_dbl_horometroActual = a_dbl_horometroActual
                End If
                If dbr_configuracion.Item("promedioHoras").GetType().ToString <> "System.DBNull" Then
                    a_dbl_promedioHoras = dbr_configuracion.Item("promedioHoras")
                    m_dbl_promedioHoras = a_dbl_promedioHoras
                End If
                If dbr_configuracion.Item("costo").GetType().ToString <> "System.DBNull" Then
                    a_dbl_costo = dbr_configuracion.Item("costo")
                    m_dbl_costo = a_dbl_costo
                End If
                If dbr_configuracion.Item("fechaImportacion_ff").GetType().ToString <> "System.DBNull" Then
                    a_dat_fechaImportacion_ff = dbr_configuracion.Item("fechaImportacion_ff")
                    m_dat_fechaImportacion_ff = a_dat_fechaImportacion_ff
                End If
                If dbr_configuracion.Item("garantiaCancelada").GetType().ToString <> "System.DBNull" Then
                    a_str_garantiaCancelada = dbr_configuracion.Item("garantiaCancelada")
                    m_str_garantiaCancelada = a_str_garantiaCancelada
                End If
                ' Item(name) throws when the result set lacks that column, so every name read here
                ' must appear in the procedure's output, including this dotted one,
                ' id_catalogo.equipo.
                If dbr_configuracion.Item("id_catalogo.equipo").GetType().ToString <> "System.DBNull" Then
                    a_int_id_catalogo_equipo = dbr_configuracion.Item("id_catalogo.equipo")
                    m_int_id_catalogo_equipo = a_int_id_catalogo_equipo
                End If
                If dbr_configuracion.Item("id_sistema").GetType().ToString <> "System.DBNull" Then
                    a_int_id_sistema = dbr_configuracion.Item("id_sistema")
                    m_int_id_sistema = a_int_id_sistema
                End If
                If dbr_configuracion.Item("id_sucursal").GetType().ToString <> "System.DBNull" Then
                    a_int_id_sucursal = dbr_configuracion.Item("id_sucursal")
                    m_int_id_sucursal = a_int_id_sucursal
                End If
                If dbr_configuracion.Item("id_zona").GetType().ToString <> "System.DBNull" Then
                    a_int_id_zona = dbr_configuracion.Item("id_zona")
                    m_int_id_zona = a_int_id_zona
                End If
                If dbr_configuracion.Item("id_versionEquipo").GetType().ToString <> "System.DBNull" Then
                    a_int_id_versionEquipo = dbr_configuracion.Item("id_versionEquipo")
                    m_int_id_versionEquipo = a_int_id_versionEquipo
                End If
                If dbr_configuracion.Item("id_tercero_comprador").GetType().ToString <> "System.DBNull" Then
                    a_int_id_tercero_comprador = dbr_configuracion.Item("id_tercero_comprador")
                    m_int_id_tercero_comprador = a_int_id_tercero_comprador
                End If
                If dbr_configuracion.Item("id_tercero").GetType().ToString <> "System.DBNull" Then
                    a_int_id_tercero = dbr_configuracion.Item("id_tercero")
                    m_int_id_tercero = a_int_id_tercero
                End If
                If dbr_configuracion.Item("id_tercero_servicio").GetType().ToString <> "System.DBNull" Then
                    a_int_id_tercero_servicio = dbr_configuracion.Item("id_tercero_servicio")
                    m_int_id_tercero_servicio = a_int_id_tercero_servicio
                End If
                If dbr_configuracion.Item("id_equipo").GetType().ToString <> "System.DBNull" Then
                    a_int_id_equipo = dbr_configuracion.Item("id_equipo")
                    m_int_id_equipo = a_int_id_equipo
                End If
                If dbr_configuracion.Item("id_estadoEquipo").GetType().ToString <> "System.DBNull" Then
                    a_int_id_estadoEquipo = dbr_configuracion.Item("id_estadoEquipo")
                    m_int_id_estadoEquipo = a_int_id_estadoEquipo
                End If
                If dbr_configuracion.Item("id_centroCosto").GetType().ToString <> "System.DBNull" Then
                    a_int_id_centroCosto = dbr_configuracion.Item("id_centroCosto")
                    m_int_id_centroCosto = a_int_id_centroCosto
                End If

            End If
        Catch ex As Exception
            ' The reader is closed before rethrowing, and Finally checks it again. The IsClosed
            ' test keeps Close from running a second time. The rethrown exception carries only the
            ' type name and the message, with no InnerException.
            If Not dbr_configuracion Is Nothing Then
                If Not dbr_configuracion.IsClosed Then
                    dbr_configuracion.Close()
                End If
            End If
            Throw New Exception(Me.GetType().Name & "- New   : " & ex.Message)
        Finally
            If Not dbr_configuracion Is Nothing Then
                If Not dbr_configuracion.IsClosed Then
                    dbr_configuracion.Close()
                End If
            End If
        End Try
    End Sub

#End Region

#Region "Metodos"

    '———————————————————————–
    ' MÉTODO ACTUALIZAR
    '———————————————————————–
    Public Function f_strActualizar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        ' Always sends @p_id from a_int_id and @p_id_usuario_Modifico. Every other field is sent
        ' only when its a_ value differs from the m_ value kept at load time; unchanged fields are
        ' left out of the call. Returns "" when the database call raises no exception. The
        ' affected row count is not checked, so an id that matches no row also returns "". Any
        ' other outcome returns the exception message, and this part never throws. Errors before
        ' the Try still throw.
        Dim int_filas_afectadas As Integer
        Dim str_resultado As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("upd_equ_equipo")
        cmd_comando.CommandType = CommandType.StoredProcedure

        ' Adición de parámetros para ser modificados
        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)

        ' Example: if an object loaded with costo 1500 has a_dbl_costo set to 1750 and nothing
        ' else touched, the call sends only @p_id, @p_costo and @p_id_usuario_Modifico. Setting a
        ' field back to its loaded value sends nothing for it. The procedure must give every
        ' optional parameter a default, because SQL Server rejects a call that omits a parameter
        ' without one.
        If Not a_bol_active = m_bol_active Then
            m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, a_bol_active)
        End If

        If Not a_str_equipo = m_str_equipo Then
            m_db.AddInParameter(cmd_comando, "@p_equipo", DbType.String, a_str_equipo)
        End If

        If Not a_str_equipo_codigo = m_str_equipo_codigo Then
            m_db.AddInParameter(cmd_comando, "@p_equipo_codigo", DbType.String, a_str_equipo_codigo)
        End If

        If Not a_str_equipo_serial = m_str_equipo_serial Then
            m_db.AddInParameter(cmd_comando, "@p_equipo_serial", DbType.String, a_str_equipo_serial)
        End If

        If Not a_str_nombreContacto = m_str_nombreContacto Then
            m_db.AddInParameter(cmd_comando, "@p_nombreContacto", DbType.String, a_str_nombreContacto)
        End If

        If Not a_str_telefonoContacto = m_str_telefonoContacto Then
            m_db.AddInParameter(cmd_comando, "@p_telefonoContacto", DbType.String, a_str_telefonoContacto)
        End If

        If Not a_str_ubicacion = m_str_ubicacion Then
            m_db.AddInParameter(cmd_comando, "@p_ubicacion", DbType.String, a_str_ubicacion)
        End If

        If Not a_str_observaciones = m_str_observaciones Then
            m_db.AddInParameter(cmd_comando, "@p_observaciones", DbType.String, a_str_observaciones)
        End If

        ' Dates compare as full Date values, so a change in the time part alone is enough to send
        ' the field.
        If Not a_dat_fechaPuestaMarcha_fh = m_dat_fechaPuestaMarcha_fh Then
            m_db.AddInParameter(cmd_comando, "@p_fechaPuestaMarcha_fh", DbType.DateTime, a_dat_fechaPuestaMarcha_fh)
        End If

        If Not a_dat_vencimientoGarantiaFabrica_ff = m_dat_vencimientoGarantiaFabrica_ff Then
            m_db.AddInParameter(cmd_comando, "@p_vencimientoGarantiaFabrica_ff", DbType.DateTime, a_dat_vencimientoGarantiaFabrica_ff)
        End If

        If Not a_dat_vencimientoGarantiaDistribuidor_ff = m_dat_vencimientoGarantiaDistribuidor_ff Then
            m_db.AddInParameter(cmd_comando, "@p_vencimientoGarantiaDistribuidor_ff", DbType.DateTime, a_dat_vencimientoGarantiaDistribuidor_ff)
        End If

        If Not a_dbl_horasGarantia = m_dbl_horasGarantia Then
            m_db.AddInParameter(cmd_comando, "@p_horasGarantia", DbType.Double, a_dbl_horasGarantia)
        End If

        If Not a_dat_ultimaLectura_fh = m_dat_ultimaLectura_fh Then
            m_db.AddInParameter(cmd_comando, "@p_ultimaLectura_fh", DbType.DateTime, a_dat_ultimaLectura_fh)
        End If

        If Not a_dbl_horometroActual = m_dbl_horometroActual Then
            m_db.AddInParameter(cmd_comando, "@p_horometroActual", DbType.Double, a_dbl_horometroActual)
        End If

        If Not a_dbl_promedioHoras = m_dbl_promedioHoras Then
            m_db.AddInParameter(cmd_comando, "@p_promedioHoras", DbType.Double, a_dbl_promedioHoras)
        End If

        If Not a_dbl_costo = m_dbl_costo Then
            m_db.AddInParameter(cmd_comando, "@p_costo", DbType.Double, a_dbl_costo)
        End If

        If Not a_dat_fechaImportacion_ff = m_dat_fechaImportacion_ff Then
            m_db.AddInParameter(cmd_comando, "@p_fechaImportacion_ff", DbType.DateTime, a_dat_fechaImportacion_ff)
        End If

        If Not a_str_garantiaCancelada = m_str_garantiaCancelada Then
            m_db.AddInParameter(cmd_comando, "@p_garantiaCancelada", DbType.String, a_str_garantiaCancelada)
        End If

        If Not a_int_id_catalogo_equipo = m_int_id_catalogo_equipo Then
            m_db.AddInParameter(cmd_comando, "@p_id_catalogo_equipo", DbType.Int32, a_int_id_catalogo_equipo)
        End If

        If Not a_int_id_sistema = m_int_id_sistema Then
            m_db.AddInParameter(cmd_comando, "@p_id_sistema", DbType.Int32, a_int_id_sistema)
        End If

        If Not a_int_id_sucursal = m_int_id_sucursal Then
            m_db.AddInParameter(cmd_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        End If

        If Not a_int_id_zona = m_int_id_zona Then
            m_db.AddInParameter(cmd_comando, "@p_id_zona", DbType.Int32, a_int_id_zona)
        End If

        If Not a_int_id_versionEquipo = m_int_id_versionEquipo Then
            m_db.AddInParameter(cmd_comando, "@p_id_versionEquipo", DbType.Int32, a_int_id_versionEquipo)
        End If

        If Not a_int_id_tercero_comprador = m_int_id_tercero_comprador Then
            m_db.AddInParameter(cmd_comando, "@p_id_tercero_comprador", DbType.Int32, a_int_id_tercero_comprador)
        End If

        If Not a_int_id_tercero = m_int_id_tercero Then
            m_db.AddInParameter(cmd_comando, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
        End If

        If Not a_int_id_tercero_servicio = m_int_id_tercero_servicio Then
            m_db.AddInParameter(cmd_comando, "@p_id_tercero_servicio", DbType.Int32, a_int_id_tercero_servicio)
        End If

        If Not a_int_id_equipo = m_int_id_equipo Then
            m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        End If

        If Not a_int_id_estadoEquipo = m_int_id_estadoEquipo Then
            m_db.AddInParameter(cmd_comando, "@p_id_estadoEquipo", DbType.Int32, a_int_id_estadoEquipo)
        End If

        If Not a_int_id_centroCosto = m_int_id_centroCosto Then
            m_db.AddInParameter(cmd_comando, "@p_id_centroCosto", DbType.Int32, a_int_id_centroCosto)
        End If

        ' The m_ snapshots are not refreshed after the call, so calling this twice on one instance
        ' sends the same changed fields again.
        m_db.AddInParameter(cmd_comando, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            ' With a transaction, the command runs on that transaction's connection and the caller
            ' commits or rolls back. Without one, the Database opens and closes its own connection
            ' for the single call.
            If Not p_trn Is Nothing Then
                int_filas_afectadas = m_db.ExecuteNonQuery(cmd_comando, p_trn)
            Else
                int_filas_afectadas = m_db.ExecuteNonQuery(cmd_comando)
            End If
        Catch ex As Exception
            str_resultado = ex.Message
        End Try

        Return str_resultado
    End Function

    '———————————————————————–
    ' MÉTODO INSERT
    '———————————————————————–
    Public Function f_strInsertar(ByVal p_str_uid As String, ByVal p_str_eid As String, Optional ByVal p_trn As Common.DbTransaction = Nothing) As String

        ' Sends every a_ data field regardless of the m_ snapshots, with uid and eid taken from
        ' the arguments. On success, the new key read from the first row's id column goes into
        ' a_int_id, so instance queries can follow; m_int_id is left as it was.
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim dbr_configuracion As SqlDataReader = Nothing
        Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_equipo")
        Dim str_resultado As String = ""

        ' uid and eid are stored before the call, so they remain set on the instance even if the
        ' insert then fails.
        m_str_eid = p_str_eid
        m_str_uid = p_str_uid

        cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, m_str_uid)
        m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, m_str_eid)
        ' Adición de parámetros para ser insertado.
        m_db.AddInParameter(cmd_comando, "@p_equipo", DbType.String, a_str_equipo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_codigo", DbType.String, a_str_equipo_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_serial", DbType.String, a_str_equipo_serial)
        m_db.AddInParameter(cmd_comando, "@p_nombreContacto", DbType.String, a_str_nombreContacto)
        m_db.AddInParameter(cmd_comando, "@p_telefonoContacto", DbType.String, a_str_telefonoContacto)
        m_db.AddInParameter(cmd_comando, "@p_ubicacion", DbType.String, a_str_ubicacion)
        m_db.AddInParameter(cmd_comando, "@p_observaciones", DbType.String, a_str_observaciones)
        ' Dates never set go out as 1/1/1900, which lies within the SQL Server datetime range
        ' starting in 1753.
        m_db.AddInParameter(cmd_comando, "@p_fechaPuestaMarcha_fh", DbType.DateTime, a_dat_fechaPuestaMarcha_fh)
        m_db.AddInParameter(cmd_comando, "@p_vencimientoGarantiaFabrica_ff", DbType.DateTime, a_dat_vencimientoGarantiaFabrica_ff)
        m_db.AddInParameter(cmd_comando, "@p_vencimientoGarantiaDistribuidor_ff", DbType.DateTime, a_dat_vencimientoGarantiaDistribuidor_ff)
        m_db.AddInParameter(cmd_comando, "@p_horasGarantia", DbType.Double, a_dbl_horasGarantia)
        m_db.AddInParameter(cmd_comando, "@p_ultimaLectura_fh", DbType.DateTime, a_dat_ultimaLectura_fh)
        m_db.AddInParameter(cmd_comando, "@p_horometroActual", DbType.Double, a_dbl_horometroActual)
        m_db.AddInParameter(cmd_comando, "@p_promedioHoras", DbType.Double, a_dbl_promedioHoras)
        m_db.AddInParameter(cmd_comando, "@p_costo", DbType.Double, a_dbl_costo)
        m_db.AddInParameter(cmd_comando, "@p_fechaImportacion_ff", DbType.DateTime, a_dat_fechaImportacion_ff)
        m_db.AddInParameter(cmd_comando, "@p_garantiaCancelada", DbType.String, a_str_garantiaCancelada)
        m_db.AddInParameter(cmd_comando, "@p_id_catalogo_equipo", DbType.Int32, a_int_id_catalogo_equipo)
        m_db.AddInParameter(cmd_comando, "@p_id_sistema", DbType.Int32, a_int_id_sistema)
        m_db.AddInParameter(cmd_comando, "@p_id_sucursal", DbType.Int32, a_int_id_sucursal)
        m_db.AddInParameter(cmd_comando, "@p_id_zona", DbType.Int32, a_int_id_zona)
        m_db.AddInParameter(cmd_comando, "@p_id_versionEquipo", DbType.Int32, a_int_id_versionEquipo)
        m_db.AddInParameter(cmd_comando, "@p_id_tercero_comprador", DbType.Int32, a_int_id_tercero_comprador)
        m_db.AddInParameter(cmd_comando, "@p_id_tercero", DbType.Int32, a_int_id_tercero)
        m_db.AddInParameter(cmd_comando, "@p_id_tercero_servicio", DbType.Int32, a_int_id_tercero_servicio)
        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, a_int_id_equipo)
        m_db.AddInParameter(cmd_comando, "@p_id_estadoEquipo", DbType.Int32, a_int_id_estadoEquipo)
        m_db.AddInParameter(cmd_comando, "@p_id_centroCosto", DbType.Int32, a_int_id_centroCosto)

        ' The same user id fills both the creating user and the modifying user.
        m_db.AddInParameter(cmd_comando, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
        m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)

        Try
            If Not p_trn Is Nothing Then
                dbr_configuracion = m_db.ExecuteReader(cmd_comando, p_trn)
            Else
                dbr_configuracion = m_db.ExecuteReader(cmd_comando)
            End If

            ' Returns "" only when the procedure yields a row. An empty result gives "No se
            ' insertó el registro", and any exception gives its message. A DBNull id makes the
            ' assignment to Integer throw, and that message is returned as well.
            If dbr_configuracion.Read() Then
                a_int_id = dbr_configuracion.Item("id")
            Else
                str_resultado = "No se insertó el registro"
            End If
        Catch ex As Exception
            str_resultado = ex.Message
        Finally
            If Not dbr_configuracion Is Nothing Then
                If Not dbr_configuracion.IsClosed Then
                    dbr_configuracion.Close()
                End If
            End If
        End Try
        Return str_resultado
    End Function

    '———————————————————————–
    ' MÉTODO ACTIVAR
    '———————————————————————–
    Public Function f_strActivar(Optional ByVal p_trn As Common.DbTransaction = Nothing) As String
        ' Sends a_bol_active unconditionally, unlike f_strActualizar, so it writes the flag even
        ' when the flag matches the loaded value. m_bol_active keeps its loaded value, so a later
        ' f_strActualizar sends @p_active again if the two differ.
        Dim int_filas_afectadas As Integer
        Dim str_resultado As String = ""
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("act_equ_equipo")
        cmd_comando.CommandType = CommandType.StoredProcedure

        ' Adición de parámetros para ser modificados
        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)
        m_db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, a_bol_active)

        m_db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)


        Try
            If Not p_trn Is Nothing Then
                int_filas_afectadas = m_db.ExecuteNonQuery(cmd_comando, p_trn)
            Else
                int_filas_afectadas = m_db.ExecuteNonQuery(cmd_comando)
            End If

        Catch ex As Exception
            ' The message is prefixed with the type and method names. The affected row count is
            ' not inspected, so an id that matches no row still returns "".
            str_resultado = Me.GetType().Name & " - f_strActivar : " & ex.Message
        End Try
        Return str_resultado
    End Function

    ''' <summary>
    ''' Shared form of f_strActivar that takes the id and the flag as strings. CInt runs before the
    ''' Try, so a non-numeric id throws InvalidCastException to the caller instead of coming back as
    ''' a message.
    ''' </summary>
    Public Shared Function f_strActivarXID(ByVal p_int_id As String, ByVal p_bol_active As String, ByVal p_int_idUsuario As Integer, ByVal p_trn As Common.DbTransaction) As String
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion()) '* Creacion  de la BD desde la conexion existente en la clase conexion.
        Dim int_filas_afectadas As Integer
        Dim str_resultado As String = ""
        Dim cmd_comando As Common.DbCommand = db.GetSqlStringCommand("act_equ_equipo")
        cmd_comando.CommandType = CommandType.StoredProcedure

        ' Adición de parámetros para ser modificados
        db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, CInt(p_int_id))
        ' Only the exact text "0" means inactive; "1", "false", "" and Nothing all become True.
        ' IIf evaluates both branches and returns Object, which AddInParameter accepts as the
        ' value.
        db.AddInParameter(cmd_comando, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))

        db.AddInParameter(cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)


        Try
            If Not p_trn Is Nothing Then
                int_filas_afectadas = db.ExecuteNonQuery(cmd_comando, p_trn)
            Else
                int_filas_afectadas = db.ExecuteNonQuery(cmd_comando)
            End If

        Catch ex As Exception
            str_resultado = " - f_strActivarXID : " & ex.Message
        End Try
        Return str_resultado
    End Function

    Public Shared Function f_dttequ_equipos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        ' Funcion de tipo DataTable que retorna los resultados obtenidos
        ' mediante la ejecucion del Procedimiento Almacenado sel_equ_equipos
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())

        If p_str_eid = "" Then
            cmd_comando = db.GetSqlStringCommand("sel_equ_equipos")
        Else
            cmd_comando = db.GetSqlStringCommand("sel_equ_equipos_m")
            db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        If p_str_filtro <> "" Then
            db.AddInParameter(cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        End If
        If p_str_orden <> "" Then
            db.AddInParameter(cmd_comando, "@p_orden", DbType.String, p_str_orden)
        End If
        If p_str_campos <> "" Then
            db.AddInParameter(cmd_comando, "@p_campos", DbType.String, p_str_campos)
        End If

        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dttequ_equipos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same eid switch as f_dttequ_equipos, but sends no filter, order or field
    ''' parameters; the table is renamed equ_equipo.
    ''' </summary>
    Public Shared Function f_dttListaequ_equipos(ByVal p_str_eid As String) As DataTable
        ' Funcion de tipo DataTable que retorna los resultados obtenidos
        ' mediante la ejecucion del Procedimiento Almacenado lis_equ_equipos
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        Dim db As Database '* Definicion de la BD a utilizar.

        '* Creacion  de la BD desde la conexion existente en la clase conexion.
        db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            cmd_comando = db.GetSqlStringCommand("lis_equ_equipos")
        Else
            cmd_comando = db.GetSqlStringCommand("lis_equ_equipos_m")
            db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        Try
            ds_datos = db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(" - f_dttListaequ_equipos : " & ex.Message)
        End Try
    End Function

    '—————————————————
    ' Busqueda y enlace de todos los auxiliares
    '—————————————————
    Public Sub f_str_enlazarAuxiliares()
        ' Fills the _aux display strings from reg_equ_equipo_aux for a_int_id. They are set only
        ' when the procedure returns exactly one table holding exactly one row. Any other shape
        ' returns silently and leaves the strings unchanged.
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_equipo_aux")
        cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(cmd_comando, "@p_id", DbType.Int32, a_int_id)

        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)

            If ds_datos.Tables.Count = 1 Then
                If ds_datos.Tables(0).Rows.Count = 1 Then
                    ' Each value is converted implicitly to String. A DBNull in any of these
                    ' columns raises InvalidCastException, which the Catch rewraps, and the
                    ' strings assigned before that point keep their new values.
                    a_str_catalogo_equipo_aux = ds_datos.Tables(0).Rows(0).Item("catalogo_equipo")
                    a_str_sistema_aux = ds_datos.Tables(0).Rows(0).Item("sistema")
                    a_str_sucursal_aux = ds_datos.Tables(0).Rows(0).Item("sucursal")
                    a_str_zona_aux = ds_datos.Tables(0).Rows(0).Item("zona")
                    a_str_versionEquipo_aux = ds_datos.Tables(0).Rows(0).Item("versionEquipo")
                    a_str_tercero_comprador_aux = ds_datos.Tables(0).Rows(0).Item("tercero_comprador")
                    a_str_tercero_aux = ds_datos.Tables(0).Rows(0).Item("tercero")
                    a_str_tercero_servicio_aux = ds_datos.Tables(0).Rows(0).Item("tercero_servicio")
                    a_str_equipo_aux = ds_datos.Tables(0).Rows(0).Item("equipo")
                    a_str_estadoEquipo_aux = ds_datos.Tables(0).Rows(0).Item("estadoEquipo")
                    a_str_centroCosto_aux = ds_datos.Tables(0).Rows(0).Item("centroCosto")
                End If
            End If
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
        End Try

    End Sub

    Public Function f_dtt_contratoEquipos(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_cnt_contratoEquiposXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_cnt_contratoEquiposXequipo_m")
            ' @p_eid is added before @p_id_equipo. SqlClient matches stored-procedure parameters
            ' by name, so the order of the additions has no effect.
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttcontratoEquipo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern against the overhalles procedures. Here, as in every per-equipment query in
    ''' this class, the returned table is renamed equ_equipo whatever its content.
    ''' </summary>
    Public Function f_dtt_overhalles(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_overhallesXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_overhallesXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttoverhall : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The procedure names contain a dot and are passed through exactly as written, with the _m
    ''' suffix appended when an eid is given.
    ''' </summary>
    Public Function f_dtt_documento_otes(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_doc_documento.otesXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_doc_documento.otesXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.ot : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same eid switch and a_int_id key against the prestamo_equipos procedures. An error is
    ''' rethrown with the type name.
    ''' </summary>
    Public Function f_dtt_prestamo_equipos(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_prestamo_equiposXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_prestamo_equiposXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttprestamo_equipo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same dotted naming as f_dtt_documento_otes, applied to the solicitudes procedures.
    ''' </summary>
    Public Function f_dtt_documento_solicitudes(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_doc_documento.solicitudesXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_doc_documento.solicitudesXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.solicitud : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern against the cicloHorometros procedures, keyed by a_int_id.
    ''' </summary>
    Public Function f_dtt_cicloHorometros(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_cicloHorometrosXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_cicloHorometrosXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttcicloHorometro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern against the trazabilidades procedures, keyed by a_int_id.
    ''' </summary>
    Public Function f_dtt_trazabilidades(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_trazabilidadesXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dtttrazabilidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern against the dis eventos procedures, keyed by a_int_id.
    ''' </summary>
    Public Function f_dtt_eventos(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_dis_eventosXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_dis_eventosXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttevento : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern against the detalleAlquileres procedures, keyed by a_int_id.
    ''' </summary>
    Public Function f_dtt_detalleAlquileres(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_detalleAlquileresXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_detalleAlquileresXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdetalleAlquiler : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern against the detallePagoAlquileres procedures, keyed by a_int_id.
    ''' </summary>
    Public Function f_dtt_detallePagoAlquileres(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_detallePagoAlquileresXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_detallePagoAlquileresXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdetallePagoAlquiler : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern against the dis obra_equipos procedures, keyed by a_int_id.
    ''' </summary>
    Public Function f_dtt_obra_equipos(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_dis_obra_equiposXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_dis_obra_equiposXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttobra_equipo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes a_int_id to sel_equ_equiposXequipo, and the procedure decides which rows relate to
    ''' it. The parent-child walk in f_dtt_obtenercomponentes, by contrast, is written out in the
    ''' SQL text within this class.
    ''' </summary>
    Public Function f_dtt_equipos(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_equiposXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_equiposXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttequipo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern against the pro recursoFisicos procedures, keyed by a_int_id.
    ''' </summary>
    Public Function f_dtt_recursoFisicos(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_pro_recursoFisicosXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_pro_recursoFisicosXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttrecursoFisico : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern against the equipoAtributos procedures, keyed by a_int_id.
    ''' </summary>
    Public Function f_dtt_equipoAtributos(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_equipoAtributosXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_equ_equipoAtributosXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttequipoAtributo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same dotted naming as f_dtt_documento_otes, applied to the cotizaciones procedures.
    ''' </summary>
    Public Function f_dtt_documento_cotizaciones(ByVal p_str_eid As String) As DataTable
        Dim ds_datos As New DataSet
        Dim cmd_comando As Common.DbCommand
        If m_db Is Nothing Then
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        End If
        If p_str_eid = "" Then
            cmd_comando = m_db.GetSqlStringCommand("sel_doc_documento.cotizacionesXequipo")
        Else
            cmd_comando = m_db.GetSqlStringCommand("sel_doc_documento.cotizacionesXequipo_m")
            m_db.AddInParameter(cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If

        cmd_comando.CommandType = CommandType.StoredProcedure

        m_db.AddInParameter(cmd_comando, "@p_id_equipo", DbType.Int32, Me.a_int_id)
        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ds_datos.Tables(0).TableName = "equ_equipo"
            Return ds_datos.Tables(0)
        Catch ex As Exception
            Throw New Exception(Me.GetType().Name & " - f_dttdocumento.cotizacion : " & ex.Message)
        End Try
    End Function

    '───────────────────────────────────────────────────────────────
    ' Actualización e inserción de equ_equipo_aux
    '───────────────────────────────────────────────────────────────
    Public Function f_strActualizar_equ_equipo_aux(ByVal p_str_uid As String, ByVal p_str_equipo As String, ByVal p_str_equipo_codigo As String, ByVal p_str_equipo_serial As String, ByVal p_str_equipo_catalogo_equipo_catalogo_equipo As String, ByVal p_str_equipo_sistema_sistema As String, ByVal p_str_equipo_sistema_sistema_codigo As String, ByVal p_str_equipo_sucursal_sucursal As String, ByVal p_str_equipo_sucursal_sucursal_codigo As String, ByVal p_str_equipo_zona_zona As String, ByVal p_str_equipo_zona_zona_codigo As String, ByVal p_str_equipo_versionEquipo_versionEquipo As String, ByVal p_str_equipo_versionEquipo_versionEquipo_codigo As String, ByVal p_str_equipo_tercero_comprador_tercero As String, ByVal p_str_equipo_tercero_comprador_tercero_codigo As String, ByVal p_str_equipo_tercero_comprador_tercero_nit As String, ByVal p_str_equipo_tercero_comprador_tercero_nombreCorto As String, ByVal p_str_equipo_tercero_tercero As String, ByVal p_str_equipo_tercero_tercero_codigo As String, ByVal p_str_equipo_tercero_tercero_nit As String, ByVal p_str_equipo_tercero_tercero_nombreCorto As String, ByVal p_str_equipo_tercero_servicio_tercero As String, ByVal p_str_equipo_tercero_servicio_tercero_codigo As String, ByVal p_str_equipo_tercero_servicio_tercero_nit As String, ByVal p_str_equipo_tercero_servicio_tercero_nombreCorto As String, ByVal p_str_equipo_estadoEquipo_estadoEquipo As String, ByVal p_str_equipo_estadoEquipo_estadoEquipo_codigo As String) As String
        ' Calls ins_equ_equipo_aux with the same parameters as f_strInsertar_equ_equipo_aux, keyed
        ' by the uid argument rather than by a_int_id. Every value is sent as text.
        Dim ds_datos As New DataSet
        Dim str_error As String = ""
        Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_equipo_aux")
        cmd_comando.CommandType = CommandType.StoredProcedure

        ' Adición de parámetros para ser insertados
        m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_comando, "@p_equipo", DbType.String, p_str_equipo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_codigo", DbType.String, p_str_equipo_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_serial", DbType.String, p_str_equipo_serial)
        m_db.AddInParameter(cmd_comando, "@p_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_equipo_catalogo_equipo_catalogo_equipo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_sistema_sistema", DbType.String, p_str_equipo_sistema_sistema)
        m_db.AddInParameter(cmd_comando, "@p_equipo_sistema_sistema_codigo", DbType.String, p_str_equipo_sistema_sistema_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_sucursal_sucursal", DbType.String, p_str_equipo_sucursal_sucursal)
        m_db.AddInParameter(cmd_comando, "@p_equipo_sucursal_sucursal_codigo", DbType.String, p_str_equipo_sucursal_sucursal_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_zona_zona", DbType.String, p_str_equipo_zona_zona)
        m_db.AddInParameter(cmd_comando, "@p_equipo_zona_zona_codigo", DbType.String, p_str_equipo_zona_zona_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_versionEquipo_versionEquipo", DbType.String, p_str_equipo_versionEquipo_versionEquipo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_versionEquipo_versionEquipo_codigo", DbType.String, p_str_equipo_versionEquipo_versionEquipo_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_comprador_tercero", DbType.String, p_str_equipo_tercero_comprador_tercero)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_comprador_tercero_codigo", DbType.String, p_str_equipo_tercero_comprador_tercero_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_comprador_tercero_nit", DbType.String, p_str_equipo_tercero_comprador_tercero_nit)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_comprador_tercero_nombreCorto", DbType.String, p_str_equipo_tercero_comprador_tercero_nombreCorto)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_tercero", DbType.String, p_str_equipo_tercero_tercero)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_tercero_codigo", DbType.String, p_str_equipo_tercero_tercero_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_tercero_nit", DbType.String, p_str_equipo_tercero_tercero_nit)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_tercero_nombreCorto", DbType.String, p_str_equipo_tercero_tercero_nombreCorto)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_servicio_tercero", DbType.String, p_str_equipo_tercero_servicio_tercero)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_servicio_tercero_codigo", DbType.String, p_str_equipo_tercero_servicio_tercero_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_servicio_tercero_nit", DbType.String, p_str_equipo_tercero_servicio_tercero_nit)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_servicio_tercero_nombreCorto", DbType.String, p_str_equipo_tercero_servicio_tercero_nombreCorto)
        m_db.AddInParameter(cmd_comando, "@p_equipo_estadoEquipo_estadoEquipo", DbType.String, p_str_equipo_estadoEquipo_estadoEquipo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_estadoEquipo_estadoEquipo_codigo", DbType.String, p_str_equipo_estadoEquipo_estadoEquipo_codigo)

        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            ' The result comes from the v_count column of the first row of the last result table,
            ' converted to String, so a successful call returns that value as text rather than "".
            ' With no result table the index is -1, and with no rows Rows(0) fails; both errors,
            ' like any other, are caught and returned as the message.
            str_error = ds_datos.Tables(ds_datos.Tables.Count - 1).Rows(0).Item("v_count")
            ds_datos.Dispose()
        Catch ex As Exception
            str_error = ex.Message
        End Try

        Return str_error
    End Function


    Public Function f_strInsertar_equ_equipo_aux(ByVal p_str_uid As String, ByVal p_str_equipo As String, ByVal p_str_equipo_codigo As String, ByVal p_str_equipo_serial As String, ByVal p_str_equipo_catalogo_equipo_catalogo_equipo As String, ByVal p_str_equipo_sistema_sistema As String, ByVal p_str_equipo_sistema_sistema_codigo As String, ByVal p_str_equipo_sucursal_sucursal As String, ByVal p_str_equipo_sucursal_sucursal_codigo As String, ByVal p_str_equipo_zona_zona As String, ByVal p_str_equipo_zona_zona_codigo As String, ByVal p_str_equipo_versionEquipo_versionEquipo As String, ByVal p_str_equipo_versionEquipo_versionEquipo_codigo As String, ByVal p_str_equipo_tercero_comprador_tercero As String, ByVal p_str_equipo_tercero_comprador_tercero_codigo As String, ByVal p_str_equipo_tercero_comprador_tercero_nit As String, ByVal p_str_equipo_tercero_comprador_tercero_nombreCorto As String, ByVal p_str_equipo_tercero_tercero As String, ByVal p_str_equipo_tercero_tercero_codigo As String, ByVal p_str_equipo_tercero_tercero_nit As String, ByVal p_str_equipo_tercero_tercero_nombreCorto As String, ByVal p_str_equipo_tercero_servicio_tercero As String, ByVal p_str_equipo_tercero_servicio_tercero_codigo As String, ByVal p_str_equipo_tercero_servicio_tercero_nit As String, ByVal p_str_equipo_tercero_servicio_tercero_nombreCorto As String, ByVal p_str_equipo_estadoEquipo_estadoEquipo As String, ByVal p_str_equipo_estadoEquipo_estadoEquipo_codigo As String) As String
        ' Returns the v_count text from the last result table on success and the exception message
        ' on failure, both in the same String, so callers tell them apart only by content.
        Dim ds_datos As New DataSet
        Dim str_error As String = ""
        Dim cmd_comando As Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_equipo_aux")
        cmd_comando.CommandType = CommandType.StoredProcedure

        ' Adición de parámetros para ser insertados
        m_db.AddInParameter(cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(cmd_comando, "@p_equipo", DbType.String, p_str_equipo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_codigo", DbType.String, p_str_equipo_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_serial", DbType.String, p_str_equipo_serial)
        m_db.AddInParameter(cmd_comando, "@p_equipo_catalogo_equipo_catalogo_equipo", DbType.String, p_str_equipo_catalogo_equipo_catalogo_equipo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_sistema_sistema", DbType.String, p_str_equipo_sistema_sistema)
        m_db.AddInParameter(cmd_comando, "@p_equipo_sistema_sistema_codigo", DbType.String, p_str_equipo_sistema_sistema_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_sucursal_sucursal", DbType.String, p_str_equipo_sucursal_sucursal)
        m_db.AddInParameter(cmd_comando, "@p_equipo_sucursal_sucursal_codigo", DbType.String, p_str_equipo_sucursal_sucursal_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_zona_zona", DbType.String, p_str_equipo_zona_zona)
        m_db.AddInParameter(cmd_comando, "@p_equipo_zona_zona_codigo", DbType.String, p_str_equipo_zona_zona_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_versionEquipo_versionEquipo", DbType.String, p_str_equipo_versionEquipo_versionEquipo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_versionEquipo_versionEquipo_codigo", DbType.String, p_str_equipo_versionEquipo_versionEquipo_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_comprador_tercero", DbType.String, p_str_equipo_tercero_comprador_tercero)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_comprador_tercero_codigo", DbType.String, p_str_equipo_tercero_comprador_tercero_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_comprador_tercero_nit", DbType.String, p_str_equipo_tercero_comprador_tercero_nit)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_comprador_tercero_nombreCorto", DbType.String, p_str_equipo_tercero_comprador_tercero_nombreCorto)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_tercero", DbType.String, p_str_equipo_tercero_tercero)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_tercero_codigo", DbType.String, p_str_equipo_tercero_tercero_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_tercero_nit", DbType.String, p_str_equipo_tercero_tercero_nit)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_tercero_nombreCorto", DbType.String, p_str_equipo_tercero_tercero_nombreCorto)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_servicio_tercero", DbType.String, p_str_equipo_tercero_servicio_tercero)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_servicio_tercero_codigo", DbType.String, p_str_equipo_tercero_servicio_tercero_codigo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_servicio_tercero_nit", DbType.String, p_str_equipo_tercero_servicio_tercero_nit)
        m_db.AddInParameter(cmd_comando, "@p_equipo_tercero_servicio_tercero_nombreCorto", DbType.String, p_str_equipo_tercero_servicio_tercero_nombreCorto)
        m_db.AddInParameter(cmd_comando, "@p_equipo_estadoEquipo_estadoEquipo", DbType.String, p_str_equipo_estadoEquipo_estadoEquipo)
        m_db.AddInParameter(cmd_comando, "@p_equipo_estadoEquipo_estadoEquipo_codigo", DbType.String, p_str_equipo_estadoEquipo_estadoEquipo_codigo)

        Try
            ds_datos = m_db.ExecuteDataSet(cmd_comando)
            str_error = ds_datos.Tables(ds_datos.Tables.Count - 1).Rows(0).Item("v_count")
            ds_datos.Dispose()
        Catch ex As Exception
            str_error = ex.Message
        End Try

        Return str_error
    End Function
#End Region

End Class
End Namespace
