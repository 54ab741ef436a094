using System;
using System.Collections.Generic;
using System.Data;
using capadatos.samm_datos;

namespace samm_logica
{
    public partial class Seguridad
    {
        /// <summary>
        /// The third party a client user stands for: the id_tercero of the contact (ter_contacto)
        /// linked to the user; 0 when the user is no client's contact.
        /// </summary>
        public static int f_int_terceroClienteAutenticado(int p_int_idUsuario, string p_str_eid)
        {
            DataTable t_dtt_contacto = tablas.f_dtt_consultaTablaFiltrada("_terceroClienteAutenticado", new List<KeyValuePair<string, string>>(), p_int_idUsuario, p_str_eid);
            return t_dtt_contacto.Rows.Count > 0 ? Convert.ToInt32(t_dtt_contacto.Rows[0]["id_tercero"]) : 0;
        }
    }
}
