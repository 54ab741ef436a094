/*
 * Handles user management under api/seg: creating and updating users, changing a password through
 * Basic or Bearer authentication, and reading the caller's permissions. Every action follows the
 * same sequence: register the request with IUtilizacionServicios, call the Usuario object built in
 * the constructor, then mark the log entry as ok with the result, or as error with the exception
 * message and stack trace. Exceptions thrown by the Usuario calls are caught and returned as JSON
 * error bodies with HTTP 200. For create and update, that body is a one-element array; elsewhere
 * it is an object.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Licencia.Examples;
using SAMMAPI.Models.Request;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;
using System;
using System.Net;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;

namespace Controllers.Servicios.Seguridad
{
    /// <summary>
    /// No action here allows anonymous access, and the two password actions add their own
    /// authentication filter on top of this.
    /// </summary>
    [Authorize]
    [RoutePrefix("api/seg")]
    public class UsuarioController : ApiController
    {
        /// <summary>
        /// This object both supplies the caller's id at construction and performs every user
        /// operation.
        /// </summary>
        private readonly IUsuario a_usuario;
        private readonly IUtilizacionServicios a_utilizacion;
        private readonly IMiscelaneaWS a_miscelanea;
        /// <summary>
        /// The caller id recorded as the user in every request registration.
        /// </summary>
        private readonly Int32 a_int_idUsuario;

        public UsuarioController()
        {
            a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            // A Usuario is created once per controller instance and reused by all of its actions.
            a_usuario = new Usuario();
            a_int_idUsuario = a_usuario.f_int_obtenerIdUsuario();
            a_miscelanea = new MiscelaneaWS();
        }


        /// <summary>
        /// Permite crear un nuevo usuario y devuelve su id.
        /// </summary>
        /// <returns>Devuelve un objeto JSON con los datos del nuevo usuario.</returns>
        [HttpPost]
        [Route("usuario")]
        [SwaggerResponse(System.Net.HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(System.Net.HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public async Task<JArray> f_str_crearUsuario()
        {
            // The body is read as raw text instead of being bound to a model, so it reaches the
            // user service unvalidated.
            var mensaje = await Request.Content.ReadAsStringAsync();
            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            // An empty string is logged here instead of the body, so the create request's
            // credentials are not written to the request log.
            var idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{url}]", "seg", "f_str_crearUsuario", String.Empty);
            // This local shadows the samcore.respuesta type, so the ok and error markers below
            // must be written with the samcore prefix.
            String respuesta;

            try
            {
                // The returned text must be a JSON array, because JArray.Parse runs after the try
                // and throws out of the action on any other shape.
                respuesta = a_usuario.f_str_crearUsuario(mensaje);
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, samcore.respuesta.ok + "|" + respuesta);
            }
            catch (Exception ex)
            {
                // The error object text is wrapped in brackets so that the JArray.Parse below
                // accepts it as a one-element array.
                respuesta = "[" + new MiscelaneaWS().f_job_armarRespuesta(null, ex.Message) + "]";
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, samcore.respuesta.error + "|" + ex.Message + "|" + ex.StackTrace);
            }

            return JArray.Parse(respuesta);
        }

        /// <summary>
        /// Permite actualizar los datos de un usuario.
        /// </summary>
        /// <returns>Devuelve un objeto JSON con los datos del nuevo usuario.</returns>
        [HttpPut]
        [Route("usuario")]
        [SwaggerResponse(System.Net.HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(System.Net.HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public async Task<JArray> f_str_actualizarUsuario()
        {
            // Update follows the same flow as creation: the raw body text goes to the user service
            // without model binding.
            var mensaje = await Request.Content.ReadAsStringAsync();
            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            // As with creation, an empty string is logged instead of the body, so the update
            // request's credentials are not written to the request log.
            var idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{url}]", "seg", "f_str_actualizarUsuario", String.Empty);
            String respuesta;

            try
            {
                // As with creation, the result must be JSON array text for the final JArray.Parse.
                respuesta = a_usuario.f_str_actualizarUsuario(mensaje);
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, samcore.respuesta.ok + "|" + respuesta);
            }
            catch (Exception ex)
            {
                // The error is wrapped in brackets to form a one-element array, matching the
                // create action.
                respuesta = "[" + new MiscelaneaWS().f_job_armarRespuesta(null, ex.Message) + "]";
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, samcore.respuesta.error + "|" + ex.Message + "|" + ex.StackTrace);
            }

            return JArray.Parse(respuesta);
        }


        /// <summary>
        /// Permite actualizar una clave de un usuario.
        /// </summary>
        /// <returns>Devuelve un objeto JSON sobre el usuario.</returns>
        [HttpPatch]
        [Route("cambiarClave")]
        [Controllers.Seguridad.BasicAuthFilter]
        [SwaggerResponse(System.Net.HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(System.Net.HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public IHttpActionResult f_cambiarClave([FromBody] CambiarClaveRequest request)
        {
            // BasicAuthFilter runs in addition to the class-level Authorize; the
            // CambiarClaveRequest body is not stored in the log.
            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            var idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{url}]", "seg", "f_cambiarClave", String.Empty);

            try
            {
                // The bound request object is passed straight to the user service, and the
                // resulting JObject is both logged and returned.
                JObject result = a_usuario.f_job_cambiarClave(request);
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, $"{respuesta.ok}|{result}");
                return Ok(result);
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{respuesta.error}|{ex.Message}|{ex.StackTrace}");
                // Failures answer HTTP 200 with an error object, so clients must inspect the body.
                return Ok(MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }

        /// <summary>
        /// Permite actualizar una clave de un usuario.
        /// </summary>
        /// <returns>Devuelve un objeto JSON sobre el usuario.</returns>
        [HttpPatch]
        [Route("cambiarClave/Bearer")]
        [Controllers.Seguridad.BearerAuthFilter]
        [SwaggerResponse(System.Net.HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(System.Net.HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public IHttpActionResult f_Bearer_cambiarClave([FromBody] CambiarClaveRequest request)
        {
            // This action differs from f_cambiarClave only in its route and its BearerAuthFilter.
            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            // The operation is registered under the name f_cambiarClave, so log entries from the
            // Basic and Bearer routes look alike.
            var idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{url}]", "seg", "f_cambiarClave", String.Empty);

            try
            {
                // Both password routes share this same service call, so any change to it affects
                // both.
                JObject result = a_usuario.f_job_cambiarClave(request);
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, $"{respuesta.ok}|{result}");
                return Ok(result);
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{respuesta.error}|{ex.Message}|{ex.StackTrace}");
                return Ok(MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }

        /// <summary>
        /// Permite obtener todos los permisos del usuario.
        /// </summary>
        [HttpGet]
        [Route("obtenerPermisos")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto JSON con los permisos.")]
        [SwaggerResponse(System.Net.HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(System.Net.HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public IHttpActionResult f_obtenerPermisos()
        {
            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            var idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{url}]", "seg", "f_obtenerPermisos", String.Empty);

            try
            {
                // The local respuesta shadows the samcore.respuesta type, which is why the markers
                // use the full name.
                var respuesta = a_usuario.f_job_obtenerPermisos();
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, $"{samcore.respuesta.ok}|{respuesta}");
                return Ok(respuesta);
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{samcore.respuesta.error}|{ex.Message}|{ex.StackTrace}");
                return Ok(MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }

        /// <summary>
        /// Permite obtener un permiso específico del usuario.
        /// </summary>
        /// <param name="codigo">Código del permiso a obtener.</param>
        [HttpGet]
        [Route("obtenerPermiso/{codigo}")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto JSON con el permiso.")]
        [SwaggerResponse(System.Net.HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(System.Net.HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public IHttpActionResult f_job_obtenerPermiso(String codigo)
        {
            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            // Unlike the other actions, the permission code is stored as the request data, so the
            // log shows which code was requested.
            var idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{url}]", "seg", nameof(f_job_obtenerPermiso), codigo);

            try
            {
                // The service result is returned through Ok as-is and also written to the log as
                // text.
                var respuesta = a_usuario.f_job_obtenerPermiso(codigo);
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, $"{samcore.respuesta.ok}|{respuesta}");
                return Ok(respuesta);
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{samcore.respuesta.error}|{ex.Message}|{ex.StackTrace}");
                // Errors answer HTTP 200 with an error object built from the exception message.
                return Ok(MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }
    }
}
