/*
 * Web API controller under api/servicio that exposes technical report operations. Each action gets
 * the caller's user id, eid and uid from Controllers.Seguridad.Usuario, builds a Reporte with them
 * and returns the JSON text that Reporte produces. Actions marked with LogRequest call the shared
 * a_reporteTecnico created in the constructor. The other actions build their own Reporte and log
 * by hand: f_int_registrarPeticion records the request and returns an id, and
 * s_marcarRespuestaPeticion later marks that id as success or error. Any exception in the
 * hand-logged actions becomes a response from f_job_armarRespuesta with the exception message.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SAMMAPI.ActionFilters;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Base.Examples;
using SAMMAPI.Models.DTO.Servicios;
using SAMMAPI.Models.DTO.Servicios.Examples;
using SAMMAPI.Models.Response;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;
using samcore;
using System.Net;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;

namespace Controllers.Servicio {
    /// <summary>
    /// Authorize on the class applies to every action, so each route needs an authorized caller.
    /// BasicAuthFilter on the autoguardado/ot action adds a further filter on top of it.
    /// </summary>
    [Authorize]
    [RoutePrefix("api/servicio")]
    public class ReporteTecnicoController : ApiController {
        /// <summary>
        /// Created once in the constructor and used only by the three actions with LogRequest. The
        /// hand-logged actions create a fresh Reporte per call instead of using it.
        /// </summary>
        private readonly IReporte a_reporteTecnico;
        private readonly Controllers.Seguridad.Usuario a_usuario;
        /// <summary>
        /// Must be a const because attribute arguments need compile-time constants. It is passed
        /// both to LogRequest and to every f_int_registrarPeticion call, so all log entries from
        /// this controller carry the same module code.
        /// </summary>
        private const string c_str_modulo = "ort";
        public ReporteTecnicoController() {
            a_usuario = new Controllers.Seguridad.Usuario();
            // User id, eid and uid are read when the controller is constructed, before any action
            // runs. Every call on a_reporteTecnico therefore uses the identity seen at that
            // moment.
            a_reporteTecnico = new Reporte(a_usuario.f_int_obtenerIdUsuario(), a_usuario.f_str_obtenerEid(), a_usuario.f_str_obtenerUid());
        }
#region ADMINISTRACION_SERVICIOS
        /// <summary>
        /// Actualizar la informaci&oacute;n del Archivo.
        /// </summary>
        /// <returns>El objeto <c>BaseResponse</c> con la informaci&oacute;n.</returns>
        [HttpPost]
        [Route("actArcSer")]
        [LogRequest(modulo: c_str_modulo, descripcion: "f_str_actualizarArchivoServicio", permitirInsertarRequest: true, permitirBloquearLog: false, permitirAuditoriaUsuario: true)]
        [SwaggerRequestExample(typeof(ActualizarArchivoServicioRequestDTO), typeof(ActualizarArchivoServicioRequestExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ActualizarArchivoServicioResponseExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<BaseResponse> f_str_actualizarArchivoServicio([FromBody] ActualizarArchivoServicioRequestDTO request) {
            // The Reporte layer takes raw JSON text, so the string from
            // MiscelaneaWS.f_str_obtenerBodyRequest is passed on instead of the bound request DTO.
            string str_request = await MiscelaneaWS.f_str_obtenerBodyRequest();

            var str_result = a_reporteTecnico.f_str_actualizarArchivoServicio(str_request, true);
            // Reporte returns JSON text, which is deserialized into BaseResponse so Web API can
            // serialize it back. Malformed text throws here, and nothing in this action catches
            // it.
            return JsonConvert.DeserializeObject<BaseResponse>(str_result);
        }
        /// <summary>
        /// Crear un reporte t&eacute;cnico.
        /// </summary>
        /// <returns>El objeto <c>BaseResponse</c> con la informaci&oacute;n.</returns>
        [HttpPost]
        [Route("reporte")]
        [LogRequest(modulo: c_str_modulo, descripcion: "f_str_crearReporte", permitirInsertarRequest: true, permitirBloquearLog: false, permitirAuditoriaUsuario: true)]
        [SwaggerRequestExample(typeof(ReporteTecnicoDTO), typeof(ReporteTecnicoInputExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(ReporteTecnicoOutputExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<BaseResponse> f_str_crearReporte([FromBody] ReporteTecnicoDTO request) {
            // Like f_str_actualizarArchivoServicio, f_str_crearReporte receives the raw body
            // string, not the bound DTO.
            string str_request = await MiscelaneaWS.f_str_obtenerBodyRequest();

            var str_result = a_reporteTecnico.f_str_crearReporte(str_request);
            return JsonConvert.DeserializeObject<BaseResponse>(str_result);
        }

        /// <summary>
        /// servicioRecibirCliente. Obtiene los servicios del cliente.
        /// </summary>
        /// <remarks>
        /// El objeto JSON se envía el endpoint es: <c>REPORTES-TECNICOS/api/servicio/recibir</c>, el formato es GET.
        /// </remarks>
        /// <returns>El objeto <c>JObject</c> con la información.</returns>
        [HttpGet]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("recibir")]
        public async Task<JObject> f_job_servicioRecibirCliente() {
            // On this GET action the body string is used only as log text in
            // fp_str_recibirServicios. It does not reach the Reporte call.
            string str_request = await base.Request.Content.ReadAsStringAsync();
            // JObject.Parse throws if the helper's string is not a JSON object, for example if it
            // is an array or empty.
            return JObject.Parse(fp_str_recibirServicios(str_request));
        }
        /// <summary>
        /// Order matters: f_int_registrarPeticion runs first so that its returned id can be passed
        /// to s_marcarRespuestaPeticion on every branch. The branches are success, exception, and a
        /// user id that is not positive. Each branch sets t_str_result and marks the log once.
        /// </summary>
        private string fp_str_recibirServicios(string t_str_request) {
            string t_str_result = "";
            samcore.IUtilizacionServicios t_ptr_utilizacion = samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_usr = new Controllers.Seguridad.Usuario();
            int t_int_usuario = t_usr.f_int_obtenerIdUsuario();
            Controllers.Miscelanea.IMiscelaneaWS t_ptr_miscelanea = new Controllers.Miscelanea.MiscelaneaWS();
            // The logged request text is the client IP in brackets followed by the body, in the
            // form "[<ip>] <body>". The URL goes in its own argument.
            int t_int_registradorPeticionReq = t_ptr_utilizacion.f_int_registrarPeticion(t_int_usuario
                , t_str_url, c_str_modulo, "f_job_servicioRecibirCliente", "[" + t_ptr_miscelanea.GetUserIP() + "] " + t_str_request);
            // A user id of 0 or less means no user was resolved. No Reporte is built in that case,
            // and the reply is an error naming HttpContext.Current.User.Identity.Name.
            if (t_int_usuario > 0) {
                try {
                    IReporte t_ptr_Reporte = new Reporte(t_int_usuario, t_usr.f_str_obtenerEid(), t_usr.f_str_obtenerUid());
                    t_str_result = t_ptr_Reporte.f_str_recibirServiciosCliente();
                    // The success log entry is the text of respuesta.success, a pipe, and the full
                    // result JSON.
                    t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_registradorPeticionReq, true, respuesta.success.ToString() + "|" + t_str_result);
                }
                catch (System.Exception t_ex) {
                    // Only the exception message goes back to the client. The log entry also gets
                    // the stack trace, joined with pipes.
                    t_str_result = t_ptr_miscelanea.f_job_armarRespuesta(null, t_ex.Message, 0).ToString();
                    t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_registradorPeticionReq, false, respuesta.error.ToString() + "|" + t_ex.Message + "|" + t_ex.StackTrace);
                }
            }
            else {
                t_str_result = t_ptr_miscelanea.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0).ToString();
                // The user-not-found branch logs the already built error JSON after the
                // respuesta.error text.
                t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_registradorPeticionReq, false, respuesta.error.ToString() + "|" + t_str_result);
            }

            return t_str_result;
        }
        /// <summary>
        /// Detalle del Servicio.
        /// </summary>
        /// <remarks>
        /// El objeto JSON se envía el endpoint es: <c>REPORTES-TECNICOS/api/servicio/detalleCli/{idReporte}</c>, el formato es GET.
        /// </remarks>
        /// <returns>El objeto <c>JObject</c> con la información.</returns>
        [HttpGet]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("detalleCli/{idReporte}")]
        public JObject f_job_detalleReporte(int idReporte) {
            // idReporte comes from the route segment. The helper's string is parsed into a
            // JObject, which throws if it is not a JSON object.
            return JObject.Parse(fp_str_detalleServicio(idReporte));
        }
        /// <summary>
        /// Follows the same register, check user, call, mark sequence as fp_str_recibirServicios.
        /// The logged request text is the report id rather than a body.
        /// </summary>
        private string fp_str_detalleServicio(int p_int_idReporte) {
            string t_str_result = "";
            samcore.IUtilizacionServicios t_ptr_utilizacion = samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_usr = new Controllers.Seguridad.Usuario();
            int t_int_usuario = t_usr.f_int_obtenerIdUsuario();
            Controllers.Miscelanea.IMiscelaneaWS t_ptr_miscelanea = new Controllers.Miscelanea.MiscelaneaWS();
            int t_int_registradorPeticionReq = t_ptr_utilizacion.f_int_registrarPeticion(t_int_usuario
                , t_str_url, c_str_modulo, "f_job_detalleReporte", "[" + t_ptr_miscelanea.GetUserIP() + "] " + p_int_idReporte.ToString());
            if (t_int_usuario > 0) {
                try {
                    IReporte t_ptr_Reporte = new Reporte(t_int_usuario, t_usr.f_str_obtenerEid(), t_usr.f_str_obtenerUid());
                    t_str_result = t_ptr_Reporte.f_str_detalleServicio(p_int_idReporte);
                    // Unlike fp_str_recibirServicios, this success mark passes true as a fourth
                    // argument.
                    t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_registradorPeticionReq, true, respuesta.success.ToString() + "|" + t_str_result, true);
                }
                catch (System.Exception t_ex) {
                    t_str_result = t_ptr_miscelanea.f_job_armarRespuesta(null, t_ex.Message, 0).ToString();
                    t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_registradorPeticionReq, false, respuesta.error.ToString() + "|" + t_ex.Message + "|" + t_ex.StackTrace);
                }
            }
            else {
                t_str_result = t_ptr_miscelanea.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0).ToString();
                t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_registradorPeticionReq, false, respuesta.error.ToString() + "|" + t_str_result);
            }

            return t_str_result;
        }
        /// <summary>
        /// Guardar automática de los formularios.
        /// </summary>
        /// <remarks>
        /// El objeto JSON se envía el endpoint es: <c>REPORTES-TECNICOS/api/servicio/autoguardado</c>, el formato es POST.
        /// </remarks>
        /// <returns>El detalle del trabajo pendiente.</returns>
        [HttpPost]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("autoguardado")]
        public async Task<JObject> f_str_autoguardar() {
            // The raw body is both the log text and the input to Reporte.f_str_autoguardar.
            string v_str_body = await base.Request.Content.ReadAsStringAsync();
            string t_str_nombre = nameof(f_str_autoguardar);
            int t_int_Id = 0;
            samcore.IUtilizacionServicios t_ptr_utilizacion = samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_usr = new Controllers.Seguridad.Usuario();
            int t_int_usuario = t_usr.f_int_obtenerIdUsuario();
            Controllers.Miscelanea.IMiscelaneaWS t_ptr_miscelanea = new Controllers.Miscelanea.MiscelaneaWS();
            // Logging here is optional, controlled by f_bol_permitirRegistrarLog for this action
            // name. When it returns false, t_int_Id stays 0 and no mark is made.
            if (t_ptr_miscelanea.f_bol_permitirRegistrarLog(t_str_nombre)) {
                t_int_Id = t_ptr_utilizacion.f_int_registrarPeticion(
                    t_int_usuario,
                    "[" + t_ptr_miscelanea.GetUserIP() + "] [" + t_str_url + "]",
                    c_str_modulo,
                    nameof(f_str_autoguardar),
                    v_str_body);
            }
            // Unlike the recibir and detalleCli helpers, there is no check for a positive user id.
            // The Reporte is built with whatever id was read.
            string t_str_res;
            try {
                IReporte t_ptr_Reporte = new Reporte(t_int_usuario, t_usr.f_str_obtenerEid(), t_usr.f_str_obtenerUid());
                t_str_res = t_ptr_Reporte.f_str_autoguardar(v_str_body);
                // The permission is queried again before each mark, not stored from the first
                // call.
                if (t_ptr_miscelanea.f_bol_permitirRegistrarLog(t_str_nombre)) {
                    // The log text includes the request id. For id 42 it reads "<success text>|42
                    // | <result>". The fourth argument is false here, against true in
                    // fp_str_detalleServicio.
                    t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_Id, true, respuesta.success.ToString() + "|" + t_int_Id.ToString() + " | " + t_str_res, false);
                }
            }
            catch (System.Exception t_ex) {
                t_str_res = t_ptr_miscelanea.f_job_armarRespuesta(null, t_ex.Message, 0).ToString();
                if (t_ptr_miscelanea.f_bol_permitirRegistrarLog(t_str_nombre)) {
                    // Concatenating t_ex calls its ToString, so the log gets the exception type,
                    // message and stack trace. The client receives only the message.
                    t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_Id, false, respuesta.error.ToString() + "|" + t_ex);
                }
            }

            // Both branches leave t_str_res as JSON text, the Reporte result or the
            // f_job_armarRespuesta output. It is parsed into the returned JObject.
            return JObject.Parse(t_str_res);
        }
        /// <summary>
        /// Guardar automática de los adjuntos.
        /// </summary>
        /// <remarks>
        /// El objeto JSON se envía el endpoint es: <c>REPORTES-TECNICOS/api/servicio/autoguardado/adjuntos</c>, el formato es POST.
        /// </remarks>
        /// <returns>El detalle del trabajo pendiente.</returns>
        [HttpPost]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("autoguardado/adjuntos")]
        public async Task<JObject> f_str_autoguardarAdjuntos() {
            // Same flow as f_str_autoguardar, but it calls f_str_autoguardarAdjuntos. The log
            // permission is checked against this action's own name.
            string v_str_body = await base.Request.Content.ReadAsStringAsync();
            string t_str_nombre = nameof(f_str_autoguardarAdjuntos);
            int t_int_Id = 0;
            samcore.IUtilizacionServicios t_ptr_utilizacion = samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_usr = new Controllers.Seguridad.Usuario();
            int t_int_usuario = t_usr.f_int_obtenerIdUsuario();
            Controllers.Miscelanea.IMiscelaneaWS t_ptr_miscelanea = new Controllers.Miscelanea.MiscelaneaWS();
            if (t_ptr_miscelanea.f_bol_permitirRegistrarLog(t_str_nombre)) {
                // The logged description here is t_str_nombre. It holds the same value as the
                // nameof expression used in f_str_autoguardar.
                t_int_Id = t_ptr_utilizacion.f_int_registrarPeticion(
                    t_int_usuario,
                    "[" + t_ptr_miscelanea.GetUserIP() + "] [" + t_str_url + "]",
                    c_str_modulo,
                    t_str_nombre,
                    v_str_body);
            }
            string t_str_res;
            try {
                IReporte t_ptr_Reporte = new Reporte(t_int_usuario, t_usr.f_str_obtenerEid(), t_usr.f_str_obtenerUid());
                t_str_res = t_ptr_Reporte.f_str_autoguardarAdjuntos(v_str_body);
                if (t_ptr_miscelanea.f_bol_permitirRegistrarLog(t_str_nombre)) {
                    t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_Id, true, respuesta.success.ToString() + "|" + t_int_Id.ToString() + " | " + t_str_res, false);
                }
            }
            catch (System.Exception t_ex) {
                t_str_res = t_ptr_miscelanea.f_job_armarRespuesta(null, t_ex.Message, 0).ToString();
                if (t_ptr_miscelanea.f_bol_permitirRegistrarLog(t_str_nombre)) {
                    t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_Id, false, respuesta.error.ToString() + "|" + t_ex);
                }
            }


            return JObject.Parse(t_str_res);
        }
        /// <summary>
        /// Guardar adjunto automático cuando se van tomando fotografías.
        /// </summary>
        /// <remarks>
        /// El objeto JSON se envía el endpoint es: <c>REPORTES-TECNICOS/api/servicio/autoguardado/adjunto</c>, el formato es POST.
        /// </remarks>
        /// <returns>El objeto <c>BaseResponse</c> con la informaci&oacute;n.</returns>
        [HttpPost]
        [Route("autoguardado/adjunto")]
        [LogRequest(modulo: c_str_modulo, descripcion: "f_str_autoguardarAdjunto", permitirInsertarRequest: true, permitirBloquearLog: false, permitirAuditoriaUsuario: true)]
        [SwaggerRequestExample(typeof(AdjuntoDTO), typeof(AdjuntoRequestExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(OkBaseResponseExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public BaseResponse f_str_autoguardarAdjunto([FromBody] AdjuntoDTO request) {
            // Passes the bound AdjuntoDTO object straight to the shared a_reporteTecnico and
            // returns its BaseResponse unchanged. This action makes no registrarPeticion call;
            // LogRequest is its only logging setup.
            return a_reporteTecnico.f_str_autoguardarAdjunto(request);
        }
        /// <summary>
        /// recibirFirmaServicios. Guarda las firmas de las OSTs.
        /// </summary>
        /// <remarks>
        /// El objeto JSON se envía el endpoint es: <c>REPORTES-TECNICOS/api/servicio/recibirFirmas</c>, el formato es POST.
        /// </remarks>
        /// <returns>El objeto <c>JObject</c> con la información.</returns>
        [HttpPost]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("recibirFirmas")]
        public async Task<JObject> f_str_recibirFirmaServicios() {
            // The body holds the signatures payload and is sent to Reporte as raw text.
            string request = await base.Request.Content.ReadAsStringAsync();
            samcore.IUtilizacionServicios t_ptr_utilizacion = samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_usr = new Controllers.Seguridad.Usuario();
            int t_int_usuario = t_usr.f_int_obtenerIdUsuario();
            
            int request_id = 0;
            string str_result = "";
            Controllers.Miscelanea.IMiscelaneaWS t_ptr_miscelanea = new Controllers.Miscelanea.MiscelaneaWS();
            // Logging is unconditional here, with no f_bol_permitirRegistrarLog check and no user
            // id check. Every call is recorded before the Reporte runs.
            request_id = t_ptr_utilizacion.f_int_registrarPeticion(
                t_int_usuario,
                "[" + t_ptr_miscelanea.GetUserIP() + "] [" + t_str_url + "]",
                c_str_modulo,
                nameof(f_str_recibirFirmaServicios),
                request);
            try {
                IReporte t_ptr_Reporte = new Reporte(t_int_usuario, t_usr.f_str_obtenerEid(), t_usr.f_str_obtenerUid());
                str_result = t_ptr_Reporte.f_str_recibirFirmaServicios(request);
                // The success entry follows the same "<success text>|<id> | <result>" layout as
                // the autoguardado actions.
                t_ptr_utilizacion.s_marcarRespuestaPeticion(request_id, true, respuesta.success.ToString() + "|" + request_id.ToString() + " | " + str_result, false);
            }
            catch (System.Exception ex) {
                str_result = t_ptr_miscelanea.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                // Logs the whole exception through string concatenation, while the client gets
                // only the message from f_job_armarRespuesta.
                t_ptr_utilizacion.s_marcarRespuestaPeticion(request_id, false, respuesta.error.ToString() + "|" + ex);
            }

            // str_result starts empty, but both the try and catch branches assign it before this
            // parse.
            return JObject.Parse(str_result);
        }
        /// <summary>
        /// Obtiene los autoguardados de una OT.
        /// </summary>
        /// <returns>El detalle del trabajo pendiente.</returns>
        [HttpGet]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [BasicAuthFilter]
        [Route("autoguardado/ot/{idOT}")]
        public JObject f_str_obtenerAutoguardadosXOT(string idOT) {
            int t_int_Id = 0;
            samcore.IUtilizacionServicios t_ptr_utilizacion = samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_usr = new Controllers.Seguridad.Usuario();
            int t_int_usuario = t_usr.f_int_obtenerIdUsuario();
            Controllers.Miscelanea.IMiscelaneaWS t_ptr_miscelanea = new Controllers.Miscelanea.MiscelaneaWS();
            // The raw idOT text is logged before parsing, so ids that fail to parse are still
            // recorded.
            t_int_Id = t_ptr_utilizacion.f_int_registrarPeticion(
                t_int_usuario,
                "[" + t_ptr_miscelanea.GetUserIP() + "] [" + t_str_url + "]",
                c_str_modulo,
                nameof(f_str_obtenerAutoguardadosXOT),
                idOT);
            string t_str_res;
            try {
                IReporte t_ptr_Reporte = new Reporte(t_int_usuario, t_usr.f_str_obtenerEid(), t_usr.f_str_obtenerUid());
                // int.Parse is inside the try. "abc" throws FormatException and "99999999999"
                // throws OverflowException, and both end as the error response with the exception
                // message and an error log mark.
                t_str_res = t_ptr_Reporte.f_str_obtenerAutoguardadosXOT(int.Parse(idOT));
                t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_Id, true, respuesta.success.ToString() + "|" + t_int_Id.ToString() + " | " + t_str_res, false);
            }
            catch (System.Exception t_ex) {
                t_str_res = t_ptr_miscelanea.f_job_armarRespuesta(null, t_ex.Message, 0).ToString();
                t_ptr_utilizacion.s_marcarRespuestaPeticion(t_int_Id, false, respuesta.error.ToString() + "|" + t_ex);

            }


            // The returned JObject is either the autosaves from Reporte or the
            // f_job_armarRespuesta error object built in the catch.
            return JObject.Parse(t_str_res);
        }
        #endregion ADMINISTRACION_SERVICIOS
    }
}
