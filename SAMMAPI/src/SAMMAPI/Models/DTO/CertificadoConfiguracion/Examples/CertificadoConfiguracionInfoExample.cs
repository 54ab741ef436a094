/*
 * Gives Swagger a sample single configuration as a bare CertificadoConfiguracionDTO with id 18,
 * the same id the update and value examples use.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.CertificadoConfiguracion.Examples
{
    public class CertificadoConfiguracionInfoExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new CertificadoConfiguracionDTO
            {
                id = 18,
                certificadoConfiguracion = "Configuracion motor industrial",
                certificadoConfiguracion_codigo = "CMI-001",
                id_certificado = 11,
                tabla = "equ_equipo",
                idObjeto = 2501
            };
        }
    }
}
