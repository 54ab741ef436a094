/*
 * Finds the mail rule for the order's subtype, chooses the receivers and sends the files through
 * f_strenviarCorreoAlquileres of Correo. When the send is recorded, the steps run in a fixed
 * order: open a run, add one detail row per receiver, send, then write the outcome onto those
 * rows. The update finds the rows by run id and document id, so it only reaches rows that were
 * inserted first. Each step returns "" or the first error met.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using capadatos.samm_datos;
using samcore;

namespace samm_logica.samm_notificacion
{
    public partial class Correo
    {
        /// <summary>
        /// Mails the technical report's files of an order by the rule 9_ of the order's subtype. With no
        /// receivers, the customer's e-mail and its contacts'; with p_bol_registrarEnvio the mail is
        /// recorded as a run of the rule (gen_registroEnvio) and its outcome per receiver.
        /// </summary>
        public string f_str_envioCorreoReporteTecnicoAdjunto(doc_documento p_obj_documento, string p_str_eid, string p_str_uid, int p_int_idUsuario, string[] p_arr_rutasArchivos,
            List<string> p_lst_receptores, bool p_bol_registrarEnvio, string p_str_identificadorArchivos, bool p_bol_reintentar)
        {
            ConsultaBD l_obj_consulta = new ConsultaBD();
            // In LIKE, '_' matches exactly one character, so the code must start with 9 and have
            // at least one more character. Only rules with estrategia > 0 count, and only the
            // first row is used.
            DataTable l_dtt_regla = l_obj_consulta.f_dtt_datosXtabla("v_gen_envioCorreo", $"envioCorreo_codigo like '9_%' and estrategia > 0 and id_subtipoDocumento = {p_obj_documento.a_int_id_subtipoDocumento}", "", p_str_eid);
            if (l_dtt_regla.Rows.Count == 0)
            {
                return "No hay regla de correo del reporte técnico para el subtipo " + p_obj_documento.a_int_id_subtipoDocumento;
            }
            DataRow l_dtr_regla = l_dtt_regla.Rows[0];
            // Only null brings in the defaults; an empty list is kept as it is, and the send then
            // fails with its empty-receiver message.
            if (p_lst_receptores == null)
            {
                int l_int_idCliente = p_obj_documento.a_int_id_tercero_cliente;
                // The customer's e-mail comes first, then its active contacts' e-mails, trimmed,
                // with blanks and duplicates dropped. Example: customer "a@x" and a contact " a@x
                // " give one receiver.
                p_lst_receptores = l_obj_consulta.f_dtt_datosXtabla("ter_tercero", "id = " + l_int_idCliente, "email", p_str_eid).Rows.Cast<DataRow>()
                    .Concat(l_obj_consulta.f_dtt_datosXtabla("ter_contacto", "active = 1 and id_tercero = " + l_int_idCliente, "email", p_str_eid).Rows.Cast<DataRow>())
                    .Select(x => x["email"].ToString().Trim()).Where(x => x != "").Distinct().ToList();
            }
            // Blank paths are removed because every path left is read from disk when the mail is
            // built.
            string[] l_arr_rutas = (p_arr_rutasArchivos ?? new string[0]).Where(x => !string.IsNullOrWhiteSpace(x)).ToArray();
            if (!p_bol_registrarEnvio)
            {
                // Run id 0 is passed, and the receivers are always given, so the send never looks
                // receivers up in a run.
                return f_strenviarCorreoAlquileres(l_dtr_regla, p_obj_documento.a_int_id, p_str_eid, 0, p_lst_receptores, l_arr_rutas, null, p_str_identificadorArchivos);
            }

            gen_registroEnvio l_obj_registro = new gen_registroEnvio(p_int_idUsuario)
            {
                a_str_registroEnvio = "Reporte técnico " + p_obj_documento.a_int_id,
                a_str_tabla = typeof(doc_documento).Name,
                a_bol_reintentar = p_bol_reintentar,
                a_int_id_envioCorreo = Convert.ToInt32(l_dtr_regla["id"])
            };
            // The run must be inserted first, because its a_int_id becomes the run id of every
            // detail row below.
            string l_str_error = l_obj_registro.f_strInsertar(p_str_uid, p_str_eid);
            if (l_str_error != "") return l_str_error;
            DataTable l_dtt_destinatarios = new DataTable();
            l_dtt_destinatarios.Columns.Add("id");
            l_dtt_destinatarios.Columns.Add("email");
            foreach (string l_str_receptor in p_lst_receptores)
            {
                // Every row uses the document id as its id, so all the detail rows of this run
                // share that idObjeto.
                l_dtt_destinatarios.Rows.Add(p_obj_documento.a_int_id, l_str_receptor);
            }
            l_str_error = f_str_insertarCorreosRegistroEnvio(l_dtt_destinatarios, l_obj_registro.a_int_id, p_int_idUsuario, p_str_uid, p_str_eid, 0);
            if (l_str_error != "") return l_str_error;
            string l_str_envio = f_strenviarCorreoAlquileres(l_dtr_regla, p_obj_documento.a_int_id, p_str_eid, l_obj_registro.a_int_id, p_lst_receptores, l_arr_rutas, null, p_str_identificadorArchivos);
            // The outcome goes to all of the document's rows in the run: "Enviado" and true, or
            // the send error and false. Retry is set only when the send failed and
            // p_bol_reintentar is set.
            l_str_error = f_str_actualizarDetalleRegistroEnvio(p_obj_documento.a_int_id, l_obj_registro.a_int_id, l_str_envio == "" ? "Enviado" : l_str_envio, l_str_envio == "", l_str_envio != "" && p_bol_reintentar, p_int_idUsuario, p_str_eid);
            // A send error is returned in preference to an error from the update.
            return l_str_envio != "" ? l_str_envio : l_str_error;
        }
    }
}
