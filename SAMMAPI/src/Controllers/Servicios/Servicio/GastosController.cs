/*
 * Provides an authorized GET endpoint at api/gas/catalogo that returns the expense catalog for the
 * current user as JSON. Each call is first registered with the caller's IP and URL. Gasto then
 * builds the catalog from the user's id, eid and uid. The registered request is marked as
 * succeeded with the JSON, or as failed with the message and stack trace.
 */
using Controllers.Miscelanea;
using Controllers.Servicio;
using Controllers.Seguridad;

using Newtonsoft.Json.Linq;
using SAMMAPI.Models.Response;
using samcore;
using Swashbuckle.Swagger.Annotations;
using System;
using System.Net;
using System.Net.Http;
using System.Web;
using System.Web.Http;

namespace Controllers.Servicios.Servicio
{
    /// <summary>
    /// Controlador de métodos en lexia para el servicio de gastos.
    /// </summary>
    [Authorize]
    [RoutePrefix("api/gas")]
    public class GastosController : ApiController
    {
        /// <summary>
        /// Servicio para obtener el catálogo de gastos homologados de subrogación con el fin de realizar el requerimiento de gastos.
        /// </summary>
        /// <returns>JSON con las opciones para gastos.</returns>
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("catalogo")]
        [HttpGet]
        public JObject f_job_obtenerCatalogoGasto()
        {
            //Se establecen las variables siempre al principio, 
            string v_str_jsonRespuesta;
            IUtilizacionServicios cmdServiciosUtilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string v_str_urlpeticion = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario v_obj_usuario = new Usuario();
            int v_int_idUsuario = v_obj_usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS miscelaneaWS = new MiscelaneaWS();
            // Registration happens before the try, so a failure here is not caught and no catalog
            // is built. The returned id links this request to the success or failure mark made
            // later.
            int int_peticionReg = cmdServiciosUtilizacion.f_int_registrarPeticion(v_int_idUsuario, "[" + miscelaneaWS.GetUserIP() + "] [" + v_str_urlpeticion + "]", "gas", "f_job_obtenerCatalogoGasto", "");

            try
            {
                IGasto v_obj_gasto = new Gasto(v_int_idUsuario, v_obj_usuario.f_str_obtenerEid(), v_obj_usuario.f_str_obtenerUid());
                v_str_jsonRespuesta = v_obj_gasto.f_str_obtenerCatalogoGasto();
                cmdServiciosUtilizacion.s_marcarRespuestaPeticion(int_peticionReg, true, respuesta.exitosa.ToString() + "|" + v_str_jsonRespuesta);
            }
            catch (Exception excp)
            {
                // On error the client gets a response built from the exception message alone. The
                // stack trace goes only to the request log.
                v_str_jsonRespuesta = miscelaneaWS.f_job_armarRespuesta(null, excp.Message, 0).ToString();
                cmdServiciosUtilizacion.s_marcarRespuestaPeticion(int_peticionReg, false, respuesta.error.ToString() + "|" + excp.Message + "|" + excp.StackTrace);
            }
            // Both paths end in JObject.Parse, so the catalog string must be a single JSON object.
            // Otherwise Parse throws after the request was already marked successful.
            return JObject.Parse(v_str_jsonRespuesta);
        }
    }
}
