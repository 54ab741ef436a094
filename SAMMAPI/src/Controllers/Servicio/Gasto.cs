/*
 * Turns the expense catalog rows from a catalog object into a JSON string. Gasto keeps the user id
 * and the eid and uid strings given at construction. It passes them to
 * FabricaCatalogo.f_obj_crearcata, maps each returned row to an object with the keys gasto,
 * codigoInventario and id, and wraps the resulting array under cat_catalogo_gasto.
 */
using Newtonsoft.Json.Linq;
using samcore;
using System.Data;

namespace Controllers.Servicio {
    public class Gasto : IGasto {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        public Gasto(int p_int_idUsuario, string p_str_eid, string p_str_uid) {
            this.m_int_idUsuario = p_int_idUsuario;
            this.m_str_eid = p_str_eid;
            this.m_str_uid = p_str_uid;
        }

		public string f_str_obtenerCatalogoGasto() {
            JArray t_jar_catalogosOT = new JArray();
            ICatalogo t_ptr_cata = FabricaCatalogo.f_obj_crearcata(
                this.m_int_idUsuario,
                this.m_str_eid,
                this.m_str_uid);
            // Every column is read with ToString, so all three values are JSON strings. A table
            // with no rows yields {"cat_catalogo_gasto": []}, not an error.
            foreach(DataRow t_dtw_otro in t_ptr_cata.f_dtt_obtenerCatalogosGasto().Rows) {
                JObject t_jobj_catalogoOT = new JObject();
                t_jobj_catalogoOT.Add("gasto", t_dtw_otro["catalogo.otro"].ToString());
                t_jobj_catalogoOT.Add("codigoInventario", t_dtw_otro["cat_catalogo_otro_codigoInventario"].ToString());
                t_jobj_catalogoOT.Add("id", t_dtw_otro["id"].ToString());
                t_jar_catalogosOT.Add(t_jobj_catalogoOT);
            }
            JObject t_jobj_result = new JObject();
            t_jobj_result.Add("cat_catalogo_gasto", t_jar_catalogosOT);
            return t_jobj_result.ToString();
        }
	}
}
