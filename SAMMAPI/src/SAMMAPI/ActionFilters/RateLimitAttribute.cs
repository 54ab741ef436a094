/*
 * Counts failed calls per client address and URL path in the process-wide MemoryCache.Default.
 * Once the count reaches the limit, it answers 429 with an error JSON and the action does not run.
 * OnActionExecuting only reads the counter, while OnActionExecuted raises it under a lock after a
 * failed call. Each failure resets the entry to expire _minutes from now, so a block lasts until
 * _minutes after the last failure. A successful call does not reset the count.
 */
using System;
using System.Net.Http;
using System.Runtime.Caching;
using System.Web;
using System.Web.Http.Controllers;
using System.Web.Http.Filters;
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;

namespace SAMMAPI.ActionFilters
{
    /// <summary>
    /// Filtro de protección contra fuerza bruta (Rate Limiting).
    /// </summary>
    public class RateLimitAttribute : ActionFilterAttribute
    {
        /// <summary>
        /// Static, so counters are shared by every action that carries this attribute and by any
        /// other user of the default cache. The "RateLimit_" prefix keeps these keys apart, and the
        /// path in the key keeps actions apart.
        /// </summary>
        private static readonly MemoryCache Cache = MemoryCache.Default;
        /// <summary>
        /// Makes the read-add-write on a key atomic between threads of this process; the read in
        /// OnActionExecuting is not locked.
        /// </summary>
        private static readonly object CacheLock = new object();
        private readonly int _maxRequests;
        private readonly int _minutes;

        /// <summary>
        /// Constructor del filtro de limitación de tasa
        /// </summary>
        /// <param name="maxRequests">Número máximo de solicitudes permitidas</param>
        /// <param name="minutes">Ventana de tiempo en minutos para bloquear al usuario</param>
        public RateLimitAttribute(int maxRequests, int minutes)
        {
            _maxRequests = maxRequests;
            _minutes = minutes;
        }

        public override void OnActionExecuting(HttpActionContext actionContext)
        {
            string clientIp = GetClientIp(actionContext);
            string key = $"RateLimit_{clientIp}_{actionContext.Request.RequestUri.AbsolutePath}";

            object requests = Cache.Get(key);
            if (requests != null)
            {
                // Example: with maxRequests 5, five failures leave a count of 5, and the sixth
                // call is refused here until the entry expires.
                if ((int)requests >= _maxRequests)
                {
                    actionContext.Response = actionContext.Request.CreateResponse((System.Net.HttpStatusCode)429, MiscelaneaWS.f_job_armarRespuestaError("Demasiados intentos fallidos. Por favor, intenta de nuevo más tarde."));
                    return;
                }
            }

            base.OnActionExecuting(actionContext);
        }

        public override void OnActionExecuted(HttpActionExecutedContext actionExecutedContext)
        {
            // Controlamos tanto excepciones no controladas como respuestas de error (401, 400, 404, etc.)
            bool isError = false;
            
            if (actionExecutedContext.Exception != null)
            {
                isError = true;
            }
            else if (actionExecutedContext.Response != null && !actionExecutedContext.Response.IsSuccessStatusCode)
            {
                int statusCode = (int)actionExecutedContext.Response.StatusCode;
                // Rate Limit Exceeded (429) no se cuenta como fallo para el contador
                if (statusCode >= 400 && statusCode != 429)
                {
                    isError = true;
                }
            }

            if (isError)
            {
                string clientIp = GetClientIp(actionExecutedContext.ActionContext);
                string key = $"RateLimit_{clientIp}_{actionExecutedContext.ActionContext.Request.RequestUri.AbsolutePath}";
                
                lock (CacheLock)
                {
                    int count = 1;
                    object existing = Cache.Get(key);
                    if (existing != null)
                    {
                        count = ((int)existing) + 1;
                    }

                    // The absolute expiry is renewed on every failure. Example: with minutes 10,
                    // failures at minute 0 and minute 8 keep the entry alive until minute 18.
                    Cache.Set(key, count, DateTimeOffset.Now.AddMinutes(_minutes));
                }
            }

            base.OnActionExecuted(actionExecutedContext);
        }

        private string GetClientIp(HttpActionContext actionContext)
        {
            // Reads the ASP.NET context that Web API stores under "MS_HttpContext".
            // UserHostAddress is the immediate peer, so clients behind one proxy share a counter,
            // and without that property every caller shares the "unknown" key.
            if (actionContext.Request.Properties.ContainsKey("MS_HttpContext"))
            {
                dynamic httpContext = actionContext.Request.Properties["MS_HttpContext"];
                return httpContext?.Request?.UserHostAddress;
            }
            return "unknown";
        }
    }
}
