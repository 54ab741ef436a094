/*
 * Supplies a Swashbuckle example body for creating certificate values: one CertificadoValorDTO
 * inside the equ_certificadoValor list, with no id and no certificado_archivo.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.CertificadoValor.Examples
{
    public class CertificadoValorCreateExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new CertificadoValorListDTO
            {
                equ_certificadoValor = new System.Collections.Generic.List<CertificadoValorDTO>
                {
                    new CertificadoValorDTO
                    {
                        // id_certificadoConfiguracion = 18 points at the configuration used in the
                        // configuration examples. fecha_fh formats the current local time to whole
                        // seconds and parses it back, which drops fractions of a second. The value
                        // changes on each call.
                        certificadoValor = "Valor motor industrial",
                        certificadoValor_codigo = "VMI-001",
                        id_certificadoConfiguracion = 18,
                        fecha_fh = System.DateTime.Parse(System.DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss"))
                    }
                }
            };
        }
    }
}
