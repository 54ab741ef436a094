/*
 * Supplies a Swashbuckle example body for updating configurations: the create example's wrapper
 * and values, plus an id on the record.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.CertificadoConfiguracion.Examples
{
    public class CertificadoConfiguracionUpdateExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new CertificadoConfiguracionListDTO
            {
                equ_certificadoConfiguracion = new System.Collections.Generic.List<CertificadoConfiguracionDTO>
                {
                    new CertificadoConfiguracionDTO
                    {
                        // id = 18 matches the info and list examples and the
                        // id_certificadoConfiguracion used by the value examples.
                        id = 18,
                        certificadoConfiguracion = "Configuracion motor industrial",
                        certificadoConfiguracion_codigo = "CMI-001",
                        id_certificado = 11,
                        tabla = "equ_equipo",
                        idObjeto = 2501
                    }
                }
            };
        }
    }
}
