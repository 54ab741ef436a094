using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Price lists (cat_listaPrecio) written from a JSON record whose keys are the column names and
    /// whose key field is listaPrecio_codigo. Each returns "" when the record was written,
    /// otherwise the reason; the record is handed back either way.
    /// </summary>
    public interface IListaPrecio
    {
        /// <summary>Creates the list, or updates it when its code already exists.</summary>
        string f_str_agregarListaPrecio(JObject p_job_lista, out cat_listaPrecio p_cat_lista);
        string f_str_actualizarListaPrecio(JObject p_job_lista, out cat_listaPrecio p_cat_lista);
    }
}
