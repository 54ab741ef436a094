using System;
using System.Data;

namespace samcore
{
    /// <summary>
    /// Generic reads of any table: a filter, a list of columns and an order, as the sel_Xs
    /// readers of capadatos take them.
    /// </summary>
    public class ConsultaBD
    {
        public DataTable f_dtt_datosXtabla(string p_str_tabla, string p_str_filtro, string p_str_campos, string p_str_eid, string p_str_orden = "")
        {
            throw new NotImplementedException();
        }

        /// <summary>Id of the first row of <paramref name="p_str_tabla"/> whose column equals the value; 0 when none.</summary>
        public int f_int_buscarValor(string p_str_campo, string p_str_valor, string p_str_tabla)
        {
            throw new NotImplementedException();
        }
    }
}
