/*
 * Supplies the Swashbuckle sample reply for a database update: a successful BaseResponse whose
 * codigo is "C" followed by the result of samm_datos.Aplication.f_str_version, evaluated each time
 * GetExamples runs.
 */
using Models.Miscelanea;
using Swashbuckle.Examples;
using capadatos;

namespace SAMMAPI.Models.DTO.Licencia.Examples
{
    public class ActualizarBDExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new BaseResponse()
            {
                respuesta = enu_tipoRespuestaWS.exitoso,
                codigo = "C" + capadatos.samm_datos.Aplication.f_str_version(),
                descripcion = "Actualización exitosa"
            };
        }
    }
}
