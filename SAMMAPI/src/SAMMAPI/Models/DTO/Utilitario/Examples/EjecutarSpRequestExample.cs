/*
 * Supplies a Swagger request example for running a stored procedure by name, with its arguments
 * given as key/value pairs.
 */
using Newtonsoft.Json;
using SAMMAPI.Models.Request;
using Swashbuckle.Examples;
using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Utilitario.Examples
{
    public class EjecutarSpRequestExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new EjecutarSpRequest
            {
                nombreSp = "mob_consultarEquipos",
                parametros = new List<ParametroSpRequest>
                {
                    new ParametroSpRequest
                    {
                        // The numeric id is still sent as a string, because every valor is typed
                        // string.
                        clave = "p_id",
                        valor = "5"
                    },
                    new ParametroSpRequest
                    {
                        clave = "p_estado",
                        valor = "A"
                    }
                }
            };
        }
    }
}
