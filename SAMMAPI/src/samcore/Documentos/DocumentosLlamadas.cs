/*
 * Adds a filtered query of service requests and the reopening of a work order. Reopening loads the
 * earlier order by idOT and fills the new order's record with that order's fields wherever the
 * request leaves them out. It turns a department code into its id and creates the order through
 * f_str_crearOT. When a catalogue id is given, it then adds one planned item.
 */
using System.Data;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    public partial interface IDocumentoSolicitud
    {
        /// <summary>Service requests (sel_doc_documento_solicitudes over view_doc_documento_solicitud) by a filter.</summary>
        DataTable f_dtt_consultarSolicitud(string p_str_filtro, string p_str_orden, string p_str_campos, string p_str_eid);
    }

    public partial interface IDocumentoOrdenTrabajo
    {
        /// <summary>
        /// Reopens a work order: {idOT, doc_documento_ot: {...fields, departamentoSolicitud},
        /// doc_itemDocumento: {catalogo, cantidad}}. "ok|prefijo-numero|id" of the new work order,
        /// otherwise why not.
        /// </summary>
        string f_str_crearReaperturaOT(string p_str_request);
    }

    internal partial class DocumentoSolicitud
    {
        /// <summary>
        /// Goes straight to the data layer, using the eid passed in rather than the instance's.
        /// </summary>
        public DataTable f_dtt_consultarSolicitud(string p_str_filtro, string p_str_orden, string p_str_campos, string p_str_eid)
        {
            return doc_documento_solicitud.f_dttdoc_documento_solicitudes(p_str_filtro, p_str_orden, p_str_campos, p_str_eid);
        }
    }

    internal partial class DocumentoOrdenTrabajo
    {
        /// <summary>
        /// The new work order hangs from the reopened one (id_documento) and keeps its subtype,
        /// customer, branch, zone, equipment, system and type of service; the request gives the
        /// rest and the department by its code. The item (the warranty activity) goes on it when
        /// there is one.
        /// </summary>
        public string f_str_crearReaperturaOT(string p_str_request)
        {
            JObject t_job_reapertura = JObject.Parse(p_str_request);
            // idOT must be present and numeric; this cast does not fall back to 0.
            int t_int_idOT = (int)t_job_reapertura["idOT"];
            doc_documento_ot t_doc_anterior = new doc_documento_ot(t_int_idOT, m_int_idUsuario);
            // An id that loads nothing leaves a_int_id at 0, which is taken as not found.
            if (t_doc_anterior.a_int_id == 0) return "noexist|No existe la orden de trabajo " + t_int_idOT;

            // The doc_documento_ot object of the request is changed in place and becomes the
            // record of the new order.
            JObject t_job_ot = (JObject)t_job_reapertura["doc_documento_ot"];
            JObject t_job_anterior = new JObject
            {
                { "id_subtipoDocumento", t_doc_anterior.a_int_id_subtipoDocumento },
                { "id_tercero_cliente", t_doc_anterior.a_int_id_tercero_cliente },
                { "id_sucursal", t_doc_anterior.a_int_id_sucursal },
                { "id_zona", t_doc_anterior.a_int_id_zona },
                { "id_equipo", t_doc_anterior.a_int_id_equipo },
                { "id_sistema", t_doc_anterior.a_int_id_sistema },
                { "id_tipoServicio", t_doc_anterior.a_int_id_tipoServicio },
                { "direccionUbicacion", t_doc_anterior.a_str_direccionUbicacion },
                { "id_documento", t_int_idOT }
            };
            foreach (JProperty t_jpr_campo in t_job_anterior.Properties())
            {
                // Only absent keys are filled, so a value sent in the request wins over the old
                // order's. A key sent as JSON null counts as present and keeps its null.
                // id_documento links to the reopened order unless the request gives its own.
                if (t_job_ot[t_jpr_campo.Name] == null) t_job_ot.Add(t_jpr_campo.Name, t_jpr_campo.Value);
            }
            string t_str_departamento = t_job_ot["departamentoSolicitud"]?.ToString();
            // The code is looked up only when no id was sent. An unknown code adds 0 instead of
            // stopping.
            if (!string.IsNullOrEmpty(t_str_departamento) && t_job_ot["id_departamentoSolicitud"] == null)
            {
                t_job_ot.Add("id_departamentoSolicitud", new ConsultaBD().f_int_buscarValor("departamentoSolicitud_codigo", t_str_departamento, "ort_departamentoSolicitud"));
            }

            doc_documento_ot t_doc_nueva = null;
            string t_str_res = f_str_crearOT(t_job_ot, ref t_doc_nueva);
            // Any reply but ok| ends here, with no item added.
            if (!t_str_res.StartsWith("ok|")) return t_str_res;

            JObject t_job_item = t_job_reapertura["doc_itemDocumento"] as JObject;
            int t_int_catalogo = 0;
            // A missing item, a missing catalogue or a non-numeric value leaves 0, and no item is
            // added.
            int.TryParse(t_job_item?["catalogo"]?.ToString(), out t_int_catalogo);
            if (t_int_catalogo > 0)
            {
                doc_itemDocumento t_doc_item = new doc_itemDocumento(m_int_idUsuario);
                t_doc_item.a_int_id_documento = t_doc_nueva.a_int_id;
                t_doc_item.a_int_id_catalogo = t_int_catalogo;
                // The planned quantity defaults to 1 when cantidad is absent.
                t_doc_item.a_dbl_cantidadPlaneado = (double?)t_job_item["cantidad"] ?? 1;
                string t_str_item = t_doc_item.f_strInsertar(m_str_uid, m_str_eid);
                // An item failure returns error| even though the new order has already been
                // created.
                if (t_str_item != "") return "error|" + t_str_item;
            }
            // The new order's id is appended after the creator's own ok reply.
            return t_str_res + "|" + t_doc_nueva.a_int_id;
        }
    }
}
