/*
 * Exposes document endpoints under api/docs that create, send, confirm and query documents by
 * handing the raw JSON body or a route value to a Documentos instance and turning its string
 * result into a JSON response. Most actions follow one sequence: read the body, resolve the
 * logged-in user through Usuario, register the call with the service-usage object from
 * FabricaUtilizacionServicios using client IP and URL, build Documentos from the user's id, Eid
 * and Uid, call one business method, and then mark the registered call as success or error. Within
 * those try blocks an exception becomes a JSON answer from f_job_armarRespuesta, so the client
 * receives a normal body carrying the message. Actions decorated with LogRequest skip the manual
 * registration and use the a_documento instance built in the constructor.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Models.Miscelanea;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SAMMAPI.ActionFilters;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Documentos;
using SAMMAPI.Models.DTO.Documentos.Examples;
using SAMMAPI.Models.Response;
using samcore;
using System;
using System.Collections.Generic;
using System.Net;
using System.Web;
using System.Web.Http;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;

namespace Controllers.Documentos
{
    /// <summary>
    /// Authorize on the class applies to every action, so each route needs an authenticated caller
    /// before any user lookup runs. The two actions that also carry BearerAuthFilter apply that
    /// filter on top of this one.
    /// </summary>
    [Authorize]
    [RoutePrefix("api/docs")]
    public class DocumentosController : ApiController
    {
        /// <summary>
        /// Built once per controller instance in the constructor. Only the LogRequest actions
        /// (solicitud, bandejaServicios and listaServicio) read it; every other action builds its
        /// own Documentos inside its try block.
        /// </summary>
        private readonly IDocumentos a_documento;
        /// <summary>
        /// Kept so the constructor can read the id, Eid and Uid for a_documento. The other actions
        /// create a separate Usuario each time instead of using this field.
        /// </summary>
        private readonly Usuario a_usuario;
        /// <summary>
        /// Module code given to f_int_registrarPeticion by the create, send and confirm actions and
        /// by flujosDocumento. The campos, evaluaciones and cotizacion query actions pass the
        /// literal "doc" instead, and listarRepuestos passes "equipos".
        /// </summary>
        private const string c_str_modulo = "doc";
       
        /// <summary>
        /// Web API creates a controller for each request, so the user values captured here belong
        /// to the caller of the current request.
        /// </summary>
        public DocumentosController()
        {
            a_usuario = new Usuario();
            // The id, Eid and Uid are read once and fixed into a_documento for the life of this
            // controller. No check on the id is made here, so a non-positive id is passed through
            // unchanged.
            a_documento = new Documentos(a_usuario.f_int_obtenerIdUsuario(), a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());
        }

        /// <summary>
        /// Creates a solicitud. Logging comes from the LogRequest attribute rather than the
        /// register/mark pair, and there is no try/catch, so an exception from Documentos or from
        /// deserialization leaves the action. The bound DTO parameter documents the contract for
        /// Swagger, but the action never reads it.
        /// </summary>
        [HttpPost]
        [Route("solicitud")]
        [LogRequest("doc", "f_jar_crearSolicitud", false, true, true, true)]
        [SwaggerRequestExample(typeof(DocumentosSolicitudDTO), typeof(DocumentosSolicitudExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(DocumentCreationExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async System.Threading.Tasks.Task<List<BaseResponse>> f_jar_crearSolicitud([FromBody] DocumentosSolicitudDTO request)
        {
            // The raw body text is fetched through the helper instead of reserialising the bound
            // DTO, so Documentos receives the JSON exactly as the client sent it.
            string t_str_request = await MiscelaneaWS.f_str_obtenerBodyRequest();
            // Uses the shared a_documento, so the user identity is the one captured when the
            // controller was constructed.
            string t_str_response = a_documento.f_str_crearSolicitud(t_str_request);
            // The Documentos result must be a JSON array whose items fit BaseResponse. An object
            // or invalid text makes DeserializeObject throw, and nothing here catches that.
            return JsonConvert.DeserializeObject<List<BaseResponse>>(t_str_response);
        }


        /// <summary>
        /// Creates an entrada document from the raw body and returns a JSON array. Unlike most
        /// create actions, it first requires a positive user id; otherwise it answers with a
        /// one-element error array without building Documentos.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("entrada")]
        public async System.Threading.Tasks.Task<JArray> f_jar_crearEntrada()
        {
            // The body is read first so that the same text is both stored by
            // f_int_registrarPeticion and passed to f_str_crearEntrada.
            string t_str_request = await Request.Content.ReadAsStringAsync();
            // Starts empty and is replaced on every branch below before JArray.Parse reads it.
            string t_str_respuesta = "";
            // The id returned by f_int_registrarPeticion is the handle that
            // s_marcarRespuestaPeticion later uses to close the same record, so both calls must
            // use this one object.
            IUtilizacionServicios l_us = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            // The full absolute URI, including any query string, goes into the request
            // description.
            string t_str_direccion = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario l_usu = new Usuario();
            // The later check treats zero or a negative value as "no matching user".
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();
            IMiscelaneaWS l_msws = new MiscelaneaWS();
            // Registration runs before the user check, so calls from unknown users are recorded as
            // well. The description has the form "[client IP] [URL]", and the method name is given
            // as a literal string.
            int t_int_idWebService = l_us.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", c_str_modulo, "f_jar_crearEntrada", t_str_request);
            // Only ids above 0 reach Documentos; for example, an id of 0 goes straight to the else
            // branch.
            if (t_int_idUsuario > 0)
            {
                try
                {
                    // A fresh Documentos is built from this request's Usuario rather than using
                    // a_documento.
                    IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                    t_str_respuesta = l_doc.f_str_crearEntrada(t_str_request);
                    // The success record stores the enum name, a pipe and the full response. For
                    // example, a response of [{...}] is stored as exito|[{...}].
                    l_us.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_respuesta);
                }
                catch (Exception ex)
                {
                    // The single error object is wrapped in square brackets so that JArray.Parse
                    // below receives a one-element array, which has the same outer shape as a
                    // successful answer.
                    t_str_respuesta = "[" + l_msws.f_job_armarRespuesta(null, ex.Message).ToString() + "]";
                    // The record keeps the message and stack trace separated by pipes, while the
                    // client receives only the message.
                    l_us.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
                }
            }
            else
            {
                // The message includes the identity name from HttpContext, which is the name the
                // lookup failed to match.
                t_str_respuesta = "[" + l_msws.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name).ToString() + "]";
                // Here the stored text is the complete bracketed error array, because there is no
                // exception or stack trace to record.
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + t_str_respuesta);
            }
            // This runs after the record is already marked. If f_str_crearEntrada returns text
            // that is not a JSON array, Parse throws outside the try block.
            return JArray.Parse(t_str_respuesta);
        }

        /// <summary>
        /// Creates a salida document. The flow is the same as entrada, including the positive-id
        /// check and bracket-wrapped errors, but the business call is f_str_crearSalida.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("salida")]
        public async System.Threading.Tasks.Task<JArray> f_jar_crearSalida()
        {
            string t_str_request = await Request.Content.ReadAsStringAsync();
            string t_str_respuesta = "";
            IUtilizacionServicios l_us = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario l_usu = new Usuario();
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();
            IMiscelaneaWS l_msws = new MiscelaneaWS();
            // Registered under the name f_jar_crearSalida with the raw body as its payload.
            int t_int_idWebService = l_us.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", c_str_modulo, "f_jar_crearSalida", t_str_request);
            if (t_int_idUsuario > 0)
            {
                try
                {
                    IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                    // The returned string is stored in the success record and must be a JSON array
                    // for the final parse.
                    t_str_respuesta = l_doc.f_str_crearSalida(t_str_request);
                    l_us.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_respuesta);
                }
                catch (Exception ex)
                {
                    // The error object is wrapped in brackets to keep the array shape that
                    // JArray.Parse expects.
                    t_str_respuesta = "[" + l_msws.f_job_armarRespuesta(null, ex.Message).ToString() + "]";
                    l_us.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
                }
            }
            else
            {
                // An unknown user produces the same one-element error array as in entrada, naming
                // the identity from HttpContext.
                t_str_respuesta = "[" + l_msws.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name).ToString() + "]";
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + t_str_respuesta);
            }
            return JArray.Parse(t_str_respuesta);
        }

        /// <summary>
        /// Creates a gasto document. It uses the register, try and mark flow but has no user-id
        /// check, so Documentos is built with whatever id Usuario returned, including 0.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("gasto")]
        public async System.Threading.Tasks.Task<JArray> f_jar_crearGasto()
        {
            string t_str_request = await Request.Content.ReadAsStringAsync();
            string t_str_respuesta = "";
            IUtilizacionServicios l_us = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario l_usu = new Usuario();
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();
            IMiscelaneaWS l_msws = new MiscelaneaWS();
            // Registration stores the raw body before any processing, so the request is recorded
            // even if creation fails.
            int t_int_idWebService = l_us.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", c_str_modulo, "f_jar_crearGasto", t_str_request);
            try
            {
                // Building Documentos inside the try block means a failure during construction is
                // also turned into an error array and an error record.
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                t_str_respuesta = l_doc.f_str_crearGasto(t_str_request);
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_respuesta);
            }
            catch (Exception ex)
            {
                // Bracket wrapping keeps the failure answer an array, matching the JArray return
                // type.
                t_str_respuesta = "[" + l_msws.f_job_armarRespuesta(null, ex.Message).ToString() + "]";
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }
            return JArray.Parse(t_str_respuesta);
        }

        /// <summary>
        /// Creates an OT document with the same flow as gasto: no user-id check, a raw body passed
        /// to f_str_crearOT, and an array result.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("ot")]
        public async System.Threading.Tasks.Task<JArray> f_jar_crearOT()
        {
            string t_str_request = await Request.Content.ReadAsStringAsync();
            string t_str_respuesta = "";
            IUtilizacionServicios l_us = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario l_usu = new Usuario();
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();
            IMiscelaneaWS l_msws = new MiscelaneaWS();
            // Recorded under f_jar_crearOT with module c_str_modulo.
            int t_int_idWebService = l_us.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", c_str_modulo, "f_jar_crearOT", t_str_request);
            try
            {
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                t_str_respuesta = l_doc.f_str_crearOT(t_str_request);
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_respuesta);
            }
            catch (Exception ex)
            {
                // The exception message is wrapped as a one-element array so that the shape
                // matches success.
                t_str_respuesta = "[" + l_msws.f_job_armarRespuesta(null, ex.Message).ToString() + "]";
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }
            return JArray.Parse(t_str_respuesta);
        }

        /// <summary>
        /// Creates a cotizacion from a POST on "cotizacion". A GET on "cotizacion/{idCot}" is
        /// handled by f_str_infoCotizacion; the two share the path prefix but differ in verb and
        /// segment count.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("cotizacion")]
        public async System.Threading.Tasks.Task<JArray> f_jar_crearCOT()
        {
            string t_str_request = await Request.Content.ReadAsStringAsync();
            string t_str_respuesta = "";
            IUtilizacionServicios l_us = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario l_usu = new Usuario();
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();
            IMiscelaneaWS l_msws = new MiscelaneaWS();
            int t_int_idWebService = l_us.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", c_str_modulo, "f_jar_crearCOT", t_str_request);
            try
            {
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                // f_str_crearCOT must return a JSON array, since the action ends with
                // JArray.Parse.
                t_str_respuesta = l_doc.f_str_crearCOT(t_str_request);
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_respuesta);
            }
            catch (Exception ex)
            {
                // The same bracket wrapping as the other array-returning create actions.
                t_str_respuesta = "[" + l_msws.f_job_armarRespuesta(null, ex.Message).ToString() + "]";
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }
            return JArray.Parse(t_str_respuesta);
        }

        /// <summary>
        /// A GET on "enviar" still reads a request body and treats it as the payload. Both this
        /// action and the POST variant delegate to fp_str_enviarDocumentos, so their behaviour is
        /// identical apart from the verb.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet]
        [Route("enviar")]
        public async System.Threading.Tasks.Task<JObject> f_str_enviarDocumentos()
        {
            // Extrae el cuerpo de la solicitud.
            string t_str_request = await this.Request.Content.ReadAsStringAsync();

            // Devuelve la respuesta con el resultado de devolver la cadena de solicitud como un objeto 'JObject'.
            return JObject.Parse(this.fp_str_enviarDocumentos(t_str_request));
        }

        /// <summary>
        /// The POST variant of enviar. It shares fp_str_enviarDocumentos with the GET action, so
        /// any change there affects both.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("enviar")]
        public async System.Threading.Tasks.Task<JObject> f_str_enviarDocumentosPost()
        {
            // Extrae el cuerpo de la solicitud.
            string t_str_request = await this.Request.Content.ReadAsStringAsync();

            // Devuelve la respuesta con el resultado de devolver la cadena de solicitud como un objeto 'JObject'.
            return JObject.Parse(this.fp_str_enviarDocumentos(t_str_request));
        }

        /// <summary>
        /// Envía los documentos correspondiente al objeto de solicitud.
        /// </summary>
        /// <param name="t_str_request">Cadena que representa el objeto a solicitar.</param>
        /// <returns>Cadena que representa el objeto de respuesta.</returns>
        private string fp_str_enviarDocumentos(string t_str_request)
        {
            // Variables locales.
            string t_str_response = "";

            // Obtiene la interfaz de servicios genérica.
            IUtilizacionServicios l_uss = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            // Variables locales.
            string t_str_direccion = HttpContext.Current.Request.Url.AbsoluteUri;

            // Obtiene el usuario actualmente logeado.
            IUsuario l_usu = new Usuario();

            // Obtiene la identificación del usuario logeado.
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();

            // Obtiene la interfaz de utilización web services.
            IMiscelaneaWS l_msws = new MiscelaneaWS();

            // Variable local.
            int t_int_idWebService = l_uss.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", c_str_modulo, "f_str_enviarDocumentos", t_str_request);
            // The catch below produces a bare JSON object with no brackets, because both callers
            // parse the result with JObject.Parse.
            try
            {
                // Obtiene la interfaz de creación de documentos.
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());

                // Envía el documento.
                t_str_response = l_doc.f_str_enviarDocumentos(t_str_request);

                // Finaliza la peticion web service.
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_response);
            }
            catch (Exception ex)
            {
                // Devuelve una respuesta con la excepción capturada.
                t_str_response = l_msws.f_job_armarRespuesta(null, ex.Message).ToString();

                // Marca en la solicitud una respuesta de 'error'.
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }

            // Devuelve una cadena de respuesta.
            return t_str_response;
        }

        /// <summary>
        /// Confirms documents from the raw body and returns a JSON object rather than an array. On
        /// error, the f_job_armarRespuesta object is returned without bracket wrapping.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("confirma")]
        public async System.Threading.Tasks.Task<JObject> f_str_confirmarDocumentos()
        {
            // Extrae el cuerpo de la solicitud.
            string t_str_request = await this.Request.Content.ReadAsStringAsync();

            // Variable local.
            string t_str_response = "";

            // Obtiene la interfaz de servicios genérica.
            var l_uss = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            // Variables locales.
            string t_str_direccion = HttpContext.Current.Request.Url.AbsoluteUri;

            // Obtiene el usuario actualmente logeado.
            IUsuario l_usu = new Usuario();

            // Obtiene la identificación del usuario logeado.
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();

            // Obtiene la interfaz de utilización web services.
            var l_msws = new MiscelaneaWS();

            // Variable local.
            int t_int_idWebService = l_uss.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", c_str_modulo, "f_str_confirmarDocumentos", t_str_request);

            // Documentos is built inside the try block, so construction failures are also reported
            // through the error object and the error record.
            try
            {
                // Obtiene la interfaz de creación de documentos.
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());

                // Confirma los documentos.
                t_str_response = l_doc.f_str_confirmarDocumentos(t_str_request);

                // Finaliza la peticion web service.
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_response);
            }
            catch (Exception ex)
            {
                // Devuelve una respuesta con la excepción capturada.
                t_str_response = l_msws.f_job_armarRespuesta(null, ex.Message).ToString();

                // Marca en la solicitud una respuesta de 'error'.
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }

            // Devuelve una cadena de respuesta.
            return JObject.Parse(t_str_response);
        }

        /// <summary>
        /// Queries the fields for a subtipo taken from the route. Query-string pairs from the same
        /// request are forwarded as well, and the result must be a JSON object.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet]
        [Route("campos/{subtipo}")]
        public JObject f_str_consultarCampos(string subtipo)
        {
            // Empty until either the try or the catch assigns it; JObject.Parse at the end reads
            // the assigned value.
            var t_str_response = "";

            var l_uss = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = HttpContext.Current.Request.Url.AbsoluteUri;

            // The query-string list is collected before registration and passed unchanged to
            // f_str_consultarCampos together with subtipo. It is not part of the stored payload.
            List<KeyValuePair<string, string>> t_lst_queryStrings = MiscelaneaWS.f_lst_obtenerQueryStrings();

            IUsuario l_usu = new Usuario();
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();

            var l_msws = new MiscelaneaWS();
            // Only subtipo is stored as the payload; the full URL in the description still shows
            // the query string.
            int t_int_idWebService = l_uss.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", "doc", "f_str_consultarCampos", subtipo);

            try
            {
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                // The business call receives both the route value and the query pairs, so
                // filtering is left to Documentos.
                t_str_response = l_doc.f_str_consultarCampos(subtipo, t_lst_queryStrings);
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_response);
            }
            catch (Exception ex)
            {
                // Without brackets, the error is a single object that matches the JObject return
                // type.
                t_str_response = l_msws.f_job_armarRespuesta(null, ex.Message).ToString();
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }

            // If f_str_consultarCampos returns an array or invalid JSON, this Parse throws outside
            // the try block.
            return JObject.Parse(t_str_response);
        }

        /// <summary>
        /// Queries evaluaciones for a subtipo from the route. It follows the same shape as campos
        /// but forwards no query-string values.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet]
        [Route("evaluaciones/{subtipo}")]
        public JObject f_str_consultarEvaluaciones(string subtipo)
        {
            var t_str_response = "";

            var l_uss = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = HttpContext.Current.Request.Url.AbsoluteUri;

            IUsuario l_usu = new Usuario();
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();

            var l_msws = new MiscelaneaWS();
            // Stores subtipo as the payload under the literal module "doc".
            int t_int_idWebService = l_uss.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", "doc", "f_str_consultarEvaluaciones", subtipo);

            try
            {
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                // The result must be a JSON object, because it is parsed with JObject.Parse at the
                // end.
                t_str_response = l_doc.f_str_consultarEvaluaciones(subtipo);
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_response);
            }
            catch (Exception ex)
            {
                // A failure returns a single error object, keeping the object shape.
                t_str_response = l_msws.f_job_armarRespuesta(null, ex.Message).ToString();
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }

            return JObject.Parse(t_str_response);
        }

        /// <summary>
        /// Lists the service tray for idProgramacion taken from the query string. LogRequest
        /// replaces the manual logging, the shared a_documento is used, and there is no try/catch,
        /// so errors leave the action.
        /// </summary>
        [Route("bandejaServicios")]
        [LogRequest("doc", "f_str_bandejaServicios", false, true, true, true)]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(BandejaServiciosExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<BandejaServiciosExample>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [HttpGet]
        public JArray f_str_bandejaServicios([FromUri] int idProgramacion = 0)
        {
            // When the query string omits idProgramacion, the default value of 0 is passed on; how
            // 0 is treated is decided inside f_str_bandejaServicios.
            string t_str_response = a_documento.f_str_bandejaServicios(idProgramacion);
            // The result must be a JSON array for Parse to succeed.
            return JArray.Parse(t_str_response);
        }

        /// <summary>
        /// Lists the services of an OT. idOT is bound as a string so that a non-numeric value still
        /// reaches the action and gets its own message.
        /// </summary>
        [Route("listaServicio/{idOT}")]
        [LogRequest("doc", "f_str_listaServicio", true, true, true, true)]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(AtributoExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [HttpGet]
        public JArray f_str_listaServicio(string idOT)
        {
            int t_int_idOT;

            // For example, "15" gives 15 and continues, while "15a" or an empty segment fails the
            // parse.
            if (!int.TryParse(idOT, out t_int_idOT))
            {
                // The exception message is the text of a datoNoExistente response object that
                // quotes the rejected value. The action has no catch, so the exception leaves it.
                throw new Exception(MiscelaneaWS.f_job_definirRespuesta(enu_tipoRespuestaWS.datoNoExistente.ToString(), "El idOT '" + idOT + "' debe ser un valor numérico entero.").ToString());
            }

            // Uses the shared a_documento, whose user values were captured in the constructor.
            string t_str_response = a_documento.f_str_listaServicio(t_int_idOT);
            // The result must be a JSON array to match the JArray return type.
            return JArray.Parse(t_str_response);
        }

        /// <summary>
        /// Creates an alquiler document. It follows the gasto flow: no user-id check,
        /// bracket-wrapped errors and an array result.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("alquiler")]
        public async System.Threading.Tasks.Task<JArray> f_jar_crearAlquiler()
        {
            string t_str_request = await Request.Content.ReadAsStringAsync();
            string t_str_respuesta = "";
            IUtilizacionServicios l_us = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario l_usu = new Usuario();
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();
            IMiscelaneaWS l_msws = new MiscelaneaWS();
            // Records the raw body under f_jar_crearAlquiler before processing begins.
            int t_int_idWebService = l_us.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", c_str_modulo, "f_jar_crearAlquiler", t_str_request);
            try
            {
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                // The returned text is stored in the success record and parsed as an array
                // afterwards.
                t_str_respuesta = l_doc.f_str_crearAlquiler(t_str_request);
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_respuesta);
            }
            catch (Exception ex)
            {
                // A one-element error array keeps the shape consistent with success.
                t_str_respuesta = "[" + l_msws.f_job_armarRespuesta(null, ex.Message).ToString() + "]";
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }
            return JArray.Parse(t_str_respuesta);
        }

        /// <summary>
        /// Returns one cotizacion as a JSON object. The route id is parsed inside the try block,
        /// and a non-numeric id produces a datoNoExistente object instead of an exception.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet]
        [Route("cotizacion/{idCot}")]
        public JObject f_str_infoCotizacion(string idCot)
        {
            var t_str_response = "";

            var l_uss = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = HttpContext.Current.Request.Url.AbsoluteUri;

            IUsuario l_usu = new Usuario();
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();

            var l_msws = new MiscelaneaWS();
            // The raw idCot is stored as the payload, and the name given to registration is
            // f_str_listaServicio.
            int t_int_idWebService = l_uss.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", "doc", "f_str_listaServicio", idCot);

            try
            {
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                // Only used when TryParse succeeds; on failure, this 0 never reaches Documentos.
                int t_id_cot = 0;
                if (int.TryParse(idCot, out t_id_cot))
                {
                    // Only a successfully parsed integer reaches f_str_obtenerCotizacion.
                    t_str_response = l_doc.f_str_obtenerCotizacion(t_id_cot);
                    l_uss.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_response);
                }
                else
                {
                    // For example, an idCot of "abc" yields the message "abc no es un valor de
                    // id_cot válido".
                    string t_str_mensajeError = idCot.ToString() + " no es un valor de id_cot válido";
                    // Unlike the catch blocks, this passes a response type, datoNoExistente, to
                    // f_job_armarRespuesta instead of null.
                    t_str_response = l_msws.f_job_armarRespuesta(enu_tipoRespuestaWS.datoNoExistente.ToString(), t_str_mensajeError).ToString();
                    // With no stack trace available, the stored text ends with an empty third part
                    // after the final pipe.
                    l_uss.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + t_str_mensajeError + "|");
                }
            }
            catch (Exception ex)
            {
                // An exception from construction or from the lookup becomes a single error object
                // with a null response type.
                t_str_response = l_msws.f_job_armarRespuesta(null, ex.Message).ToString();
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }

            return JObject.Parse(t_str_response);
        }

        /// <summary>
        /// Lists items for an OT given as an int route value, so checking that the value is numeric
        /// is left to Web API model binding. BearerAuthFilter applies in addition to the
        /// class-level Authorize.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet]
        [Route("listarRepuestos/{idOt}")]
        [BearerAuthFilter]
        public JArray f_arr_listarRepuestos(int idOt)
        {
            // Assigned only on the success path; the catch returns early and does not use it.
            string t_str_respuesta = "";
            //Obtenemos la interfaz de servicios genérica
            var l_uss = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = HttpContext.Current.Request.Url.AbsoluteUri;
            //Obtenemos el usuario
            IUsuario l_usu = new Usuario();
            //Obtenemos el ID del usuario.
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();
            var l_msws = new MiscelaneaWS();
            // Registration stores an empty payload, so idOt is visible only inside the URL part of
            // the description. Module and method are given here as "equipos" and
            // "f_arr_listarEquipos".
            int t_int_idWebService = l_uss.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", "equipos", "f_arr_listarEquipos", "");
            try
            {
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                // The business call is f_str_listarEquipos on the parsed idOt.
                t_str_respuesta = l_doc.f_str_listarEquipos(idOt);
                // Both mark calls in this action pass a fourth argument of false, which the other
                // actions do not pass.
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_respuesta, false);
            }
            catch (Exception ex)
            {
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace, false);
                // The error path returns early with an array built by f_jar_armarRespuestaError
                // instead of using the bracket-wrapping pattern.
                return MiscelaneaWS.f_jar_armarRespuestaError(ex.Message);
            }
            // Reached only after a successful call, and the text must be a JSON array.
            return JArray.Parse(t_str_respuesta);
        }

        /// <summary>
        /// Creates an orden de compra from the raw body. BearerAuthFilter applies in addition to
        /// Authorize, and the flow matches the other array-returning create actions without a
        /// user-id check.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [BearerAuthFilter]
        [Route("oc")]
        public async System.Threading.Tasks.Task<JArray> f_jar_crearOC()
        {
            string t_str_request = await Request.Content.ReadAsStringAsync();
            string t_str_respuesta = "";
            IUtilizacionServicios l_us = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario l_usu = new Usuario();
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();
            IMiscelaneaWS l_msws = new MiscelaneaWS();
            // Records the raw body under f_jar_crearOC before processing.
            int t_int_idWebService = l_us.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", c_str_modulo, "f_jar_crearOC", t_str_request);
            try
            {
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                // The business method is f_str_crearOrdenCompra, and its result must be a JSON
                // array.
                t_str_respuesta = l_doc.f_str_crearOrdenCompra(t_str_request);
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_respuesta);
            }
            catch (Exception ex)
            {
                // The error is wrapped in brackets so that JArray.Parse receives an array.
                t_str_respuesta = "[" + l_msws.f_job_armarRespuesta(null, ex.Message).ToString() + "]";
                l_us.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }
            return JArray.Parse(t_str_respuesta);
        }

        /// <summary>
        /// Lists the flows of a document type. id_tipoDocumento is kept as a string and passed on
        /// unparsed, so any text in that segment reaches Documentos.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet]
        [Route("flujosDocumento/{id_tipoDocumento}")]
        public JArray f_str_obtenerFlujosTipoDocumento(string id_tipoDocumento)
        {
            string t_str_response = "";
            var l_uss = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_direccion = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario l_usu = new Usuario();
            int t_int_idUsuario = l_usu.f_int_obtenerIdUsuario();
            var l_msws = new MiscelaneaWS();
            // The raw route value is stored as the payload under c_str_modulo.
            int t_int_idWebService = l_uss.f_int_registrarPeticion(t_int_idUsuario, "[" + l_msws.GetUserIP() + "] [" + t_str_direccion + "]", c_str_modulo, "f_str_obtenerFlujosTipoDocumento", id_tipoDocumento);
            try
            {
                IDocumentos l_doc = new Documentos(t_int_idUsuario, l_usu.f_str_obtenerEid(), l_usu.f_str_obtenerUid());
                // The result must be a JSON array, since the action ends with JArray.Parse.
                t_str_response = l_doc.f_str_obtenerFlujosTipoDocumento(id_tipoDocumento);
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, true, respuesta.exito.ToString() + "|" + t_str_response);
            }
            catch (Exception ex)
            {
                // Bracket wrapping keeps the failure answer an array, like in the create actions.
                t_str_response = "[" + l_msws.f_job_armarRespuesta(null, ex.Message).ToString() + "]";
                l_uss.s_marcarRespuestaPeticion(t_int_idWebService, false, respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }
            // Parsing happens after the record is marked, so non-array text from Documentos throws
            // here outside the try block.
            return JArray.Parse(t_str_response);
        }
    }
}
