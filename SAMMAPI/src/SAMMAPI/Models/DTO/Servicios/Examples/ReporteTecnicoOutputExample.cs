/*
 * Supplies the Swashbuckle sample reply after saving a technical report: a successful BaseResponse
 * with id 1000, a codigo that repeats that number after a rep- prefix, and an empty descripcion.
 */
using Models.Miscelanea;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Servicios.Examples
{
    public class ReporteTecnicoOutputExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new BaseResponse()
            {
                respuesta = enu_tipoRespuestaWS.exitoso,
                codigo = "rep-1000",
                descripcion = string.Empty,
                id = 1000
            };
        }
    }
}
