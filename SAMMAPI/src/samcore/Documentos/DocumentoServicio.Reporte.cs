using System;
using System.Data;
using System.Linq;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    public partial interface IDocumentoServicio
    {
        /// <summary>
        /// Moves the document to the state p_int_idEstadoTipoDocumento and leaves the change in its
        /// history with the message and the moment; with p_bol_validarTransicion only along a move
        /// its subtype allows or to the state it has. "" when moved, otherwise why not.
        /// </summary>
        string f_str_cambiarEstadoDocumento(ref doc_documento p_doc_documento, int p_int_idEstadoTipoDocumento, DateTime p_dat_fecha, bool p_bol_ejecutarFinal, string p_str_mensaje, bool p_bol_validarTransicion);

        /// <summary>
        /// The state the order moves to by the activities reported on it (JSON array of {id, orden}):
        /// that of the last activity, in their order, whose catalogue item names a state of the order's
        /// type other than its current one; 0 when none does.
        /// </summary>
        int f_int_obtenerIdEstadoDocumentoXOrdenUltimoCatalogo(int p_int_idDocumento, string p_str_actividades);
    }

    internal partial class DocumentoServicio
    {
        public string f_str_cambiarEstadoDocumento(ref doc_documento p_doc_documento, int p_int_idEstadoTipoDocumento, DateTime p_dat_fecha, bool p_bol_ejecutarFinal, string p_str_mensaje, bool p_bol_validarTransicion)
        {
            string t_str_documento = p_doc_documento.a_str_prefijo + "-" + p_doc_documento.a_int_documento_numero;
            DataTable t_dtt_transicion = f_dts_ejecutar("_transicionEstadoDocumento", p("p_id_subtipoDocumento", p_doc_documento.a_int_id_subtipoDocumento),
                p("p_id_estadoActual", p_doc_documento.a_int_id_estadoTipoDocumento), p("p_id_estadoDestino", p_int_idEstadoTipoDocumento)).Tables[0];
            if (p_bol_validarTransicion && t_dtt_transicion.Rows.Count == 0 && p_doc_documento.a_int_id_estadoTipoDocumento != p_int_idEstadoTipoDocumento)
            {
                return "error|El documento " + t_str_documento + " no puede pasar al estado " + p_int_idEstadoTipoDocumento + " desde su estado actual";
            }
            p_doc_documento.a_int_id_estadoTipoDocumento = p_int_idEstadoTipoDocumento;
            string t_str_res = p_doc_documento.f_strActualizar();
            if (t_str_res != "") return "error|" + t_str_res;

            doc_documento_estadoTipoDocumento t_doc_historia = new doc_documento_estadoTipoDocumento(m_int_idUsuario);
            t_doc_historia.a_int_id_documento = p_doc_documento.a_int_id;
            t_doc_historia.a_int_id_estadoTipoDocumento = p_int_idEstadoTipoDocumento;
            t_doc_historia.a_str_documento_estadoTipoDocumento = p_dat_fecha.ToString("yyyy-MM-dd HH:mm:ss");
            t_doc_historia.a_str_notas = p_str_mensaje ?? "";
            t_str_res = t_doc_historia.f_strInsertar(m_str_uid, m_str_eid);
            if (t_str_res != "") return "error|" + t_str_res;

            string t_str_final = t_dtt_transicion.Rows.Count == 0 ? "" : t_dtt_transicion.Rows[0]["sp_ejecucionFinal"].ToString();
            if (p_bol_ejecutarFinal && !string.IsNullOrWhiteSpace(t_str_final))
            {
                return doc_estadoTipoDocumento_subtipoDocumento.f_str_ejecutarSPFinal(t_str_final, p_doc_documento.a_int_id, m_str_eid, m_int_idUsuario) ?? "";
            }
            return "";
        }

        public int f_int_obtenerIdEstadoDocumentoXOrdenUltimoCatalogo(int p_int_idDocumento, string p_str_actividades)
        {
            string t_str_catalogos = string.Join(",", JArray.Parse(p_str_actividades).OfType<JObject>()
                .OrderBy(x => (int?)x["orden"] ?? 0)
                .Select(x => (int?)x["id"] ?? 0).Where(x => x > 0));
            if (t_str_catalogos == "") return 0;
            DataTable t_dtt_estado = f_dts_ejecutar("_estadoDocumentoXOrdenUltimoCatalogo", p("p_id_documento", p_int_idDocumento), p("p_ids_catalogo", t_str_catalogos)).Tables[0];
            return t_dtt_estado.Rows.Count == 0 ? 0 : Convert.ToInt32(t_dtt_estado.Rows[0]["id"]);
        }
    }
}
