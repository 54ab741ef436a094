/*
 * Gives Swagger a sample for a service-tray response: a hand-built JObject for one scheduled
 * service, returned inside a JArray so the example is a one-element array.
 */
using Newtonsoft.Json.Linq;
using Swashbuckle.Examples;
using System.Web;

namespace SAMMAPI.Models.DTO.Documentos.Examples
{
    public class BandejaServiciosExample : IExamplesProvider
    {
        /// <summary>
        /// The object is built with JObject instead of a DTO, so its keys keep their mixed casing.
        /// ConHorometro and reporteTerminado are JSON booleans, while editarActividades,
        /// pedirCronometro and firmaObligatoria are the strings "true" or "false". Ubicacion is one
        /// string of newline-separated label: value pairs, some of them left blank.
        /// </summary>
        public object GetExamples()
        {
            // Construir JSON manual para reflejar la estructura solicitada
            JObject obj = new JObject
            {
                { "id_programacion", 52034 },
                { "id_ot", 4383 },
                { "NumOT", "OT-E-708" },
                { "Ubicacion", "Código: \nTipo de Servicio: Diagnóstico\nCliente: cliente 53\nSede: Sede Ejemplo Norte\nContacto: Ana Gómez\nCargo: \nDirección: Cll 10 20-30\nTeléfono: 5550100\nMotivo servicio: \n" },
                { "Equipo", "" },
                { "ConHorometro", false },
                { "FechaHorometro", "1900-01-01T00:00:00" },
                { "ValorHorometro", "" },
                { "HoraInicio", "2021-06-07T08:00:00" },
                { "HoraFin", "2021-06-07T11:00:00" },
                { "comentario", "" },
                { "img", "" },
                { "id_subtipoDocumento", 2 },
                { "editarActividades", "true" },
                { "pedirCronometro", "false" },
                { "firmaObligatoria", "false" },
                { "additionalReportsCode", "doc_documento_ot" },
                { "reporteTerminado", false },
                { "autoguardado", new JObject() }
            };
            // autoguardado is an empty object. Wrapping obj in a JArray makes the sample an array
            // holding this single element.
            return new JArray { obj };
        }
    }
}
