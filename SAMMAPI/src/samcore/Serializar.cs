using System.Data;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace samcore
{
    public class Serializar
    {
        /// <summary>
        /// The rows of the table under its name, one property per column:
        /// {"&lt;TableName&gt;": [{...}, ...]}; its callers read the text as a JSON object.
        /// </summary>
        public string Serialize(DataTable p_dtt_datos)
        {
            return new JObject { { p_dtt_datos.TableName, JArray.FromObject(p_dtt_datos) } }.ToString(Formatting.None);
        }
    }
}
