Imports System.Configuration
Imports System.Data.SqlClient
Imports capadatos.samm_datos
Imports Xunit

''' <summary>
''' Un parámetro con valores de tabla (typ_keyValue) por la capa de datos: el sustituto lo pasa al
''' procedimiento como un arreglo JSON de filas.
''' </summary>
Public Class rep_campoReporteTests

    <Fact>
    Public Sub Las_dependencias_filtran_los_valores_de_un_campo()
        ' The random name isolates this run's rows from other data in ter_sucursal.
        Dim clave As String = "tvp" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using cnx As New SqlConnection(ConfigurationManager.ConnectionStrings("SAMM").ConnectionString)
            ' Two branches share the same name but differ in code and id_tercero: A with 53, B
            ' with 54.
            Dim cmd As New SqlCommand("INSERT INTO ter_sucursal (eid, sucursal, sucursal_codigo, id_tercero) VALUES ('01', @p0, 'A', 53), ('01', @p0, 'B', 54)", cnx)
            cmd.Parameters.AddWithValue("@p0", clave)
            cnx.Open()
            cmd.ExecuteNonQuery()
        End Using
        ' The Key and Value columns give the table the row shape of typ_keyValue.
        Dim dependencias As New DataTable
        dependencias.Columns.Add("Key", GetType(String))
        dependencias.Columns.Add("Value", GetType(String))
        dependencias.Rows.Add("id_tercero", "53")
        Dim total As Integer

        ' The dependency id_tercero = 53 matches only branch A, so total is 1 and the first Code
        ' is "A".
        Dim filas As DataTable = rep_campoReporte.f_obj_consultarCampoReporteValores("ter_sucursal", clave, 20, dependencias, total, 1, "01")
        Assert.Equal(1, total)
        Assert.Equal("A", filas.Rows(0)("Code"))

        ' With Nothing as the dependencies, both branches with the name match, so total becomes 2.
        rep_campoReporte.f_obj_consultarCampoReporteValores("ter_sucursal", clave, 20, Nothing, total, 1, "01")
        Assert.Equal(2, total)
    End Sub

End Class
