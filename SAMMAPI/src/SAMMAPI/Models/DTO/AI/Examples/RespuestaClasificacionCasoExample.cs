/*
 * Builds the Swagger sample reply for case classification: a confirmation message plus one
 * AnalisisClasificacionCasoDTO with priority, reasoning, assignee id 123 and guidance, so clients
 * see every field of the nested analysis filled in.
 */
using Swashbuckle.Examples;
using System.Web;

namespace SAMMAPI.Models.DTO.AI.Examples
{
    public class RespuestaClasificacionCasoExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new RespuestaClasificacionCasoDTO
            {
                Respuesta = "Clasificacion de caso ejecutada correctamente.",
                Analisis = new AnalisisClasificacionCasoDTO
                {
                    Prioridad = "Alta",
                    Razonamiento = "La solicitud afecta una funcionalidad critica del negocio y requiere atencion prioritaria para evitar interrupciones operativas.",
                    IdAsignado = 123,
                    UsuarioAsignado = "John.Doe",
                    Orientacion = "Revisar el modulo relacionado, validar el impacto en usuarios activos y priorizar la correccion del flujo afectado."
                }
            };
        }
    }
}
