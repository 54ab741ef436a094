/*
 * Builds a fixed sample search request for Swashbuckle's example support, freshly on each call;
 * only the two issue-date bounds depend on the clock.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.CertificadoValor.Examples
{
    /// <summary>
    /// Search example mixes two origins, one with a related table and one with none, plus a
    /// thirty-day issue-date window and paging.
    /// </summary>
    public class CertificadoValorConsultaExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // Both date bounds are DateTime.Now written to whole seconds and parsed back, which
            // drops the fraction: at 10:15:30.750 the window runs from 10:15:30 thirty days
            // earlier to 10:15:30 today.
            return new CertificadoValorConsultaDTO
            {
                tablas = new System.Collections.Generic.List<CertificadoValorConsultaTablaDTO>
                {
                    new CertificadoValorConsultaTablaDTO
                    {
                        // This origin names equ_equipo as a related table, and equ_equipo is also
                        // the second origin, whose list is empty rather than null.
                        origen = "ter_sucursal",
                        idsOrigen = new System.Collections.Generic.List<int> { 1, 2 },
                        foraneas = new System.Collections.Generic.List<string> { "equ_equipo" }
                    },
                    new CertificadoValorConsultaTablaDTO
                    {
                        origen = "equ_equipo",
                        idsOrigen = new System.Collections.Generic.List<int> { 4, 5 },
                        foraneas = new System.Collections.Generic.List<string>()
                    }
                },
                fechaEmisionDesde = System.DateTime.Parse(System.DateTime.Now.AddDays(-30).ToString("yyyy-MM-ddTHH:mm:ss")),
                fechaEmisionHasta = System.DateTime.Parse(System.DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss")),
                certificado = "motor",
                estadoCertificado = CertificadoValorEstadoConstantes.Vigente,
                pagina = 1,
                tamanoPagina = 20
            };
        }
    }
}
