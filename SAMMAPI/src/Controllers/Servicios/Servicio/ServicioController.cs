/*
 * Exposes checklist endpoints under api/servicio: reading the startup checklist, saving it and
 * listing all checklists. The constructor reads the caller's identity from Usuario and builds a
 * Servicio with it, so every call reaches an IServicios bound to that user. Two actions log
 * through IUtilizacionServicios and turn exceptions into JSON error bodies with HTTP 200. The save
 * action relies on the LogRequest attribute and lets exceptions leave the action, including the
 * 'error|' one that Servicio throws when a save fails.
 */
using System;
using System.Web;
using System.Web.Http;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;
using samcore;
using SAMMAPI.ActionFilters;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Servicio.Examples;
using SAMMAPI.Models.DTO.Base.Examples;
using SAMMAPI.Models.DTO.Servicio;

namespace Controllers.Servicios.Servicio
{
    /// <summary>
    /// No action in this controller allows anonymous access.
    /// </summary>
    [Authorize]
    [RoutePrefix("api/servicio")]
    public class ServicioController : ApiController
    {
        private readonly IMiscelaneaWS a_miscelanea;
        private readonly IServicio a_servicio;
        private readonly IUtilizacionServicios a_utilizacion;
        private readonly Int32 a_int_idUsuario;
        private readonly String a_str_eid;
        private readonly String a_str_uid;

        /// <summary>
        /// Declared const because LogRequest takes it as an attribute argument; it is also the
        /// module name for manual log registrations.
        /// </summary>
        private const String c_str_modulo = "servicios";

        public ServicioController()
        {
            a_miscelanea = new MiscelaneaWS();
            var usuario = new Usuario();
            a_int_idUsuario = usuario.f_int_obtenerIdUsuario();
            a_str_eid = usuario.f_str_obtenerEid();
            a_str_uid = usuario.f_str_obtenerUid();
            // The identity must be read before this line, because Servicio binds its backend to
            // these values when it is constructed.
            a_servicio = new Servicios.Servicio.Servicio(a_int_idUsuario, a_str_eid, a_str_uid);
            a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
        }


        #region Servicios

        /// <summary>
        /// Permite obtener la lista de chequeo de inicio.
        /// </summary>
        /// <returns>Devuelve el objeto con la lista de chequeo.</returns>
        [HttpGet]
        [Route("checklist/inicio/obtener")]
        [SwaggerResponse(System.Net.HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(System.Net.HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public JArray f_job_obtenerChecklistInicio()
        {
            // Always reassigned, either by the service call or by the catch block, before it is
            // parsed.
            var respuesta = String.Empty;
            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            var idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + url + "]", c_str_modulo, "f_job_obtenerChecklistInicio", String.Empty);

            try
            {
                // The returned text must be a JSON array, because JArray.Parse runs after the try.
                respuesta = a_servicio.f_str_obtenerChecklistInicio();
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, $"{samcore.respuesta.ok}|{respuesta}");
            }
            catch (Exception ex)
            {
                // The error object is wrapped in brackets so the final JArray.Parse yields a
                // one-element array.
                respuesta = $"[{a_miscelanea.f_job_armarRespuesta(null, ex.Message)}]";
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{samcore.respuesta.error}|{ex.Message}|{ex.StackTrace}");
            }

            return JArray.Parse(respuesta);
        }

        /// <summary>
        /// Permite guardar una lista de chequeo inicio de SAMM.
        /// </summary>
        /// <param name="request">Objeto que contiene la información de la lista de chequeo.</param>
        /// <returns>Devuelve el objeto en formato JSON con información.</returns>
        [HttpPost]
        [SwaggerResponse(System.Net.HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(System.Net.HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(System.Net.HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(System.Net.HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(System.Net.HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [Route("checklist/inicio/guardar")]
        [LogRequest(c_str_modulo, "f_job_guardarChecklistInicio")]
        [SwaggerRequestExample(typeof(RegistrarChecklistInicioDTO), typeof(RegistrarChecklistInicioExample))]
        [SwaggerResponseExample(System.Net.HttpStatusCode.OK, typeof(OkBaseResponseExample))]
        public async System.Threading.Tasks.Task<BaseResponse> f_job_guardarChecklistInicio([FromBody] RegistrarChecklistInicioDTO request)
        {
            // The raw body text is read and passed on; Servicio parses it with JObject.Parse, so a
            // body that is not a JSON object throws there.
            var body = await MiscelaneaWS.f_str_obtenerBodyRequest();
            // Servicio throws 'error|' followed by the store's message when that message is
            // non-empty; otherwise it returns the text of a success response built from
            // 'ok|Guardado exitoso'.
            var strRespuesta = a_servicio.f_str_guardarChecklistInicio(body);
            // The success text is deserialized into the typed BaseResponse that Swagger documents.
            return JsonConvert.DeserializeObject<BaseResponse>(strRespuesta);
        }


        /// <summary>
        /// Permite obtener todos los registros de checklists.
        /// </summary>
        /// <returns>Devuelve un objeto en formato JSON.</returns>
        [HttpGet]
        [Route("checklist/obtenerTodos")]
        public IHttpActionResult f_obtenerChecklists()
        {
            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            var idPeticion = a_utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, "f_obtenerChecklists", String.Empty);

            try
            {
                // The JArray from the store is returned as-is and also written into the log entry
                // as text.
                var respuesta = a_servicio.f_jar_obtenerChecklists();

                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, $"{samcore.respuesta.ok}|{respuesta}");

                return Ok(respuesta);

            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{samcore.respuesta.error}|{ex.Message}|{ex.StackTrace}");
                // Failures answer HTTP 200 with an error object, so clients must check the body.
                return Ok(Miscelanea.MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }

        #endregion
    }
}
