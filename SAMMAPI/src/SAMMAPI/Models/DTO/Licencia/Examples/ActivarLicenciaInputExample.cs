/*
 * Supplies the Swashbuckle sample body for license activation: an ActivarLicenciaRequest with the
 * previous serial, the new serial and a swl value, all as literal text.
 */
using Swashbuckle.Examples;
using SAMMAPI.Models.Request;

namespace SAMMAPI.Models.DTO.Licencia.Examples
{
    public class ActivarLicenciaInputExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new ActivarLicenciaRequest
            {
                SerialAnterior = "0000-0000-0000-0000-0000",
                Serial = "AAAA-BB-CCCC-DDDD",
                swl = "SWL_GENERADO_PARA_LA_LICENCIA"
            };
        }
    }
}
