' Reads audit data through stored procedures. Each call opens its own Database from the conexion
' connection string and returns the first result table, rethrowing any failure with a short
' prefix.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Data.Common

Namespace capadatos.samm_datos
    Public Class auditoria
        Public Shared Function f_dtt_datos_auditoria(ByVal p_str_tabla As String, ByVal p_filtro As String) As DataTable
            Dim l_dts_dato As New DataSet
            Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            Dim l_cmd_comando As DbCommand = l_db_db.GetSqlStringCommand("aud_" + p_str_tabla.Replace(".", "_"))
            l_cmd_comando.CommandType = CommandType.StoredProcedure
            l_db_db.AddInParameter(l_cmd_comando, "@p_filtro", DbType.String, p_filtro)
            Try
                l_dts_dato = l_db_db.ExecuteDataSet(l_cmd_comando)
                Return l_dts_dato.Tables(0)
            Catch ex As Exception
                Throw (New Exception(p_str_tabla + " - " + ex.Message))
            Finally
            End Try
        End Function
        ''' <summary>
        ''' Takes no parameters and returns the first table of aud_sesiones_activas.
        ''' </summary>
        Public Shared Function f_dtt_sesiones_activas() As DataTable
            Dim l_dts_dato As New DataSet
            Dim l_cmd_comando As DbCommand
            Dim l_db_db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
            l_cmd_comando = l_db_db.GetSqlStringCommand("aud_sesiones_activas")
            l_cmd_comando.CommandType = CommandType.StoredProcedure

            Try
                l_dts_dato = l_db_db.ExecuteDataSet(l_cmd_comando)
                Return l_dts_dato.Tables(0)
            Catch ex As Exception
                Throw (New Exception("error : " + ex.Message))
            End Try
        End Function
    End Class
End Namespace
