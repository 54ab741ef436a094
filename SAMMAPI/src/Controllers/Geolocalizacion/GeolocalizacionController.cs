/*
 * Exposes POST api/geo/ubicacion/usuario to authorized callers. The endpoint reads the raw body
 * and registers the request with the usage service, along with the caller IP and URL. It then
 * resolves the current user and delegates to Geolocalizacion. The request log entry is then marked
 * as succeeded or failed. The response is always a JSON array: either the per-reading results, or
 * a single error object built by MiscelaneaWS.
 */
using Swashbuckle.Swagger.Annotations;
using System.Threading.Tasks;
using System.Web.Http;

namespace Controllers.Geolocalizacion
{
    [Authorize]
    [RoutePrefix("api/geo")]
    public class GeolocalizacionController : ApiController
    {

        [HttpPost]
        [Route("ubicacion/usuario")]
        [SwaggerResponseAttribute(System.Net.HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponseAttribute(System.Net.HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public async Task<Newtonsoft.Json.Linq.JArray> f_str_agregarUbicacionUsuarioActual()
        {

            // The body is read as raw text instead of being model-bound, so malformed JSON fails
            // only later, inside Geolocalizacion.
            string JSONrequest = await (this.Request.Content).ReadAsStringAsync();
            string JSONresponse = "";
            
            samcore.IUtilizacionServicios t_uti_utilizacion = samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_controller = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario l_obj_usuario = new Controllers.Seguridad.Usuario();
            int t_int_idUsuario = l_obj_usuario.f_int_obtenerIdUsuario();
            Controllers.Miscelanea.IMiscelaneaWS t_miscelaneaWS = new Controllers.Miscelanea.MiscelaneaWS();
            // The request is logged before the user check, so calls from unknown users are still
            // recorded under whatever id was resolved.
            int t_int_idPeticion = t_uti_utilizacion.f_int_registrarPeticion(t_int_idUsuario, "[" + t_miscelaneaWS.GetUserIP() + "] [" + t_str_controller + "]", "geo", "f_str_agregarUbicacionUsuarioActual", JSONrequest);



            // A non-positive id means no matching user was found for the authenticated identity.
            if (t_int_idUsuario > 0)
            {
                try
                {
                    IGeolocalizacion t_geo_geolocalizacion = new Geolocalizacion(t_int_idUsuario, l_obj_usuario.f_str_obtenerEid(), l_obj_usuario.f_str_obtenerUid());
                    JSONresponse = t_geo_geolocalizacion.f_str_crearUbicacionUsuario(JSONrequest);
                    // The stored outcome is the por_procesar status joined by "|" to the full JSON
                    // response.
                    t_uti_utilizacion.s_marcarRespuestaPeticion(t_int_idPeticion, true, samcore.respuesta.por_procesar + "|" + JSONresponse);
                }
                catch (System.Exception e)
                {
                    // The single error object is wrapped in brackets so the JArray.Parse on return
                    // still receives an array.
                    JSONresponse = "[" + t_miscelaneaWS.f_job_armarRespuesta(null, e.Message, 0).ToString() + "]";
                    t_uti_utilizacion.s_marcarRespuestaPeticion(t_int_idPeticion, false, samcore.respuesta.error + "|" + e.Message + "|" + e.StackTrace);
                }

            }
            else
            {
                // The error names the authenticated identity that has no user record.
                JSONresponse = "[" + t_miscelaneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + System.Web.HttpContext.Current.User.Identity.Name, 0).ToString() + "]";
                t_uti_utilizacion.s_marcarRespuestaPeticion(t_int_idPeticion, false, samcore.respuesta.error + "|" + JSONresponse);
            }


            // JSONresponse is an array string on every path, so this parse expects to succeed; the
            // result is returned as a typed JArray.
            return Newtonsoft.Json.Linq.JArray.Parse(JSONresponse);
        }


    }
}
