using System.Web.Http;
using System.Web.Http.Cors;
using Controllers;

namespace SAMMAPI.App_Start
{
    /// <summary>
    /// Configuracion de Web API: rutas por atributo, CORS y validacion del token.
    /// </summary>
    public static class WebApiConfig
    {
        public static void Register(HttpConfiguration config)
        {
            config.EnableCors(new EnableCorsAttribute("*", "*", "*"));
            config.MapHttpAttributeRoutes();
            config.Routes.MapHttpRoute(
                name: "DefaultApi",
                routeTemplate: "api/{controller}/{id}",
                defaults: new { id = RouteParameter.Optional });
            config.MessageHandlers.Add(new TokenValidationHandler());
        }
    }
}
