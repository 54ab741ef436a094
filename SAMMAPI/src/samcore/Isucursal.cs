using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Branches (ter_sucursal) written from a JSON record whose keys are the column names and whose
    /// key field is sucursal_codigo. Each returns "" when the record was written, otherwise the
    /// reason; the record is handed back either way.
    /// </summary>
    public interface Isucursal
    {
        string f_str_agregarSucursal(JObject p_job_sucursal, ref ter_sucursal p_ter_sucursal);
        string f_str_actualizarSucursal(JObject p_job_sucursal, ref ter_sucursal p_ter_sucursal);
    }
}
