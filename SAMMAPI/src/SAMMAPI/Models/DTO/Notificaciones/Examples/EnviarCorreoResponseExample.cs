/*
 * Builds the sample EnviarCorreoRequest shown by Swashbuckle. It sets a subject, body text, one
 * recipient, an empty Bcc list, a reply-to address and one file attachment. It also sets
 * IdEnvioCorreo, IdRegistroEnvio and an IdentificadorArchivos string in GUID form.
 */
using System.Collections.Generic;
using SAMMAPI.Models.Request;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Notificaciones.Examples
{
    public class EnviarCorreoResponseExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new EnviarCorreoRequest
            {
                Asunto = "Reporte Tecnico Tradicional",
                Cuerpo = "PGh0bWwgeG1sbnM9Imh0dHA6Ly9",
                Receptores = new List<string>{ "usuario1@correo.example" },
                Bcc = new List<string> { },
                ResponderA = "usuario2@correo.example",
                Archivos = new List<ArchivoCorreoRequest>
                {
                    new ArchivoCorreoRequest{ 
                        // Each ArchivoCorreoRequest pairs a file name with its content as base64
                        // text.
                        Nombre = "informe PRUEBAOT-E 755 0.pdf",
                        Base64 = "JVBERi0xLjMlDQoxICAwIG9iaiBbL1B"
                    }
                },
                IdEnvioCorreo = 38,
                IdRegistroEnvio = 100,
                IdentificadorArchivos = "8c51cf8b-f6b3-40e4-926c-38ecfb3e6fb4"
            };
        }
    }
}
