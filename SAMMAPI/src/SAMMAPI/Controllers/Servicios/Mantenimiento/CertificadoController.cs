/*
 * Exposes authorized actions under api/equ/certificado to look up one certificate, list all of
 * them, create and update several at once, and delete one by id. A single Certificado service is
 * built from the current user's id, eid and uid when the controller is constructed, and every
 * action forwards to it. Apart from the typed lookup, the service returns JSON text that the
 * action parses into JArray or JObject before replying. Create and update re-read the request body
 * as text for the service. Each action is tagged with LogRequest using this module's name and the
 * action's own name.
 */
using Newtonsoft.Json.Linq;
using SAMMAPI.ActionFilters;
using SAMMAPI.Controllers.Mantenimiento;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Base.Examples;
using SAMMAPI.Models.DTO.Certificado.Examples;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web.Http;

namespace SAMMAPI.Controllers.Servicios.Mantenimiento
{
    /// <summary>
    /// Routes live under api/equ/certificado, and all of them require an authenticated caller.
    /// </summary>
    [RoutePrefix("api/equ/certificado")]
    [Authorize]
    public class CertificadoController : ApiController
    {
        #region Instancias y constructor

        /// <summary>
        /// One Certificado service per controller instance, shared by all five actions; the
        /// controller holds no other state.
        /// </summary>
        private readonly ICertificado a_certificado;
        /// <summary>
        /// Must stay const: it feeds the LogRequest attribute, whose arguments have to be
        /// compile-time constants.
        /// </summary>
        private const string c_str_modulo = "certificado";

        public CertificadoController()
        {
            // The user's id, eid and uid read here are handed to Certificado at construction and
            // reused by every call it serves.
            var stc_usuario = new global::Controllers.Seguridad.Usuario();
            a_certificado = new Certificado(stc_usuario.m_int_idUsuario, stc_usuario.m_str_eid, stc_usuario.m_str_uid);
        }
        #endregion

        #region Api Obtener    

        /// <summary>
        /// Consultar el certificado asociado al valor que se ha indicado.
        /// </summary>
        /// <param name="id" example="5">id del certificado a obtener.</param>
        /// <returns>JSON con la informacion del certificado asociado al valor y que se ha consultado.</returns>
        [HttpGet]
        [Route("obtener/{id}")]
        [LogRequest(c_str_modulo, nameof(f_obtenerCertificadoXId), true, true, true, true)]
        [Swashbuckle.Examples.SwaggerResponseExample(System.Net.HttpStatusCode.OK, typeof(CertificadoInfoExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(Models.DTO.Certificado.CertificadoDTO))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public Models.DTO.Certificado.CertificadoDTO f_obtenerCertificadoXId(int id)
        {
            // The DTO from the service is returned directly, so Web API serializes it instead of
            // the action parsing text.
            return a_certificado.f_obj_consultarCertificado(id);
        }

        /// <summary>
        /// Consultar todos los certificados asociados al valor que se ha indicado.
        /// </summary>
        /// <returns>JSON con la informacion de todos los certificados asociados al valor que se ha consultado.</returns>
        [HttpGet]
        [Route("obtenerTodos")]
        [LogRequest(c_str_modulo, nameof(f_obtenerCertificados), true, true, true, true)]
        [SwaggerResponseExample(System.Net.HttpStatusCode.OK, typeof(CertificadoListExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<Models.DTO.Certificado.CertificadoDTO>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public JArray f_obtenerCertificados()
        {
            // The list call takes no arguments; any narrowing of the result happens inside the
            // service.
            string r_str_response = a_certificado.f_str_consultarCertificados();
            // The text must be a JSON array, with an empty [] when there are no certificates; an
            // object or invalid JSON makes JArray.Parse throw and the request fail.
            return JArray.Parse(r_str_response);
        }
        #endregion

        #region Api Crear   

        /// <summary>
        /// Api para la creación múltiple de certificados.
        /// </summary>
        /// <returns>JSON con la respuesta generada de la creación.</returns>
        [HttpPost]
        [Route("crear")]
        [LogRequest(c_str_modulo, nameof(f_crearCertificado), false, true, true, true)]
        [SwaggerRequestExample(typeof(Models.DTO.Certificado.CertificadoListDTO), typeof(CertificadoCreateExample))]
        [SwaggerResponseExample(System.Net.HttpStatusCode.OK, typeof(OkBaseListResponseExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<JArray> f_crearCertificado([FromBody] Models.DTO.Certificado.CertificadoListDTO p_obj_request)
        {
            // The raw body, a list of certificates per the documented request, is read as text and
            // handed over whole, so the service does its own parsing and per-item validation.
            string r_str_request = await global::Controllers.Miscelanea.MiscelaneaWS.f_str_obtenerBodyRequest();
            string r_str_response = a_certificado.f_str_agregarCertificado(r_str_request);
            // Parsed as an array to match the documented List<BaseResponse>, so any other shape
            // makes JArray.Parse throw.
            return JArray.Parse(r_str_response);
        }
        #endregion

        #region Api Actualizar    
        /// <summary>
        /// Actualizar certificado
        /// </summary>
        /// <returns>JSON con las respuestas de la actualización solicitada.</returns>
        [HttpPut]
        [Route("actualizar")]
        [LogRequest(c_str_modulo, nameof(f_actualizarCertificado), false, true, true, true)]
        [SwaggerRequestExample(typeof(Models.DTO.Certificado.CertificadoListDTO), typeof(CertificadoUpdateExample))]
        [SwaggerResponseExample(System.Net.HttpStatusCode.OK, typeof(OkBaseListResponseExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<JArray> f_actualizarCertificado([FromBody] Models.DTO.Certificado.CertificadoListDTO p_obj_request)
        {
            // As with creation, the service receives the body text rather than an object built by
            // model binding.
            string r_str_request = await global::Controllers.Miscelanea.MiscelaneaWS.f_str_obtenerBodyRequest();
            string r_str_response = a_certificado.f_str_actualizarCertificado(r_str_request);
            return JArray.Parse(r_str_response);
        }

        #endregion

        #region Api Eliminar    
        /// <summary>
        /// Eliminar certificado
        /// </summary>
        /// <param name="id" example="4">id del certificado a eliminar</param>
        /// <returns>JSON con respuesta de eliminado.</returns>
        [HttpDelete]
        [Route("eliminar/{id}")]
        [LogRequest(c_str_modulo, nameof(f_eliminarCertificado), true, true, true, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public JObject f_eliminarCertificado(int id)
        {
            // The route id is passed to the service as received.
            string r_str_response = a_certificado.f_str_eliminarCertificado(id);
            // A single delete result, so JObject.Parse is used; an array response would throw
            // here.
            return JObject.Parse(r_str_response);
        }
        #endregion
    }
}
