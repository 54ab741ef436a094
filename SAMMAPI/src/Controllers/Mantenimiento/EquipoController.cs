/*
 * An ASP.NET Web API controller that exposes equipment operations under one authorized route
 * prefix: creating, updating and looking up equipment, field catalogs, events, checklists,
 * field-app variables and characteristics, and a per-user equipment list. Most handlers follow the
 * same steps. They read the raw body, resolve the calling user, and register a request-log entry
 * through IUtilizacionServicios, which returns an idPeticion. They then call a freshly built
 * Equipo with the user's id, eid and uid, and mark that log entry as ok or error, with the
 * response or the exception message and stack trace. Business results arrive as JSON strings and
 * are parsed before returning. Some handlers instead use the instance fields built in the
 * constructor and carry no manual logging.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SAMMAPI.ActionFilters;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Equipo.Examples;
using samcore;
using System;
using System.Collections.Generic;
using System.Net;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;
using SAMMAPI.Models.DTO.Equipo;
using SAMMAPI.Models.DTO.Base.Examples;
using samm_logica;

namespace Controllers.Mantenimiento
{
    /// <summary>
    /// Every action in this controller is reached under api/equ, and the Authorize attribute
    /// rejects unauthenticated callers before any action body runs.
    /// </summary>
    [RoutePrefix("api/equ")]
    [Authorize]
    public class EquipoController : ApiController
    {
        /// <summary>
        /// This field and the three below are built once per controller instance. Web API creates a
        /// controller for each request, so they describe the caller of the current request.
        /// </summary>
        private readonly IMiscelaneaWS a_miscelanea;
        private readonly IEquipo a_equipo;
        private readonly Usuario a_usuario;
        private readonly IUtilizacionServicios a_utilizacion;
        /// <summary>
        /// Module tag passed to every request-log registration and to the LogRequest attributes; it
        /// must be a const so it can be used as an attribute argument.
        /// </summary>
        private const string c_str_modulo = "equ";

        public EquipoController()
        {
            a_usuario = new Usuario();
            a_miscelanea = new MiscelaneaWS();
            // Equipo is built here from the Usuario fields; this shared instance serves
            // f_job_infoEquipo, f_str_registrarEvento, f_str_consultarEventoCampos and
            // f_obtenerChecklistXEquipo.
            a_equipo = new Equipo(a_usuario.m_int_idUsuario, a_usuario.m_str_eid, a_usuario.m_str_uid);
            // Only f_str_consultarEventoCampos uses this shared service; the other logging
            // handlers obtain their own from the factory.
            a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
        }

        #region Servicios de equipos
        [HttpPost]
        [Route("equipo")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public async Task<JArray> f_str_crearEquipos()
        {
            // The raw body text is kept unparsed so the same string is stored in the request log
            // and handed to Equipo.f_str_crearEquipos.
            string str_json = await Request.Content.ReadAsStringAsync();
            string str_response = "";
            IUtilizacionServicios objServicioPeticion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            // This local variable shadows the a_usuario field for the rest of the method.
            IUsuario a_usuario = new Usuario();
            int idUsuario = a_usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS objMiscelanea = new MiscelaneaWS();
            // The request is logged before the user check, so calls from an unresolved user are
            // also recorded. The description has the form "[client IP] [absolute URL]".
            int idPeticion = objServicioPeticion.f_int_registrarPeticion(idUsuario, "[" + objMiscelanea.GetUserIP() + "] [" + url + "]", c_str_modulo, "f_str_crearEquipos", str_json);

            // Only a positive id counts as a resolved user; zero or a negative id skips the
            // business call and takes the error branch.
            if (idUsuario > 0)
            {
                try
                {
                    IEquipo objEquipo = new Equipo(a_usuario.f_int_obtenerIdUsuario(), a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());
                    str_response = objEquipo.f_str_crearEquipos(str_json);

                    // The stored response is the text "ok" (from the respuesta enum), a pipe, and
                    // the business JSON, so the log shows both the outcome and the payload.
                    objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, true, respuesta.ok.ToString() + "|" + str_response);
                }
                catch (Exception ex)
                {
                    // The error object is wrapped in square brackets so that the JArray.Parse at
                    // the end receives an array, the same shape as a successful response.
                    str_response = "[" + objMiscelanea.f_job_armarRespuesta(null, ex.Message, (int)respuesta.error) + "]";
                    objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, false, respuesta.error.ToString()
                        + "|" + ex.Message + "|" + ex.StackTrace);
                }
            }
            else
            {
                // The message names the authenticated identity whose id could not be resolved. It
                // is bracketed into an array like the catch branch.
                str_response = "[" + objMiscelanea.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, (int)respuesta.error) + "]";
                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, false, respuesta.error.ToString() + "|" + str_response);
            }
            // Parsing happens outside the try. If the business layer returns text that is not a
            // JSON array, the exception reaches the Web API pipeline after the log was already
            // marked ok.
            return JArray.Parse(str_response);
        }

        [HttpPut]
        [Route("equipo")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public async Task<JArray> f_str_actualizarEquipos()
        {
            // Same flow as the POST handler above, but it delegates to f_str_actualizarEquipos;
            // the body is logged and forwarded unchanged.
            string str_json = await Request.Content.ReadAsStringAsync();
            string str_response = "";
            IUtilizacionServicios objServicioPeticion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario a_usuario = new Usuario();
            int idUsuario = a_usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS objMiscelanea = new MiscelaneaWS();
            int idPeticion = objServicioPeticion.f_int_registrarPeticion(idUsuario, "[" + objMiscelanea.GetUserIP() + "] [" + url + "]", c_str_modulo, "f_str_actualizarEquipos", str_json);

            // As in creation, a non-positive user id returns an error array without calling
            // Equipo.
            if (idUsuario > 0)
            {
                try
                {
                    IEquipo objEquipo = new Equipo(a_usuario.f_int_obtenerIdUsuario(), a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());
                    str_response = objEquipo.f_str_actualizarEquipos(str_json);

                    objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, true, respuesta.ok.ToString() + "|" + str_response);
                }
                catch (Exception ex)
                {
                    // The error is wrapped in brackets so both branches yield array text for the
                    // final parse.
                    str_response = "[" + objMiscelanea.f_job_armarRespuesta(null, ex.Message, (int)respuesta.error) + "]";
                    objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, false, respuesta.error.ToString()
                        + "|" + ex.Message + "|" + ex.StackTrace);
                }
            }
            else
            {
                str_response = "[" + objMiscelanea.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, (int)respuesta.error) + "]";
                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, false, respuesta.error.ToString() + "|" + str_response);
            }
            return JArray.Parse(str_response);
        }

        [HttpGet]
        [Route("equipo/{serial}")]
        [LogRequest(c_str_modulo, "f_job_infoEquipo", true, true, false, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<EquipoInfoDTO>))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(EquipoInfoExample))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public JObject f_job_infoEquipo(string serial, [FromUri] bool conForeignIds = false)
        {
            // There is no try/catch or manual logging here. Exceptions from the lookup or from
            // JObject.Parse propagate to the pipeline, and the LogRequest attribute is this
            // action's only logging hook. conForeignIds comes from the query string and defaults
            // to false.
            string r = a_equipo.f_str_consultarEquipo(serial, conForeignIds);

            return JObject.Parse(r);
        }
        #endregion

        #region Servicios de campos

        [HttpGet]
        [Route("campos")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public JObject f_str_consultarCampos()
        {
            string str_response = "";
            IUtilizacionServicios objServicioPeticion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            // All query-string pairs are collected and passed to the business layer untouched, so
            // filtering options are interpreted there.
            var lstQueryStrings = MiscelaneaWS.f_lst_obtenerQueryStrings();
            Controllers.Seguridad.IUsuario usuario = new Controllers.Seguridad.Usuario();
            int idUsuario = usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS mics = new MiscelaneaWS();
            // GET has no body, so an empty string is logged as the payload.
            int idPeticion = objServicioPeticion.f_int_registrarPeticion(idUsuario, "[" + mics.GetUserIP() + "] [" + url + "]", c_str_modulo, "f_str_consultarCampos", "");
            try
            {
                // Unlike the POST/PUT handlers, there is no positive-id check. Equipo is built
                // with whatever id was resolved.
                IEquipo equipo = new Equipo(idUsuario, usuario.f_str_obtenerEid(), usuario.f_str_obtenerUid());
                str_response = equipo.f_str_consultarCampos("4", lstQueryStrings);//Equipos es el 4

                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, true, respuesta.ok.ToString() + "|" + str_response, false);
            }
            catch (Exception ex)
            {
                // No bracket wrapping here, because this handler returns a JObject and parses a
                // single object.
                str_response = mics.f_job_armarRespuesta(null, ex.Message, (int)respuesta.error).ToString();
                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, false, respuesta.error.ToString()
                    + "|" + ex.Message + "|" + ex.StackTrace, false);
            }
            // The business response must be a JSON object string; an array would make
            // JObject.Parse throw outside the try.
            return JObject.Parse(str_response);
        }

        [HttpGet]
        [Route("campos/{modelo}")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public JObject f_str_consultarCampos(string modelo)
        {
            string str_response = "";
            IUtilizacionServicios objServicioPeticion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            var lstQueryStrings = MiscelaneaWS.f_lst_obtenerQueryStrings();
            Controllers.Seguridad.IUsuario usuario = new Controllers.Seguridad.Usuario();
            int idUsuario = usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS mics = new MiscelaneaWS();
            // The route value modelo is logged as the request payload, which tells this overload's
            // log entries apart from the parameterless one.
            int idPeticion = objServicioPeticion.f_int_registrarPeticion(idUsuario, "[" + mics.GetUserIP() + "] [" + url + "]", c_str_modulo, "f_str_consultarCampos", modelo);
            try
            {
                IEquipo equipo = new Equipo(idUsuario, usuario.f_str_obtenerEid(), usuario.f_str_obtenerUid());
                // modelo takes the place of the fixed "4" used by the parameterless overload, so
                // each value selects a different field catalog.
                str_response = equipo.f_str_consultarCampos(modelo, lstQueryStrings);

                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, true, respuesta.ok.ToString() + "|" + str_response, false);
            }
            catch (Exception ex)
            {
                str_response = mics.f_job_armarRespuesta(null, ex.Message, (int)respuesta.error).ToString();
                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, false, respuesta.error.ToString()
                    + "|" + ex.Message + "|" + ex.StackTrace, false);
            }
            return JObject.Parse(str_response);
        }
        #endregion

        #region Servicios de evento
        [HttpPost]
        [Route("evento")]
        [LogRequest(c_str_modulo, "f_str_registrarEvento", false, true, false, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<BaseResponse>))]
        [SwaggerRequestExample(typeof(EventoRequestDTO), typeof(EventoRequestExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(OkBaseResponseListExample))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<List<BaseResponse>> f_str_registrarEvento([FromBody] EventoRequestDTO request)
        {
            // The business call receives the body text read by f_str_obtenerBodyRequest, not the
            // bound request object.
            string str_json = await MiscelaneaWS.f_str_obtenerBodyRequest();

            string response = a_equipo.f_str_registrarEvento(str_json);

            // The response must deserialize as a JSON array of BaseResponse items. Any other shape
            // throws, and with no catch that goes straight to the pipeline.
            return JsonConvert.DeserializeObject<List<BaseResponse>>(response);
        }

        [HttpGet]
        [Route("evento/campos")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public async Task<JObject> f_str_consultarEventoCampos()
        {
            List<KeyValuePair<string, string>> lstQueryStrings = MiscelaneaWS.f_lst_obtenerQueryStrings();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            // The shared instance fields are used instead of local objects. nameof keeps the
            // logged method name in step if the action is renamed.
            int idPeticion = a_utilizacion.f_int_registrarPeticion(a_usuario.m_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{url}]", 
                c_str_modulo, nameof(f_str_consultarEventoCampos), string.Empty);

            // strResponse is assigned in both branches, so the final parse always has a value.
            string strResponse;
            try
            {
                strResponse = a_equipo.f_str_consultarEventoCampos(lstQueryStrings);

                // The log text uses " | " with spaces as the separator, unlike the other handlers'
                // bare "|", so log consumers splitting on the separator see a different format
                // here.
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, $"{respuesta.ok} | {strResponse}", false);
            }
            catch (Exception ex)
            {
                // ToString turns the error object into JSON text so it can go through the same
                // JObject.Parse as a successful response.
                strResponse = a_miscelanea.f_job_armarRespuesta(null, ex.Message, (int)respuesta.error).ToString();

                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{respuesta.error} | {ex.Message} | {ex.StackTrace}", 
                    false);
            }

            return JObject.Parse(strResponse);
        }
        #endregion

        #region Servicios de checklistxequipo
        [HttpGet]
        [Route("checklist/{id_equipo}")]
        [LogRequest(c_str_modulo, "f_obtenerChecklistXEquipo", true, false, false, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<AtributoEquipoDTO>))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(AtributoListExample))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<List<AtributoEquipoDTO>> f_obtenerChecklistXEquipo(int id_equipo)
        {
            // id_equipo is bound from the route as an int and passed directly. No user check or
            // manual logging happens here; LogRequest is the only hook.
            string response = a_equipo.f_obtenerChecklistXEquipo(id_equipo);

            // The business string must be a JSON array matching AtributoEquipoDTO; otherwise
            // deserialization throws without being caught.
            return JsonConvert.DeserializeObject<List<AtributoEquipoDTO>>(response);
        }
        #endregion

        #region Servicios app de campo
        [HttpPost]
        [Route("registrarVariable")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public async Task<IHttpActionResult> f_registrarVariable()
        {
            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            string json = await Request.Content.ReadAsStringAsync();
            IUsuario user = new Usuario();
            int id_usuario = user.f_int_obtenerIdUsuario();
            IUtilizacionServicios objServicioPeticion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            // This handler gets the client IP from the static f_str_getUserIP rather than an
            // IMiscelaneaWS instance, but the description keeps the same "[ip] [url]" form.
            int idPeticion = objServicioPeticion.f_int_registrarPeticion(id_usuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, "f_registrarVariable", json);
            try
            {
                IEquipo equipo = new Equipo(id_usuario, user.f_str_obtenerEid(), user.f_str_obtenerUid());
                // The business layer returns a JObject here, so no string parsing is needed, and
                // concatenating it into the log text serializes it.
                JObject r = equipo.f_job_registrarVariable(json);
                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, true, respuesta.ok.ToString() + "|" + r, false);

                return Ok(r);
            }
            catch (Exception ex)
            {
                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace, false);
                // Failures still return HTTP 200 with the error payload, so clients must inspect
                // the body to tell success from failure.
                return Ok(MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }

        [HttpPost]
        [Route("guardarCaracteristica")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public async Task<IHttpActionResult> f_guardarCaracteristica()
        {
            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            string json = await Request.Content.ReadAsStringAsync();
            // The concrete Usuario type is used so its public fields can be read directly instead
            // of through the getter methods.
            Usuario user = new Usuario();
            IUtilizacionServicios objServicioPeticion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            int idPeticion = objServicioPeticion.f_int_registrarPeticion(user.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, "f_guardarCaracteristica", json);
            try
            {
                // There is no positive-id check before building Equipo; an unresolved user reaches
                // the business layer.
                IEquipo equipo = new Equipo(user.m_int_idUsuario, user.m_str_eid, user.m_str_uid);
                JObject r = equipo.f_job_guardarCaracteristica(json);

                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, true, $"{respuesta.ok}|{r}", false);

                return Ok(r);
            }
            catch (Exception ex)
            {
                // The full exception message and stack trace are written to the request log.
                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, false, $"{respuesta.error}|{ex.Message}|{ex.StackTrace}",
                    false);

                // As in f_registrarVariable, errors come back with status 200 and an error body
                // rather than an HTTP error code.
                return Ok(MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }
        #endregion

        /// <summary>
        /// BearerAuthFilter applies to this action in addition to the class-level Authorize.
        /// </summary>
        [HttpGet]
        [BearerAuthFilter]
        [Route("listarEquipos")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public JArray f_arr_listarEquipos()
        {
            string str_response = "";
            IUtilizacionServicios objServicioPeticion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.Usuario usuario = new Controllers.Seguridad.Usuario();
            int idUsuario = usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS mics = new MiscelaneaWS();
            int idPeticion = objServicioPeticion.f_int_registrarPeticion(idUsuario, "[" + mics.GetUserIP() + "] [" + url + "]", c_str_modulo, "f_arr_listarEquipos", "");
            try
            {
                IEquipo equipo = new Equipo(idUsuario, usuario.f_str_obtenerEid(), usuario.f_str_obtenerUid());
                // The user id is passed both to the Equipo constructor and to f_str_listarEquipos,
                // so the list is requested for the calling user.
                str_response = equipo.f_str_listarEquipos(idUsuario);

                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, true, respuesta.ok.ToString() + "|" + str_response, false);
            }
            catch (Exception ex)
            {
                objServicioPeticion.s_marcarRespuestaPeticion(idPeticion, false, respuesta.error.ToString()
                    + "|" + ex.Message + "|" + ex.StackTrace, false);
                // On failure the method returns early with an error array built by
                // f_jar_armarRespuestaError, skipping the final parse.
                return MiscelaneaWS.f_jar_armarRespuestaError(ex.Message);
            }
            // A successful response must be JSON array text; this parse runs outside the try, so
            // malformed output propagates after the log was marked ok.
            return JArray.Parse(str_response);
        }
    }
}
