/*
 * Refuses the action with 403 Forbidden and an error JSON whenever
 * MiscelaneaWS.f_bol_esApiQuavavan returns false. Setting the response stops the pipeline before
 * the action runs; otherwise the request passes on unchanged.
 */
using System.Net;
using System.Net.Http;
using System.Web.Http.Controllers;
using System.Web.Http.Filters;
using Controllers.Miscelanea;

namespace SAMMAPI.ActionFilters
{
    public class ValidarApiQuavavanAttribute : ActionFilterAttribute
    {
        public override void OnActionExecuting(HttpActionContext actionContext)
        {
            if (!MiscelaneaWS.f_bol_esApiQuavavan())
            {
                actionContext.Response = actionContext.Request.CreateResponse(
                    HttpStatusCode.Forbidden, 
                    MiscelaneaWS.f_job_armarRespuestaError("El dominio no está autorizado para esta operación.")
                );
            }
        }
    }
}
