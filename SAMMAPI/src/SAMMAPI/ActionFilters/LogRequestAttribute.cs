/*
 * Logs each Web API call around its action and turns action exceptions into JSON answers. Before
 * the action, f_registrarRequest looks up the user id. When logging is on, it writes a request row
 * and a body file and stores the log object in the request properties under "__utilizacion". It
 * then throws if a user is required and none was found. After the action, f_registrarResponse
 * marks that row as succeeded or failed. Only then does f_controlarRespuestaFallida replace any
 * exception with a response, as a JObject or a JArray depending on a constructor flag.
 */
using AngleSharp.Text;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json.Linq;
using samcore;
using System;
using System.Net;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http.Controllers;
using System.Web.Http.Filters;

namespace SAMMAPI.ActionFilters
{
    public class LogRequestAttribute : ActionFilterAttribute
    {
        private readonly string _modulo;
        private readonly string _aplicacion;
        /// <summary>
        /// Chooses the shape of the error body built in f_controlarRespuestaFallida: a JObject when
        /// true, a JArray when false.
        /// </summary>
        private readonly bool _esJObject;
        /// <summary>
        /// These two are handed to s_marcarRespuestaPeticion as its file flag, the first for
        /// successful calls and the second for failed ones.
        /// </summary>
        private readonly bool _respuestaExitosaEnArchivo;
        private readonly bool _respuestaFallidaEnArchivo;
        /// <summary>
        /// When true, a request whose user id resolves to 0 is stopped with an exception.
        /// </summary>
        private readonly bool _esUsuarioRequerido;
        /// <summary>
        /// Gates all logging in both phases. It comes from the application's log switch unless the
        /// five-argument constructor overrides it, and it is the same for every request on the
        /// action.
        /// </summary>
        private readonly bool _permitirRegistrarLog;
        public LogRequestAttribute(string p_str_modulo,
            string p_str_aplicacion,
            bool p_bol_esJObject = true,
            bool p_bol_respuestaExitosaEnArchivo = true,
            bool p_bol_respuestaFallidaEnArchivo = true,
            bool p_bol_esUsuarioRequerido = true)
        {
            this._modulo = p_str_modulo;
            this._aplicacion = p_str_aplicacion;
            this._esJObject = p_bol_esJObject;
            this._respuestaExitosaEnArchivo = p_bol_respuestaExitosaEnArchivo;
            this._respuestaFallidaEnArchivo = p_bol_respuestaFallidaEnArchivo;
            this._esUsuarioRequerido = p_bol_esUsuarioRequerido;
            this._permitirRegistrarLog = MiscelaneaWS.f_bol_permitirLog(p_str_aplicacion);
        }

        /// <summary>
        /// The second argument fills the application slot, so it picks both the log switch and the
        /// log folder; all flags keep their defaults.
        /// </summary>
        public LogRequestAttribute(string modulo, string metodo) : this(modulo, metodo, true)
        {
        }

        /// <summary>
        /// The request is logged only when permitirInsertarRequest; the log switch of the action
        /// may turn it off only when permitirBloquearLog. permitirAuditoriaUsuario requires a
        /// known user.
        /// </summary>
        public LogRequestAttribute(string modulo, string descripcion, bool permitirInsertarRequest, bool permitirBloquearLog, bool permitirAuditoriaUsuario)
            : this(modulo, descripcion, true, true, true, permitirAuditoriaUsuario)
        {
            // Runs after the chained constructor has stored the switch in the field. Example:
            // insert true with block false logs whatever the switch says; insert true with block
            // true follows the switch; insert false never logs.
            this._permitirRegistrarLog = permitirInsertarRequest && (!permitirBloquearLog || this._permitirRegistrarLog);
        }

        public override async Task OnActionExecutingAsync(HttpActionContext actionContext, System.Threading.CancellationToken cancellationToken)
        {
            await f_registrarRequest(actionContext.Request);
        }
        public override async Task OnActionExecutedAsync(HttpActionExecutedContext context, System.Threading.CancellationToken cancellationToken)
        {
            // The response is logged first, while context.Exception is still set, because
            // f_controlarRespuestaFallida clears it and swaps in a new response.
            await f_registrarResponse(context);
            f_controlarRespuestaFallida(context);
        }

        private async Task f_registrarRequest(HttpRequestMessage p_obj_request)
        {
            // Read before the log check because the user test below needs it even when logging is
            // off.
            int v_int_idUsuario = new Usuario().f_int_obtenerIdUsuario();
            if (_permitirRegistrarLog)
            {
                // Web API shares the attribute between requests, so each request keeps its own log
                // object, which remembers the id of its row.
                IUtilizacionServicios v_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
                // f_registrarResponse reads this entry back and casts it. It exists there because
                // the entry is set under the same _permitirRegistrarLog condition that the
                // response side checks.
                p_obj_request.Properties["__utilizacion"] = v_utilizacion;
                string v_str_url = MiscelaneaWS.f_str_obtenerUrlServicio();
                string v_str_body = await MiscelaneaWS.f_str_obtenerBodyRequest();
                // The returned row id names the body file below. A value of 0 or less skips the
                // file, and a null body is written as an empty file.
                int v_int_idPeticion = v_utilizacion.f_int_registrarPeticion(
                    v_int_idUsuario,
                    v_str_url,
                    this._modulo,
                    this._aplicacion,
                    v_str_body);
                // The body is kept as ~/plantillas/logs/<aplicacion>/<id>_request.txt, where the
                // report detail reads the photos the app sent.
                if (v_int_idPeticion > 0)
                    FabricaArchivo.f_obj_obtenerArchivo().f_str_crearYalamacenarTxt(v_int_idPeticion + "_request.txt", @"plantillas\logs\" + this._aplicacion, v_str_body ?? "", false);

            }
            // The exception comes after the request row is written, so calls from unknown users
            // are still logged when logging is on.
            if (_esUsuarioRequerido && v_int_idUsuario == 0)
            {
                throw new System.Exception("No Existe el usuario " + HttpContext.Current.User.Identity.Name);
            }
        }

        private async Task f_registrarResponse(HttpActionExecutedContext context)
        {
            string _str_nombreArchivo = string.Empty;

            string v_str_codigoPeticion = string.Empty;

            var v_obj_request = context.Request;

            if (this._permitirRegistrarLog)
            {
                string _str_status;
                bool _bol_logToFile;

                // Success needs both no exception and a 2xx status; a null Response with no
                // exception counts as a failure.
                var _bol_exitosa = (context.Exception == null && context.Response?.IsSuccessStatusCode == true);

                if (_bol_exitosa)
                {
                    _str_status = respuesta.Ok.ToString();
                    _bol_logToFile = this._respuestaExitosaEnArchivo;
                }
                else
                {
                    // The failure text joins the NoOk value, the whole exception text and the
                    // inner exception's message, using " | " and " -//- " as separators.
                    _str_status = $"{respuesta.NoOk} | {context?.Exception} -//- {context?.Exception?.InnerException?.Message}";
                    _bol_logToFile = this._respuestaFallidaEnArchivo;
                }

                // When there is content, the attachment file name is logged with its quotes
                // trimmed (e.g. "\"informe.pdf\"" gives informe.pdf); without a file name, the
                // whole body text is read and logged. With no content the value is empty. The
                // final log text is the status, "|", then this value.
                _str_nombreArchivo = context.Response?.Content != null
                    ? !string.IsNullOrWhiteSpace(context.Response.Content.Headers.ContentDisposition?.FileName)
                        ? context.Response.Content.Headers.ContentDisposition.FileName.Trim('"')
                        : await context.Response.Content.ReadAsStringAsync()
                    : string.Empty;

                // An action may leave a code under "__codigoPeticion"; when it is absent, an empty
                // code is passed.
                if (v_obj_request.Properties.ContainsKey("__codigoPeticion"))
                    v_str_codigoPeticion = (string)v_obj_request.Properties["__codigoPeticion"];

                ((IUtilizacionServicios)v_obj_request.Properties["__utilizacion"]).s_marcarRespuestaPeticion(
                    _bol_exitosa,
                    _str_status + "|" + _str_nombreArchivo,
                    _bol_logToFile,
                    v_str_codigoPeticion);


            }
        }
        private void f_controlarRespuestaFallida(HttpActionExecutedContext context)
        {
            var request = context.Request;
            // Only exceptions are handled here; error responses that an action returns normally
            // pass through unchanged.
            if (context.Exception != null)
            {
                string _str_exception = context.Exception.Message;
                // VALIDACIÓN PERMISOS
                if (context.Exception.Message.StartsWith("403|"))
                {
                    // "403|Sin permiso", for example, is answered as Forbidden with an error built
                    // from "Sin permiso" after the prefix is removed.
                    context.Response = request.CreateResponse(
                        HttpStatusCode.Forbidden,
                        MiscelaneaWS.f_job_armarRespuestaError(
                            context.Exception.Message.ReplaceFirst("403|", "")
                        )
                    );
                    // Clearing the exception makes Web API send context.Response instead of
                    // producing its own error.
                    context.Exception = null;
                    return;
                }

                if (this._esJObject)
                {
                    JObject _job_respuesta;
                    // A message that already is a JSON object is sent as it is, and any other text
                    // is wrapped by f_job_armarRespuestaError. These failures go out with 200 OK,
                    // so clients must read the body to see the error.
                    if (MiscelaneaWS.f_bol_esJsonObject(_str_exception))
                        _job_respuesta = JObject.Parse(context.Exception.Message);
                    else
                        _job_respuesta = MiscelaneaWS.f_job_armarRespuestaError(context.Exception?.Message);
                    context.Response = request.CreateResponse(HttpStatusCode.OK, _job_respuesta);
                }
                else
                {
                    JArray _jar_respuesta;
                    // The same choice applies to JArray-shaped actions, with
                    // f_jar_armarRespuestaError as the wrapper.
                    if (MiscelaneaWS.f_bol_esJsonArray(_str_exception))
                        _jar_respuesta = JArray.Parse(context.Exception.Message);
                    else
                        _jar_respuesta = MiscelaneaWS.f_jar_armarRespuestaError(context.Exception?.Message);
                    context.Response = request.CreateResponse(HttpStatusCode.OK, _jar_respuesta);
                }
                context.Exception = null;
            }
        }
    }
}
