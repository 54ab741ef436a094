Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports capadatos.samm_datos.conexion

Namespace capadatos.samm_datos
Public Class cat_catalogo_temparios

#Region "SELECT"

    Public Shared Function f_dtt_resumenTempario(ByVal p_int_idcatalogo As Integer, p_str_eid As String) As DataTable

        '   Creamos el conjunto de datos
        Dim ldst_tabla As DataSet = New DataSet

        '   Obtiene la cadena de conexion 
        Dim objConexion As New conexion
        Dim str_cadena_conexion As String = objConexion.f_str_cadenaConexion()

        '   Prepara las variables necesarias para el acceso a datos
        Dim db As Database = conexion.CrearBaseDatos(str_cadena_conexion)
        Dim cmd As System.Data.Common.DbCommand

        ' Nothing compares equal to "" in Visual Basic, so a missing eid also selects the
        ' unfiltered procedure and only the filtered one gets @p_eid.
        If p_str_eid = "" Then
            cmd = db.GetSqlStringCommand("a_sel_cat_resumenTempario")
        Else
            cmd = db.GetSqlStringCommand("a_sel_cat_resumenTempario_m")
            db.AddInParameter(cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        ' GetSqlStringCommand builds a text command, so the names must be switched to stored
        ' procedure execution.
        cmd.CommandType = CommandType.StoredProcedure


        '   Establecemos el nombre del parametro y el valor que tendra
        db.AddInParameter(cmd, "@p_id_catalogo", DbType.Int32, p_int_idcatalogo)


        '   Ejecutamos la consulta

        Try
            ldst_tabla = db.ExecuteDataSet(cmd)
            Return f_dtt_combinarTablas(ldst_tabla)
        Catch ex As Exception
            ' Only the original message survives, prefixed with the function name.
            Throw New Exception("f_dtt_resumenTempario : " + ex.Message)
        End Try


    End Function


#End Region

#Region "Funciones de respaldo"

    ''' <summary>
    ''' Merges every result set into one table, adding columns one set lacks; no sets gives an empty
    ''' table.
    ''' </summary>
    Private Shared Function f_dtt_combinarTablas(p_dts As DataSet) As DataTable

        Dim ldtt_resultado As DataTable = New DataTable

        For Each tab As DataTable In p_dts.Tables
            '   Importa cada consulta
            ldtt_resultado.Merge(tab, True)
        Next

        Return ldtt_resultado

    End Function

#End Region

End Class
End Namespace
