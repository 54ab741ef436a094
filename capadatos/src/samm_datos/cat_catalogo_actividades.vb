' A standalone shared class that runs the activity summary query. It picks the base or _m
' procedure by whether the eid is empty and merges every result table into one, the same way
' cat_catalogo_actividad.f_dtt_resumenActividad does.
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Namespace capadatos.samm_datos
Public Class cat_catalogo_actividades
    Public Shared Function f_dtt_resumenActividad(ByVal p_int_idcatalogo As Integer, ByVal p_str_eid As String) As DataTable
        Dim l_dts_DatosConsultados As New DataSet
        Dim l_dtt_DatosConsultados As DataTable
        Dim l_dbc_cmd As DbCommand
        Dim l_cnx_conexion As New conexion
        Dim l_str_cadenaConexion As String = l_cnx_conexion.f_str_cadenaConexion
        Dim l_dtb_manejador As Database
        l_dtb_manejador = l_cnx_conexion.CrearBaseDatos(l_str_cadenaConexion)

        If p_str_eid = "" Then
            l_dbc_cmd = l_dtb_manejador.GetSqlStringCommand("a_sel_cat_resumenActividad")
        Else
            l_dbc_cmd = l_dtb_manejador.GetSqlStringCommand("a_sel_cat_resumenActividad_m")
            l_dtb_manejador.AddInParameter(l_dbc_cmd, "@p_eid", DbType.String, p_str_eid)
        End If
        l_dbc_cmd.CommandType = CommandType.StoredProcedure

        l_dtb_manejador.AddInParameter(l_dbc_cmd, "@p_id_catalogo", DbType.Int32, p_int_idcatalogo)

        Try
            l_dts_DatosConsultados = l_dtb_manejador.ExecuteDataSet(l_dbc_cmd)
            l_dtt_DatosConsultados = f_dtt_combinarTablas(l_dts_DatosConsultados)
            Return l_dtt_DatosConsultados
        Catch ex As Exception
            Throw New Exception("f_dtt_resumenActividad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Columns are added as new tables arrive, so rows from tables with different shapes share one
    ''' table.
    ''' </summary>
    Private Shared Function f_dtt_combinarTablas(ByVal p_dts As DataSet) As DataTable
        Dim dt As New DataTable
        For Each tbl As DataTable In p_dts.Tables
            dt.Merge(tbl, True)
        Next
        Return dt
    End Function


End Class
End Namespace
