/*
 * Serves the utility HTTP endpoints under api/util. These cover PDF and SSRS reports, document and
 * mass-ZIP generation, mass downloads and their status, attachment listings and file downloads,
 * temporary uploads, text resources, log compression, temp-folder cleanup, stored-procedure
 * execution and client log registration. Most actions follow one pattern: resolve the current user
 * through Usuario, register the call with IUtilizacionServicios to get a request id, and build a
 * Utilitario from the user's id, eid and uid to do the work. When an exception occurs, the action
 * marks that request as failed and turns the error into a JSON body instead of letting it escape.
 * Utilitario mostly returns JSON text, which the actions parse into JObject or JArray. A few
 * actions use the fields built in the constructor; the rest create their own instances on each
 * call.
 */
using SAMMAPI.ActionFilters;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;
using samcore;
using SAMMAPI.Models;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Utilitario;
using SAMMAPI.Models.DTO.Utilitario.Examples;
using SAMMAPI.Models.Request;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using System.Web.Http.Cors;
using System.Web.UI;
using System.Data;
using System.Data.Common;
using System.Data.OleDb;
using SAMMAPI.Models.ReportService;


namespace Controllers.Utilitario
{
    /// <summary>
    /// Authorization and the basic-auth filter apply to the whole controller. The actions below
    /// also add BearerAuthFilter, so a call has to pass every one of these filters before it
    /// reaches an action.
    /// </summary>
    [System.Web.Http.Authorize]
    [BasicAuthFilter]
    [RoutePrefix("api/util")]
    public class UtilitarioController : ApiController
    {
        /// <summary>
        /// Shared helper used by the log-registration action; most other actions create their own
        /// MiscelaneaWS or call its static members.
        /// </summary>
        private readonly IMiscelaneaWS a_miscelanea;
        /// <summary>
        /// Utilitario built once in the constructor for the current user. The report-PDF,
        /// temporary-upload, parameterized-SP and log actions use it; other actions build a fresh
        /// Utilitario locally.
        /// </summary>
        private readonly IUtilitario a_util;
        /// <summary>
        /// Current user, resolved when the controller is constructed; its id feeds request
        /// registration in the upload action and the SP-with-parameters action.
        /// </summary>
        private readonly Usuario a_usuario;
        /// <summary>
        /// Request-tracking service from the factory. The upload and log actions register through
        /// this field; the image and file-by-id actions also use it via this on success, alongside
        /// their own local instance.
        /// </summary>
        private readonly IUtilizacionServicios a_utilizacion;

        /// <summary>
        /// Module name stored with each registered request by the actions that pass it; the log
        /// action passes "gen" instead.
        /// </summary>
        private const string c_str_modulo = "util";
        /// <summary>
        /// ASP.NET Web API creates a controller per request, so these fields reflect the user of
        /// that one request and aren't shared between calls.
        /// </summary>
        public UtilitarioController()
        {
            this.a_usuario = new Usuario();
            this.a_miscelanea = new MiscelaneaWS();
            // The user's id, eid and uid are read once here and fixed into this Utilitario, so
            // every call through a_util runs in that user's context.
            this.a_util = new Utilitario(a_usuario.f_int_obtenerIdUsuario(), a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());
            this.a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
        }
        /// <summary>
        /// Recupera un reporte PDF de la respectiva operación
        /// </summary>
        /// <param name="request">Objeto con la información necesaria para la búsqueda de datos</param>
        /// <returns></returns>
        [HttpPost()]
        [BearerAuthFilter]
        [Route("reportepdf")]
        [LogRequest(modulo: "util", metodo: "f_job_obtenerReportePDF")]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ReporteExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<ReporteDTO> f_job_obtenerReportePDF([FromBody] ReporteFiltroDTO request)
        {
            // The raw JSON text fetched by the helper, not the bound request object, is what
            // reaches Utilitario.
            var json = await MiscelaneaWS.f_str_obtenerBodyRequest();

            // Utilitario returns the report as JSON text; there's no try/catch in this action, so
            // a failure here or in deserialization leaves the action as an exception.
            var body = a_util.f_str_obtenerReportePDF(json);
            // The JSON text is mapped onto ReporteDTO; members it doesn't define are skipped by
            // Json.NET's default settings.
            return JsonConvert.DeserializeObject<ReporteDTO>(body);

        }
        /// <summary>
        /// Pruebas en local del servicio de reportes de SSRS 
        /// </summary>
        /// <returns></returns>
        [HttpGet()]
        [BearerAuthFilter]
        [Route("reporte/{idReporte}/objeto/{idObjeto}/pdf")]
        [LogRequest(modulo: "util", metodo: "f_job_obtenerReportePdfSsrs")]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ReporteExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<ReporteDTO> f_job_obtenerReportePdfSsrs(int idReporte, int idObjeto)
        {
            // Both ids come straight from the route and are bound as ints, so a non-numeric
            // segment doesn't match this action. The awaited result is JSON text deserialized
            // below, with no local error handling.
            var respuesta = await a_util.f_job_obtenerReportePdfSsrs(idReporte, idObjeto);

            return JsonConvert.DeserializeObject<ReporteDTO>(respuesta);
        }

        /// <summary>
        /// Recupera un reporte DOC de la respectiva operación
        /// </summary>
        /// <returns></returns>
        [HttpPost()]
        [BearerAuthFilter]
        [Route("documentopdf")]
        public async Task<JObject> f_job_obteneDocumentoPDF()
        {
            // The body is read as a string and passed on untouched; no DTO binding happens for
            // this action.
            var json = await Request.Content.ReadAsStringAsync();


            var utiServ = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            // The absolute URL joins the caller's IP in an "[ip] [url]" origin text stored with
            // the registered request.
            var url = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;

            var a_usuario = new Usuario();
            var a_int_idUsuario = a_usuario.f_int_obtenerIdUsuario();

            var a_miscelanea = new MiscelaneaWS();
            // The returned id is needed later to mark this request as failed in the catch block.
            int reqId = utiServ.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + url + "]", c_str_modulo, "f_job_obtenerReportePDF", json);

            var resp = "";

            try
            {
                var utilitario = new Utilitario(a_int_idUsuario, a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());
                // On success the document JSON from Utilitario is returned as is; this method
                // marks the request only on failure.
                resp = utilitario.f_str_obtenerDocumentoPDF(json);
            }
            catch (Exception ex)
            {
                // The error response is built with null data, the exception message and the ERROR
                // code, then turned to text so both paths reach the same JObject.Parse.
                resp = a_miscelanea.f_job_armarRespuesta(null, ex.Message, Respuestas.ERROR).ToString();
                utiServ.s_marcarRespuestaPeticion(reqId, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
            }

            // Parsing is outside the try, so whatever Utilitario returns must be JSON object text
            // or this line throws from the action.
            return JObject.Parse(resp);
        }

        /// <summary>
        /// Triggers a resend of stored requests through Utilitario; unlike its neighbours it
        /// registers nothing with the tracking service.
        /// </summary>
        [HttpGet()]
        [BearerAuthFilter]
        [Route("reenvio")]
        public JArray f_job_reenviarPeticiones()
        {
            var resp = "";

            var utiServ = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;

            var a_usuario = new Usuario();
            var a_int_idUsuario = a_usuario.f_int_obtenerIdUsuario();

            var a_miscelanea = new MiscelaneaWS();

            try
            {
                var utilitario = new Utilitario(a_int_idUsuario, a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());
                // Utilitario returns JSON array text, and the error path below also builds an
                // array, so JArray.Parse at the end gets an array either way.
                resp = utilitario.f_str_reenviarPeticiones();
            }
            catch (Exception ex)
            {
                resp = MiscelaneaWS.f_jar_armarRespuestaError(ex.Message).ToString();
            }

            return JArray.Parse(resp);
        }

        /// <summary>
        /// Genera una entrada en tabla para su procesamiento posterior 
        /// </summary>
        /// <returns></returns>
        [SwaggerResponse(HttpStatusCode.OK, "Ejecución de reporte masivo correcta.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost()]
        [BearerAuthFilter]
        [Route("documentoMasivoZip")]
        public async Task<JObject> f_job_documentoMasivoZip()
        {
            // Raw body forwarded to the mass-report routine, which per the summary stores an entry
            // for later processing.
            var json = await Request.Content.ReadAsStringAsync();


            var utiServ = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;

            var a_usuario = new Usuario();
            var a_int_idUsuario = a_usuario.f_int_obtenerIdUsuario();

            var a_miscelanea = new MiscelaneaWS();
            // Registered under its own method name, with the raw body as payload, so the stored
            // request can be matched to this endpoint.
            int reqId = utiServ.f_int_registrarPeticion(a_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + url + "]", c_str_modulo, "f_job_documentoMasivoZip", json);

            var resp = "";

            try
            {
                var utilitario = new Utilitario(a_int_idUsuario, a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());
                // Result text is returned as is; only the failure path marks the tracked request.
                resp = utilitario.f_str_ejecutarReporteMasivo(json);
            }
            catch (Exception ex)
            {
                resp = a_miscelanea.f_job_armarRespuesta(null, ex.Message, Respuestas.ERROR).ToString();
                utiServ.s_marcarRespuestaPeticion(reqId, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
            }

            return JObject.Parse(resp);
        }

        /// <summary>
        /// Ejecuta generación de archivos mediante hilo independiente y retorna hashkey
        /// </summary>
        /// <returns></returns>
        [HttpPost()]
        [BearerAuthFilter]
        [Route("descargaMasiva")]
        public async Task<JObject> f_job_descargaMasiva()
        {
            // The request body is read before the work starts, since it is both stored with the
            // registration and handed to the background generation.
            var json = await Request.Content.ReadAsStringAsync();


            var utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            var a_usuario = new Usuario();
            var a_int_idUsuario = a_usuario.f_int_obtenerIdUsuario();

            var t_miscelanea = new MiscelaneaWS();
            // Registration happens before generation starts, so a failure while starting can still
            // be marked against this id.
            int t_int_idRpeticion = utilizacion.f_int_registrarPeticion(a_int_idUsuario, "[" + t_miscelanea.GetUserIP() + "] [" + url + "]", c_str_modulo, "f_job_descargaMasiva", json);

            var t_str_respuesta = string.Empty;

            try
            {
                var utiServ = new Utilitario(a_int_idUsuario, a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());
                // The start routine is awaited, but per the summary the file generation itself
                // runs on an independent thread; what comes back is the response text that
                // identifies the job.
                t_str_respuesta = await utiServ.f_str_iniciarReporteMasivoAsync(json);
            }
            catch (Exception ex)
            {
                t_str_respuesta = t_miscelanea.f_job_armarRespuesta(null, ex.Message, Respuestas.ERROR).ToString();
                utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
            }

            // The response must be a JSON object text; this parse sits outside the try.
            return JObject.Parse(t_str_respuesta);
        }

        /// <summary>
        /// Retorna estado de la generación de documento en hilo independiente
        /// </summary>
        /// <returns></returns>
        [HttpGet()]
        [BearerAuthFilter]
        [Route("estadoDescarga/{keyGen}")]
        public JObject f_job_estadoDescarga(string keyGen)
        {
            // Local instances shadow the controller fields of the same names inside this method.
            IUtilizacionServicios a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            MiscelaneaWS a_miscelanea = new MiscelaneaWS();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            IUsuario a_usuario = new Usuario();
            int idUsuario = a_usuario.f_int_obtenerIdUsuario();

            // The key itself is stored as the request payload; nameof keeps the stored method name
            // in step if the method is renamed.
            int idPeticion = a_utilizacion.f_int_registrarPeticion(idUsuario, $"[{a_miscelanea.GetUserIP()}] [{url}]", c_str_modulo, nameof(f_job_estadoDescarga), keyGen);
            string l_str_respuesta = "";

            try
            {
                Utilitario utiServ = new Utilitario(idUsuario, a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());

                // Looks up the status of the generation identified by keyGen and returns it as
                // JSON text.
                l_str_respuesta = utiServ.f_str_estadoDescarga(keyGen);

                // Success is logged as OK|requestId|status text, so the stored record holds the
                // exact status the client received.
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, true, $"{respuesta.OK}|{idPeticion.ToString()}|{l_str_respuesta}");
            }
            catch (Exception ex)
            {
                l_str_respuesta = a_miscelanea.f_job_armarRespuesta(null, ex.Message, Respuestas.ERROR).ToString();
                // Failure stores ERROR with message and stack trace, while the client gets only
                // the message inside the error object.
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
            }

            return JObject.Parse(l_str_respuesta);
        }

        /// <summary>
        /// Calcular los archivos para saber su tamaño
        /// </summary>
        /// <returns></returns>
        [HttpPost()]
        [BearerAuthFilter]
        [Route("adjunto/calcularTamano")]
        public IHttpActionResult f_calcularTamanoAdjuntos()
        {
            IUtilizacionServicios a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            IUsuario a_usuario = new Usuario();
            int l_int_idUsuario = a_usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS a_miscelanea = new MiscelaneaWS();
            // Empty payload, since this action reads no body.
            int idPeticion = a_utilizacion.f_int_registrarPeticion(l_int_idUsuario, $"[{a_miscelanea.GetUserIP()}] [{url}]", c_str_modulo, nameof(f_calcularTamanoAdjuntos), string.Empty);

            try
            {
                Utilitario utiServ = new Utilitario(l_int_idUsuario, a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());

                // The computed sizes are returned inside Ok, so success yields HTTP 200 with the
                // JSON.
                return Ok(utiServ.f_job_calcularTamanoAdjuntos());
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
                // Errors also go back as HTTP 200; callers have to inspect the body's status code
                // rather than the HTTP status.
                return Ok(a_miscelanea.f_job_armarRespuesta(null, ex.Message, Respuestas.ERROR));
            }
        }

        /// <summary>
        /// Obtener texto de acuerdo al key.
        /// </summary>
        /// <param name="p_str_key">Key asociado al texto</param>
        /// <returns>Retorna Json con el Texto</returns>
        [HttpGet()]
        [BearerAuthFilter]
        [Route("recursos/{p_str_archivo}/{p_str_key}")]
        public IHttpActionResult f_recursoTexto(string p_str_archivo, string p_str_key)
        {
            IUtilizacionServicios a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            Usuario a_usuario = new Usuario();
            // Here the user id comes from the m_int_idUsuario member and the IP from the static
            // helper, instead of the instance calls used above.
            int reqId = a_utilizacion.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_recursoTexto), string.Empty);

            try
            {
                // The parameterless constructor is used, so no user id, eid or uid reaches this
                // lookup.
                Utilitario utiServ = new Utilitario();

                // Looks up the text stored under the key inside the named resource file.
                return Ok(utiServ.f_job_obtenerTextoRecurso(p_str_archivo, p_str_key));

            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(reqId, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
                // Like the other IHttpActionResult actions, an error is wrapped in Ok and so is
                // returned with HTTP 200.
                return Ok(MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }

        /// <summary>
        /// Obtener texto de acuerdo al key.
        /// </summary>
        /// <returns>Retorna Json con el Texto</returns>
        [HttpGet()]
        [BearerAuthFilter]
        [Route("recursos/{p_str_archivo}")]
        public IHttpActionResult f_recursosXArchivo(string p_str_archivo)
        {
            IUtilizacionServicios a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            Usuario a_usuario = new Usuario();
            int reqId = a_utilizacion.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_recursosXArchivo), string.Empty);

            try
            {
                Utilitario utiServ = new Utilitario();

                // Returns every entry of the named resource file rather than a single key.
                return Ok(utiServ.f_job_obtenerRecursosXArchivo(p_str_archivo));

            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(reqId, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
                return Ok(MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }

        /// <summary>
        /// Obtener adjuntos por tabla
        /// </summary>
        /// <returns>Retorna Json con el adjuntos</returns>
        [HttpGet()]
        [BearerAuthFilter]
        [Route("adjuntos/{p_str_tabla}/{p_str_id}")]
        public IHttpActionResult f_obtenerAdjuntosXtabla(string p_str_tabla, string p_str_id)
        {
            JObject l_job_adjuntos;
            IUtilizacionServicios a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            Usuario a_usuario = new Usuario();
            int reqId = a_utilizacion.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_obtenerAdjuntosXtabla), string.Empty);

            try
            {
                // Built from the member values of the user object rather than its getter methods.
                IUtilitario utiServ = new Utilitario(a_usuario.m_int_idUsuario, a_usuario.m_str_eid, a_usuario.m_str_uid);
                l_job_adjuntos = utiServ.f_job_obtenerAdjuntosXtabla(p_str_tabla, p_str_id);

                // The full attachments JSON is stored with the OK marker, so the tracked request
                // records what was returned.
                a_utilizacion.s_marcarRespuestaPeticion(reqId, true, $"{respuesta.OK}|{l_job_adjuntos}");

                return Ok(l_job_adjuntos);
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(reqId, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
                // The array-form error builder is used even though success returns an object, so
                // clients see different JSON shapes on success and failure.
                return Ok(MiscelaneaWS.f_jar_armarRespuestaError(ex.Message));
            }
        }
        /// <summary>
        /// Obtener la Imagen del Reporte
        /// </summary>
        /// <returns></returns>
        [HttpGet()]
        [BearerAuthFilter]
        [Route("adjuntos/reporte/imagen")]
        public HttpResponseMessage f_obtenerImagenReporteXNombre()
        {
            samcore.Modelos.Utilitario.ArchivoModel record;
            string l_str_respuesta;

            IUtilizacionServicios a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            Usuario a_usuario = new Usuario();
            int reqId = a_utilizacion.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_obtenerImagenReporteXNombre), string.Empty);

            // The response starts as 200 and each branch below changes its status and content as
            // needed before it is returned.
            var response = new HttpResponseMessage(HttpStatusCode.OK);
            try
            {
                IUtilitario utiServ = new Utilitario(a_usuario.m_int_idUsuario, a_usuario.m_str_eid, a_usuario.m_str_uid);
                // The image name comes from the imageName query parameter; if it is absent, null
                // is passed on to the lookup.
                record = utiServ.f_obj_obtenerImagenReporteXNombre(HttpContext.Current.Request.QueryString["imageName"]);

                if (record != null)
                {
                    // The helper receives the response by ref and fills its content with the file
                    // bytes and file name.
                    MiscelaneaWS.f_cargarArchivoResponse(ref response, record.Contenido, record.Nombre, null, false);

                    // Clearing the bytes after they went into the response keeps the logged JSON
                    // down to the file's metadata.
                    record.Contenido = null;
                    l_str_respuesta = JObject.FromObject(record).ToString();
                }
                else
                {
                    // A missing image gives a JSON body with 404 in both Status and StatusCode,
                    // and the HTTP status is changed to match.
                    l_str_respuesta = JObject.FromObject(new ReportServiceBaseReponse()
                    {
                        Status = HttpStatusCode.NotFound.ToString(),
                        StatusCode = (int)HttpStatusCode.NotFound
                    }).ToString();

                    response.StatusCode = HttpStatusCode.NotFound;
                    response.Content = new StringContent(l_str_respuesta, Encoding.UTF8, "application/json");
                }

                // Both the found and the not-found outcomes are logged as OK, since neither threw.
                this.a_utilizacion.s_marcarRespuestaPeticion(reqId, true, $"{respuesta.OK}|{l_str_respuesta}");

            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(reqId, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
                // Any exception turns the response into a 500 with a JSON body carrying the
                // message, whatever content was set earlier.
                response.StatusCode = HttpStatusCode.InternalServerError;
                response.Content = new StringContent
                (
                    JObject.FromObject(
                        new ReportServiceBaseReponse()
                        {
                            StatusCode = (int)HttpStatusCode.InternalServerError,
                            Status = HttpStatusCode.InternalServerError.ToString(),
                            Message = ex.Message
                        }
                    ).ToString()
                    , Encoding.UTF8
                    , "application/json"
                );
            }
            // The same response object is returned from every path, already holding the status and
            // content that path chose.
            return response;
        }
        /// <summary>
        /// Obtener Archivo por Id
        /// </summary>
        /// <returns></returns>
        [HttpGet()]
        [BearerAuthFilter]
        [Route("adjuntos/idArchivo/{p_int_idArchivo}")]
        public HttpResponseMessage f_obtenerArchivoXId(int p_int_idArchivo)
        {
            // Same flow as the image endpoint, but the file is found by its numeric id from the
            // route.
            samcore.Modelos.Utilitario.ArchivoModel record;
            string l_str_respuesta;

            IUtilizacionServicios a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            Usuario a_usuario = new Usuario();
            int reqId = a_utilizacion.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_obtenerArchivoXId), string.Empty);

            var response = new HttpResponseMessage(HttpStatusCode.OK);
            try
            {
                IUtilitario utiServ = new Utilitario(a_usuario.m_int_idUsuario, a_usuario.m_str_eid, a_usuario.m_str_uid);
                record = utiServ.f_obj_obtenerArchivoXId(p_int_idArchivo);

                if (record != null)
                {
                    // The file bytes and name go into the response first; Contenido is cleared
                    // afterwards so only metadata is logged.
                    MiscelaneaWS.f_cargarArchivoResponse(ref response, record.Contenido, record.Nombre, null, false);

                    record.Contenido = null;
                    l_str_respuesta = JObject.FromObject(record).ToString();
                }
                else
                {
                    l_str_respuesta = JObject.FromObject(new ReportServiceBaseReponse()
                    {
                        Status = HttpStatusCode.NotFound.ToString(),
                        StatusCode = (int)HttpStatusCode.NotFound
                    }).ToString();

                    // A null record means no file with that id; the caller gets a JSON 404 instead
                    // of file content.
                    response.StatusCode = HttpStatusCode.NotFound;
                    response.Content = new StringContent(l_str_respuesta, Encoding.UTF8, "application/json");
                }

                // Logged as OK whether or not the file was found.
                this.a_utilizacion.s_marcarRespuestaPeticion(reqId, true, $"{respuesta.OK}|{l_str_respuesta}");

            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(reqId, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
                // Exceptions give a 500 with the message in a JSON body.
                response.StatusCode = HttpStatusCode.InternalServerError;
                response.Content = new StringContent
                (
                    JObject.FromObject(
                        new ReportServiceBaseReponse()
                        {
                            StatusCode = (int)HttpStatusCode.InternalServerError,
                            Status = HttpStatusCode.InternalServerError.ToString(),
                            Message = ex.Message
                        }
                    ).ToString()
                    , Encoding.UTF8
                    , "application/json"
                );
            }
            return response;
        }

        /// <summary>
        /// Takes a multipart upload of a single file and stores it through Utilitario as a
        /// temporary file.
        /// </summary>
        [HttpPost()]
        [BearerAuthFilter]
        [Route("adjuntos/subir/archivoTemporal")]
        public IHttpActionResult f_job_subirArchivoTemporal()
        {
            JObject rjo;

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            // Uses the controller's fields set in the constructor, not locally created services.
            var reqId = a_utilizacion.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_job_subirArchivoTemporal), string.Empty);

            try
            {
                var request = HttpContext.Current.Request;
                // With no file, the action returns 400 before any mark is made on the registered
                // request.
                if (request.Files.Count == 0)
                {
                    return BadRequest("No file uploaded");
                }

                // Only the first posted file is processed; any further files are ignored.
                var file = request.Files[0];
                // Path.GetFileName keeps only the name part when a client sends a full path.
                var fileName = Path.GetFileName(file.FileName);
                // The identifier is an ordinary form field posted with the file; it is null if the
                // form doesn't include it.
                var identificador = request.Form["identificador"];

                // convert HttpPostedFile to byte array
                byte[] fileData;
                using (var reader = new BinaryReader(file.InputStream))
                {
                    // Reads exactly ContentLength bytes; disposing the BinaryReader also closes
                    // the posted file's stream.
                    fileData = reader.ReadBytes(file.ContentLength);
                }

                // The file bytes, the cleaned name and the identifier go to Utilitario, which
                // returns a JSON object that is logged and returned.
                rjo = a_util.f_obj_subirArchivoTemporal(fileData, fileName, identificador);

                a_utilizacion.s_marcarRespuestaPeticion(reqId, true, $"{respuesta.OK}|{rjo}");

                return Ok(rjo);
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(reqId, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
                // Errors come back as a 200 with the array-form error body.
                return Ok(MiscelaneaWS.f_jar_armarRespuestaError(ex.Message));
            }
        }

        //Servicio para comprimir logs
        [SwaggerResponse(HttpStatusCode.OK, "Los archivos se comprimieron de forma exitosa.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet()]
        [BearerAuthFilter]
        [Route("comprimirLogs/{fechaCompresion}")]
        public IHttpActionResult f_logComprimir(string fechaCompresion)
        {

            // Compresses log files according to the date text given in the route.
            IUtilizacionServicios a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            Usuario a_usuario = new Usuario();
            int reqId = a_utilizacion.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_obtenerAdjuntosXtabla), string.Empty);

            try
            {
                IUtilitario utiServ = new Utilitario(a_usuario.m_int_idUsuario, a_usuario.m_str_eid, a_usuario.m_str_uid);
                // MapPath("~") gives the physical root folder of the web app, which Utilitario
                // uses as the base for finding the logs; the date text is passed on as received.
                utiServ.f_vd_logComprimir(HttpContext.Current.Server.MapPath("~"), fechaCompresion);

            }
            catch (Exception ex)
            {
                // On error no failure mark is made here; the message goes back in the array-form
                // error body with HTTP 200.
                return Ok(MiscelaneaWS.f_jar_armarRespuestaError(ex.Message));
            }

            // Success returns an empty 200 with no body.
            return Ok();
        }

        //Servicio para eliminar las carpetas dentro de la carpeta temporal.
        [SwaggerResponse(HttpStatusCode.OK, "Los archivos se eliminaron de forma exitosa.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet()]
        [BearerAuthFilter]
        [Route("eliminarTemp")]
        public IHttpActionResult f_eliminarTemp()
        {

            // Deletes the folders inside the temporary folder; success returns an empty 200.
            IUtilizacionServicios a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            Usuario a_usuario = new Usuario();
            int reqId = a_utilizacion.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_obtenerAdjuntosXtabla), string.Empty);

            try
            {
                IUtilitario utiServ = new Utilitario(a_usuario.m_int_idUsuario, a_usuario.m_str_eid, a_usuario.m_str_uid);
                // Utilitario does the deletion itself; this action passes it nothing beyond the
                // user context.
                utiServ.f_vd_eliminarTemp();

            }
            catch (Exception ex)
            {
                return Ok(MiscelaneaWS.f_jar_armarRespuestaError(ex.Message));
            }

            return Ok();
        }

        //Servicio de ejecución del shortcut de Mostrar Orden Cliente
        [SwaggerResponse(HttpStatusCode.OK, "Los archivos se eliminaron de forma exitosa.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet()]
        [BearerAuthFilter]
        [Route("mostrarOrden")]
        public JToken f_mostrarOrd()
        {
            // Returns the order-display shortcut data; the JToken return type lets success return
            // an array and failure return whatever token the error builder produces.
            string jsonRespuesta;

            var utiServ = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            var a_usuario = new Usuario();

            var reqId = utiServ.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_mostrarOrd), string.Empty);
            try
            {
                var utilitario = new Utilitario(a_usuario.m_int_idUsuario, a_usuario.m_str_eid, a_usuario.m_str_uid);
                jsonRespuesta = utilitario.f_job_mostrarOrd();
                // Success is marked OK with no payload, so the returned data isn't copied into the
                // request log.
                utiServ.s_marcarRespuestaPeticion(reqId, true, $"{respuesta.OK}|");
                // Utilitario's result must be JSON array text.
                return JArray.Parse(jsonRespuesta);
            }
            catch (Exception ex)
            {
                // The failure path doesn't mark the registered request; the error is returned as a
                // parsed token.
                return JToken.Parse(MiscelaneaWS.f_jar_armarRespuestaError(ex.Message).ToString());
            }
        }
        //Shortcut Parámetros
        [SwaggerResponse(HttpStatusCode.OK, "Los archivos se eliminaron de forma exitosa.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet()]
        [BearerAuthFilter]
        [Route("mostrarOrden/{infoBasica}")]
        public JToken f_mostrarOrd(string infoBasica)
        {
            // Overload reached by the longer route, which adds the infoBasica segment; the route,
            // not the parameter list, decides which overload Web API picks.
            string jsonRespuesta;


            var utiServ = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            var a_usuario = new Usuario();

            var reqId = utiServ.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_mostrarOrd), string.Empty);
            try
            {
                var utilitario = new Utilitario(a_usuario.m_int_idUsuario, a_usuario.m_str_eid, a_usuario.m_str_uid);
                // The infoBasica segment is passed through to Utilitario untouched.
                jsonRespuesta = utilitario.f_job_mostrarOrd(infoBasica);
                utiServ.s_marcarRespuestaPeticion(reqId, true, $"{respuesta.OK}|");
                return JArray.Parse(jsonRespuesta);
            }
            catch (Exception ex)
            {
                return JToken.Parse(MiscelaneaWS.f_jar_armarRespuestaError(ex.Message).ToString());
            }
        }


        //Ejecución de sp a través de la API
        [HttpGet()]
        [BearerAuthFilter]
        [Route("mobsp/{nombreSP}")]
        public JToken f_str_ejecutarSP(string nombreSP)
        {
            // Runs the stored procedure named in the route segment for the current user.
            string jsonRespuesta;

            var utiServ = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var url = HttpContext.Current.Request.Url.AbsoluteUri;

            var a_usuario = new Usuario();

            var reqId = utiServ.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", c_str_modulo, nameof(f_mostrarOrd), string.Empty);
            try
            {
                var utilitario = new Utilitario(a_usuario.m_int_idUsuario, a_usuario.m_str_eid, a_usuario.m_str_uid);
                // The procedure name from the route and the user's id as a string go to
                // Utilitario, which returns JSON array text.
                jsonRespuesta = utilitario.f_job_ejecutarSP(nombreSP, a_usuario.m_int_idUsuario.ToString());
                utiServ.s_marcarRespuestaPeticion(reqId, true, $"{respuesta.OK}|");
                return JArray.Parse(jsonRespuesta);
            }
            catch (Exception ex)
            {
                // Failures return the array-form error body, parsed as a JArray.
                return JArray.Parse(MiscelaneaWS.f_jar_armarRespuestaError(ex.Message).ToString());
            }

        }
        //Ejecutar Sp Con Parámetros
        /// <summary>
        /// Ejecutar un procedimiento almacenado
        /// </summary>
        /// <returns></returns>
        [System.Web.Http.HttpPost()]
        [BearerAuthFilter]
        [Route("mobspParametros")]
        [LogRequest(modulo: "util", metodo: "f_job_ejecutarSpParametros")]
        [SwaggerRequestExample(typeof(EjecutarSpRequest), typeof(EjecutarSpRequestExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public JToken f_job_ejecutarSpParametros([System.Web.Http.FromBody]EjecutarSpRequest p_obj_request)
        {
            // Unlike most actions, this one registers nothing through IUtilizacionServicios in its
            // body.
            try
            {
                // A null request or a null parametros list gives an empty list; each item becomes
                // a (clave, valor) pair, in order, with duplicate keys kept. For example, two
                // items {clave:"a", valor:"1"} and {clave:"b", valor:"2"} become [("a","1"),
                // ("b","2")].
                List<KeyValuePair<string, string>> listaParametros = (p_obj_request?.parametros ?? new List<ParametroSpRequest>()).Select(p => new KeyValuePair<string, string>(p.clave, p.valor)).ToList();

                // This uses the controller's user and a_util, so the procedure runs with the user
                // resolved in the constructor; a null request reaches nombreSp here and throws,
                // and the catch turns that into the error array.
                string jsonRespuesta = a_util.f_job_ejecutarSP(p_obj_request.nombreSp, this.a_usuario.m_int_idUsuario.ToString(), listaParametros);
                return JArray.Parse(jsonRespuesta);
            }
            catch (Exception ex)
            {
                // Any exception, including a null request, comes back as the array-form error
                // body.
                return JArray.Parse(MiscelaneaWS.f_jar_armarRespuestaError(ex.Message).ToString());
            }
        }

        //Servicio navegación log
        [BearerAuthFilter]
        [System.Web.Http.HttpPost()]
        [Route("log")]
        public IHttpActionResult f_registrarLogAplicacion(RegistrarErroresRequest p_obj_log)
        {
            // Stores a client-side log entry through Utilitario and returns its JSON result.
            string jsonRespuesta;

            var url = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;

            var a_usuario = new Usuario();
            // Registered under the "gen" module, not "util", with the log object's ToString() as
            // payload.
            var reqId = a_utilizacion.f_int_registrarPeticion(a_usuario.m_int_idUsuario, "[" + a_miscelanea.GetUserIP() + "] [" + url + "]", "gen", nameof(f_registrarLogAplicacion), $"{p_obj_log.ToString()}");

            try
            {
                //Obtiene los parametros del request que se recibio
                var requestUri = new Uri(url);
                var queryParams = HttpUtility.ParseQueryString(requestUri.Query);

                // Utilitario stores the entry and returns JSON object text.
                jsonRespuesta = a_util.f_registrarLogAplicacion(p_obj_log);

                // The OK record contains the full response text.
                a_utilizacion.s_marcarRespuestaPeticion(reqId, true, $"{respuesta.OK}|{jsonRespuesta}");
            }
            catch (Exception ex)
            {
                // The error object holds the message and ERROR code; the failure mark stores the
                // stack trace as well.
                jsonRespuesta = a_miscelanea.f_job_armarRespuesta(null, ex.Message, Respuestas.ERROR).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(reqId, false, $"{samcore.respuesta.ERROR}|{ex.Message}|{ex.StackTrace}");
            }
            // Both paths put JSON object text into jsonRespuesta; parsing happens outside the try,
            // so malformed text would throw here.
            return Ok(JObject.Parse(jsonRespuesta));
        }
    }
}
