/*
 * Builds the Swagger request sample for the service-request endpoint as a typed
 * DocumentosSolicitudDTO whose records are free JObjects, so the keys shown are the ones a client
 * sends.
 */
using System.Collections.Generic;
using Newtonsoft.Json.Linq;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Documentos.Examples
{
    /// <summary>Swagger sample of a service request with one attribute.</summary>
    public class DocumentosSolicitudExample : IExamplesProvider
    {
        /// <summary>
        /// Builds a new object on every call, so changes made to one sample never reach another.
        /// </summary>
        public object GetExamples()
        {
            // The request record carries its external code, subtype code, client id and contact
            // data; the single attribute names no request, so it applies to every request in the
            // list, and its valor is sent as text.
            return new DocumentosSolicitudDTO
            {
                doc_documento_solicitud = new List<JObject>
                {
                    new JObject
                    {
                        { "documento_codigo", "EXT-1001" },
                        { "subtipoDocumento_codigo", "SOL" },
                        { "id_tercero_cliente", 53 },
                        { "solicitante", "Ana Gómez" },
                        { "telefono", "5550100" },
                        { "email", "ana@example.com" },
                        { "motivoServicio", "El equipo no enciende" }
                    }
                },
                atributos = new List<JObject>
                {
                    new JObject { { "atributo_codigo", "PT_DURACION" }, { "valor", "2" } }
                }
            };
        }
    }
}
