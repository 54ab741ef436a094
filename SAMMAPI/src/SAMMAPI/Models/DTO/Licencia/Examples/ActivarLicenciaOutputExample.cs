/*
 * Supplies the Swashbuckle sample reply for license activation: a BaseResponse marked exitoso,
 * with a null codigo, a completion message and id 0.
 */
using Models.Miscelanea;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Licencia.Examples
{
    public class ActivarLicenciaOutputExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new BaseResponse()
            {
                respuesta = enu_tipoRespuestaWS.exitoso,
                codigo = null,
                descripcion = "activación completa",
                id = 0
            };
        }
    }
}
