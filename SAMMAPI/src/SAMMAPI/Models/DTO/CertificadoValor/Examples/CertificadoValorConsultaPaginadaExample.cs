/*
 * Builds one sample paged search result for Swashbuckle's example support, with fixed paging
 * totals and a single equ_equipo row whose two dates are read from the clock on each call.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.CertificadoValor.Examples
{
    /// <summary>
    /// Paged response example: one item shown, but totalRegistros says 2, so the counts are not
    /// derived from the datos list here.
    /// </summary>
    public class CertificadoValorConsultaPaginadaExample : IExamplesProvider
    {
        /// <summary>
        /// totalPaginas of 1 agrees with totalRegistros of 2 at tamanoPagina 20, since two records
        /// fit on one page of twenty.
        /// </summary>
        public object GetExamples()
        {
            // fechaCertificado and fechaVencimiento fall thirty days ago and now, cut to whole
            // seconds by the format-and-parse round trip, while diasFaltantes is a fixed 210 that
            // is not worked out from them.
            return new CertificadoValorConsultaPaginadaDTO
            {
                pagina = 1,
                tamanoPagina = 20,
                totalRegistros = 2,
                totalPaginas = 1,
                datos = new System.Collections.Generic.List<CertificadoValorConsultaItemDTO>
                {
                    new CertificadoValorConsultaItemDTO
                    {
                        // id and id_certificadoValor hold the same value in this sample row.
                        id = 101,
                        id_certificadoValor = 101,
                        id_certificadoConfiguracion = 18,
                        id_certificado = 7,
                        id_archivo = 5001,
                        idObjeto = 22,
                        tabla = "equ_equipo",
                        certificado = "Certificado motor",
                        objeto = "Compresor principal",
                        unidad = "Planta Norte",
                        categoria = "industrial",
                        alcance = "Certificacion de motor electrico y componentes asociados",
                        fechaCertificado = System.DateTime.Parse(System.DateTime.Now.AddDays(-30).ToString("yyyy-MM-ddTHH:mm:ss")),
                        fechaVencimiento = System.DateTime.Parse(System.DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss")),
                        diasFaltantes = 210,
                        estadoCertificado = CertificadoValorEstadoConstantes.Vigente
                    }
                }
            };
        }
    }
}
