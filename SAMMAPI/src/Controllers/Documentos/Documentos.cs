/*
 * Exposes document operations as JSON-in, JSON-out calls. The create methods parse the request,
 * take the array under a fixed key, and pass each element to a fresh samcore handler. Each handler
 * returns a message and fills a data-layer object by ref, and each element yields one response
 * object built by a_miscelanea. The query methods read DataSets or DataTables from samcore
 * services and shape their rows into nested JSON. Confirmation resolves document references,
 * changes their state, can create a SELVIRO document and records geolocation. Every call uses the
 * user id, eid and uid captured by the constructor.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Linq;
using System.Data.SqlClient;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Web;
using System.IO;
using Newtonsoft.Json.Schema;
using System.ComponentModel.DataAnnotations;
using System.Web.UI;
using System.ServiceModel;
using System.Globalization;
using System.Xml.Serialization;
using System.Xml;
using System.Web.Services;
using System.Resources;
using Controllers.Miscelanea;
using Controllers.Maestros;
using Models.Miscelanea;
using SAMMAPI.Controllers.Clientes;

namespace Controllers.Documentos
{
    /// <summary>
    /// Implements IDocumentos. Instances carry no per-call state beyond the three identity values
    /// and two helpers, so each public method can be called on its own in any order.
    /// </summary>
    public class Documentos : IDocumentos
    {
        #region Propiedades
        /// <summary>
        /// User id given to every samcore factory, data-layer constructor and helper built here.
        /// </summary>
        public int m_int_idUsuario { get; set; }
        /// <summary>
        /// Passed with the user id to factories and inserts; read as given.
        /// </summary>
        public string m_str_eid { get; set; }
        /// <summary>
        /// Passed with the other two identity values; read as given.
        /// </summary>
        public string m_str_uid { get; set; }
        #endregion

        /// <summary>
        /// Builds the uniform per-item response objects and converts DataRows to JObjects; created
        /// once in the constructor and shared by all methods.
        /// </summary>
        private IMiscelaneaWS a_miscelanea;
        /// <summary>
        /// Used only when listing checklist items, to fetch the answer options of option-type
        /// attributes.
        /// </summary>
        private IAtributo a_atributo;
        #region Metodos/Funciones
        /// <summary>
        /// Constructor de la Api para documentos
        /// </summary>
        /// <param name="p_int_idUsuario">id del usuario</param>
        /// <param name="p_str_eid">id de la empresa</param>
        /// <param name="p_str_uid">usuario</param>
        public Documentos(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            // Built from the properties just assigned, so the three assignments above must come
            // first or the helper would get default values.
            a_miscelanea = new MiscelaneaWS(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            a_atributo = new Controllers.Maestros.Atributo(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        /// <summary>
        /// Crear solicitud a partir de una api
        /// </summary>
        /// <returns></returns>
        public string f_str_crearSolicitud(string p_str_request)
        {
            // Both hold only the last element's values; each element's result is already added to
            // the response array inside the loop.
            string m_str_codigoDocCreado = "", m_str_mensaje = "";
            // The request is expected to be an object with a "doc_documento_solicitud" array and
            // an optional top-level "atributos" array.
            JObject m_job_request = JObject.Parse(p_str_request);
            JArray result = new JArray();
            capadatos.samm_datos.doc_documento_solicitud m_doc_documento_solicitud = new capadatos.samm_datos.doc_documento_solicitud(this.m_int_idUsuario);
            // If the key is absent, SelectToken yields null and the ToString call throws, so the
            // caller gets an exception instead of a response object.
            JArray m_arr_doc_documento_solicitud = JArray.Parse(m_job_request.SelectToken("doc_documento_solicitud").ToString());
            JArray m_arr_atributos = null;
            // The top-level "atributos" array serves as a default for every request element that
            // lacks its own.
            if (m_job_request.ContainsKey("atributos"))
                m_arr_atributos = JArray.Parse(m_job_request.SelectToken("atributos").ToString());
            // Shared across iterations and passed by ref, so each handler call replaces it with
            // the row it created; its id, prefix and number are read right after.
            capadatos.samm_datos.doc_documento_solicitud m_obj_tabla = null;
            foreach (JObject m_job_solicitud in m_arr_doc_documento_solicitud)
            {
                // An element's own "atributos" always wins; the shared array is copied in only
                // when the key is missing.
                if (!m_job_solicitud.ContainsKey("atributos") && m_arr_atributos != null)
                    m_job_solicitud["atributos"] = m_arr_atributos;
                // A new handler is obtained for every element, so no handler state carries from
                // one request element to the next.
                samcore.IDocumentoSolicitud m_ids_solicitud = samcore.FabricaDocumentos.obtenerSolicitud(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                m_str_mensaje = m_ids_solicitud.f_str_crearSolicitud(m_job_solicitud, ref m_obj_tabla);
                m_doc_documento_solicitud = new capadatos.samm_datos.doc_documento_solicitud(m_obj_tabla.a_int_id, this.m_int_idUsuario);
                // The client's "documento_codigo" is echoed when the key exists; only an absent
                // key falls back to prefix and number, e.g. prefix "SOL" and number 15 give
                // "SOL-15".
                m_str_codigoDocCreado = m_job_solicitud["documento_codigo"]?.ToString() ??
                        ($"{m_obj_tabla.a_str_prefijo}-{m_obj_tabla.a_int_documento_numero}");
                
                // One response object per element, in input order; the id comes from the row the
                // handler filled.
                result.Add(this.a_miscelanea.f_job_armarRespuesta(m_str_codigoDocCreado, m_str_mensaje, m_obj_tabla.a_int_id));
            }
            // An empty input array returns "[]".
            return result.ToString();
        }

        /// <summary>
        /// Guardar un archivo adjunto. Tabla doc_documento_solicitud
        /// </summary>
        /// <param name="p_strImagen">imagen en base 64</param>
        /// <param name="p_strDescripcion">nombre del archivo</param>
        /// <param name="t_int_id">id de la solicitud </param>
        /// <returns></returns>
        private string fp_str_guardarArchivoAdjuntoAtributo(string p_strImagen, string p_strDescripcion, int t_int_id, int _t_int_id_atributo)
        {
            // Saves a base64 image as a file of a request document and, on success, records its
            // path as a document attribute value.
            string m_str_mensaje = "";
            // ".png" is always appended to the description, e.g. "firma" becomes "firma.png".
            string p_strNombreArchivo = p_strDescripcion + ".png";
            // Folder is the "ubicacionSitioPrincipal" setting plus
            // archivos\doc_documento_solicitud\{id}\, e.g. id 42 ends in
            // ...\doc_documento_solicitud\42\. A missing setting concatenates as an empty string.
            string p_strUbicacionAdjunto = ConfigurationManager.AppSettings["ubicacionSitioPrincipal"] + "\\archivos\\doc_documento_solicitud\\" + t_int_id.ToString() + "\\";
            samcore.IArchivo m_ida_archivo = samcore.FabricaArchivo.f_obj_obtenerArchivo();
            // An empty message means the upload succeeded; any other text is the failure reason
            // and is returned unchanged.
            m_str_mensaje = m_ida_archivo.f_str_cargarArchivo(t_int_id, "doc_documento_solicitud", p_strDescripcion, p_strImagen, p_strNombreArchivo, p_strUbicacionAdjunto, false, this.m_int_idUsuario, this.m_str_uid, this.m_str_eid);
            if (m_str_mensaje == "")
            {
                // Runs only after a successful upload, so no attribute row points at a file that
                // was not written.
                capadatos.samm_datos.doc_documentoAtributo m_doc_documentoAtributo = new capadatos.samm_datos.doc_documentoAtributo(this.m_int_idUsuario);
                m_doc_documentoAtributo.a_int_id_atributo = _t_int_id_atributo;
                m_doc_documentoAtributo.a_int_id_documento = t_int_id;
                // Stores the full path, folder plus file name, as the attribute value.
                m_doc_documentoAtributo.a_str_documentoAtributo = p_strUbicacionAdjunto + p_strNombreArchivo;
                m_doc_documentoAtributo.f_strInsertar(this.m_str_uid, this.m_str_eid);
            }
            // Empty string on success; otherwise the upload message.
            return m_str_mensaje;
        }

        /// <summary>
        /// Crear entrada de un documento. Solo para el tipo documento "Entrada"
        /// </summary>
        /// <returns></returns>
        public string f_str_crearEntrada(string p_str_request)
        {
            // Reset for each element so an element's id is always the one its own handler
            // produced.
            int m_id_documento = 0;
            string m_str_codigoDocCreado = "";
            string m_str_mensaje = "";
            JObject m_job_request = JObject.Parse(p_str_request);
            JArray result = new JArray();

            // Same request shape as the other create methods, under the key
            // "doc_documento_entrada".
            JArray m_arr_doc_documento_entrada = JArray.Parse(m_job_request.SelectToken("doc_documento_entrada").ToString());
            capadatos.samm_datos.doc_documento_entrada m_obj_tabla = null;
            foreach (JObject m_job_entrada in m_arr_doc_documento_entrada)
            {
                m_id_documento = 0;
                // Fresh entry handler per element; it fills m_obj_tabla by ref.
                samcore.IDocumentoEntrable m_ide_entrable = samcore.FabricaDocumentos.obtenerEntrada(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                m_str_mensaje = m_ide_entrable.f_str_crearEntrada(m_job_entrada, ref m_obj_tabla);
                // Read straight from the handler's row, without reloading it from storage.
                m_id_documento = m_obj_tabla.a_int_id;

                // No prefix-number fallback here: an absent "documento_codigo" leaves the response
                // code null.
                m_str_codigoDocCreado = (m_job_entrada.SelectToken("documento_codigo") == null)? null : (m_job_entrada.SelectToken("documento_codigo")).ToString();

                // One response per element, even when the handler's message reports an error.
                result.Add(this.a_miscelanea.f_job_armarRespuesta(m_str_codigoDocCreado, m_str_mensaje, m_id_documento));
            }

            // JSON array string of the per-element responses.
            return result.ToString();
        }

        /// <summary>
        /// Crear Documento-Salida
        /// </summary>
        /// <returns></returns>
        public string f_str_crearSalida(string p_str_request)
        {
            // Reset per element like the other create methods.
            int m_id_documento = 0;
            string m_str_codigoDocCreado = "";
            string m_str_mensaje = "";
            JObject m_job_request = JObject.Parse(p_str_request);
            JArray result = new JArray();

            // Elements are read from "doc_documento_salida"; a missing key throws before any
            // element is processed.
            JArray m_arr_doc_documento_salida = JArray.Parse(m_job_request.SelectToken("doc_documento_salida").ToString());
            capadatos.samm_datos.doc_documento_salida m_obj_tabla = null;
            foreach (JObject m_job_salida in m_arr_doc_documento_salida)
            {
                m_id_documento = 0;
                // A new output-document handler per element.
                samcore.IDocumentoSalida m_idb_salida = samcore.FabricaDocumentos.obtenerDocumentoSalida(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);

                //Lineas para el manejo del servicio
                m_str_mensaje = m_idb_salida.f_str_crearSalida(m_job_salida, ref m_obj_tabla);
                // Id taken from the row filled by the handler call above.
                m_id_documento = m_obj_tabla.a_int_id;

                // Code echoed from the request, or null when the key is absent.
                m_str_codigoDocCreado = (m_job_salida.SelectToken("documento_codigo") == null) ? null : (m_job_salida.SelectToken("documento_codigo")).ToString();

                // The handler's message is passed through as the response text.
                result.Add(this.a_miscelanea.f_job_armarRespuesta(m_str_codigoDocCreado, m_str_mensaje, m_id_documento));
            }

            // One array entry per request element.
            return result.ToString();
        }

        /// <summary>
        /// Crear Documento-Gasto
        /// </summary>
        /// <returns></returns>
        public string f_str_crearGasto(string p_str_request)
        {
            // Reset per element; the value sent back is the id from the handler's row.
            int m_id_documento = 0;
            string m_str_codigoDocCreado = "";
            string m_str_mensaje = "";
            JObject m_job_request = JObject.Parse(p_str_request);
            JArray result = new JArray();

            // Elements are read from "doc_documento_gasto".
            JArray m_arr_doc_documento_gasto = JArray.Parse(m_job_request.SelectToken("doc_documento_gasto").ToString());
            capadatos.samm_datos.doc_documento_gasto m_obj_tabla = null;
            foreach (JObject m_job_gasto in m_arr_doc_documento_gasto)
            {
                m_id_documento = 0;
                // A new expense handler per element.
                samcore.IDocumentoGasto m_ida_gasto = samcore.FabricaDocumentos.obtenerDocumentoGasto(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);

                // The handler fills m_obj_tabla by ref and returns its message.
                m_str_mensaje = m_ida_gasto.f_str_crearGasto(m_job_gasto, ref m_obj_tabla);
                m_id_documento = m_obj_tabla.a_int_id;

                // Code echoed from the request, or null when absent.
                m_str_codigoDocCreado = (m_job_gasto.SelectToken("documento_codigo") == null) ? null : (m_job_gasto.SelectToken("documento_codigo")).ToString();

                // Response built from the code, the handler's message and the created row id.
                result.Add(this.a_miscelanea.f_job_armarRespuesta(m_str_codigoDocCreado, m_str_mensaje, m_id_documento));
            }

            // JSON array of per-element responses.
            return result.ToString();
        }

        /// <summary>
        /// Crear documentoOrdenTrabajo a partir de una api
        /// </summary>
        /// <returns></returns>
        public string f_str_crearOT(string p_str_request)
        {
            // Unlike the other create methods, one work-order handler is reused for every element
            // of the request.
            samcore.IDocumentoOrdenTrabajo m_ida_ot = samcore.FabricaDocumentos.obtenerOrdenTrabajo(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            string m_str_codigoDocCreado, m_str_docOT, m_str_mensaje;
            JObject m_job_request = JObject.Parse(p_str_request);
            JArray result = new JArray();
            // Uses the indexer rather than SelectToken; a missing "doc_documento_ot" key still
            // throws on ToString.
            JArray m_arr_doc_documento_ot = JArray.Parse(m_job_request["doc_documento_ot"].ToString());
            capadatos.samm_datos.doc_documento_ot m_doc_documento_ot = null;
            // Cast<JObject> throws InvalidCastException if any array element is not an object.
            foreach (JObject m_job_doc_documento_ot in m_arr_doc_documento_ot.Cast<JObject>())
            {
                // Fills m_doc_documento_ot by ref and returns a message; the object carries over
                // to the next element as the ref argument.
                m_str_mensaje = m_ida_ot.f_str_crearOT(m_job_doc_documento_ot, ref m_doc_documento_ot);

                // When an id was assigned, the row is rebuilt from that id so prefix and number
                // reflect the stored document; otherwise the handler's object is used as is.
                if (m_doc_documento_ot.a_int_id > 0) m_doc_documento_ot = new capadatos.samm_datos.doc_documento_ot(m_doc_documento_ot.a_int_id, m_int_idUsuario);



                // E.g. prefix "OT" and number 120 give "OT-120".
                m_str_docOT = $"{m_doc_documento_ot.a_str_prefijo}-{m_doc_documento_ot.a_int_documento_numero}";
                // An explicit "documento_codigo" is echoed; only an absent key falls back to the
                // prefix-number string.
                m_str_codigoDocCreado = m_job_doc_documento_ot["documento_codigo"]?.ToString() ?? m_str_docOT;
                // An empty message, or one starting with "ok|" in any case, becomes "ok|" plus the
                // document, e.g. "" or "OK|creado" become "ok|OT-120"; a message such as "error|x"
                // is kept.
                if (string.IsNullOrEmpty(m_str_mensaje) || m_str_mensaje.StartsWith("ok|", StringComparison.CurrentCultureIgnoreCase)) m_str_mensaje = "ok|" + m_str_docOT;
                // The response id is the stored row id, or whatever id the handler left when none
                // was assigned.
                result.Add(this.a_miscelanea.f_job_armarRespuesta(m_str_codigoDocCreado, m_str_mensaje, m_doc_documento_ot.a_int_id));
            }
            return result.ToString();
        }

        /// <summary>
        /// Crear Documento-Orden compra
        /// </summary>
        /// <param name="p_str_request">JSON de la solicitud</param>
        /// <returns></returns>
        public string f_str_crearOrdenCompra(string p_str_request)
        {
            string m_str_codigoDocCreado, m_str_res;
            JObject m_job_request = JObject.Parse(p_str_request);
            JArray result = new JArray();
            // Elements are read from "doc_documento_ordenCompra" through the indexer.
            JArray m_arr_documento = JArray.Parse(m_job_request["doc_documento_ordenCompra"].ToString());

            samcore.IDocumentoOrdenCompra m_ioc_ordenCompra;
            capadatos.samm_datos.doc_documento_ordenCompra m_doc_documento_ordenCompra = null;

            foreach (JObject m_job_documento in m_arr_documento)
            {
                // A new purchase-order handler per element.
                m_ioc_ordenCompra = samcore.FabricaDocumentos.obtenerDocumentoOrdenCompra(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                // Fills m_doc_documento_ordenCompra by ref and returns the message sent back
                // unchanged.
                m_str_res = m_ioc_ordenCompra.f_str_crearOrdenCompra(m_job_documento, ref m_doc_documento_ordenCompra);
                // The row is reloaded by id only when one was assigned, so prefix and number come
                // from the stored document.
                if (m_doc_documento_ordenCompra.a_int_id > 0) m_doc_documento_ordenCompra = new capadatos.samm_datos.doc_documento_ordenCompra(m_doc_documento_ordenCompra.a_int_id, m_int_idUsuario);
                // Explicit "documento_codigo" first, else prefix-number, e.g. "OC-8" for prefix
                // "OC" and number 8.
                m_str_codigoDocCreado = m_job_documento["documento_codigo"]?.ToString() ??
                           ($"{ m_doc_documento_ordenCompra.a_str_prefijo}-{ m_doc_documento_ordenCompra.a_int_documento_numero}");
                // One response per element, in input order.
                result.Add(this.a_miscelanea.f_job_armarRespuesta(m_str_codigoDocCreado, m_str_res, m_doc_documento_ordenCompra.a_int_id));
            }
            return result.ToString();
        }

        /// <summary>
        /// Crear Documento-COT
        /// </summary>
        /// <param name="p_str_request">JSON del documento-COT</param>
        /// <returns></returns>
        public string f_str_crearCOT(string p_str_request)
        {
            // Reset per element; filled from the handler's row.
            int m_id_documento = 0;
            string m_str_codigoDocCreado = "";
            string m_str_mensaje = "";
            JObject m_job_request = JObject.Parse(p_str_request);
            JArray result = new JArray();

            // Elements are read from "doc_documento_cotizacion".
            JArray m_arr_doc_documento_cotizacion = JArray.Parse(m_job_request.SelectToken("doc_documento_cotizacion").ToString());
            capadatos.samm_datos.doc_documento_cotizacion m_obj_tabla = null;
            foreach (JObject m_job_salida in m_arr_doc_documento_cotizacion)
            {
                m_id_documento = 0;
                // Takes its handler from obtenerCotizacion2; reading an existing quotation uses
                // obtenerCotizacion instead.
                samcore.IDocumentoCotizacion m_idb_cotizacion = samcore.FabricaDocumentos.obtenerCotizacion2(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);

                //Lineas para el manejo del servicio
                m_str_mensaje = m_idb_cotizacion.f_str_crearCOT(m_job_salida, ref m_obj_tabla);
                // Id read from the row the handler filled.
                m_id_documento = m_obj_tabla.a_int_id;

                // Code echoed from the request, or null when absent.
                m_str_codigoDocCreado = (m_job_salida.SelectToken("documento_codigo") == null) ? null : (m_job_salida.SelectToken("documento_codigo")).ToString();

                // The handler's message is passed through as the response text.
                result.Add(this.a_miscelanea.f_job_armarRespuesta(m_str_codigoDocCreado, m_str_mensaje, m_id_documento));

            }

            // JSON array of one response per quotation element.
            return result.ToString();
        }

        /// <summary>
        /// Busca los documentos que cumplen con el filtro que viene en el json y devuelve en info a enviar del mismo
        /// </summary>
        /// <param name="p_str_request">JSON</param>
        /// <returns></returns>
        public string f_str_enviarDocumentos(string p_str_request)
        {
            // Expected shape: {"consultar": {"subtipodocumento": ..., "estadotipodocumento":
            // ...}}.
            JObject m_jsonDocumentos = JObject.Parse(p_str_request);
            // Each missing field returns a single "schema|" response object, not an array, with id
            // 0; the checks run in this order and the first missing field wins.
            if (m_jsonDocumentos.SelectToken("consultar") == null) return this.a_miscelanea.f_job_armarRespuesta(null, "schema|No esta el campo principal consultar", 0).ToString();
            JObject filtros = JObject.Parse(m_jsonDocumentos.SelectToken("consultar").ToString());
            if (filtros.SelectToken("subtipodocumento") == null) return this.a_miscelanea.f_job_armarRespuesta(null, "schema|No esta el campo subtipodocumento en consultar", 0).ToString();
            if (filtros.SelectToken("estadotipodocumento") == null) return this.a_miscelanea.f_job_armarRespuesta(null, "schema|No esta el campo estadotipodocumento en consultar", 0).ToString();
            samcore.IDocumentoServicio m_ida_documento = samcore.FabricaDocumentos.obtenerDocumentoServicio(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            // Both filter values are passed as their JSON text, without conversion.
            DataSet m_dts_datosIniciales = m_ida_documento.f_dts_documentosAEnviar(filtros.SelectToken("subtipodocumento").ToString(), filtros.SelectToken("estadotipodocumento").ToString());

            JObject result = new JObject();
            // Zero tables is reported as an error; with at least one, a table named
            // "doc_documento" must exist.
            if (m_dts_datosIniciales.Tables.Count >= 1)
            {
                JArray m_arr_ListDoc_documento = new JArray();
                // Each document row becomes a JObject via the shared row converter.
                foreach (DataRow m_dtr_documento in m_dts_datosIniciales.Tables["doc_documento"].Rows)
                {
                    JArray m_arr_listDoc_itemDocumento = new JArray();
                    JObject m_job_docDocumento = this.a_miscelanea.f_job_dataRowToJObject(m_dtr_documento);

                    // Items are attached only when exactly two tables come back; with one table
                    // the "doc_itemDocumento" key is left out altogether.
                    if (m_dts_datosIniciales.Tables.Count == 2)
                    {
                        // Filters items by the document id, e.g. id 57 gives the filter
                        // "id_documento = 57".
                        DataView m_dtv_itemDocumento = new DataView(m_dts_datosIniciales.Tables["doc_itemDocumento"], $"id_documento = {m_dtr_documento["id"].ToString()}", "", DataViewRowState.CurrentRows);

                        foreach (DataRow m_dtr_doc_itemDocumento in m_dtv_itemDocumento.ToTable().Rows)
                        {
                            m_arr_listDoc_itemDocumento.Add(this.a_miscelanea.f_job_dataRowToJObject(m_dtr_doc_itemDocumento));
                        }
                        m_job_docDocumento.Add("doc_itemDocumento", m_arr_listDoc_itemDocumento);
                    }

                    // Documents keep the order of the "doc_documento" rows.
                    m_arr_ListDoc_documento.Add(m_job_docDocumento);
                }
                // No matching rows gives an "ok|" response saying nothing matched, not an empty
                // array.
                if (m_arr_ListDoc_documento.Count > 0)
                {
                    result.Add("doc_documento", m_arr_ListDoc_documento);
                }
                else
                {
                    result = this.a_miscelanea.f_job_armarRespuesta(null, "ok|No existen documentos que cumplan con los parametros dados", 0);
                }
            }
            else
            {
                result = this.a_miscelanea.f_job_armarRespuesta(null, "error|No se pudieron traer los datos de doc_documento y/o doc_itemDocumento _documentosEnviar", 0);
            }
            // Either {"doc_documento": [...]} or a single response object.
            return result.ToString();
        }

        /// <summary>
        /// Cambiar el estado a ciertos documentos de acuerdo al JSON
        /// </summary>
        /// <param name="p_str_request">JSON</param>
        /// <returns></returns>
        public string f_str_confirmarDocumentos(string p_str_request)
        {
            // Expected shape: {"documentos": [ {codigo_estado, documento_samm or documento_codigo,
            // ...}, ... ]}.
            JObject m_job_request = JObject.Parse(p_str_request);
            // A missing "documentos" key returns one schema response instead of the ok/error
            // lists.
            if (m_job_request.SelectToken("documentos") == null) return this.a_miscelanea.f_job_armarRespuesta(null, "schema|No esta el campo principal documentos", 0).ToString();
            JObject result = new JObject();
            JArray buenosMensajes = new JArray();
            JArray malosMensajes = new JArray();
            // Each element is one independent confirmation; a failure in one does not stop the
            // others.
            JArray documentos = JArray.Parse(m_job_request.SelectToken("documentos").ToString());
            // Recipients table for the state change; stays null when an element has no "email".
            DataTable dtCorreos = null;
            // A separate helper instance, passed only to the geolocation processing.
            Controllers.Miscelanea.IMiscelaneaWS m_Miscelanea = new Controllers.Miscelanea.MiscelaneaWS(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            // Declared once for all elements and filled by ref inside the state change; its value
            // then identifies the state row whose location is recorded.
            int m_int_idEstadoTipoDocumento = 0;

            foreach (JObject confirmacion in documentos)
            {
                // A null m_str_res means nothing has run yet; an empty string means success; any
                // other text is the failure reason.
                string m_str_documentoSamm = null, m_str_res = null, m_str_codigoDocumento = null, m_str_motivoEstado = null, m_str_correos = null;
                string m_str_numeroDoc = "", m_str_prefijoDoc = "", m_str_estado = "";
                // Reset so one element's recipients are never sent with the next element.
                dtCorreos = null;
                // A missing or empty "codigo_estado" sets the failure text, and every later step
                // for this element is skipped.
                if (confirmacion.SelectToken("codigo_estado") == null || confirmacion.SelectToken("codigo_estado").ToString() == "") m_str_res = "Es requerido el campo codigo_estado, debe ser no null/vacio";
                // A JSON null is treated the same as an absent key, leaving the code null.
                if (confirmacion.SelectToken("documento_codigo") != null) if (confirmacion["documento_codigo"].Type.ToString() != "Null") m_str_codigoDocumento = confirmacion.SelectToken("documento_codigo").ToString();
                if (confirmacion.SelectToken("motivoestado_codigo") != null) if (confirmacion["motivoestado_codigo"].Type.ToString() != "Null") m_str_motivoEstado = confirmacion.SelectToken("motivoestado_codigo").ToString();
                if (confirmacion["email"] != null && !string.IsNullOrEmpty(confirmacion["email"].ToString()))
                {
                    m_str_correos = confirmacion.SelectToken("email").ToString();
                    m_str_correos = m_str_correos.Replace(" ", string.Empty);
                    string[] correos = m_str_correos.Split(',');
                    dtCorreos = new DataTable();
                    dtCorreos.Columns.Add("email");

                    foreach (string mail in correos)
                    {
                        dtCorreos.Rows.Add(mail);
                    }
                }


                // Only runs when the required state code was present.
                if (m_str_res == null)
                {
                    // "documento_samm" takes precedence; "documento_codigo" is used to look the
                    // document up only when it is absent or empty.
                    if (confirmacion.SelectToken("documento_samm") != null && confirmacion.SelectToken("documento_samm").ToString() != "")
                    {
                        m_str_documentoSamm = confirmacion.SelectToken("documento_samm").ToString();
                        // Splits the reference into prefix, number and state by ref; an empty
                        // result lets the state change run.
                        m_str_res = new samcore.Miscelanea().f_str_deconstruirDocSAMM(m_str_documentoSamm, ref m_str_prefijoDoc, ref m_str_numeroDoc, ref m_str_estado);
                    }
                    else if (m_str_codigoDocumento != null && m_str_codigoDocumento != "")
                    {
                        samcore.IDocumentoServicio m_ids_docServicio = samcore.FabricaDocumentos.obtenerDocumentoServicio(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                        // An empty result covers both no match and several matches, as the message
                        // below states.
                        m_str_documentoSamm = m_ids_docServicio.f_str_buscarDocumentoXcod(m_str_codigoDocumento);
                        if (m_str_documentoSamm != "")
                        {
                            m_str_res = new samcore.Miscelanea().f_str_deconstruirDocSAMM(m_str_documentoSamm, ref m_str_prefijoDoc, ref m_str_numeroDoc, ref m_str_estado);
                        }
                        else
                        {
                            m_str_res = $"No existe documento con código {m_str_codigoDocumento} o tiene varios documentos asociados, se recomienda llenar el campo documento_samm ";
                        }
                    }
                    // With neither reference given, m_str_res stays null, so the element skips
                    // every step and lands in the error list with a null description.
                    if (m_str_res == "")
                    {
                        samcore.IDocumentoServicio m_ids_docServicio = samcore.FabricaDocumentos.obtenerDocumentoServicio(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                        // Every id, prefix and state passed here comes from
                        // f_str_deconstruirDocSAMM above, so this line runs only after a document
                        // reference was resolved with an empty result. "mensaje" is optional and
                        // passed as null when absent; "codigo_estado" was already required
                        // non-empty at the top of the loop.
                        // m_int_idEstadoTipoDocumento is filled by ref and used later as the id
                        // for the state-change geolocation.
                        m_str_res = m_ids_docServicio.f_str_cambiarEstadoDocumento(m_str_prefijoDoc, m_str_numeroDoc, m_str_estado, confirmacion.SelectToken("mensaje")?.ToString(), confirmacion.SelectToken("codigo_estado").ToString(), m_str_codigoDocumento, m_str_motivoEstado, dtCorreos, ref m_int_idEstadoTipoDocumento);
                        // The SELVIRO document is created only after a successful change to this
                        // exact state code. The comparison is exact and case-sensitive. The
                        // document id is looked up again from prefix, number and state because the
                        // state change hands back only the state row id.
                        if (m_str_res == "" && confirmacion["codigo_estado"].ToString() == "APROBACION COTIZACION CLARO")
                        {
                            IEspeciales m_iesp_especiales = new Especiales(m_int_idUsuario, m_str_eid, m_str_uid);
                            int m_int_id_doc = 0;
                            // The id is filled by ref and starts at 0; the lookup's return value
                            // is not read.
                            m_ids_docServicio.f_str_buscarDocumento(ref m_int_id_doc, m_str_prefijoDoc, m_str_numeroDoc, m_str_estado);
                            m_str_res = m_iesp_especiales.f_str_crearDocumentoSELVIRO(m_int_id_doc);
                        }

                        JToken ubicacionFecha;
                        // Location is recorded only when every earlier step succeeded and
                        // "ubicacionFecha" is present and not JSON null.
                        if (m_str_res == "" && confirmacion.TryGetValue("ubicacionFecha", out ubicacionFecha) && ubicacionFecha != null && ubicacionFecha.Type != JTokenType.Null)
                        {
                            var m_ige_geolocalizacion = samcore.FabricaGeolocalizacion.f_str_obtenerGeolocalizacion(m_str_eid, m_int_idUsuario);
                            // Records the same position twice: against the state row, then against
                            // the user. The element's outcome is the result of the second call.
                            m_str_res = f_str_procesarUbicacion(confirmacion, m_ige_geolocalizacion, m_int_idEstadoTipoDocumento, "doc_documento_estadoTipoDocumento", m_Miscelanea);
                            m_str_res = f_str_procesarUbicacion(confirmacion, m_ige_geolocalizacion, m_int_idUsuario, "seg_usuario", m_Miscelanea);
                        }
                    }
                }
                // Dynamic so Add binds at runtime to JObject.Add with each string converted to a
                // JValue.
                dynamic objMensaje = new JObject();
                objMensaje.Add("documento_samm", m_str_documentoSamm);
                objMensaje.Add("documento_codigo", m_str_codigoDocumento);
                objMensaje.Add("descripcion", m_str_res);

                // Only an exact empty string counts as success; null, from an element with no
                // reference, goes to the errors.
                if (m_str_res == "")
                {
                    buenosMensajes.Add(objMensaje);
                }
                else
                {
                    malosMensajes.Add(objMensaje);
                }

            }

            // The top-level code is always "exitoso"; individual failures are reported only in
            // "confirmaciones_error".
            result.Add("respuesta", (int)enu_tipoRespuestaWS.exitoso);
            result.Add("confirmaciones_ok", buenosMensajes);
            result.Add("confirmaciones_error", malosMensajes);
            return result.ToString();
        }
        /// <summary>
        /// Se consulta los campos que inicializan la vista de crear un documento desde App
        /// </summary>
        /// <param name="p_str_subtipo"></param>
        /// <param name="p_lst_filtrosDinamicos"></param>
        /// <returns></returns>
        public string f_str_consultarCampos(string p_str_subtipo, List<KeyValuePair<string, string>> p_lst_filtrosDinamicos)
        {
            string m_str_res;
            // The subtype must parse as int; otherwise a single schema response is returned.
            if (int.TryParse(p_str_subtipo, out int m_int_subtipo))
            {
                samcore.IDocumentoServicio m_ids_docServicio = samcore.FabricaDocumentos.obtenerDocumentoServicio(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                // Passes the dynamic filters through unchanged and returns the service's JSON as
                // text.
                m_str_res = m_ids_docServicio.f_job_listarCamposXSubtipo(m_int_subtipo, p_lst_filtrosDinamicos).ToString();
            }
            else
            {
                m_str_res = this.a_miscelanea.f_job_armarRespuesta(null, "schema|Es obligatorio el subtipo (debe ser un valor tipo int)", 0).ToString();
            }
            return m_str_res;
        }

        /// <summary>
        /// Se regresa JSON de preguntas de la evaluacion
        /// </summary>
        /// <param name="p_str_subtipo">Id de la evaluacion</param>
        /// <returns></returns>
        public string f_str_consultarEvaluaciones(string p_str_subtipo)
        {
            // Builds evaluations, then their questions, then each question's options, ordered by
            // "orden" at both lower levels.
            string m_str_res = "";
            int m_int_subtipo = -1;
            if (int.TryParse(p_str_subtipo, out m_int_subtipo))
            {
                samcore.IEvaluacion m_idc_evaluacion = samcore.FabricaEvaluacion.f_obtenerEvaluacion(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                // The DataSet must contain the tables "doc_pregunta" and "doc_opcionRespuesta".
                System.Data.DataSet m_ds_informacion = m_idc_evaluacion.f_dts_consultarEvaluacionesXsubtipoDocumento(m_int_subtipo);
                string[] m_str_arr_columnasDistintivas = new string[] { "id_evaluacion","doc_evaluacion_evaluacion", "doc_evaluacion_evaluacion_codigo" };
                // Distinct rows over the three listed columns turn question rows into one row per
                // evaluation.
                System.Data.DataTable m_dtt_evaluaciones = m_ds_informacion.Tables["doc_pregunta"].DefaultView.ToTable(true, m_str_arr_columnasDistintivas);
                // Both views are created once and refiltered on every pass instead of building new
                // views.
                DataView m_dtv_preguntas = new DataView(m_ds_informacion.Tables["doc_pregunta"], "", "", DataViewRowState.CurrentRows);
                DataView m_dtv_opcionRespuesta = new DataView(m_ds_informacion.Tables["doc_opcionRespuesta"], "", "", DataViewRowState.CurrentRows);
                JArray evaluaciones = new JArray();
                foreach (DataRow m_dtr_evaluacion in m_dtt_evaluaciones.Rows)
                {
                    // E.g. evaluation id 7 gives "id_evaluacion = 7"; sorting by "orden" fixes
                    // question order.
                    m_dtv_preguntas.RowFilter = $"{m_str_arr_columnasDistintivas[0]} = {m_dtr_evaluacion[m_str_arr_columnasDistintivas[0]]?.ToString()}";
                    m_dtv_preguntas.Sort = "orden";
                    JArray preguntas = new JArray();
                    foreach (DataRow m_dtr_pregunta in m_dtv_preguntas.ToTable().Rows)
                    {
                        // Option rows of the current question only, e.g. "id_pregunta = 31".
                        m_dtv_opcionRespuesta.RowFilter = $"id_pregunta = {m_dtr_pregunta["id_pregunta"]?.ToString()}";
                        m_dtv_opcionRespuesta.Sort = "orden";
                        JArray opcResp = new JArray();
                        foreach (DataRow m_dtr_opcion in m_dtv_opcionRespuesta.ToTable().Rows)
                        {
                            // Only ids are parsed to int; text, order and value are sent as
                            // strings, and DBNull becomes "".
                            opcResp.Add(new JObject() {
                                { "id", int.Parse(m_dtr_opcion["id_opcionRespuesta"].ToString()) },
                                { "opcionRespuesta", m_dtr_opcion["opcionRespuesta"].ToString() },
                                { "codigo", m_dtr_opcion["opcionRespuesta_codigo"].ToString()},
                                { "orden", m_dtr_opcion["orden"].ToString()},
                                { "valor", m_dtr_opcion["valor"].ToString()}
                            });
                        }
                        // Each question carries its options array under "opcResp".
                        preguntas.Add(new JObject() {
                            { "id", int.Parse(m_dtr_pregunta["id_pregunta"].ToString()) },
                            { "pregunta", m_dtr_pregunta["pregunta"].ToString() },
                            { "codigo", m_dtr_pregunta["pregunta_codigo"].ToString()},
                            { "orden", m_dtr_pregunta["orden"].ToString()},
                            { "valor", m_dtr_pregunta["valor"].ToString()},
                            { "opcResp", opcResp }
                        });
                    }
                    // Evaluation id, name and code come from the distinct row, in column-array
                    // order.
                    evaluaciones.Add(new JObject()
                    {
                        { "id", int.Parse(m_dtr_evaluacion[m_str_arr_columnasDistintivas[0]].ToString()) },
                        { "evaluacion", m_dtr_evaluacion[m_str_arr_columnasDistintivas[1]].ToString() },
                        { "codigo", m_dtr_evaluacion[m_str_arr_columnasDistintivas[2]].ToString()},
                        { "preguntas", preguntas }
                    });
                }
                // The flag telling whether a respondent is required is read from the same
                // evaluation service.
                m_str_res = new JObject() {
                    {"evaluaciones", evaluaciones },
                    {"esRequeridoPersonaEncuestada", m_idc_evaluacion.f_bol_esRequeridoPersonaEncuestada() }
                }.ToString();
            }
            else
            {
                // Same schema response as the field query when the subtype is not an int.
                m_str_res = this.a_miscelanea.f_job_armarRespuesta(null, "schema|Es obligatorio el subtipo (debe ser un valor tipo int)", 0).ToString();
            }
            return m_str_res;
        }

        /// <summary>
        /// Obtener el resultado de un select dado en la configuracion del appCodigo (vistaAppCodigo) para el listado de servicios de app
        /// </summary>
        /// <param name="p_int_idProgramacion">id de la vista</param>
        /// <returns></returns>
        public string f_str_bandejaServicios(int p_int_idProgramacion)
        {
            // Each row of the configured view becomes one JSON object; saved-draft files and
            // work-order fields are added to it.
            samcore.IServicios m_objServicio = samcore.FServicios.getServicios(m_str_eid, m_str_uid, m_int_idUsuario);
            System.Data.DataTable m_dtt_servicios = m_objServicio.bandejaServicios(p_int_idProgramacion);
            JArray jsonServicios = new JArray();
            JObject dato_Servicio = null;
            // Path relative to the site root, with the placeholder replaced by the schedule id
            // plus an optional suffix.
            string _str_archivoRP = "plantillas\\soporte\\autoguardadoapp\\{0}.txt";
            // Needs HttpContext.Current, so this only works inside a web request.
            string _strRutaSitio = System.Web.HttpContext.Current.Server.MapPath("~/");
            bool m_bol_enviarAutosguardado;
            // A missing or unparsable "enviarAutoguardado" setting leaves it false.
            bool.TryParse(ConfigurationManager.AppSettings["enviarAutoguardado"], out m_bol_enviarAutosguardado);

            // Comma list of the rows' id_ot values, e.g. "5,9", used to fetch all related
            // documents in one query.
            string ids = samcore.Miscelanea.f_str_campoToComas(m_dtt_servicios, $"id_ot");
            DataTable dtOT;
            // With no ids the query is skipped and an empty table stands in, so the dictionary
            // below is empty.
            if (!string.IsNullOrWhiteSpace(ids))
                dtOT = capadatos.samm_datos.doc_documento.f_dttdoc_documentos($"id in ({ids})", "id", "id, id_subtipoDocumento, id_estadoTipoDocumento", m_str_eid);
            else
                dtOT = new DataTable();

            // Keys are document ids; ToDictionary throws ArgumentException if the same id appears
            // twice.
            var dicDT = dtOT.AsEnumerable().ToDictionary(row => row.Field<int>("id"), row => row);

            foreach (DataRow fila in m_dtt_servicios.Rows)
            {
                dato_Servicio = new JObject();
                bool m_bolReporteTerminado = false;
                string m_strAutoguardado = "{}";
                string m_strErrorLectura = string.Empty;
                // Bool and Int32 columns keep their JSON types; every other column is sent as its
                // string form.
                foreach (DataColumn columna in m_dtt_servicios.Columns)
                {
                    if (columna.DataType.ToString().ToLower().Contains("bool"))
                        dato_Servicio.Add(columna.ColumnName, (bool)fila[columna.ColumnName]);
                    else if (columna.DataType.ToString().ToLower().Contains("int32"))
                        dato_Servicio.Add(columna.ColumnName, (int)fila[columna.ColumnName]);
                    else
                        dato_Servicio.Add(columna.ColumnName, fila[columna.ColumnName].ToString());
                }
                if (dato_Servicio["id_programacion"] != null)//si no es la vista para traer los items no trae id_programacion
                {
                    // File order: "{id}rp.txt" marks a finished report; else, with the setting on,
                    // "{id}att.txt"; else "{id}.txt". E.g. id 310 tries 310rp.txt first.
                    if (System.IO.File.Exists(_strRutaSitio + string.Format(_str_archivoRP, dato_Servicio["id_programacion"]?.ToString() + "rp")))
                    {
                        m_strAutoguardado = a_miscelanea.f_str_leerArchivo(string.Format(_str_archivoRP, dato_Servicio["id_programacion"]?.ToString() + "rp"), out m_strErrorLectura);
                        // reporteTerminado is true only when the "rp" file was read without error.
                        m_bolReporteTerminado = string.IsNullOrEmpty(m_strErrorLectura);
                    }
                    else if (m_bol_enviarAutosguardado && System.IO.File.Exists(_strRutaSitio + string.Format(_str_archivoRP, dato_Servicio["id_programacion"]?.ToString() + "att")))
                    {
                        m_strAutoguardado = a_miscelanea.f_str_leerArchivo(string.Format(_str_archivoRP, dato_Servicio["id_programacion"]?.ToString() + "att"), out m_strErrorLectura);
                    }
                    else if (m_bol_enviarAutosguardado)
                    {
                        // Existence isn't checked here; a read error lands in m_strErrorLectura.
                        m_strAutoguardado = a_miscelanea.f_str_leerArchivo(string.Format(_str_archivoRP, dato_Servicio["id_programacion"]), out m_strErrorLectura);
                    }

                    dato_Servicio.Add("reporteTerminado", m_bolReporteTerminado);
                    // The "autoguardado" key is added only when the setting is on;
                    // "reporteTerminado" is always added for schedule rows.
                    if (m_bol_enviarAutosguardado)
                    {
                        if (String.IsNullOrEmpty(m_strErrorLectura) && !String.IsNullOrEmpty(m_strAutoguardado))
                        {
                            //validar que el JSON del archivo sea valido para enviarlo en el autoguardado
                            try
                            {
                                // Parsed only to validate; content that is not a JSON object is
                                // sent as an empty string.
                                JObject m_jbjAutosGuardado = JObject.Parse(m_strAutoguardado);
                            }
                            catch (Exception)
                            {
                                m_strAutoguardado = "";
                            }
                        }
                        // Sent as a string, not as a nested JSON object.
                        dato_Servicio.Add("autoguardado", m_strAutoguardado);
                    }
                }
                // Added before the work-order fields; those still appear because the array holds
                // this same object.
                jsonServicios.Add(dato_Servicio);

                DataRow drOT;
                // Every row must have an "id_ot" column for this cast; state and subtype are added
                // only if the view lacks them.
                if (dicDT.TryGetValue((int)fila["id_ot"], out drOT))
                {
                    if (!fila.Table.Columns.Contains("id_estadoTipoDocumento"))
                        dato_Servicio.Add("id_estadoTipoDocumento", (int)drOT["id_estadoTipoDocumento"]);

                    if (!fila.Table.Columns.Contains("id_subtipoDocumento"))
                        dato_Servicio.Add("id_subtipoDocumento", (int)drOT["id_subtipoDocumento"]);
                }
            }
            string m_str_json = jsonServicios.ToString();
            return m_str_json;
        }

        /// <summary>
        /// Obtener el resultado de un select dado en la configuracion del appCodigo (vistaAppCodigo) para el listado de servicios de app
        /// </summary>
        /// <param name="p_int_idOT">id de la orden de trabajo</param>
        /// <returns></returns>
        public string f_str_listaServicio(int p_int_idOT)
        {
            samcore.IServicios m_objServicio = samcore.FServicios.getServicios(m_str_eid, m_str_uid, m_int_idUsuario);
            // Each checklist row becomes a JSON object; option-type rows also get their options.
            System.Data.DataTable m_dtt_lsitaChequeo = m_objServicio.listaChequeo(p_int_idOT);
            JArray jsonServicios = new JArray();
            JObject dato_Servicio = null;

            #region obtencion de opciones respuestas
            // Types 9 and 10 are the option-bearing types; their ids are collected so all options
            // load in one call.
            List<int> idAtributos = m_dtt_lsitaChequeo.AsEnumerable().Where(x => (int)x["tipo"] == 9 || (int)x["tipo"] == 10).Select(x => (int)x["id"]).ToList();
            var dpl_opcionesAtributo = this.a_atributo.f_dpl_obtenerOpcionesAtributo(idAtributos);
            #endregion

            foreach (DataRow fila in m_dtt_lsitaChequeo.Rows)
            {
                dato_Servicio = new JObject();
                // Columns whose type name contains none of Int, Double, String or Boolean, such as
                // DateTime, are left out of the object.
                foreach (DataColumn columna in m_dtt_lsitaChequeo.Columns)
                {
                    string _str_tipo_fila = columna.DataType.ToString();
                    string _str_nombre_fila = columna.ColumnName;
                    if (_str_tipo_fila.Contains("Int"))
                    {
                        dato_Servicio.Add(_str_nombre_fila, (int)fila[_str_nombre_fila]);
                    }
                    if (_str_tipo_fila.Contains("Double"))
                    {
                        dato_Servicio.Add(_str_nombre_fila, (double)fila[_str_nombre_fila]);
                    }
                    if (_str_tipo_fila.Contains("String"))
                    {
                        dato_Servicio.Add(_str_nombre_fila, fila[_str_nombre_fila].ToString());
                    }
                    if (_str_tipo_fila.Contains("Boolean"))
                    {
                        dato_Servicio.Add(_str_nombre_fila, (bool)fila[_str_nombre_fila]);
                    }
                }
                // Same two types as above, compared here through the column's string form.
                if (fila["tipo"].ToString() == "9" || fila["tipo"].ToString() == "10")
                {
                    // Options are picked out of the preloaded set by the row's attribute id.
                    dato_Servicio.Add("opciones",
                        this.a_atributo.f_jar_obtenerOpciones(fila.Field<int>("id"), dpl_opcionesAtributo));
                }

                jsonServicios.Add(dato_Servicio);
            }
            return jsonServicios.ToString();
        }

        /// <summary>
        /// Se regresa JSON general de la cotizacion
        /// </summary>
        /// <param name="p_int_idCot">Id de la cotizacion</param>
        /// <returns></returns>
        public string f_str_obtenerCotizacion(int p_int_idCot)
        {
            JObject result = new JObject();
            // A local helper instance is used instead of the shared field.
            IMiscelaneaWS misc = new MiscelaneaWS(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            List<string> m_lst_camposExcepcion = new List<string>();
            List<string> m_dts_camposHijosExcepcion = new List<string>();
            samcore.IDocumentoCotizable interfazCot = samcore.FabricaDocumentos.obtenerCotizacion(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            // Returns the quotation's API-visible fields as one object.
            JObject auxRes = interfazCot.f_job_obtenerDocumento_CamposMostrarApi(p_int_idCot.ToString());
            // More than one property is taken to mean the quotation exists.
            if (auxRes.Count > 1)
            {
                // The quotation's attribute list is added under "doc_documentoAtributo" before
                // wrapping.
                auxRes.Add("doc_documentoAtributo", JArray.FromObject(interfazCot.f_job_atributosCotizacion(p_int_idCot.ToString()).SelectToken("doc_documentoAtributo")));
                result.Add("doc_documento_cotizacion", auxRes);
            }
            else
            {
                // Not found: a schema response that carries the requested id as its code.
                result = misc.f_job_armarRespuesta(p_int_idCot.ToString(), "schema|No existe la cotizacion", 0);
            }
            return result.ToString();
        }

        /// <summary>
        /// Crear Documento-Alquiler
        /// </summary>
        /// <param name="p_str_request">JSON</param>
        /// <returns></returns>
        public string f_str_crearAlquiler(string p_str_request)
        {
            // Reset per element; set from the handler's row.
            int m_id_documento = 0;
            string m_str_codigoDocCreado = "";
            string m_str_mensaje = "";
            JObject m_job_request = JObject.Parse(p_str_request);
            JArray result = new JArray();

            // Elements are read from "doc_documento_alquiler".
            JArray m_arr_doc_documento_alquiler = JArray.Parse(m_job_request.SelectToken("doc_documento_alquiler").ToString());
            capadatos.samm_datos.doc_documento_alquiler m_obj_tabla = null;
            foreach (JObject m_job_alquiler in m_arr_doc_documento_alquiler)
            {
                m_id_documento = 0;
                // A new rental handler per element.
                samcore.IDocumentoAlquiler m_ida_alquiler = samcore.FabricaDocumentos.obtenerAlquiler(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);

                // The handler fills m_obj_tabla by ref and returns its message.
                m_str_mensaje = m_ida_alquiler.f_str_crearAlquiler(m_job_alquiler, ref m_obj_tabla);
                m_id_documento = m_obj_tabla.a_int_id;

                // Code echoed from the request, or null when absent.
                m_str_codigoDocCreado = (m_job_alquiler.SelectToken("documento_codigo") == null) ? null : (m_job_alquiler.SelectToken("documento_codigo")).ToString();

                // One response per element.
                result.Add(this.a_miscelanea.f_job_armarRespuesta(m_str_codigoDocCreado, m_str_mensaje, m_id_documento));
            }

            // JSON array of the per-element responses.
            return result.ToString();
        }

        /// <summary>
        /// Se regresa lista de equipos de documentos positivos al dia
        /// </summary>
        /// <param name="idOt">id de la orden de trabajo</param>
        /// <returns></returns>
        public string f_str_listarEquipos(int idOt)
        {

            DataTable dtt_resultado;
            string str_resultado = "";
            try
            {
                // Builds the command text with the id, e.g. 88 gives "mob_repuestosSugeridos  88
                // ".
                dtt_resultado = capadatos.samm_datos.tablas.f_dtt_ejecutarcomando(String.Format("mob_repuestosSugeridos  {0} ", idOt));
                // Serializes the table as an indented array of row objects keyed by column name.
                str_resultado = JsonConvert.SerializeObject(dtt_resultado, Newtonsoft.Json.Formatting.Indented);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return str_resultado;
        }

        /// <summary>
        /// Procesa la ubicación a partir de los datos del json de confirmacion de documento 
        /// </summary>
        /// <param name="p_job_documento"></param>
        /// <param name="p_miscelanea"></param>
        /// <returns></returns>
        private string f_str_procesarUbicacion(JObject p_job_documento, samcore.IGeolocalizacion p_geolocalizacion, int p_int_idObjeto, string p_str_tabla, IMiscelaneaWS p_miscelanea)
        {
            // Coordinates are normalised to the current culture's decimal separator before
            // parsing.
            string m_str_sepDecimal = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            string m_str_lat = p_job_documento["latitud"]?.ToString();
            string m_str_long = p_job_documento["longitud"]?.ToString();
            // Swaps the other separator for the current one, e.g. with a "," culture "4.61"
            // becomes "4,61".
            if (!string.IsNullOrEmpty(m_str_lat)) m_str_lat = m_str_lat.Replace(m_str_sepDecimal == "." ? "," : ".", m_str_sepDecimal);
            if (!string.IsNullOrEmpty(m_str_long)) m_str_long = m_str_long.Replace(m_str_sepDecimal == "." ? "," : ".", m_str_sepDecimal);

            // Parsing uses the current culture; a missing or unparsable value gives false.
            bool esLatValido = Double.TryParse(m_str_lat, out double m_dou_lat);
            bool esLongValida = Double.TryParse(m_str_long, out double m_dou_long);

            // Each invalid coordinate is sent as null, not 0.
            double? m_lat_ubicacion = esLatValido ? m_dou_lat : (double?)null, m_long_ubicacion = esLongValida ? m_dou_long : (double?)null;
            // One invalid coordinate marks the whole position "GeolocalizacionInvalida", which is
            // still registered with the error text.
            string m_str_errorUbicacion = esLatValido && esLongValida ? null : "GeolocalizacionInvalida";
            capadatos.samm_datos.geo_ubicacion m_ubicacion = null;
            // The date cast throws if "ubicacionFecha" cannot convert to DateTime; returns the
            // service's message.
            return p_geolocalizacion.f_str_registrarUbicacion(m_lat_ubicacion, m_long_ubicacion, p_str_tabla, p_int_idObjeto, (DateTime)p_job_documento["ubicacionFecha"], out m_ubicacion, m_str_errorUbicacion);
        }

        /// <summary>
        /// Returns the workflows of a document type as a JSON array string.
        /// </summary>
        public string f_str_obtenerFlujosTipoDocumento(string p_str_tipoDocumento)
        {
            string m_str_res;
            // The document type id must parse as int. Otherwise a schema error object is returned
            // (in an array, as the list is) instead of the list of workflows.
            if (int.TryParse(p_str_tipoDocumento, out int m_int_idTipDoc))
            {
                samcore.IDocumentoServicio m_ids_docServicio = samcore.FabricaDocumentos.obtenerDocumentoServicio(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                // The service's array is returned as text.
                m_str_res = m_ids_docServicio.f_jar_obtenerFlujosXTipoDocumento(m_int_idTipDoc).ToString();
            }
            else
            {
                m_str_res = "[" + this.a_miscelanea.f_job_armarRespuesta(null, "schema|Es obligatorio el id_tipoDocumento (debe ser un valor tipo int)", 0).ToString() + "]";
            }
            return m_str_res;
        }
        #endregion
    }
}
