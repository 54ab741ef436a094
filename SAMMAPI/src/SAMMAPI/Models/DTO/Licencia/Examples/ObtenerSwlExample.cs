/*
 * Supplies the Swashbuckle sample reply for fetching a swl: a successful BaseResponse carrying a
 * key-like code in codigo and the swl text in descripcion, both literal.
 */
using Models.Miscelanea;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Licencia.Examples
{
    public class ObtenerSwlExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new BaseResponse()
            {
                respuesta = enu_tipoRespuestaWS.exitoso,
                codigo = "DEMO_KEY01",
                descripcion = "SWL_CIFRADO_DE_EJEMPLO",
                id = 0
            };
        }
    }
}
