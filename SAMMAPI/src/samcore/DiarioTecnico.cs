/*
 * Holds the user id, eid and uid used by both parts of DiarioTecnico, and reads which report
 * sections are configured.
 */
using System;
using System.Data;
using System.Linq;
using Newtonsoft.Json.Linq;

namespace samcore
{
    public partial class DiarioTecnico : IDiarioTecnico
    {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        public DiarioTecnico(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public JToken f_str_seccionesReporte()
        {
            // The 'seccionesreporte' value is a comma list of enu_seccionesReporte numbers, each
            // turned into its name. With no config row the list is empty, and a non-numeric entry
            // makes int.Parse throw.
            DataTable l_dtt_parametro = new ConsultaBD().f_dtt_datosXtabla("gen_config", "config = 'seccionesreporte'", "valor", m_str_eid);
            if (l_dtt_parametro.Rows.Count == 0)
            {
                return new JArray();
            }
            return new JArray(l_dtt_parametro.Rows[0]["valor"].ToString()
                .Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(x => ((enu_seccionesReporte)int.Parse(x.Trim())).ToString()));
        }
    }
}
