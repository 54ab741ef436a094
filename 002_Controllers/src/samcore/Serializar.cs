using System.Data;
using Newtonsoft.Json;

namespace samcore
{
    public class Serializar
    {
        /// <summary>The rows of the table as a JSON array of objects, one property per column.</summary>
        public string Serialize(DataTable p_dtt_datos)
        {
            return JsonConvert.SerializeObject(p_dtt_datos);
        }
    }
}
