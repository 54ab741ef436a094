/*
 * f_dpl_obtenerOpcionesAtributo returns, for a list of ids, a tuple of two DataTables. The other
 * members turn rows of those tables, or the tuple together with one id, into a JArray.
 * f_str_crearAtributo takes request text.
 */
using System.Collections.Generic;
using Newtonsoft.Json.Linq;
using System.Data;

namespace Controllers.Maestros
{
    internal interface IAtributo
    {
        string f_str_crearAtributo(string p_str_request);
        (DataTable dttopcionesAtributo, DataTable dtt_atributo_opcionAtributo) f_dpl_obtenerOpcionesAtributo(List<int> p_intV_idAtributos);
        JArray f_jar_obtenerOpcionesAtributo(DataRow[] p_dtrV_opcionesAtributo, DataRow[] p_dtrV_atributo_opcionAtributo);
        JArray f_jar_obtenerOpciones(int t_int_idAtributo, (DataTable dttopcionesAtributo, DataTable dtt_atributo_opcionAtributo) p_dpl_opcionesAtributoDetalle);
    }
}
