using System;
using capadatos.samm_datos;

namespace samm_logica
{
    public partial class Documento
    {
        /// <summary>The catalogue items of the visit as planned items of the order. "" when inserted.</summary>
        public string f_str_insertarItemContrato(cnt_visitaFija p_obj_visitaFija, doc_documento_ot p_obj_ot, string p_str_uid, string p_str_eid, int p_int_idUsuario)
        {
            return f_str_ejecutar("_insertarItemsVisitaFija", samcore.Documento.p("p_id_visitaFija", p_obj_visitaFija.a_int_id),
                samcore.Documento.p("p_id_documento", p_obj_ot.a_int_id), samcore.Documento.p("p_uid", p_str_uid),
                samcore.Documento.p("p_eid", p_str_eid), samcore.Documento.p("p_id_usuario", p_int_idUsuario));
        }

        /// <summary>
        /// The value of each item of the document: unit value by planned quantity for an order, by
        /// executed quantity for the executed items of an invoice. "" when saved.
        /// </summary>
        public static string f_str_guardarDetalleDocumento(int p_int_idDocumento, string p_str_uid, string p_str_eid, int p_int_idUsuario, enu_tipoDocumento p_enu_tipoDocumento)
        {
            return f_str_ejecutar("_guardarDetalleDocumento", samcore.Documento.p("p_id_documento", p_int_idDocumento),
                samcore.Documento.p("p_tipoDocumento", p_enu_tipoDocumento.ToString()), samcore.Documento.p("p_id_usuario", p_int_idUsuario));
        }

        /// <summary>The totals of the document from its items: the planned ones when p_bol_planeado. "" when done.</summary>
        public static string f_str_totalizarDocumento(int p_int_idDocumento, bool p_bol_planeado, string p_str_eid, int p_int_idUsuario)
        {
            return f_str_ejecutar("_totalizarDocumento", samcore.Documento.p("p_id_documento", p_int_idDocumento),
                samcore.Documento.p("p_planeado", p_bol_planeado ? 1 : 0), samcore.Documento.p("p_id_usuario", p_int_idUsuario));
        }

        private static string f_str_ejecutar(string p_str_procedimiento, params System.Collections.Generic.KeyValuePair<string, object>[] p_kvp_parametros)
        {
            try
            {
                samcore.Documento.f_dts_ejecutar(p_str_procedimiento, p_kvp_parametros);
                return "";
            }
            catch (Exception ex)
            {
                return "error|" + p_str_procedimiento + ": " + ex.Message;
            }
        }
    }
}
