/*
 * Exposes license endpoints under api/lic: activating a license, downloading a group of database
 * scripts as a zip, running the database update scripts and obtaining an SWL. Each controller
 * instance reads the caller's id, eid and uid from Usuario once in its constructor and hands them
 * to LicenciaAPI, which does the actual work. Two actions log themselves through
 * IUtilizacionServicios by registering the request first and then marking it with its outcome. The
 * other two rely on the LogRequest attribute instead. In the self-logged actions, failures become
 * JSON error bodies rather than HTTP error statuses, except for the 403 case of the scripts
 * download.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using SAMMAPI.ActionFilters;
using SAMMAPI.Controllers.Seguridad;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Licencia.Examples;
using SAMMAPI.Models.Request;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;
using System;
using System.Net;
using System.Web;
using System.Web.Http;
using Controllers.Servicios.Servicio;

namespace Controllers.Servicios.Seguridad
{
    /// <summary>
    /// Authorize covers every action except those marked AllowAnonymous, which here are
    /// f_obtenerScriptsBD and f_obtenerSwl.
    /// </summary>
    [Authorize]
    [RoutePrefix("api/lic")]
    public class LicenciaController : ApiController
    {
        /// <summary>
        /// Request log: the id returned by f_int_registrarPeticion is the key that is later passed
        /// to s_marcarRespuestaPeticion to record the outcome.
        /// </summary>
        private readonly IUtilizacionServicios a_utilizacion;
        private readonly IMiscelaneaWS a_miscelanea;
        private readonly ILicenciaAPI a_licencia;
        /// <summary>
        /// Caller identity is captured once at construction, and every call made through this
        /// instance uses these values.
        /// </summary>
        private readonly Int32 a_int_idUsuario;
        private readonly String a_str_eid;
        private readonly String a_str_uid;

        /// <summary>
        /// Declared const because the LogRequest attributes below take it as an argument, and
        /// attribute arguments must be compile-time constants.
        /// </summary>
        private const String c_str_modulo = "seg";

        public LicenciaController()
        {
            a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            var usuario = new Usuario();
            a_miscelanea = new MiscelaneaWS();
            a_int_idUsuario = usuario.f_int_obtenerIdUsuario();
            a_str_eid = usuario.f_str_obtenerEid();
            a_str_uid = usuario.f_str_obtenerUid();
            // LicenciaAPI receives the identity read just above, so license operations run for
            // that caller.
            a_licencia = new LicenciaAPI(a_int_idUsuario, a_str_eid, a_str_uid);
        }


        /// <summary>
        /// Permite activar una licencia en base a un UID y EID dados.
        /// </summary>
        /// <param name="request">Objeto que contiene la información de la licencia a activar.</param>
        /// <returns>Devuelve el objeto en formato JSON con información de la licencia.</returns>
        [HttpPatch]
        [Route("activar")]
        [SwaggerRequestExample(typeof(ActivarLicenciaRequest), typeof(ActivarLicenciaInputExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ActivarLicenciaOutputExample))]
        public IHttpActionResult f_activarLicencia([FromBody] ActivarLicenciaRequest request)
        {
            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            // Registration happens before the try, so an exception while logging escapes the
            // action instead of producing the JSON error body; the serialized request is stored as
            // the request data.
            var idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{url}]", c_str_modulo, "f_activarLicencia", JsonConvert.SerializeObject(request));

            try
            {
                JObject result = a_licencia.f_job_activarLicencia(request);
                // On success the log stores the ok marker, a pipe, and then the JSON result text.
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, $"{respuesta.ok}|{result}");
                return Ok(result);
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{respuesta.error}|{ex.Message}|{ex.StackTrace}");
                // Errors still answer HTTP 200, so callers must inspect the JSON body built from
                // the exception message to detect failure.
                return Ok(MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }


        /// <summary>
        /// Permite obtener todos los scripts correspondientes a un grupoScript.
        /// </summary>
        /// <param name="grupoScripts">Grupo de scripts de los cuales se requiere obtener su ruta.</param>
        /// <returns>Devuelve la ruta de los scripts.</returns>
        [HttpGet, AllowAnonymous]
        [Route("obtenerScriptsBD/{grupoScripts}")]
        public async System.Threading.Tasks.Task<System.Net.Http.HttpResponseMessage> f_obtenerScriptsBD([FromUri] String grupoScripts)
        {
            // Starts at 0 so the catch block can still call s_marcarRespuestaPeticion if
            // registration itself throws; in that case entry 0 is the one marked.
            var idPeticion = 0;
            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            // The license token comes from the 'licencia' header; a missing header becomes an
            // empty string, which is passed on unchanged.
            string token = HttpContext.Current.Request.Headers.Get("licencia") ?? string.Empty;
            // The response is created up front as 200 and then modified by each branch, because
            // this action returns a raw HttpResponseMessage.
            var resp = new System.Net.Http.HttpResponseMessage(HttpStatusCode.OK);
            try
            {
                idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, "f_obtenerScriptsBD", String.Empty);

                (respuesta result, string mensaje) = a_licencia.f_str_obtenerRutaScriptsBD(grupoScripts, token);
                // Only an ok result is served as a file: mensaje is loaded into the body under the
                // name grupoScripts plus '.zip' (for example, 'base' gives 'base.zip'); any other
                // result is sent back inside a success-shaped JSON body.
                if (result == respuesta.ok)
                {
                    MiscelaneaWS.f_cargarArchivoResponse(ref resp, mensaje, grupoScripts + ".zip", "application/zip");
                }
                else
                    resp.Content = new System.Net.Http.StringContent(MiscelaneaWS.f_job_armarRespuestaExitosa(mensaje).ToString(), System.Text.Encoding.UTF8, "application/json");

                // The entry is marked ok on both branches, with mensaje as the logged result.
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, $"{respuesta.ok}|{mensaje}");
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{respuesta.error}|{ex.Message}|{ex.StackTrace}");
                // An exception message starting with '403|' maps to HTTP 403 with no body; every
                // other exception becomes a 200 carrying a JSON error body.
                if(ex.Message.StartsWith("403|"))
                {
                    resp.StatusCode = HttpStatusCode.Forbidden;
                    return resp;
                }
                resp.Content = new System.Net.Http.StringContent(MiscelaneaWS.f_job_armarRespuestaError(ex.Message).ToString(), System.Text.Encoding.UTF8, "application/json");
            }

            return resp;
        }


        /// <summary>
        /// Permite ejecutar los scripts de actualizacion de la BD.
        /// </summary>
        /// <returns>Devuelve un objeto JSON con los cambios realizados.</returns>
        [HttpPost]
        [Route("actualizarBD")]
        [LogRequest(c_str_modulo, nameof(f_actualizarBD))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ActualizarBDExample))]
        public async System.Threading.Tasks.Task<BaseResponse> f_actualizarBD([FromUri] bool ejecutarPersonalizados = false)
        {
            // Logging comes from LogRequest and there is no try block, so exceptions from
            // f_job_actualizarBD propagate out of the action.
            var resultado = await a_licencia.f_job_actualizarBD(ejecutarPersonalizados);

            // The returned JObject is turned back into JSON text and deserialized, which produces
            // the typed BaseResponse.
            return JsonConvert.DeserializeObject<BaseResponse>(resultado.ToString());
        }


        /// <summary>
        /// Obtiene una SWL.
        /// </summary>
        /// <returns>Devuelve un objeto JSON con la SWL generada.</returns>
        [HttpGet]
        [Route("obtenerSwl")]
        [AllowAnonymous]
        [RateLimit(5, 2)]
        [LogRequest(c_str_modulo, nameof(f_obtenerSwl), true, true, true, false)]
        [ValidarApiQuavavan]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Forbidden, "Peticion de acceso denegada.", typeof(BaseResponse))]
        [SwaggerResponse((HttpStatusCode)429, "Demasiados intentos fallidos. Por favor, intenta de nuevo más tarde.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ObtenerSwlExample))]
        public async System.Threading.Tasks.Task<IHttpActionResult> f_obtenerSwl()
        {
            // The token is read from the same 'licencia' header as the scripts download, with an
            // empty string when the header is absent.
            string token = HttpContext.Current.Request.Headers.Get("licencia") ?? string.Empty;

            // The action allows anonymous access, so any gating comes from the RateLimit and
            // ValidarApiQuavavan attributes; without a try block, failures here propagate out of
            // the action.
            var SWL = await a_licencia.f_str_obtenerSwl(token);

            return Ok(MiscelaneaWS.f_job_armarRespuestaExitosa(SWL));
        }
    }
}
