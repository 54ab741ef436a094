using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Linq;
using System.Web;
using System.Xml.Linq;
using capadatos;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Application-wide settings and texts: general parameters (gen_config), the text resources
    /// of the site (plantillas/recursos/&lt;archivo&gt;.resx; not App_GlobalResources,
    /// which Mono's ASP.NET compiles at start and fails on) and the version. Partial: members that
    /// one area alone calls live in that area's own file.
    /// </summary>
    public static partial class Aplicacion
    {
        /// <summary>Value of the general parameter of a module (gen_config); "" when it is not set.</summary>
        public static string f_str_parametroGeneral(string p_str_config, string p_str_modulo, string p_str_eid)
        {
            Database db = conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion());
            DbCommand cmm_comando = db.GetSqlStringCommand("sel_parametroGeneral");
            cmm_comando.CommandType = CommandType.StoredProcedure;
            db.AddInParameter(cmm_comando, "@p_config", DbType.String, p_str_config);
            db.AddInParameter(cmm_comando, "@p_modulo", DbType.String, p_str_modulo);
            db.AddInParameter(cmm_comando, "@p_eid", DbType.String, p_str_eid);
            DataTable dtt_valor = db.ExecuteDataSet(cmm_comando).Tables[0];
            return dtt_valor.Rows.Count == 0 ? "" : dtt_valor.Rows[0]["valor"].ToString();
        }

        /// <summary>Text of the key in the resource file (res_etiquetas, res_metadata, ...); "" when it has none.</summary>
        public static string f_str_textoRecurso(string p_str_archivo, string p_str_key)
        {
            return f_ien_obtenerTextosRecursoXArchivo(p_str_archivo).FirstOrDefault(r => r.m_str_key == p_str_key)?.m_str_valor ?? "";
        }

        /// <summary>All the texts of a resource file of the site; none when the file is not there.</summary>
        public static IEnumerable<TextoRecurso> f_ien_obtenerTextosRecursoXArchivo(string p_str_archivo)
        {
            string str_sitio = HttpRuntime.AppDomainAppPath ?? AppDomain.CurrentDomain.BaseDirectory;
            string str_ruta = Path.Combine(str_sitio, "plantillas", "recursos", Path.GetFileName(p_str_archivo) + ".resx");
            if (!File.Exists(str_ruta))
                return new List<TextoRecurso>();
            return XDocument.Load(str_ruta).Root.Elements("data")
                .Select(d => new TextoRecurso { m_str_key = (string)d.Attribute("name"), m_str_valor = (string)d.Element("value") ?? "" })
                .ToList();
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
