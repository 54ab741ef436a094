using System;
using System.Configuration;
using System.IdentityModel.Tokens.Jwt;
using System.Text;
using Controllers.Miscelanea;
using Microsoft.IdentityModel.Tokens;
using samcore;
using samcore.Modelos.Utilitario;

namespace SAMMAPI.Controllers.Clientes
{
    /// <summary>
    /// A file of SAMM asked for by the apps of the client by its id (gen_archivo), without a
    /// session: the token that comes with it is the API's JWT of the user, checked as the Bearer
    /// header is. The answer is the envelope with the file's address in descripcion.
    /// </summary>
    public class Archivos : IArchivos
    {
        public string f_str_obtenerArchivo(string p_str_idArchivo, string p_str_token)
        {
            f_validarToken(p_str_token);
            if (!int.TryParse(p_str_idArchivo, out int t_int_id))
                throw new ArgumentException("El id del archivo '" + p_str_idArchivo + "' no es un número entero");
            ArchivoModel t_obj_archivo = FabricaArchivo.f_obj_obtenerArchivo().f_obj_obtenerArchivo(t_int_id);
            if (t_obj_archivo == null)
                throw new ArgumentException("No existe el archivo " + t_int_id);
            return MiscelaneaWS.f_job_definirRespuesta(null, "ok|" + t_obj_archivo.Url, t_int_id).ToString();
        }

        private static void f_validarToken(string p_str_token)
        {
            if (string.IsNullOrEmpty(p_str_token))
                throw new SecurityTokenException("No se recibió el token");
            var t_tvp_parametros = new TokenValidationParameters
            {
                ValidAudience = ConfigurationManager.AppSettings["JWT_AUDIENCE_TOKEN"],
                ValidIssuer = ConfigurationManager.AppSettings["JWT_ISSUER_TOKEN"],
                ValidateLifetime = true,
                ValidateIssuerSigningKey = true,
                IssuerSigningKey = new SymmetricSecurityKey(Encoding.Default.GetBytes(ConfigurationManager.AppSettings["JWT_SECRET_KEY"]))
            };
            new JwtSecurityTokenHandler().ValidateToken(p_str_token, t_tvp_parametros, out SecurityToken _);
        }
    }
}
