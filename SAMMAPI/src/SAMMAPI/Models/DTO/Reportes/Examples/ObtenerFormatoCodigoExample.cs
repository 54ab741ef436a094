/*
 * Supplies Swagger with the reply sample for the format-code lookup: the report-service envelope
 * whose Data is a plain list of format codes.
 */
using System.Collections.Generic;
using System.Net;
using samcore;
using SAMMAPI.Models.ReportService;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Reportes.Examples
{
    /// <summary>Swagger sample of the format codes of a screen code.</summary>
    public class ObtenerFormatoCodigoExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // Status reads "OK", StatusCode 200 and Message "exitoso", each enum written as its
            // name.
            return new ReportServiceBaseReponseWithData<List<string>>
            {
                Status = HttpStatusCode.OK.ToString(),
                StatusCode = (int)HttpStatusCode.OK,
                Message = respuesta.exitoso.ToString(),
                Data = new List<string> { "FORMATO_OT", "FORMATO_OT_RESUMIDO" }
            };
        }
    }
}
