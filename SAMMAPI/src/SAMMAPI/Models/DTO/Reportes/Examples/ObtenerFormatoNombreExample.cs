/*
 * Supplies Swagger with the reply sample for the format-name lookup: the same envelope as the
 * other report samples, with a single string as Data.
 */
using System.Net;
using samcore;
using SAMMAPI.Models.ReportService;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Reportes.Examples
{
    /// <summary>Swagger sample of the name a format gives an object's report.</summary>
    public class ObtenerFormatoNombreExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // Data is the finished name text, not a code or a path.
            return new ReportServiceBaseReponseWithData<string>
            {
                Status = HttpStatusCode.OK.ToString(),
                StatusCode = (int)HttpStatusCode.OK,
                Message = respuesta.exitoso.ToString(),
                Data = "Orden de trabajo OT-42"
            };
        }
    }
}
