/*
 * Gives Swagger a sample single certificate value as a bare CertificadoValorDTO with id 7.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.CertificadoValor.Examples
{
    public class CertificadoValorInfoExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // Only this example fills certificado_archivo. fecha_fh is the current time cut to
            // whole seconds by the format-and-parse round trip.
            return new CertificadoValorDTO
            {
                id = 7,
                certificadoValor = "Valor motor industrial",
                certificadoValor_codigo = "VMI-001",
                id_certificadoConfiguracion = 18,
                fecha_fh = System.DateTime.Parse(System.DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss")),
                certificado_archivo = "wmi-001.cert"
            };
        }
    }
}
