/*
 * Supplies Swashbuckle with a hand-built JSON sample of a work order's checklist attributes, made
 * in memory, so the Swagger page shows the reply's shape.
 */
using Newtonsoft.Json.Linq;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Documentos.Examples
{
    /// <summary>Swagger sample of a work order's checklist: one item of each kind, a list item with its options.</summary>
    public class AtributoExample : IExamplesProvider
    {
        /// <summary>
        /// Returns a JArray rather than a typed DTO, so the sample is serialized exactly as
        /// written, key for key.
        /// </summary>
        public object GetExamples()
        {
            // Both items share id_lista 3 and lista, so attributes of one list repeat that list's
            // data; only the item with tipo 9 carries opciones, each with id and opcionAtributo.
            return new JArray
            {
                new JObject
                {
                    { "id", 12 }, { "atributo", "Voltaje de entrada" }, { "atributo_codigo", "VOLT_IN" }, { "tipo", 2 },
                    { "orden", 1 }, { "esObligatorio", true }, { "id_lista", 3 }, { "lista", "Revisión eléctrica" }
                },
                new JObject
                {
                    { "id", 13 }, { "atributo", "Estado del cableado" }, { "atributo_codigo", "CABLE" }, { "tipo", 9 },
                    { "orden", 2 }, { "esObligatorio", false }, { "id_lista", 3 }, { "lista", "Revisión eléctrica" },
                    { "opciones", new JArray { new JObject { { "id", 1 }, { "opcionAtributo", "Bueno" } }, new JObject { { "id", 2 }, { "opcionAtributo", "Malo" } } } }
                }
            };
        }
    }
}
