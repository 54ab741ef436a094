/*
 * Adds or updates the stock row of one item in one warehouse from a JSON record. The record's
 * id_catalogo and id_bodega hold codes, not ids. ConsultaBD turns those codes into ids, and
 * cat_catalogo_bodega is looked up for that pair. The remaining keys are then copied onto the row
 * by MapeoJson before it is inserted or updated.
 */
using System;
using System.Data;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Stock per warehouse. The item and the warehouse are found by their codes; the stock row of
    /// the pair is updated when there is one, otherwise made.
    /// </summary>
    internal class Bodega : IBodega
    {
        /// <summary>
        /// The user id is given to every cat_catalogo_bodega built here. eid and uid go to the
        /// insert, and eid also to the lookup of existing stock.
        /// </summary>
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public Bodega(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public string f_str_agregarInventario(JObject p_job_inventario, ref cat_catalogo_bodega p_obj_inventario)
        {
            // The ref argument gets a fresh row first, so it holds an object even when a noexist
            // reply returns early.
            p_obj_inventario = new cat_catalogo_bodega(m_int_idUsuario);
            ConsultaBD t_obj_consulta = new ConsultaBD();

            string t_str_catalogo = p_job_inventario.GetValue("id_catalogo", StringComparison.OrdinalIgnoreCase)?.ToString() ?? "";
            // The lookup gives 0 when no row has the code, and 0 is read as an unknown item.
            int t_int_idCatalogo = t_obj_consulta.f_int_buscarValor("codigoInventario", t_str_catalogo, "cat_catalogo");
            if (t_int_idCatalogo == 0)
                return "noexist|No existe el código de inventario " + t_str_catalogo;

            string t_str_bodega = p_job_inventario.GetValue("id_bodega", StringComparison.OrdinalIgnoreCase)?.ToString() ?? "";
            int t_int_idBodega = t_obj_consulta.f_int_buscarValor("bodega_codigo", t_str_bodega, "gen_bodega");
            if (t_int_idBodega == 0)
                return "noexist|No existe la bodega " + t_str_bodega;

            // Only the id column is read. When the pair already has a row, the first one reloads
            // the object, so the mapping below writes over it and the call ends in an update.
            DataTable t_dtt_existente = t_obj_consulta.f_dtt_datosXtabla("cat_catalogo_bodega",
                "id_catalogo = " + t_int_idCatalogo + " and id_bodega = " + t_int_idBodega, "id", m_str_eid);
            if (t_dtt_existente.Rows.Count > 0)
                p_obj_inventario = new cat_catalogo_bodega(Convert.ToInt32(t_dtt_existente.Rows[0]["id"]), m_int_idUsuario);

            // The codes were resolved above; the other keys are stock columns.
            JObject t_job_valores = (JObject)p_job_inventario.DeepClone();
            // The keys are removed from a clone, so the caller's JObject keeps them.
            t_job_valores.Remove("id_catalogo");
            t_job_valores.Remove("id_bodega");
            try
            {
                // A FormatException from the mapping becomes the reply and nothing is written.
                MapeoJson.s_asignarCampos(t_job_valores, p_obj_inventario);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            // The ids are set after the mapping, so the resolved ids replace anything the record
            // carried.
            p_obj_inventario.a_int_id_catalogo = t_int_idCatalogo;
            p_obj_inventario.a_int_id_bodega = t_int_idBodega;

            // a_int_id stays 0 only for the fresh row from the start, so a pair without stock is
            // inserted.
            return p_obj_inventario.a_int_id == 0
                ? p_obj_inventario.f_strInsertar(m_str_uid, m_str_eid)
                : p_obj_inventario.f_strActualizar();
        }
    }
}
