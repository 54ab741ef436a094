/*
 * Declares request-text operations: f_str_cambiarEstado hands back a code via out, both
 * f_str_sincronizar overloads may read and replace a caller's codes string via ref, and
 * f_job_sincronizarDocumentos takes no input and returns a JObject.
 */
using Newtonsoft.Json.Linq;

namespace Controllers.Clientes.Sincronizacion
{
    internal interface ISincronizador
    {
        string f_str_cambiarEstado(string p_str_request, out string p_str_codigo);
        string f_str_sincronizar(string p_str_request, ref string p_str_codigos);
        string f_str_sincronizar(string p_str_codigoPuntoIntegracion, string t_str_request, ref string t_str_codigos);
        JObject f_job_sincronizarDocumentos();
    }
}
