/*
 * Declares two listing overloads: one from table name, filter and name/value filters, and one from
 * request text.
 */
using System.Collections.Generic;

namespace Controllers.Maestros
{
    internal interface IMaestro
    {
        string f_str_listarMaestro(string p_str_tabla, string p_str_filtro, List<KeyValuePair<string, string>> p_lst_filtrosDinamicos);
        string f_str_listarMaestro(string p_str_request);
    }
}
