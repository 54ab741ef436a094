/*
 * Exposes one authenticated POST endpoint that passes a case-classification request to a service
 * object and returns its result with a 200 OK. The constructor builds that service from the
 * current user's id, Eid and Uid, so every action on a controller instance runs under the user
 * seen at construction. The action awaits the service and returns its reply unchanged.
 */
#region USING'S

using Controllers.AI;
using Controllers.Seguridad;
using System;
using System.Web.Http;
using SAMMAPI.ActionFilters;
using SAMMAPI.App_Start;
using System.Threading.Tasks;
using Swashbuckle.Examples;
using SAMMAPI.Models.DTO.AI;
using SAMMAPI.Models.DTO.AI.Examples;
using SAMMAPI.Models.DTO;
using System.Web.Http.Description;
using System.Net;
using Swashbuckle.Swagger.Annotations;

#endregion

namespace Controllers.Servicios.AI
{
    [Authorize]
    [RoutePrefix("api/ai")]
    public class AIController : ApiController
    {
        #region VARIABLES

        /// <summary>
        /// Set once in the constructor and readonly, so the user context captured there is the one
        /// every action on this instance uses.
        /// </summary>
        readonly IServicioAI a_servicioAI;
        const string c_str_modulo = "AI";

        #endregion

        #region PROPIEDADES



        #endregion

        #region CONSTRUCTORES

        public AIController()
        {
            // The three identifiers are passed in id, Eid, Uid order, the same order the FENROFEN
            // and PRITALIO constructors receive them.
            Usuario l_obj_usuario = new Usuario();
            a_servicioAI = new ServicioAI(l_obj_usuario.f_int_obtenerIdUsuario(),
                                          l_obj_usuario.f_str_obtenerEid(),
                                          l_obj_usuario.f_str_obtenerUid());
        }

        #endregion

        #region METODOS

        /// <summary>
        /// The Swagger attributes document the example body and the 200, 400, 401 and 500
        /// responses; LogRequest names the module and action for request logging.
        /// </summary>
        [HttpPost]
        [Route("solicitudes/clasificarCaso")]
        [LogRequest("AI", "f_tsk_clasificarCaso", true, true, true, true)]
        [SwaggerRequestExample(typeof(SolicitudClasificacionCasoDTO), typeof(SolicitudClasificacionCasoExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(RespuestaClasificacionCasoExample))]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(RespuestaClasificacionCasoDTO))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(System.Collections.Generic.List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public async Task<IHttpActionResult> f_tsk_clasificarCaso([FromBody] SolicitudClasificacionCasoDTO p_obj_solicitud)
        {
            // There is no try/catch here, so a service exception goes to the Web API pipeline,
            // which by default answers with a 500, instead of becoming a JSON error body as in the
            // cli controllers.
            RespuestaClasificacionCasoDTO l_obj_respuesta = await a_servicioAI.f_tsk_clasificarCaso(p_obj_solicitud);
            return Ok(l_obj_respuesta);
        }

        #endregion
    }
}
