/*
 * Sends e-mail notifications and sets up Firebase for push messages. An instance built with a user
 * id, eid and uid gets a mail sender from a factory. It uses that sender for single mails, G Suite
 * mails, password reminders and bulk mailing. The mail methods return a response string whose
 * message has the form "ok|" or "error|text". Bulk mailing reads a sending rule, registers a
 * sending batch, fills its recipient details and sends to each recipient with throttling and
 * optional report attachments. It repeats the pass while the batch asks for a retry. The Firebase
 * app and auth objects are static, so all instances share the one app made by FirebaseAppCreate.
 */
using FirebaseAdmin;
using FirebaseAdmin.Auth;
using capadatos.samm_datos;
using Google.Apis.Auth.OAuth2;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.Configuration;
using SAMMAPI.Models.Request;
using samm_logica;
using samm_logica.samm_notificacion;
using samcore;
using samcore.Modelos;

namespace Controllers.Notificaciones
{
    public class Notificaciones : INotificaciones
    {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        public Controllers.Miscelanea.MiscelaneaWS a_miscelaneaWS { get; }
        /// <summary>
        /// Static, so once FirebaseAppCreate has set it, every instance uses the same app,
        /// including the short-lived instance the controller creates for push messages.
        /// </summary>
        static public FirebaseApp DefaultApp { get; set; }
        static public FirebaseAuth DefaultAuth { get; set; }
        private samcore.Notificacion.INotificacion a_notificacion { get; }
        private Controllers.Utilitario.Utilitario a_utilitario { get; }
        /// <summary>
        /// Keeps the caller's identity and builds the helpers the mail methods depend on. The
        /// notification sender comes from a factory keyed by the same user id, eid and uid.
        /// </summary>
        public Notificaciones(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;

            a_miscelaneaWS = new Controllers.Miscelanea.MiscelaneaWS();
            a_notificacion = samcore.Notificacion.FabricaNotificacion.obtenerDatosNotificacion(m_int_idUsuario, m_str_eid, m_str_uid);
            a_utilitario = new Controllers.Utilitario.Utilitario(p_int_idUsuario, m_str_eid, m_str_uid);


        }

        /// <summary>
        /// Leaves every helper property null, so only members that do not touch them, such as
        /// FirebaseAppCreate, can be used on an instance made this way.
        /// </summary>
        public Notificaciones()
        {
            
        }

        /// <summary>
        /// Creates the shared Firebase app at most once. Later calls return at the null check, so
        /// the credential file is read only on the first call.
        /// </summary>
        public void FirebaseAppCreate()
        {
            if (DefaultApp != null)
            {
                return;
            }
            // Server.MapPath needs HttpContext.Current, so this must run inside a web request. The
            // service-account file is resolved under the application root.
            string filePath = System.Web.HttpContext.Current.Server.MapPath("~/") + "plantillas/seguridad/FIREBASE_SERVICE_ACCOUNT_FILE.json";
            DefaultApp = FirebaseApp.Create(new AppOptions()
            {
                Credential = GoogleCredential.FromFile(filePath)
            });
            Console.WriteLine(DefaultApp.Name);
            // Taken from the app just created, so DefaultAuth is set only on the call that also
            // sets DefaultApp.
            DefaultAuth = FirebaseAuth.GetAuth(DefaultApp);
        }

        /// <summary>
        /// Sends one mail built from the request. The sender's exito result becomes "ok|" and
        /// anything else becomes a fixed error message, with the request's IdEnvioCorreo echoed in
        /// the response.
        /// </summary>
        public string f_str_enviarCorreo(EnviarCorreoRequest request)
        {
            samcore.respuesta respuesta = a_notificacion.f_enviarCorreo(f_obj_obtenerCorreoModel(request));
            return a_miscelaneaWS.f_job_armarRespuesta(null, respuesta == samcore.respuesta.exito ? "ok|" : "error|Error al enviar correo", request.IdEnvioCorreo).ToString();
        }

        /// <summary>
        /// Same flow as f_str_enviarCorreo but through the G Suite sender, so the two differ only
        /// in how the mail goes out.
        /// </summary>
        public string f_str_enviarCorreoGSuite(EnviarCorreoRequest request)
        {
            samcore.respuesta respuesta = a_notificacion.f_enviarCorreoGSuite(f_obj_obtenerCorreoModel(request));
            return a_miscelaneaWS.f_job_armarRespuesta(null, respuesta == samcore.respuesta.exito ? "ok|" : "error|Error al enviar correo", request.IdEnvioCorreo).ToString();
        }

        /// <summary>
        /// Decrypts "user|email" from the query data and resets that user's password to a temporary
        /// one. The mail goes out first, and the stored hash changes only if it was sent.
        /// </summary>
        public string f_str_recordarContrasena(string p_str_data, string p_str_key)
        {
            string str_datos = f_str_desencriptarDatos(p_str_data, p_str_key);
            // Both parts come from splitting on '|'. Decrypted text without a '|' makes the index
            // 1 read throw, and the controller turns that into an error response.
            string str_usuario = str_datos.Split('|')[0];
            string str_email = str_datos.Split('|')[1];
            string claveTemporal;
            string str_nombreUsuario, str_plantillaCorreo, str_resultado;
            capadatos.samm_datos.seg_usuario seg_usuario;
            samcore.respuesta respuesta;
            // The row must match both the user name and the email. A user name paired with another
            // address finds nothing and falls through to the generic error.
            DataTable dttUsuario = capadatos.samm_datos.seg_usuario.f_dttseg_usuarios("usuario='" + samm_logica.Seguridad.f_str_AsegurarSQL(str_usuario) + "' AND email='" + samm_logica.Seguridad.f_str_AsegurarSQL(str_email) + "'", "", "", "");
            if (dttUsuario.Rows.Count > 0)
            {
                // The temporary password has 7 characters. Only its hash is stored, and the plain
                // value exists only in the mail body.
                claveTemporal = samm_logica.Seguridad.f_str_GenerarClave(7);
                str_nombreUsuario = str_usuario;
                // The template receives the user name and temporary password in that order, plus
                // the web site setting from the application settings.
                str_plantillaCorreo = samcore.Miscelanea.f_str_rellenarPlantillaCorreo(samcore.Aplicacion.f_str_textoRecurso("res_plantillaMail", "cuerpo_recordarClave"), new string[] { str_nombreUsuario, claveTemporal }, WebConfigurationManager.AppSettings["sitioSammWeb"]);
                // The body is Base64 UTF-8 text, and the support address is added as BCC so every
                // reminder is copied there.
                respuesta = a_notificacion.f_enviarCorreo(new CorreoModel
                {
                    m_str_asunto = samcore.Aplicacion.f_str_textoRecurso("res_controles", "recordarContrasena"),
                    m_str_bcc = new List<string>() { samm_logica.Aplicacion.f_str_correoSoporte() },
                    m_str_cuerpo = samm_logica.Miscelanea.f_str_stringToBase64(str_plantillaCorreo, Encoding.UTF8),
                    m_str_receptores = new List<string>() { str_email },
                    m_str_archivos = new List<ArchivoCorreoModel>()
                });
                if (respuesta == samcore.respuesta.exito)
                {
                    // Uses the id of the first matching row. Setting a_bol_cambiarClave marks the
                    // account so the temporary password must be changed.
                    seg_usuario = new capadatos.samm_datos.seg_usuario(int.Parse(dttUsuario.Rows[0]["id"].ToString()), 0)
                    {
                        a_str_clave = FabricaCriptografia.f_obj_obtenerCriptografia().f_str_crearHASH(claveTemporal),
                        a_bol_cambiarClave = true
                    };
                    // An empty or whitespace result from the update means success. Any other text
                    // is passed back after "error|".
                    str_resultado = seg_usuario.f_strActualizar(null);

                    return Controllers.Miscelanea.MiscelaneaWS.f_job_definirRespuesta(null, string.IsNullOrWhiteSpace(str_resultado) ? "ok|" : "error|" + str_resultado, 0).ToString();
                }
            }

            // A missing user and a failed send give the same message, so the response does not
            // reveal which one happened.
            return Controllers.Miscelanea.MiscelaneaWS.f_job_definirRespuesta(null, "error|Error al enviar correo", 0).ToString();
        }

        /// <summary>
        /// f_str_envioCorreoMasivo returns the concatenated per-recipient errors. An empty string
        /// means every send worked and becomes "ok|". Any text becomes a generic message that
        /// points to the logs.
        /// </summary>
        public string f_str_enviarCorreoMasivo(int p_int_idEnvioCorreo)
        {
            string str_respuesta;
            str_respuesta = "";
            str_respuesta = f_str_envioCorreoMasivo(p_int_idEnvioCorreo);
            return a_miscelaneaWS.f_job_armarRespuesta(null, string.IsNullOrEmpty(str_respuesta) ? "ok|" + str_respuesta : "error|Ha ocurrido un error en algún envío de correo. Por favor revise los logs.", p_int_idEnvioCorreo).ToString();
        }

        /// <summary>
        /// Recovers a key from p_str_key with a password made of the uid plus the current UTC hour
        /// stamp, then decrypts the data with that key plus the same stamp.
        /// </summary>
        private string f_str_desencriptarDatos(string p_str_data, string p_str_key)
        {
            string p;
            string plain;
            DateTime ahora = DateTime.UtcNow;
            samm_logica.Seguridad seguridad = new samm_logica.Seguridad();
            try
            {
                // The stamp uses the yyyyMMddhh format, so the password changes every hour.
                p = m_str_uid + ahora.ToString($"yyyyMMddhh");                
                plain = seguridad.f_str_decriptar(p_str_key, p);
            }
            catch (Exception)
            {                
                // If the current hour's stamp fails, the previous hour is tried, so a key created
                // just before the hour changed still works. A second failure propagates.
                p = m_str_uid + ahora.AddHours(-1).ToString($"yyyyMMddhh");
                plain = seguridad.f_str_decriptar(p_str_key, p);
            }
            // The data password is the recovered key followed by the hour stamp that worked, so
            // the key and the data must have been encrypted with matching stamps.
            return seguridad.f_str_decriptar(p_str_data, plain + p);
        }

        /// <summary>
        /// Copies the request into the sender's model. Archivos and Receptores are iterated with
        /// Select, so a null list throws ArgumentNullException, while Bcc is passed on as is.
        /// </summary>
        private CorreoModel f_obj_obtenerCorreoModel(EnviarCorreoRequest request)
        {
            return new CorreoModel()
            {
                m_int_idEnvioCorreo = request.IdEnvioCorreo,
                m_str_identificadorArchivos = request.IdentificadorArchivos,
                m_str_archivos = request.Archivos.Select(x =>
                {
                    return new ArchivoCorreoModel()
                    {
                        m_str_nombre = x.Nombre,
                        m_str_base64 = x.Base64
                    };
                }).ToList(),
                m_str_asunto = request.Asunto,
                m_str_cuerpo = request.Cuerpo,
                m_str_receptores = request.Receptores.Select(x =>
                {
                    return x;
                }).ToList(),
                m_str_responderA = request.ResponderA,
                m_str_bcc = request.Bcc
            };
        }

        /// <summary>
        /// Runs each matching rule through passes of register, fill details, send and check for a
        /// retry. Per-recipient error texts are accumulated in retorna, which stays empty when all
        /// sends succeed.
        /// </summary>
        private string f_str_envioCorreoMasivo(int p_int_idEnvioCorreo)
        {
            string retorna = "";
            int contador = 0;
            int intentos = 0;
            Correo cCorreo = new Correo(samm_logica.Aplicacion.f_str_sitioWeb, "01");
            // The rule must have a positive estrategia and a code matching the given pattern. The
            // selected columns include the throttling, retry and report settings read below.
            DataTable dttEnvioCorreo = gen_envioCorreo.f_dttgen_envioCorreos($"id={p_int_idEnvioCorreo} and estrategia>0 and envioCorreo_codigo like '7_%'", "", "id,envioCorreo,estrategia,envioCorreo_codigo,tabla,id_reporte,correoAdicional,plantillaAdjunto,cantidadMensajes,tiempo_por_mensajes,cantidadReintento,id_remitenteCorreo,gen_remitenteCorreo_esGSuite, rep_reporte_reporte_codigo", "01");
            string msgRegistroEnvio = "";

            // A missing rule throws instead of returning. The "noexist|" prefix keeps the
            // status|text form used in the responses.
            if (dttEnvioCorreo.Rows.Count == 0)
            {
                throw new Exception("noexist|No se encontró la regla de envío de correo");
            }

            foreach (DataRow drwEnvioCorreo in dttEnvioCorreo.Rows)
            {
                DataTable dtt = null;
                string descripcionRegistro = "Inicio envío masivo de correo";
                

                
                bool ejecutar = false;
                int idRegistroEnvio = 0, idRegistroEnvioPorReintento = 0, idRegistroEnvioActual=0;
                // contador is declared outside the rule loop, so the throttling count carries from
                // one rule row to the next and is reset only when a retry starts.
                int idUsuario = m_int_idUsuario;
                
                // The loop stops when no retry is requested or intentos exceeds cantidadReintento.
                // With cantidadReintento = 2, intentos goes 1, 2, 3, which allows three passes at
                // most.
                do
                {
                    // On a retry pass, idRegistroEnvio takes the previous pass's batch id, and
                    // this is passed to the insert as the batch the new one follows.
                    if (ejecutar)
                    {
                        idRegistroEnvio = idRegistroEnvioActual;
                    }
                    // Re-reads the whole source table on every pass. This table is the source for
                    // inserting the batch's recipient details.
                    dtt = tablas.f_dtt_ejecutarcomando($"select * from {drwEnvioCorreo["tabla"]}");

                    if (drwEnvioCorreo["tabla"].ToString() != "")
                    {
                        // An empty message means the batch was registered.
                        // idRegistroEnvioPorReintento is 0 on the first pass and the first batch
                        // id afterwards.
                        msgRegistroEnvio = cCorreo.f_str_registrarEnvioCorreo(descripcionRegistro,
                                                                    drwEnvioCorreo["tabla"].ToString(),
                                                                    false,
                                                                    Convert.ToInt32(drwEnvioCorreo["id"]),
                                                                    idRegistroEnvioPorReintento,
                                                                    idUsuario,
                                                                    m_str_uid,
                                                                    m_str_eid);
                    }
                    else
                    {
                        msgRegistroEnvio = "Tabla de la regla esta vacia";
                    }

                    // The newest active batch for this rule is taken to be the one just
                    // registered.
                    DataTable dttRegistroEnvio = gen_registroEnvio.f_dttgen_registroEnvios("active = 1 and id_envioCorreo = " + drwEnvioCorreo["id"]?.ToString() + " ", " id DESC  ", " TOP 1 id ", m_str_eid);

                    if (dttRegistroEnvio.Rows.Count > 0 && msgRegistroEnvio == "")
                    {
                        idRegistroEnvioActual = Convert.ToInt32(dttRegistroEnvio.Rows[0]["id"]);

                        // Only the first pass records its batch id as the reference that later
                        // retry registrations point to.
                        if (!ejecutar)
                        {
                            idRegistroEnvioPorReintento = idRegistroEnvioActual;
                        }
                    }

                    if (msgRegistroEnvio == "")
                    {
                        // Details are inserted from the source table, then re-read as idObjeto
                        // (renamed id) and email, so sending uses the stored details, not the raw
                        // table.
                        msgRegistroEnvio = cCorreo.f_str_insertarCorreosRegistroEnvio(dtt, idRegistroEnvioActual, idUsuario, m_str_uid, m_str_eid, idRegistroEnvio);
                        dtt = gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("active = 1 and id_registroEnvio = " + idRegistroEnvioActual.ToString(), "", "idObjeto as id, email", m_str_eid);
                    }

                    if (msgRegistroEnvio == "" && dtt.Rows.Count > 0)
                    {
                        foreach (DataRow drw in dtt.Rows)
                        {
                            // Pauses after every cantidadMensajes sends. With a value of 50, the
                            // wait of tiempo_por_mensajes minutes happens before the 51st, 101st
                            // and later sends, and not before the first.
                            if ((contador % Convert.ToInt32(drwEnvioCorreo["cantidadMensajes"]) == 0) && (contador != 0))
                            {
                                f_esperarEnvioCorreo(Convert.ToInt32(drwEnvioCorreo["tiempo_por_mensajes"]));
                            }
                            contador++;
                            string retornaDestinatario;
                            // An id_reporte other than "0" means a report is generated for this
                            // recipient's id and its path is attached.
                            if (drwEnvioCorreo["id_reporte"].ToString() != "0")
                            {
                                string[] list_archivos = f_str_obtenerRutaReportes(drwEnvioCorreo["rep_reporte_reporte_codigo"].ToString(), drw["id"].ToString());
                                retornaDestinatario = cCorreo.f_strenviarCorreoAlquileres(drwEnvioCorreo, Convert.ToInt32(drw["id"]), "01", idRegistroEnvioActual, null, list_archivos, null, "");
                            }
                            else
                            {

                                retornaDestinatario = cCorreo.f_strenviarCorreoAlquileres(drwEnvioCorreo, Convert.ToInt32(drw["id"]), "01", idRegistroEnvioActual, null, null, null, "");
                            }
                            bool estado, email;
                            // An empty result means sent. A failure also flags the batch through
                            // f_str_actualizarRegistroEnvio, and the email flag records whether
                            // the recipient had an address at all.
                            if (retornaDestinatario == "")
                            {
                                estado = true;
                                email = false;
                            }
                            else
                            {
                                estado = false;
                                msgRegistroEnvio = cCorreo.f_str_actualizarRegistroEnvio(idRegistroEnvioActual, true, idUsuario, m_str_eid);
                                if (string.IsNullOrEmpty(drw["email"].ToString()))
                                {
                                    email = false;
                                    retornaDestinatario += "El destinatario no puede ser null o vacío";
                                }
                                else
                                {
                                    email = true;
                                }
                            }
                            msgRegistroEnvio = cCorreo.f_str_actualizarDetalleRegistroEnvio(Convert.ToInt32(drw["id"]), idRegistroEnvioActual, retornaDestinatario, estado, email, idUsuario, m_str_eid);
                            // Only failure texts add anything, because a success contributes an
                            // empty string.
                            retorna += retornaDestinatario;
                        }
                    }
                    // The batch is reloaded after sending so the retry flag reflects what was
                    // recorded during this pass.
                    gen_registroEnvio registroEnvio = new gen_registroEnvio(idRegistroEnvioActual, idUsuario);
                    if (registroEnvio.a_bol_reintentar)
                    {
                        descripcionRegistro = "Reintento envío masivo";
                        ejecutar = true;
                        intentos++;
                        // The throttling count restarts so the retry pass begins without an
                        // immediate wait.
                        contador = 0;
                    }
                    else
                    {
                        ejecutar = false;
                    }

                } while (ejecutar && intentos <= Convert.ToInt32(drwEnvioCorreo["cantidadReintento"]));


            }
            return retorna;

        }


        /// <summary>
        /// Builds the JSON request {reporte_codigo, campoReporte: [{campo: "id", valor: id}]} and
        /// returns the generated file path as a one-element array for the attachment list.
        /// </summary>
        private string[] f_str_obtenerRutaReportes(string p_str_reporteCodigo, string p_str_id)
        {
            JObject objAuxiliar;
            objAuxiliar = new JObject()
            {
                ["reporte_codigo"] = p_str_reporteCodigo,
                ["campoReporte"] = new JArray() { new JObject() { ["campo"] = "id", ["valor"] = p_str_id } }
            };
            string str_rutaArchivo = a_utilitario.f_str_generarReporte(objAuxiliar.ToString());
            string[] rutaArchivo = new string[] { str_rutaArchivo };

            return rutaArchivo;

        }

        /// <summary>
        /// Waits by checking the clock in a loop until p_int_tiempo minutes have passed. A value of
        /// 0 or less ends on the first check.
        /// </summary>
        private void f_esperarEnvioCorreo(int p_int_tiempo)
        {
            var tiempoInicial = DateTime.Now;
            var esperar = false; var tiempoActual = DateTime.Now;

            while (!esperar)
            {
                tiempoActual = DateTime.Now;
                if (tiempoActual >= tiempoInicial.AddMinutes(p_int_tiempo))
                {
                    esperar = true;
                }
            }

        }
    }
}
