/*
 * Integrates documents with the SELVIRO system. f_enviarInformacion turns the DataSet into one
 * JSON payload, whose shape depends on the number of tables, sends it, and keeps the raw reply in
 * m_str_resultadoEnvioDatos. f_manejarRespuesta must run afterwards, since it reads that stored
 * reply, extracts the authorization and case numbers, writes them into the document code and
 * reports the state of the integration point. Replies come either as a JSON object or wrapped in
 * an array, and a reply saying the case already exists also counts as success, with its numbers
 * read out of the message text.
 */
using System;
using System.Data;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using capadatos;

namespace Controllers.Clientes.Sincronizacion
{
    /// <summary>
    /// Adapter for the SELVIRO client system: builds one JSON payload from a DataSet, then records
    /// authorization and case numbers on the document from the reply.
    /// </summary>
    public class JalveVia_SELVIRO : SistemaIntegrar
    {
        private DataSet a_dts_datos { get; set; }
        private const int a_int_reintetosPermitidos = 1;
        private int a_int_reintetos { get; set; }
        public JalveVia_SELVIRO(capadatos.samm_datos.syn_sistemaIntegrar p_obj_sistemaIntegrar, int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_urlConsumir, int p_int_idObjetoSAMM, capadatos.samm_datos.syn_puntoIntegracion p_obj_puntoIntegracion)
            : base(p_obj_sistemaIntegrar, p_int_idUsuario, p_str_eid, p_str_uid, p_str_urlConsumir, p_int_idObjetoSAMM, p_obj_puntoIntegracion)
        {

        }

        public override void f_enviarInformacion(DataSet p_dts_datos)
        {
            a_dts_datos = p_dts_datos;
            // An empty DataSet sends nothing. The "No hay datos" text has no brackets, so the
            // parse in f_manejarRespuesta throws and that method returns before reporting any
            // state.
            if (p_dts_datos.Tables.Count > 0)
            {
                var t_jtk_informacion = f_jtk_armarJSON(p_dts_datos);
                string t_str_json = t_jtk_informacion.ToString();
                f_enviarInformacion(t_str_json);                
                // The body is read right after the send, so f_manejarRespuesta works on this
                // call's reply.
                m_str_resultadoEnvioDatos = m_webService.m_str_bodyResponse;
            }
            else
            {
                m_str_resultadoEnvioDatos = "No hay datos";
            }
        }

        public override void f_manejarRespuesta()
        {
            // Runs the shared reply handling before the SELVIRO-specific parsing below.
            base.f_manejarRespuesta();
            capadatos.samm_datos.doc_documento t_obj_doc = new capadatos.samm_datos.doc_documento(m_int_idObjetoSAMM, m_int_idUsuario);
            IDocumentoServicio t_obj_servicio = FabricaDocumentos.obtenerDocumentoServicio(m_int_idUsuario, m_str_eid, m_str_uid);
            Boolean t_bol_procesado = false;
            JObject t_jso_respuesta = null;
            try
            {
                // Replies that start with "{" are parsed directly. Any parse failure returns
                // early, so no state is reported for that reply.
                if (m_str_resultadoEnvioDatos.Trim().StartsWith("{"))
                {
                    t_jso_respuesta = JObject.Parse(m_str_resultadoEnvioDatos);
                }
                else
                {
                    //Algunas respuestas de SELVIRO vienen en la siguiente forma [{<json_objeto>},{objeto_vacio}]
                    string t_str_json = m_str_resultadoEnvioDatos;
                    t_str_json = t_str_json.Substring(t_str_json.IndexOf("[") + 1, t_str_json.Length - t_str_json.IndexOf("[") - 1);
                    // Cuts at a position taken from the untrimmed original text, so the result
                    // depends on the "[" sitting at index 0. The objects are read back as an array
                    // and only the first one is used.
                    t_str_json = t_str_json.Substring(0, m_str_resultadoEnvioDatos.LastIndexOf("]") - 1);
                    t_jso_respuesta = (JObject)JArray.Parse("[" + t_str_json + "]")[0];
                }
            }
            catch (Exception)
            {
                return;
            }


            // Some replies nest the real result under objectResponse. It is parsed again so that
            // the checks below read code, message and servicios from the inner object.
            if (t_jso_respuesta["objectResponse"] != null)
            {
                t_jso_respuesta = JObject.Parse(t_jso_respuesta["objectResponse"].ToString());
            }

            String t_str_codigoRespuesta = t_jso_respuesta["code"] != null ? t_jso_respuesta["code"].ToString() : "";
            // Code 985 counts as success only when the message holds all three phrases checked by
            // f_bol_esCasoYaCreado; the case numbers are then read from that message.
            bool t_bol_esCasoYaCreado = t_str_codigoRespuesta == "985" && f_bol_esCasoYaCreado(t_jso_respuesta["message"].ToString());
            // A reply text that starts with "Fallo al " is never treated as processed, whatever
            // its code.
            if (!m_str_resultadoEnvioDatos.StartsWith("Fallo al ") && (t_str_codigoRespuesta == "200" || t_bol_esCasoYaCreado))
            {

                string t_str_numeroAutorizacion = "";
                string t_str_numeroCaso = "";
                // For an existing case, the numbers come out of the message text. For code 200,
                // they come from numCaso and from the first entry of servicios.
                if (t_bol_esCasoYaCreado)
                {
                    t_str_numeroAutorizacion = f_str_buscarValor(t_jso_respuesta["message"].ToString(), "autorizacion:", "para").Trim();
                    t_str_numeroCaso = f_str_buscarValor(t_jso_respuesta["message"].ToString(), "caso:", "y numero").Trim();
                }
                else if (t_jso_respuesta["servicios"] != null)
                {
                    t_str_numeroCaso = t_jso_respuesta["numCaso"].ToString();
                    JArray t_jar_servicios = JArray.Parse(t_jso_respuesta["servicios"].ToString());
                    t_str_numeroAutorizacion = t_jar_servicios[0]["numAutorizacion"].ToString();
                }

                // If code 200 arrives without servicios, both numbers stay empty and the code is
                // stored as "-". With authorization 456 and case 123, it becomes "456-123".
                t_obj_doc.a_str_documento_codigo = t_str_numeroAutorizacion + "-" + t_str_numeroCaso;
                t_obj_doc.f_strActualizar(null);
                t_bol_procesado = true;
            }
            // Runs for every reply that parsed, passing false when the code check failed, so
            // failures are reported too.
            f_manejarRespuestaEstadoDocumento(m_obj_puntoIntegracion.a_int_id, t_bol_procesado);
        }
       

        private bool f_bol_reintentoPermitido(int p_int_idPuntoIntegracion, capadatos.samm_datos.doc_documento p_obj_documento)
        {
            if (!f_bol_esGarantia(a_dts_datos) && a_int_reintetos < a_int_reintetosPermitidos && p_obj_documento.a_int_id_tipodocumento() == 2)
            {
                a_int_reintetos++;
                int? t_int_id_contrato = (int?)capadatos.samm_datos.doc_documento_ot.f_dttdoc_documento_otes(string.Format("id = {0}", p_obj_documento.a_int_id), "", "id_contrato", m_str_eid)?.Rows[0]["id_contrato"];
                if ((t_int_id_contrato ?? 0) == 0)
                {
                    f_enviarInformacion(a_dts_datos);
                    f_manejarRespuesta();
                    return true;
                }                
            }
            return false;
        }

        /// <summary>
        /// All three phrases must appear exactly, including the double space before "caso:", since
        /// Contains is case- and space-sensitive.
        /// </summary>
        private bool f_bol_esCasoYaCreado(string t_str_message)
        {
            bool t_bol_errorActualizar = t_str_message.Contains("Error actualizando el numero de OT, ya se encuentra un  caso:");
            bool t_bol_numeroAutorizacion = t_str_message.Contains("y numero de autorizacion:");
            bool t_bol_numeroOT = t_str_message.Contains("para este numero de OT:");
            return t_bol_errorActualizar && t_bol_numeroAutorizacion && t_bol_numeroOT;
        }

        /// <summary>
        /// Returns the text between the first start key and the first end key, both searched from
        /// the start of the text. For "caso: 12 y numero" with the keys "caso:" and "y numero",
        /// start is 5 and end is 9, which gives " 12 "; callers trim it. When the end key is
        /// missing or does not come after the end of the start key, it returns an empty string.
        /// </summary>
        private string f_str_buscarValor(string p_str_texto, string p_str_claveInicio, string p_str_claveFin)
        { 
            int t_int_posicionInicio = p_str_texto.IndexOf(p_str_claveInicio);
            int t_int_posicionFin = p_str_texto.IndexOf(p_str_claveFin);
            t_int_posicionInicio = t_int_posicionInicio + p_str_claveInicio.Length;
            if(t_int_posicionFin <= t_int_posicionInicio)
            {
                return "";
            }
            return p_str_texto.Substring(t_int_posicionInicio, t_int_posicionFin - t_int_posicionInicio);
        }

        /// <summary>
        /// Root properties are the columns of the first table. Two tables make a guarantee payload:
        /// the second table's first row is nested under its table name, and the object is wrapped
        /// in a one-element array and returned after the first row. More than two tables add the
        /// case data from f_armarJSONInsertarCasos. A single table yields a flat object.
        /// </summary>
        private JToken f_jtk_armarJSON(DataSet p_dts_datos)
        {

            JObject t_job_principal = new JObject();
            foreach (DataRow r_dtr_informacion in p_dts_datos.Tables[0].Rows)
            {
                foreach(DataColumn r_dtc_dato in p_dts_datos.Tables[0].Columns)
                {
                    t_job_principal.Add(this.f_jpt_valorDato(r_dtc_dato, r_dtr_informacion));
                }
                if (f_bol_esGarantia(p_dts_datos))
                {
                    f_armarJSONGarantia(ref t_job_principal, p_dts_datos);
                    return new JArray()
                    {
                        t_job_principal
                    };
                }
                else if (p_dts_datos.Tables.Count > 2)
                {
                    f_armarJSONInsertarCasos(ref t_job_principal, p_dts_datos);
                }
            }
            return t_job_principal;
        }

        private bool f_bol_esGarantia(DataSet p_dts_datos)
        {
            // Exactly two tables marks a guarantee; one table, or three or more, does not.
            return p_dts_datos.Tables.Count == 2;
        }

        /// <summary>
        /// Only the first row of the second table is used, as one nested object.
        /// </summary>
        private void f_armarJSONGarantia(ref JObject p_job_principal, DataSet p_dts_datos)
        {
            JObject t_job_sec1 = new JObject();
            DataTable t_dtt_tablaSecundaria = p_dts_datos.Tables[1];
            foreach (DataColumn r_dtc_dato in t_dtt_tablaSecundaria.Columns)
            {
                t_job_sec1.Add(this.f_jpt_valorDato(r_dtc_dato, t_dtt_tablaSecundaria.Rows[0]));
            }
            p_job_principal.Add(t_dtt_tablaSecundaria.TableName, t_job_sec1);
        }

        /// <summary>
        /// Reads five tables: table 2 gives one header object from its first row, table 1 the
        /// detail array, table 4 the failures and table 3 the attachments, each keyed by its table
        /// name.
        /// </summary>
        private void f_armarJSONInsertarCasos(ref JObject p_job_principal, DataSet p_dts_datos)
        {
            JObject t_job_sec1 = new JObject();
            foreach (DataColumn r_dtc_dato in p_dts_datos.Tables[2].Columns)
            {
                t_job_sec1.Add(this.f_jpt_valorDato(r_dtc_dato, p_dts_datos.Tables[2].Rows[0]));
            }
            p_job_principal.Add(p_dts_datos.Tables[2].TableName, t_job_sec1);

            //Detalles
            JArray t_jar_detalles = new JArray();
            foreach (DataRow r_dtr_informacion1 in p_dts_datos.Tables[1].Rows)
            {
                JObject t_job_sec2 = new JObject();
                foreach (DataColumn r_dtc_dato in p_dts_datos.Tables[1].Columns)
                {
                    t_job_sec2.Add(this.f_jpt_valorDato(r_dtc_dato, r_dtr_informacion1));
                }

                JArray t_jar_fallas = new JArray();
                // The same failure array is built for each detail from all rows of table 4, with
                // one single-property object per cell. For example, two rows with columns A and B
                // give [{A},{B},{A},{B}].
                foreach (DataRow r_dtr_informacion2 in p_dts_datos.Tables[4].Rows)
                {

                    foreach (DataColumn r_dtc_dato in p_dts_datos.Tables[4].Columns)
                    {
                        JObject t_job_sec3 = new JObject();
                        t_job_sec3.Add(this.f_jpt_valorDato(r_dtc_dato, r_dtr_informacion2));
                        t_jar_fallas.Add(t_job_sec3);
                    }
                }
                t_job_sec2.Add(p_dts_datos.Tables[4].TableName, t_jar_fallas);
                t_jar_detalles.Add(t_job_sec2);
            }
            p_job_principal.Add(p_dts_datos.Tables[1].TableName, t_jar_detalles);

            //Adjuntos
            JArray t_jar_adjuntos = new JArray();
            // Attachments use the same one-object-per-cell layout, not one object per row.
            foreach (DataRow r_dtr_informacion1 in p_dts_datos.Tables[3].Rows)
            {                
                foreach (DataColumn r_dtc_dato in p_dts_datos.Tables[3].Columns)
                {
                    JObject t_job_sec2 = new JObject();
                    t_job_sec2.Add(this.f_jpt_valorDato(r_dtc_dato, r_dtr_informacion1));
                    t_jar_adjuntos.Add(t_job_sec2);
                }
            }

            p_job_principal.Add(p_dts_datos.Tables[3].TableName, t_jar_adjuntos);
        }

        /// <summary>
        /// Boolean, Double, Int64 and DateTime columns become typed JSON values, parsed from the
        /// cell's string form. Every other type, such as Int32 or Decimal, is sent as its string.
        /// </summary>
        public override JProperty f_jpt_valorDato(DataColumn p_dtc_dato, DataRow p_dtr_valor)
        {
            string t_str_valor = p_dtr_valor[p_dtc_dato.ColumnName].ToString();
            // The switch tests the column's DataType; a NULL cell goes as an empty string.
            switch (p_dtr_valor.IsNull(p_dtc_dato.ColumnName) ? TypeCode.String : Type.GetTypeCode(p_dtc_dato.DataType))
            {
                case TypeCode.Boolean:
                    return new JProperty(p_dtc_dato.ColumnName, Boolean.Parse(t_str_valor));
                case TypeCode.Double:
                    return new JProperty(p_dtc_dato.ColumnName, Double.Parse(t_str_valor));
                case TypeCode.Int64:
                    return new JProperty(p_dtc_dato.ColumnName, long.Parse(t_str_valor));
                case TypeCode.DateTime:
                    return new JProperty(p_dtc_dato.ColumnName, DateTime.Parse(t_str_valor));
                default:
                    return new JProperty(p_dtc_dato.ColumnName, t_str_valor);
            }
        }
    }
}
