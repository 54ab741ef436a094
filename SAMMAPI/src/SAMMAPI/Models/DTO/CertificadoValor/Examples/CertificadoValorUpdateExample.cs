/*
 * Supplies a Swashbuckle example body for updating certificate values: the create example's
 * wrapper and fields, plus id = 7.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.CertificadoValor.Examples
{
    public class CertificadoValorUpdateExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new CertificadoValorListDTO
            {
                equ_certificadoValor = new System.Collections.Generic.List<CertificadoValorDTO>
                {
                    new CertificadoValorDTO
                    {
                        // certificado_archivo is left unset here, as in the create example, so
                        // only the info example shows it filled.
                        id = 7,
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
