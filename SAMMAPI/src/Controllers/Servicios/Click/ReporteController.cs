/*
 * Exposes three endpoints under api/cli for reports and files. Each endpoint first registers the
 * call with the samcore usage service and stores the returned id in the static
 * Global.g_int_idPeticion. It then does its work in a try block and finally marks that request as
 * succeeded or failed, logging either the response or the exception message and stack trace. The
 * two POST endpoints pass the raw body to Reporte and turn its "ok|..." or error string into a
 * small XML reply. The anonymous GET endpoint fetches a file through Archivos and returns JSON.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Microsoft.CSharp.RuntimeBinder;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using SAMMAPI;
using SAMMAPI.Controllers.Clientes;
using SAMMAPI.Models.Response;
using Swashbuckle.Swagger.Annotations;
using System;
using System.Net;
using System.Security;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;

namespace Controllers.Servicios.Click
{
    /// <summary>
    /// The Authorize requirement applies to every action except f_obtenerArchivo, which is marked
    /// AllowAnonymous.
    /// </summary>
    [BasicAuthFilter]
    [Authorize]
    [RoutePrefix("api/cli")]
    public class ReporteController : ApiController
    {
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost, Route("reporte")]
        /// <summary>
        ///     Retorna un XML de resultado al reportar un datatable desde click software.
        /// </summary>
        /// <returns>
        ///     Mensaje de confirmacion enXML., 
        /// </returns>
        public async Task<string> f_str_reportar()
        {
            // Read first so the same text is both logged with the request and handed unparsed to
            // the report.
            var v_str_parametros = await Request.Content.ReadAsStringAsync();
            var v_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            var o_ruta = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario v_iusuario = new Usuario();
            var v_id_usuario = v_iusuario.f_int_obtenerIdUsuario();
            int v_int_id_peticion = 0;
            MiscelaneaWS v_OMisWS = new MiscelaneaWS();
            // The log entry carries the caller IP and full URL in brackets, the category "ort" and
            // the operation name; the returned id links the later outcome mark to this entry.
            v_int_id_peticion = v_utilizacion.f_int_registrarPeticion(v_id_usuario, "[" + v_OMisWS.GetUserIP() + "] [" +
                o_ruta + "]", "ort", "f_str_reportar-clickSoftware", v_str_parametros);

            // A static field, so each request replaces the value left by any other.
            Global.g_int_idPeticion = v_int_id_peticion;
            string respuesta = "";
            string t_str_idTransaccion = "";


            try
            {
                IReporte reporte;
                reporte = new Reporte(
                    v_id_usuario,
                    v_iusuario.f_str_obtenerEid(),
                    v_iusuario.f_str_obtenerUid());

                // The out parameter supplies the transaction id logged with the outcome; it stays
                // empty if the call throws before assigning it.
                respuesta = reporte.f_str_reportar(v_str_parametros, out t_str_idTransaccion);

                // This test is case-sensitive while the final check lower-cases first, so an "OK|"
                // reply is logged as a business error yet answered with Status='1'.
                if (respuesta.StartsWith("ok|"))
                {
                    v_utilizacion.s_marcarRespuestaPeticion(v_int_id_peticion, true, samcore.respuesta.MensajeOkSimple.ToString() + "|" + respuesta, false, t_str_idTransaccion);
                }
                else
                {
                    v_utilizacion.s_marcarRespuestaPeticion(v_int_id_peticion, false, samcore.respuesta.ErrorNegocio.ToString() + "|" + respuesta, false, t_str_idTransaccion);
                }

            }
            catch (Exception ex)
            {
                // The exception message becomes the reply text and so ends up inside the Error
                // element.
                respuesta = ex.Message;
                v_utilizacion.s_marcarRespuestaPeticion(v_int_id_peticion, false, (samcore.respuesta.ErrorNegocio.ToString() + "|" + ex.Message + "|" + ex.StackTrace), false, t_str_idTransaccion); 
            }
            // Any reply starting with "ok|" in any case becomes a fixed success element; anything
            // else is escaped by SecurityElement.Escape so characters such as < and & cannot break
            // the Error element.
            if (respuesta.ToLower().StartsWith("ok|"))
                respuesta = "<MessageResult Status='1'/>";
            else
                respuesta = "<Error>" + SecurityElement.Escape(respuesta) + "</Error>";

            return respuesta;
        }

        /// <summary>
        /// Same flow and the same Reporte.f_str_reportar call as the endpoint above, but logged
        /// under category "gen" with its own operation name and with a lower-cased prefix test when
        /// logging.
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpPost, Route("reporte/archivo")]
        /// <summary>
        ///     Retorna un XML de resultado al reportar los archivos desde click software.
        /// </summary>
        /// <returns>
        ///     Mensaje de confirmacion en XML., 
        /// </returns>
        public async Task<string> f_str_reportarArchivo()
        {
            var v_str_parametros = await Request.Content.ReadAsStringAsync();
            var v_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            var o_ruta = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario v_iusuario = new Usuario();
            var v_id_usuario = v_iusuario.f_int_obtenerIdUsuario();
            int v_int_id_peticion = 0;
            MiscelaneaWS v_OMisWS = new MiscelaneaWS();
            v_int_id_peticion = v_utilizacion.f_int_registrarPeticion(v_id_usuario, "[" + v_OMisWS.GetUserIP() + "] [" +
                o_ruta + "]", "gen", "f_str_reportarArchivo-clickSoftware", v_str_parametros);

            Global.g_int_idPeticion = v_int_id_peticion;
            string respuesta = "";
            string t_str_idTransaccion = "";


            try
            {
                IReporte reporte;
                reporte = new Reporte(
                    v_id_usuario,
                    v_iusuario.f_str_obtenerEid(),
                    v_iusuario.f_str_obtenerUid());

                respuesta = reporte.f_str_reportar(v_str_parametros, out t_str_idTransaccion);

                if (respuesta.ToLower().StartsWith("ok|"))
                {
                    v_utilizacion.s_marcarRespuestaPeticion(v_int_id_peticion, true, samcore.respuesta.MensajeOkSimple.ToString() + "|" + respuesta, false, t_str_idTransaccion);
                }
                else
                {
                    v_utilizacion.s_marcarRespuestaPeticion(v_int_id_peticion, false, samcore.respuesta.ErrorNegocio.ToString() + "|" + respuesta, false, t_str_idTransaccion);
                }

            }
            catch (Exception ex)
            {
                respuesta = ex.Message;
                v_utilizacion.s_marcarRespuestaPeticion(v_int_id_peticion, false, (samcore.respuesta.ErrorNegocio.ToString() + "|" + ex.Message + "|" + ex.StackTrace), false, t_str_idTransaccion);
            }
            if (respuesta.ToLower().StartsWith("ok|"))
                respuesta = "<MessageResult Status='1'/>";
            else
                respuesta = "<Error>" + SecurityElement.Escape(respuesta) + "</Error>";

            return respuesta;
        }









        #region  APPS ANDROID Y LA NUEVA PAGINA DE CLICK SOTFWARE PUBLIC
        //Api para recibir archivos las nuevas apps de android que el cliente dejo
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [HttpGet, Route("archivoAWS"), AllowAnonymous]
        /// <summary>
        ///     Obtener el archivo descargado en Amazon S3
        /// </summary>
        /// <returns>
        ///     Retorna la ruta del archivo
        /// </returns>
        public Task<JObject> f_obtenerArchivo()
        {
            var v_str_respuesta = "";
            string v_str_codigoError = string.Empty;
            var v_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            var v_url = new Uri(v_str_url);
            // Query value t is passed as the key and id as the file id; a missing parameter gives
            // null for that argument.
            var v_str_llave = HttpUtility.ParseQueryString(v_url.Query).Get("t");
            var v_str_idArchivo = HttpUtility.ParseQueryString(v_url.Query).Get("id");
            var v_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            MiscelaneaWS v_OMisWS = new MiscelaneaWS();


            // No user is resolved here, so the call is logged under the fixed user id 1 with an
            // empty body.
            int v_int_id_peticion = v_utilizacion.f_int_registrarPeticion(1, "[" + v_OMisWS.GetUserIP() + "] [" +
                v_str_url + "]", "gen", "f_obtenerArchivo", string.Empty);

            Global.g_int_idPeticion = v_int_id_peticion;


            try
            {
                IArchivos v_iArchivos = new Archivos();
                v_str_respuesta = v_iArchivos.f_str_obtenerArchivo(v_str_idArchivo, v_str_llave);
                v_utilizacion.s_marcarRespuestaPeticion(v_int_id_peticion, true, respuesta.MensajeOkSimple.ToString() + "|" + v_str_respuesta);
            }
            catch (Exception ex)
            {
                // On failure the reply is built by MiscelaneaWS.f_job_armarRespuesta from the
                // exception message, with 0 as its third argument.
                v_str_respuesta = v_OMisWS.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                v_utilizacion.s_marcarRespuestaPeticion(v_int_id_peticion, false, respuesta.ErrorNegocio.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }


            // Parsing runs outside the try, so a result that is not a JSON object throws to the
            // caller after the request was already marked as succeeded.
            return Task.FromResult(JObject.Parse(v_str_respuesta));
        }


        #endregion
    }
}
