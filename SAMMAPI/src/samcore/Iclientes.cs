using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Third parties (ter_tercero) created or updated from a JSON record whose keys are the column
    /// names. Each returns "" when the record was written, otherwise the reason; the record is
    /// handed back either way.
    /// </summary>
    public interface Iclientes
    {
        string f_str_agregarTerceros(JObject p_job_tercero, out ter_tercero p_ter_tercero);
        /// <summary>The third party is found by its tercero_nit.</summary>
        string f_str_actualizarTerceros(JObject p_job_tercero, out ter_tercero p_ter_tercero);
    }
}
