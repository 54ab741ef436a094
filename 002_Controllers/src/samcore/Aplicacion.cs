using System;
using System.Collections.Generic;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>Application-wide settings and texts: general parameters, text resources, version.</summary>
    public static partial class Aplicacion
    {
        /// <summary>Value of the general parameter (gen_config) of a module; "" when it is not set.</summary>
        public static string f_str_parametroGeneral(string p_str_config, string p_str_modulo, string p_str_eid)
        {
            throw new NotImplementedException();
        }

        /// <summary>Text of the key in the resource file (res_etiquetas, res_metadata, ...).</summary>
        public static string f_str_textoRecurso(string p_str_archivo, string p_str_key)
        {
            throw new NotImplementedException();
        }

        /// <summary>All the texts of a resource file.</summary>
        public static IEnumerable<TextoRecurso> f_ien_obtenerTextosRecursoXArchivo(string p_str_archivo)
        {
            throw new NotImplementedException();
        }

        public static JToken f_str_obtenerVersionSamcore()
        {
            return typeof(Aplicacion).Assembly.GetName().Version.ToString();
        }
    }

    /// <summary>One text of a resource file.</summary>
    public class TextoRecurso
    {
        public string m_str_key { get; set; }
        public string m_str_valor { get; set; }
    }
}
