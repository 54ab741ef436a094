/*
 * Thin entry points of the business layer that hand off to samcore or read configuration: the site
 * address, the support mail, table data and resource texts.
 */
using System.Data;
using System.Web.Configuration;

namespace samm_logica
{
    public static partial class Aplicacion
    {
        /// <summary>Dirección del sitio web principal (setting sitioSammWeb).</summary>
        public static string f_str_sitioWeb
        {
            // Null when the setting is absent from the configuration.
            get { return WebConfigurationManager.AppSettings["sitioSammWeb"]; }
        }

        /// <summary>Correo de soporte: parámetro general correoSoporte del módulo general.</summary>
        public static string f_str_correoSoporte()
        {
            // The ente is fixed as 01, so the support mail is the same whatever the caller's ente.
            return samcore.Aplicacion.f_str_parametroGeneral("correoSoporte", "general", "01");
        }

        public static DataTable f_dtt_datosXtabla(string p_str_tabla, string p_str_filtro, string p_str_campos, string p_str_eid)
        {
            return new samcore.ConsultaBD().f_dtt_datosXtabla(p_str_tabla, p_str_filtro, p_str_campos, p_str_eid);
        }

        public static string f_str_textoRecurso(string p_str_archivo, string p_str_key)
        {
            return samcore.Aplicacion.f_str_textoRecurso(p_str_archivo, p_str_key);
        }
    }
}
