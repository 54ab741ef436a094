/*
 * Creates and updates catalogue attributes (cat_atributo) from JSON. MapeoJson.s_asignarCampos
 * copies the JSON fields onto the record, which is then inserted with this instance's uid and eid,
 * or updated as the stored user. Each method returns the data layer's result string, the
 * FormatException message when a field cannot be mapped, or for updates a "noexist|" message when
 * no attribute has the given code. The out record is set on every path, including failures.
 */
using System;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    internal class AtributoCatalogo : IAtributo
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public AtributoCatalogo(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public string f_str_crearAtributo(JObject p_job_atributo, out cat_atributo p_cat_atributo)
        {
            // Created before mapping, so on a format error the caller still receives the object
            // that mapping was writing to.
            p_cat_atributo = new cat_atributo(m_int_idUsuario);
            try
            {
                MapeoJson.s_asignarCampos(p_job_atributo, p_cat_atributo);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            return p_cat_atributo.f_strInsertar(m_str_uid, m_str_eid);
        }

        public string f_str_actualizarAtributo(JObject p_job_atributo, out cat_atributo p_cat_atributo)
        {
            // The record is found by atributo_codigo, not by an id in the JSON. A missing code is
            // passed to the lookup as null, and a result of 0 is treated as not found.
            string t_str_codigo = p_job_atributo["atributo_codigo"]?.ToString();
            int t_int_id = new ConsultaBD().f_int_buscarValor("atributo_codigo", t_str_codigo, "cat_atributo");
            if (t_int_id == 0)
            {
                p_cat_atributo = new cat_atributo(m_int_idUsuario);
                return "noexist|No existe el atributo " + t_str_codigo;
            }
            // The record is loaded by the found id, and the JSON is mapped over it before
            // updating.
            p_cat_atributo = new cat_atributo(t_int_id, m_int_idUsuario);
            try
            {
                MapeoJson.s_asignarCampos(p_job_atributo, p_cat_atributo);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            return p_cat_atributo.f_strActualizar();
        }
    }
}
