using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Attributes (cat_atributo) written from a JSON record whose keys are the column names and
    /// whose key field is atributo_codigo. Each returns "" when the record was written, otherwise
    /// the reason; the record is handed back either way.
    /// </summary>
    public interface IAtributo
    {
        string f_str_crearAtributo(JObject p_job_atributo, out cat_atributo p_cat_atributo);
        string f_str_actualizarAtributo(JObject p_job_atributo, out cat_atributo p_cat_atributo);
    }
}
