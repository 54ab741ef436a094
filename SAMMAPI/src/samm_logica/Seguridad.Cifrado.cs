using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace samm_logica
{
    public partial class Seguridad
    {
        /// <summary>
        /// Descifra un texto base64 cifrado con AES-256-CBC: los 16 primeros bytes son el vector
        /// inicial y la llave es el SHA-256 (UTF-8) de la clave. Lanza CryptographicException si la
        /// clave no es la del cifrado.
        /// </summary>
        public string f_str_decriptar(string p_str_texto, string p_str_clave)
        {
            byte[] l_bte_datos = Convert.FromBase64String(p_str_texto);
            using (Aes l_obj_aes = Aes.Create())
            using (SHA256 l_obj_sha = SHA256.Create())
            {
                l_obj_aes.Key = l_obj_sha.ComputeHash(Encoding.UTF8.GetBytes(p_str_clave));
                l_obj_aes.IV = l_bte_datos.Take(16).ToArray();
                using (ICryptoTransform l_obj_descifrador = l_obj_aes.CreateDecryptor())
                {
                    byte[] l_bte_plano = l_obj_descifrador.TransformFinalBlock(l_bte_datos, 16, l_bte_datos.Length - 16);
                    return Encoding.UTF8.GetString(l_bte_plano);
                }
            }
        }

        /// <summary>Clave temporal aleatoria de letras y dígitos.</summary>
        public static string f_str_GenerarClave(int p_int_longitud)
        {
            const string c_str_caracteres = "ABCDEFGHJKLMNPQRSTUVWXYZabcdefghijkmnpqrstuvwxyz23456789";
            byte[] l_bte_azar = new byte[p_int_longitud];
            using (RandomNumberGenerator l_obj_rng = RandomNumberGenerator.Create())
            {
                l_obj_rng.GetBytes(l_bte_azar);
            }
            return new string(l_bte_azar.Select(b => c_str_caracteres[b % c_str_caracteres.Length]).ToArray());
        }

        /// <summary>Texto apto para ir entre comillas simples en una consulta SQL.</summary>
        public static string f_str_AsegurarSQL(string p_str_texto)
        {
            return (p_str_texto ?? "").Replace("'", "''");
        }
    }
}
