/*
 * Authenticates incoming Web API requests from the Authorization header before they reach
 * controllers. TryRetrieveToken accepts only the Bearer and Basic schemes, keeps the credential in
 * a thread-static field and copies the full header value to SAMMAPI.Global.g_str_token. The
 * validators read that field, so it must run first. Bearer tokens are checked as JWTs against app
 * settings and a custom expiry rule, and Basic credentials are decoded into a principal. When a
 * principal is built, it is set on the thread and the HTTP context before the request continues.
 */
using System;
using System.IdentityModel.Tokens;
using System.Net;
using System.Net.Http;
using System.Security.Claims;
using System.Security.Principal;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using Microsoft.IdentityModel.Tokens;
using System.Configuration;
using System.IdentityModel.Tokens.Jwt;
using Controllers.Seguridad;

namespace Controllers
{
    internal class TokenValidationHandler : DelegatingHandler
    {
        /// <summary>
        /// Each thread has its own copy, written by TryRetrieveToken and read by the validators on
        /// the same thread.
        /// </summary>
        [ThreadStatic]
        private static string token = "";
        private enum enu_autenticacion { Bearer , Basic}

        private bool TryRetrieveToken(HttpRequestMessage request, ref enu_autenticacion? tipoAuth)
        {
            var authHeader = request.Headers.Authorization;
            if (authHeader != null)
            {
                // The comparison is case-sensitive, so only "Bearer" and "Basic" spelled exactly
                // match; any other scheme returns false.
                if (authHeader.Scheme ==  enu_autenticacion.Bearer.ToString()  )
                {
                    token = authHeader.Parameter;
                    tipoAuth = enu_autenticacion.Bearer;
                }
                else if (authHeader.Scheme == enu_autenticacion.Basic.ToString() )
                {
                    token = authHeader.Parameter;
                    tipoAuth = enu_autenticacion.Basic;
                }
                else return false;
            }
            else return false;
            // Stores, for example, "Bearer abc"; this is reached only when a scheme matched.
            SAMMAPI.Global.g_str_token = authHeader.Scheme + " " + token;
            
            return true;
        }


        protected override Task<HttpResponseMessage> SendAsync(

            HttpRequestMessage request, CancellationToken cancellationToken)
        {
            var statusCode = HttpStatusCode.BadRequest;

            enu_autenticacion? tipoAuth = null;

            // A missing or unrecognised header is forwarded to the rest of the pipeline without a
            // principal, so later stages decide whether the request is allowed.
            if (!TryRetrieveToken(request, ref tipoAuth))
            {
                statusCode = HttpStatusCode.Unauthorized;
                return base.SendAsync(request, cancellationToken);
            }

            try
            {
                if (tipoAuth == enu_autenticacion.Bearer)
                    return f_validarAuthBearerToken(request, cancellationToken);
                else if(tipoAuth == enu_autenticacion.Basic)
                    return f_validarAuthBasic(request, cancellationToken);
            }
            catch (Microsoft.IdentityModel.Tokens.SecurityTokenValidationException )
            {
                statusCode = HttpStatusCode.Unauthorized;
            }
            catch (Exception )
            {
                statusCode = HttpStatusCode.InternalServerError;
            }
            return Task<HttpResponseMessage>.Factory.StartNew(() => new HttpResponseMessage(statusCode));
        }

        private Task<HttpResponseMessage> f_validarAuthBearerToken(

            HttpRequestMessage request, CancellationToken cancellationToken)
        {
            string str_claveSecreta = ConfigurationManager.AppSettings["JWT_SECRET_KEY"];
            string str_aud = ConfigurationManager.AppSettings["JWT_AUDIENCE_TOKEN"];
            string str_iss = ConfigurationManager.AppSettings["JWT_ISSUER_TOKEN"];

            // The key is the secret's bytes in the system default encoding, so tokens must be
            // signed with identical bytes.
            var securityKey = new Microsoft.IdentityModel.Tokens.SymmetricSecurityKey(Encoding.Default.GetBytes(str_claveSecreta));

            Microsoft.IdentityModel.Tokens.SecurityToken securityToken;
            JwtSecurityTokenHandler handler = new JwtSecurityTokenHandler();
            var validationParameters = new Microsoft.IdentityModel.Tokens.TokenValidationParameters()
            {
                ValidAudience = str_aud,
                ValidIssuer = str_iss,
                ValidateLifetime = true,
                ValidateIssuerSigningKey = true,
                LifetimeValidator = this.LifetimeValidator,
                IssuerSigningKey = securityKey
            };

            //extract and assign the user of the jwt
            Thread.CurrentPrincipal = handler.ValidateToken(token, validationParameters, out securityToken);
            // The context user is set as well, so code reading HttpContext sees the same
            // principal.
            HttpContext.Current.User = Thread.CurrentPrincipal;
            return base.SendAsync(request, cancellationToken);
        }


        /// <summary>
        /// Valida la autenticación básica para el servicio rest.
        /// Método simple utilizado para las consultas a la conexión de SharePoint.
        /// </summary>
        /// <param name="request">Mensaje de solicitud HTTP</param>
        /// <param name="cancellationToken">Token para cancelar la operación asíncrona</param>
        /// <returns>Tarea que representa el mensaje de respuesta HTTP</returns>
        private Task<HttpResponseMessage> f_validarAuthBasic(HttpRequestMessage request, CancellationToken cancellationToken)
        {
            BasicAuthenticationIdentity identity = ParseAuthorizationHeader();
            if (identity != null)
            {
                // The principal is created with no roles.
                var principal = new GenericPrincipal(new BasicAuthenticationIdentity(identity.Name, identity.Password), null);
                Thread.CurrentPrincipal = principal;

                HttpContext.Current.User = principal;
            }
            
            return base.SendAsync(request, cancellationToken);
        }

        protected virtual BasicAuthenticationIdentity ParseAuthorizationHeader() 
        {
            

            // Splits at the first colon only, so "user:pa:ss" yields name "user" and password
            // "pa:ss". Without a colon the method returns null, and the request continues with no
            // principal set.
            string[] credentials = Encoding.Default.GetString(Convert.FromBase64String(token)).Split(new[] { ':' }, 2);
            if (credentials.Length < 2)
            {
                return null;
            }
            return new BasicAuthenticationIdentity(credentials[0], credentials[1]);

        }


        /// <summary>
        /// Accepts a token only if its expiry is later than the current UTC time. notBefore is
        /// ignored, no clock skew is allowed, and a token without an expiry is rejected.
        /// </summary>
        public bool LifetimeValidator(DateTime? notBefore, DateTime? expires, Microsoft.IdentityModel.Tokens.SecurityToken securityToken, Microsoft.IdentityModel.Tokens.TokenValidationParameters validationParameters)
        {
            if (expires.HasValue)
            {
                if (DateTime.UtcNow < expires)
                    return true;
            }

            return false;
        }


    }
}
