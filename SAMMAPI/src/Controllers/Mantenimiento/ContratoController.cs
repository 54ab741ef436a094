/*
 * Exposes POST endpoints under api/cnt that hand request data to a Contrato object built from the
 * current user's id and the values returned by f_str_obtenerEid and f_str_obtenerUid, then return
 * that object's JSON. Each action follows the same sequence: read the body, resolve the user,
 * register the request with the usage service, call Contrato inside a try, and mark the registered
 * request as success or failure. A caught exception is turned into a JSON error body built by
 * MiscelaneaWS and returned instead of being rethrown. The first four actions are identical apart
 * from the Contrato method they call and the name they log. proyectarVisitasPeriodicas takes a
 * model-bound list and returns an IHttpActionResult, and contrato returns a JSON array and first
 * checks the user id.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using System.Web.Http.Results;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using SAMMAPI.Models.Request;
using SAMMAPI.Models.Response;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;

namespace Controllers.Mantenimiento
{
    /// <summary>
    /// Every action requires an authenticated user and also passes BasicAuthFilter; the contrato
    /// action adds BearerAuthFilter on top of both.
    /// </summary>
    [Authorize]
    [BasicAuthFilter]
    [RoutePrefix("api/cnt")]
    public class ContratoController : ApiController
    {
        /// <summary>
        /// POST api/cnt/ot/visita passes the raw body unchanged to f_str_crearOTVista and returns
        /// the parsed result.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", null)]
        [HttpPost]
        [Route("ot/visita")]
        public async Task<JObject> f_job_crearOTVisita()
        {
            string t_str_payload, t_str_response;
            samcore.IUtilizacionServicios t_csr_utilizacion =
                samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            // The body is read before the request is registered so that the stored log entry
            // contains the exact payload sent.
            t_str_payload = await Request.Content.ReadAsStringAsync();
            string t_str_uri = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_csr_ctrUsuario = new Controllers.Seguridad.Usuario();
            int t_int_idUsuario = t_csr_ctrUsuario.f_int_obtenerIdUsuario();
            var t_cls_ctrMWS = new Controllers.Miscelanea.MiscelaneaWS();
            // Registration runs before the try, so an exception thrown here or while resolving the
            // user is not handled by the catch below. The origin text has the form "[<ip>]
            // [<uri>]".
            var t_int_idRpeticion = t_csr_utilizacion.f_int_registrarPeticion(t_int_idUsuario,
                "[" + t_cls_ctrMWS.GetUserIP() + "] [" + t_str_uri + "]", "cnt", "f_job_crearOTVisita",
                t_str_payload);
            try
            {
                // A new Contrato is created for each request and carries the caller's identity, so
                // no state is shared between requests.
                IContrato t_csr_contrato =
                    new Controllers.Mantenimiento.Contrato(t_int_idUsuario, t_csr_ctrUsuario.f_str_obtenerEid(),
                        t_csr_ctrUsuario.f_str_obtenerUid());
                t_str_response = t_csr_contrato.f_str_crearOTVista(t_str_payload);
                // On success the stored result is the Exito name, a pipe, and the full response
                // text.
                t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, true,
                    samcore.respuesta.Exito.ToString() + "|" + t_str_response);
            }
            catch (Exception ex)
            {
                // Builds the error object with null data and the exception message, then converts
                // it to JSON text so the same Parse call below handles both paths.
                t_str_response = t_cls_ctrMWS.f_job_armarRespuesta(null, ex.Message).ToString();
                t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, false,
                    samcore.respuesta.Fracaso.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }

            // Parse runs outside the try. If the text is not a JSON object, the exception reaches
            // the caller after the request has already been marked as successful.
            return JObject.Parse(t_str_response);
        }

        /// <summary>
        /// POST api/cnt/cambiarEstado uses the same pipeline and delegates to
        /// f_str_cambiarEstadoDocumentoAPI.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", null)]
        [HttpPost]
        [Route("cambiarEstado")]
        public async Task<JObject> f_obj_cntCambiarEstado()
        {
            string t_str_payload, t_str_response;
            samcore.IUtilizacionServicios t_csr_utilizacion =
                samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            t_str_payload = await Request.Content.ReadAsStringAsync();
            string t_str_uri = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_csr_ctrUsuario = new Controllers.Seguridad.Usuario();
            int t_int_idUsuario = t_csr_ctrUsuario.f_int_obtenerIdUsuario();
            var t_cls_ctrMWS = new Controllers.Miscelanea.MiscelaneaWS();
            var t_int_idRpeticion = t_csr_utilizacion.f_int_registrarPeticion(t_int_idUsuario,
                "[" + t_cls_ctrMWS.GetUserIP() + "] [" + t_str_uri + "]", "cnt", "f_obj_cntCambiarEstado",
                t_str_payload);
            try
            {
                IContrato t_csr_contrato =
                    new Controllers.Mantenimiento.Contrato(t_int_idUsuario, t_csr_ctrUsuario.f_str_obtenerEid(),
                        t_csr_ctrUsuario.f_str_obtenerUid());
                t_str_response = t_csr_contrato.f_str_cambiarEstadoDocumentoAPI(t_str_payload);
                t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, true,
                    samcore.respuesta.Exito.ToString() + "|" + t_str_response);
            }
            catch (Exception ex)
            {
                t_str_response = t_cls_ctrMWS.f_job_armarRespuesta(null, ex.Message).ToString();
                t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, false,
                    samcore.respuesta.Fracaso.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }

            return JObject.Parse(t_str_response);
        }

        /// <summary>
        /// POST api/cnt/otXSol uses the same pipeline and delegates to f_str_agruparOTsXSol.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", null)]
        [HttpPost]
        [Route("otXSol")]
        public async Task<JObject> f_obj_agruparOTsXSol()
        {
            string t_str_payload, t_str_response;
            samcore.IUtilizacionServicios t_csr_utilizacion =
                samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            t_str_payload = await Request.Content.ReadAsStringAsync();
            string t_str_uri = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_csr_ctrUsuario = new Controllers.Seguridad.Usuario();
            int t_int_idUsuario = t_csr_ctrUsuario.f_int_obtenerIdUsuario();
            var t_cls_ctrMWS = new Controllers.Miscelanea.MiscelaneaWS();
            var t_int_idRpeticion = t_csr_utilizacion.f_int_registrarPeticion(t_int_idUsuario,
                "[" + t_cls_ctrMWS.GetUserIP() + "] [" + t_str_uri + "]", "cnt", "f_obj_agruparOTsXSol",
                t_str_payload);
            try
            {
                IContrato t_csr_contrato =
                    new Controllers.Mantenimiento.Contrato(t_int_idUsuario, t_csr_ctrUsuario.f_str_obtenerEid(),
                        t_csr_ctrUsuario.f_str_obtenerUid());
                t_str_response = t_csr_contrato.f_str_agruparOTsXSol(t_str_payload);
                t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, true,
                    samcore.respuesta.Exito.ToString() + "|" + t_str_response);
            }
            catch (Exception ex)
            {
                t_str_response = t_cls_ctrMWS.f_job_armarRespuesta(null, ex.Message).ToString();
                t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, false,
                    samcore.respuesta.Fracaso.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }

            return JObject.Parse(t_str_response);
        }

        /// <summary>
        /// POST api/cnt/postCrearOt uses the same pipeline and delegates to
        /// f_str_postCrearOtCronograma.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", null)]
        [HttpPost]
        [Route("postCrearOt")]
        public async Task<JObject> f_obj_postCrearOtCronograma()
        {
            string t_str_payload, t_str_response;
            samcore.IUtilizacionServicios t_csr_utilizacion =
                samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            t_str_payload = await Request.Content.ReadAsStringAsync();
            string t_str_uri = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_csr_ctrUsuario = new Controllers.Seguridad.Usuario();
            int t_int_idUsuario = t_csr_ctrUsuario.f_int_obtenerIdUsuario();
            var t_cls_ctrMWS = new Controllers.Miscelanea.MiscelaneaWS();
            var t_int_idRpeticion = t_csr_utilizacion.f_int_registrarPeticion(t_int_idUsuario,
                "[" + t_cls_ctrMWS.GetUserIP() + "] [" + t_str_uri + "]", "cnt", "f_obj_postCrearOtCronograma",
                t_str_payload);
            try
            {
                IContrato t_csr_contrato =
                    new Controllers.Mantenimiento.Contrato(t_int_idUsuario, t_csr_ctrUsuario.f_str_obtenerEid(),
                        t_csr_ctrUsuario.f_str_obtenerUid());
                t_str_response = t_csr_contrato.f_str_postCrearOtCronograma(t_str_payload);
                t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, true,
                    samcore.respuesta.Exito.ToString() + "|" + t_str_response);
            }
            catch (Exception ex)
            {
                t_str_response = t_cls_ctrMWS.f_job_armarRespuesta(null, ex.Message).ToString();
                t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, false,
                    samcore.respuesta.Fracaso.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }

            return JObject.Parse(t_str_response);
        }

        /// <summary>
        /// Proyecta las visitas periodicas
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", null)]
        [HttpPost]
        [Route("proyectarVisitasPeriodicas")]
        public async Task<IHttpActionResult> f_proyectarVisitasPeriodicas(
            [FromBody] List<ProyectarVisitasPeriodicasRequest> proyectarVisitasPeriodicasRequests)
        {
            // Unlike the actions above, the body here is model-bound into a list before the method
            // runs, so there is no raw payload to read.
            samcore.IUtilizacionServicios t_csr_utilizacion =
                samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            var t_str_uri = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario t_csr_ctrUsuario = new Controllers.Seguridad.Usuario();
            var t_int_idUsuario = t_csr_ctrUsuario.f_int_obtenerIdUsuario();

            // The logged payload is the bound list serialized again, not the raw body. It shows
            // what binding produced, for example default values for missing fields, or "null" when
            // nothing was bound.
            var t_int_idRpeticion = t_csr_utilizacion.f_int_registrarPeticion(t_int_idUsuario,
                "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + t_str_uri + "]", "cnt",
                "f_proyectarVisitasPeriodicas",
                JsonConvert.SerializeObject(proyectarVisitasPeriodicasRequests));
            try
            {
                IContrato t_csr_contrato = new Contrato(t_int_idUsuario, t_csr_ctrUsuario.f_str_obtenerEid(),
                    t_csr_ctrUsuario.f_str_obtenerUid());
                // The Contrato call is awaited and returns a JObject directly, so no string
                // parsing step is needed.
                JObject resultado =
                    await t_csr_contrato.f_proyectarVisitasPeriodicas(proyectarVisitasPeriodicasRequests);
                // Ok wraps the JObject in a 200 response.
                return Ok(resultado);
            }
            catch (Exception ex)
            {
                // The caught exception is recorded against the registered request together with
                // its message and stack trace.
                t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, false,
                    respuesta.Fracaso.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
                // The error body comes from the static f_job_armarRespuestaError and is also sent
                // with a 200 status.
                return Ok(MiscelaneaWS.f_job_armarRespuestaError(ex.Message));
            }
        }

        /// <summary>
        /// POST api/cnt/contrato returns a JSON array rather than an object, so every path must
        /// produce array text.
        /// </summary>
        [HttpPost]
        [BearerAuthFilter]
        [Route("contrato")]
        public async Task<JArray> f_str_guardarContrato()
        {
            var t_str_payload = await Request.Content.ReadAsStringAsync();
            var t_str_response = "";
            var t_csr_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            var t_str_uri = HttpContext.Current.Request.Url.AbsoluteUri;
            Controllers.Seguridad.IUsuario t_csr_ctrUsuario = new Controllers.Seguridad.Usuario();
            var t_int_idUsuario = t_csr_ctrUsuario.f_int_obtenerIdUsuario();
            var t_cls_ctrMWS = new Controllers.Miscelanea.MiscelaneaWS();
            // This action is logged under module "ter" with the name "f_str_crearContrato", not
            // under "cnt" or its own method name, so usage records for it must be looked up by
            // those values.
            var t_int_idRpeticion = t_csr_utilizacion.f_int_registrarPeticion(t_int_idUsuario,
                $"[{t_cls_ctrMWS.GetUserIP()}] [{t_str_uri}]", "ter", "f_str_crearContrato", t_str_payload);
            // An id of zero or below is treated as an unknown user. The contract is then not
            // processed, and an error array is returned instead.
            if (t_int_idUsuario > 0)
            {
                try
                {
                    // The user id is fetched again from Usuario here instead of reusing
                    // t_int_idUsuario.
                    IContrato t_csr_contrato =
                        new Controllers.Mantenimiento.Contrato(t_csr_ctrUsuario.f_int_obtenerIdUsuario(),
                            t_csr_ctrUsuario.f_str_obtenerEid(), t_csr_ctrUsuario.f_str_obtenerUid());
                    // f_str_guardarContrato must return JSON array text, because the same string
                    // is passed to JArray.Parse at the end.
                    t_str_response = t_csr_contrato.f_str_guardarContrato(t_str_payload);
                    t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, true,
                        respuesta.Exito + "|" + t_str_response);
                }
                catch (Exception ex)
                {
                    // The error object is wrapped in brackets so that it becomes a one-element
                    // array and parses with JArray.Parse like a normal response.
                    t_str_response = $"[{t_cls_ctrMWS.f_job_armarRespuesta(null, ex.Message)}]";
                    t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, false,
                        respuesta.Fracaso + "|" + ex.Message + "|" + ex.StackTrace);
                }
            }
            else
            {
                // The message includes the authenticated identity name so the log shows which
                // login could not be matched to a user.
                t_str_response = $"[{t_cls_ctrMWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name)}]";
                // Without an exception there is no stack trace, so the stored failure text is
                // Fracaso, a pipe, and the bracketed error array itself.
                t_csr_utilizacion.s_marcarRespuestaPeticion(t_int_idRpeticion, false,
                    respuesta.Fracaso + "|" + t_str_response);
            }

            // Parsing happens outside any try, so non-array text from the success path raises here
            // rather than producing an error body.
            return JArray.Parse(t_str_response);
        }
    }
}
