using System.Data;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Catalogue items (cat_catalogo and its subtypes) written from a JSON record whose keys are the
    /// column names and whose key field is codigoInventario. Each writer returns "" when the record
    /// was written, otherwise the reason; the record is handed back either way.
    /// </summary>
    public interface ICatalogo
    {
        string f_str_agregarRepuesto(JObject p_job_registro, ref cat_catalogo_repuesto p_obj_registro);
        string f_str_actualizarRepuesto(JObject p_job_registro, ref cat_catalogo_repuesto p_obj_registro);
        string f_str_agregarEquipo(JObject p_job_registro, ref cat_catalogo_equipo p_obj_registro);
        string f_str_actualizarEquipo(JObject p_job_registro, ref cat_catalogo_equipo p_obj_registro);
        string f_str_agregarActividad(JObject p_job_registro, ref cat_catalogo_actividad p_obj_registro);
        string f_str_actualizarActividad(JObject p_job_registro, ref cat_catalogo_actividad p_obj_registro);
        string f_str_agregarTempario(JObject p_job_registro, ref cat_catalogo_tempario p_obj_registro);
        string f_str_actualizarTempario(JObject p_job_registro, ref cat_catalogo_tempario p_obj_registro);
        string f_str_agregarProducto(JObject p_job_registro, ref cat_catalogo_producto p_obj_registro);
        string f_str_actualizarProducto(JObject p_job_registro, ref cat_catalogo_producto p_obj_registro);
        string f_str_agregarOtro(JObject p_job_registro, ref cat_catalogo_otro p_obj_registro);
        string f_str_actualizarOtro(JObject p_job_registro, ref cat_catalogo_otro p_obj_registro);

        /// <summary>Active "otros" items, the expenses a technician can report: id, [catalogo.otro], cat_catalogo_otro_codigoInventario.</summary>
        DataTable f_dtt_obtenerCatalogosGasto();

        DataTable f_dtt_consultarCatalogoXTipoServicio(int p_int_idTipoServicio, int p_int_idTercero);
        DataTable f_dtt_consultarCatalogoXTipoServicio(string p_str_codTipoServicio);
    }
}
