/*
 * Exposes the two listing entry points of Maestro under api/buscar. One is a GET with table and
 * filter in the path plus the query string as dynamic filters; the other is a POST "identado"
 * whose JSON body carries the whole request. Each one logs the request under the "maestro" tag,
 * runs the matching Maestro overload with the caller's user id, eid and uid, marks the log entry
 * as succeeded or failed, and returns the result as a JArray.
 */
namespace Controllers.Maestros
{
    using System;
    using System.Collections.Generic;
    using System.Net;
    using System.Net.Http;
    using System.Threading.Tasks;
    using System.Web;
    using System.Web.Http;
    using Controllers.Miscelanea;
    using Controllers.Seguridad;
    using Newtonsoft.Json.Linq;
    using samcore;
    using Swashbuckle.Swagger.Annotations;
    using SAMMAPI.Models.Response;
    using samm_logica;

    [Authorize]
    [RoutePrefix("api/buscar")]
    public class MaestrosController : ApiController
    {
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("{tabla}/{filtro}")]
        [HttpGet]
        public JArray f_job_listarMaestro(string tabla, string filtro)
        {
            IUtilizacionServicios iUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            // Every query string pair of the current request is collected here and passed on as a
            // dynamic filter for the table.
            List<KeyValuePair<string, string>> lstFiltrosDinamicos = MiscelaneaWS.f_lst_obtenerQueryStrings(); 
            string strUrlAbsolutaPeticion = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario iUsuario = new Usuario();
            int intIdUsuario = iUsuario.f_int_obtenerIdUsuario();
            int IntIdPeticion = 0;
            IMiscelaneaWS mis = new MiscelaneaWS();
            // Only the table name is stored as request data; the filter and query string reach the
            // log only through the URL.
            IntIdPeticion = iUtilizacionServicios.f_int_registrarPeticion(intIdUsuario, "[" + mis.GetUserIP() + "] [" + strUrlAbsolutaPeticion + "]", "maestro", "f_job_listarMaestro", tabla);
            string str;
            try
            {

                IMaestro confiMaestro = new Maestro(intIdUsuario
                        , iUsuario.f_str_obtenerEid()
                        , iUsuario.f_str_obtenerUid());
                // This overload receives the filter straight from the path, together with the
                // dynamic filters collected above.
                str = confiMaestro.f_str_listarMaestro(tabla,filtro,lstFiltrosDinamicos);
                iUtilizacionServicios.s_marcarRespuestaPeticion(IntIdPeticion, true, respuesta.exitoso.ToString() + "|" + str);
            }
            catch (Exception ex)
            {
                // Errors become a one-element array with the message, so both paths return the
                // same array shape; the message and stack trace go to the log.
                str = "[" + mis.f_job_armarRespuesta(null, ex.Message, 0).ToString() + "]";
                iUtilizacionServicios.s_marcarRespuestaPeticion(IntIdPeticion, false, respuesta.fallido.ToString() + "|"+ex.Message + "|"+ex.StackTrace);
            }
            return JArray.Parse(str);
        }

        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("identado")]
        [HttpPost]
        public async Task<JArray> f_jar_listarMaestro()
        {
            // The raw body is both the logged request data and the JSON that Maestro parses for
            // tabla, filtro and identador.
            string strData = await Request.Content.ReadAsStringAsync();
            IUtilizacionServicios iUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string strUrlAbsolutaPeticion = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario iUsuario = new Usuario();
            int intIdUsuario = iUsuario.f_int_obtenerIdUsuario();
            int IntIdPeticion = 0;
            IMiscelaneaWS mis = new MiscelaneaWS();
            IntIdPeticion = iUtilizacionServicios.f_int_registrarPeticion(intIdUsuario, "[" + mis.GetUserIP() + "] [" + strUrlAbsolutaPeticion + "]", "maestro", "f_jar_listarMaestro", strData);
            string str;
            try
            {

                IMaestro confiMaestro = new Maestro(intIdUsuario
                        , iUsuario.f_str_obtenerEid()
                        , iUsuario.f_str_obtenerUid());

                // A missing field, or an identador longer than one character, throws inside
                // Maestro and ends in the catch below.
                str = confiMaestro.f_str_listarMaestro(strData);
                iUtilizacionServicios.s_marcarRespuestaPeticion(IntIdPeticion, true, respuesta.exitoso.ToString() + "|" + str);
            }
            catch (Exception ex)
            {
                str = "[" + mis.f_job_armarRespuesta(null, ex.Message, 0).ToString() + "]";
                iUtilizacionServicios.s_marcarRespuestaPeticion(IntIdPeticion, false, respuesta.fallido.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }
            return JArray.Parse(str);
        }


  
    }
}
