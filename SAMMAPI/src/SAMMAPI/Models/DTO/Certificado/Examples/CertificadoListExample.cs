/*
 * Gives Swagger a sample list of certificates as a bare List<CertificadoDTO>, not the
 * equ_certificado wrapper that the create and update examples use, holding two records that differ
 * in code, component, unit and validity days.
 */
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Certificado.Examples
{
    public class CertificadoListExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // Both items leave id null. Their codes are CCE-001 and CTD-002, and their dias values
            // are 30 and 45, so the sample shows records with different periods.
            return new System.Collections.Generic.List<CertificadoDTO>
            {
                new CertificadoDTO
                {
                    // The alcance, estandaresAplicables and observaciones texts are shorter than
                    // in the create and info examples, so the list sample is not a copy of them.
                    certificado = "Certificado de conformidad eléctrica",
                    certificado_codigo = "CCE-001",
                    componente = "Motor eléctrico",
                    unidad = "Voltios",
                    categoria = "IV",
                    alcance = "Certificación aplicable a motores de corriente alterna para uso industrial.",
                    dias = 30,
                    estandaresAplicables = "IEC 60034-1, ISO 9001:2015",
                    observaciones = "Se requiere prueba de aislamiento antes de emisión."
                },
                new CertificadoDTO
                {
                    certificado = "Certificado de transformadores de distribución",
                    certificado_codigo = "CTD-002",
                    componente = "Transformador de distribución",
                    unidad = "kVA",
                    categoria = "IV",
                    alcance = "Aplicable a transformadores de potencia hasta 2500 kVA para redes de distribución.",
                    dias = 45,
                    estandaresAplicables = "IEC 60076-1, NTC 740",
                    observaciones = "Incluir reporte de ensayos de temperatura."
                }
            };
        }
    }
}
