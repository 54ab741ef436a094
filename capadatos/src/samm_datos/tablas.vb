Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common


Namespace capadatos.samm_datos

Public Module tablas

    ''' <summary>
    ''' Runs a_sel_tablas with a multi-company flag and returns its first result table. Failures are
    ''' rethrown with the prefix "Tablas - ".
    ''' </summary>
    Public Function f_dtt_tablas(Optional ByVal p_bln_multiempresa As TriState = TriState.UseDefault) As DataTable

        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ds As New DataSet
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("a_sel_tablas")

        cmd.CommandType = CommandType.StoredProcedure

        If p_bln_multiempresa = TriState.True Then
            ' TriState.True is -1, so it is remapped to 1. False is still sent as 0 and UseDefault
            ' as -2, so the procedure sees three distinct values.
            p_bln_multiempresa = 1
        End If

        baseDatos.AddInParameter(cmd, "@p_multiempresa", DbType.Int32, p_bln_multiempresa)

        Try
            ds = baseDatos.ExecuteDataSet(cmd)
            f_dtt_tablas = ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("Tablas - " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Passes table, field text and row id to a_upd_actualizacionPrograma. It returns "" only when
    ''' exactly one row is reported affected; otherwise it returns a text such as "0 registros
    ''' actualizados", or the exception message. If the procedure uses SET NOCOUNT ON,
    ''' ExecuteNonQuery reports -1 and the text becomes "-1 registros actualizados".
    ''' </summary>
    Public Function f_str_actualizar(ByVal p_str_tabla As String, ByVal p_str_campos As String, ByVal p_int_id As Integer) As String

        Dim str_mensaje As String = ""
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("a_upd_actualizacionPrograma")
        Dim cant_reg As Integer

        cmd.CommandType = CommandType.StoredProcedure

        baseDatos.AddInParameter(cmd, "@p_id", DbType.Int32, p_int_id)
        baseDatos.AddInParameter(cmd, "@p_tabla", DbType.String, p_str_tabla)
        baseDatos.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)

        Try
            cant_reg = baseDatos.ExecuteNonQuery(cmd)
            If cant_reg <> 1 Then str_mensaje = cant_reg & " registros actualizados"
        Catch ex As Exception
            str_mensaje = ex.Message
        Finally
        End Try

        Return str_mensaje
    End Function

    ''' <summary>
    ''' Runs a_ins_insercionPrograma and returns the "id" column of the first row as text. It
    ''' returns "" when there is no row or the id is DBNull. On failure it returns the exception
    ''' message through the same String, so callers must tell an id from an error message by its
    ''' content.
    ''' </summary>
    Public Function f_str_insertar(ByVal p_str_tabla As String, ByVal p_str_campos As String, ByVal p_str_valores As String) As String
        Dim dr As SqlDataReader = Nothing
        Dim str_id_registro As String = ""
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("a_ins_insercionPrograma")

        cmd.CommandType = CommandType.StoredProcedure

        baseDatos.AddInParameter(cmd, "@p_valores", DbType.String, p_str_valores)
        baseDatos.AddInParameter(cmd, "@p_tabla", DbType.String, p_str_tabla)
        baseDatos.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)

        Try
            dr = baseDatos.ExecuteReader(cmd)

            If dr.Read Then
                ' DBNull is detected by comparing the value's runtime type name.
                If dr("id").GetType().ToString() <> "System.DBNull" Then
                    str_id_registro = dr("id")
                End If
            End If
        Catch ex As Exception
            str_id_registro = ex.Message
        Finally
            ' The Finally block closes the reader even when reading threw, so the command's
            ' resources are released on both paths.
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then dr.Close()
            End If
        End Try

        Return str_id_registro
    End Function

    ''' <summary>
    ''' Passes the foreign-key name to a_sel_tablasXForanea and returns its first result table.
    ''' Errors are rethrown with the method name as prefix.
    ''' </summary>
    Public Function f_dtt_tablasXForanea(ByVal p_str_foranea As String) As DataTable
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim ds As New Data.DataSet
        Dim dt As Data.DataTable
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("a_sel_tablasXForanea")

        cmd.CommandType = CommandType.StoredProcedure

        baseDatos.AddInParameter(cmd, "@p_foranea", DbType.String, p_str_foranea)

        Try
            ds = baseDatos.ExecuteDataSet(cmd)
            dt = ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_tablasXForanea - " & ex.Message)
        Finally
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Has a_upd_tablasXForanea change the given column of a table from one value to another. It
    ''' returns "" on success or the exception message.
    ''' </summary>
    Public Function f_str_actualizarXForanea(ByVal p_str_tabla As String, ByVal p_str_columna As String,
                                              ByVal p_int_valorOrigen As Integer, ByVal p_int_valorDestino As Integer) As String
        Dim str_error As String = ""
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim ds As New Data.DataSet
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("a_upd_tablasXForanea")

        cmd.CommandType = CommandType.StoredProcedure

        baseDatos.AddInParameter(cmd, "@p_tabla", DbType.String, p_str_tabla)
        baseDatos.AddInParameter(cmd, "@p_columna", DbType.String, p_str_columna)
        ' The integer values are sent as text because the parameters are declared as
        ' DbType.String.
        baseDatos.AddInParameter(cmd, "@p_valorOrigen", DbType.String, p_int_valorOrigen.ToString)
        baseDatos.AddInParameter(cmd, "@p_valorDestino", DbType.String, p_int_valorDestino.ToString)

        Try
            baseDatos.ExecuteNonQuery(cmd)
        Catch ex As Exception
            str_error = ex.Message
        Finally
        End Try

        Return str_error
    End Function

    ''' <summary>
    ''' Same contract as f_str_actualizarXForanea, but through a_upd_tablasXEID and with the values
    ''' already given as strings.
    ''' </summary>
    Public Function f_str_actualizarXEID(ByVal p_str_tabla As String, ByVal p_str_columna As String, ByVal p_str_valorOrigen As String, ByVal p_str_valorDestino As String) As String
        Dim str_error As String = ""
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)

        Dim ds As New Data.DataSet
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("a_upd_tablasXEID")

        cmd.CommandType = CommandType.StoredProcedure

        baseDatos.AddInParameter(cmd, "@p_tabla", DbType.String, p_str_tabla)
        baseDatos.AddInParameter(cmd, "@p_columna", DbType.String, p_str_columna)
        baseDatos.AddInParameter(cmd, "@p_valorOrigen", DbType.String, p_str_valorOrigen)
        baseDatos.AddInParameter(cmd, "@p_valorDestino", DbType.String, p_str_valorDestino)

        Try
            baseDatos.ExecuteNonQuery(cmd)
        Catch ex As Exception
            str_error = ex.Message
        End Try
        Return str_error
    End Function

    ''' <summary>
    ''' Passes fields, table and filter to sel_quavavan_tablas and returns the first table. The
    ''' table is renamed after p_str_tabla with its brackets removed, so "[a].[b]" becomes "a.b".
    ''' </summary>
    Public Function f_dtt_tablasQUAVAVAN(ByVal p_str_tabla As String, ByVal p_str_campos As String, ByVal p_str_filtro As String) As DataTable
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dt As DataTable
        Dim ds As New DataSet
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("sel_quavavan_tablas")

        cmd.CommandType = CommandType.StoredProcedure

        baseDatos.AddInParameter(cmd, "@p_campos", DbType.String, p_str_campos)
        baseDatos.AddInParameter(cmd, "@p_tabla", DbType.String, p_str_tabla)
        baseDatos.AddInParameter(cmd, "@p_filtro", DbType.String, p_str_filtro)

        Try
            ds = baseDatos.ExecuteDataSet(cmd)
            dt = ds.Tables(0)
            dt.TableName = p_str_tabla.Replace("[", "").Replace("]", "")
        Catch ex As Exception
            Throw New Exception("TablasQUAVAVAN - " & ex.Message)
        Finally
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Uses its own connection string. SqlDataAdapter.Fill opens and closes the connection itself,
    ''' and any exception reaches the caller unwrapped.
    ''' </summary>
    Public Function f_dtt_ejecutarcomando(ByVal p_str_consulta As String, ByVal p_str_conexion As String) As DataTable
        Dim datatable_resultados As New DataTable
        Dim SQLDataAdapter = New System.Data.SqlClient.SqlDataAdapter(p_str_consulta, p_str_conexion)
        SQLDataAdapter.Fill(datatable_resultados)
        Return datatable_resultados
    End Function

    ''' <summary>
    ''' Runs ad hoc text on the configured database and returns the first result table. Any failure
    ''' returns Nothing with the message discarded, so callers must check for Nothing.
    ''' </summary>
    Public Function f_dtt_ejecutarcomando(ByVal p_str_consulta As String) As DataTable
        Dim dt As New DataTable
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim conexionBD As DbConnection = baseDatos.CreateConnection()
        Dim sqlCommand As SqlCommand = conexionBD.CreateCommand()

        sqlCommand.CommandText = p_str_consulta
        sqlCommand.CommandType = CommandType.Text
        Try
            dt = baseDatos.ExecuteDataSet(sqlCommand).Tables(0)
        Catch ex As Exception
            dt = Nothing
        Finally
        End Try

        Return dt

    End Function

    ''' <summary>
    ''' Same as the one-argument f_dtt_ejecutarcomando, except that failures are rethrown carrying
    ''' only the original message.
    ''' </summary>
    Public Function f_dtt_mobsp(ByVal p_str_consulta As String) As DataTable
        Dim dt As New DataTable
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim conexionBD As DbConnection = baseDatos.CreateConnection()
        Dim sqlCommand As SqlCommand = conexionBD.CreateCommand()

        sqlCommand.CommandText = p_str_consulta
        sqlCommand.CommandType = CommandType.Text
        Try
            dt = baseDatos.ExecuteDataSet(sqlCommand).Tables(0)
        Catch ex As Exception
            dt = Nothing
            Throw New Exception(ex.Message)
        Finally
        End Try

        Return dt

    End Function

    Public Function f_dts_ejecutarDataSet(ByVal p_str_storeProcedure As String, ByVal p_lst_parametros As List(Of KeyValuePair(Of String, String))) As DataSet
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim conexionBD As DbConnection = baseDatos.CreateConnection()
        Dim sqlCommand As SqlCommand = conexionBD.CreateCommand()
        Dim str_key As String
        Dim ds As DataSet
        sqlCommand.CommandText = p_str_storeProcedure
        sqlCommand.CommandType = CommandType.StoredProcedure

        For Each param As KeyValuePair(Of String, String) In p_lst_parametros
            str_key = param.Key.ToString
            If Not str_key.StartsWith("@") Then str_key = "@" & str_key
            baseDatos.AddInParameter(sqlCommand, str_key, DbType.String, param.Value.ToString())
        Next

        Try
            ds = baseDatos.ExecuteDataSet(sqlCommand)
        Catch ex As Exception
            ds = Nothing
        Finally
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Passes filter, order, table and field list to sel_consultas and returns its first result
    ''' table. Errors are rethrown with the prefix "Tablas - ".
    ''' </summary>
    Public Function f_dtt_consulta_fecha_general(ByVal filtro As String, ByVal orden As String, ByVal tabla As String, ByVal campos As String) As DataTable
        Dim ds As New Data.DataSet
        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("sel_consultas")

        cmd.CommandType = CommandType.StoredProcedure
        baseDatos.AddInParameter(cmd, "@p_filtros", DbType.String, filtro)

        baseDatos.AddInParameter(cmd, "@p_orde", DbType.String, orden)
        baseDatos.AddInParameter(cmd, "@p_tabla", DbType.String, tabla)
        baseDatos.AddInParameter(cmd, "@p_campo", DbType.String, campos)

        Try
            ds = baseDatos.ExecuteDataSet(cmd)
            f_dtt_consulta_fecha_general = ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("Tablas - " & ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Uses "*" as the field list.
    ''' </summary>
    Public Function f_dtt_consulta_fecha_general(ByVal filtro As String, ByVal orden As String, ByVal tabla As String) As DataTable
        Return f_dtt_consulta_fecha_general(filtro, orden, tabla, "*")
    End Function

    ''' <summary>
    ''' Returns the first result table of a_sel_tablasMaestras. Errors are rethrown with the method
    ''' name as prefix.
    ''' </summary>
    Public Function f_dtt_tablasMaestras() As DataTable

        Dim baseDatos As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim ds As New Data.DataSet
        Dim cmd As DbCommand = baseDatos.GetSqlStringCommand("a_sel_tablasMaestras")

        cmd.CommandType = CommandType.StoredProcedure

        Try
            ds = baseDatos.ExecuteDataSet(cmd)
            f_dtt_tablasMaestras = ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_tablasMaestras - " & ex.Message)
        Finally
        End Try
    End Function

    Public Function f_dtt_consultaTablaFiltrada(ByVal p_str_storeProcedure As String, ByVal p_lst_filtrosDinamicos As List(Of KeyValuePair(Of String, String)), ByVal p_int_idUsuario As Integer, ByVal p_str_eid As String) As DataTable
        Dim ds As DataSet
        Dim dt As DataTable
        ' A blank or missing eid is replaced by "01".
        If String.IsNullOrWhiteSpace(p_str_eid) Then p_str_eid = "01"
        p_lst_filtrosDinamicos.AddRange({New KeyValuePair(Of String, String)("@p_id_usuario", p_int_idUsuario.ToString()),
                                         New KeyValuePair(Of String, String)("@p_eid", p_str_eid)})
        Try
            ds = f_dts_ejecutarDataSet(p_str_storeProcedure, p_lst_filtrosDinamicos)
            ' f_dts_ejecutarDataSet hides its errors by returning Nothing. Turning that into an
            ' exception here keeps this method from returning a table that was never loaded.
            If ds Is Nothing Then Throw New Exception("No se pudo ejecutar " & p_str_storeProcedure)
            dt = ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_consultaTablaFiltrada - " & ex.Message)
        End Try
        Return dt
    End Function
End Module
End Namespace
