/*
 * Supplies a Swashbuckle example body for updating certificates: the same CertificadoListDTO
 * wrapper and field values as CertificadoCreateExample, but the one record carries an id.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Certificado.Examples
{
    public class CertificadoUpdateExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new CertificadoListDTO
            {
                equ_certificado = new System.Collections.Generic.List<CertificadoDTO>
                {
                    new CertificadoDTO
                    {
                        // id = 11 is the only difference from the create example, and the
                        // configuration examples use 11 as id_certificado, which ties those
                        // samples to this record.
                        id = 11,
                        certificado = "Certificado de conformidad eléctrica",
                        certificado_codigo = "CCE-001",
                        componente = "Motor eléctrico",
                        unidad = "Voltios",
                        categoria = "IV",
                        alcance = "Certificación aplicable a motores de corriente alterna para uso industrial en ambientes con temperatura entre -20°C y 60°C.",
                        dias = 30,
                        estandaresAplicables = "IEC 60034-1, ISO 9001:2015, NTC 1032",
                        observaciones = "Se requiere prueba de aislamiento antes de emisión del certificado."
                    }
                }
            };
        }
    }
}
