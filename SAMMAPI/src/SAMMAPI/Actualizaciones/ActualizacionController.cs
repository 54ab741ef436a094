/*
 * Answers an anonymous GET that checks a license version string and returns the verdict as JSON.
 * Each call is first recorded through a usage-service object from samcore's factory, tagged with
 * the caller IP and the full URL. The check then runs in an Actualizacion object, and the recorded
 * request is marked as succeeded or failed using the id returned at registration.
 */
using System;
using System.Net;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using System.Web.Http.Cors;
using Controllers.Actualizaciones;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using SAMMAPI.Models.Response;
using Swashbuckle.Swagger.Annotations;

namespace SAMMAPI.Actualizaciones
{
    [AllowAnonymous]
    [RoutePrefix("api/actualizacion")]
    public class ActualizacionController : ApiController
    {
        #region validarVersion

        /// <summary>
        /// Api validar versión
        /// </summary>
        [HttpGet]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("validarVersion/{licencia_version}")]
        public JObject f_str_validarVersion(string licencia_version)
        {
            string respuesta;
            IUtilizacionServicios iUtilizacionServicios = samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string url = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;

            IUsuario r_itf_usuario = new Usuario();
            int idUsuario = 1;
            IMiscelaneaWS iMiscelaneaWS = new MiscelaneaWS();
            // Registered before the try so both branches close the same record; the log entry is
            // filed under user id 1.
            int pk_int_idPeticion = iUtilizacionServicios.f_int_registrarPeticion(idUsuario, "[" + iMiscelaneaWS.GetUserIP() + "] [" + url + "]", "act", "f_str_validarVersion", licencia_version);
            try
            {
                IActualizacion iActualizacion = new Actualizacion(idUsuario, "01", r_itf_usuario.f_str_obtenerUid());
                respuesta = iActualizacion.f_str_validarVersion(licencia_version);
                iUtilizacionServicios.s_marcarRespuestaPeticion(pk_int_idPeticion, true, samcore.respuesta.exitoso.ToString() + "|" + respuesta);
            }
            catch (Exception ex)
            {
                // Any failure still yields a JSON body, built from a null payload and the
                // exception message, while the log keeps the message and stack trace separated by
                // '|'.
                respuesta = iMiscelaneaWS.f_job_armarRespuesta(null, ex.Message).ToString();
                iUtilizacionServicios.s_marcarRespuestaPeticion(pk_int_idPeticion, false, samcore.respuesta.fallido.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }
            // Parsing happens outside the try, so a result that is not a JSON object throws here
            // without being recorded.
            return JObject.Parse(respuesta);
        }
        #endregion
    }
}
