/*
 * Exposes authorized REST actions under api/equ/certificadoConfiguracion to read, list, create,
 * update and delete certificate configurations. Every action delegates to one
 * ICertificadoConfiguracion built in the constructor from the current user's id, eid and uid. The
 * service answers with JSON text, which the actions parse into JArray or JObject; the single
 * lookup is the exception and returns a typed DTO for Web API to serialize. Create and update pass
 * the service the raw request body text read back from the request. Every action carries a
 * LogRequest attribute keyed by module and method name.
 */
using Newtonsoft.Json.Linq;
using SAMMAPI.ActionFilters;
using SAMMAPI.Controllers.Mantenimiento;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Base.Examples;
using SAMMAPI.Models.DTO.CertificadoConfiguracion.Examples;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;
using System.Collections.Generic;
using System.Net;
using System.Threading.Tasks;
using System.Web.Http;

namespace SAMMAPI.Controllers.Servicios.Mantenimiento
{
    /// <summary>
    /// The Authorize attribute requires an authenticated caller for every action in this
    /// controller.
    /// </summary>
    [RoutePrefix("api/equ/certificadoConfiguracion")]
    [Authorize]
    public class CertificadoConfiguracionController : ApiController
    {
        #region Instancias y constructor

        /// <summary>
        /// Created once per controller instance; Web API builds a new controller per request by
        /// default, so the user identity is captured for each request.
        /// </summary>
        private readonly ICertificadoConfiguracion a_certificadoConfiguracion;
        /// <summary>
        /// Declared const because attribute arguments such as the LogRequest module name must be
        /// compile-time constants.
        /// </summary>
        private const string c_str_modulo = "certificadoConfiguracion";

        public CertificadoConfiguracionController()
        {
            // The id, eid and uid read from this Usuario are the only user context the service
            // receives for every later call.
            var stc_usuario = new global::Controllers.Seguridad.Usuario();
            a_certificadoConfiguracion = new CertificadoConfiguracion(stc_usuario.m_int_idUsuario, stc_usuario.m_str_eid, stc_usuario.m_str_uid);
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
        [LogRequest(c_str_modulo, nameof(f_obtenerCertificadoConfiguracionXId), true, true, true, true)]
        [Swashbuckle.Examples.SwaggerResponseExample(System.Net.HttpStatusCode.OK, typeof(CertificadoConfiguracionInfoExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(Models.DTO.CertificadoConfiguracion.CertificadoConfiguracionDTO))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public Models.DTO.CertificadoConfiguracion.CertificadoConfiguracionDTO f_obtenerCertificadoConfiguracionXId(int id)
        {
            // Returns the typed DTO from the service unchanged and leaves serialization to Web
            // API's formatters, unlike the other actions, which parse JSON text.
            return a_certificadoConfiguracion.f_obj_consultarCertificadoConfiguracion(id);
        }

        /// <summary>
        /// Consultar todos los certificados asociados al valor que se ha indicado.
        /// </summary>
        /// <returns>JSON con la informacion de todos los certificados asociados al valor que se ha consultado.</returns>
        [HttpGet]
        [Route("obtenerTodos")]
        [LogRequest(c_str_modulo, nameof(f_obtenerCertificadoConfiguraciones), true, true, true, true)]
        [SwaggerResponseExample(System.Net.HttpStatusCode.OK, typeof(CertificadoConfiguracionListExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<Models.DTO.CertificadoConfiguracion.CertificadoConfiguracionDTO>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public JArray f_obtenerCertificadoConfiguraciones()
        {
            // No filter is passed; the returned set is whatever the service lists.
            string r_str_response = a_certificadoConfiguracion.f_str_consultarCertificadoConfiguraciones();
            // JArray.Parse throws a JsonReaderException when the text is not a JSON array, so the
            // service has to answer with an array, even an empty [] when nothing exists.
            return JArray.Parse(r_str_response);
        }
        #endregion

        #region Api Crear   

        /// <summary>
        /// Crear certificado
        /// </summary>
        /// <returns>JSON con la respuesta generada de la creación.</returns>
        [HttpPost]
        [Route("crear")]
        [LogRequest(c_str_modulo, nameof(f_crearCertificadoConfiguracion), false, true, true, true)]
        [SwaggerRequestExample(typeof(Models.DTO.CertificadoConfiguracion.CertificadoConfiguracionListDTO), typeof(CertificadoConfiguracionCreateExample))]
        [SwaggerResponseExample(System.Net.HttpStatusCode.OK, typeof(OkBaseListResponseExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<JArray> f_crearCertificadoConfiguracion([FromBody] Models.DTO.CertificadoConfiguracion.CertificadoConfiguracionListDTO p_obj_request)
        {
            // The body is read again as raw text and passed on as is, so the service, not model
            // binding, decides how the JSON is parsed and validated.
            string r_str_request = await global::Controllers.Miscelanea.MiscelaneaWS.f_str_obtenerBodyRequest();
            string r_str_response = a_certificadoConfiguracion.f_str_agregarCertificadoConfiguracion(r_str_request);
            // Parsed as an array to match the documented List<BaseResponse>; any other JSON shape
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
        [LogRequest(c_str_modulo, nameof(f_actualizarCertificadoConfiguracion), false, true, true, true)]
        [SwaggerRequestExample(typeof(Models.DTO.CertificadoConfiguracion.CertificadoConfiguracionListDTO), typeof(CertificadoConfiguracionUpdateExample))]
        [SwaggerResponseExample(System.Net.HttpStatusCode.OK, typeof(OkBaseListResponseExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<JArray> f_actualizarCertificadoConfiguracion([FromBody] Models.DTO.CertificadoConfiguracion.CertificadoConfiguracionListDTO p_obj_request)
        {
            // Same flow as creation: the raw body text is what the update service receives.
            string r_str_request = await global::Controllers.Miscelanea.MiscelaneaWS.f_str_obtenerBodyRequest();
            string r_str_response = a_certificadoConfiguracion.f_str_actualizarCertificadoConfiguracion(r_str_request);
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
        [LogRequest(c_str_modulo, nameof(f_eliminarCertificadoConfiguracion), true, true, true, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public JObject f_eliminarCertificadoConfiguracion(int id)
        {
            // The route id goes to the service as given.
            string r_str_response = a_certificadoConfiguracion.f_str_eliminarCertificadoConfiguracion(id);
            // A delete yields one result, so the text is parsed as a single JSON object; an array
            // here would make JObject.Parse throw.
            return JObject.Parse(r_str_response);
        }
        #endregion
    }
}
