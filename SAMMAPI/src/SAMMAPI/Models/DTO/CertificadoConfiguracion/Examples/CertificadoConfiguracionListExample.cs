/*
 * Gives Swagger a sample list of configurations as a bare List<CertificadoConfiguracionDTO> with
 * no wrapper, holding two records.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.CertificadoConfiguracion.Examples
{
    public class CertificadoConfiguracionListExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new System.Collections.Generic.List<CertificadoConfiguracionDTO>
            {
                new CertificadoConfiguracionDTO
                {
                    // The two items pair id 18 with certificate 11 and object 2501, and id 19 with
                    // certificate 12 and object 2502. Both use the same tabla, equ_equipo.
                    id = 18,
                    certificadoConfiguracion = "Configuracion motor industrial",
                    certificadoConfiguracion_codigo = "CMI-001",
                    id_certificado = 11,
                    tabla = "equ_equipo",
                    idObjeto = 2501
                },
                new CertificadoConfiguracionDTO
                {
                    id = 19,
                    certificadoConfiguracion = "Configuracion transformador",
                    certificadoConfiguracion_codigo = "CTR-002",
                    id_certificado = 12,
                    tabla = "equ_equipo",
                    idObjeto = 2502
                }
            };
        }
    }
}
