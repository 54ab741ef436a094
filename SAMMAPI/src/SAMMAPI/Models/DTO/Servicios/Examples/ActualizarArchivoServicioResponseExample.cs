/*
 * Supplies the Swashbuckle sample reply for a file update: a successful BaseResponse whose
 * descripcion echoes the id_ot and id_reporte of the request sample, with id 1000.
 */
using Models.Miscelanea;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Servicios.Examples
{
    public class ActualizarArchivoServicioResponseExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new BaseResponse()
            {
                respuesta = enu_tipoRespuestaWS.exitoso,
                codigo = null,
                descripcion = "id_ot:157460 id_reporte:9917",
                id = 1000
            };
        }
    }
}
