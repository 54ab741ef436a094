Namespace capadatos.samm_datos

    ''' <summary>
    ''' Datos de la aplicación: la versión de la capa de datos (capadatos.dll).
    ''' </summary>
    Public Class Aplication

        ''' <summary>
        ''' Versión del ensamblado de la capa de datos, por ejemplo "1.0.0.0".
        ''' </summary>
        Public Shared Function f_str_version() As String
            Return GetType(Aplication).Assembly.GetName().Version.ToString()
        End Function

    End Class

End Namespace
