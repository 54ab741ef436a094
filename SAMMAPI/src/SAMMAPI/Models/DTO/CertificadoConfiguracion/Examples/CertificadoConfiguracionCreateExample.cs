/*
 * Supplies a Swashbuckle example body for creating certificate configurations: one
 * CertificadoConfiguracionDTO inside the equ_certificadoConfiguracion list of the wrapper, with id
 * left null.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.CertificadoConfiguracion.Examples
{
    public class CertificadoConfiguracionCreateExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new CertificadoConfiguracionListDTO
            {
                equ_certificadoConfiguracion = new System.Collections.Generic.List<CertificadoConfiguracionDTO>
                {
                    new CertificadoConfiguracionDTO
                    {
                        // id_certificado = 11 matches the id in CertificadoUpdateExample, and
                        // tabla with idObjeto name the row the configuration points to, here 2501
                        // in equ_equipo.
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
