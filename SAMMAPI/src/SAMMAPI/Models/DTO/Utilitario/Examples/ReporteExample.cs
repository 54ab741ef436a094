/*
 * Supplies Swagger with a sample report file: its name, the path where it was stored and a
 * shortened base64 body.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Utilitario.Examples
{
    public class ReporteExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new ReporteDTO
            {
                nombre = "OT-1001.pdf",
                ubicacion = "archivos/temp/OT-1001.pdf",
                // Cut short.
                base64 = "JVBERi0xLjQKJ"
            };
        }
    }
}
