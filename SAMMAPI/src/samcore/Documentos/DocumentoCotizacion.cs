/*
 * Creates quotation documents and reads one back for the API. Creation follows the shared path of
 * the base document: fill a new quotation from the JSON record, insert it, then run the finishing
 * step. Reading merges the general document row and the quotation row into one flat JSON object.
 * The attributes are listed separately under doc_documentoAtributo.
 */
using System.Data;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>Quotations: their creation and how the API shows one.</summary>
    internal class DocumentoCotizacion : Documento, IDocumentoCotizacion, IDocumentoCotizable
    {
        public DocumentoCotizacion(int p_int_idUsuario, string p_str_eid, string p_str_uid) : base(p_int_idUsuario, p_str_eid, p_str_uid) { }

        /// <summary>
        /// The ref document is assigned first, so the caller holds it even when preparation fails.
        /// A non-empty reply from preparation is returned before any insert.
        /// </summary>
        public string f_str_crearCOT(JObject p_job_cotizacion, ref doc_documento_cotizacion p_doc_cotizacion)
        {
            p_doc_cotizacion = new doc_documento_cotizacion(m_int_idUsuario);
            string t_str_res = f_str_prepararDocumento(p_job_cotizacion, p_doc_cotizacion);
            if (t_str_res != "") return t_str_res;
            return f_str_finalizarCreacion(p_doc_cotizacion.f_strInsertar(m_str_uid, m_str_eid), p_job_cotizacion, p_doc_cotizacion);
        }

        /// <summary>
        /// The columns of the document and of the quotation, by name; an empty object when the id
        /// is not a quotation.
        /// </summary>
        public JObject f_job_obtenerDocumento_CamposMostrarApi(string p_str_idCotizacion)
        {
            JObject t_job_resultado = new JObject();
            // A non-numeric id leaves 0, and that 0 is what the procedures receive.
            int.TryParse(p_str_idCotizacion, out int t_int_id);
            DataTable t_dtt_cotizacion = f_dts_ejecutar("reg_doc_documento_cotizacion", p("p_id", t_int_id)).Tables[0];
            // The quotation row is read first; without it the general document is never queried.
            if (t_dtt_cotizacion.Rows.Count == 0) return t_job_resultado;
            DataTable t_dtt_documento = f_dts_ejecutar("reg_doc_documento", p("p_id", t_int_id)).Tables[0];
            // Document columns are written first and quotation columns after them, so a name
            // present in both ends with the quotation's value. Only the first row of each table is
            // used.
            foreach (DataTable t_dtt_tabla in new[] { t_dtt_documento, t_dtt_cotizacion })
            {
                foreach (DataColumn t_dtc_columna in t_dtt_tabla.Columns)
                {
                    // DBNull becomes a JSON null instead of going through JToken.FromObject.
                    t_job_resultado[t_dtc_columna.ColumnName] = t_dtt_tabla.Rows[0][t_dtc_columna] == System.DBNull.Value
                        ? null : JToken.FromObject(t_dtt_tabla.Rows[0][t_dtc_columna]);
                }
            }
            return t_job_resultado;
        }

        public JToken f_job_atributosCotizacion(string p_str_idCotizacion)
        {
            // As above, a non-numeric id falls back to 0.
            int.TryParse(p_str_idCotizacion, out int t_int_id);
            DataTable t_dtt_atributos = f_dts_ejecutar("_atributosDocumento", p("p_id_documento", t_int_id)).Tables[0];
            // Each row of the table becomes one object of the array, keyed by column name.
            return new JObject { { "doc_documentoAtributo", JArray.FromObject(t_dtt_atributos) } };
        }
    }
}
