/*
 * Stores a new exchange rate (TRM) on the currency named by the general setting
 * superfinancieraTrm, acting for the user and eid given to the constructor.
 */
using System;
using System.Data;
using capadatos.samm_datos;

namespace samcore
{
    public class Moneda : IMoneda
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;

        public Moneda(int p_int_idUsuario, string p_str_eid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
        }

        public string f_str_cambioTrm(string p_str_trm)
        {
            DataTable l_dtt_parametro = gen_config.f_dttgen_configes("config = 'superfinancieraTrm' and modulo = 'general' and active = 1", "", "valor", m_str_eid);
            // A missing setting row, or a value that is not a positive currency id, returns this
            // message and updates nothing; rate text that is not a number makes double.Parse
            // throw.
            if (l_dtt_parametro.Rows.Count == 0 || Convert.ToInt32(l_dtt_parametro.Rows[0]["valor"]) <= 0)
            {
                return "No hay moneda configurada para la TRM (superfinancieraTrm)";
            }
            gen_moneda l_obj_moneda = new gen_moneda(Convert.ToInt32(l_dtt_parametro.Rows[0]["valor"]), m_int_idUsuario);
            l_obj_moneda.a_dbl_cambio = double.Parse(p_str_trm);
            return l_obj_moneda.f_strActualizar();
        }
    }
}
