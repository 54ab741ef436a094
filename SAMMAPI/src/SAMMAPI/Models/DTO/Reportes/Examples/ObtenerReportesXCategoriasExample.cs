/*
 * Supplies a sample response body for Swagger documentation through Swashbuckle's
 * IExamplesProvider. The sample is an OK status wrapper whose data holds one report category, with
 * one report and no child categories. Status text and numeric code are both taken from
 * HttpStatusCode.OK, so the two always agree.
 */
using samcore;
using SAMMAPI.Models.ReportService;
using Swashbuckle.Examples;
using System.Collections.Generic;
using System.Net;

namespace SAMMAPI.Models.DTO.Reportes.Examples
{
    public class ObtenerReportesXCategoriasExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new ReportServiceBaseReponseWithData<CategoriasReporteDTO>
            {
                Status = HttpStatusCode.OK.ToString(),
                StatusCode = (int)HttpStatusCode.OK,
                Message = respuesta.Datos_ok.ToString(),
                Data = new CategoriasReporteDTO
                {
                    Categorias = new List<CategoriaReporteDTO>
                    {
                        new CategoriaReporteDTO
                        {
                            // Categories nest through Hijos. The empty list below marks this
                            // category as a leaf, and the field still appears in the sample.
                            Id = 1,
                            Categoria = "Mantenimiento",
                            Reportes = new List<ReporteCategoriaDTO>
                            {
                                new ReporteCategoriaDTO
                                {
                                    // Orden sets the report's position within its category,
                                    // starting at 1 here.
                                    Id = 10,
                                    Reporte = "Reporte de mantenimiento",
                                    Orden = 1
                                }
                            },
                            Hijos = new List<CategoriaReporteDTO>()
                        }
                    }
                }
            };
        }
    }
}
