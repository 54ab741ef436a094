Imports capadatos.samm_datos
Imports Xunit

''' <summary>
''' La capa de datos contra la base (sustituto de SQL Server en 127.0.0.1), como la usa el programa.
''' </summary>
Public Class gen_configTests

    ''' <summary>
    ''' Uses a random key so repeated runs never share a config row. The test then reads the row
    ''' back by id, updates it and filters on the key.
    ''' </summary>
    <Fact>
    Public Sub Inserta_lee_actualiza_y_filtra_un_registro()
        Dim clave As String = "prueba_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim nuevo As New gen_config(1)
        nuevo.a_str_config = clave
        nuevo.a_str_modulo = "pruebas"
        nuevo.a_str_valor = "uno"
        ' An empty string means success, and the insert must leave the new id in a_int_id.
        Assert.Equal("", nuevo.f_strInsertar("uid", "01"))
        Assert.True(nuevo.a_int_id > 0)

        Dim leido As New gen_config(nuevo.a_int_id, 1)
        Assert.Equal("uno", leido.a_str_valor)
        leido.a_str_valor = "dos"
        Assert.Equal("", leido.f_strActualizar())

        ' The filter is passed as raw condition text. Exactly one row is expected because the key
        ' is unique to this run, and it must show the updated value.
        Dim filas As DataTable = gen_config.f_dttgen_configes("config='" & clave & "'", "", "id,valor", "01")
        Assert.Equal(1, filas.Rows.Count)
        Assert.Equal("dos", filas.Rows(0)("valor"))
    End Sub

    <Fact>
    Public Sub Un_procedimiento_inexistente_llega_como_texto_de_error()
        ' The failure comes back as returned text naming the procedure, not as an exception.
        Dim resultado As String = New gen_config(1).f_strInsertar_gen_config_aux("uid", "x", "y")
        Assert.Contains("ins_gen_config_aux", resultado)
    End Sub

End Class
