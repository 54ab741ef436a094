Imports System.Data.Common
Namespace capadatos.samm_datos
''' <summary>
''' Metadatos de las columnas de una tabla del sistema (tabla, columna, tipo, requerido,
''' ordenGrilla), leídos con sel_columnas.
''' </summary>
Public Class columnas

    Public Shared Function f_dtt_columnas(ByVal p_str_tabla As String) As DataTable
        Dim ds As New DataSet
        Dim db As Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion)
        Dim dbcmd As DbCommand = db.GetSqlStringCommand("sel_columnas")
        dbcmd.CommandType = CommandType.StoredProcedure
        db.AddInParameter(dbcmd, "@p_tabla", DbType.String, p_str_tabla)
        Try
            ds = db.ExecuteDataSet(dbcmd)
            ds.Tables(0).TableName = "columnas"
            Return ds.Tables(0)
        Catch ex As Exception
            Throw New Exception("f_dtt_columnas : " + ex.Message)
        End Try
    End Function
End Class
End Namespace
