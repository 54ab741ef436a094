/*
 * Serves GET api/maestros/sucursales, which lists the branches of the caller's enterprise as a
 * JSON string. The request is first registered with the usage service under
 * "ter"/"mob_obtenerSucursales", along with the caller IP and URL. The endpoint then delegates to
 * Sucursales and marks the log entry as succeeded or failed. Unlike the write endpoints, it does
 * not check that the user id is positive. On failure it returns the exception message as plain
 * text instead of a JSON array.
 */
using Swashbuckle.Swagger.Annotations;
using System;
using System.Net.Http;
using System.Web.Http;
using System.Web.Http.Cors;

namespace Controllers.Maestros
{
    [Authorize]
    [RoutePrefix("api/maestros/sucursales")]
    public class SucursalesController : ApiController
    {
        [HttpGet]
        [Route("")]
        [SwaggerResponseAttribute(System.Net.HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.")] 
        [SwaggerResponseAttribute(System.Net.HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponseAttribute(System.Net.HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        public string f_str_obtenerSucursales()
        {
            samcore.IUtilizacionServicios t_uti_utilizacion = samcore.FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string t_str_controller = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;
            int t_int_idPeticion = 0;
            Controllers.Seguridad.IUsuario l_obj_usuario = new Controllers.Seguridad.Usuario();
            Controllers.Miscelanea.IMiscelaneaWS t_miscelaneaWS = new Controllers.Miscelanea.MiscelaneaWS();
            int t_int_idUsuario = l_obj_usuario.f_int_obtenerIdUsuario();
            // The logged request body is empty because a GET carries none.
            t_int_idPeticion = t_uti_utilizacion.f_int_registrarPeticion(t_int_idUsuario, "[" + t_miscelaneaWS.GetUserIP() + "] [" + t_str_controller + "]", "ter", "mob_obtenerSucursales", "");


            
            
            string JSONresponse = "";


            try
            {
                Isucursal t_ter_tercero = new Controllers.Maestros.Sucursales(t_int_idUsuario, l_obj_usuario.f_str_obtenerEid(), l_obj_usuario.f_str_obtenerUid());

               
                JSONresponse = t_ter_tercero.f_str_obtenerSucursales();
                // The stored success record places the request id between the status and the JSON
                // listing.
                t_uti_utilizacion.s_marcarRespuestaPeticion(t_int_idPeticion, true, samcore.respuesta.por_procesar + "|" + t_int_idPeticion.ToString() + "|" + JSONresponse);
            }
            catch (Exception e)
            {
                // Callers receive the bare exception message, which is not JSON, so they cannot
                // always parse the response.
                JSONresponse = e.Message;
                // e.ToString() stores the exception type, message and stack trace together.
                t_uti_utilizacion.s_marcarRespuestaPeticion(t_int_idPeticion, false, samcore.respuesta.error + "|" + e.ToString());
            }

            return JSONresponse;

        }
    }
}
