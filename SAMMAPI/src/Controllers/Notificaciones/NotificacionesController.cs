/*
 * Exposes the notification features over HTTP under api/notificaciones: push messages, single and
 * G Suite mails, bulk mailing by rule, and anonymous password reminders. Each request gets its own
 * Notificaciones built from the signed-in user's id, eid and uid. Most actions register the call
 * with the usage service, delegate the work, and record success or the exception before returning
 * the parsed JSON.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using FirebaseAdmin.Messaging;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using SAMMAPI.ActionFilters;
using SAMMAPI.Controllers.Notificaciones;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Notificaciones.Examples;
using SAMMAPI.Models.Request;
using SAMMAPI.Models.Response;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;
using System;
using System.Net;
using System.Web;
using System.Web.Http;

namespace Controllers.Notificaciones
{
    /// <summary>
    /// Every action needs authorization and passes the basic-auth filter, except where
    /// AllowAnonymous overrides it.
    /// </summary>
    [Authorize]
    [BasicAuthFilter]
    [RoutePrefix("api/notificaciones")]
    public class NotificacionesController : ApiController
    {
        private readonly IMiscelaneaWS a_miscelanea;
        private readonly INotificaciones a_notificaciones;        
        private readonly samcore.IUtilizacionServicios a_utilizacion;
        private readonly int a_int_idUsuario;
        private readonly string a_str_eid;
        private readonly string a_str_uid;
        private const string c_str_modulo = "gen";

        /// <summary>
        /// The user's id, eid and uid are read once at construction and passed to Notificaciones,
        /// so all mail work runs under the identity resolved here.
        /// </summary>
        public NotificacionesController()
        {
            a_miscelanea = new MiscelaneaWS();
            IUsuario iUsuario = new Usuario();
            a_int_idUsuario = iUsuario.f_int_obtenerIdUsuario();
            a_str_eid = iUsuario.f_str_obtenerEid();
            a_str_uid = iUsuario.f_str_obtenerUid();
            a_notificaciones = new Controllers.Notificaciones.Notificaciones(a_int_idUsuario, a_str_eid, a_str_uid);
            a_utilizacion = samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
        }

        /// <summary>
        /// Sends a push notification to one device token through the shared Firebase app.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("notificacion")]
        public IHttpActionResult Notification([FromBody] NotificacionesRequest notificacion)
        {
            // Rejects an invalid body before Firebase is touched.
            if (!ModelState.IsValid)
            {
                return BadRequest(ModelState);
            }

            // A parameterless instance is enough here because only the static Firebase setup is
            // needed.
            Notificaciones notificaciones = new Notificaciones();
            notificaciones.FirebaseAppCreate();

            Message message = new Message()
            {
                Token = notificacion.To,
                Notification = new FirebaseAdmin.Messaging.Notification()
                {
                    Title = notificacion.Title,
                    Body = notificacion.Body,
                },
            };

            // Blocks until Firebase accepts the message. The returned message id is not used.
            var response = FirebaseMessaging.GetMessaging(Notificaciones.DefaultApp).SendAsync(message).GetAwaiter().GetResult();
            // The response body is the message that was sent, not the Firebase result.
            return Ok(message);
        }

        /// <summary>
        /// Sends one mail and returns the result as a BaseResponse. Unlike the other mail actions,
        /// it has no try/catch or usage registration of its own.
        /// </summary>
        [HttpPost]
        [Route("correo/basic")]
        [LogRequest(c_str_modulo, "f_enviarCorreo")]
        [SwaggerRequestExample(typeof(EnviarCorreoRequest), typeof(EnviarCorreoResponseExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(EnviarCorreoResponseExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public BaseResponse f_enviarCorreo([FromBody] EnviarCorreoRequest p_obj_request)
        {
            // Stores IdRegistroEnvio in the request properties under "__codigoPeticion" so it is
            // available to later stages of request handling.
            Request.Properties["__codigoPeticion"] = p_obj_request.IdRegistroEnvio.ToString();
            string retorna = a_notificaciones.f_str_enviarCorreo(p_obj_request);

            return JsonConvert.DeserializeObject<BaseResponse>(retorna);
        }

        /// <summary>
        /// Sends one mail through G Suite and records the call and its outcome with the usage
        /// service.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("correo/GSuite")]
        public IHttpActionResult f_enviarCorreoGSuite([FromBody] EnviarCorreoRequest p_obj_request)
        {
            string str_respuesta;
            string str_codigoRegistroEnvio = p_obj_request.IdRegistroEnvio.ToString();

            string llamadaApi = HttpContext.Current.Request.Url.AbsoluteUri;
            // The call is registered before any work, with the client IP, full URL and serialized
            // request, so failed calls are also recorded.
            int int_idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{llamadaApi}]", c_str_modulo, nameof(f_enviarCorreoGSuite), JsonConvert.SerializeObject(p_obj_request));
            try
            {
                str_respuesta = a_notificaciones.f_str_enviarCorreoGSuite(p_obj_request);

                a_utilizacion.s_marcarRespuestaPeticion(int_idPeticion, true, $"{samcore.respuesta.exito}|{str_respuesta}", true, str_codigoRegistroEnvio);
            }
            catch (Exception Ex)
            {
                // An exception becomes an error response built from its message, so the caller
                // still gets JSON. The stored record also keeps the stack trace.
                str_respuesta = a_miscelanea.f_job_armarRespuesta(null, Ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(int_idPeticion, false, $"{samcore.respuesta.error}|{Ex.Message}|{Ex.StackTrace}", true, str_codigoRegistroEnvio);
            }


            return Ok(JObject.Parse(str_respuesta));
        }

        /// <summary>
        /// Starts bulk mailing for one sending rule. The rule id is also stored as the request code
        /// when the outcome is recorded.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("correo/masivo/{idReglaEnvioCorreo}")]
        public IHttpActionResult f_enviarCorreoMasivo(int idReglaEnvioCorreo)
        {
            string str_respuesta = string.Empty;

            string llamadaApi = HttpContext.Current.Request.Url.AbsoluteUri;
            int int_idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{llamadaApi}]", c_str_modulo, nameof(f_enviarCorreoMasivo), idReglaEnvioCorreo.ToString());
            try
            {
                str_respuesta = a_notificaciones.f_str_enviarCorreoMasivo(idReglaEnvioCorreo);

                string str_resultado = string.IsNullOrEmpty(str_respuesta) ? samcore.respuesta.exito.ToString() : samcore.respuesta.error.ToString();

                a_utilizacion.s_marcarRespuestaPeticion(int_idPeticion, str_resultado == samcore.respuesta.exito.ToString(), $"{str_resultado}|{str_respuesta}", true, idReglaEnvioCorreo.ToString());
            }
            catch (Exception Ex)
            {
                // The inner exception's message, if any, is appended after "-//-" in the response
                // only. The stored record keeps the outer message and stack trace.
                string str_innerException = Ex.InnerException == null ? string.Empty : "-//-" + Ex.InnerException.Message;
                str_respuesta = a_miscelanea.f_job_armarRespuesta(null, Ex.Message + str_innerException, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(int_idPeticion, false, $"{samcore.respuesta.error}|{Ex.Message}|{Ex.StackTrace}", true, idReglaEnvioCorreo.ToString());
            }


            return Ok(JObject.Parse(str_respuesta));
        }

        /// <summary>
        /// Anonymous, so a user without credentials can request a reset. The encrypted query data
        /// stands in for authentication.
        /// </summary>
        [AllowAnonymous]
        [HttpGet]
        [Route("correo/recordarContrasena")]
        public IHttpActionResult f_recordarContrasena()
        {
            string str_respuesta;

            string llamadaApi = HttpContext.Current.Request.Url.AbsoluteUri;
            int int_idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{llamadaApi}]", c_str_modulo, nameof(f_recordarContrasena), string.Empty);
            try
            {

                // The "d" (data) and "k" (key) parameters come from the request URL. A missing
                // parameter gives null, which then fails during decryption and is caught below.
                System.Collections.Specialized.NameValueCollection queryString = HttpUtility.ParseQueryString(new Uri(llamadaApi).Query);
                str_respuesta = a_notificaciones.f_str_recordarContrasena(queryString.Get("d"), queryString.Get("k"));

                // Recorded without a request code, unlike the other mail actions.
                a_utilizacion.s_marcarRespuestaPeticion(int_idPeticion, true, $"{samcore.respuesta.exito}|{str_respuesta}");
            }
            catch (Exception Ex)
            {
                str_respuesta = a_miscelanea.f_job_armarRespuesta(null, Ex.Message, 0).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(int_idPeticion, false, $"{samcore.respuesta.error}|{Ex.Message}|{Ex.StackTrace}");
            }


            return Ok(JObject.Parse(str_respuesta));
        }
    }
}
