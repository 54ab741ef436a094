/*
 * Gives Swagger a matching pair of samples for the field-value search: the filter a client sends
 * and the envelope of rows that comes back.
 */
using System.Collections.Generic;
using System.Net;
using samcore;
using samcore.Modelos.ReportService;
using SAMMAPI.Models.ReportService;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Reportes.Examples
{
    /// <summary>Swagger sample of a search of the branches of a third party by keyword.</summary>
    public class ObtenerCampoReporteValoresRequestExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // Code names what is searched, Keyword the text matched and MaxRecords the row cap;
            // the one DependencyDTO narrows the search to third party 53.
            return new SearchFilterDTO
            {
                Code = "ter_sucursal",
                Keyword = "norte",
                MaxRecords = 20,
                Dependencies = new List<DependencyDTO> { new DependencyDTO { Code = "id_tercero", Value = "53" } }
            };
        }
    }

    /// <summary>Swagger sample of the rows found by that search.</summary>
    public class ObtenerCampoReporteValoresResponseExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // Status and StatusCode come from the same HttpStatusCode ("OK" and 200) and Message
            // is the samcore success value as text, so the three fields agree; TotalRecords 1
            // matches the single record.
            return new ReportServiceBaseReponseWithData<SearchResultDTO<ResourceDTO>>
            {
                Status = HttpStatusCode.OK.ToString(),
                StatusCode = (int)HttpStatusCode.OK,
                Message = respuesta.exitoso.ToString(),
                Data = new SearchResultDTO<ResourceDTO>
                {
                    TotalRecords = 1,
                    Records = new List<ResourceDTO> { new ResourceDTO { Id = 7, Resource = "Sede Norte", Code = "SN" } }
                }
            };
        }
    }
}
