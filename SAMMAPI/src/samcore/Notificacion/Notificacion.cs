/*
 * Sends one HTML mail over SMTP. Both public methods go through f_enu_enviar, which picks the
 * sender row (f_obj_obtenerRemitente), builds the message (f_obj_armarMensaje) and sends it with
 * that sender's server, port, SSL flag and password. The sender comes from the mail's
 * gen_envioCorreo rule when that rule names one. Otherwise it is the first active sender of the
 * requested kind. SMTP failures come back as respuesta.error; other failures, such as no active
 * sender or bad base64, propagate as exceptions.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.IO;
using System.Net;
using System.Net.Mail;
using System.Text;
using capadatos.samm_datos;
using samcore.Modelos;

namespace samcore.Notificacion
{
    /// <summary>
    /// Envía correos por SMTP con el remitente de gen_remitenteCorreo: el de la regla
    /// gen_envioCorreo del correo, o el primero activo del tipo pedido (GSuite o no).
    /// </summary>
    public class Notificacion : INotificacion
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public Notificacion(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public respuesta f_enviarCorreo(CorreoModel p_obj_correo)
        {
            return f_enu_enviar(p_obj_correo, false);
        }

        public respuesta f_enviarCorreoGSuite(CorreoModel p_obj_correo)
        {
            return f_enu_enviar(p_obj_correo, true);
        }

        private respuesta f_enu_enviar(CorreoModel p_obj_correo, bool p_bol_esGSuite)
        {
            gen_remitenteCorreo l_obj_remitente = f_obj_obtenerRemitente(p_obj_correo.m_int_idEnvioCorreo, p_bol_esGSuite);

            // The using blocks dispose the message, including its attachment streams, and the SMTP
            // client once the send finishes or fails.
            using (MailMessage l_obj_mensaje = f_obj_armarMensaje(p_obj_correo, l_obj_remitente.a_str_remitenteCorreo))
            using (SmtpClient l_obj_smtp = new SmtpClient(l_obj_remitente.a_str_servidor, int.Parse(l_obj_remitente.a_str_puerto)))
            {
                l_obj_smtp.EnableSsl = l_obj_remitente.a_bol_certificado;
                // Credentials are set only when the sender has a stored password; the login is the
                // sender's own address.
                if (!string.IsNullOrEmpty(l_obj_remitente.a_str_credenciales))
                {
                    l_obj_smtp.Credentials = new NetworkCredential(l_obj_remitente.a_str_remitenteCorreo, l_obj_remitente.a_str_credenciales);
                }
                try
                {
                    l_obj_smtp.Send(l_obj_mensaje);
                }
                catch (SmtpException ex)
                {
                    // Only SmtpException is turned into respuesta.error; a malformed address or
                    // bad base64 fails earlier, while the message is built, and is not caught
                    // here.
                    System.Diagnostics.Trace.TraceError("Notificacion: " + ex.Message);
                    return respuesta.error;
                }
            }
            return respuesta.exito;
        }

        private gen_remitenteCorreo f_obj_obtenerRemitente(int p_int_idEnvioCorreo, bool p_bol_esGSuite)
        {
            int l_int_idRemitente = 0;
            // A rule id of 0, a missing rule or a sender column that is empty or not a number
            // leaves the id at 0, because TryParse writes 0 on failure. In each of these cases the
            // fallback below is used. A sender taken from a rule is used whatever its GSuite flag.
            if (p_int_idEnvioCorreo > 0)
            {
                DataTable l_dtt_regla = gen_envioCorreo.f_dttgen_envioCorreos("id = " + p_int_idEnvioCorreo, "", "id_remitenteCorreo", m_str_eid);
                if (l_dtt_regla.Rows.Count > 0)
                {
                    int.TryParse(l_dtt_regla.Rows[0]["id_remitenteCorreo"].ToString(), out l_int_idRemitente);
                }
            }
            if (l_int_idRemitente == 0)
            {
                // The fallback filters on the GSuite flag and takes the first row returned,
                // throwing when none is active.
                DataTable l_dtt_remitentes = gen_remitenteCorreo.f_dttgen_remitenteCorreos("active = 1 and esGSuite = " + (p_bol_esGSuite ? "1" : "0"), "id", "id", m_str_eid);
                if (l_dtt_remitentes.Rows.Count == 0)
                {
                    throw new ApplicationException("No hay un remitente de correo activo" + (p_bol_esGSuite ? " de GSuite" : ""));
                }
                l_int_idRemitente = Convert.ToInt32(l_dtt_remitentes.Rows[0]["id"]);
            }
            return new gen_remitenteCorreo(l_int_idRemitente, m_int_idUsuario);
        }

        private MailMessage f_obj_armarMensaje(CorreoModel p_obj_correo, string p_str_remitente)
        {
            // The body is base64 of UTF-8 HTML: "SG9sYQ==" becomes "Hola". A null body becomes an
            // empty one, and text that is not valid base64 throws FormatException before anything
            // is sent.
            MailMessage l_obj_mensaje = new MailMessage
            {
                From = new MailAddress(p_str_remitente),
                Subject = p_obj_correo.m_str_asunto ?? "",
                Body = Encoding.UTF8.GetString(Convert.FromBase64String(p_obj_correo.m_str_cuerpo ?? "")),
                BodyEncoding = Encoding.UTF8,
                SubjectEncoding = Encoding.UTF8,
                IsBodyHtml = true
            };
            // Null recipient, BCC and attachment lists count as empty; blank BCC entries are
            // skipped.
            foreach (string l_str_receptor in p_obj_correo.m_str_receptores ?? new List<string>())
            {
                l_obj_mensaje.To.Add(l_str_receptor);
            }
            foreach (string l_str_bcc in p_obj_correo.m_str_bcc ?? new List<string>())
            {
                if (!string.IsNullOrWhiteSpace(l_str_bcc)) l_obj_mensaje.Bcc.Add(l_str_bcc);
            }
            if (!string.IsNullOrWhiteSpace(p_obj_correo.m_str_responderA))
            {
                l_obj_mensaje.ReplyToList.Add(p_obj_correo.m_str_responderA);
            }
            foreach (ArchivoCorreoModel l_obj_archivo in p_obj_correo.m_str_archivos ?? new List<ArchivoCorreoModel>())
            {
                // Each attachment is decoded from base64 into a memory stream that the message
                // owns.
                l_obj_mensaje.Attachments.Add(new Attachment(new MemoryStream(Convert.FromBase64String(l_obj_archivo.m_str_base64)), l_obj_archivo.m_str_nombre));
            }
            // Los archivos subidos como temporales con este identificador (nombre__identificador.ext)
            if (!string.IsNullOrWhiteSpace(p_obj_correo.m_str_identificadorArchivos))
            {
                // The folder comes from the ubicacionSitioPrincipal app setting; if it does not
                // exist, no temporary files are attached.
                string l_str_temp = Path.Combine(ConfigurationManager.AppSettings["ubicacionSitioPrincipal"], "archivos", "temp");
                if (Directory.Exists(l_str_temp))
                {
                    foreach (string l_str_ruta in Directory.GetFiles(l_str_temp, "*__" + p_obj_correo.m_str_identificadorArchivos + ".*"))
                    {
                        // With identifier "abc", the file "acta__abc.pdf" matches the pattern and
                        // is attached as "acta.pdf".
                        string l_str_nombre = Path.GetFileName(l_str_ruta).Replace("__" + p_obj_correo.m_str_identificadorArchivos, "");
                        l_obj_mensaje.Attachments.Add(new Attachment(new MemoryStream(File.ReadAllBytes(l_str_ruta)), l_str_nombre));
                    }
                }
            }
            return l_obj_mensaje;
        }
    }
}
