Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data


Namespace capadatos.samm_datos
''' <summary>
''' Departments a service request is addressed to (departamentoSolicitud, with its code); a call's extension is such a code.
''' </summary>
<Serializable()>
Public Class ort_departamentoSolicitud

    Public Shared Function f_dttort_departamentoSolicitudes(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_dst_data As New DataSet
        Dim l_cmd_comando As DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_cmd_comando = l_db.GetSqlStringCommand("sel_ort_departamentoSolicitudes")
        Else
            l_cmd_comando = l_db.GetSqlStringCommand("sel_ort_departamentoSolicitudes_m")
            l_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        ' Filter, order and field list are passed only when non-empty. With all three empty, the
        ' procedure receives at most @p_eid.
        If p_str_filtro <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_campos", DbType.String, p_str_campos)
        Try
            l_dst_data = l_db.ExecuteDataSet(l_cmd_comando)
            ' The table is renamed because ExecuteDataSet gives it a generic name.
            l_dst_data.Tables(0).TableName = "ort_departamentoSolicitud"
            Return l_dst_data.Tables(0)
        Catch mi_excepcion As Exception
            ' The caller gets a new Exception whose message is prefixed with the method name.
            Throw New Exception("f_dttort_departamentoSolicitudes : " + mi_excepcion.Message)
        End Try
    End Function

End Class
End Namespace
