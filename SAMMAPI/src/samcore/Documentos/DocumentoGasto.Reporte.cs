/*
 * Creates an expense from a report-shaped record by rewriting a copy of it into the shape the
 * plain creator takes, then calling that creator. The subtype and the priority may arrive as codes
 * instead of ids. The lines under gas_detalleGasto are folded into subtotal, total and concept,
 * and then removed from the record.
 */
using System.Globalization;
using System.Linq;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    public partial interface IDocumentoGasto
    {
        /// <summary>
        /// Creates the expense as f_str_crearGasto does; with p_bol_desdeReporte the subtype and the
        /// priority come by their codes, the lines (gas_detalleGasto: detalleGasto, valor, cantidad)
        /// make its total and concept, and the reply is "ok|id" of the new document.
        /// </summary>
        string f_str_crearGasto(JObject p_job_gasto, ref doc_documento_gasto p_doc_gasto, bool p_bol_desdeReporte);
    }

    internal partial class DocumentoGasto
    {
        public string f_str_crearGasto(JObject p_job_gasto, ref doc_documento_gasto p_doc_gasto, bool p_bol_desdeReporte)
        {
            // Without the flag, the record goes unchanged to the plain creator and its reply is
            // returned as it is.
            if (!p_bol_desdeReporte)
            {
                return f_str_crearGasto(p_job_gasto, ref p_doc_gasto);
            }
            // Works on a deep copy, so the renames and removals below leave the caller's record
            // untouched.
            JObject t_job_gasto = (JObject)p_job_gasto.DeepClone();
            // A non-integer subtype is moved to subtipoDocumento_codigo without a lookup here. A
            // missing subtype also lands there, as null.
            if (!int.TryParse(t_job_gasto["id_subtipoDocumento"]?.ToString(), out _))
            {
                t_job_gasto["subtipoDocumento_codigo"] = t_job_gasto["id_subtipoDocumento"];
                t_job_gasto.Remove("id_subtipoDocumento");
            }
            if (!int.TryParse(t_job_gasto["id_prioridadDocumento"]?.ToString(), out _))
            {
                string t_str_prioridad = t_job_gasto["id_prioridadDocumento"]?.ToString();
                int t_int_idPrioridad = new ConsultaBD().f_int_buscarValor("prioridadDocumento_codigo", t_str_prioridad, "doc_prioridadDocumento");
                // A lookup result of 0 means the code is unknown, and creation stops with noexist.
                if (t_int_idPrioridad == 0) return "noexist|No existe la prioridad " + t_str_prioridad;
                t_job_gasto["id_prioridadDocumento"] = t_int_idPrioridad;
            }
            JArray t_jar_lineas = t_job_gasto["gas_detalleGasto"] as JArray ?? new JArray();
            t_job_gasto.Remove("gas_detalleGasto");
            // Each line is valor times cantidad, with valor 0 and cantidad 1 when absent;
            // non-object entries are skipped. For example, {valor 10, cantidad 2} and {valor 5}
            // give 25, which is written to both subtotal and total.
            double t_dbl_total = t_jar_lineas.OfType<JObject>().Sum(x => ((double?)x["valor"] ?? 0) * ((double?)x["cantidad"] ?? 1));
            t_job_gasto["subtotal"] = t_dbl_total;
            t_job_gasto["total"] = t_dbl_total;
            // Each line reads "detalle xcantidad = valor", with invariant-culture numbers, and the
            // lines are joined by "; ". For example: "Taxi x2 = 10; Peaje x1 = 5".
            string t_str_concepto = string.Join("; ", t_jar_lineas.OfType<JObject>().Select(x =>
                x["detalleGasto"] + " x" + ((double?)x["cantidad"] ?? 1).ToString(CultureInfo.InvariantCulture) + " = " + ((double?)x["valor"] ?? 0).ToString(CultureInfo.InvariantCulture)));
            // An existing concept is kept, and the summary is appended after a space.
            t_job_gasto["concepto"] = string.IsNullOrEmpty(t_job_gasto["concepto"]?.ToString()) ? t_str_concepto : t_job_gasto["concepto"] + " " + t_str_concepto;

            string t_str_res = f_str_crearGasto(t_job_gasto, ref p_doc_gasto);
            // On success the reply becomes ok| followed by the new document's id, read from the
            // ref document. Any other reply passes through unchanged.
            return t_str_res.StartsWith("ok|") ? "ok|" + p_doc_gasto.a_int_id : t_str_res;
        }
    }
}
