/*
 * Creates and updates branches (ter_sucursal) from JSON. MapeoJson copies the fields, a bad value
 * ends the call with its message, and the record is then inserted or saved. An update first finds
 * the branch by its sucursal_codigo. The ref argument is always set to a new record, even when the
 * call fails.
 */
using System;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    internal class Sucursal : Isucursal
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public Sucursal(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public string f_str_agregarSucursal(JObject p_job_sucursal, ref ter_sucursal p_ter_sucursal)
        {
            p_ter_sucursal = new ter_sucursal(m_int_idUsuario);
            try
            {
                MapeoJson.s_asignarCampos(p_job_sucursal, p_ter_sucursal);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            return p_ter_sucursal.f_strInsertar(m_str_uid, m_str_eid);
        }

        public string f_str_actualizarSucursal(JObject p_job_sucursal, ref ter_sucursal p_ter_sucursal)
        {
            string t_str_codigo = p_job_sucursal["sucursal_codigo"]?.ToString();
            // The id found for the code decides which branch is updated. 0 means no row matched,
            // and the answer then starts with noexist so the caller can tell it apart from an
            // error.
            int t_int_id = new ConsultaBD().f_int_buscarValor("sucursal_codigo", t_str_codigo, "ter_sucursal");
            if (t_int_id == 0)
            {
                p_ter_sucursal = new ter_sucursal(m_int_idUsuario);
                return "noexist|No existe la sucursal " + t_str_codigo;
            }
            // The record is built with the found id, so f_strActualizar works on that row after
            // the JSON fields are copied onto it.
            p_ter_sucursal = new ter_sucursal(t_int_id, m_int_idUsuario);
            try
            {
                MapeoJson.s_asignarCampos(p_job_sucursal, p_ter_sucursal);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            return p_ter_sucursal.f_strActualizar();
        }
    }
}
