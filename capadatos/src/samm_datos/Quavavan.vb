Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports System.Text.RegularExpressions

Namespace capadatos.samm_datos
Public Module Quavavan

    ''' <summary>
    ''' Runs the stored procedure a_sel_claves and copies its first result table into a 2 by N
    ''' array, where row 0 holds column "k" and row 1 holds column "v" of the same result row. For
    ''' example, three rows give Resultado(1, 2), and Resultado(0, 2) with Resultado(1, 2) form the
    ''' third pair. Any failure of the call is rethrown with the prefix "Quavavan - ".
    ''' </summary>
    Public Function f_strV_getKeys() As String(,)
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ds As New Data.DataSet
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("a_sel_claves")
        Dim str_mensaje As String = ""

        cmd.CommandType = CommandType.StoredProcedure
        Try
            ds = baseDatos.ExecuteDataSet(cmd)
        Catch ex As Exception
            Throw New Exception("Quavavan - " & ex.Message)
        Finally
        End Try

        ' With zero result rows the second upper bound is -1, so the array has no columns and the
        ' loop below does not run.
        Dim Resultado(1, ds.Tables(0).Rows.Count - 1) As String

        For i = 0 To ds.Tables(0).Rows.Count - 1 Step 1
            Resultado(0, i) = ds.Tables(0).Rows(i)("k")
            Resultado(1, i) = ds.Tables(0).Rows(i)("v")
        Next
        Return Resultado

    End Function

    ''' <summary>
    ''' Sends key, value and modifying user id to upd_quavavan. The empty string means success. Any
    ''' other reported count comes back as its text, for example "0". If the call fails, the
    ''' exception message is returned instead of being thrown.
    ''' </summary>
    Public Function f_str_guardarValor(ByVal p_str_clave As String, ByVal p_str_valor As String, ByVal p_int_id_usuario_Modifico As Integer) As String
        Dim ds As New Data.DataSet
        Dim str_valid As String = ""
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("upd_quavavan")
        cmd.CommandType = CommandType.StoredProcedure

        baseDatos.AddInParameter(cmd, "@p_clave", DbType.String, p_str_clave)
        baseDatos.AddInParameter(cmd, "@p_valor", DbType.String, p_str_valor)
        baseDatos.AddInParameter(cmd, "@p_id_usuario_Modifico", DbType.Int32, p_int_id_usuario_Modifico)

        'mandar el parametro valor
        Try
            ds = baseDatos.ExecuteDataSet(cmd)
            ' Reads v_count from the last result set, so any earlier result sets the procedure
            ' returns are ignored.
            str_valid = ds.Tables(ds.Tables.Count - 1).Rows(0)("v_count")
            ' Only a count of exactly 1 is turned into the empty success string.
            If CInt(str_valid) = 1 Then
                str_valid = ""
            End If
            ds.Dispose()
        Catch ex As Exception
            str_valid = ex.Message
        End Try
        Return str_valid
    End Function

    ''' <summary>
    ''' Builds SQL text, not a parameter. The date is written as dd/MM/yyyy, and convert style 103
    ''' makes SQL Server read it as day/month/year, so the result does not depend on the server's
    ''' language settings.
    ''' </summary>
    Public Function f_str_fechaBD(ByVal p_dat_fecha As Date) As String
        Return "convert(smalldatetime, '" & Format(p_dat_fecha, "dd/MM/yyyy") & "',103)"
    End Function
    ''' <summary>
    ''' Inserts the given column name or expression unquoted into the convert call, so the caller's
    ''' text is evaluated by SQL Server.
    ''' </summary>
    Public Function f_str_fechaBD(ByVal p_str_campo As String) As String
        Return "convert(smalldatetime, " & p_str_campo & ",103)"
    End Function

    ''' <summary>
    ''' Adds 24-hour HH:mm and drops seconds, which fits smalldatetime's one-minute precision.
    ''' </summary>
    Public Function f_str_fechaBD_hora(ByVal p_dat_fecha As Date) As String
        Return "convert(smalldatetime, '" & Format(p_dat_fecha, "dd/MM/yyyy HH:mm") & "',103)"
    End Function

    ''' <summary>
    ''' Calls a_sel_numRegistrosXtabla_m with the eid, table name and optional filter, and returns
    ''' the first cell of the first result row as an Integer. Errors are rethrown with the method
    ''' name as prefix.
    ''' </summary>
    Public Function f_int_numRegistrosXtabla(ByVal p_str_tabla As String, ByVal p_str_filtro As String, ByVal p_str_eid As String) As Integer
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ds As New Data.DataSet
        Dim dt As Data.DataTable
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("a_sel_numRegistrosXtabla_m")

        baseDatos.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)

        cmd.CommandType = CommandType.StoredProcedure
        ' Dots in the table name become underscores before being sent, so "a.b" is passed as
        ' "a_b".
        baseDatos.AddInParameter(cmd, "@p_tabla", DbType.String, p_str_tabla.Replace(".", "_"))

        ' An empty filter is not sent at all, so the procedure receives no @p_filtro argument
        ' rather than an empty string.
        If p_str_filtro <> "" Then baseDatos.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)

        Try
            ds = baseDatos.ExecuteDataSet(cmd)
            dt = ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_int_numRegistrosXtabla - " & ex.Message)
        Finally
        End Try

        Return IIf(dt.Rows.Count > 0, dt.Rows(0)(0), 0)

    End Function

    ''' <summary>
    ''' Executes the given text as one batch through ExecuteNonQuery. It returns "" on success or
    ''' the exception message on failure. A script with GO separator lines must go through
    ''' f_str_ejecutarComandoSQLConGO instead, because GO is a client-side separator and not T-SQL.
    ''' </summary>
    Public Function f_str_ejecutarComandoSQL(ByVal p_str_procedimiento As String) As String
        Dim error_message As String
        error_message = ""

        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim conexionBD As DbConnection = baseDatos.CreateConnection()
        ' The connection is only used to obtain a command object. The implicit narrowing to
        ' SqlCommand works only while the configured provider is SqlClient.
        Dim sqlCommand As SqlCommand = conexionBD.CreateCommand()

        sqlCommand.CommandText = p_str_procedimiento
        sqlCommand.CommandType = CommandType.Text
        Try
            baseDatos.ExecuteNonQuery(sqlCommand)
        Catch ex As Exception
            error_message = ex.Message
        Finally
        End Try
        Return error_message
    End Function
    ''' <summary>
    ''' Splits the script into batches on GO lines and runs them one by one in order. The first
    ''' failing batch stops the loop and its message is returned. Batches already run stay applied,
    ''' because no transaction wraps them here.
    ''' </summary>
    Public Function f_str_ejecutarComandoSQLConGO(ByVal p_str_procedimiento As String) As String
        Dim error_message As String
        error_message = ""
        Dim sqlCommand As SqlCommand
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Try
            ' This local named conexion hides the conexion type for the rest of the Try block,
            ' which is why the Database is created before it.
            Dim conexion As DbConnection = baseDatos.CreateConnection()
            For Each comando As String In f_strV_splitComandoSQLByGO(p_str_procedimiento)

                sqlCommand = conexion.CreateCommand()
                sqlCommand.CommandText = comando
                sqlCommand.CommandType = CommandType.Text
                baseDatos.ExecuteNonQuery(sqlCommand)

            Next

        Catch ex As Exception
            error_message = ex.Message
        Finally
        End Try
        Return error_message
    End Function

    ''' <summary>
    ''' Lazily yields the non-blank batches of a script split on lines that contain only GO.
    ''' </summary>
    Private Iterator Function f_strV_splitComandoSQLByGO(ByVal p_str_script As String) As IEnumerable(Of String)
        Dim str_comandos As String()
        ' Line endings are normalised to LF so that ^ and $ in Multiline mode match at every line.
        ' \r\n is listed first so it counts as one break, not two.
        p_str_script = Regex.Replace(p_str_script, "(\r\n|\n\r|\n|\r)", vbLf)

        ' A separator line may contain GO in any case, surrounding spaces or tabs, an optional
        ' count and a trailing -- comment. The count is matched but ignored, so "GO 3" still runs
        ' the batch only once.
        str_comandos = Regex.Split(p_str_script, "^[\t ]*GO[\t ]*\d*[\t ]*(?:--.*)?$", RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        For Each comando As String In (From x In str_comandos
                                       Where Not String.IsNullOrWhiteSpace(x))
            ' Only spaces and LF are trimmed from each end, so leading tabs are kept.
            Yield comando.Trim(" "c, ControlChars.Lf)
        Next

    End Function

    ''' <summary>
    ''' Builds a SELECT on HorasHabilesNOCFES with both dates as minute-precision literals and the
    ''' two flags as 1 or 0. For example, fest True and noc False end the call with ",1,0)". The
    ''' Double read from the first cell of the last table is returned converted to String, and
    ''' errors are rethrown with a prefix.
    ''' </summary>
    Public Function f_dbl_duracionHoras(ByVal p_dat_fechaIni As Date, ByVal p_dat_fechaFin As Date, ByVal p_bol_fest As Boolean, ByVal p_bol_noc As Boolean) As String
        Dim ds As New Data.DataSet
        Dim total_horas As Double = 0.0
        Dim str_mensaje As String = ""
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("select [dbo].[HorasHabilesNOCFES](" & f_str_fechaBD_hora(p_dat_fechaIni) & "," & f_str_fechaBD_hora(p_dat_fechaFin) & "," &
                                                                IIf(p_bol_fest = True, "1", "0") & "," & IIf(p_bol_noc = True, "1", "0") & ")")

        cmd.CommandType = CommandType.Text

        Try
            ds = baseDatos.ExecuteDataSet(cmd)
            ' When no table comes back, total_horas keeps 0.0, so the result is "0".
            If ds.Tables.Count > 0 Then
                total_horas = ds.Tables(ds.Tables.Count - 1).Rows(0)(0)
            End If
            ds.Dispose()

        Catch ex As Exception
            str_mensaje = ex.Message
            Throw New Exception("f_dbl_duracionHoras - " & str_mensaje)
        End Try

        Return total_horas

    End Function

    ''' <summary>
    ''' Runs [_liquidarOTS] for the given id and returns the Boolean converted to Integer. Because
    ''' any failure throws, the only value returned is CInt(True), which is -1 in VB.
    ''' </summary>
    Public Function f_bol_liquidarOt(ByVal p_int_idOt As Integer) As Integer
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim bl_retval = False
        Dim ds As New Data.DataSet
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("[_liquidarOTS]")

        baseDatos.AddInParameter(cmd, "@p_idot", DbType.String, p_int_idOt)

        cmd.CommandType = CommandType.StoredProcedure

        Try
            ds = baseDatos.ExecuteDataSet(cmd)
            bl_retval = True
        Catch ex As Exception
            Throw New Exception("_liquidarOTS - " & ex.Message)
        Finally
        End Try

        Return CInt(bl_retval)
    End Function

    ''' <summary>
    ''' Looks in information_schema.parameters for the routine and parameter name. It is True only
    ''' when exactly one row matches. In that view parameter names include the leading @, so
    ''' p_str_param must include it too. Nothing arguments are sent as "" so the query still runs.
    ''' </summary>
    Public Function f_bln_existeParametroSP(ByVal p_str_sp As String, p_str_param As String) As Boolean
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ds As New Data.DataSet
        Dim dt As Data.DataTable
        Dim cmd As DbCommand =
            baseDatos.GetSqlStringCommand("select 1 from information_schema.parameters where specific_name=@p_sp and PARAMETER_NAME=@p_param")

        cmd.CommandType = CommandType.Text
        baseDatos.AddInParameter(cmd, "@p_sp", DbType.String, If(p_str_sp, ""))
        baseDatos.AddInParameter(cmd, "@p_param", DbType.String, If(p_str_param, ""))
        ' Assigning to the function name sets the return value, which stays False unless the
        ' single match below is found.
        f_bln_existeParametroSP = False
        Try
            ds = baseDatos.ExecuteDataSet(cmd)
            dt = ds.Tables(0)
            If dt.Rows.Count = 1 Then
                f_bln_existeParametroSP = True
            End If
        Catch ex As Exception
            Throw New Exception("f_bln_existeParametroSP - " & ex.Message)
        End Try
    End Function

End Module
End Namespace
