using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samm_logica
{
    /// <summary>
    /// Business rules of maintenance contracts: the work orders and requests made from their fixed
    /// (preventive) visits, and the planning of those orders.
    /// </summary>
    public class Contrato
    {
        /// <summary>
        /// -1 when an order may be made for the visit: its contract equipment belongs to an active
        /// contract that names the subtype of its orders. Otherwise the id of the visit's contract (0
        /// when there is none).
        /// </summary>
        public static int f_bol_validarCrear_OT(cnt_visitaFija p_obj_visitaFija)
        {
            cnt_contratoEquipo t_obj_contratoEquipo = new cnt_contratoEquipo(p_obj_visitaFija.a_int_id_contratoEquipo, p_obj_visitaFija.f_int_getIdUsuarioModifico());
            cnt_contrato t_obj_contrato = new cnt_contrato(t_obj_contratoEquipo.a_int_id_contrato, p_obj_visitaFija.f_int_getIdUsuarioModifico());
            if (t_obj_contrato.a_int_id > 0 && t_obj_contrato.a_bol_active && t_obj_contrato.a_int_id_subtipoDocumento > 0)
            {
                return -1;
            }
            return t_obj_contrato.a_int_id;
        }

        /// <summary>
        /// A new work order (state "NUE") of the contract's order subtype for the visit: the
        /// contract's client, the equipment, the visit's date as the suggested one and its name as
        /// the reason. Null when it was not created. The site and plant are those of the caller's
        /// screen; the order takes none of them.
        /// </summary>
        public static doc_documento_ot f_OT_nuevaOT(cnt_visitaFija p_obj_visitaFija, int p_int_idUsuario, string p_str_uid, string p_str_eid, string p_str_sede, string p_str_planta)
        {
            cnt_contratoEquipo t_obj_contratoEquipo = new cnt_contratoEquipo(p_obj_visitaFija.a_int_id_contratoEquipo, p_int_idUsuario);
            cnt_contrato t_obj_contrato = new cnt_contrato(t_obj_contratoEquipo.a_int_id_contrato, p_int_idUsuario);
            JObject t_job_ot = f_job_documentoVisita(p_obj_visitaFija, t_obj_contratoEquipo, t_obj_contrato, t_obj_contrato.a_int_id_subtipoDocumento);
            t_job_ot["id_contrato"] = t_obj_contrato.a_int_id;

            doc_documento_ot t_doc_ot = null;
            string t_str_res = samcore.FabricaDocumentos.obtenerOrdenTrabajo(p_int_idUsuario, p_str_eid, p_str_uid).f_str_crearOT(t_job_ot, ref t_doc_ot);
            return t_str_res.StartsWith("ok|") ? t_doc_ot : null;
        }

        /// <summary>
        /// A new request of the subtype given for the visit's contract, made like the visit's order
        /// (client, equipment, date and reason of the visit). Throws with the reason when it was not
        /// created.
        /// </summary>
        public static doc_documento_solicitud f_SOL_nuevaSOL(cnt_visitaFija p_obj_visitaFija, int p_int_idUsuario, int p_int_id_subtipoDocumento_sol, string p_str_uid, string p_str_eid, string p_str_sede, string p_str_planta)
        {
            cnt_contratoEquipo t_obj_contratoEquipo = new cnt_contratoEquipo(p_obj_visitaFija.a_int_id_contratoEquipo, p_int_idUsuario);
            cnt_contrato t_obj_contrato = new cnt_contrato(t_obj_contratoEquipo.a_int_id_contrato, p_int_idUsuario);
            JObject t_job_sol = f_job_documentoVisita(p_obj_visitaFija, t_obj_contratoEquipo, t_obj_contrato, p_int_id_subtipoDocumento_sol);

            doc_documento_solicitud t_doc_sol = null;
            string t_str_res = samcore.FabricaDocumentos.obtenerSolicitud(p_int_idUsuario, p_str_eid, p_str_uid).f_str_crearSolicitud(t_job_sol, ref t_doc_sol);
            if (!t_str_res.StartsWith("ok|"))
            {
                throw new System.ApplicationException("error|No se creo la solicitud del contrato " + t_obj_contrato.a_str_contrato + ": " + t_str_res);
            }
            return t_doc_sol;
        }

        private static JObject f_job_documentoVisita(cnt_visitaFija p_obj_visitaFija, cnt_contratoEquipo p_obj_contratoEquipo, cnt_contrato p_obj_contrato, int p_int_idSubtipoDocumento)
        {
            return new JObject
            {
                ["id_subtipoDocumento"] = p_int_idSubtipoDocumento,
                ["id_tercero_cliente"] = p_obj_contrato.a_int_id_tercero,
                ["id_equipo"] = p_obj_contratoEquipo.a_int_id_equipo,
                ["fechaSugerida_fh"] = p_obj_visitaFija.a_dat_fecha_ff,
                ["motivoServicio"] = p_obj_visitaFija.a_str_visitaFija
            };
        }

        /// <summary>Plans the order with procedure _planearOTpreventiva: the items of every visit it serves.</summary>
        public void s_planearOT(int p_int_idOT)
        {
            samcore.Documento.f_dts_ejecutar("_planearOTpreventiva", samcore.Documento.p("p_id_ot", p_int_idOT));
        }

        /// <summary>The reason of the order: the names of the visits it serves.</summary>
        public void s_setMotivoServicio(doc_documento_ot p_obj_ot)
        {
            samcore.Documento.f_dts_ejecutar("_motivoServicioOTVisitas", samcore.Documento.p("p_id_ot", p_obj_ot.a_int_id));
        }
    }
}
