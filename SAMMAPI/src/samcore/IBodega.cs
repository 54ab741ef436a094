using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Stock of a catalogue item in a warehouse (cat_catalogo_bodega). The JSON record names the item
    /// by its codigoInventario in id_catalogo and the warehouse by its bodega_codigo in id_bodega;
    /// the other keys are the column names. Returns "" when the stock was written, otherwise the
    /// reason; the record is handed back either way.
    /// </summary>
    public interface IBodega
    {
        string f_str_agregarInventario(JObject p_job_inventario, ref cat_catalogo_bodega p_obj_inventario);
    }
}
