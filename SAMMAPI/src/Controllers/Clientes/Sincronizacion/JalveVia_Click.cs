/*
 * Sends a DataSet to an HTTP endpoint as one nested JSON object, through the base overload that
 * takes a JSON string and request headers, asking for gzip or deflate responses. The JSON is built
 * only from a DataSet with exactly five tables: the first row of the first table becomes the root,
 * and each row of the second table becomes an array element that holds the same-index rows of the
 * other three tables, nested under their table names.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Collections.Generic;
using System.Data;
using System.Net.Http;
using System.Web.Http;
using capadatos;
using samcore;
using samm_logica;

namespace Controllers.Clientes.Sincronizacion
{
    public class JalveVia_Click : SistemaIntegrar
    {
        public JalveVia_Click(capadatos.samm_datos.syn_sistemaIntegrar p_obj_sistemaIntegrar, int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_urlConsumir, int p_int_idObjetoSAMM, capadatos.samm_datos.syn_puntoIntegracion p_obj_puntoIntegracion) : base(p_obj_sistemaIntegrar, p_int_idUsuario, p_str_eid, p_str_uid, p_str_urlConsumir, p_int_idObjetoSAMM, p_obj_puntoIntegracion) { }
        public override void f_enviarInformacion(System.Data.DataSet p_dts_datos)
        {
            string str_json = f_jtk_armarJSON(p_dts_datos).ToString();
            IDictionary<string, string> dic_encabezados = new Dictionary<string, string>
                    {
                        { "Accept-Encoding", "gzip, deflate" }
                    };
            f_enviarInformacion(str_json,dic_encabezados);           
        }
        private JToken f_jtk_armarJSON(DataSet p_dts_datos)
        {
            JObject jobj = new JObject();
            // Any table count other than five leaves the object empty, so "{}" is sent.
            if (p_dts_datos.Tables.Count == 5)
            {
                DataTable mydtt_so = p_dts_datos.Tables[0];
                DataTable mydtt_workLocalOperativa = p_dts_datos.Tables[1];
                DataTable mydtt_workLocalDireccionOperativa = p_dts_datos.Tables[2];
                DataTable mydtt_operativaGestionHechaCliente = p_dts_datos.Tables[3];
                DataTable mydtt_extras = p_dts_datos.Tables[4];
                jobj = f_job_armarObject(mydtt_so, 0);
                JObject obj_workLocalOperativa;
                JObject obj_workLocalDireccionOperativa;
                JObject obj_operativaGestionHechaCliente;
                JObject obj_extras;
                JArray jar_workLocalOperativa = new JArray();
                // Row i of tables 2 to 4 is paired with row i of table 1, and the loop runs over
                // table 1's rows. For example, two rows give an array of two objects, each nesting
                // table 2's object, which in turn holds the objects from tables 3 and 4.
                for (int count = 0; count < mydtt_workLocalOperativa.Rows.Count; count++)
                {
                    obj_workLocalOperativa = f_job_armarObject(mydtt_workLocalOperativa, count);
                    obj_workLocalDireccionOperativa = f_job_armarObject(mydtt_workLocalDireccionOperativa, count);
                    obj_operativaGestionHechaCliente = f_job_armarObject(mydtt_operativaGestionHechaCliente, count);
                    obj_extras = f_job_armarObject(mydtt_extras, count);
                    obj_workLocalDireccionOperativa.Add(mydtt_operativaGestionHechaCliente.TableName, obj_operativaGestionHechaCliente);
                    obj_workLocalDireccionOperativa.Add(mydtt_extras.TableName, obj_extras);
                    obj_workLocalOperativa.Add(mydtt_workLocalDireccionOperativa.TableName, obj_workLocalDireccionOperativa);
                    jar_workLocalOperativa.Add(obj_workLocalOperativa);
                }
                // The array is added to the root under the second table's name.
                jobj.Add(mydtt_workLocalOperativa.TableName, jar_workLocalOperativa);
            }
            return jobj;
        }
    }
}
