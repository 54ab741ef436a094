/*
 * Exposes a POST endpoint, guarded by Authorize and BasicAuthFilter, that reads the raw request
 * body and records it, with the caller's IP and URL, in the usage registry. The body is passed
 * unchanged to a PRITALIO object built for the current user's id, Eid and Uid. That same registry
 * entry is then marked ok with the reply, or error with the message and stack trace. The reply
 * text, or a JSON error built from the exception message, is parsed into the returned JObject.
 */
#region USING'S


using System;
using System.Net;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json.Linq;
using samcore;

using SAMMAPI.Models.Response;
using Swashbuckle.Swagger.Annotations;

#endregion

namespace Controllers.Servicios.PRITALIO
{
    [Authorize]
    [BasicAuthFilter]
    [RoutePrefix("api/cli/pritalio")]

    public class PRITALIOController : ApiController
    {

        #region METODOS

        #region PUBLICOS

        #region GET

        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost]
        [Route("llamada")]
        public async Task<JObject> f_str_crearSolicitudLlamada()
        {
            // The body is read once up front so the same text goes to both the registry and the
            // service; an empty body becomes an empty string.
            string l_str_request = await Request.Content.ReadAsStringAsync();
            // The id returned on registration links the start record to the ok or error update
            // below.
            IUtilizacionServicios utilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            //Obtengo la url completa de la solicitud
            string Url = HttpContext.Current.Request.Url.AbsoluteUri;

            //Obtengo el id del usuario desde la session console del API
            IUsuario llm_obj_usuario = new Usuario();
            // The same user id goes into the registry entry and into the PRITALIO constructor.
            int llm_int_idUsuario = llm_obj_usuario.f_int_obtenerIdUsuario();

            // Used for the caller IP and for the error reply; the registration stores the full raw
            // body as its last argument.
            IMiscelaneaWS objMisc = new MiscelaneaWS();
            //Inserto el detalle de la solicitud en la tabla de control
            int li_idUtilizacionServicio = utilizacionServicios.f_int_registrarPeticion(llm_int_idUsuario, "[" + objMisc.GetUserIP() + "] [" + Url + "]", "cli-pritalio",
                                                                                "f_str_crearSolicitudLlamada",
                                                                                l_str_request);

            // Assigned in both branches, so the final parse always has text to work on.
            string respuesta;
            try
            {
                // The constructor takes id, Eid and Uid in the same order used by the AI and
                // FENROFEN controllers.
                IPRITALIO l_pritalio = new PRITALIO(llm_int_idUsuario, llm_obj_usuario.f_str_obtenerEid(), llm_obj_usuario.f_str_obtenerUid());
                // The request text is forwarded as received, so any parsing or validation of it
                // happens inside the service. This call is synchronous; only the body read is
                // awaited.
                respuesta = l_pritalio.f_str_crearSolicitudLlamada(l_str_request);

                //Actualizo el registro marcándolo con una respuesta válida
                utilizacionServicios.s_marcarRespuestaPeticion(li_idUtilizacionServicio, true, samcore.respuesta.ok.ToString() + "|" + respuesta);
            }
            catch (Exception ex)
            {
                // The caller receives this JSON error as a normal response, while the registry
                // keeps the message and stack trace.
                respuesta = objMisc.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                //Actualizo el registro marcándolo con una respuesta inválida
                utilizacionServicios.s_marcarRespuestaPeticion(li_idUtilizacionServicio, false, samcore.respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }
            // Outside the try, so a service reply that is not a JSON object throws after the entry
            // was already marked ok.
            return JObject.Parse(respuesta);
        }
        #endregion

        #endregion

        #endregion
    }
}
