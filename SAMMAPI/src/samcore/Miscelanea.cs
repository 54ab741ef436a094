using System;
using System.Data;
using System.Linq;

namespace samcore
{
    /// <summary>
    /// Small helpers shared by the services. Partial: members that one area alone calls live in
    /// that area's own file.
    /// </summary>
    public partial class Miscelanea
    {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        public Miscelanea()
        {
        }

        public Miscelanea(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        /// <summary>The application named by a text such as the "app" claim of a token (case ignored).</summary>
        public static enu_aplicacion f_enu_textToNombreApp(string p_str_app)
        {
            return (enu_aplicacion)Enum.Parse(typeof(enu_aplicacion), p_str_app, true);
        }

        /// <summary>The values of one column of the table, joined with commas.</summary>
        public static string f_str_campoToComas(DataTable p_dtt_datos, string p_str_campo)
        {
            return string.Join(",", p_dtt_datos.Rows.Cast<DataRow>().Select(r => r[p_str_campo].ToString()));
        }
    }
}
