/*
 * Creates and renews HMAC-SHA256 signed JWTs whose key, issuer, audience and lifetime come from
 * appSettings, and reads single claims from the current principal. A login becomes claims by
 * looking up the user and their contact record, and those claims go to the shared issuing routine.
 * Renewal validates an existing token, drops its registered claims and sends the rest back through
 * the same routine. Settings are read on every call, so issuing and validation use whatever
 * appSettings hold at that moment.
 */
using Controllers.Utilitario;
using System;
using System.Configuration;
using System.Data;
using System.IdentityModel.Tokens.Jwt;
using System.Linq;
using System.Security.Claims;
using System.Text;
using System.Threading;

namespace Controllers
{
    internal static class TokenGenerator
    {
        public static string GenerateTokenJwt(Models.LoginRequest login)
        {
            return f_str_emitirToken(f_str_buildClaims(login));
        }

        public static string GenerateTokenJwt(ClaimsIdentity claimsIdentity)
        {
            return f_str_emitirToken(claimsIdentity);
        }

        private static string f_str_emitirToken(ClaimsIdentity claimsIdentity)
        {
            string str_claveSecreta = ConfigurationManager.AppSettings["JWT_SECRET_KEY"];

            // The secret text becomes key bytes through Encoding.Default, and RenovarTokenJwt
            // builds its validation key the same way, so both must match for renewed tokens to
            // verify.
            var secretKey = new Microsoft.IdentityModel.Tokens.SymmetricSecurityKey(Encoding.Default.GetBytes(str_claveSecreta));

            var signinCredentials = new Microsoft.IdentityModel.Tokens.SigningCredentials(
                secretKey, Microsoft.IdentityModel.Tokens.SecurityAlgorithms.HmacSha256Signature);

            var tokenHandler = new JwtSecurityTokenHandler();

            string str_aud = ConfigurationManager.AppSettings["JWT_AUDIENCE_TOKEN"];
            string str_iss = ConfigurationManager.AppSettings["JWT_ISSUER_TOKEN"];
            var expire = ConfigurationManager.AppSettings["JWT_EXPIRE_MINUTES"];

            // The token is valid from now until now plus JWT_EXPIRE_MINUTES, e.g. 60 gives a
            // one-hour window; the identity's claims are written into the payload alongside aud
            // and iss.
            var jwtSecurityToken = tokenHandler.CreateJwtSecurityToken(
                audience: str_aud,
                issuer: str_iss,
                subject: claimsIdentity,
                notBefore: DateTime.UtcNow,
                expires: DateTime.UtcNow.AddMinutes(Convert.ToInt32(expire)),
                
                signingCredentials: signinCredentials);

            return tokenHandler.WriteToken(jwtSecurityToken);
        }

        /// <summary>
        /// The user id is kept only when exactly one user row matches the username, with single
        /// quotes doubled; otherwise it stays "0". The contact lookup then uses that id, and the
        /// first contact's id_tercero, if any, becomes a claim.
        /// </summary>
        private static ClaimsIdentity f_str_buildClaims(Models.LoginRequest login)
        {
            string str_tipoReportService = ConfigurationManager.AppSettings["tipoReportServices"];
            string str_licencia = ConfigurationManager.AppSettings["licencia"];
            string str_id_tercero = null;
            string str_id_usuario = "0";

            DataTable dttUsuario = capadatos.samm_datos.seg_usuario.f_dttseg_usuarios("usuario = '" + login.Username?.Replace("'", "''") + "'", string.Empty, "id, eid, nombre", string.Empty);
            if (dttUsuario?.Rows.Count == 1)
            {
                str_id_usuario = dttUsuario.Rows[0]["id"].ToString();
            }

            DataTable dttContacto = capadatos.samm_datos.ter_contacto.f_dttter_contactos("id_usuario = '" + str_id_usuario + "' ", string.Empty, "id_tercero", string.Empty);
            if (dttContacto?.Rows.Count > 0)
            {
                str_id_tercero = dttContacto.Rows[0]["id_tercero"].ToString();
            }
            
            ClaimsIdentity claimsIdentity =
                new ClaimsIdentity(new[]
                {
                    new Claim(ClaimTypes.Name, login.Username)            
                });
            // When tipoReportServices equals the numeric value of enu_tipoBI.Popup, the token also
            // carries the user's name, id, eid and the configured licence as Uid.
            if (str_tipoReportService?.Trim() == ((int)enu_tipoBI.Popup).ToString())
            {
                claimsIdentity.AddClaims(new[]
                {
                    new Claim("name", dttUsuario.Rows[0]["nombre"].ToString() ),
                    new Claim("IdUser", str_id_usuario ),
                    new Claim("Eid", dttUsuario.Rows[0]["eid"].ToString()),
                    new Claim("Uid", str_licencia)
                });
            }

            // The optional claims are added only for values that are present, so a token may lack
            // app, version or id_tercero.
            if (login.app != null)
            {
                claimsIdentity.AddClaim(new Claim("app", login.app));
            }

            if (login.version != null)
            {
                claimsIdentity.AddClaim(new Claim("version", login.version));
            }

            if (str_id_tercero != null)
            {
                claimsIdentity.AddClaim(new Claim("id_tercero", str_id_tercero));
            }

            return claimsIdentity;
        }

        /// <summary>
        /// Obtiene el valor de un Claim específico desde el token de autenticación.
        /// 
        /// Ejemplo de uso:
        /// <code>
        /// string IdUsuario = f_str_getClaimValue("IdUser");
        /// </code>
        /// </summary>
        /// <param name="t_str_claimType">Tipo de Claim a buscar (ej: "IdUsuario", "Name")</param>
        /// <returns>Valor del Claim solicitado o string.Empty si no se encuentra</returns>
        public static string f_str_getClaimValue(string t_str_claimType)
        {
            // Reads whichever principal is on the current thread; a claim type that is not found
            // gives an empty string.
            ClaimsPrincipal principal = Thread.CurrentPrincipal as ClaimsPrincipal;
            var claim = principal.Claims.FirstOrDefault(c => c.Type == t_str_claimType);
            return claim?.Value ?? string.Empty;
        }

        public static string RenovarTokenJwt(string t_str_tokenActual)
        {
            string str_claveSecreta = ConfigurationManager.AppSettings["JWT_SECRET_KEY"];
            string str_aud = ConfigurationManager.AppSettings["JWT_AUDIENCE_TOKEN"];
            string str_iss = ConfigurationManager.AppSettings["JWT_ISSUER_TOKEN"];

            var secretKey = new Microsoft.IdentityModel.Tokens.SymmetricSecurityKey(Encoding.Default.GetBytes(str_claveSecreta));

            var tokenHandler = new JwtSecurityTokenHandler();

            var valParam = new Microsoft.IdentityModel.Tokens.TokenValidationParameters
            {
                ValidateIssuerSigningKey = true,
                IssuerSigningKey = secretKey,
                ValidateIssuer = true,
                ValidIssuer = str_iss,
                ValidateAudience = true,
                ValidAudience = str_aud,
                ValidateLifetime = true
            };

            // ValidateToken throws when the signature, issuer, audience or lifetime fails, so an
            // expired token cannot be renewed and the controller answers 401.
            var principal = tokenHandler.ValidateToken(t_str_tokenActual, valParam, out Microsoft.IdentityModel.Tokens.SecurityToken securityToken);
            // Registered claims are dropped so that audience, issuer and times come only from the
            // new issue instead of being duplicated from the old token; iat and jti are discarded
            // too.
            string[] registeredClaimTypes = new string[] {"aud", "iss", "nbf", "exp", "iat", "jti"};
            var lstClaims = principal.Claims.Where(c => !registeredClaimTypes.Contains(c.Type) );

            // The remaining claims are reissued with a new lifetime.
            return GenerateTokenJwt(new ClaimsIdentity(lstClaims));
        }


    }
    }
