' Runs a stored procedure that returns equipment rows filtered by rental state, a return date, an
' equipment string and an eid, and hands back the first result table. The function is Shared and
' builds a fresh Database from the connection string on every call, so it needs no instance of the
' class and keeps no state between calls.
Imports capadatos
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Reflection 'libreria para leer los métodos y propiedades

Namespace capadatos.samm_datos
<Serializable()>
Partial Class equ_detalleAlquiler

#Region "Funciones"

    'toma los equipos deacuerdo a su estado de alquiler
    Public Shared Function f_dtt_equipoEstadoAlquiler(ByVal p_int_estadoAlquiler As Integer, ByVal p_dat_fechaDevolucion As Date, ByVal p_str_equipos As String, ByVal p_str_eid As String) As DataTable

        Dim L_dts_base As New DataSet
        Dim L_dtt_retorno As DataTable
        Dim L_str_cadenaConexion As String
        Dim L_db_baseDatos As Database
        Dim L_cmm_comando As DbCommand


        ' A new connection-string reader and Database are created per call rather than reusing the
        ' instance field m_db, which is why this method can be Shared.
        L_str_cadenaConexion = New conexion().f_str_cadenaConexion

        L_db_baseDatos = conexion.CrearBaseDatos(L_str_cadenaConexion)

        L_cmm_comando = L_db_baseDatos.GetSqlStringCommand("_obtenerEquiposEstadoAlquiler")

        L_cmm_comando.CommandType = CommandType.StoredProcedure
        ' The Integer state is sent as DbType.Int16, so the value passed must fit that narrower
        ' range.
        L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_estadoAlquiler", DbType.Int16, p_int_estadoAlquiler)
        ' Sent as DbType.Date, so only the date part of p_dat_fechaDevolucion reaches the
        ' procedure.
        L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_fechaDevolucion", DbType.Date, p_dat_fechaDevolucion)
        L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_equipos", DbType.String, p_str_equipos)
        L_db_baseDatos.AddInParameter(L_cmm_comando, "@p_eid", DbType.String, p_str_eid)

        Try
            L_dts_base = L_db_baseDatos.ExecuteDataSet(L_cmm_comando)
            ' Only the first table of the DataSet is returned; any further result sets the
            ' procedure produces are ignored.
            L_dtt_retorno = L_dts_base.Tables(0)
            Return L_dtt_retorno
        Catch ex As Exception
            ' Only the message text is carried over, prefixed with the function name; the original
            ' exception is not attached as an inner exception.
            Throw New Exception("f_dtt_equipoEstadoAlquiler: " & ex.Message)
        End Try

    End Function


#End Region

End Class
End Namespace
