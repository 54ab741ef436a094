using System;
using System.Text;

namespace samm_logica
{
    public static partial class Miscelanea
    {
        /// <summary>El texto en base64 con la codificación dada (cuerpos de correo).</summary>
        public static string f_str_stringToBase64(string p_str_texto, Encoding p_enc_codificacion)
        {
            return Convert.ToBase64String(p_enc_codificacion.GetBytes(p_str_texto ?? ""));
        }
    }
}
