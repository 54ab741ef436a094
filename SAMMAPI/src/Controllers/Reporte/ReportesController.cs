/*
 * Serves the report and indicator endpoints under api/rep. The two older POST endpoints,
 * obtenerIndicadores and ejecutarIndicadores, read the raw body and build their own user,
 * indicator and logging objects on every call. Each one registers the request with the usage
 * service first, then calls the indicator service, and afterwards marks that registration as
 * successful or failed. The GET endpoints and obtenerRecursosXFiltro use the collaborators built
 * in the constructor and leave logging to the LogRequest attribute. They wrap the result in a
 * ReportServiceBaseReponse envelope, which is either 200 with Data or 500 with the exception
 * message.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SAMMAPI.ActionFilters;
using SAMMAPI.Models.DTO.Reportes.Examples;
using SAMMAPI.Models.ReportService;
using samcore;
using samcore.Modelos.ReportService;
using samcore.Utilitario.Reportes;
using SAMMAPI.Models.Response;
using System;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using Swashbuckle.Swagger.Annotations;
using Swashbuckle.Examples;
using System.Collections.Generic;

namespace Controllers.Reporte
{
    #region Controlador Reportes
    /// <summary>
    /// Controlador del api
    /// </summary>
    [Authorize]
    [RoutePrefix("api/rep")]
    public class ReportesController : ApiController
    {
        #region "Declaración variables"
        private readonly IMiscelaneaWS a_miscelanea = null;
        /// <summary>
        /// Indicator service built by the factory from the user's eid and id. It backs the
        /// formatoCodigo and nombreFormato endpoints.
        /// </summary>
        private readonly IIndicador a_indicador;
        private readonly Usuario a_usuario;
        private readonly IUtilizacionServicios a_utilizacion;
        /// <summary>
        /// Report service built from the user's id, eid and uid. It backs obtenerRecursosXFiltro
        /// and obtenerReportesXCategorias.
        /// </summary>
        private readonly SAMMAPI.Controllers.Reporte.IReportes a_reportes;
        /// <summary>
        /// Module tag used when registering requests and in the LogRequest attributes. Attribute
        /// arguments must be compile-time constants, so this has to stay a const.
        /// </summary>
        private const string c_str_modulo = "rep";
        #endregion

        #region "Constructor y destructores"
        /// <summary>
        /// The user is created first because every other collaborator is built from its
        /// identifiers. Web API creates a new controller for each request, so this runs on every
        /// call.
        /// </summary>
        public ReportesController()
        {
            a_usuario = new Usuario();
            a_miscelanea = new MiscelaneaWS();
            a_indicador = FabricaReportes.f_obj_obtenerReportes(a_usuario.f_str_obtenerEid(), a_usuario.f_int_obtenerIdUsuario());
            a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            a_reportes = new SAMMAPI.Controllers.Reporte.Reportes(a_usuario.m_int_idUsuario, a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());
        }
        #endregion

        #region "Métodos públicos"

        /// <summary>
        /// Returns the indicator list. The body is read only so it can be stored with the request
        /// record, because the listing call takes no input.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", Type = null)]
        [HttpPost]
        [Route("obtenerIndicadores")]
        public async Task<JArray> f_jar_obtenerIndicadores()
        {
            #region "Variables"
            // The request body is read asynchronously, and the absolute URL comes from
            // HttpContext.Current. Both go into the usage record.
            string l_str_contenido = await Request.Content.ReadAsStringAsync(), l_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUtilizacionServicios l_obj_utilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            IUsuario l_obj_usuario = new Usuario();
            int l_int_idUsuario = l_obj_usuario.f_int_obtenerIdUsuario(), l_int_peticion = 0;
            string l_str_respuesta = "";
            IIndicador l_obj_indicador = FabricaReportes.f_obj_obtenerReportes(l_obj_usuario.f_str_obtenerEid(), l_int_idUsuario);
            IMiscelaneaWS l_obj_miscelanea = new MiscelaneaWS();
            #endregion

            // Registration happens outside the try, so an exception here is not turned into a JSON
            // error reply. The record is stored under the name f_str_obtenerReporte, with the
            // client IP and URL in brackets.
            l_int_peticion = l_obj_utilizacionServicios.f_int_registrarPeticion(l_int_idUsuario, "[" + l_obj_miscelanea.GetUserIP() + "] [" + l_str_url + "]", c_str_modulo, "f_str_obtenerReporte", l_str_contenido);

            #region "Procesamiento"
            try
            {
                JArray l_jar_respuesta = l_obj_indicador.f_jar_obtenerListadoIndicadores();
                // The success text is the success marker, a pipe, the request id, " | ", and
                // l_str_respuesta, which is still empty here. For request 42 this gives the marker
                // followed by "|42 | ".
                l_obj_utilizacionServicios.s_marcarRespuestaPeticion(l_int_peticion, true, respuesta.exitoso.ToString() + "|" + l_int_peticion.ToString() + " | " + l_str_respuesta);

                return l_jar_respuesta;

            }
            catch (Exception ex)
            {
                // Builds an error object carrying only the exception message, then turns it into
                // JSON text so it can be parsed again below.
                l_str_respuesta = l_obj_miscelanea.f_job_armarRespuesta(respuesta: null, mensaje: ex.Message)?.ToString();
                // The failure record stores ex.ToString(), so the stack trace is logged even
                // though the client gets only the message.
                l_obj_utilizacionServicios.s_marcarRespuestaPeticion(l_int_peticion, false,
                        respuesta.fallido.ToString() + "|" + ex?.ToString());

                // Wraps the error object in a one-element JArray so that success and failure both
                // return the declared JArray type.
                return new JArray(JObject.Parse(l_str_respuesta));
            }

            #endregion
        }

        /// <summary>
        /// Runs an indicator described by the JSON body. Its flow matches obtenerIndicadores,
        /// except the body is parsed and passed on.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", Type = null)]
        [HttpPost]
        [Route("ejecutarIndicadores")]
        public async Task<JObject> f_jar_ejecutarIndicadores()
        {
            #region "Variables"
            // The raw body is kept as text both for logging and for the JObject.Parse below.
            string l_str_contenido = await Request.Content.ReadAsStringAsync(), l_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUtilizacionServicios l_obj_utilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            IUsuario l_obj_usuario = new Usuario();
            int l_int_idUsuario = l_obj_usuario.f_int_obtenerIdUsuario(), l_int_peticion = 0;
            string l_str_respuesta = "";
            IIndicador l_obj_indicador = FabricaReportes.f_obj_obtenerReportes(l_obj_usuario.f_str_obtenerEid(), l_int_idUsuario);
            IMiscelaneaWS l_obj_miscelanea = new MiscelaneaWS();
            #endregion

            // Registered before the try, as in obtenerIndicadores. An exception from this call
            // escapes without a JSON error reply.
            l_int_peticion = l_obj_utilizacionServicios.f_int_registrarPeticion(l_int_idUsuario, "[" + l_obj_miscelanea.GetUserIP() + "] [" + l_str_url + "]", c_str_modulo, "f_jar_ejecutarIndicadores", l_str_contenido);

            #region "Procesamiento"
            try
            {
                // The body must be a JSON object. An empty body, a JSON array or invalid text
                // makes JObject.Parse throw, and the catch turns that into an error object.
                JObject l_job_respuesta = l_obj_indicador.f_jar_ejecutarIndicador(JObject.Parse(l_str_contenido));
                // As in obtenerIndicadores, l_str_respuesta is still empty here, so the success
                // text holds only the marker and the request id.
                l_obj_utilizacionServicios.s_marcarRespuestaPeticion(l_int_peticion, true, respuesta.exitoso.ToString() + "|" + l_int_peticion.ToString() + " | " + l_str_respuesta);

                return l_job_respuesta;
            }
            catch (Exception ex)
            {
                // Error text comes from the same helper, using only the exception message.
                l_str_respuesta = l_obj_miscelanea.f_job_armarRespuesta(respuesta: null, mensaje: ex.Message)?.ToString();
                l_obj_utilizacionServicios.s_marcarRespuestaPeticion(l_int_peticion, false,
                        respuesta.fallido.ToString() + "|" + ex?.ToString());

                // Returns the parsed error object directly, since this endpoint's declared type is
                // JObject.
                return JObject.Parse(l_str_respuesta);
            }

            #endregion
        }

        /// <summary>
        /// Returns the format list for a code and object id taken from the route. Logging is
        /// declared through LogRequest instead of explicit registration calls.
        /// </summary>
        [HttpGet]
        [Route("formatoCodigo/{codigo}/{idObjeto}")]
        [LogRequest(c_str_modulo, "f_obtenerFormatoCodigo", true, false, true, true)]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ObtenerFormatoCodigoExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(ReportServiceBaseReponseWithData<List<string>>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.", typeof(ReportServiceBaseReponse))]
        public HttpResponseMessage f_obtenerFormatoCodigo(string codigo, int idObjeto)
        {
            // A new HttpResponseMessage starts at 200. Both branches below set the status and
            // content explicitly.
            var response = new HttpResponseMessage();
            try
            {
                // The result is a list of strings, which the envelope carries as Data.
                var l_list_reporte = a_indicador.f_jar_obtenerFormatoCodigo(codigo, idObjeto);
                // The envelope's Status is the enum name "OK" and its StatusCode is 200. The JSON
                // text is built before the response is filled, so a serialization error also lands
                // in the catch.
                string l_str_respuesta = JObject.FromObject(new ReportServiceBaseReponseWithData<List<string>>
                {
                    Status = HttpStatusCode.OK.ToString(),
                    StatusCode = (int)HttpStatusCode.OK,
                    Message = respuesta.exitoso.ToString(),
                    Data = l_list_reporte
                }).ToString();

                response.StatusCode = HttpStatusCode.OK;
                response.Content = new StringContent(l_str_respuesta, Encoding.UTF8, "application/json");
            }
            catch (Exception ex)
            {
                // Any exception becomes a 500 envelope holding only ex.Message, with no stack
                // trace and no Data.
                response.StatusCode = HttpStatusCode.InternalServerError;
                response.Content = new StringContent(JObject.FromObject(new ReportServiceBaseReponse
                {
                    StatusCode = (int)HttpStatusCode.InternalServerError,
                    Status = HttpStatusCode.InternalServerError.ToString(),
                    Message = ex.Message
                }).ToString(), Encoding.UTF8, "application/json");
            }

            return response;
        }

        /// <summary>
        /// Returns a single report name string for a code and object id. The envelope and error
        /// handling are the same as f_obtenerFormatoCodigo.
        /// </summary>
        [HttpGet]
        [Route("nombreFormato/{codigo}/{idObjeto}")]
        [LogRequest(c_str_modulo, "f_obtenerNombreReporte", true, false, true, true)]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ObtenerFormatoNombreExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(ReportServiceBaseReponseWithData<string>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.", typeof(ReportServiceBaseReponse))]
        public HttpResponseMessage f_obtenerNombreReporte(string codigo, int idObjeto)
        {
            var response = new HttpResponseMessage();
            try
            {
                // A null name is placed into Data unchanged.
                var l_str_nombreFormato = a_indicador.f_str_obtenerNombreReporte(codigo, idObjeto);
                string l_str_respuesta = JObject.FromObject(new ReportServiceBaseReponseWithData<string>
                {
                    Status = HttpStatusCode.OK.ToString(),
                    StatusCode = (int)HttpStatusCode.OK,
                    Message = respuesta.exitoso.ToString(),
                    Data = l_str_nombreFormato
                }).ToString();

                response.StatusCode = HttpStatusCode.OK;
                response.Content = new StringContent(l_str_respuesta, Encoding.UTF8, "application/json");
            }
            catch (Exception ex)
            {

                // Same 500 envelope as the other endpoints, carrying the exception message.
                response.StatusCode = HttpStatusCode.InternalServerError;
                response.Content = new StringContent(JObject.FromObject(new ReportServiceBaseReponse
                {
                    StatusCode = (int)HttpStatusCode.InternalServerError,
                    Status = HttpStatusCode.InternalServerError.ToString(),
                    Message = ex.Message
                }).ToString(), Encoding.UTF8, "application/json");
            }

            return response;
        }

        /// <summary>
        /// Searches resources with a filter bound from the JSON body. The result is a
        /// SearchResultDTO of ResourceDTO wrapped in the standard envelope.
        /// </summary>
        [HttpPost]
        [Route("obtenerRecursosXFiltro")]
        [LogRequest(c_str_modulo, "f_obtenerRecursosXFiltro", true, true, true, true)]
        [SwaggerRequestExample(typeof(SearchFilterDTO), typeof(ObtenerCampoReporteValoresRequestExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ObtenerCampoReporteValoresResponseExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(ReportServiceBaseReponseWithData<SearchResultDTO<ResourceDTO>>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.", typeof(ReportServiceBaseReponse))]
        public HttpResponseMessage f_obtenerRecursosXFiltro([FromBody] SearchFilterDTO filtroBuscador)
        {
            var response = new HttpResponseMessage();
            try
            {
                // The filter is passed on as bound. Web API gives null when the body is empty or
                // cannot be bound, and that null goes through unchecked.
                var campos = a_reportes.f_obj_obtenerRecursosXFiltro(filtroBuscador);
                string l_str_respuesta = JObject.FromObject(new ReportServiceBaseReponseWithData<SearchResultDTO<ResourceDTO>>
                {
                    Status = HttpStatusCode.OK.ToString(),
                    StatusCode = (int)HttpStatusCode.OK,
                    Message = respuesta.exitoso.ToString(),
                    Data = campos
                }).ToString();

                response.StatusCode = HttpStatusCode.OK;
                response.Content = new StringContent(l_str_respuesta, Encoding.UTF8, "application/json");
            }
            catch (Exception ex)
            {

                // Errors in binding the result or serializing it also end up here as a 500.
                response.StatusCode = HttpStatusCode.InternalServerError;
                response.Content = new StringContent(JObject.FromObject(new ReportServiceBaseReponse
                {
                    StatusCode = (int)HttpStatusCode.InternalServerError,
                    Status = HttpStatusCode.InternalServerError.ToString(),
                    Message = ex.Message
                }).ToString(), Encoding.UTF8, "application/json");
            }

            return response;
        }

        /// <summary>
        /// Both query parameters are optional. Omitting them passes null for codigo and for
        /// idObjeto to the report service.
        /// </summary>
        [HttpGet]
        [Route("obtenerReportesXCategorias")]
        [LogRequest(c_str_modulo, "f_obtenerReportesXCategorias", true, false, true, true)]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ObtenerReportesXCategoriasExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(ReportServiceBaseReponseWithData<CategoriasReporteDTO>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ReportServiceBaseReponse))]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.", typeof(ReportServiceBaseReponse))]
        public HttpResponseMessage f_obtenerReportesXCategorias([FromUri] string codigo = null, [FromUri] int? idObjeto = null)
        {
            var response = new HttpResponseMessage();
            try
            {
                // Returns the reports grouped by category for the optional code and object filter.
                var reporte = a_reportes.f_obj_obtenerReportesXCategorias(codigo, idObjeto);
                string l_str_respuesta = JObject.FromObject(new ReportServiceBaseReponseWithData<CategoriasReporteDTO>
                {
                    Status = HttpStatusCode.OK.ToString(),
                    StatusCode = (int)HttpStatusCode.OK,
                    Message = respuesta.exitoso.ToString(),
                    Data = reporte
                }).ToString();

                response.StatusCode = HttpStatusCode.OK;
                response.Content = new StringContent(l_str_respuesta, Encoding.UTF8, "application/json");
            }
            catch (Exception ex)
            {

                // Same 500 envelope with the exception message.
                response.StatusCode = HttpStatusCode.InternalServerError;
                response.Content = new StringContent(JObject.FromObject(new ReportServiceBaseReponse
                {
                    StatusCode = (int)HttpStatusCode.InternalServerError,
                    Status = HttpStatusCode.InternalServerError.ToString(),
                    Message = ex.Message
                }).ToString(), Encoding.UTF8, "application/json");
            }

            return response;
        }
        #endregion
    }
    #endregion
}
