/*
 * Declares a parameterless text query, a request-text operation and a listing that returns a
 * JArray.
 */
using Newtonsoft.Json.Linq;

namespace Controllers.Servicios.Servicio
{
    public interface IServicio
    {
        string f_str_obtenerChecklistInicio();
        string f_str_guardarChecklistInicio(string p_str_request);

        JArray f_jar_obtenerChecklists();
    }
}
