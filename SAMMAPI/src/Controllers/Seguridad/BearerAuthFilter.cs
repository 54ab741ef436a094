/*
 * Decides whether basic mode is expected from the attributes, then authorizes either an
 * authenticated "AuthenticationTypes.Federation" identity when it is not expected, or a "Basic"
 * identity when it is. BasicAuthFilter on the controller or the action makes basic mode expected.
 * When the controller has BasicAuthFilter and the action has BearerAuthFilter, basic mode instead
 * follows the identity's actual type.
 */
using System.Linq;
using System.Reflection;
using System.Security.Principal;
using System.Threading;
using System.Web;
using System.Web.Http.Filters;

using System.Web.Http.Controllers;

namespace Controllers.Seguridad {
    public class BearerAuthFilter : System.Web.Http.AuthorizeAttribute
    {
        protected override bool IsAuthorized(HttpActionContext actionContext)
        {
            var identity = Thread.CurrentPrincipal.Identity;
            if (identity == null && HttpContext.Current != null)
                identity = HttpContext.Current.User.Identity;

            bool bol_basicAuthenticator = false;

            HttpControllerDescriptor _loc_controller = actionContext.ControllerContext.ControllerDescriptor;
            HttpActionDescriptor _loc_action = actionContext.ActionDescriptor;
            if (_loc_controller.ControllerType.GetCustomAttributes<BasicAuthFilter>().Any() && _loc_action.GetCustomAttributes<BearerAuthFilter>().Any())
            {
                // permite evaluar Bearer desde un UC si fue real un Basic en el UC
                bol_basicAuthenticator = identity.AuthenticationType == "Basic";
            }
            else if (_loc_controller.ControllerType.GetCustomAttributes<BasicAuthFilter>().Any())
            {
                bol_basicAuthenticator = true;
            }
            else if (_loc_action.GetCustomAttributes<BasicAuthFilter>().Any())
            {
                bol_basicAuthenticator = true;
            }

            // Only the Federation branch checks IsAuthenticated; the second branch accepts any
            // identity typed "Basic" once basic mode is on.
            return (identity != null && identity.IsAuthenticated && identity.AuthenticationType == "AuthenticationTypes.Federation" && !bol_basicAuthenticator) || 
                (identity.AuthenticationType == "Basic" && bol_basicAuthenticator);
        }
    }
}
