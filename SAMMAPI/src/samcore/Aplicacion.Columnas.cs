using System.Collections.Generic;
using System.Data;
using capadatos.samm_datos;

namespace samcore
{
    public static partial class Aplicacion
    {
        /// <summary>
        /// The columns of a table (sel_columnas) as a select list "a, b, c": each one prefixed with
        /// the table's name when <paramref name="p_bol_conTabla"/>, and without the audit columns
        /// (uid, users and dates of creation and change) when <paramref name="p_bol_sinAuditoria"/>.
        /// </summary>
        public static string f_str_todasColumnas(string p_str_tabla, bool p_bol_conTabla, bool p_bol_sinAuditoria)
        {
            string[] t_arr_auditoria = { "uid", "id_usuario_creo", "id_usuario_modifico", "fechaCreacion", "fechaModificacion" };
            List<string> t_lst_columnas = new List<string>();
            foreach (DataRow t_dtr_columna in columnas.f_dtt_columnas(p_str_tabla).Rows)
            {
                string t_str_columna = t_dtr_columna["columna"].ToString();
                if (p_bol_sinAuditoria && System.Array.IndexOf(t_arr_auditoria, t_str_columna) >= 0)
                    continue;
                t_lst_columnas.Add(p_bol_conTabla ? "[" + p_str_tabla + "].[" + t_str_columna + "]" : "[" + t_str_columna + "]");
            }
            return string.Join(", ", t_lst_columnas);
        }
    }
}
