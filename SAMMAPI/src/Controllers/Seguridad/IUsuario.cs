/*
 * Declares parameterless accessors for eid, uid and an integer id, alongside request-text user
 * operations and JObject results for a CambiarClaveRequest and for permissions, either all of them
 * or one by code. LogRequestAttribute treats 0 from f_int_obtenerIdUsuario as no known user.
 */
using Newtonsoft.Json.Linq;
using SAMMAPI.Models.Request;

namespace Controllers.Seguridad
{
    internal interface IUsuario
    {
        //    LOGIN ****************************************************/
        string f_str_obtenerEid();
        string f_str_obtenerUid();
        //  USUARIO ****************************************************/
        int f_int_obtenerIdUsuario();
        string f_str_crearUsuario(string p_str_request);
        string f_str_actualizarUsuario(string p_str_request);
        JObject f_job_cambiarClave(CambiarClaveRequest request);
        JObject f_job_obtenerPermisos();
        JObject f_job_obtenerPermiso(string p_str_codigo);
    }
}
