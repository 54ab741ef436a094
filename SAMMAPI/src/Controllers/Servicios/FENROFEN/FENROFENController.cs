/*
 * Exposes a GET endpoint that runs monthly OT generation and returns the result as JSON. Each call
 * is first recorded in a usage registry with the caller's IP and URL. The generator then runs
 * under the current user's id, Eid and Uid. The same registry entry is marked ok with the reply,
 * or error with the exception message and stack trace. Both paths produce a JSON string that is
 * parsed at the end.
 */
#region USING'S

using System;
using System.Net;
using System.Web;
using System.Web.Http;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;

using SAMMAPI.Models.DTO;
using SAMMAPI.Models.Response;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;

#endregion

namespace Controllers.Servicios.FENROFEN
{
    /// <summary>
    /// AllowAnonymous lets these routes skip authorization, unlike the AI and PRITALIO controllers;
    /// the user id is still read from Usuario.
    /// </summary>
    [AllowAnonymous]
    [RoutePrefix("api/cli/fenrofen")]
    public class FENROFENController : ApiController
    {
        #region METODOS

        #region PUBLICOS

        #region GET

        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet]
        [Route("otsMensuales")]
        public JObject f_str_generarOTsMensuales()
        {
            // The id returned on registration ties the start record to the outcome update made
            // later in this method.
            IUtilizacionServicios utilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            //Obtengo la url completa de la solicitud
            string Url = HttpContext.Current.Request.Url.AbsoluteUri;

            //Obtengo el id del usuario desde la session console del API
            IUsuario llm_obj_usuario = new Usuario();
            // The same user id goes into the registry entry and into the generator.
            int llm_int_idUsuario = llm_obj_usuario.f_int_obtenerIdUsuario();
            // Used for the caller IP and for the error reply; the registration passes an empty
            // request body because a GET carries none.
            IMiscelaneaWS objMisc = new MiscelaneaWS();
            //Inserto el detalle de la solicitud en la tabla de control
            int li_idUtilizacionServicio = utilizacionServicios.f_int_registrarPeticion(llm_int_idUsuario, "[" + objMisc.GetUserIP() + "] [" + Url + "]", "cli-fenrofen", "f_str_generarOTsMensuales",
                                                                                        string.Empty);

            // Assigned in both branches, so the final parse always has a value.
            string respuesta;
            // Registration happens before this try, so a failure there propagates and generation
            // never runs.
            try
            {
                //Ejecutar metodo para generar las OTs mensuales
                ISEMGER l_FENROFEN = new FENROFEN(llm_int_idUsuario, llm_obj_usuario.f_str_obtenerEid(), llm_obj_usuario.f_str_obtenerUid());
                // The reply is stored in the registry after the ok value and a pipe, and is also
                // what gets parsed and returned.
                respuesta = l_FENROFEN.f_str_generarOTsMensuales();

                //Actualizo el registro marcándolo con una respuesta válida
                utilizacionServicios.s_marcarRespuestaPeticion(li_idUtilizacionServicio, true, samcore.respuesta.ok.ToString() + "|" + respuesta);
            }
            catch (Exception ex)
            {
                // The caller gets this JSON error with a normal 200 status, while only the
                // registry keeps the stack trace.
                respuesta = objMisc.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                //Actualizo el registro marcándolo con una respuesta inválida
                utilizacionServicios.s_marcarRespuestaPeticion(li_idUtilizacionServicio, false, samcore.respuesta.error.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }

            // Runs outside the try, so a reply that is not JSON object text throws after the
            // registry already marked success.
            return JObject.Parse(respuesta);
        }

        #endregion

        #endregion

        #endregion
    }
}
