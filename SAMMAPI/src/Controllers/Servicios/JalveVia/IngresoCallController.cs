/*
 * Exposes authenticated HTTP endpoints under api/cli/ingresoCall that pass route values or raw
 * request bodies to an IngresoCall service built for the current user. Each action returns that
 * service's JSON text as a JObject or JArray. All actions share one sequence: register the request
 * with the usage service, call one service method inside a try block, close the same log entry as
 * success or error, then parse the resulting text. The constructor sets every field once, and the
 * actions only read them. As a result, the identity, the helper objects and the log service stay
 * fixed for the lifetime of one request's controller.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Controllers.Servicios.Melranor;
using samcore;
using System;
using System.Net;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Swashbuckle.Swagger.Annotations;
using SAMMAPI.Models.Response;

namespace Controllers.Servicios.JalveVia
{
    /// <summary>
    /// Every action needs an authenticated caller, because the constructor reads the user's id, eid
    /// and uid to build the service and to tag each log entry.
    /// </summary>
    [Authorize]
    [RoutePrefix("api/cli/ingresoCall")]
    public class IngresoCallController : ApiController
    {
        /// <summary>
        /// Used by every action for two things: the caller IP in the log text and, on the error
        /// path, the response wrapper object that replaces the service result.
        /// </summary>
        readonly IMiscelaneaWS a_miscelanea;
        /// <summary>
        /// The single service every action delegates to. Each action calls exactly one of its
        /// methods and returns that method's text, parsed, as the response body.
        /// </summary>
        readonly IIngresoCall a_ingresoCall;
        /// <summary>
        /// Request log shared by all actions. f_int_registrarPeticion returns an id, and that id
        /// must be passed back to s_marcarRespuestaPeticion so the outcome lands on the same entry.
        /// </summary>
        readonly IUtilizacionServicios a_utilizacion;
        /// <summary>
        /// Captured once so that every register call in this controller attributes the entry to the
        /// same user without asking Usuario again.
        /// </summary>
        readonly Int32 a_int_idUsuario;
        /// <summary>
        /// The eid and uid below are read only in the constructor, where they are handed to
        /// IngresoCall. No action reads them afterwards.
        /// </summary>
        readonly String a_str_eid;
        readonly String a_str_uid;
        /// <summary>
        /// Web API creates one controller per request, so the identity read here belongs to the
        /// caller of that request. The service built from it acts on that caller's behalf for every
        /// action below.
        /// </summary>
        public IngresoCallController()
        {
            // Created first, but it has no dependency on the identity values. Only IngresoCall
            // needs to wait until those are read.
            a_miscelanea = new MiscelaneaWS();
            // The Usuario instance is local. Only the three values read from it are kept, so later
            // actions never query it again.
            IUsuario a_usuario = new Usuario();
            // The user id is the first argument of every log entry this controller writes. It is
            // also passed to IngresoCall together with the eid and uid.
            a_int_idUsuario = a_usuario.f_int_obtenerIdUsuario();
            // The eid and uid are read from the same Usuario object as the id. That keeps all
            // three values consistent for the IngresoCall built below.
            a_str_eid = a_usuario.f_str_obtenerEid();
            a_str_uid = a_usuario.f_str_obtenerUid();
            // IngresoCall receives the identity once, here, so the actions only pass request data
            // and never user data.
            a_ingresoCall = new IngresoCall(a_int_idUsuario, a_str_eid, a_str_uid);
            // The usage service is obtained from a factory rather than constructed here. It is not
            // given the identity, so each register call passes the user id explicitly.
            a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
        }

        /// <summary>
        /// These Swagger attributes describe responses for the generated API documentation only.
        /// They do not change what the action does, and service failures still come back with the
        /// OK status.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.OK, Description = "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpGet]
        [Route("user")]
        public JObject f_str_infoUsuario()
        {
            // Assigned on both the try and the catch path, so it is always set before the final
            // parse.
            String a_str_joResultado;
            // The absolute URI includes scheme, host, path and any query string, so the log shows
            // the full request as received.
            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // Each action follows the same order. It registers the request before the try block so
            // the returned id exists on both the success and the failure path. It then closes that
            // same entry with s_marcarRespuestaPeticion. The entry's caller field has the form
            // "[ip] [absolute url]".
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", String.Empty);
            // The try covers the service call and the success marking. If the success marking
            // itself throws, the catch runs and marks the same id again, this time as an error.
            try
            {
                // Takes no arguments. The service answers for the identity it received in the
                // constructor.
                a_str_joResultado = a_ingresoCall.f_str_infoUsuario();
                // A success entry is stored as "ok|<result text>". A failure entry, written in the
                // catch block, is stored as "error|<message>|<stack trace>".
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                // A failure is not turned into an HTTP error status. The message is wrapped in the
                // usual response object and returned with the normal success status, so clients
                // must check the body rather than the status code.
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                // The full stack trace is stored in the log entry, but only ex.Message reaches the
                // client through the wrapper built just above.
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // The text must be a JSON object, whether it comes from the service or from the error
            // wrapper. This parse runs after the log entry has been closed, so a parse failure
            // here is not recorded in that entry.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// POST routes are async because the body is read with an awaited call before anything is
        /// logged.
        /// </summary>
        [HttpPost]
        [Route("busEquipos")]
        public async Task<JObject> f_str_buscarEquipo()
        {
            // Holds either the service's JSON text or the serialized error wrapper. The parse
            // below requires an object in both cases.
            String a_str_joResultado;
            // The body is read once as raw text. That same string is logged as the payload and
            // passed unchanged to the service, which is responsible for interpreting it.
            String a_str_request = await Request.Content.ReadAsStringAsync();
            // The URL is read after the body. Both values are needed before registration, and
            // their order does not change the log text.
            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // Here the raw body is the payload, so an empty POST body is logged as an empty string
            // and is still forwarded to the service.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", a_str_request);
            try
            {
                // The service receives unparsed text. A malformed body therefore fails inside the
                // service and is reported through the catch block like any other error.
                a_str_joResultado = a_ingresoCall.f_str_buscarEquipo(a_str_request);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // The body is always an object here: either the service result or the wrapper built
            // from the exception message.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Same flow as busEquipos: the raw body is logged and forwarded unchanged, and the result
        /// is parsed as an object.
        /// </summary>
        [HttpPost]
        [Route("busOT")]
        public async Task<JObject> f_str_buscarOT()
        {
            String a_str_joResultado;
            // The body is read as text exactly once. The same string goes to both the log and the
            // service.
            String a_str_request = await Request.Content.ReadAsStringAsync();
            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", a_str_request);
            try
            {
                // Only the text is passed. The service decides which search fields it reads from
                // the body.
                a_str_joResultado = a_ingresoCall.f_str_buscarOT(a_str_request);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Requires an object-shaped result from the OT search.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// The id is a plain string route value with no type constraint. Any single segment binds,
        /// and validation is left to the service.
        /// </summary>
        [HttpGet]
        [Route("cab/{id}")]
        public JObject f_str_obtenerCabeceraEquipo(String id)
        {
            String a_str_joResultado;
            
            // No body is read on GET routes, so everything the action needs comes from the route.
            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // For the id-based GET routes, the route id itself is logged as the payload, so the
            // log shows which record was asked for.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", id);
            try
            {
                // The id is forwarded exactly as it appeared in the URL segment, after routing has
                // decoded it.
                a_str_joResultado = a_ingresoCall.f_str_obtenerCabeceraEquipo(id);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // An object result is required, as on the other id-based GET routes.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Another single-id lookup. The string id is logged as the payload and forwarded
        /// unchanged.
        /// </summary>
        [HttpGet]
        [Route("info/{id}")]
        public JObject f_str_obtenerInfoBasica(String id)
        {
            // Receives either the basic-info JSON or the error wrapper.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", id);
            try
            {
                // The result comes straight from the service with no post-processing in this
                // controller.
                a_str_joResultado = a_ingresoCall.f_str_obtenerInfoBasica(id);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Parsed as an object, so a non-object result from the service throws here, outside
            // the try block.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Same single-id flow, under the "infoc" route.
        /// </summary>
        [HttpGet]
        [Route("infoc/{id}")]
        public JObject f_str_obtenerInfoComponente(String id)
        {
            // Receives the service result or the wrapper text.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", id);
            try
            {
                // The id is passed unchanged. Its meaning is decided by the service, not here.
                a_str_joResultado = a_ingresoCall.f_str_obtenerInfoComponente(id);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of whichever text was produced above.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Same single-id flow, under the "infopm" route.
        /// </summary>
        [HttpGet]
        [Route("infopm/{id}")]
        public JObject f_str_obtenerInfoPlanMtto(String id)
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", id);
            try
            {
                // Delegates with the raw route id and logs the service's text verbatim on success.
                a_str_joResultado = a_ingresoCall.f_str_obtenerInfoPlanMtto(id);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Same single-id flow, under the "infoServ" route.
        /// </summary>
        [HttpGet]
        [Route("infoServ/{id}")]
        public JObject f_str_obtenerInfoServicios(String id)
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", id);
            try
            {
                // The id from the URL is forwarded unchanged to the services lookup.
                a_str_joResultado = a_ingresoCall.f_str_obtenerInfoServicios(id);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of whichever text was produced above.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Same single-id flow, under the "infosol" route.
        /// </summary>
        [HttpGet]
        [Route("infosol/{id}")]
        public JObject f_str_obtenerInfoSolicitudes(String id)
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", id);
            try
            {
                // The id from the URL is forwarded unchanged to the requests lookup.
                a_str_joResultado = a_ingresoCall.f_str_obtenerInfoSolicitudes(id);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of whichever text was produced above.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// The parameterless form of the "tpserv" routes. A request with one extra segment goes to
        /// the id_tercero overload below instead.
        /// </summary>
        [HttpGet]
        [Route("tpserv")]
        public JObject f_str_obtenerTiposServicio()
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", String.Empty);
            try
            {
                // Calls the service overload with no arguments.
                a_str_joResultado = a_ingresoCall.f_str_obtenerTiposServicio();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// The id_tercero segment is bound as Int32 before the action body runs.
        /// </summary>
        [HttpGet]
        [Route("tpserv/{id_tercero}")]
        public JObject f_str_obtenerTiposServicioTer(Int32 id_tercero)
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // The id_tercero value is not in the logged payload, which is empty here. It appears
            // in the log only as part of the URL.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", String.Empty);
            try
            {
                // This overload differs from the parameterless "tpserv" route only by the extra
                // id_tercero segment.
                a_str_joResultado = a_ingresoCall.f_str_obtenerTiposServicio(id_tercero);
                // The success entry records the text returned for this id_tercero, even though the
                // payload field is empty.
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// A parameterless lookup with an empty logged payload.
        /// </summary>
        [HttpGet]
        [Route("dpto")]
        public JObject f_str_obtenerDepartamento()
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", String.Empty);
            try
            {
                // No request data is passed. The service answers for the constructor-supplied
                // identity.
                a_str_joResultado = a_ingresoCall.f_str_obtenerDepartamento();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// The two "catot" routes are told apart by the number of segments. Two segments select
        /// this Int32 overload, and one segment selects the string overload below. Non-numeric
        /// values in the two-segment form do not bind to Int32 parameters.
        /// </summary>
        [HttpGet]
        [Route("catot/{idTipoServicio}/{idTercero}")]
        public JObject f_str_obtenerCatalogosOT(Int32 idTipoServicio, Int32 idTercero)
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // The payload is logged as "idTipoServicio-idTercero". For example, 3 and 15 are
            // logged as "3-15".
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", String.Format("{0}-{1}", idTipoServicio, idTercero));
            try
            {
                // Both integers are passed to the two-argument service overload, in the same order
                // as in the route.
                a_str_joResultado = a_ingresoCall.f_str_obtenerCatalogosOT(idTipoServicio, idTercero);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }
        /// <summary>
        /// The one-segment "catot" form. Even a numeric single segment comes here, because only
        /// this route has one segment after "catot".
        /// </summary>
        [HttpGet]
        [Route("catot/{codts}")]
        public JObject f_str_obtenerCatalogosOT(String codts)
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // The codts segment itself is the logged payload.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", codts);
            try
            {
                // Calls the string overload of the catalog lookup with codts unchanged.
                a_str_joResultado = a_ingresoCall.f_str_obtenerCatalogosOT(codts);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// A parameterless catalog lookup with an empty logged payload.
        /// </summary>
        [HttpGet]
        [Route("catsol")]
        public JObject f_str_obtenerCatalogosSOL()
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", String.Empty);
            try
            {
                // No input is forwarded to the service.
                a_str_joResultado = a_ingresoCall.f_str_obtenerCatalogosSOL();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Both segments are plain strings. Neither is type-checked before reaching the service.
        /// </summary>
        [HttpGet]
        [Route("atbot/{id}/{codOA}")]
        public JObject f_str_obtenerAtributosOT(String id, String codOA)
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // The payload is logged as "id/codOA". For example, id "A1" with codOA "X" is logged
            // as "A1/X".
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", id + "/" + codOA);
            try
            {
                // id and codOA are passed as separate arguments, in route order.
                a_str_joResultado = a_ingresoCall.f_str_obtenerAtributosOT(id, codOA);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Same two-segment shape as "atbot", with the payload logged in the same "id/codOA"
        /// format.
        /// </summary>
        [HttpGet]
        [Route("opcatb/{id}/{codOA}")]
        public JObject f_str_obteneOpcionAtributosDpt(String id, String codOA)
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // Uses the same "id/codOA" payload format as the "atbot" route.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", id + "/" + codOA);
            try
            {
                // Forwards both route strings unchanged, in route order.
                a_str_joResultado = a_ingresoCall.f_str_obteneOpcionAtributosDpt(id, codOA);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// A parameterless catalog lookup with an empty logged payload.
        /// </summary>
        [HttpGet]
        [Route("catact")]
        public JObject f_str_obtenerActividades()
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", String.Empty);
            try
            {
                // No input is forwarded to the service.
                a_str_joResultado = a_ingresoCall.f_str_obtenerActividades();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// A parameterless lookup with an empty logged payload.
        /// </summary>
        [HttpGet]
        [Route("terC")]
        public JObject f_str_obtenerClientes()
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", String.Empty);
            try
            {
                // No input is forwarded to the service.
                a_str_joResultado = a_ingresoCall.f_str_obtenerClientes();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Single-id lookup where the route value is named idOT.
        /// </summary>
        [HttpGet]
        [Route("otSELVIRO/{idOT}")]
        public JObject f_str_obtenerCasoSELVIRO(String idOT)
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // The idOT segment is the logged payload, so the log records which case was requested.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", idOT);
            try
            {
                // Forwards idOT unchanged.
                a_str_joResultado = a_ingresoCall.f_str_obtenerCasoSELVIRO(idOT);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// A parameterless lookup with an empty logged payload.
        /// </summary>
        [HttpGet]
        [Route("camposOt")]
        public JObject f_str_obtenerDetalleCamposOT()
        {
            // Result text for the final object parse.
            String a_str_joResultado;

            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", String.Empty);
            try
            {
                // No input is forwarded to the service.
                a_str_joResultado = a_ingresoCall.f_str_obtenerDetalleCamposOT();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// The only action here that receives a JArray object from the service instead of a string,
        /// so no parse step follows.
        /// </summary>
        [HttpGet]
        [Route("sistemasXEquipo/{id_equipo}")]
        public IHttpActionResult f_jar_obtenerSistemasXEquipo(int id_equipo)
        {
            // No result variable is declared here, because each path returns directly from inside
            // the try or the catch.
            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // The id_equipo value is not in the logged payload. It is visible only in the URL.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", String.Empty);
            try
            {
                // Receives a ready JArray, so a malformed array cannot fail a parse in this
                // action.
                JArray a_jar_resultado = a_ingresoCall.f_jar_obtenerSistemasXEquipo(id_equipo);
                // The array is formatted into the log text directly, which writes its JSON form.
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_jar_resultado));
                // Unlike most actions, this one returns the array through IHttpActionResult rather
                // than parsing a string.
                return Ok(a_jar_resultado);
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
                // On failure, the wrapper object is converted to text before being passed to Ok.
                // The body is therefore a JSON string holding that text, not an object, and it is
                // sent with the success status.
                return Ok(a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString());
            }
        }

        /// <summary>
        /// Returns JArray rather than JObject, so callers of this route must expect an array body
        /// on both success and failure.
        /// </summary>
        [HttpPost]
        [Route("insot")]
        public async Task<JArray> f_str_crearOT()
        {
            // Must hold array JSON on both paths for the final JArray.Parse.
            String a_str_joResultado;
            // The raw body is the only input forwarded to the creation call.
            String a_str_request = await Request.Content.ReadAsStringAsync();
            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // The whole creation body is logged as the payload before the service runs.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", a_str_request);
            try
            {
                // Creating a work order returns a JSON array rather than an object, so both the
                // success text and the error text must be array JSON for JArray.Parse below.
                a_str_joResultado = a_ingresoCall.f_str_crearOT(a_str_request);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                // The error is built with the array form of the wrapper so that it still parses as
                // a JArray. The object form used elsewhere would fail that parse.
                a_str_joResultado = MiscelaneaWS.f_jar_armarRespuestaError(ex.Message).ToString();
                // Only the message reaches the array wrapper. The stack trace stays in the log
                // entry.
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Parsing as an array fails if the service ever returns object text, and that failure
            // happens outside the try block.
            return JArray.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Unlike the creation routes, reopening returns an object, so the error path uses the
        /// object wrapper.
        /// </summary>
        [HttpPost]
        [Route("reaot")]
        public async Task<JObject> f_str_reaperturaOT()
        {
            // Result text for the final object parse.
            String a_str_joResultado;
            String a_str_request = await Request.Content.ReadAsStringAsync();
            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // The reopen body is logged in full as the payload.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", a_str_request);
            try
            {
                // The raw body is forwarded unchanged to the reopening call.
                a_str_joResultado = a_ingresoCall.f_str_reaperturaOT(a_str_request);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Returns JArray, like "insot", so both paths must produce array JSON.
        /// </summary>
        [HttpPost]
        [Route("inssol")]
        public async Task<JArray> f_str_crearSOL()
        {
            // Must hold array JSON for the final JArray.Parse.
            String a_str_joResultado;
            // The raw body is the only input forwarded to the creation call.
            String a_str_request = await Request.Content.ReadAsStringAsync();
            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // The whole body is logged as the payload before the service runs.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", a_str_request);
            try
            {
                // Creating a service request follows the same array contract as creating a work
                // order, and the error path uses the array wrapper for the same reason.
                a_str_joResultado = a_ingresoCall.f_str_crearSOL(a_str_request);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                // Static array-form wrapper, built from the message only.
                a_str_joResultado = MiscelaneaWS.f_jar_armarRespuestaError(ex.Message).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Array parse. Object-shaped text from the service would throw here, outside the try
            // block.
            return JArray.Parse(a_str_joResultado);
        }

        /// <summary>
        /// Object-returning POST. The body is logged and forwarded unchanged.
        /// </summary>
        [HttpPost]
        [Route("aprot")]
        public async Task<JObject> f_str_aprobarOT()
        {
            // Result text for the final object parse.
            String a_str_joResultado;
            String a_str_request = await Request.Content.ReadAsStringAsync();
            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            // The approval body is logged in full as the payload.
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", a_str_request);
            try
            {
                // The raw body is forwarded unchanged to the approval call.
                a_str_joResultado = a_ingresoCall.f_str_aprobarOT(a_str_request);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }

        /// <summary>
        /// The id comes from the route and is a plain string, so any single segment binds.
        /// </summary>
        [HttpPost]
        [Route("inactof/{id}")]
        public async Task<JObject> f_str_inactivarEquipo(String id)
        {
            String a_str_joResultado;
            // The body is read and logged as the payload, but only the route id is passed to the
            // service. Data sent in the body has no effect on the outcome.
            String a_str_request = await Request.Content.ReadAsStringAsync();
            // The URL, which carries the id, is the only place the log records which equipment was
            // targeted.
            String a_str_urlCompleta = HttpContext.Current.Request.Url.AbsoluteUri;
            Int32 a_id_peticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + a_str_urlCompleta + "]", "ort", "ingresoCallAsistencia", a_str_request);
            try
            {
                // Only the route id is passed to the service.
                a_str_joResultado = a_ingresoCall.f_str_inactivarEquipo(id);
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, true, String.Format("{0}|{1}", respuesta.ok, a_str_joResultado));
            }
            catch (Exception ex)
            {
                a_str_joResultado = a_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(a_id_peticion, false, String.Format("{0}|{1}|{2}", respuesta.error, ex.Message, ex.StackTrace));
            }
            // Object parse of the service result or of the wrapper text.
            return JObject.Parse(a_str_joResultado);
        }
    }
}
