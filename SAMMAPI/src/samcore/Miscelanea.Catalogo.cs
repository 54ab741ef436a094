using System.Collections;
using System.Data;

namespace samcore
{
    public partial class Miscelanea
    {
        /// <summary>The values of one column of the table, in row order.</summary>
        public static ArrayList f_lis_tablaALista(DataTable p_dtt_tabla, string p_str_columna)
        {
            ArrayList t_arl_lista = new ArrayList();
            foreach (DataRow t_dtr_fila in p_dtt_tabla.Rows)
                t_arl_lista.Add(t_dtr_fila[p_str_columna]);
            return t_arl_lista;
        }

        /// <summary>The items of the list joined by the separator: ["a","b"] and "," give "a,b".</summary>
        public static string f_str_arraylistSeparadoporCaracter(ArrayList p_arl_lista, string p_str_caracter)
        {
            return string.Join(p_str_caracter, p_arl_lista.ToArray());
        }
    }
}
