/*
 * Handles POST api/cat/atributo for authenticated callers. The raw body is logged as a service
 * request, and the caller's user id, eid and uid feed an Atributo that builds the result. The
 * request log entry is then marked as succeeded or failed. The method answers with a JSON array:
 * either the creation result or a single error object.
 */
namespace Controllers.Maestros
{
    using Controllers.Miscelanea;
    using Controllers.Seguridad;
    using Newtonsoft.Json.Linq;
    using samcore;
    using System;
    using System.Collections.Generic;
    using System.Net;
    using System.Net.Http;
    using System.Threading.Tasks;
    using System.Web;
    using System.Web.Http;
    using Swashbuckle.Swagger.Annotations;
    using SAMMAPI.Models.Response;
    using samm_logica;

    [Authorize]
    [RoutePrefix("api/cat")]
    public class AtributoController : ApiController
    {
        public IEnumerable<string> Get()
        {
            return new string[] { "value1", "value2" };
        }

        public string Get(int id)
        {
            return "value";
        }

        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [Route("atributo")]
        [HttpPost]
        public async Task<JArray> f_str_crearAtributo()
        {
            // The body is read first because it is both the logged request data and the input to
            // f_str_crearAtributo.
            string strData = await Request.Content.ReadAsStringAsync();  
            IUtilizacionServicios iUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string strUrlAbsolutaPeticion = HttpContext.Current.Request.Url.AbsoluteUri, strRetorno = "";
            int IntIdPeticion = 0;
            IUsuario iUsuario = new Usuario();
            int intIdUsuario = iUsuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS mis = new MiscelaneaWS();
            // The request is registered before the user check, so calls from an identity with no
            // user id (0) are recorded too, with the caller IP and URL, under the "ter" tag.
            IntIdPeticion = iUtilizacionServicios.f_int_registrarPeticion(intIdUsuario, "[" + mis.GetUserIP() + "] [" + strUrlAbsolutaPeticion + "]", "ter", "f_str_crearAtributo", strData);
            if (intIdUsuario > 0)
            {
                try
                {
                    IAtributo iAtributo = new Atributo(iUsuario.f_int_obtenerIdUsuario()
                                            , iUsuario.f_str_obtenerEid()
                                            , iUsuario.f_str_obtenerUid());
                    // The returned text must be a JSON array, because it is parsed at the end,
                    // after the log entry has already been marked successful.
                    strRetorno = iAtributo.f_str_crearAtributo(strData);
                    iUtilizacionServicios.s_marcarRespuestaPeticion(IntIdPeticion, true, respuesta.exitoso.ToString() + "|" + strRetorno);
                }
                catch (Exception ex)
                {
                    // Wrapping the error object in brackets gives the same array shape as a
                    // success, so the final parse works on both paths.
                    strRetorno = "[" + mis.f_job_armarRespuesta(null, ex.Message, 0).ToString() + "]";
                    iUtilizacionServicios.s_marcarRespuestaPeticion(IntIdPeticion, false, respuesta.fallido.ToString() + "|"
                                    + ex.Message + "|" + ex.StackTrace);
                }
            }
            else
            {
                strRetorno = "[" + mis.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name
                                        , 0).ToString() + "]";
                iUtilizacionServicios.s_marcarRespuestaPeticion(IntIdPeticion, false, respuesta.fallido.ToString() + "|"
                                   + strRetorno);
            }


            return JArray.Parse(strRetorno);
        }

        public void Put(int id, [FromBody]string value)
        {
        }

        public void Delete(int id)
        {
        }
    }
}
