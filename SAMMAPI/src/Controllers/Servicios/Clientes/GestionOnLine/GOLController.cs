/*
 * Exposes two authenticated GET actions that look up a client's offices, or one office, by nit
 * through the GestionOnLine service. Each action follows the same steps: register the request in
 * the usage-tracking service with the caller's IP and URL, then query a service built from the
 * current user's id and identifiers. It then marks the request as succeeded or failed and returns
 * the JSON text parsed into a JObject. An exception or an empty result is replaced by a response
 * object built by MiscelaneaWS carrying the error or "No hay datos" message.
 */
#region | NAMESPACES |

using System.Net;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json.Linq;
using Swashbuckle.Swagger.Annotations;
using samcore;
using System;
using System.Web.Http;
#endregion

namespace Controllers.Servicios.Clientes.GestionOnLine
{
    /// <summary>
    /// A request must pass both the Authorize attribute and BasicAuthFilter before reaching either
    /// action.
    /// </summary>
    [Authorize]
    [BasicAuthFilter]
    [RoutePrefix("api/cli/melranor")]
    public class GOLController : ApiController
    {
        #region | OFICINAS |

        /// <summary>
        /// Proporciona el servicio GOL de consultar oficinas.
        /// </summary>
        /// <param name="nit_tercero">Nit del cliente.</param>
        /// <returns>Objeto <JSON>.</returns>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("oficinas/{nit_tercero}")]
        [HttpGet]
        public JObject f_str_consultarOficinas(string nit_tercero)
        {
            string l_str_response = "";

            IUtilizacionServicios l_usa_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string l_str_url = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;

            IUsuario iUsuario = new Controllers.Seguridad.Usuario();
            int l_int_idUsuario = iUsuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS iMiscelanea = new MiscelaneaWS();

            string clientIp = iMiscelanea.GetUserIP();

            // Registered before any lookup, so the returned id links every later success or
            // failure mark to this call; the nit is logged as the payload.
            int l_int_idPeticion = l_usa_utilizacion.f_int_registrarPeticion(l_int_idUsuario, "[" + clientIp + "] [" + l_str_url + "]", "cli", "f_str_consultarOficinas", nit_tercero);

            try
            {
                IGestionOnLine l_iGestionOnLine = new Servicios.Clientes.GestionOnLine.GestionOnLine(l_int_idUsuario, iUsuario.f_str_obtenerEid(), iUsuario.f_str_obtenerUid());
                l_str_response = l_iGestionOnLine.f_str_consultarOficinas(nit_tercero);
            }
            catch (Exception e)
            {
                // The built error object is returned at once and skips the empty-result check; the
                // recorded text adds the stack trace.
                l_str_response = iMiscelanea.f_job_armarRespuesta(null, e.Message, 0).ToString();

                l_usa_utilizacion.s_marcarRespuestaPeticion(l_int_idPeticion, false, respuesta.ERROR + "|" + e.Message + "|" + e.StackTrace, false);
                return JObject.Parse(l_str_response);
            }

            // Both null and empty service results are treated as no data and recorded as a
            // failure.
            if (l_str_response != null && l_str_response != "")
            {
                // Unlike the single-office action, this success mark passes true as its fourth
                // argument.
                l_usa_utilizacion.s_marcarRespuestaPeticion(l_int_idPeticion, true, respuesta.OK + "|" + l_str_response, true);
            }
            else
            {
                l_str_response = iMiscelanea.f_job_armarRespuesta(null, "No hay datos", 0).ToString();
                l_usa_utilizacion.s_marcarRespuestaPeticion(l_int_idPeticion, false, respuesta.ERROR + "|No hay datos", false);
            }

            // JObject.Parse throws if the service returns text that is not a JSON object, and
            // nothing here catches it.
            return JObject.Parse(l_str_response);
        }

        #endregion

        #region | OFICINA |

        /// <summary>
        /// Proporciona el servicio GOL de consultar una oficina.
        /// </summary>
        /// <param name="nit_tercero">Nit del cliente.</param>
        /// <param name="cod_oficina">Código de la oficina.</param>
        /// <returns>Objeto <JSON>.</returns>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("oficinas/{nit_tercero}/{cod_oficina}")]
        [HttpGet]
        public JObject f_str_consultarOficina(string nit_tercero, string cod_oficina)
        {
            string l_str_response = "";

            IUtilizacionServicios l_usa_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string l_str_url = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;

            IUsuario iUsuario = new Controllers.Seguridad.Usuario();
            int l_int_idUsuario = iUsuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS iMiscelanea = new MiscelaneaWS();

            string clientIp = iMiscelanea.GetUserIP();

            // The logged payload joins nit and office code with a slash, e.g. 900123/01.
            int l_int_idPeticion = l_usa_utilizacion.f_int_registrarPeticion(l_int_idUsuario, "[" + clientIp + "] [" + l_str_url + "]", "cli", "f_str_consultarOficina", nit_tercero + "/" + cod_oficina);

            try
            {
                IGestionOnLine l_iGestionOnLine = new Servicios.Clientes.GestionOnLine.GestionOnLine(l_int_idUsuario, iUsuario.f_str_obtenerEid(), iUsuario.f_str_obtenerUid());
                l_str_response = l_iGestionOnLine.f_str_consultarOficina(nit_tercero, cod_oficina);
            }
            catch (Exception e)
            {
                l_str_response = iMiscelanea.f_job_armarRespuesta(null, e.Message, 0).ToString();

                l_usa_utilizacion.s_marcarRespuestaPeticion(l_int_idPeticion, false, respuesta.ERROR + "|" + e.Message + "|" + e.StackTrace, false);
                return JObject.Parse(l_str_response);
            }

            if (l_str_response != null && l_str_response != "")
            {
                // Success is recorded with the full response text after the OK marker.
                l_usa_utilizacion.s_marcarRespuestaPeticion(l_int_idPeticion, true, respuesta.OK + "|" + l_str_response, false);
            }
            else
            {
                l_str_response = iMiscelanea.f_job_armarRespuesta(null, "No hay datos", 0).ToString();
                l_usa_utilizacion.s_marcarRespuestaPeticion(l_int_idPeticion, false, respuesta.ERROR + "|No hay datos", false);
            }

            // As in the list action, non-object JSON from the service makes the parse throw
            // uncaught.
            return JObject.Parse(l_str_response);
        }

        #endregion
    }
}
