/*
 * Services shared by every kind of document: pending documents to send, lookup by code or by
 * prefix and number, change of state by codes, the flows of a type and the fields of a subtype.
 * The change of state runs a fixed chain. It finds the document, resolves the state and the
 * reason, checks the subtype's allowed move, updates the document, writes a history row, runs the
 * move's final procedure, and mails the change. The first non-empty reply in that chain ends it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;
using samcore.Modelos;

namespace samcore
{
    /// <summary>
    /// Lookups, changes of state, export and metadata common to every kind of document. The lookups
    /// and the change of state answer "" when done, otherwise the reason as plain text (the caller
    /// puts it in its reply as it is).
    /// </summary>
    internal partial class DocumentoServicio : Documento, IDocumentoServicio
    {
        public DocumentoServicio(int p_int_idUsuario, string p_str_eid, string p_str_uid) : base(p_int_idUsuario, p_str_eid, p_str_uid) { }

        public DataSet f_dts_documentosAEnviar(string p_str_codSubtipoDocumento, string p_str_codEstadoTipoDocumento)
        {
            DataSet t_dts_documentos = doc_documento.f_dts_documentosEnviar(p_str_codSubtipoDocumento, p_str_codEstadoTipoDocumento, m_str_eid, m_int_idUsuario);
            // Tables are renamed by position, first the documents and then their items. Only as
            // many tables as exist are renamed, so a set with one table gets only doc_documento.
            string[] t_strV_tablas = { "doc_documento", "doc_itemDocumento" };
            for (int i = 0; i < t_dts_documentos.Tables.Count && i < t_strV_tablas.Length; i++)
            {
                t_dts_documentos.Tables[i].TableName = t_strV_tablas[i];
            }
            return t_dts_documentos;
        }

        public string f_str_buscarDocumentoXcod(string p_str_codigo)
        {
            DataTable t_dtt_documentos = f_dts_ejecutar("_buscarDocumentoXcodigo", p("p_documento_codigo", p_str_codigo), p("p_eid", m_str_eid)).Tables[0];
            // Only a single match gives prefijo-numero. Zero or several matches both give "", so
            // here an empty reply means not found.
            if (t_dtt_documentos.Rows.Count != 1) return "";
            return t_dtt_documentos.Rows[0]["prefijo"] + "-" + t_dtt_documentos.Rows[0]["documento_numero"];
        }

        public string f_str_buscarDocumento(ref int p_int_idDocumento, string p_str_prefijo, string p_str_numero, string p_str_estado)
        {
            // The id is cleared first, so on every failure the caller reads 0.
            p_int_idDocumento = 0;
            // The number is checked before any query; "12a" is answered without reaching the
            // database.
            if (!int.TryParse(p_str_numero, out int t_int_numero)) return "El número de documento '" + p_str_numero + "' no es un número entero";
            DataTable t_dtt_documentos = f_dts_ejecutar("_buscarDocumento", p("p_prefijo", p_str_prefijo), p("p_documento_numero", t_int_numero),
                p("p_estado", p_str_estado), p("p_eid", m_str_eid)).Tables[0];
            // The label names the state only when one was asked for. For example, prefix OT,
            // number 15 and state X give "OT-15 en estado X".
            string t_str_documento = p_str_prefijo + "-" + p_str_numero + (string.IsNullOrEmpty(p_str_estado) ? "" : " en estado " + p_str_estado);
            if (t_dtt_documentos.Rows.Count == 0) return "No existe el documento " + t_str_documento;
            // Several matches are refused rather than resolved by taking the first one.
            if (t_dtt_documentos.Rows.Count > 1) return "Hay varios documentos " + t_str_documento;
            p_int_idDocumento = Convert.ToInt32(t_dtt_documentos.Rows[0]["id"]);
            return "";
        }

        public string f_str_cambiarEstadoDocumento(string p_str_prefijo, string p_str_numero, string p_str_estado, string p_str_mensaje, string p_str_codigoEstado, string p_str_codigoDocumento, string p_str_motivoEstado, DataTable p_dtt_correos, ref int p_int_idEstadoTipoDocumento)
        {
            int t_int_idDocumento = 0;
            string t_str_res = f_str_buscarDocumento(ref t_int_idDocumento, p_str_prefijo, p_str_numero, p_str_estado);
            if (t_str_res != "") return t_str_res;
            doc_documento t_doc_documento = new doc_documento(t_int_idDocumento, m_int_idUsuario);

            // The state code is resolved against the document's type and the eid; 0 means that
            // type has no such state.
            int t_int_idEstado = samm_logica.Documento.f_int_estadoDocumento(p_str_codigoEstado, t_doc_documento.a_int_id_tipodocumento(), m_str_eid);
            if (t_int_idEstado == 0) return "No existe el estado " + p_str_codigoEstado + " para el tipo del documento " + p_str_prefijo + "-" + p_str_numero;
            int t_int_idMotivo = 0;
            // The reason is optional. When it is empty, 0 goes to both the document and the
            // history row.
            if (!string.IsNullOrEmpty(p_str_motivoEstado))
            {
                t_int_idMotivo = new ConsultaBD().f_int_buscarValor("motivoestado_codigo", p_str_motivoEstado, "doc_motivoestado");
                if (t_int_idMotivo == 0) return "No existe el motivo de estado " + p_str_motivoEstado;
            }

            // The subtype says which moves are allowed (doc_estadoTipoDocumento_subtipoDocumento).
            DataTable t_dtt_transicion = f_dts_ejecutar("_transicionEstadoDocumento", p("p_id_subtipoDocumento", t_doc_documento.a_int_id_subtipoDocumento),
                p("p_id_estadoActual", t_doc_documento.a_int_id_estadoTipoDocumento), p("p_id_estadoDestino", t_int_idEstado)).Tables[0];
            // Unlike the ref overload, there is no exception here for staying in the current
            // state: without a transition row, the move is always refused.
            if (t_dtt_transicion.Rows.Count == 0) return "El documento " + p_str_prefijo + "-" + p_str_numero + " no puede pasar a " + p_str_codigoEstado + " desde su estado actual";

            // The document is updated before the history row is written. If the history insert
            // then fails, the document keeps its new state and the reply is the insert's message.
            t_doc_documento.a_int_id_estadoTipoDocumento = t_int_idEstado;
            t_doc_documento.a_int_id_motivoestado = t_int_idMotivo;
            t_str_res = t_doc_documento.f_strActualizar();
            if (t_str_res != "") return t_str_res;

            doc_documento_estadoTipoDocumento t_doc_historia = new doc_documento_estadoTipoDocumento(m_int_idUsuario);
            t_doc_historia.a_int_id_documento = t_int_idDocumento;
            t_doc_historia.a_int_id_estadoTipoDocumento = t_int_idEstado;
            t_doc_historia.a_int_id_motivoestado = t_int_idMotivo;
            t_doc_historia.a_str_notas = p_str_mensaje ?? "";
            t_str_res = t_doc_historia.f_strInsertar(m_str_uid, m_str_eid);
            if (t_str_res != "") return t_str_res;
            // The ref argument receives the id of the new history row.
            p_int_idEstadoTipoDocumento = t_doc_historia.a_int_id;

            // The final procedure comes from the same transition row that allowed the move; a
            // blank value means there is none.
            string t_str_final = t_dtt_transicion.Rows[0]["sp_ejecucionFinal"].ToString();
            if (!string.IsNullOrWhiteSpace(t_str_final))
            {
                t_str_res = doc_estadoTipoDocumento_subtipoDocumento.f_str_ejecutarSPFinal(t_str_final, t_int_idDocumento, m_str_eid, m_int_idUsuario);
                // A message from the final procedure ends the chain here, and no mail is sent.
                if (!string.IsNullOrEmpty(t_str_res)) return t_str_res;
            }
            // Once every step is done, the reply is the mail result: "" or a note that only the
            // mail failed.
            return f_str_notificarCambioEstado(p_dtt_correos, p_str_prefijo + "-" + p_str_numero, p_str_codigoEstado, p_str_mensaje);
        }

        /// <summary>Mails the change of state to the addresses of the table; "" when sent or when there is nobody to tell.</summary>
        private string f_str_notificarCambioEstado(DataTable p_dtt_correos, string p_str_documento, string p_str_codigoEstado, string p_str_mensaje)
        {
            // A null table and rows with an empty email both count as nobody to tell; then "" is
            // returned before any message is built.
            List<string> t_lst_receptores = p_dtt_correos == null ? new List<string>()
                : p_dtt_correos.Rows.Cast<DataRow>().Select(r => r["email"].ToString()).Where(c => c != "").ToList();
            if (t_lst_receptores.Count == 0) return "";
            // The body is the Base64 of UTF-8 text. The caller's message is HTML-encoded after a
            // <br/>, so markup characters in it show as text.
            CorreoModel t_obj_correo = new CorreoModel
            {
                m_str_asunto = "Documento " + p_str_documento + ": " + p_str_codigoEstado,
                m_str_cuerpo = samm_logica.Miscelanea.f_str_stringToBase64("El documento " + p_str_documento + " pasó al estado " + p_str_codigoEstado + "." + (string.IsNullOrEmpty(p_str_mensaje) ? "" : "<br/>" + System.Net.WebUtility.HtmlEncode(p_str_mensaje)), System.Text.Encoding.UTF8),
                m_str_receptores = t_lst_receptores,
                m_str_bcc = new List<string>(),
                m_str_archivos = new List<ArchivoCorreoModel>()
            };
            respuesta t_enu_envio;
            // Any exception from building the notifier or from sending is turned into
            // respuesta.error, so a mail problem does not throw out of the change of state.
            try
            {
                t_enu_envio = Notificacion.FabricaNotificacion.obtenerDatosNotificacion(m_int_idUsuario, m_str_eid, m_str_uid).f_enviarCorreo(t_obj_correo);
            }
            catch (Exception)
            {
                t_enu_envio = respuesta.error;
            }
            // Only respuesta.error counts as a failure; every other value counts as sent.
            return t_enu_envio == respuesta.error ? "Se cambió el estado del documento " + p_str_documento + " pero no se pudo enviar el correo" : "";
        }

        public JArray f_jar_obtenerFlujosXTipoDocumento(int p_int_idTipoDocumento)
        {
            // Active flows whose origin subtype belongs to the given type. The type id goes into
            // the filter text as an integer.
            DataTable t_dtt_flujos = doc_flujoDocumento.f_dttdoc_flujoDocumentos(
                "active = 1 and id_subtipoDocumento_origen in (select id from doc_subtipoDocumento where id_tipoDocumento = " + p_int_idTipoDocumento + ")",
                "id", "", m_str_eid);
            // Each row of the flows table becomes one object of the array.
            return JArray.FromObject(t_dtt_flujos);
        }

        public JObject f_job_listarCamposXSubtipo(int p_int_idSubtipo, List<KeyValuePair<string, string>> p_lst_filtrosDinamicos)
        {
            DataTable t_dtt_subtipo = f_dts_ejecutar("reg_doc_subtipoDocumento", p("p_id", p_int_idSubtipo)).Tables[0];
            // A missing subtype is answered with the standard noexist reply before any field
            // query.
            if (t_dtt_subtipo.Rows.Count == 0) return Controllers.Miscelanea.MiscelaneaWS.f_job_definirRespuesta(p_int_idSubtipo.ToString(), "noexist|No existe el subtipo de documento " + p_int_idSubtipo);
            // The caller's filters are copied, with none when null, so the list passed in is not
            // changed.
            List<KeyValuePair<string, string>> t_lst_parametros = new List<KeyValuePair<string, string>>(p_lst_filtrosDinamicos ?? new List<KeyValuePair<string, string>>());
            // Any filter named p_id_subtipoDocumento, with or without @ and in any letter case, is
            // dropped. The subtype therefore always comes from the argument.
            t_lst_parametros.RemoveAll(x => x.Key.TrimStart('@').Equals("p_id_subtipoDocumento", StringComparison.OrdinalIgnoreCase));
            t_lst_parametros.Add(new KeyValuePair<string, string>("@p_id_subtipoDocumento", p_int_idSubtipo.ToString()));
            DataTable t_dtt_campos = tablas.f_dtt_consultaTablaFiltrada("_camposXSubtipoDocumento", t_lst_parametros, m_int_idUsuario, m_str_eid);


            // The options of the list attributes (types 9 and 10), in order.
            List<int> t_lst_listas = t_dtt_campos.Rows.Cast<DataRow>().Where(r => Convert.ToInt32(r["tipo"]) == 9 || Convert.ToInt32(r["tipo"]) == 10)
                .Select(r => Convert.ToInt32(r["id"])).ToList();
            // Options for every list attribute come from one query, active ones only and sorted by
            // orden. With no list attributes the query is skipped and the table stays null; it is
            // read only for ids in that list.
            DataTable t_dtt_opciones = t_lst_listas.Count == 0 ? null
                : new ConsultaBD().f_dtt_datosXtabla("equ_opcionAtributo", "active = 1 and id_atributo in (" + string.Join(",", t_lst_listas) + ")", "id, opcionAtributo, opcionAtributo_codigo, id_atributo", m_str_eid, "orden");
            JArray t_jar_campos = new JArray();
            foreach (DataRow t_dtr_campo in t_dtt_campos.Rows)
            {
                JObject t_job_campo = JObject.FromObject(new
                {
                    id = Convert.ToInt32(t_dtr_campo["id"]),
                    atributo = t_dtr_campo["atributo"].ToString(),
                    codigo = t_dtr_campo["atributo_codigo"].ToString(),
                    tipo = Convert.ToInt32(t_dtr_campo["tipo"]),
                    obligatorio = Convert.ToBoolean(t_dtr_campo["esObligatorio"]),
                    orden = Convert.ToInt32(t_dtr_campo["orden"])
                });
                // Only fields of type 9 or 10 get an opciones array, taken from the shared table
                // by id_atributo. Other fields have no opciones key.
                if (t_lst_listas.Contains(t_job_campo.Value<int>("id")))
                {
                    t_job_campo.Add("opciones", JArray.FromObject(t_dtt_opciones.Rows.Cast<DataRow>()
                        .Where(o => Convert.ToInt32(o["id_atributo"]) == t_job_campo.Value<int>("id"))
                        .Select(o => new { id = Convert.ToInt32(o["id"]), opcion = o["opcionAtributo"].ToString(), codigo = o["opcionAtributo_codigo"].ToString() })));
                }
                t_jar_campos.Add(t_job_campo);
            }
            // The header uses the subtype row read at the start. campos keeps the order in which
            // the field query returned its rows.
            DataRow t_dtr_subtipo = t_dtt_subtipo.Rows[0];
            return new JObject
            {
                { "id_subtipoDocumento", p_int_idSubtipo },
                { "subtipoDocumento", t_dtr_subtipo["subtipoDocumento"].ToString() },
                { "subtipoDocumento_codigo", t_dtr_subtipo["subtipoDocumento_codigo"].ToString() },
                { "id_tipoDocumento", Convert.ToInt32(t_dtr_subtipo["id_tipoDocumento"]) },
                { "campos", t_jar_campos }
            };
        }
    }
}
