using System.Web;
using System.Web.Http;
using SAMMAPI.App_Start;

namespace SAMMAPI
{
    /// <summary>
    /// Aplicacion web del API: registra la configuracion de Web API al iniciar.
    /// </summary>
    public class Global : HttpApplication
    {
        /// <summary>Encabezado de autorizacion ("esquema token") de la peticion en curso.</summary>
        public static string g_str_token
        {
            get { return HttpContext.Current?.Items["g_str_token"] as string ?? ""; }
            set { HttpContext.Current.Items["g_str_token"] = value; }
        }

        /// <summary>Id de la peticion en curso registrada por los servicios de Click.</summary>
        public static int g_int_idPeticion
        {
            get { return HttpContext.Current?.Items["g_int_idPeticion"] as int? ?? 0; }
            set { HttpContext.Current.Items["g_int_idPeticion"] = value; }
        }

        protected void Application_Start()
        {
            GlobalConfiguration.Configure(WebApiConfig.Register);
        }

        /// <summary>
        /// Mono keeps HttpContext.Current in the call context under "c" as data that stays on its
        /// thread; set as logical data it follows the request across awaits as well.
        /// </summary>
        protected void Application_BeginRequest()
        {
            System.Runtime.Remoting.Messaging.CallContext.LogicalSetData("c", HttpContext.Current);
        }
    }
}
