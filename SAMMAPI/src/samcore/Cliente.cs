/*
 * Inserts and updates third parties (ter_tercero) from JSON. An insert maps the record onto a new
 * object. An update first finds the row by tercero_nit and then maps the record over the loaded
 * row. The out argument is assigned on every path.
 */
using System;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    internal class Cliente : Iclientes
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public Cliente(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public string f_str_agregarTerceros(JObject p_job_tercero, out ter_tercero p_ter_tercero)
        {
            p_ter_tercero = new ter_tercero(m_int_idUsuario);
            try
            {
                MapeoJson.s_asignarCampos(p_job_tercero, p_ter_tercero);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            return p_ter_tercero.f_strInsertar(m_str_uid, m_str_eid);
        }

        public string f_str_actualizarTerceros(JObject p_job_tercero, out ter_tercero p_ter_tercero)
        {
            // This key is matched case-sensitively, unlike the lookups in the other services. A
            // missing tercero_nit gives null, which is passed on as the search value.
            string t_str_nit = p_job_tercero["tercero_nit"]?.ToString();
            int t_int_id = new ConsultaBD().f_int_buscarValor("tercero_nit", t_str_nit, "ter_tercero");
            if (t_int_id == 0)
            {
                // An out argument must be assigned before returning, so an empty object comes back
                // with the noexist reply.
                p_ter_tercero = new ter_tercero(m_int_idUsuario);
                return "noexist|No existe el tercero con nit " + t_str_nit;
            }
            p_ter_tercero = new ter_tercero(t_int_id, m_int_idUsuario);
            try
            {
                MapeoJson.s_asignarCampos(p_job_tercero, p_ter_tercero);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            // Keys absent from the record keep the values loaded by id.
            return p_ter_tercero.f_strActualizar();
        }
    }
}
