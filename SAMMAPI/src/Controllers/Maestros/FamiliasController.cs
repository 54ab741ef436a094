/*
 * Serves GET api/maestros/familias. It logs the request under the "cat" tag with no body, has
 * Familia build the list for the caller's user id, eid and uid, marks the log entry, and parses
 * the text into the returned JArray.
 */
namespace Controllers.Maestros
{
    using Controllers.Miscelanea;
    using Controllers.Seguridad;
    using Newtonsoft.Json.Linq;
    using SAMMAPI.Models.Response;
    using samcore;
    using System.Net;
    using System.Net.Http;
    using System.Web;
    using System.Web.Http;
    using Swashbuckle.Swagger.Annotations;
    using System;
    using samm_logica;

    [Authorize]
    [RoutePrefix("api/maestros/familias")]
    public class FamiliasController : ApiController
    {
   
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("")]
        [HttpGet]
        public JArray f_jar_getFamilias()
        {
            IUtilizacionServicios iUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string strUrlAbsolutaPeticion = HttpContext.Current.Request.Url.AbsoluteUri;
            int IntIdPeticion = 0;
            IUsuario iUsuario = new Usuario();
            IMiscelaneaWS mis = new MiscelaneaWS();
            int intIdUsuario = iUsuario.f_int_obtenerIdUsuario();
            // Registered before any work, so even failing calls leave a log entry; its id is used
            // to mark the outcome below.
            IntIdPeticion = iUtilizacionServicios.f_int_registrarPeticion(intIdUsuario, "[" + mis.GetUserIP() + "] [" + strUrlAbsolutaPeticion + "]", "cat", "f_jar_getFamilias", "");
            string strRespuesta = "";
            try
            {
                IFamilia iFamilias = new Familia(intIdUsuario
                        , iUsuario.f_str_obtenerEid()
                        , iUsuario.f_str_obtenerUid());
                strRespuesta = iFamilias.f_str_obtenerFamilias();
                            
                // The success entry holds the status, this request's own id and the full JSON
                // text, joined by "|".
                iUtilizacionServicios.s_marcarRespuestaPeticion(IntIdPeticion, true, respuesta.exitoso.ToString() + "|" + IntIdPeticion.ToString() + "|" + strRespuesta);
            }
            catch (Exception ex)
            {
                // On failure the caller gets a one-element array holding the error object, so the
                // final parse still yields an array.
                strRespuesta = "[" + mis.f_job_armarRespuesta(null, ex.Message, 0).ToString() + "]";
                // Here the whole exception text, stack trace included, is appended rather than
                // only the message.
                iUtilizacionServicios.s_marcarRespuestaPeticion(IntIdPeticion, false, respuesta.fallido.ToString() + "|"
                                + ex);
            }

            return JArray.Parse(strRespuesta);
        }
       
    }
}
