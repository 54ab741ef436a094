using System;
using capadatos.samm_datos;

namespace samm_logica
{
    public partial class Documento
    {
        /// <summary>
        /// Moves the document to the state p_int_idEstado (its history keeps the message and the
        /// moment, now when p_dat_fecha is not set), running the move's final procedure when
        /// p_bol_ejecutarFinal; p_bol_validarTransicion allows only the moves of its subtype (and to the state it has). The site
        /// and plant, the reason, the mails and the files are those of the caller's screen; the
        /// change takes none of them. "" when moved.
        /// </summary>
        public string f_str_cambiarEstadoDocumento(ref doc_documento p_doc_documento, dynamic p_int_idEstado, string p_str_eid, string p_str_uid, int p_int_idUsuario,
            string p_str_sede, string p_str_planta, string p_str_mensaje, DateTime p_dat_fecha, bool p_bol_ejecutarFinal,
            object p_obj_motivo, object p_obj_correos, object p_obj_archivos, bool p_bol_validarTransicion)
        {
            return samcore.FabricaDocumentos.obtenerDocumentoServicio(p_int_idUsuario, p_str_eid, p_str_uid)
                .f_str_cambiarEstadoDocumento(ref p_doc_documento, (int)p_int_idEstado, p_dat_fecha.Year <= 1900 ? DateTime.Now : p_dat_fecha,
                    p_bol_ejecutarFinal, p_str_mensaje, p_bol_validarTransicion);
        }
    }
}
