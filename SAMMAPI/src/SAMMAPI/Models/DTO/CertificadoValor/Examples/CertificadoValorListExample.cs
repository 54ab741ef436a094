/*
 * Provides the Swagger sample for a list of certificate values: two entries, each linked to a
 * configuration id and a certificate file name.
 */
using SAMMAPI.Models.DTO.CertificadoValor;
using Swashbuckle.Examples;
using System;
using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.CertificadoValor.Examples
{
    /// <summary>
    /// Ejemplo para la lista de CertificadoValor.
    /// </summary>
    public class CertificadoValorListExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // Both dates are taken when the example is generated; the second is round-tripped
            // through a seconds-precision string, so it drops the fractional seconds the first
            // keeps.
            return new List<CertificadoValorDTO>()
            {
                new CertificadoValorDTO { 
                    id = 7,
                    certificadoValor = "Valor motor industrial",
                    certificadoValor_codigo = "VMI-001",
                    id_certificadoConfiguracion = 18,
                    fecha_fh = DateTime.Now, 
                    certificado_archivo = "wmi-001.cert" },
                new CertificadoValorDTO { 
                    id = 8,
                    certificadoValor = "Valor transformador",
                    certificadoValor_codigo = "VTR-002",
                    id_certificadoConfiguracion = 19,
                    fecha_fh = DateTime.Parse(DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss")), 
                    certificado_archivo = "wmi-002.cert" }                
            };
        }
    }
}
