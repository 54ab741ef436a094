using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// The generic lookup of master rows, as the pick lists of a foreign key show them. A master is
    /// named by its short name ("sucursal" for ter_sucursal); a_sel_tablasMaestras lists the
    /// masters (columns tabla, foranea, recursiva).
    /// </summary>
    public partial class Miscelanea
    {
        /// <summary>
        /// Rows of the master <paramref name="p_str_tabla"/> (id, name and code) that meet the SQL
        /// filter <paramref name="p_str_filtro"/>, ordered by name. A filter that starts with fil_
        /// instead names a stored procedure that does the search: it gets the dynamic filters as its
        /// parameters, plus @p_id_usuario and @p_eid.
        /// </summary>
        public JArray f_jar_listarForanea(string p_str_tabla, string p_str_filtro, List<KeyValuePair<string, string>> p_lst_filtrosDinamicos)
        {
            if (p_str_filtro.Trim().StartsWith("fil_"))
            {
                return JArray.FromObject(tablas.f_dtt_consultaTablaFiltrada(p_str_filtro.Trim(), p_lst_filtrosDinamicos, m_int_idUsuario, m_str_eid));
            }

            DataRow t_dtr_maestro = f_dtr_maestro(p_str_tabla);
            string t_str_nombre = t_dtr_maestro["foranea"].ToString();
            DataTable t_dtt_datos = new ConsultaBD().f_dtt_datosXtabla(t_dtr_maestro["tabla"].ToString(), p_str_filtro
                , "id, " + t_str_nombre + ", " + t_str_nombre + "_codigo", m_str_eid, t_str_nombre);
            return JArray.FromObject(t_dtt_datos);
        }

        /// <summary>
        /// Like the list above, as a tree: each child follows its parent (the column id_{name}) and
        /// its name is preceded by <paramref name="p_chr_identador"/> once per level. Rows whose
        /// parent is not in the result are roots.
        /// </summary>
        public JArray f_jar_listarForanea(string p_str_tabla, string p_str_filtro, char p_chr_identador)
        {
            DataRow t_dtr_maestro = f_dtr_maestro(p_str_tabla);
            string t_str_nombre = t_dtr_maestro["foranea"].ToString();
            bool t_bol_recursiva = Convert.ToInt32(t_dtr_maestro["recursiva"]) == 1;
            string t_str_padre = "id_" + t_str_nombre;
            DataTable t_dtt_datos = new ConsultaBD().f_dtt_datosXtabla(t_dtr_maestro["tabla"].ToString(), p_str_filtro
                , "id, " + t_str_nombre + ", " + t_str_nombre + "_codigo" + (t_bol_recursiva ? ", " + t_str_padre : ""), m_str_eid, t_str_nombre);

            List<DataRow> t_lst_filas = t_dtt_datos.Rows.Cast<DataRow>().ToList();
            HashSet<int> t_hst_ids = new HashSet<int>(t_lst_filas.Select(x => Convert.ToInt32(x["id"])));
            Func<DataRow, int> t_fnc_padre = x => t_bol_recursiva && x[t_str_padre] != DBNull.Value ? Convert.ToInt32(x[t_str_padre]) : 0;

            JArray t_jar_resultado = new JArray();
            Action<int, int> t_act_agregar = null;
            t_act_agregar = (p_int_padre, p_int_nivel) =>
            {
                foreach (DataRow t_dtr_fila in t_lst_filas.Where(x => p_int_padre == 0
                    ? !t_hst_ids.Contains(t_fnc_padre(x)) || t_fnc_padre(x) == Convert.ToInt32(x["id"])
                    : t_fnc_padre(x) == p_int_padre && t_fnc_padre(x) != Convert.ToInt32(x["id"])))
                {
                    t_jar_resultado.Add(new JObject
                    {
                        { "id", Convert.ToInt32(t_dtr_fila["id"]) },
                        { t_str_nombre, new string(p_chr_identador, p_int_nivel) + t_dtr_fila[t_str_nombre] },
                        { t_str_nombre + "_codigo", t_dtr_fila[t_str_nombre + "_codigo"].ToString() }
                    });
                    t_act_agregar(Convert.ToInt32(t_dtr_fila["id"]), p_int_nivel + 1);
                }
            };
            t_act_agregar(0, 0);
            return t_jar_resultado;
        }

        private static DataRow f_dtr_maestro(string p_str_tabla)
        {
            DataRow t_dtr_maestro = tablas.f_dtt_tablasMaestras().Rows.Cast<DataRow>()
                .FirstOrDefault(x => string.Equals(x["foranea"].ToString(), p_str_tabla, StringComparison.OrdinalIgnoreCase));
            if (t_dtr_maestro == null)
            {
                throw new ApplicationException("noexist|No existe el maestro " + p_str_tabla);
            }
            return t_dtr_maestro;
        }
    }
}
