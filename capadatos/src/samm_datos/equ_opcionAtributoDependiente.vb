Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data


Namespace capadatos.samm_datos
''' <summary>
''' Options of a list attribute that depend on an option of another attribute: choosing the option
''' (by its code) offers its dependent options for the attributes of the call of an equipment.
''' </summary>
<Serializable()>
Public Class equ_opcionAtributoDependiente

    Public Shared Function f_dtt_opcionesAtributoDepentientes(ByVal p_int_idEquipo As Integer, ByVal p_str_codOpcionAtributo As String) As DataTable
        Dim l_dst_data As New DataSet
        Dim l_cmd_comando As DbCommand
        Dim l_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
        l_cmd_comando = l_db.GetSqlStringCommand("_asb_opcionesAtributoDependientes")
        l_cmd_comando.CommandType = CommandType.StoredProcedure
        l_db.AddInParameter(l_cmd_comando, "@p_idEquipo", DbType.Int32, p_int_idEquipo)
        l_db.AddInParameter(l_cmd_comando, "@p_codOpcionAtributo", DbType.String, p_str_codOpcionAtributo)
        Try
            l_dst_data = l_db.ExecuteDataSet(l_cmd_comando)
            Return l_dst_data.Tables(0)
        Catch mi_excepcion As Exception
            Throw New Exception("f_dtt_opcionesAtributoDepentientes : " + mi_excepcion.Message)
        End Try
    End Function

End Class
End Namespace
