Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Namespace capadatos

    ''' <summary>
    ''' Conexion a la base de datos SQL Server del sistema.
    ''' La cadena de conexion se lee del web.config (connectionStrings, entrada "SAMM").
    ''' </summary>
    Public Class conexion

        Public Const c_str_nombreCadena As String = "SAMM"

        ''' <summary>
        ''' Incluye la cadena de conexion de web.config
        ''' </summary>
        Public Function f_str_cadenaConexion() As String
            Return ConfigurationManager.ConnectionStrings(c_str_nombreCadena).ConnectionString
        End Function

        ''' <summary>
        ''' Creacion de la BD desde la conexion existente en la clase conexion
        ''' </summary>
        Public Shared Function CrearBaseDatos(ByVal p_str_cadenaConexion As String) As Database
            Return New SqlDatabase(p_str_cadenaConexion)
        End Function

    End Class

End Namespace
