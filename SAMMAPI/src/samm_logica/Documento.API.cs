using System;
using capadatos.samm_datos;

namespace samm_logica
{
    public partial class Documento
    {
        /// <summary>
        /// The state change asked through the API: the same move as f_str_cambiarEstadoDocumento
        /// (message, moment —now when not set—, final procedure, allowed moves only when
        /// p_bol_validarTransicion). The caller's session (p_str_sesion, of seg_sesion) and the
        /// screen's values (site, plant, notice, reason, mails, files, note and the last two flags)
        /// do not change the move. "" when moved.
        /// </summary>
        public string f_str_cambiarEstadoDocumentoAPI(ref doc_documento p_doc_documento, int p_int_idEstado, string p_str_eid, string p_str_uid, int p_int_idUsuario,
            string p_str_sede, string p_str_planta, bool p_bol_notificar, string p_str_mensaje, DateTime p_dat_fecha, bool p_bol_ejecutarFinal,
            object p_obj_motivo, object p_obj_correos, object p_obj_archivos, bool p_bol_validarTransicion, string p_str_nota, string p_str_sesion,
            bool p_bol_desdeAPI, bool p_bol_sincronizar)
        {
            return f_str_cambiarEstadoDocumento(ref p_doc_documento, p_int_idEstado, p_str_eid, p_str_uid, p_int_idUsuario, p_str_sede, p_str_planta,
                p_str_mensaje, p_dat_fecha, p_bol_ejecutarFinal, p_obj_motivo, p_obj_correos, p_obj_archivos, p_bol_validarTransicion);
        }
    }
}
