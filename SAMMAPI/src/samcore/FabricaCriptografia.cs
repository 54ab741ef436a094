using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace samcore
{
    public static class FabricaCriptografia
    {
        public static ICriptografia f_obj_obtenerCriptografia()
        {
            return new Criptografia();
        }
    }

    internal class Criptografia : ICriptografia
    {
        /// <summary>
        /// SHA-256 de los bytes UTF-8 del texto, en hexadecimal minúscula (64 caracteres): el mismo
        /// valor que da SHA2(texto, 256) en la base de datos.
        /// </summary>
        public string f_str_crearHASH(string p_str_texto)
        {
            using (SHA256 sha = SHA256.Create())
            {
                return string.Concat(sha.ComputeHash(Encoding.UTF8.GetBytes(p_str_texto ?? "")).Select(b => b.ToString("x2")));
            }
        }
    }
}
