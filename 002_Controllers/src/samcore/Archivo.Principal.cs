using System;
using System.IO;
using System.Linq;

namespace samcore
{
    public partial class Archivo
    {
        /// <summary>
        /// The main file of a row (the first file, by name, of
        /// {PathSammweb}/archivos/{tabla}/{id}/principal/) in base64; null when it has none.
        /// </summary>
        public string f_str_base64ArchivoPrincipal(string p_str_tabla, int p_int_id)
        {
            string t_str_carpeta = Path.Combine(PathSammweb ?? "", "archivos", p_str_tabla, p_int_id.ToString(), "principal");
            if (!Directory.Exists(t_str_carpeta)) return null;
            string t_str_archivo = Directory.GetFiles(t_str_carpeta).OrderBy(x => x, StringComparer.Ordinal).FirstOrDefault();
            return t_str_archivo == null ? null : Convert.ToBase64String(File.ReadAllBytes(t_str_archivo));
        }
    }
}
