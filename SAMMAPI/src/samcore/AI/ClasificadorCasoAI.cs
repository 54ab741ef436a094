/*
 * Triages one document per call: it reads the document row and the active users, fills the
 * template's user text, posts a single message to the AI service, logs the exchange and maps the
 * JSON found in the reply text to a ResultadoClasificacionCaso. An instance keeps only the user,
 * eid and log folder, so calls share no state except the HttpClient, which all instances use.
 * Nothing here catches errors: an unknown document, a missing template element, a failed status or
 * a reply with no JSON object all throw to the caller.
 */
using System;
using System.Configuration;
using System.Data;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;
using Newtonsoft.Json.Linq;

namespace samcore.AI
{
    /// <summary>
    /// Classifies a case with the AI service (a messages API: settings urlApiIA, claveApiIA and
    /// modeloApiIA). The prompt comes from an agent template (&lt;sistema&gt; and &lt;usuario&gt;, whose
    /// {documento}, {usuarios} and {mensaje} take the document, the active users of the ente who
    /// may be assigned, and the message); the service answers with a JSON object of the analysis.
    /// Each exchange is written to the log folder.
    /// </summary>
    internal class ClasificadorCasoAI : IClasificadorCasoAI
    {
        /// <summary>
        /// One HttpClient serves the whole process, since creating one per call can exhaust
        /// sockets; per-call headers go on each HttpRequestMessage so this shared client is not
        /// changed.
        /// </summary>
        private static readonly HttpClient s_htc_cliente = new HttpClient();
        /// <summary>
        /// Written into each log record as "usuario"; neither query uses it.
        /// </summary>
        private readonly int m_int_idUsuario;
        /// <summary>
        /// Passed to both queries of f_tsk_clasificarSolicitud.
        /// </summary>
        private readonly string m_str_eid;
        private readonly string m_str_uid;
        /// <summary>
        /// Created on the first write if absent; each exchange adds one file here.
        /// </summary>
        private readonly string m_str_carpetaLogs;

        /// <summary>
        /// Stores the values as given; nothing is checked or opened until a classification runs.
        /// </summary>
        public ClasificadorCasoAI(int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_carpetaLogs)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            m_str_carpetaLogs = p_str_carpetaLogs;
        }

        /// <summary>
        /// The template file is read on every call, so edits to it apply to the next
        /// classification.
        /// </summary>
        public async Task<ResultadoClasificacionCaso> f_tsk_clasificarSolicitud(int p_int_idDocumento, string p_str_mensaje, string p_str_rutaPlantilla)
        {
            ConsultaBD t_csb_consulta = new ConsultaBD();
            DataTable t_dtt_documento = t_csb_consulta.f_dtt_datosXtabla("doc_documento", "id = " + p_int_idDocumento, "id, documento_codigo, documento, fecha_fh", m_str_eid);
            // Throws before the template is loaded or the service is called, so an unknown id
            // costs no request.
            if (t_dtt_documento.Rows.Count == 0)
                throw new Exception("No existe el documento " + p_int_idDocumento + ".");
            DataRow t_dtr_documento = t_dtt_documento.Rows[0];
            DataTable t_dtt_usuarios = t_csb_consulta.f_dtt_datosXtabla("seg_usuario", "active = 1", "id, usuario, nombre", m_str_eid, "id");

            // A missing or malformed template file throws from XElement.Load.
            XElement t_xel_agente = XElement.Load(p_str_rutaPlantilla);
            // A missing <usuario> gives null and the first Replace throws NullReferenceException.
            // Users go one per line as id|usuario|nombre, e.g. 5|soporte|Mesa de soporte. The
            // message is inserted last, so text in it that looks like {usuarios} is not expanded.
            string t_str_usuario = ((string)t_xel_agente.Element("usuario"))
                .Replace("{documento}", t_dtr_documento["documento_codigo"] + " " + t_dtr_documento["documento"] + " (" + t_dtr_documento["fecha_fh"] + ")")
                .Replace("{usuarios}", string.Join("\n", t_dtt_usuarios.Rows.Cast<DataRow>().Select(r => r["id"] + "|" + r["usuario"] + "|" + r["nombre"])))
                .Replace("{mensaje}", p_str_mensaje);
            // max_tokens comes from the root's maxTokens attribute: when absent it is 1024, and a
            // non-numeric value throws FormatException. A missing <sistema> throws on Trim. Only
            // one user message is sent, with no history.
            JObject t_job_pedido = new JObject
            {
                { "model", ConfigurationManager.AppSettings["modeloApiIA"] },
                { "max_tokens", (int?)t_xel_agente.Attribute("maxTokens") ?? 1024 },
                { "system", ((string)t_xel_agente.Element("sistema")).Trim() },
                { "messages", new JArray { new JObject { { "role", "user" }, { "content", t_str_usuario } } } }
            };

            HttpRequestMessage t_msg_pedido = new HttpRequestMessage(HttpMethod.Post, ConfigurationManager.AppSettings["urlApiIA"])
            {
                Content = new StringContent(t_job_pedido.ToString(), Encoding.UTF8, "application/json")
            };
            // The key and API version travel on this message, not on the shared client.
            t_msg_pedido.Headers.Add("x-api-key", ConfigurationManager.AppSettings["claveApiIA"]);
            t_msg_pedido.Headers.Add("anthropic-version", "2023-06-01");
            // No timeout is set here, so the HttpClient default applies; a network failure throws
            // before anything is logged.
            HttpResponseMessage t_msg_respuesta = await s_htc_cliente.SendAsync(t_msg_pedido);
            string t_str_respuesta = await t_msg_respuesta.Content.ReadAsStringAsync();
            // Logged before the status check, so rejected calls are kept too, with their status
            // and body.
            s_registrar(p_int_idDocumento, t_job_pedido, (int)t_msg_respuesta.StatusCode, t_str_respuesta);
            if (!t_msg_respuesta.IsSuccessStatusCode)
                throw new Exception("El servicio de IA respondió " + (int)t_msg_respuesta.StatusCode + ": " + t_str_respuesta);

            // Joins every text block of content in order and skips other block types; if content
            // is missing, Where on null throws ArgumentNullException.
            string t_str_texto = string.Concat(JObject.Parse(t_str_respuesta)["content"]
                .Where(c => (string)c["type"] == "text").Select(c => (string)c["text"]));
            // Keeps the span from the first { to the last }, so prose or fences around the JSON
            // are dropped: for ok {"x":1} the indexes are 3 and 9, giving length 9-3+1 = 7. A
            // reply with no { makes Substring throw.
            JObject t_job_analisis = JObject.Parse(t_str_texto.Substring(t_str_texto.IndexOf('{'), t_str_texto.LastIndexOf('}') - t_str_texto.IndexOf('{') + 1));
            // Absent keys give null strings, and IdAsignado falls back to 0 when idAsignado is
            // missing or null.
            return new ResultadoClasificacionCaso
            {
                Respuesta = (string)t_job_analisis["respuesta"],
                Analisis = new AnalisisCaso
                {
                    Prioridad = (string)t_job_analisis["prioridad"],
                    Razonamiento = (string)t_job_analisis["razonamiento"],
                    IdAsignado = (int?)t_job_analisis["idAsignado"] ?? 0,
                    UsuarioAsignado = (string)t_job_analisis["usuarioAsignado"],
                    Orientacion = (string)t_job_analisis["orientacion"]
                }
            };
        }

        /// <summary>One file per exchange: &lt;fecha&gt;_&lt;documento&gt;.json with the request and the answer.</summary>
        private void s_registrar(int p_int_idDocumento, JObject p_job_pedido, int p_int_estado, string p_str_respuesta)
        {
            // Does nothing when the folder already exists.
            Directory.CreateDirectory(m_str_carpetaLogs);
            JObject t_job_registro = new JObject
            {
                { "usuario", m_int_idUsuario }, { "pedido", p_job_pedido }, { "estado", p_int_estado }, { "respuesta", p_str_respuesta }
            };
            // The name is the local time to the millisecond, then the document id, e.g. …_15.json;
            // a second write with the same name overwrites the first.
            File.WriteAllText(Path.Combine(m_str_carpetaLogs, DateTime.Now.ToString("yyyyMMddHHmmssfff") + "_" + p_int_idDocumento + ".json"), t_job_registro.ToString());
        }
    }
}
