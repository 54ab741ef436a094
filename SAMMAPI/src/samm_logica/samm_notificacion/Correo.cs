/*
 * Sends mails built from gen_envioCorreo rules and records them by run (gen_registroEnvio) and by
 * receiver (gen_detalleRegistroEnvio). A recorded send follows this order:
 * f_str_registrarEnvioCorreo opens the run, f_str_insertarCorreosRegistroEnvio adds receivers,
 * f_strenviarCorreoAlquileres sends, and f_str_actualizarDetalleRegistroEnvio or
 * f_str_actualizarRegistroEnvio store the outcome. The site address set in the constructor fills
 * {sitioWeb} in every body.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using capadatos.samm_datos;
using samcore.Modelos;
using samcore.Notificacion;

namespace samm_logica.samm_notificacion
{
    /// <summary>
    /// Envío de correos por reglas gen_envioCorreo y su registro por corridas (gen_registroEnvio)
    /// y por destinatario (gen_detalleRegistroEnvio). Los métodos devuelven "" o el mensaje de error.
    /// </summary>
    public partial class Correo
    {
        /// <summary>
        /// Replaces {sitioWeb} in the body template before the column placeholders are filled in.
        /// </summary>
        private readonly string m_str_sitioWeb;
        private readonly string m_str_rutaSitio;
        private readonly string m_str_eid;

        /// <summary>
        /// With this constructor, m_str_rutaSitio stays null.
        /// </summary>
        public Correo(string p_str_sitioWeb, string p_str_eid)
        {
            m_str_sitioWeb = p_str_sitioWeb;
            m_str_eid = p_str_eid;
        }

        public Correo(string p_str_sitioWeb, string p_str_rutaSitio, string p_str_eid) : this(p_str_sitioWeb, p_str_eid)
        {
            m_str_rutaSitio = p_str_rutaSitio;
        }

        /// <summary>Abre una corrida de envío de la regla p_int_idEnvioCorreo.</summary>
        public string f_str_registrarEnvioCorreo(string p_str_descripcion, string p_str_tabla, bool p_bol_reintentar, int p_int_idEnvioCorreo, int p_int_idRegistroEnvioOrigen, int p_int_idUsuario, string p_str_uid, string p_str_eid)
        {
            // a_int_id_registroEnvio_origen links a retry run to the run it repeats.
            gen_registroEnvio l_obj_registro = new gen_registroEnvio(p_int_idUsuario)
            {
                a_str_registroEnvio = p_str_descripcion,
                a_str_tabla = p_str_tabla,
                a_bol_reintentar = p_bol_reintentar,
                a_int_id_envioCorreo = p_int_idEnvioCorreo,
                a_int_id_registroEnvio_origen = p_int_idRegistroEnvioOrigen
            };
            return l_obj_registro.f_strInsertar(p_str_uid, p_str_eid);
        }

        /// <summary>
        /// Agrega a la corrida un destinatario por fila (columnas id y email). En un reintento
        /// (p_int_idRegistroEnvioAnterior > 0) solo los que fallaron con dirección en la corrida anterior.
        /// </summary>
        public string f_str_insertarCorreosRegistroEnvio(DataTable p_dtt_destinatarios, int p_int_idRegistroEnvio, int p_int_idUsuario, string p_str_uid, string p_str_eid, int p_int_idRegistroEnvioAnterior)
        {
            // A null set means no filter: every row of the table is added.
            HashSet<string> l_set_pendientes = null;
            if (p_int_idRegistroEnvioAnterior > 0)
            {
                // Holds the ids of the objects whose active rows in the earlier run have
                // reintentar set, as text, so they can be compared with each row's id. Example:
                // earlier rows for objects 5 and 7 with retry set only on 7; only the row with id
                // 7 is added.
                l_set_pendientes = new HashSet<string>(gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("active = 1 and reintentar = 1 and id_registroEnvio = " + p_int_idRegistroEnvioAnterior, "", "idObjeto", p_str_eid)
                    .Rows.Cast<DataRow>().Select(x => x["idObjeto"].ToString()));
            }
            foreach (DataRow l_dtr_destinatario in p_dtt_destinatarios.Rows)
            {
                if (l_set_pendientes != null && !l_set_pendientes.Contains(l_dtr_destinatario["id"].ToString())) continue;
                string l_str_error = new gen_detalleRegistroEnvio(p_int_idUsuario)
                {
                    a_int_id_registroEnvio = p_int_idRegistroEnvio,
                    a_int_idObjeto = Convert.ToInt32(l_dtr_destinatario["id"]),
                    a_str_email = l_dtr_destinatario["email"].ToString()
                }.f_strInsertar(p_str_uid, p_str_eid);
                // Stops at the first failed insert; the rows already inserted stay in place.
                if (l_str_error != "") return l_str_error;
            }
            return "";
        }

        public string f_str_actualizarRegistroEnvio(int p_int_idRegistroEnvio, bool p_bol_reintentar, int p_int_idUsuario, string p_str_eid)
        {
            // Loads the run by id and changes only its retry flag.
            gen_registroEnvio l_obj_registro = new gen_registroEnvio(p_int_idRegistroEnvio, p_int_idUsuario);
            l_obj_registro.a_bol_reintentar = p_bol_reintentar;
            return l_obj_registro.f_strActualizar();
        }

        public string f_str_actualizarDetalleRegistroEnvio(int p_int_idObjeto, int p_int_idRegistroEnvio, string p_str_respuesta, bool p_bol_estado, bool p_bol_reintentar, int p_int_idUsuario, string p_str_eid)
        {
            // Each active row of the object in the run is updated, so when several receivers share
            // one object, all of them get the same answer.
            DataTable l_dtt_detalle = gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("active = 1 and id_registroEnvio = " + p_int_idRegistroEnvio + " and idObjeto = " + p_int_idObjeto, "", "id", p_str_eid);
            string l_str_error = "";
            foreach (DataRow l_dtr_detalle in l_dtt_detalle.Rows)
            {
                gen_detalleRegistroEnvio l_obj_detalle = new gen_detalleRegistroEnvio(Convert.ToInt32(l_dtr_detalle["id"]), p_int_idUsuario);
                l_obj_detalle.a_str_respuesta = p_str_respuesta;
                l_obj_detalle.a_bol_estado = p_bol_estado;
                l_obj_detalle.a_bol_reintentar = p_bol_reintentar;
                // The errors are joined one after another, so the result is "" only when every
                // update returned "".
                l_str_error += l_obj_detalle.f_strActualizar();
            }
            return l_str_error;
        }

        /// <summary>
        /// Envía el correo de la regla para un objeto de su tabla: asunto = envioCorreo, cuerpo =
        /// plantillaAdjunto con {columna} (y {sitioWeb}) reemplazados por la fila del objeto.
        /// Sin receptores, va a la dirección del objeto en la corrida; sin copias, a correoAdicional.
        /// </summary>
        public string f_strenviarCorreoAlquileres(DataRow p_dtr_reglaCorreo, int p_int_idObjeto, string p_str_eid, int p_int_idRegistroEnvio, List<string> p_lst_receptores, string[] p_arr_rutasArchivos, List<string> p_lst_bcc, string p_str_identificadorArchivos)
        {
            try
            {
                string l_str_tabla = p_dtr_reglaCorreo["tabla"].ToString();
                // The object's row is looked up by id in the rule's table. When it is not found,
                // the row is null and the column placeholders stay as they are.
                DataRow l_dtr_objeto = tablas.f_dtt_ejecutarcomando($"select * from {l_str_tabla}").Select("id = " + p_int_idObjeto).FirstOrDefault();
                if (p_lst_receptores == null)
                {
                    // With no receivers given, they come from the addresses stored for the object
                    // in the run; blank addresses are skipped.
                    p_lst_receptores = gen_detalleRegistroEnvio.f_dttgen_detalleRegistroEnvios("active = 1 and id_registroEnvio = " + p_int_idRegistroEnvio + " and idObjeto = " + p_int_idObjeto, "", "email", p_str_eid)
                        .Rows.Cast<DataRow>().Select(x => x["email"].ToString()).Where(x => x != "").ToList();
                }
                if (p_lst_receptores.Count == 0)
                {
                    return "El destinatario no puede ser null o vacío";
                }
                if (p_lst_bcc == null)
                {
                    // correoAdicional is split on ';' or ','. Example: "a@x; b@y" gives "a@x" and
                    // "b@y". An empty list passed in by the caller means no copies.
                    p_lst_bcc = p_dtr_reglaCorreo["correoAdicional"].ToString().Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries).Select(x => x.Trim()).ToList();
                }

                string l_str_cuerpo = p_dtr_reglaCorreo["plantillaAdjunto"].ToString().Replace("{sitioWeb}", m_str_sitioWeb);
                if (l_dtr_objeto != null)
                {
                    foreach (DataColumn l_dtc_columna in l_dtr_objeto.Table.Columns)
                    {
                        // Each {column} takes the value of that column in the object's row.
                        // Example: a column numero holding 12 turns {numero} into "12".
                        l_str_cuerpo = l_str_cuerpo.Replace("{" + l_dtc_columna.ColumnName + "}", l_dtr_objeto[l_dtc_columna].ToString());
                    }
                }

                CorreoModel l_obj_correo = new CorreoModel
                {
                    m_int_idEnvioCorreo = Convert.ToInt32(p_dtr_reglaCorreo["id"]),
                    m_str_asunto = p_dtr_reglaCorreo["envioCorreo"].ToString(),
                    m_str_cuerpo = Miscelanea.f_str_stringToBase64(l_str_cuerpo, Encoding.UTF8),
                    m_str_receptores = p_lst_receptores,
                    m_str_bcc = p_lst_bcc,
                    m_str_identificadorArchivos = p_str_identificadorArchivos,
                    m_str_archivos = (p_arr_rutasArchivos ?? new string[0]).Select(x => new ArchivoCorreoModel
                    {
                        m_str_nombre = Path.GetFileName(x.Replace('\\', '/')),
                        m_str_base64 = Convert.ToBase64String(File.ReadAllBytes(x))
                    }).ToList()
                };

                INotificacion l_obj_notificacion = FabricaNotificacion.obtenerDatosNotificacion(0, p_str_eid, "");
                // The GSuite sender is used only when the rule's row has this column and it is
                // true.
                bool l_bol_esGSuite = p_dtr_reglaCorreo.Table.Columns.Contains("gen_remitenteCorreo_esGSuite") && Convert.ToBoolean(p_dtr_reglaCorreo["gen_remitenteCorreo_esGSuite"]);
                samcore.respuesta l_enu_respuesta = l_bol_esGSuite ? l_obj_notificacion.f_enviarCorreoGSuite(l_obj_correo) : l_obj_notificacion.f_enviarCorreo(l_obj_correo);
                // Any response other than exito gives the same generic message.
                return l_enu_respuesta == samcore.respuesta.exito ? "" : "Error al enviar correo";
            }
            catch (Exception ex)
            {
                // Any exception is returned as its message, and no mail is counted as sent.
                return ex.Message;
            }
        }
    }
}
