/*
 * Builds the Swagger sample request for case classification: document id 123 and the instruction
 * message.
 */
using Swashbuckle.Examples;
using System.Web;

namespace SAMMAPI.Models.DTO.AI.Examples
{
    public class SolicitudClasificacionCasoExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new SolicitudClasificacionCasoDTO
            {
                IdDocumento = 123,
                Mensaje = "Por favor, clasifica este caso de solicitud y proporciona un análisis detallado."
            };
        }
    }
}
