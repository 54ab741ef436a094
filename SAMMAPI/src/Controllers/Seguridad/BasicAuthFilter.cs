/*
 * Authorizes Web API requests whose principal is a BasicAuthenticationIdentity by checking it
 * against the database under eid "01". A name starting with "token@" means the password holds a
 * session key, which is looked up in seg_sesion. Any other name is looked up in seg_usuario, and
 * its password is validated by the user core against the stored clave. When either path succeeds,
 * a JWT is issued for the resolved user and stored as "Bearer ..." in SAMMAPI.Global.g_str_token.
 * A non-basic identity passes only when the controller carries this filter and the action carries
 * BearerAuthFilter, so BearerAuthFilter makes that decision.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Security.Principal;
using System.Threading;
using System.Web;
using System.Web.Http.Filters;

using capadatos.samm_datos;
using System.Web.Http.Controllers;
using System.Net.Http;
using Newtonsoft.Json;
using System.Data;
using SAMMAPI.Models;

namespace Controllers.Seguridad {
    public class BasicAuthFilter : System.Web.Http.AuthorizeAttribute
    {
        protected override bool IsAuthorized(HttpActionContext actionContext)
        {
            // The thread principal wins; the HTTP context user is consulted only when that
            // identity is null.
            var identity = Thread.CurrentPrincipal.Identity;
            if (identity == null && HttpContext.Current != null)
                identity = HttpContext.Current.User.Identity;

            if (identity == null || !identity.IsAuthenticated)
            {
                return false;
            }

            var basicAuthenticationIdentity = identity as BasicAuthenticationIdentity;

            // A non-basic identity passes here only for a BearerAuthFilter action inside a
            // BasicAuthFilter controller, which leaves the decision to BearerAuthFilter.
            if (basicAuthenticationIdentity == null &&
                f_bol_esActionBearerAndControllerBasic(actionContext)) 
            {
                return true;
            }

            if (basicAuthenticationIdentity == null)
            {
                return false;
            }

            // Every lookup and token issued in this method uses eid "01".
            string l_str_eid = "01";
            if (basicAuthenticationIdentity.Name.StartsWith("token@"))
            {
                DataTable l_dtt_sesion = seg_sesion.f_dttseg_sesiones($"sesion='{samcore.MiscelaneaBD.f_str_AsegurarSQL(basicAuthenticationIdentity.Password, false)}'", "", "id,id_usuario_creo", l_str_eid);

                // The session's id_usuario_creo is the user the JWT is issued for; the result is
                // true exactly when some session row matched.
                if (l_dtt_sesion.Rows.Count > 0)
                {
                    f_generarTokenJwt((int)l_dtt_sesion.Rows[0]["id_usuario_creo"], l_str_eid);
                }
                return l_dtt_sesion.Rows.Count > 0;
            }

            // Any exception in the lookup, the id cast or the validation makes authorization fail
            // instead of propagating.
            try
            {
                samcore.ConsultaBD consultaBD = new samcore.ConsultaBD();
                var usuario = consultaBD.f_dtt_datosXtabla("seg_usuario", $"usuario='{samcore.MiscelaneaBD.f_str_AsegurarSQL(basicAuthenticationIdentity.Name, false)}'", "id,clave", l_str_eid);

                if (usuario.Rows.Count == 0)
                    return false;

                samcore.IUsuarioCore l_obj_usuario = samcore.FabricaUsuario.f_obtenerUsuario();
                samcore.est_VariablesAutenticacion l_est_modelo = l_obj_usuario.f_est_validarUsuario(basicAuthenticationIdentity.Name, basicAuthenticationIdentity.Password, l_str_eid, usuario.Rows[0]["clave"].ToString());

                if (l_est_modelo.bln_autenticado)
                {
                    f_generarTokenJwt((int)usuario.Rows[0]["id"], l_str_eid);
                }

                return l_est_modelo.bln_autenticado;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// True only when both attributes are present: BasicAuthFilter on the controller type and
        /// BearerAuthFilter on the action.
        /// </summary>
        private bool f_bol_esActionBearerAndControllerBasic(HttpActionContext actionContext)
        {
            HttpControllerDescriptor _loc_controller = actionContext.ControllerContext.ControllerDescriptor;
            HttpActionDescriptor _loc_action = actionContext.ActionDescriptor;
            return _loc_controller.ControllerType.GetCustomAttributes<BasicAuthFilter>().Any() &&
                _loc_action.GetCustomAttributes<BearerAuthFilter>().Any();
        }

        /// <summary>
        /// Issues a JWT from the username alone, with an empty password; an id with no seg_usuario
        /// row leaves g_str_token unchanged.
        /// </summary>
        private void f_generarTokenJwt(int p_int_idUsuario, string p_str_eid)
        {
            samcore.ConsultaBD consultaBD = new samcore.ConsultaBD();
            DataTable dtt_usuario = consultaBD.f_dtt_datosXtabla("seg_usuario", $"id={p_int_idUsuario}", "usuario", p_str_eid);
            if (dtt_usuario.Rows.Count == 0)
            {
                return;
            }

            var request = new Models.LoginRequest()
            {
                Username = dtt_usuario.Rows[0]["usuario"].ToString(),
                Password = string.Empty
            };
            string str_token = TokenGenerator.GenerateTokenJwt(request);
            // Each successful authorization overwrites this shared value with the token prefixed
            // by "Bearer ".
            SAMMAPI.Global.g_str_token = $"Bearer {str_token}";
        }
    }
}
