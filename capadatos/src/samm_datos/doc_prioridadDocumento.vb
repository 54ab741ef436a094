Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data


Namespace capadatos.samm_datos
''' <summary>
''' Priorities of the documents of one document type (prioridadDocumento, with its code, e.g. ALTA).
''' </summary>
<Serializable()>
Public Class doc_prioridadDocumento

    Public Shared Function f_dttdoc_prioridadDocumentos(ByVal p_str_filtro As String, ByVal p_str_orden As String, ByVal p_str_campos As String, ByVal p_str_eid As String) As DataTable
        Dim l_dst_data As New DataSet
        Dim l_cmd_comando As DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        If p_str_eid = "" Then
            l_cmd_comando = l_db.GetSqlStringCommand("sel_doc_prioridadDocumentos")
        Else
            l_cmd_comando = l_db.GetSqlStringCommand("sel_doc_prioridadDocumentos_m")
            l_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        End If
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        ' An empty filter, order or field list adds no parameter at all, so the call carries only
        ' the parameters that were given.
        If p_str_filtro <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_filtro", DbType.String, p_str_filtro)
        If p_str_orden <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_orden", DbType.String, p_str_orden)
        If p_str_campos <> "" Then l_db.AddInParameter(l_cmd_comando, "@p_campos", DbType.String, p_str_campos)
        Try
            l_dst_data = l_db.ExecuteDataSet(l_cmd_comando)
            ' Only the first table of the result set is returned, renamed so callers can find it
            ' as doc_prioridadDocumento. Any failure comes back as a new Exception whose message
            ' is the function name plus the original message.
            l_dst_data.Tables(0).TableName = "doc_prioridadDocumento"
            Return l_dst_data.Tables(0)
        Catch mi_excepcion As Exception
            Throw New Exception("f_dttdoc_prioridadDocumentos : " + mi_excepcion.Message)
        End Try
    End Function

End Class
End Namespace
