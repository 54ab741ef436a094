/*
 * Gives Swagger a sample single certificate: GetExamples returns one bare CertificadoDTO, not
 * wrapped in CertificadoListDTO, with the same field values as the create example.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Certificado.Examples
{
    public class CertificadoInfoExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // id is left null here as well, so the sample record carries no identifier.
            return new CertificadoDTO
            {
                certificado = "Certificado de conformidad eléctrica",
                certificado_codigo = "CCE-001",
                componente = "Motor eléctrico",
                unidad = "Voltios",
                categoria = "IV",
                alcance = "Certificación aplicable a motores de corriente alterna para uso industrial en ambientes con temperatura entre -20°C y 60°C.",
                dias = 30,
                estandaresAplicables = "IEC 60034-1, ISO 9001:2015, NTC 1032",
                observaciones = "Se requiere prueba de aislamiento antes de emisión del certificado."
            };
        }
    }
}
