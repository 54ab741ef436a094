/*
 * Handles the service-report workflow for a mobile client: it creates a technical report for a
 * work order from a JSON request, stores image attachments and signatures, keeps draft
 * ("autosave") JSON files on disk, and lists, details or signs reports. f_str_crearReporte is the
 * main path; it builds the report through f_str_reporteTiempos and then runs signature, schedule,
 * checklist, meter, equipment-state, expense, pending-part, evaluation, component and e-mail steps
 * in a fixed order. The fields a_int_idOT and a_int_idReporte are set by the public entry methods
 * and read by nearly every private helper, so an entry method must set them before any helper
 * runs. Drafts live under plantillas\soporte\autoguardadoapp as "<name>.txt", "<name>att.txt" for
 * attachments, and "<name>rp.txt" once sent. Most helpers return "" on success or a
 * "prefix|message" string that callers test with StartsWith.
 */
using System;
using System.IO;
using System.Linq;
using System.Linq.Expressions;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Diagnostics;
using System.Text;
using System.Security.Cryptography;
using System.Net.Mail;
using System.Net.Sockets;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Web;
using System.Web.Configuration;
using System.Threading.Tasks;
using capadatos;
using capadatos.samm_datos;
using samcore;
using samm_logica;
using samcore.ReportService;
using samcore.Modelos.Utilitario;
using Newtonsoft.Json.Converters;
using System.Drawing;
using System.Drawing.Imaging;
using Controllers.Miscelanea;
using Models.Miscelanea;

namespace Controllers.Servicio
{
    /// <summary>
    /// Each instance carries one user context (id, eid, uid) plus the current work order and report
    /// ids, so one instance serves one request flow; f_str_cargarArchivoAtributo even feeds saved
    /// drafts back through f_str_actualizarArchivoServicio on the same instance to reuse those ids.
    /// </summary>
    public class Reporte : IReporte
    {
        /// <summary>
        /// Work order id, taken from "id_ot" in f_str_actualizarArchivoServicio or from
        /// programacion.idot in f_str_crearReporte; it is interpolated into most queries and folder
        /// paths below.
        /// </summary>
        private int a_int_idOT;
        /// <summary>
        /// Report id; f_str_actualizarArchivoServicio only overwrites it when the request carries
        /// id_reporte &gt; 0, so a draft with id_reporte 0 reprocessed after f_str_crearReporte has
        /// set it (say to 512) is stored against report 512.
        /// </summary>
        private int a_int_idReporte;
        Controllers.Miscelanea.IMiscelaneaWS m_miscelanea;
        /// <summary>
        /// Shared query helper used by the table lookups in this class; some methods build their
        /// own ConsultaBD instead.
        /// </summary>
        private readonly ConsultaBD a_consultaBD = new ConsultaBD();
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        /// <summary>
        /// The three settings below are read once in the constructor and only used when generating
        /// report files in f_str_consultarPathReporte.
        /// </summary>
        private string m_str_tipoReportServices { get; }
        private string m_str_ubicacionSitioPrincipal { get; }
        private string m_str_urlReportService { get; }
        IDiarioTecnico m_diarioTecnico;

        /// <summary>
        /// Builds the helper objects with the same user context so every downstream call runs as
        /// the same user and tenant identifiers.
        /// </summary>
        public Reporte(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            m_miscelanea = new Controllers.Miscelanea.MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            m_diarioTecnico = FabricaDiarioTecnico.f_obj_obtenerDiario(m_int_idUsuario, m_str_eid, m_str_uid);
            m_str_ubicacionSitioPrincipal = WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
            m_str_urlReportService = WebConfigurationManager.AppSettings["urlReportService"];
            // Trimmed here and trimmed again at comparison time; a missing setting stays null,
            // which selects the web-service branch in f_str_consultarPathReporte.
            m_str_tipoReportServices = WebConfigurationManager.AppSettings["tipoReportServices"]?.Trim();
        }

        //guardar archivos de servicio
        public string f_str_actualizarArchivoServicio(string p_str_request, bool p_bol_esAutoguardado = false)
        {

            /*
             * 
             *{
      "reporteServicioArchivo":
      {
      "id_ot":18379,
	"id_reporte":0,
      "imagen":{'base64': "", 'tipo': "jpeg"},
      "descripcion":""
      }
}   

             * 
             * ****/

            string rta = "";
            // Parses the request, requires the reporteServicioArchivo node, and routes one image:
            // without id_atributo it becomes a general attachment; with an attribute it is saved
            // against that attribute, or, during autosave before any report exists, written as a
            // draft file (or saved immediately for type _11). The final reply is always wrapped by
            // f_job_armarRespuesta together with the saved attribute row id, or 0.
            IMiscelaneaWS miscelaneaWS = new Controllers.Miscelanea.MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            string t_str_carpeta;
            string strNodo = "reporteServicioArchivo";
            string t_str_descripcion = "SinNombre";
            int t_idAtributo = 0;
            // JObject.Parse throws on malformed JSON; nothing in this method catches it, so the
            // exception reaches the caller.
            JObject t_job_request = JObject.Parse(p_str_request);
            if (t_job_request.SelectToken(strNodo) != null)
            {
                // When the node exists but has no "imagen" key, rta stays "" and an empty message
                // is wrapped at the end.
                JObject t_job_reporteInventarioArchivo = JObject.Parse(t_job_request.SelectToken(strNodo).ToString());
                if (t_job_reporteInventarioArchivo.SelectToken("imagen") != null)
                {
                    // Only id_ot and id_reporte are checked for presence; a non-empty "schema|..."
                    // result skips all saving and is returned as is.
                    rta = fp_str_validarCampos(t_job_reporteInventarioArchivo, strNodo);
                    if (rta == "")
                    {
                        // int.Parse throws when id_ot is present but not an integer, since
                        // presence is the only thing validated above.
                        this.a_int_idOT = int.Parse(t_job_reporteInventarioArchivo.SelectToken("id_ot").ToString());
                        // Example: id_reporte 0 with the field already 512 keeps 512; id_reporte
                        // 640 replaces it with 640.
                        this.a_int_idReporte = int.Parse(t_job_reporteInventarioArchivo.SelectToken("id_reporte").ToString()) > 0 ? int.Parse(t_job_reporteInventarioArchivo.SelectToken("id_reporte").ToString()) : this.a_int_idReporte;
                        // Without a non-empty description the file is named and described as
                        // "SinNombre".
                        if (t_job_reporteInventarioArchivo.SelectToken("descripcion") != null && t_job_reporteInventarioArchivo.SelectToken("descripcion").ToString() != "")
                        {
                            t_str_descripcion = t_job_reporteInventarioArchivo.SelectToken("descripcion").ToString();
                        }

                        // The draft folder is the "identificador" when it is not blank, otherwise
                        // "id_programacion"; it is only used in the autosave branch but is
                        // computed for every request, so id_programacion must exist when
                        // identificador is absent.
                        if (string.IsNullOrWhiteSpace(t_job_reporteInventarioArchivo["identificador"]?.ToString()))
                        {
                            t_str_carpeta = t_job_reporteInventarioArchivo["id_programacion"].ToString();
                        }
                        else
                        {
                            t_str_carpeta = t_job_reporteInventarioArchivo["identificador"].ToString();

                        }
                        JObject t_job_imagen = JObject.Parse(t_job_reporteInventarioArchivo.SelectToken("imagen").ToString());
                        if (t_job_imagen.SelectToken("base64") != null && t_job_imagen.SelectToken("base64").ToString() != "")
                        {
                            // Decoding and re-encoding through f_str_limpiarBase64 normalises
                            // orientation and drops metadata before any storage; an invalid base64
                            // string throws FormatException here.
                            string t_str_imagen = f_str_limpiarBase64(t_job_imagen["base64"].ToString());
                            var idAtributo = t_job_reporteInventarioArchivo["id_atributo"];
                            // A missing or empty id_lista becomes 0; otherwise the token is cast
                            // to int, which throws for non-numeric text.
                            int id_lista = t_job_reporteInventarioArchivo["id_lista"] != null && t_job_reporteInventarioArchivo["id_lista"].ToString() != "" ? (int)t_job_reporteInventarioArchivo["id_lista"] : 0; // Verificar si id_lista es nulo o vacío
                            if (string.IsNullOrWhiteSpace(idAtributo?.ToString()))
                            {
                                rta = fp_str_guardarArchivoAdjunto(t_str_imagen, t_str_descripcion);
                            }
                            else
                            {
                                // Draft mode applies only when no report id is known yet and the
                                // caller is an autosave; the single & evaluates both operands but
                                // gives the same result as &&.
                                if (this.a_int_idReporte == 0 & p_bol_esAutoguardado && !string.IsNullOrWhiteSpace(idAtributo?.ToString()))
                                {
                                    // Loads the attribute to learn its type; type _11 is saved
                                    // straight away through the signing path instead of being
                                    // drafted.
                                    cat_atributo atributo = new cat_atributo(int.Parse(idAtributo.ToString()), m_int_idUsuario);
                                    if (atributo.a_int_id_tipoAtributo != (int)enu_tipoatributo._11)
                                    {
                                        if (string.IsNullOrWhiteSpace(t_str_imagen))
                                        {
                                            // An image that decodes to nothing is rejected before
                                            // a draft file is written.
                                            throw new ApplicationException("El campo base64 del archivo no puede estar vacío o nulo.");
                                        }
                                        // Draft name is id_programacion_id_lista_attributeId, e.g.
                                        // 77, 3 and 15 give "77_3_15", so a later save for the
                                        // same attribute and list overwrites the same file;
                                        // f_str_cargarArchivoAtributo later replays every file in
                                        // the folder.
                                        string identificador = t_job_reporteInventarioArchivo["id_programacion"].ToString() + "_" + t_job_reporteInventarioArchivo["id_lista"].ToString() + "_" + atributo.a_int_id.ToString();
                                        // The whole original request is stored, not the cleaned
                                        // image, so the replay repeats cleaning and routing.
                                        rta = f_str_generarAutoguardado(identificador, p_str_request, t_str_carpeta);
                                    }
                                    else {
                                        rta = fp_str_guardarArchivoAtributo(t_str_imagen, atributo.a_int_id, t_str_descripcion, atributo, id_lista);
                                        if (rta.StartsWith("ok|"))
                                        {
                                            // A success reply looks like "ok|<rowId>", and the
                                            // number after the bar is returned to the client as
                                            // the saved attribute row id.
                                            t_idAtributo = int.Parse(rta.Split('|')[1].ToString());
                                        }
                                    }
                                }
                                else
                                {
                                    // Passing null makes fp_str_guardarArchivoAtributo load the
                                    // attribute itself.
                                    rta = fp_str_guardarArchivoAtributo(t_str_imagen, int.Parse(idAtributo.ToString()), t_str_descripcion, null, id_lista);
                                    if (rta.StartsWith("ok|"))
                                    {
                                        t_idAtributo = int.Parse(rta.Split('|')[1].ToString());
                                    }

                                }

                            }
                            // Anything not starting with "ok|" is tagged as an error, e.g. "No hay
                            // archivo" becomes "error|No hay archivo"; a draft save returns "ok|"
                            // and passes through.
                            if (!rta.StartsWith("ok|"))
                            {
                                rta = "error|" + rta;
                            }
                        }
                        else
                        {
                            rta = "schema|imagenRequerida";
                        }
                    }
                }
                else
                {
                    rta = "schema|requeridoNodo: " + strNodo;
                }
            }
            // Every path ends here, so the caller always receives the same response envelope with
            // t_idAtributo (0 unless an attribute row was saved).
            rta = miscelaneaWS.f_job_armarRespuesta(null, rta, t_idAtributo).ToString();
            return rta;
        }

        //guardar autoguardado
        private string f_str_generarAutoguardado(string p_str_nombre, string p_str_contenido, string t_str_carpeta)
        {
            // The draft file name gets ".txt" and both the name and the folder are checked as
            // single path segments, so the file always lands one level below autoguardadoapp.
            string t_str_nombre = f_str_validarNombreAutoguardado(p_str_nombre) + ".txt";
            string t_str_ruta = @"plantillas\soporte\autoguardadoapp\" + f_str_validarNombreAutoguardado(t_str_carpeta);

            IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
            // An empty result from the file helper is treated as success and turned into "ok|";
            // any other text is returned unchanged as the error.
            string t_str_rta = t_obj_funciones.f_str_crearYalamacenarTxt(t_str_nombre, t_str_ruta, p_str_contenido, false);

            if (t_str_rta == string.Empty)
            {

                return "ok|";
            }
            return t_str_rta;
        }

        //el nombre de archivo o carpeta de autoguardado debe ser un único segmento dentro de autoguardadoapp
        private static string f_str_validarNombreAutoguardado(string p_str_nombre)
        {
            // Rejects names with characters invalid in a file name (path separators among them)
            // and names made only of dots; e.g. "77" passes, ".." and "a\b" throw. Null or empty
            // input is returned unchanged.
            if (!string.IsNullOrEmpty(p_str_nombre) && (p_str_nombre.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || p_str_nombre.Trim('.').Length == 0))
            {
                throw new ApplicationException("El identificador de archivo no es válido: " + p_str_nombre);
            }
            return p_str_nombre;
        }

        //validar campos archicos de servicio
        private string fp_str_validarCampos(JObject t_job_reporteInventarioArchivo, string strNodo)
        {
            // Collects both missing-field messages before prefixing once, e.g. both absent gives
            // "schema|No existe el campo id_ot en reporteServicioArchivo;No existe el campo
            // id_reporte en reporteServicioArchivo".
            string rta = "";

            if (t_job_reporteInventarioArchivo.SelectToken("id_ot") == null)
            {
                rta = "No existe el campo id_ot en " + strNodo;
            }
            if (t_job_reporteInventarioArchivo.SelectToken("id_reporte") == null)
            {
                rta = rta + ";No existe el campo id_reporte en " + strNodo;
            }
            if (rta != "")
            {
                rta = "schema|" + rta;
            }
            return rta;

        }

        //guarda archivo adjunto servicio
        private string fp_str_guardarArchivoAdjunto(string p_strImagen, string p_strDescripcion)
        {
            // Stores a general attachment under the table and id chosen by the document subtype,
            // with a unique name built from the description and the current tick count, e.g.
            // "Foto_638..." plus ".png".
            var (t_str_tabla, t_int_idTabla) = this.f_str_obtenerTablaYIDGuardarArchivosReporte();
            string rta;
            string t_str_ArchivoNombre = p_strDescripcion + "_" + DateTime.Now.Ticks + ".png";
            string t_str_ArchivoUbicacion = WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"] + @"\archivos\" + t_str_tabla + @"\" + t_int_idTabla + @"\";
            IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
            // Looks up the schedule rows that join this report and work order before uploading the
            // file.
            DataTable t_dtt_reporte = capadatos.samm_datos.ort_programacion.f_dttort_programaciones("id_reportetecnico=" + this.a_int_idReporte + " and [id_documento.ot]=" + this.a_int_idOT, "", "id", this.m_str_eid);
            if (t_dtt_reporte.Rows.Count >= 0)
            {
                rta = t_obj_funciones.f_str_cargarArchivo(t_int_idTabla, t_str_tabla, p_strDescripcion, p_strImagen, t_str_ArchivoNombre, t_str_ArchivoUbicacion, false, this.m_int_idUsuario, this.m_str_uid, this.m_str_eid);
            }
            else
            {
                rta = "error|reporteNoExiste";
            }
            // The upload helper returns "" on success; the success text embeds "id_reporte:<n>",
            // the pattern f_str_archivosApp later searches for in logged responses.
            if (rta == "")
            {
                rta = "ok|id_ot:" + a_int_idOT + " id_reporte:" + a_int_idReporte;
            }
            return rta;
        }

        //obtiene la tabla y el id donde se guardan los archivos del reporte
        private (string strTabla, int id) f_str_obtenerTablaYIDGuardarArchivosReporte()
        {
            // Reads the work order's subtype setting for app attachments; Rows[0] assumes the work
            // order row exists. The result is the type name used as table/folder and the matching
            // id: the work order for "ot", the report for "reporte" and for any other value.
            DataTable dtt_docOT = a_consultaBD.f_dtt_datosXtabla("doc_documento", $"id = {this.a_int_idOT}", "id, doc_subtipoDocumento_archivosAdjuntosApp archivosAdjuntosApp", this.m_str_eid);
            enu_archivosAdjuntosAPP enumArchivosOpcAPP = (enu_archivosAdjuntosAPP)dtt_docOT.Rows[0]["archivosAdjuntosApp"];
            switch (enumArchivosOpcAPP)
            {
                case enu_archivosAdjuntosAPP.reporte: return (typeof(ort_reporteTecnico).Name, this.a_int_idReporte);
                case enu_archivosAdjuntosAPP.ot: return (typeof(doc_documento_ot).Name, this.a_int_idOT);
                default: return (typeof(ort_reporteTecnico).Name, this.a_int_idReporte);
            }
        }

        //guarda archivo atributo servicio
        private string fp_str_guardarArchivoAtributo(string p_str_imagen, int p_int_idAtributo, string p_str_descripcion, cat_atributo p_obj_atributo, int p_int_idLista)
        {
            // Chooses the save path by attribute type, reusing an attribute already loaded by the
            // caller to avoid a second lookup.
            string t_str_rta = string.Empty;
            cat_atributo atributo = p_obj_atributo;
            if (p_obj_atributo == null)
            {
                atributo = new cat_atributo(p_int_idAtributo, this.m_int_idUsuario);
            }
            // Type _11 goes to the signing path; every other type is stored as a file plus an
            // equipment-attribute row.
            if (atributo.a_int_id_tipoAtributo == (int)enu_tipoatributo._11)
            {
                return this.f_str_guardarArchivoAtributoFirma(p_str_imagen, atributo, p_str_descripcion, p_int_idLista);
            }
            else
            {
                return this.f_str_guardarArchivoAtributoNoFirma(p_str_imagen, atributo, p_str_descripcion, p_int_idLista);
            }
        }

        //guarda todos los archivos atributos servicio menos los de firma
        private string f_str_guardarArchivoAtributoNoFirma(string p_str_imagen, cat_atributo p_obj_atributo, string p_str_descripcion, int p_int_idLista)
        {

            // Uploads the image named after the attribute, then creates or updates the
            // equ_equipoAtributo row that links it to the report, work order and equipment;
            // returns "ok|<rowId>" on success or the upload error text.
            var (t_str_tabla, t_int_idTabla) = this.f_str_obtenerTablaYIDGuardarArchivosReporte();
            string rta;
            int t_int_idTablaInventario = 0;
            int t_int_idreporte = 0;
            DateTime t_dat_fecha = DateTime.Now;
            // Using only the attribute name makes a second upload for the same attribute reuse the
            // same file name.
            string t_str_ArchivoNombre = p_obj_atributo.a_str_atributo + ".png";
            //consulta si ya existe un checklist con el id_reporte
            DataTable t_dtt_inventario = capadatos.samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos(this.a_int_idReporte + "=id_reporteTecnico and id_atributo = " + p_obj_atributo.a_int_id, "", "id", this.m_str_eid);
            if (t_dtt_inventario.Rows.Count > 0)
            {
                t_int_idTablaInventario = int.Parse(t_dtt_inventario.Rows[0]["id"].ToString());
            }

            // Dots in the table name become underscores in the folder name, which keeps the folder
            // a single segment.
            string t_str_ArchivoUbicacion = WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"] + @"\archivos\" + t_str_tabla.Replace('.', '_') + @"\" + t_int_idTabla + @"\";
            IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
            rta = t_obj_funciones.f_str_cargarArchivo(t_int_idTabla, t_str_tabla, p_str_descripcion, p_str_imagen, t_str_ArchivoNombre, t_str_ArchivoUbicacion, false, this.m_int_idUsuario, this.m_str_uid, this.m_str_eid);
            if (rta == "")
            {
                doc_documento_ot t_obj_ot = new doc_documento_ot(this.a_int_idOT, this.m_int_idUsuario);
                // t_dat_fecha is still the current time here, so the year test keeps it.
                t_dat_fecha = t_dat_fecha.Year > 1900 ? t_dat_fecha : DateTime.Now;
                // colocar nuevo objeto
                equ_equipoAtributo inventarioArchivoContenido = new equ_equipoAtributo(this.m_int_idUsuario)
                {
                    a_int_id_documento_ot = t_obj_ot.a_int_id,
                    a_int_id_reporteTecnico = this.a_int_idReporte,
                    a_dat_fecha_ff = t_dat_fecha,
                    a_int_id_equipo = t_obj_ot.a_int_id_equipo,
                    a_int_id = t_int_idTablaInventario,
                    a_str_equipoAtributo = p_obj_atributo.a_str_atributo,
                    a_int_id_atributo = p_obj_atributo.a_int_id,
                    a_int_id_pruebaCheckList = p_int_idLista
                }; if (inventarioArchivoContenido.a_int_id == 0)
                {
                    // A zero id means no existing row for this report and attribute, so a new row
                    // is inserted; otherwise the earlier row is updated with the new date and
                    // list.
                    inventarioArchivoContenido.f_strInsertar(this.m_str_uid, this.m_str_eid, null);
                }
                else
                {
                    inventarioArchivoContenido.f_strActualizar(null);
                }
                // The row id is read back after insert or update to build the "ok|<id>" reply.
                t_int_idreporte = inventarioArchivoContenido.a_int_id;
                rta = "ok|" + t_int_idreporte;
            }
            return rta;

        }

        //guarda archivo atributo servicio con firma
        private string f_str_guardarArchivoAtributoFirma(string p_str_firmaImagen, cat_atributo p_obj_atributo, string p_str_descripcion, int p_int_id_lista)
        {
            // Claims one placeholder signature row (id_atributo 0) for this report and work order,
            // assigns it the attribute and list, then signs it with the decoded image; the "top 1
            // id" query returns at most one row.
            string t_tabla = "appsamm";
            string t_tipoCodificado = "base64";
            //consultar el registro sin referencia al documento_ot
            DataTable t_dtt_inventario = capadatos.samm_datos.equ_equipoAtributo.f_dttequ_equipoAtributos(string.Format("id_reporteTecnico = {0} and [id_documento.ot] = {1} and id_atributo = 0", this.a_int_idReporte, this.a_int_idOT), "", "top 1 id", this.m_str_eid);
            if (t_dtt_inventario.Rows.Count == 1)
            {
                equ_equipoAtributo t_obj_contenidoArchivo = new equ_equipoAtributo(int.Parse(t_dtt_inventario.Rows[0]["id"].ToString()), this.m_int_idUsuario)
                {
                    a_int_id_atributo = p_obj_atributo.a_int_id,
                    a_int_id_pruebaCheckList = p_int_id_lista
                };
                // Updating the attribute id before signing takes this row out of the id_atributo =
                // 0 pool, so the next signature claims a different placeholder.
                t_obj_contenidoArchivo.f_strActualizar(null);
                IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
                IFirmas t_obj_firma = FabricaFirmas.f_obj_obtenerFirma(this.m_str_eid, this.m_int_idUsuario);
                // The image is decoded from base64 and attached under the equ_equipoAtributo table
                // name, dated with the row's own date.
                string t_str_rta = t_obj_firma.f_str_firmarObjeto(t_obj_contenidoArchivo.a_int_id, typeof(equ_equipoAtributo).Name, "", t_obj_funciones.f_bte_decodificarArchivo(p_str_firmaImagen, t_tipoCodificado), false, t_tabla, string.Empty, t_obj_contenidoArchivo.a_dat_fecha_ff);
                if (!t_str_rta.ToLower().StartsWith("ok|"))
                {
                    // Only the text after the first bar of the signing reply is kept, re-prefixed
                    // with "error|".
                    return "error|" + t_str_rta.Split('|')[1].ToString();
                }
                else
                {
                    return t_str_rta;
                }


            }
            else { return "error|No existe un registro disponible en " + typeof(equ_equipoAtributo).Name; }

        }
        public string f_str_crearReporte(string p_str_request)
        {

            // The base path is taken from the runtime here because the e-mail work started later
            // runs on a background task and receives it as a parameter.
            string t_str_rutaBase = Path.Combine(HttpRuntime.AppDomainAppPath);
            string t_str_mensaje = "";
            string identificador = null;
            string t_str_identificadorArchivos;
            int t_int_reporteId = 0;
            // Obtener el objeto reporte del JSON
            JObject reporteJson = JObject.Parse(p_str_request);
            // Optional list of extra report-definition ids whose generated files are added to the
            // e-mail; absent means an empty list.
            List<int> t_lst_reporteCorreo = reporteJson["reporteCorreo"]?.ToObject<List<int>>() ?? new List<int>();
            IMiscelaneaWS miscelaneaWS = new Controllers.Miscelanea.MiscelaneaWS(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            // Both required-field checks write the same variable, so when both are missing only
            // the programacion message is returned.
            if (reporteJson.SelectToken("reporte") == null || reporteJson.SelectToken("reporte").ToString() == "")
            {
                t_str_mensaje = "schema|No existe el campo reporte";
            }
            if (reporteJson.SelectToken("programacion") == null || reporteJson.SelectToken("programacion").ToString() == "")
            {
                t_str_mensaje = "schema|No existe el campo programacion";
            }
            if (t_str_mensaje == "")
            {
                // Encontrar los campos idmob y idot
                JObject job_reporte = JObject.Parse(reporteJson.SelectToken("reporte").ToString());
                JObject job_programacion = JObject.Parse(reporteJson.SelectToken("programacion").ToString());
                if (job_programacion.SelectToken("idot") != null && job_programacion.SelectToken("idot").ToString() != "")
                {
                    // The work order id is taken from the schedule part; without it a_int_idOT
                    // keeps its previous value, normally 0, and the document steps below are
                    // skipped.
                    this.a_int_idOT = int.Parse(job_programacion.SelectToken("idot").ToString());
                }
                // idmob is the schedule (ort_programacion) id the client worked on; it is reused
                // as a file identifier and as the row to mark with the new report id.
                int idmob = (int?)job_reporte["idmob"] ?? 0;


                // Attachment drafts are looked up by the request's identificador when given,
                // validated as a single path segment, otherwise by idmob.
                if (string.IsNullOrWhiteSpace(reporteJson["identificador"]?.ToString()))
                {
                    t_str_identificadorArchivos = idmob.ToString();
                }
                else
                {
                    t_str_identificadorArchivos = f_str_validarNombreAutoguardado(reporteJson["identificador"].ToString());
                }

                #region Buscando programación
                // Duplicate guard: if the schedule row already has a numeric programacion_codigo,
                // a report was already created for it; e.g. schedule 77 with code "512" returns
                // report 512 at once, so repeated submissions do not create a second report.
                DataTable dtt_prgConID = capadatos.samm_datos.ort_programacion.f_dttort_programaciones(
                    $"id='{idmob}' and ISNULL(programacion_codigo,'') <> ''",
                    "id desc",
                    "programacion_codigo",
                    m_str_eid);
                if (dtt_prgConID.Rows.Count > 0)
                {
                    // Intentar convertir el valor a un entero
                    if (int.TryParse(dtt_prgConID.Rows[0]["programacion_codigo"]?.ToString(), out int idRepExistente))
                    {
                        // t_str_mensaje is always empty inside this block, so the fixed
                        // "ok|Reporte ya diligenciado." is the message returned.
                        t_str_mensaje = string.IsNullOrEmpty(t_str_mensaje) ? "ok|Reporte ya diligenciado." : t_str_mensaje;
                        return miscelaneaWS.f_job_armarRespuesta(idmob.ToString(), t_str_mensaje, idRepExistente).ToString();
                    }
                }
                #endregion

                //PROCEDIMIENTO EN CASO DE QUE LA OT EXISTA
                ort_reporteTecnico t_obj_reporteTectico;
                // Creates the report (and its time entries) and hands back the loaded report
                // object; on failure the object stays null and the message starts with "error|".
                t_str_mensaje = this.f_str_reporteTiempos(out t_obj_reporteTectico, job_reporte, job_programacion, reporteJson);

                if (t_obj_reporteTectico != null && t_obj_reporteTectico.a_int_id > 0 && t_str_mensaje.ToLower().StartsWith("ok|"))
                {
                    // Stores the new report id in the field for all later helpers and writes it
                    // into the schedule's code, which is what the duplicate guard above reads on a
                    // repeat call.
                    this.a_int_idReporte = t_obj_reporteTectico.a_int_id;
                    ort_programacion prg_update = new ort_programacion(idmob, m_int_idUsuario);
                    prg_update.a_str_programacion_codigo = a_int_idReporte.ToString();
                    prg_update.f_strActualizar(null);
                    // The signature result replaces the message; any non-empty value from here
                    // blocks the schedule and document steps, which require t_str_mensaje == "".
                    t_str_mensaje = this.f_str_guardarFirma(job_reporte, (JArray)reporteJson["checkList"]);

                    // A missing or empty reporteTerminado counts as finished; bool.Parse throws on
                    // text other than true/false.
                    bool t_bol_reporteFinalizado = true;
                    bool t_bol_cambiaEstado = false;
                    if (job_reporte.SelectToken("reporteTerminado") != null && job_reporte.SelectToken("reporteTerminado").ToString() != "")
                    {
                        t_bol_reporteFinalizado = bool.Parse(job_reporte.SelectToken("reporteTerminado").ToString());
                    }
                    //guarda nueva programacion
                    if (!t_bol_reporteFinalizado && reporteJson.SelectToken("nuevaProgramacion") != null && t_str_mensaje == "")
                    {
                        t_str_mensaje = this.f_str_guardarProgramacion(JObject.Parse(reporteJson.SelectToken("nuevaProgramacion").ToString()));
                    }
                    //guarda documento
                    if (this.a_int_idOT > 0 && t_str_mensaje == "")
                    {
                        //guardar archivos atributos enviados desde el autoguardado
                        if (this.a_int_idReporte > 0)
                        {
                            // Attachment drafts are uploaded first; this result is not checked or
                            // returned.
                            this.f_str_cargarAdjuntosAutoguardado(t_str_identificadorArchivos);
                        }
                        if (reporteJson.SelectToken("checkList") != null && reporteJson.SelectToken("checkList").ToString() != "" && t_str_mensaje == "")
                        {
                            // From here messages are appended, so "info|..." texts from several
                            // steps accumulate; each later step tests only the start of the
                            // string, so only the first message's prefix decides whether the chain
                            // continues.
                            t_str_mensaje += this.f_str_guardarCheckList((JArray)reporteJson["checkList"], t_str_identificadorArchivos);
                        }
                        if (!t_str_mensaje.StartsWith("error"))
                        {
                            // A meter message such as "info|No se detecta valor de horometro" does
                            // not stop the chain because it does not start with "error".
                            t_str_mensaje += this.f_str_registrarHorometro(job_reporte, job_programacion);
                        }
                        if (!t_str_mensaje.StartsWith("error"))
                        {
                            //Guardar el estado del equipo si no es tipo servicio horometro
                            t_str_mensaje += this.f_str_guardarEstadoEquipo(job_reporte, job_programacion);
                        }

                        if (!t_str_mensaje.StartsWith("error") && reporteJson.SelectToken("detalleGasto") != null && reporteJson.SelectToken("detalleGasto").ToString() != "")
                        {
                            // DateTime.Parse here requires programacion.inicio to be present and
                            // parseable whenever detalleGasto is sent.
                            t_str_mensaje += this.f_str_guardarGasto(JArray.Parse(reporteJson.SelectToken("detalleGasto").ToString()), this.a_int_idOT, DateTime.Parse(job_programacion["inicio"].ToString()), t_obj_reporteTectico);
                        }
                        if (!t_str_mensaje.StartsWith("error") )
                        {
                            //Guardar pendientes del documento padre
                            if (!string.IsNullOrWhiteSpace(reporteJson["repuestosPendientes"]?.ToString()))
                            {
                                t_str_mensaje += this.f_str_repuestosPendientes(JArray.Parse(reporteJson["repuestosPendientes"].ToString()));
                            }
                        }
                        if (!t_str_mensaje.StartsWith("error"))
                        {
                            //Guardar entrega del documento padre
                            if (!string.IsNullOrWhiteSpace(reporteJson["repuestosEjecutados"]?.ToString()))
                            {
                                t_str_mensaje += m_diarioTecnico.f_str_entregarElementos(this.a_int_idOT, JArray.Parse(reporteJson["repuestosEjecutados"].ToString()));
                            }
                        }

                        if (!t_str_mensaje.StartsWith("error") && reporteJson.SelectToken("evaluacion") != null && reporteJson.SelectToken("evaluacion").ToString() != "")
                        {
                            IEvaluacion t_obj_evaluacion = FabricaEvaluacion.f_obtenerEvaluacion(m_int_idUsuario, m_str_eid, m_str_uid);
                            t_str_mensaje += t_obj_evaluacion.f_str_guardarEvaluacion(JObject.Parse(reporteJson["evaluacion"].ToString()), this.a_int_idOT, DateTime.Parse(job_programacion["inicio"].ToString()));

                        }

                        if (!t_str_mensaje.StartsWith("error"))
                        {
                            // A non-numeric or missing idComponente skips this step; a positive id
                            // replaces the equipment on the work order.
                            if (int.TryParse(job_reporte["idComponente"]?.ToString(), out int idcomponente))
                            {
                                if (idcomponente > 0)
                                {
                                    t_str_mensaje += f_str_asignarEquipoAOT(idcomponente);
                                }
                            }

                        }

                        if (!t_str_mensaje.StartsWith("error"))
                        {
                            if (!string.IsNullOrEmpty(reporteJson["componente"]?.ToString()))
                            {
                                // Creating a new component also ends by assigning it to the work
                                // order, so it runs after the idComponente step and its assignment
                                // takes the last effect.
                                t_str_mensaje += f_str_crearComponente(JObject.Parse(reporteJson["componente"].ToString()));
                            }
                        }


                        // E-mail and draft marking happen only for a finished report with no error
                        // so far; the single & evaluates both operands.
                        if (!t_str_mensaje.StartsWith("error") & t_bol_reporteFinalizado)
                        {
                            // t_bol_cambiaEstado comes back true only when the e-mail rule itself
                            // changed the document state successfully.
                            t_str_mensaje += f_str_aplicarReglaEnvioCorreo(job_reporte, t_lst_reporteCorreo, t_str_identificadorArchivos, SAMMAPI.Global.g_str_token, t_str_rutaBase, out t_bol_cambiaEstado);

                            //marcar como enviado
                            this.s_marcarAutoguardado(job_reporte.SelectToken("idmob").ToString());
                        }

                        //cambiar estado por código en la tabla:doc_estadoDocumento
                        if (!t_str_mensaje.StartsWith("error") && !t_bol_cambiaEstado)
                        {
                            // Without a state change from the e-mail rule, the work order moves to
                            // the CUR state code.
                            samm_logica.Reporte.s_cambiarEstado(this.a_int_idOT, enu_estadoDocumentoCodigo.CUR.ToString(), this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                        }
                    }
                    //solo acartar si se creo un reporte
                    if (t_obj_reporteTectico != null && t_obj_reporteTectico.a_int_id > 0 && !t_str_mensaje.StartsWith("error"))
                    {
                        t_int_reporteId = t_obj_reporteTectico.a_int_id;

                        identificador = t_obj_reporteTectico.a_str_reporteTecnico_codigo;
                        // A fully successful run that produced no messages reports "ok|".
                        if (t_str_mensaje == "")
                        {
                            t_str_mensaje = "ok|";
                        }
                    }
                    else if (t_obj_reporteTectico != null && t_obj_reporteTectico.a_int_id > 0) { t_int_reporteId = t_obj_reporteTectico.a_int_id; }
                }
            }

            // Every path after the duplicate guard ends with the same response envelope built from
            // identifier, message and report id (0 when no report was created).
            return miscelaneaWS.f_job_armarRespuesta(identificador, t_str_mensaje, t_int_reporteId).ToString();


        }

        private void s_marcarAutoguardado(string p_idProg)
        {
            // Empty or null id does nothing; otherwise the id must be a single path segment.
            if (p_idProg == null || p_idProg == "") return;

            // Example: id 77 maps to "77.txt", renamed to "77rp.txt".
            string archivo = HttpContext.Current.Server.MapPath("~/") + @"plantillas\soporte\autoguardadoapp\" + f_str_validarNombreAutoguardado(p_idProg) + ".txt";

            if (File.Exists(archivo))
            {
                try
                {
                    // Replace swaps ".txt" for "rp.txt"; a move onto an existing destination
                    // throws an IOException, rethrown with this method's name in the message.
                    File.Move(archivo, archivo.Replace(".txt", "rp.txt"));
                }
                catch (Exception e)
                {
                    throw new Exception("s_marcarAutoguardado:" + e.Message);
                }
            }
            else
            {
                // With no draft file, an "rp" file holding "{}" is still written, so a sent report
                // always leaves its marker.
                File.WriteAllText(archivo.Replace(".txt", "rp.txt"), "{}");
            }
        }

        /// <summary>
        /// Missing or non-integer cantidadFirmas gives 0, which later means no signatures are
        /// expected.
        /// </summary>
        private int f_int_cantidadFirmasReporte(JObject p_job_reporte)
        {
            int.TryParse(p_job_reporte["cantidadFirmas"]?.ToString(), out int cantidadFirmas);
            return cantidadFirmas;
        }

        /// <summary>
        /// Applies the first matching e-mail rule for the work order's subtype (code matching the
        /// SQL LIKE pattern '9_%', where '_' matches any single character, with estrategia &gt; 0):
        /// optionally changes the document state, then starts the e-mail on a background task.
        /// Returns the state-change message, "" when no rule or no state change applies.
        /// </summary>
        private string f_str_aplicarReglaEnvioCorreo(JObject p_job_reporte, List<int> p_lst_reporteCorreo, string p_str_identificadorArchivos, string p_str_token, string p_str_rutaBase, out bool p_cambiaEstado)
        {
            string t_str_mensaje = string.Empty;
            doc_documento t_obj_documento = new doc_documento(this.a_int_idOT, this.m_int_idUsuario);
            DataRow t_dtr_reglaCorreo;
            DataTable dtt_gen_envioCorreo = a_consultaBD.f_dtt_datosXtabla("gen_envioCorreo", $"envioCorreo_codigo like '9_%' and estrategia > 0 and id_subtipoDocumento={t_obj_documento.a_int_id_subtipoDocumento}", "", this.m_str_eid);
            p_cambiaEstado = false;
            if (dtt_gen_envioCorreo.Rows.Count > 0)
            {
                t_dtr_reglaCorreo = dtt_gen_envioCorreo.Rows[0];
                if ((int)t_dtr_reglaCorreo["id_estadoTipoDocumento"] > 0)
                {
                    t_str_mensaje = FabricaDocumentos.obtenerDocumentoServicio(m_int_idUsuario, m_str_eid, m_str_uid).f_str_cambiarEstadoDocumento(ref t_obj_documento, (int)t_dtr_reglaCorreo["id_estadoTipoDocumento"], DateTime.Now, false, string.Empty, true);
                    // The out flag is true only when the state change returned "", so the caller
                    // skips its own CUR change only after a successful change here.
                    p_cambiaEstado = t_str_mensaje == "";
                }
                // The task is not awaited, so the request returns before the e-mail is sent; its
                // outcome is only visible in the log file written at the end of
                // f_enviarCorreoReporte.
                _ = Task.Run(async () =>
                {
                    await this.f_enviarCorreoReporte(p_job_reporte, t_dtr_reglaCorreo, t_obj_documento, p_lst_reporteCorreo, p_str_identificadorArchivos, p_str_token, p_str_rutaBase);
                });
            }

            return t_str_mensaje;
        }

        /// <summary>
        /// Generates the report file, optionally archives it, gathers extra report files and sends
        /// them by e-mail; every path, including exceptions, ends by appending a summary to a daily
        /// log file under the base path passed in.
        /// </summary>
        private async Task f_enviarCorreoReporte(JObject p_job_reporte, DataRow p_dtr_reglaCorreo, doc_documento p_obj_documento, List<int> p_lst_reporteCorreo, string p_str_identificadorArchivos, string p_str_token, string p_str_rutaBase)
        {
            bool t_bol_faltanArchivos = true;
            string t_str_pathReporteTecnico = null;
            string t_str_guardarArchivoReporteTecnico = string.Empty;
            string t_str_envioCorreo = string.Empty;
            List<string> t_lst_errorReportesCorreo = new List<string>();
            try
            {
                // A rule with id_reporte 0 skips generation and waiting; the mail is then built
                // only from the extra reports list.
                if ((int)p_dtr_reglaCorreo["id_reporte"] > 0)
                {
                    // Captured once, before waiting, as the fallback "last activity" time used
                    // when no attachment timestamps exist.
                    DateTime t_dat_fechaInicioCalculo = DateTime.Now;

                    // Retardar hasta que se carguen todos los archivos
                    for (int i = 0; i < 3; i++)
                    {
                        var sw = Stopwatch.StartNew(); // <- Cronómetro
                        // Blocks for 30 s, then asks whether signatures or attachments are still
                        // arriving; up to three rounds, so the wait is at most about 90 s before
                        // giving up.
                        t_bol_faltanArchivos = Task.Delay(30000).ContinueWith(_ =>
                        {
                            sw.Stop(); // <- Detener cronómetro
                            // The same 30 s is the quiet window: uploads newer than that mean
                            // files are still arriving.
                            return this.f_bol_faltanArchivosPorSubirAlReporte(p_job_reporte, 30, t_dat_fechaInicioCalculo);
                        }).Result;

                        if (!t_bol_faltanArchivos)
                        {
                            break;
                        }
                    }
                    // With files still missing after the last round, no mail is sent and the log
                    // says "Faltan archivos".
                    if (!t_bol_faltanArchivos)
                    {
                        (bool procesoExitoso, string pathReporteTecnico) = this.f_str_consultarPathReporte((int)p_dtr_reglaCorreo["id_reporte"], p_str_token, p_str_identificadorArchivos);
                        t_str_pathReporteTecnico = pathReporteTecnico;
                        if (procesoExitoso)
                        {
                            // A non-zero adjuntarArchivo on the rule also stores the generated
                            // file as an attachment of the work order or report.
                            if ((int)p_dtr_reglaCorreo["adjuntarArchivo"] != 0)
                            {
                                t_str_guardarArchivoReporteTecnico = this.f_str_guardarArchivoReporte(t_str_pathReporteTecnico, (int)p_dtr_reglaCorreo["id_reporte"]);
                            }
                        }
                        else
                        {
                            t_str_envioCorreo = "Correo no enviado";
                        }
                    }
                    else
                    {
                        t_str_pathReporteTecnico = "Faltan archivos";
                        t_str_envioCorreo = "Correo no enviado";
                    }
                }

                if (string.IsNullOrEmpty(t_str_envioCorreo))
                {
                    List<string> t_lst_reportesCorreo = new List<string>();
                    // The main file is listed when it has a path, or when no extra reports were
                    // requested; with a rule id_reporte of 0 and no extra ids, the entry added is
                    // null.
                    if (!string.IsNullOrEmpty(t_str_pathReporteTecnico) || p_lst_reporteCorreo.Count == 0)
                    {
                        t_lst_reportesCorreo.Add(t_str_pathReporteTecnico);
                    }
                    // Each extra report is generated and, under the same rule flag, archived;
                    // failures do not stop the mail but are listed in the log.
                    foreach (int t_int_id in p_lst_reporteCorreo)
                    {
                        (bool procesoExitoso, string pathReporteTecnico) = this.f_str_consultarPathReporte(t_int_id, p_str_token, p_str_identificadorArchivos);
                        if (procesoExitoso)
                        {
                            t_lst_reportesCorreo.Add(pathReporteTecnico);
                            if ((int)p_dtr_reglaCorreo["adjuntarArchivo"] != 0)
                            {
                                string t_str_guardarArchivoReporteTecnicoAux = this.f_str_guardarArchivoReporte(pathReporteTecnico, t_int_id);
                                // Archive messages are joined with " | ", the first without a
                                // separator.
                                t_str_guardarArchivoReporteTecnico += string.IsNullOrEmpty(t_str_guardarArchivoReporteTecnico) ? t_str_guardarArchivoReporteTecnicoAux : " | " + t_str_guardarArchivoReporteTecnicoAux;
                            }
                        }
                        else
                        {
                            t_lst_errorReportesCorreo.Add($"Reporte {t_int_id}: {pathReporteTecnico}");
                        }
                    }
                    if (!string.IsNullOrWhiteSpace(t_str_pathReporteTecnico))
                    {
                        // The main file's path is swapped in the list for its restored name;
                        // IndexOf replaces only the first matching entry.
                        string nombreArchivoOriginal = FabricaArchivo.f_obj_obtenerArchivo().f_str_restaurarNombreArchivo(t_str_pathReporteTecnico, p_str_identificadorArchivos);
                        // Encuentra el índice de tu ruta completa y reemplázalo
                        int indice = t_lst_reportesCorreo.IndexOf(t_str_pathReporteTecnico);
                        if (indice >= 0)
                        {
                            t_lst_reportesCorreo[indice] = nombreArchivoOriginal;
                        }
                    }
                    t_str_envioCorreo = new samm_logica.samm_notificacion.Correo(WebConfigurationManager.AppSettings["sitioSammWeb"], WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"] + "\\", this.m_str_eid)
                        .f_str_envioCorreoReporteTecnicoAdjunto(p_obj_documento, this.m_str_eid, this.m_str_uid, this.m_int_idUsuario, t_lst_reportesCorreo.ToArray(), null, true, p_str_identificadorArchivos, false);
                }
            }
            catch (Exception e)
            {
                // The full exception text is logged in the "Generar Reporte" field and the mail is
                // recorded as not sent.
                t_str_pathReporteTecnico = e.ToString();
                t_str_envioCorreo = "Correo no enviado";
            }

            // One log file per day, named with the yyyyMMdd pattern, collecting all runs of that
            // day.
            string t_str_ArchivoNombre = DateTime.Now.ToString("yyyyMMdd");
            string fecha_hora = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") + " ==>";
            string t_str_log = "{0}\nid_reporteTecnico: {1}\nGenerar Reporte: {2}\nEnvio Correo: {3}\nGuardar archivo PDF: {4}\nReportes correo no adjuntados: {5}\n";
            // Each entry records the time, report id, generated path or error, mail result,
            // archive result and the failed extra reports joined with " | ".
            t_str_log = string.Format(t_str_log, fecha_hora, this.a_int_idReporte, t_str_pathReporteTecnico, t_str_envioCorreo, t_str_guardarArchivoReporteTecnico, string.Join(" | ", t_lst_errorReportesCorreo));
            IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
            t_obj_funciones.f_str_crearYalamacenarTxt(t_str_ArchivoNombre + ".txt", p_str_rutaBase + @"plantillas\logs\f_enviarCorreoReporte", t_str_log,true);
        }

        /// <summary>
        /// Returns true while signatures or checklist attachments still seem to be arriving for the
        /// report, so the caller keeps waiting; false once all expected signatures are filled and
        /// nothing was uploaded in the last p_int_segundosEsperar seconds.
        /// </summary>
        private bool f_bol_faltanArchivosPorSubirAlReporte(JObject p_job_reporte, int p_int_segundosEsperar, DateTime p_dat_fechaInicioCalculo)
        {
            int cantidadFirmas = f_int_cantidadFirmasReporte(p_job_reporte);
            // Loads this report's attribute rows of types _07 and _11, ordered by id, with their
            // modification dates.
            DataTable dtt_inventario = a_consultaBD.f_dtt_datosXtabla("equ_equipoAtributo", $"id_reporteTecnico = {a_int_idReporte} and [id_documento.ot] = {a_int_idOT} and cat_atributo_id_tipoAtributo in ({(int)enu_tipoatributo._07}, {(int)enu_tipoatributo._11})", "id, id_atributo, cat_atributo_id_tipoAtributo id_tipoAtributo, fechaModificacion", this.m_str_eid, "id");
            // No expected signatures and no filled _07 rows means there is nothing to wait for.
            if (cantidadFirmas == 0 && dtt_inventario.Select($"id_tipoAtributo = {(int)enu_tipoatributo._07} and id_atributo > 0").Length == 0)
            {
                return false;
            }

            // Treats a missing date as the start time and an unparsable one as DateTime.MinValue,
            // which counts as outside the window; e.g. a last upload 45 s ago with a 30 s window
            // returns true, so waiting may stop.
            bool f_bol_noEstaDentroDeRangoDeTiempo(object p_obj_fechaUltimoArchivoSubido)
            {
                DateTime.TryParse((p_obj_fechaUltimoArchivoSubido ?? p_dat_fechaInicioCalculo).ToString(), out DateTime t_dat_fechaModificacion);
                return (DateTime.Now - t_dat_fechaModificacion).TotalSeconds > p_int_segundosEsperar;
            }

            // Example: cantidadFirmas 2 with one filled _11 row gives 1 ≠ 2, so the method returns
            // true and the caller waits another round.
            if (cantidadFirmas == 0 || dtt_inventario.Select($"id_tipoAtributo = {(int)enu_tipoatributo._11} and id_atributo > 0").Length == cantidadFirmas)
            {
                DataRow[] dtr_checkListAdjuntos = dtt_inventario.Select($"id_tipoAtributo = {(int)enu_tipoatributo._07}");
                // The highest-id _07 row gives the last checklist upload time.
                if (f_bol_noEstaDentroDeRangoDeTiempo(dtr_checkListAdjuntos?.LastOrDefault()?["fechaModificacion"]))
                {
                    // Fetches at most one work-order file uploaded within the window; any row
                    // found is recent by construction, so only an empty result can let the check
                    // below pass.
                    DataTable dtt_adjuntos = a_consultaBD.f_dtt_datosXtabla("gen_archivo", $"idObjeto = '{a_int_idOT}' and tabla = '{typeof(doc_documento_ot).Name}' and fechaModificacion >= dateadd(second, -{p_int_segundosEsperar}, getdate())", "top 1 id, fechaModificacion", this.m_str_eid, "id desc");
                    DataRow[] dtr_imagenAdjuntas = dtt_adjuntos.Select();
                    // With no recent file the start time is tested instead, and after the caller's
                    // 30 s delay it is normally old enough, so the method returns false.
                    if (f_bol_noEstaDentroDeRangoDeTiempo(dtr_imagenAdjuntas?.FirstOrDefault()?["fechaModificacion"]))
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Copies a generated report file into the archive folder of the table named by the report
        /// definition, then registers it as a stored file; returns a message rather than throwing
        /// for unknown definitions or tables.
        /// </summary>
        private string f_str_guardarArchivoReporte(string p_str_rutaArchivo, int p_int_idRepReporte)
        {
            IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
            DataTable dtt_reporte = a_consultaBD.f_dtt_datosXtabla("rep_campoReporte", $"id_reporte = {p_int_idRepReporte}", "id, tabla", this.m_str_eid);
            if (dtt_reporte.Rows.Count == 0)
            {
                return "No hay campo reporte";
            }
            // Only the first rep_campoReporte row of the definition decides where the file goes.
            string t_str_tabla = dtt_reporte.Rows[0]["tabla"].ToString();
            bool t_bol_tablaValida = false;
            switch (t_str_tabla)
            {
                case nameof(doc_documento):
                    // Example: tabla doc_documento with work order 18379 becomes
                    // "doc_documento_ot\18379"; tabla ort_reporteTecnico uses the report id
                    // instead.
                    t_str_tabla = $@"{typeof(doc_documento_ot).Name}\{this.a_int_idOT}";
                    t_bol_tablaValida = true;
                    break;
                case nameof(ort_reporteTecnico):
                    t_str_tabla = $@"{t_str_tabla}\{this.a_int_idReporte}";
                    t_bol_tablaValida = true;
                    break;
            }
            if (!t_bol_tablaValida)
            {
                // Any other table name is refused; the name is still the raw value read from the
                // definition.
                return "Tabla no permitida para guardar: " + t_str_tabla;
            }

            // Guardar archivo
            string t_str_carpeta = Path.Combine(WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"], "archivos", t_str_tabla);
            // Path.Combine with a single element returns it unchanged; on a failed copy the out
            // text is returned as the result.
            bool isCopy = FabricaArchivo.f_obj_obtenerArchivo().f_bol_copiarArchivo(Path.Combine(new string[] { p_str_rutaArchivo }), t_str_carpeta, out string t_str_guardarArchivoReporteTecnico);
            if (isCopy)
            {
                // The stored path is the folder plus the source file's last path segment.
                t_str_carpeta = $@"{t_str_carpeta}\{p_str_rutaArchivo.Split('\\').Last()}";
                // The table name and id are split back out of the combined folder, e.g.
                // "doc_documento_ot\18379" gives "doc_documento_ot" and 18379.
                t_str_guardarArchivoReporteTecnico = t_obj_funciones.f_str_guardarArchivo(t_str_carpeta, t_str_tabla.Split('\\')[0], int.Parse(t_str_tabla.Split('\\')[1]), string.Empty, m_int_idUsuario, this.m_str_eid);
            }
            return t_str_guardarArchivoReporteTecnico;
        }

        /// <summary>
        /// Produces a report file for one definition id and the current work order through one of
        /// two back ends chosen by configuration, then isolates it under the files identifier; any
        /// exception becomes (false, message) instead of propagating.
        /// </summary>
        private (bool procesoExitoso, string pathReporteTecnico) f_str_consultarPathReporte(int p_int_id, string p_str_token, string p_str_identificadorArchivos)
        {
            try
            {
                string t_str_pathReporteTecnico;
                // The setting must equal the numeric value of the ReportService member, e.g. "1"
                // if that member is 1; anything else, including a missing setting, uses the
                // web-service call.
                if (this.m_str_tipoReportServices?.Trim() == ((int)enu_tipoIntegracionReporteServices.ReportService).ToString())
                {
                    IReportService t_obj_reportServices = FabricaReportService.obtenerDatosReportService(m_int_idUsuario, m_str_eid, m_str_uid, p_str_token, this.m_str_ubicacionSitioPrincipal, this.m_str_urlReportService);
                    ArchivoBaseModel archivo = t_obj_reportServices.f_obj_generarReporte(p_int_id, this.a_int_idOT);
                    t_str_pathReporteTecnico = archivo.Ubicacion;
                }
                else
                {
                    SAMMAPI.SAMM_info.info_sammWeb t_obj_reportesSamm = new SAMMAPI.SAMM_info.info_sammWeb();

                    // The base URL is concatenated directly with "servicios/cli/...", so the
                    // configured value must end with a slash.
                    string url = (WebConfigurationManager.AppSettings["urlSAMMReportes"] ?? WebConfigurationManager.AppSettings["sitioSammWeb"]) + "servicios/cli/info_sammWeb.asmx";

                    t_obj_reportesSamm.Url = url;
                    t_str_pathReporteTecnico = t_obj_reportesSamm.f_str_pathReporteDocumento(this.a_int_idOT, p_int_id, m_str_eid);
                }
                // The returned path is the isolated file's path, which f_enviarCorreoReporte later
                // maps back with f_str_restaurarNombreArchivo.
                string newStr = FabricaArchivo.f_obj_obtenerArchivo().f_str_aislarArchivo(t_str_pathReporteTecnico, p_str_identificadorArchivos);
                return (true, newStr);
            }
            catch (Exception e)
            {
                return (false, e.Message);
            }
        }

        /// <summary>
        /// Creates a sub-equipment under the work order's equipment, adds its attributes, fills
        /// serial and code, then makes it the work order's equipment; returns the first non-empty
        /// error, or "" when the work order has no equipment.
        /// </summary>
        private string f_str_crearComponente(JObject p_job_componente)
        {
            doc_documento_ot t_docOt = new doc_documento_ot(this.a_int_idOT, m_int_idUsuario);
            if (t_docOt.a_int_id_equipo > 0)
            {
                equ_equipo t_equEquipo = new equ_equipo(t_docOt.a_int_id_equipo, this.m_int_idUsuario)
                {
                    a_int_id = 0,
                    a_int_id_catalogo_equipo = (int)p_job_componente["id_catalogo_equipo"],
                    a_int_id_equipo = t_docOt.a_int_id_equipo,
                    a_int_id_sistema = t_docOt.a_int_id_sistema
                };
                // The insert must come first because attributes, serial and code all need the new
                // equipment id.
                string result = t_equEquipo.f_strInsertar(this.m_str_uid, this.m_str_eid, null);
                if (!string.IsNullOrEmpty(result))
                {
                    return result;
                }

                result = f_str_crearAtributosEquipo(t_equEquipo.a_int_id, JArray.Parse(p_job_componente["atributos"].ToString()));
                if (!string.IsNullOrEmpty(result))
                {
                    return result;
                }

                // Serial and code are computed from the new id and saved in a second update.
                t_equEquipo.a_str_equipo_serial = equ_equipo.f_str_CMMSerial(t_equEquipo.a_int_id, this.m_int_idUsuario);
                t_equEquipo.a_str_equipo = samm_logica.Equipo.f_str_CMM(t_equEquipo.a_int_id.ToString(), "sel_equ_CMM_general");
                result = t_equEquipo.f_strActualizar(null);
                if (!string.IsNullOrEmpty(result))
                {
                    return result;
                }
                // Passing the already loaded work order avoids loading it again inside
                // f_str_asignarEquipoAOT.
                return f_str_asignarEquipoAOT(t_equEquipo.a_int_id, t_docOt);
            }
            return string.Empty;
        }

        /// <summary>
        /// Sets the equipment on the work order and saves it, loading the work order when none is
        /// passed; returns the update's message, "" on success.
        /// </summary>
        private string f_str_asignarEquipoAOT(int p_int_idEquipo, doc_documento_ot p_obj_ot = null)
        {
            if (p_obj_ot == null)
                p_obj_ot = new doc_documento_ot(this.a_int_idOT, this.m_int_idUsuario);

            p_obj_ot.a_int_id_equipo = p_int_idEquipo;

            return p_obj_ot.f_strActualizar(null);
        }

        /// <summary>
        /// Inserts one equ_equipoAtributo row per attribute, or one per selected option, for a new
        /// equipment; all messages are concatenated without separators, so "" means every row was
        /// inserted.
        /// </summary>
        private string f_str_crearAtributosEquipo(int p_int_idEquipo, JArray p_jar_atributos)
        {
            StringBuilder result = new StringBuilder();
            foreach (JObject t_job_objeto in p_jar_atributos)
            {
                int idAtributo;
                // An id that is missing or not an integer leaves idAtributo at 0 and falls back to
                // a lookup by attribute code.
                if (!int.TryParse(t_job_objeto["id"]?.ToString(), out idAtributo) &&
                    idAtributo == 0)
                {
                    if (!string.IsNullOrEmpty(t_job_objeto["atributo"]?.ToString()))
                    {
                        // The lookup result is tested below: 0 reports "no encontrado" and a
                        // negative value "repetido"; either skips the attribute.
                        idAtributo = this.a_consultaBD.f_int_buscarValor("atributo_codigo", t_job_objeto["atributo"].ToString(), nameof(cat_atributo));
                        if (idAtributo <= 0)
                        {
                            result.Append("Atributo " + (idAtributo == 0 ? "no encontrado" : "repetido"));
                            continue;
                        }
                    }
                }
                if (idAtributo == 0)
                {
                    if (string.IsNullOrEmpty(t_job_objeto["atributo"]?.ToString()))
                    {
                        // No id and no code means the attribute cannot be identified, so it is
                        // skipped with a message.
                        result.Append("Atributo faltante");
                        continue;
                    }
                }

                equ_equipoAtributo t_obj_equipoAtributo = new equ_equipoAtributo(this.m_int_idUsuario)
                {
                    a_int_id_atributo = idAtributo,
                    a_int_id_equipo = p_int_idEquipo,
                    a_int_id_documento_ot = this.a_int_idOT,
                    a_int_id_reporteTecnico = this.a_int_idReporte,
                    a_str_equipoAtributo = t_job_objeto["valor"]?.ToString()
                };

                var opcionesAtributo = t_job_objeto["opcionesAtributo"];

                // Example: opcionesAtributo [3, 5] inserts two rows that share value and attribute
                // but carry options 3 and 5.
                if (opcionesAtributo != null && opcionesAtributo.Type == JTokenType.Array && opcionesAtributo.HasValues)
                {
                    JArray t_jar_opciones = JArray.Parse(opcionesAtributo.ToString());

                    foreach (var t_jtk_opcion in t_jar_opciones)
                    {
                        int t_int_opcionAtributo = (int)t_jtk_opcion;
                        t_obj_equipoAtributo.a_int_id_opcionAtributo = t_int_opcionAtributo;
                        result.Append(t_obj_equipoAtributo.f_strInsertar(this.m_str_uid, this.m_str_eid, null));
                    }
                }
                else
                {
                    result.Append(t_obj_equipoAtributo.f_strInsertar(this.m_str_uid, this.m_str_eid, null));
                }
            }

            return result.ToString();
        }

        /// <summary>
        /// Inserts one pending-part record per array item, reusing a single object; once any
        /// validation or insert message appears it is never cleared, so later items are skipped and
        /// that message is returned.
        /// </summary>
        private string f_str_repuestosPendientes(JArray p_jar_repuestosPendientes)
        {
            doc_pendienteDocumento t_docPendienteDoc = new doc_pendienteDocumento(this.m_int_idUsuario);
            string t_str_resp;
            string isValidStr = string.Empty;
            double isValidCant;
            int idCat, idTipodoc;
            foreach (JObject t_jobjRepuestosPendientes in p_jar_repuestosPendientes)
            {
                // Each failing check overwrites the previous message, so only the last failing
                // field is reported for an item.
                if (!int.TryParse(t_jobjRepuestosPendientes["id"]?.ToString(), out idCat))
                {
                    isValidStr = "schema|El campo id en repuestosPendientes debe ser entero";
                }
                if (!double.TryParse(t_jobjRepuestosPendientes["cantidad"]?.ToString(), out isValidCant))
                {
                    isValidStr = "schema|El campo cantidad en repuestosPendientes debe ser entero";
                }
                if (!int.TryParse(t_jobjRepuestosPendientes["idOpcion"]?.ToString(), out idTipodoc))
                {
                    isValidStr = "schema|El campo idOpcion en repuestosPendientes debe ser entero";
                }
                // A missing or invalid pending type defaults to 0 without an error.
                int.TryParse(t_jobjRepuestosPendientes["idTipoPendiente"]?.ToString(), out int t_int_tipoPendiente);
                // The free-text element name defaults to "" when absent.
                t_str_resp = t_jobjRepuestosPendientes["elemento"]?.ToString() ?? string.Empty;
                if (string.IsNullOrEmpty(isValidStr))
                {
                    t_docPendienteDoc.a_int_id_documento = this.a_int_idOT;
                    t_docPendienteDoc.a_int_id_tipoDocumento = idTipodoc;
                    t_docPendienteDoc.a_int_id_catalogo = idCat;
                    t_docPendienteDoc.a_int_id_reporteTecnico = this.a_int_idReporte;
                    t_docPendienteDoc.a_dbl_cantidad = isValidCant;
                    t_docPendienteDoc.a_str_pendienteDocumento = t_str_resp;
                    t_docPendienteDoc.a_int_id_tipoPendiente = t_int_tipoPendiente;
                    isValidStr = t_docPendienteDoc.f_strInsertar(this.m_str_uid, this.m_str_eid, null);
                }
            }
            return isValidStr;
        }

        /// <summary>
        /// Records a meter reading as a traceability entry for the work order's equipment when its
        /// catalog uses meters; messages are prefixed "info|" so they never stop the main chain.
        /// </summary>
        private string f_str_registrarHorometro(JObject p_job_reporte, JObject p_job_programacion)
        {
            string t_str_horometro = "";
            ConsultaBD t_obj_consultaBD = new ConsultaBD();
            // The work order is loaded with user -1 only to get its equipment id; the equipment
            // itself is loaded as the current user.
            equ_equipo t_equEquipo = new equ_equipo(new doc_documento_ot(this.a_int_idOT, -1).a_int_id_equipo, this.m_int_idUsuario);
            if (int.TryParse(p_job_reporte.SelectToken("id_estadoEquipo")?.ToString(), out int idEstadoEquipo))
            {
                if (idEstadoEquipo > 0)
                {
                    // A positive reported state is applied to the equipment before the reading, so
                    // the traceability row carries the new state.
                    t_equEquipo.a_int_id_estadoEquipo = idEstadoEquipo;
                }
            }
            if (samm_logica.Equipo.f_bol_manejaHorometro(t_equEquipo.a_int_id_catalogo_equipo))
            {
                if (p_job_programacion.SelectToken("inicio") == null || p_job_programacion.SelectToken("inicio").ToString() == "")
                {
                    return "schema|Es requerido el campo inicio en programacion";
                }
                // The reading is dated at the schedule start, not the current time.
                DateTime fecha_hora_inicio = DateTime.Parse(p_job_programacion.SelectToken("inicio").ToString());
                if (p_job_reporte.SelectToken("horometro") == null || p_job_reporte.SelectToken("horometro").ToString() == "")
                {
                    return "info|No se detecta valor de horometro";
                }
                string strHorometro = p_job_reporte.SelectToken("horometro").ToString();
                double horometro = 0;
                // A non-numeric reading returns "" with nothing saved.
                if (double.TryParse(strHorometro, out horometro))
                {
                    // An empty validity reply means the reading fits the equipment's history at
                    // that date.
                    if (samm_logica.Equipo.f_str_horometroValido(horometro, t_equEquipo.a_int_id, fecha_hora_inicio) == "")
                    {

                        equ_trazabilidad t_equTransaccionEquipo = new equ_trazabilidad(this.m_int_idUsuario)
                        {
                            a_int_id_documento = this.a_int_idOT,
                            a_int_id_reporteTecnico = this.a_int_idReporte,
                            a_dbl_horometro = horometro,
                            a_int_id_equipo = t_equEquipo.a_int_id,
                            a_int_id_estadoEquipo = t_equEquipo.a_int_id_estadoEquipo,
                            a_int_id_tipoTrazabilidad = (int)enu_trazabilidadTipo.HOROMETRO,
                            a_int_id_tercero = t_equEquipo.a_int_id_tercero,
                            a_int_id_sucursal = t_equEquipo.a_int_id_sucursal,
                            a_dat_fecha_ff = fecha_hora_inicio

                        };
                        // Only a reading that is newest updates the equipment's current meter and
                        // last-reading date; older readings are still logged as movements.
                        if (samm_logica.Equipo.f_bln_esUltimoHorometro(t_equEquipo, horometro))
                        {
                            t_equEquipo.a_dbl_horometroActual = horometro;
                            t_equEquipo.a_dat_ultimaLectura_fh = fecha_hora_inicio;
                        }
                        t_str_horometro = samm_logica.Equipo.f_str_regMovimiento(t_equTransaccionEquipo, t_equEquipo, this.m_str_uid, this.m_str_eid);
                        if (t_str_horometro != "")
                        {
                            t_str_horometro = "info|" + t_str_horometro;
                        }
                    }
                    else
                    {
                        t_str_horometro = "info|No se guarda horometro; revise el valor";
                    }
                }
            }
            return t_str_horometro;
        }

        /// <summary>
        /// Records an equipment state change for equipment without a meter; meter equipment is
        /// skipped because f_str_registrarHorometro already carries the state on its reading.
        /// Returns "" for every skip.
        /// </summary>
        private string f_str_guardarEstadoEquipo(JObject p_job_reporte, JObject p_job_programacion)
        {
            string resultado = "";

            if (p_job_reporte.SelectToken("id_estadoEquipo") == null || p_job_reporte.SelectToken("id_estadoEquipo").ToString() == "")
            {
                return resultado;
            }

            // A non-numeric or non-positive state id counts as "no change" rather than an error.
            if (!int.TryParse(p_job_reporte.SelectToken("id_estadoEquipo").ToString(), out int idEstadoEquipo) || idEstadoEquipo <= 0)
            {
                return resultado;
            }
            
            int idEquipo = new doc_documento_ot(this.a_int_idOT, -1).a_int_id_equipo;
            if (idEquipo <= 0)
            {
                return resultado;
            }

            equ_equipo equEquipo = new equ_equipo(idEquipo, this.m_int_idUsuario);
            if (samm_logica.Equipo.f_bol_manejaHorometro(equEquipo.a_int_id_catalogo_equipo))
            {
                return resultado;
            }

            // Without a schedule start the movement is dated now.
            DateTime fecha_hora_inicio = p_job_programacion.SelectToken("inicio") != null && p_job_programacion.SelectToken("inicio").ToString() != ""
                ? DateTime.Parse(p_job_programacion.SelectToken("inicio").ToString())
                : DateTime.Now;

            equEquipo.a_int_id_estadoEquipo = idEstadoEquipo;
            
            equ_trazabilidad equTransaccionEquipo = new equ_trazabilidad(this.m_int_idUsuario)            
            {
                a_int_id_documento = this.a_int_idOT,
                a_int_id_reporteTecnico = this.a_int_idReporte,
                a_int_id_equipo = equEquipo.a_int_id,
                a_int_id_estadoEquipo = idEstadoEquipo,
                a_int_id_tipoTrazabilidad = 0,
                a_int_id_tercero = equEquipo.a_int_id_tercero,
                a_int_id_sucursal = equEquipo.a_int_id_sucursal,
                a_dat_fecha_ff = fecha_hora_inicio
            };            
            resultado = samm_logica.Equipo.f_str_regMovimiento(equTransaccionEquipo, equEquipo, this.m_str_uid, this.m_str_eid);
            if (resultado != "")
            {
                resultado = "info|" + resultado;
            }

            return resultado;
        }

        /// <summary>
        /// Attribute types 4, 5, 9 and 10 are treated as list types, so a mandatory one does not
        /// need "texto".
        /// </summary>
        private bool esTipoLista(int idTipoAtributo)
        {
            return idTipoAtributo == 4 || idTipoAtributo == 5 || idTipoAtributo == 9 || idTipoAtributo == 10;
        }

        /// <summary>
        /// Validates each checklist item against its attribute, inserts one row per selected
        /// option, links the work order to each list used, then replays attribute drafts from the
        /// given folder; returns the first error or info text, "" on success.
        /// </summary>
        private string f_str_guardarCheckList(JArray p_jar_checkList, string p_str_nombreCarpetaArchivos)
        {
            string rta = "";
            string idAtributo, texto;
            ConsultaBD t_obj_consultaBD = new ConsultaBD();
            JArray seleccionados;
            DataTable dtt_atributo;
            // Loaded as user -1 only to get the equipment id stored on every row.
            var idEquipo = new doc_documento_ot(this.a_int_idOT, -1).a_int_id_equipo;

            //obtener plantilla
            var t_prueCheclist = cat_pruebaCheckList.f_dtt_itemsListaALlenar(this.a_int_idOT);
            //valida si existe el check list
            if (t_prueCheclist.Rows.Count == 0)
            {
                // Without a template for the work order nothing is saved and an info message is
                // returned.
                return "info|No existe un checklist para esta OT [mob_plantillaListaChequeo]";
            }
            if (!t_prueCheclist.Columns.Contains("id_lista"))
            {
                return "info|No existe columna id_lista en mob_plantillaListaChequeo]";
            }

            // The first template row's list is the default until an item or template row names
            // another.
            int id_lista = (int)t_prueCheclist.Rows[0]["id_lista"];
            bool esDependiente = false;


            //validaciones de campos
            foreach (JObject t_job_checkList in p_jar_checkList)
            {
                // An error found in one item stops processing at the start of the next one; rows
                // of the failing item are already guarded by rta == "".
                if (rta != "")
                {
                    return rta;
                }
                if (t_job_checkList.SelectToken("id") == null || t_job_checkList.SelectToken("id").ToString() == "")
                {
                    rta = "schema|Falta el campo id en checklist";
                }
                int.TryParse(t_job_checkList.SelectToken("id").ToString(), out int t_int_idAtributoBuscado);
                dtt_atributo = t_obj_consultaBD.f_dtt_datosXtabla("cat_atributo", "id = " + t_int_idAtributoBuscado, "", this.m_str_eid);
                if (dtt_atributo.Rows.Count != 1)
                {
                    rta = "error|" + "No existe el atributo con id = " + t_job_checkList.SelectToken("id").ToString();
                }
                idAtributo = dtt_atributo.Rows[0]["id"].ToString();
                if (t_job_checkList.SelectToken("id_lista") == null || t_job_checkList.SelectToken("id_lista").ToString() == "")
                {
                    // Without an explicit id_lista the template row for this attribute decides; if
                    // none exists the previous item's list carries over.
                    id_lista = t_prueCheclist.Select($@"id={idAtributo}").Length != 0 ? (int)t_prueCheclist.Select($@"id={idAtributo}")[0]["id_lista"] : id_lista;
                }
                else
                {
                    id_lista = int.Parse(t_job_checkList.SelectToken("id_lista").ToString());
                }
                
                // esDependiente is only updated when a template row and column exist, otherwise it
                // keeps the previous item's value.
                if(t_prueCheclist.Select($@"id={idAtributo}").Length != 0 && t_prueCheclist.Columns.IndexOf("esDependiente") != -1)
                {
                    esDependiente = (bool)t_prueCheclist.Select($@"id={idAtributo}")[0]["esDependiente"];
                }

                if (t_job_checkList.SelectToken("texto") == null || t_job_checkList.SelectToken("texto").ToString() == "")
                {
                    // Missing text is an error only for mandatory, non-list, non-dependent
                    // attributes.
                    if (bool.Parse(dtt_atributo.Rows[0]["esObligatorio"].ToString()) && !esTipoLista((int)dtt_atributo.Rows[0]["id_tipoatributo"]) && !esDependiente)
                    {
                        rta = "schema|Es requerido el campo texto en checklist para el atributo " + dtt_atributo.Rows[0]["atributo"].ToString() + " con id = " + idAtributo;
                    }
                }
                texto = (t_job_checkList.SelectToken("texto") != null ? t_job_checkList.SelectToken("texto").ToString() : "");
                if (t_job_checkList.SelectToken("seleccionados") == null || t_job_checkList.SelectToken("seleccionados").ToString() == "")
                {
                    if (bool.Parse(dtt_atributo.Rows[0]["esObligatorio"].ToString()))
                    {
                        // Mandatory attributes of types _04 and _07 also require "seleccionados".
                        if ((int)dtt_atributo.Rows[0]["id_tipoatributo"] == (int)enu_tipoatributo._04 || (int)dtt_atributo.Rows[0]["id_tipoatributo"] == (int)enu_tipoatributo._07)
                        {
                            rta = "schema|Es requerido el campo seleccionados en checklist para el atributo " + dtt_atributo.Rows[0]["atributo"].ToString() + " con id = " + idAtributo;
                        }
                    }
                }
                // Missing selections default to "[0]", i.e. one row with option 0 carrying only
                // the text.
                seleccionados = JArray.Parse((t_job_checkList.SelectToken("seleccionados") != null ? t_job_checkList.SelectToken("seleccionados").ToString() : "[0]"));
                int id = 0;
                // Items whose name contains "Firma" are skipped here because f_str_guardarFirma
                // already stored them.
                if (t_job_checkList.SelectToken("item") == null || !t_job_checkList.SelectToken("item").ToString().Contains("Firma"))
                {
                    foreach (var item in seleccionados)
                    {
                        string strSelected = (string)item;
                        // Example: seleccionados ["3","5"] inserts two rows with the same text and
                        // options 3 and 5; non-numeric entries are ignored.
                        if (int.TryParse(strSelected, out id))
                        {
                            equ_equipoAtributo t_obj_equipoAtributo = new equ_equipoAtributo(this.m_int_idUsuario)
                            {
                                a_int_id_atributo = int.Parse(idAtributo),
                                a_int_id_equipo = idEquipo,
                                a_int_id_documento_ot = this.a_int_idOT,
                                a_int_id_reporteTecnico = this.a_int_idReporte,
                                a_int_id_pruebaCheckList = id_lista,
                                a_str_equipoAtributo = texto,
                                a_int_id_opcionAtributo = id
                            };
                            if (rta == "")
                            {
                                rta = t_obj_equipoAtributo.f_strInsertar(this.m_str_uid, this.m_str_eid, null);
                            }
                        }
                    }
                }

                if (id_lista > 0)
                {
                    if (rta == "")
                    {
                        // The work order is linked to a list only when no active link exists, so
                        // repeated items of the same list add one link.
                        DataTable dtt_otchecklist = t_obj_consultaBD.f_dtt_datosXtabla("doc_documento.ot_pruebaCheckList", "[id_documento.ot] = " + this.a_int_idOT.ToString() + " and id_pruebaCheckList = " + id_lista.ToString() + " and active = 1", "id", this.m_str_eid);
                        if (dtt_otchecklist.Rows.Count == 0)
                        {
                            doc_documento_ot_pruebaCheckList t_docot_prueCheck = new doc_documento_ot_pruebaCheckList(this.m_int_idUsuario)
                            {
                                a_int_id_documento_ot = this.a_int_idOT,
                                a_int_id_pruebaCheckList = id_lista
                            };
                            if (rta == "")
                            {
                                rta = t_docot_prueCheck.f_strInsertar(this.m_str_uid, this.m_str_eid, null);
                            }
                        }
                    }
                }
            }



            // Guardar archivo si es enviada la propiedad adjuntos
            if (rta == "" && !string.IsNullOrWhiteSpace(p_str_nombreCarpetaArchivos))
            {
                // Runs only after a fully successful checklist, replaying the per-attribute drafts
                // now that the report id is known.
                rta = this.f_str_cargarArchivoAtributo(p_str_nombreCarpetaArchivos);
            }
            return rta;
        }

        /// <summary>
        /// Reads the "&lt;name&gt;att.txt" attachment draft and uploads each non-empty image as
        /// ImagenAdjuntaApp1.png, ImagenAdjuntaApp2.png and so on; returns the last upload result,
        /// or the read or parse error.
        /// </summary>
        private string f_str_cargarAdjuntosAutoguardado(string p_str_nombreArchivo)
        {
            string t_str_nombre;
            string t_str_base64;
            string rta = "";
            var (t_str_tabla, t_int_idTabla) = this.f_str_obtenerTablaYIDGuardarArchivosReporte();
            string t_str_ArchivoDescripcion = "";
            // Same name that f_str_autoguardarAdjuntos and f_str_autoguardarAdjunto write.
            string t_str_rutaOrigen = HttpContext.Current.Server.MapPath("~/") + @"plantillas\soporte\autoguardadoapp\" + p_str_nombreArchivo + "att.txt";
            string t_str_ArchivoUbicacion = WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"] + $@"\archivos\{t_str_tabla}\{t_int_idTabla}\";

            IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();

            string t_str_jsonFile = t_obj_funciones.f_str_leerArchivoTxt(t_str_rutaOrigen, out string StrError);
            // A missing or unreadable file yields an error text and nothing is uploaded.
            if (!string.IsNullOrEmpty(t_str_jsonFile) && string.IsNullOrEmpty(StrError))
            {
                try
                {

                    JObject adjuntosJson = JObject.Parse(JObject.Parse(t_str_jsonFile)["adjuntos"].ToString());
                    JArray listadoArchivos = JArray.Parse(adjuntosJson["archivos"].ToString());
                    int contador_imagenes = 1;
                    foreach (JObject job_adjunto in listadoArchivos)
                    {
                        t_str_ArchivoDescripcion = "";

                        t_str_nombre = "ImagenAdjuntaApp" + contador_imagenes.ToString() + ".png";
                        t_str_base64 = job_adjunto["base64"].ToString();
                        string t_str_imagen = f_str_limpiarBase64(t_str_base64);

                        if (t_str_base64 != "")
                        {
                            if (job_adjunto["descripcion"] != null && job_adjunto["descripcion"].ToString() != "")
                            {
                                t_str_ArchivoDescripcion = job_adjunto["descripcion"].ToString();
                            }
                            else
                            {
                                t_str_ArchivoDescripcion = "ImagenAdjuntaApp";
                            }


                            rta = t_obj_funciones.f_str_cargarArchivo(t_int_idTabla, t_str_tabla, t_str_ArchivoDescripcion, t_str_imagen, t_str_nombre, t_str_ArchivoUbicacion, false, m_int_idUsuario, this.m_str_uid, this.m_str_eid);
                            // The counter moves only for uploaded images, keeping the numbering
                            // without gaps.
                            contador_imagenes++;
                        }
                    }
                    return rta;

                }
                catch (Exception e)
                {
                    // Parse failures, including a missing "adjuntos" or "archivos" key, are
                    // returned as the message.
                    StrError = e.Message;

                }
            }
            return StrError;
        }

        /// <summary>
        /// Decodes the image, removes metadata through RemoveExifData (which re-encodes it as JPEG)
        /// and returns new base64; invalid base64 throws FormatException.
        /// </summary>
        private static string f_str_limpiarBase64(string p_str_base64)
        {
            byte[] imageBytes = Convert.FromBase64String(p_str_base64);
            byte[] cleanedImageBytes = RemoveExifData(imageBytes);
            return Convert.ToBase64String(cleanedImageBytes);
        }

        // Carga todos los archivos autoguardados de la carpeta indicada
        private string f_str_cargarArchivoAtributo(string p_str_carpeta)
        {
            // Replays every draft file in the folder through f_str_actualizarArchivoServicio on
            // this instance, which now holds the report id, so the drafts are stored against the
            // created report.
            string directorio = HttpContext.Current.Server.MapPath("~/") + @"plantillas\soporte\autoguardadoapp\" + p_str_carpeta;
            string jsonFile;
            string strResults = string.Empty;
            try
            {
                // A folder with no drafts is not an error.
                if (!Directory.Exists(directorio))
                {
                    return string.Empty;
                }
                IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
                foreach (string archivo in Directory.GetFiles(directorio))
                {
                    // Each read writes its error, or "", into strResults, replacing what was
                    // there.
                    jsonFile = t_obj_funciones.f_str_leerArchivoTxt(archivo, out strResults);
                    if (!string.IsNullOrEmpty(jsonFile) && string.IsNullOrEmpty(strResults))
                    {
                        JObject job_result = JObject.Parse(this.f_str_actualizarArchivoServicio(jsonFile));
                        // Replies whose "respuesta" code differs from exitoso are appended to
                        // strResults.
                        if (job_result.SelectToken("respuesta") != null && job_result.SelectToken("respuesta").ToString() != ((int)enu_tipoRespuestaWS.exitoso).ToString())
                        {
                            strResults = strResults + job_result.ToString();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                strResults = "f_str_cargarArchivoAtributo: " + directorio + e.Message;
            }
            return strResults;
        }

        private string f_str_guardarProgramacion(JObject p_job_nuevaProgracion)
        {
            // Creates a follow-up schedule for the given work order, duration and start, linked to
            // the current report; all three fields are required and anything non-empty returned by
            // the generator becomes "error|...".
            string t_str_programacion = "";
            if (p_job_nuevaProgracion.SelectToken("inicio") == null || p_job_nuevaProgracion.SelectToken("inicio").ToString() == "")
            {
                return "schema|No existe o es vacio/null el campo inicio en nuevaProgramacion";
            }
            if (p_job_nuevaProgracion.SelectToken("duracion") == null || p_job_nuevaProgracion.SelectToken("duracion").ToString() == "")
            {
                return "schema|No existe o es vacio/null el campo duracion en nuevaProgramacion";
            }
            if (p_job_nuevaProgracion.SelectToken("idot") == null || p_job_nuevaProgracion.SelectToken("idot").ToString() == "")
            {
                return "schema|No existe o es vacio/null el campo idot en nuevaProgramacion";
            }
            int t_int_idOt = int.Parse(p_job_nuevaProgracion.SelectToken("idot").ToString());
            // double.Parse and DateTime.Parse use the server's current culture for the duration
            // and start text.
            double t_dbl_duracion = double.Parse(p_job_nuevaProgracion.SelectToken("duracion").ToString());
            DateTime t_dat_inicio = DateTime.Parse(p_job_nuevaProgracion.SelectToken("inicio").ToString());
            t_str_programacion = Programacion.f_dtt_generarProgramacion(t_dat_inicio, t_dbl_duracion, t_int_idOt, this.m_int_idUsuario, (int)enu_sesionMaquina.SIN_SESION_MAQUINA, this.a_int_idReporte, this.m_str_uid);
            if (t_str_programacion != "")
            {
                t_str_programacion = "error|" + t_str_programacion;
            }
            return t_str_programacion;
        }

        /// <summary>
        /// Saves signatures in three ways: a report-level image under "firma", checklist items
        /// named "...Firma..." with an image in "path", or, when no such item exists, one
        /// placeholder row per expected signature for later uploads; returns "" or the last signing
        /// error.
        /// </summary>
        private string f_str_guardarFirma(JObject p_job_reporte, JArray p_jar_checkList)
        {
            //guardar firma
            string t_str_respuesta = "";
            DateTime t_dat_fecha = DateTime.Now;
            // A failed TryParse leaves t_dat_fecha at DateTime.MinValue rather than the current
            // time.
            if (p_job_reporte.SelectToken("fechaFirma") != null)
            {
                if (p_job_reporte.SelectToken("fechaFirma")?.ToString() != "")
                    DateTime.TryParse(p_job_reporte.SelectToken("fechaFirma")?.ToString(), out t_dat_fecha);
            }


            //nivel base seccion firma
            if (p_job_reporte.SelectToken("firma") != null && p_job_reporte.SelectToken("firma").ToString() != "")
            {
                JObject t_job_firma = JObject.Parse(p_job_reporte.SelectToken("firma").ToString());
                string t_strFirma = "";
                string codificacion = "";
                string tipoImagen = "";
                if (t_job_firma.SelectToken("firma") != null)
                {
                    t_strFirma = t_job_firma.SelectToken("firma").ToString();
                }
                if (t_job_firma.SelectToken("formato") != null)
                {
                    tipoImagen = t_job_firma.SelectToken("formato").ToString();
                }
                if (t_job_firma.SelectToken("codificacion") != null)
                {
                    codificacion = t_job_firma.SelectToken("codificacion").ToString();
                }

                // Signing needs both the image and its encoding; format is optional and passed as
                // the image type.
                if (t_strFirma != "" && codificacion != "")
                {
                    IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
                    IFirmas t_obj_firma = FabricaFirmas.f_obj_obtenerFirma(this.m_str_eid, this.m_int_idUsuario);
                    t_str_respuesta = t_obj_firma.f_str_firmarObjeto(this.a_int_idReporte, typeof(ort_reporteTecnico).Name, "", t_obj_funciones.f_bte_decodificarArchivo(t_strFirma, codificacion), false, "appsamm", tipoImagen, t_dat_fecha);
                    // Success becomes "", otherwise "error|" plus the text after the first bar of
                    // the reply.
                    t_str_respuesta = t_str_respuesta.ToLower().StartsWith("ok|") ? "" : "error|" + t_str_respuesta.Split('|')[1].ToString();
                }
            }


            bool t_bol_otroFirma = false;
            //firma en el checklist firma
            foreach (JObject t_job_checkList in p_jar_checkList ?? new JArray())
            {
                if (t_job_checkList.SelectToken("item") != null && t_job_checkList.SelectToken("item").ToString().Contains("Firma") && t_job_checkList.SelectToken("path") != null && t_job_checkList.SelectToken("path").ToString() != "")
                {
                    doc_documento_ot t_obj_ot = new doc_documento_ot(this.a_int_idOT, this.m_int_idUsuario);
                    // A MinValue date from a failed fechaFirma parse has year 1, so it is replaced
                    // with the current time.
                    t_dat_fecha = t_dat_fecha.Year > 1900 ? t_dat_fecha : DateTime.Now;
                    equ_equipoAtributo inventarioArchivoContenido = new equ_equipoAtributo(this.m_int_idUsuario)
                    {
                        a_int_id_documento_ot = t_obj_ot.a_int_id,
                        a_int_id_reporteTecnico = this.a_int_idReporte,
                        a_dat_fecha_ff = t_dat_fecha,
                        a_int_id_equipo = t_obj_ot.a_int_id_equipo,
                        a_str_equipoAtributo = t_job_checkList.SelectToken("item").ToString(),
                        a_int_id_atributo = Convert.ToInt32(t_job_checkList.SelectToken("id").ToString()),
                        a_int_id_pruebaCheckList = Convert.ToInt32(t_job_checkList.SelectToken("id_lista").ToString())
                    }; 
                    // The row is inserted first so its id exists for the signing call.
                    inventarioArchivoContenido.f_strInsertar(this.m_str_uid, this.m_str_eid, null);
                    string t_str_imagen = "";
                    string t_str_tipoImagen = "base64";
                    string t_str_tipoArchivo = "image/jpeg";

                    if (t_job_checkList.SelectToken("path") != null)
                    {
                        t_str_imagen = t_job_checkList.SelectToken("path").ToString();
                    }
                    // The encoding is fixed to base64, so the check reduces to a non-empty image.
                    if (t_str_imagen != "" & t_str_tipoImagen != "")
                    {
                        IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
                        IFirmas t_obj_firma = FabricaFirmas.f_obj_obtenerFirma(this.m_str_eid, this.m_int_idUsuario);
                        t_str_respuesta = t_obj_firma.f_str_firmarObjeto(inventarioArchivoContenido.a_int_id, typeof(equ_equipoAtributo).Name, "", t_obj_funciones.f_bte_decodificarArchivo(t_str_imagen, t_str_tipoImagen), false, "appsamm", t_str_tipoArchivo, t_dat_fecha);
                        t_str_respuesta = t_str_respuesta.ToLower().StartsWith("ok|") ? "" : "error|" + t_str_respuesta.Split('|')[1].ToString();
                    }
                    // Any signed checklist item suppresses placeholder creation below.
                    t_bol_otroFirma = true;
                }
            }
            //crear contenido archivo para firmas
            if (!t_bol_otroFirma)
            {
                // Example: cantidadFirmas 3 inserts three "Firma" rows with no attribute set;
                // f_str_guardarArchivoAtributoFirma later claims rows whose id_atributo is 0, one
                // per upload.
                int t_int_cantidadFirmas = f_int_cantidadFirmasReporte(p_job_reporte);
                if (t_int_cantidadFirmas > 0)
                {
                    doc_documento_ot t_obj_ot = new doc_documento_ot(this.a_int_idOT, this.m_int_idUsuario);
                    t_dat_fecha = t_dat_fecha.Year > 1900 ? t_dat_fecha : DateTime.Now;
                    equ_equipoAtributo inventarioArchivoContenido = new equ_equipoAtributo(this.m_int_idUsuario)
                    {
                        a_int_id_documento_ot = t_obj_ot.a_int_id,
                        a_int_id_reporteTecnico = this.a_int_idReporte,
                        a_dat_fecha_ff = t_dat_fecha,
                        a_int_id_equipo = t_obj_ot.a_int_id_equipo,
                        a_str_equipoAtributo = "Firma"
                    };
                    for (int i = 0; i < t_int_cantidadFirmas; i++)
                    {
                        inventarioArchivoContenido.f_strInsertar(this.m_str_uid, this.m_str_eid, null);
                    }
                }
            }
            return t_str_respuesta;
        }

        /// <summary>
        /// Builds the report's inputs (technicians, texts, location, channel) and creates the
        /// report through the technician diary, either as one block or as consecutive activities
        /// with time entries; on success the report object is returned in the out parameter.
        /// </summary>
        private string f_str_reporteTiempos(out ort_reporteTecnico p_obj_reporteTectico, JObject p_job_reporte, JObject p_job_programacion, JObject p_job_request)
        {
            p_obj_reporteTectico = null;
            string trabajos = "";
            string recomendaciones = "";
            string compromisos = "";
            string comentario = "";
            string numero = "";
            string longitude = "";
            string latitude = "";
            string idmob = "";
            int canalAtencion = 0;

            // General setting _105 equal to "1" keeps text and HTML; otherwise texts are reduced
            // to plain text with an empty HTML part.
            Boolean ots_aceptarSoloHtml = samcore.Aplicacion.f_str_parametroGeneral(samm_logica.enu_config._105.ToString(), "ots", this.m_str_eid).Trim() == "1";

            JArray programaciones = new JArray();

            string rtaReporte;
            double cantidad_horas = 0;
            double cantidad_horas_inicial = 0;
            // With no schedule start, 1900-01-01 is used as the report start.
            DateTime fecha_desde = new DateTime(1900, 1, 1);

            ArrayList t_actividades = new ArrayList();
            ArrayList t_objV_usuarios;
            ArrayList t_objV_ordenes;
            ArrayList t_objV_catalogosActividades = new ArrayList();
            ArrayList t_objV_programaciones = new ArrayList();
            double t_dbl_acumulador = 0;

            t_objV_usuarios = new ArrayList();
            // The current user is always the first technician; ids from "tecnicos" are added once
            // each.
            t_objV_usuarios.Add(this.m_int_idUsuario);

            if (p_job_request.SelectToken("tecnicos") != null && p_job_request.SelectToken("tecnicos").ToString() != "")
            {
                JArray t_jar_tecnicos = JArray.Parse(p_job_request.SelectToken("tecnicos").ToString());

                foreach (JObject t_job in t_jar_tecnicos)
                {
                    if (t_job.SelectToken("id") != null && t_job.SelectToken("id").ToString() != "")
                    {
                        if (!t_objV_usuarios.Contains(Convert.ToInt32(t_job.SelectToken("id"))))
                        {
                            t_objV_usuarios.Add(Convert.ToInt32(t_job.SelectToken("id")));
                        }
                    }
                }
            }

            if (p_job_programacion.SelectToken("idmob") != null && p_job_programacion.SelectToken("idmob").ToString() != "")
            {
                idmob = p_job_programacion.SelectToken("idmob").ToString();
            }
            if (p_job_programacion.SelectToken("inicio") != null && p_job_programacion.SelectToken("inicio").ToString() != "")
            {
                fecha_desde = DateTime.Parse(p_job_programacion.SelectToken("inicio").ToString());
            }

            t_objV_ordenes = new ArrayList();
            t_objV_ordenes.Add(this.a_int_idOT);

            if (p_job_reporte.SelectToken("trabajos") != null && p_job_reporte.SelectToken("trabajos").ToString() != "")
            {
                trabajos = p_job_reporte.SelectToken("trabajos").ToString();
            }
            if (p_job_reporte.SelectToken("recomendaciones") != null && p_job_reporte.SelectToken("recomendaciones").ToString() != "")
            {
                recomendaciones = p_job_reporte.SelectToken("recomendaciones").ToString();
            }
            if (p_job_reporte.SelectToken("compromisos") != null && p_job_reporte.SelectToken("compromisos").ToString() != "")
            {
                compromisos = p_job_reporte.SelectToken("compromisos").ToString();
            }
            if (p_job_reporte.SelectToken("comentario") != null && p_job_reporte.SelectToken("comentario").ToString() != "")
            {
                comentario = p_job_reporte.SelectToken("comentario").ToString();
            }
            if (p_job_reporte.SelectToken("numero") != null && p_job_reporte.SelectToken("numero").ToString() != "")
            {
                numero = p_job_reporte.SelectToken("numero").ToString();
            }
            if (p_job_reporte.SelectToken("longitude") != null && p_job_reporte.SelectToken("longitude").ToString() != "")
            {
                longitude = p_job_reporte.SelectToken("longitude").ToString();
            }
            if (p_job_reporte.SelectToken("latitude") != null && p_job_reporte.SelectToken("latitude").ToString() != "")
            {
                latitude = p_job_reporte.SelectToken("latitude").ToString();
            }
            // A missing channel gives 0; a value other than "0" must be numeric or int.Parse
            // throws.
            if (p_job_reporte.SelectToken("id_canalAtencion") != null && p_job_reporte.SelectToken("id_canalAtencion").ToString() != "0")
            {
                canalAtencion = int.Parse(p_job_reporte.SelectToken("id_canalAtencion").ToString());
            }

            var trabajosReporte        = ots_aceptarSoloHtml? HtmlSanitizerHelper.ExtractTextAndHtml(trabajos):       (HtmlSanitizerHelper.ExtractPlainText(trabajos, true),      string.Empty);
            var recomendacionesReporte = ots_aceptarSoloHtml? HtmlSanitizerHelper.ExtractTextAndHtml(recomendaciones): (HtmlSanitizerHelper.ExtractPlainText(recomendaciones, true), string.Empty);
            var compromisosReporte     = ots_aceptarSoloHtml? HtmlSanitizerHelper.ExtractTextAndHtml(compromisos):     (HtmlSanitizerHelper.ExtractPlainText(compromisos, true),     string.Empty);

            if (p_job_request.SelectToken("actividades") != null && p_job_request.SelectToken("actividades").ToString() != "")
            {
                programaciones = JArray.Parse(p_job_request.SelectToken("actividades").ToString());
                bool esValidoActividades = true;
                // One activity without an id makes the whole list invalid, falling back to the
                // single-block path.
                foreach (JObject act in programaciones)
                {
                    if (act.SelectToken("id") == null || act.SelectToken("id").ToString() == "") { esValidoActividades = false; }
                }
                if (!esValidoActividades)
                {
                    programaciones = new JArray();
                }
            }
            if (programaciones.Count == 0)
            {
                if (p_job_programacion.SelectToken("duracion") != null && p_job_programacion.SelectToken("duracion").ToString() != "")
                {
                    cantidad_horas = double.Parse(p_job_programacion.SelectToken("duracion").ToString());
                }
                if (p_job_programacion.SelectToken("actividad") != null && p_job_programacion.SelectToken("actividad").ToString() != "")
                {
                    programaciones = JArray.Parse(p_job_programacion.SelectToken("actividad").ToString());
                    // In the single-block path, "actividad" holds catalog ids; with none, catalog
                    // "1" is used.
                    t_actividades = programaciones.ToObject<ArrayList>();
                }
                if (t_actividades.Count == 0)
                {
                    t_actividades.Add("1");
                }

                IDiarioTecnico diario = FabricaDiarioTecnico.f_obj_obtenerDiario(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                // One report covering the whole duration; "ok|<id>" yields the report object.
                rtaReporte = diario.f_str_crearReporteTecnico(t_objV_ordenes, t_actividades, t_objV_usuarios, fecha_desde, cantidad_horas, trabajosReporte, recomendacionesReporte, compromisosReporte, false, false, idmob, numero, comentario, latitude, longitude, canalAtencion, true);
                if (rtaReporte.ToLower().StartsWith("ok|"))
                {
                    p_obj_reporteTectico = new ort_reporteTecnico(int.Parse(rtaReporte.Split('|')[1].ToString()), this.m_int_idUsuario);
                }
                else
                {
                    rtaReporte = "error|" + rtaReporte;
                }
            }
            else
            {
                DateTime fecha_desde_actividades = fecha_desde;
                //Guardar programaciones
                foreach (JObject programacion in programaciones)
                {
                    if (programacion.SelectToken("id") == null || programacion.SelectToken("id").ToString() == "")
                    {
                        return "schema|No existe el campo id en actividades";
                    }
                    if (programacion.SelectToken("duracion") == null || programacion.SelectToken("duracion").ToString() == "")
                    {
                        return "schema|No existe el campo duracion en actividades";
                    }
                    if (programacion.SelectToken("orden") == null || programacion.SelectToken("orden").ToString() == "")
                    {
                        return "schema|No existe el campo orden en actividades";
                    }

                    // The dot is replaced by a comma before parsing, so the server culture is
                    // expected to use a comma decimal separator; e.g. "1.5" becomes "1,5" and
                    // parses as 1.5, rounded to 7 decimals.
                    cantidad_horas_inicial = Math.Round(double.Parse(programacion.SelectToken("duracion").ToString().Replace('.', ',')), 7);

                    ort_programacion t_obj_programacion = new ort_programacion(this.m_int_idUsuario)
                    {
                        a_int_id_catalogo_actividad = int.Parse(programacion.SelectToken("id").ToString()),
                        a_dat_desde_fh = fecha_desde_actividades,
                        a_dbl_duracion = cantidad_horas_inicial,
                        a_int_id_documento_ot = this.a_int_idOT,
                        a_str_programacion = "mob|" + programacion.SelectToken("orden").ToString(),
                        a_int_id_tipoProgramacion = (int)enu_tipoProgramacion.OT,
                        a_int_id_usuario = this.m_int_idUsuario
                    };
                    // Activities are laid end to end; e.g. start 08:00 with durations 1.5 and 0.5
                    // gives 08:00-09:30 and 09:30-10:00, total 2.0 hours.
                    fecha_desde_actividades = fecha_desde_actividades.AddHours(cantidad_horas_inicial);
                    t_dbl_acumulador = t_dbl_acumulador + cantidad_horas_inicial;

                    t_objV_programaciones.Add(t_obj_programacion);
                    t_objV_catalogosActividades.Add(t_obj_programacion.a_int_id_catalogo_actividad);
                }

                //Crear reporte técnico
                if (fecha_desde.AddHours(cantidad_horas_inicial) <= DateTime.Now)
                {
                    IDiarioTecnico diario = FabricaDiarioTecnico.f_obj_obtenerDiario(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);

                    rtaReporte = diario.f_str_crearReporteTecnico(t_objV_ordenes, t_objV_catalogosActividades, t_objV_usuarios, fecha_desde, t_dbl_acumulador, trabajosReporte, recomendacionesReporte, compromisosReporte, false, false, idmob, numero, comentario, latitude, longitude, canalAtencion, true);
                    if (rtaReporte.ToLower().StartsWith("ok|"))
                    {
                        p_obj_reporteTectico = new ort_reporteTecnico(int.Parse(rtaReporte.Split('|')[1].ToString()), this.m_int_idUsuario);
                        //agregar programacion al reporte
                        if (t_objV_programaciones.Count > 0)
                        {
                            ConsultaBD t_obj_consultaBD = new ConsultaBD();
                            // The new report's schedule rows are read back; the first one anchors
                            // the time registration and all of them feed the grid.
                            DataTable t0_dtt_conIDs = t_obj_consultaBD.f_dtt_datosXtabla(typeof(ort_programacion).Name, $"id_reportetecnico = {p_obj_reporteTectico.a_int_id}", "id", m_str_eid);
                            ort_programacion t_obj_programacionn = new ort_programacion(int.Parse(t0_dtt_conIDs.Rows[0]["id"].ToString()), this.m_int_idUsuario);
                            string t_str_registroTiempos = samm_logica.Reporte.f_str_guardarTiempos(
                                t_obj_programacionn,
                                f_dtt_grillaATabla(t_objV_programaciones, t0_dtt_conIDs, t_objV_usuarios.Count),
                                fecha_desde, this.m_int_idUsuario, this.m_str_eid, this.m_str_uid, true);
                            if (t_str_registroTiempos != "")
                            {
                                // The report exists even when time registration fails, so its id
                                // is returned inside the error text.
                                rtaReporte = "error|" + p_obj_reporteTectico.a_int_id.ToString() + "[info]" + t_str_registroTiempos;
                            }
                        }
                    }
                    else
                    {
                        rtaReporte = "error|" + rtaReporte;
                    }
                }
                else
                {
                    rtaReporte = "error|Fecha mayor a la actual";
                }
            }
            return rtaReporte;
        }

        /// <summary>
        /// Turns the in-memory activities into the grid expected by f_str_guardarTiempos: schedule
        /// id, duration, catalog and end time as HH:mm; the table stays empty unless the activity
        /// count equals rows divided by technicians.
        /// </summary>
        private DataTable f_dtt_grillaATabla(ArrayList p_objV_programaciones, DataTable p_dtt_conIDs, int p_cantidadTecnicos)
        {
            DataTable dtt_return = new DataTable();
            dtt_return.Columns.Add("id");
            dtt_return.Columns.Add("cantidad");
            dtt_return.Columns.Add("id_catalogoActividad");
            dtt_return.Columns.Add("hasta_h");

            // Example: 2 activities and 3 technicians with 6 schedule rows gives 6 / 3 = 2, a
            // match; integer division is used.
            if (p_objV_programaciones.Count == p_dtt_conIDs.Rows.Count / p_cantidadTecnicos)
            {
                DataRow dtr_row;
                DateTime hasta_h;
                int i = 0;
                foreach (ort_programacion pro in p_objV_programaciones)
                {
                    dtr_row = dtt_return.NewRow();
                    // Rows are paired by position, so the i-th activity takes the i-th schedule
                    // id.
                    dtr_row["id"] = p_dtt_conIDs.Rows[i]["id"].ToString();
                    dtr_row["id_catalogoActividad"] = pro.a_int_id_catalogo_actividad;
                    dtr_row["cantidad"] = pro.a_dbl_duracion;
                    hasta_h = pro.a_dat_desde_fh.AddHours(pro.a_dbl_duracion);
                    // End times are zero-padded, e.g. 9:05 becomes "09:05".
                    dtr_row["hasta_h"] = (hasta_h.Hour.ToString().Length == 1 ? "0" + hasta_h.Hour.ToString() : hasta_h.Hour.ToString())
                        + ":" + (hasta_h.Minute.ToString().Length == 1 ? "0" + hasta_h.Minute.ToString() : hasta_h.Minute.ToString());
                    dtt_return.Rows.Add(dtr_row);
                    i++;
                }
            }
            return dtt_return;
        }

        /// <summary>
        /// Returns the client's services as {"doc_documento": [rows...]}, an "ok|No hay servicios"
        /// envelope for an empty table, or an error envelope when the table is null.
        /// </summary>
        public string f_str_recibirServiciosCliente()
        {
            IDiarioTecnico diarioTecnico = FabricaDiarioTecnico.f_obj_obtenerDiario(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            DataTable dttServicio = diarioTecnico.f_dtt_serviciosCliente();
            //verifica documentos

            JObject t_job_respuesta = new JObject();
            if (dttServicio != null)
            {
                JArray t_jar_servicios = new JArray();
                foreach (DataRow t_dtr_fila in dttServicio.Rows)
                {
                    JObject t_job_fila = m_miscelanea.f_job_dataRowToJObject(t_dtr_fila);
                    t_jar_servicios.Add(t_job_fila);
                }
                if (t_jar_servicios.Count > 0)
                {
                    t_job_respuesta.Add(typeof(doc_documento).Name, t_jar_servicios);
                }
                else
                {
                    t_job_respuesta = m_miscelanea.f_job_armarRespuesta(null, "ok|No hay servicios", 0);
                }
            }
            else
            {
                t_job_respuesta = m_miscelanea.f_job_armarRespuesta(null, "error|No hay servicios", 0);
            }
            return t_job_respuesta.ToString();
        }

        //detalle del reporte para mobiles
        public string f_str_detalleServicio(int p_int_id_reporte)
        {
            // Returns the report JSON from the diary with an "archivos" array appended when images
            // were logged for it, or an error envelope when the reply does not contain "reporte".
            IDiarioTecnico diarioTecnico = FabricaDiarioTecnico.f_obj_obtenerDiario(m_int_idUsuario, m_str_eid, m_str_uid);
            JObject t_job_reportes = null;
            string rta = diarioTecnico.f_job_reporteApp(p_int_id_reporte);
            if (rta.Contains("reporte"))
            {
                t_job_reportes = JObject.Parse(rta);
                string ArchivoApp = this.f_str_archivosApp(p_int_id_reporte);
                if (ArchivoApp != "")
                {
                    t_job_reportes.Add("archivos", JArray.Parse(ArchivoApp));
                }
            }
            else
            {
                t_job_reportes = m_miscelanea.f_job_armarRespuesta(p_int_id_reporte.ToString(), "error|No se encuentra JSON para el reporte ", 0);
            }

            return t_job_reportes.ToString();
        }

        /// <summary>
        /// Rebuilds the images sent for a report from the request log: finds logged calls of
        /// f_str_actualizarArchivoServicio whose reply mentions the report, reads each stored
        /// request file and emits an array text of {imagen, descripcion}; "" when none.
        /// </summary>
        private string f_str_archivosApp(int p_int_idReporte)
        {
            // The trailing quote in the pattern, e.g. '%id_reporte:512"%', keeps report 512 from
            // matching 5120.
            DataTable dtt_reporteInventarioArchivo = seg_registroPeticion.f_dttseg_registroPeticiones("aplicacion='f_str_actualizarArchivoServicio' and mensajeRespuesta like '%id_reporte:" + p_int_idReporte.ToString() + "\"%'", "", "id", "");
            string rta = "[";
            foreach (DataRow t_dtr_archivoInventario in dtt_reporteInventarioArchivo.Rows)
            {
                string t_str_ruta = HttpContext.Current.Server.MapPath("~/") + "plantillas/logs/f_str_actualizarArchivoServicio/";
                StreamReader resultado = new StreamReader(t_str_ruta + t_dtr_archivoInventario["id"]?.ToString() + "_request.txt");
                JObject job_archivos = JObject.Parse(resultado.ReadToEnd());
                // Keys are written unquoted; JArray.Parse in the caller accepts unquoted property
                // names.
                rta = rta + "{imagen:\"" + job_archivos.SelectToken("reporteServicioArchivo").SelectToken("imagen").SelectToken("base64").ToString() + "\",";
                rta = rta + "\ndescripcion:\"";
                if (job_archivos.SelectToken("reporteServicioArchivo").SelectToken("descripcion") != null)
                    rta = rta + job_archivos.SelectToken("reporteServicioArchivo").SelectToken("descripcion").ToString();
                rta = rta + "\"},";
                resultado.Close();
            }
            if (rta != "[")
                return rta.Substring(0, rta.Length - 1) + @"]";
            else
                return "";
        }


        //guardar reporte
        public string f_str_autoguardar(string p_str_request)
        {
            // Saves the whole draft as "<id_programacion>.txt", then may change the document state
            // from the listed activities; the reply is "ok|..." only when the file write starts
            // with "ok|" and the state change returned "".
            JObject job_autoguardados = JObject.Parse(p_str_request);
            // int.Parse makes the id a plain number, so the file name needs no further path
            // checking.
            int id_programacion = int.Parse(job_autoguardados["id_programacion"].ToString());
            string t_str_nombre = id_programacion.ToString() + ".txt";
            string t_str_ruta = @"plantillas\soporte\autoguardadoapp";

            IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
            string rta = string.IsNullOrEmpty(p_str_request) ? "" : t_obj_funciones.f_str_crearYalamacenarTxt(t_str_nombre, t_str_ruta, p_str_request, false);
            string t_str_rtaCambioEstado = f_str_cambiarEstadoDocumentoXReporte(job_autoguardados);

            // Both results are embedded in the message text, e.g. "ok|'rtaArchivo': 'ok|',
            // 'rtaCambioEstado': ''".
            string strRespuesta = "'rtaArchivo': '{0}', 'rtaCambioEstado': '{1}'";
            if (rta.StartsWith("ok|") && string.IsNullOrWhiteSpace(t_str_rtaCambioEstado))
            {
                strRespuesta = $@"ok|{strRespuesta}";
            }
            else
            {
                strRespuesta = $@"error|{strRespuesta}";
            }
            return m_miscelanea.f_job_armarRespuesta(null, string.Format(strRespuesta, rta, t_str_rtaCambioEstado), id_programacion).ToString();


        }

        /// <summary>
        /// Changes the work order's state when the draft lists activities; the target state comes
        /// from the document service for those activities, and 0 or less means no change.
        /// </summary>
        private string f_str_cambiarEstadoDocumentoXReporte(JObject p_job_request)
        {
            string t_str_resultado = string.Empty;
            JToken jArray = p_job_request["actividades"];
            if (jArray != null && jArray.Type == JTokenType.Array && jArray != null && jArray.HasValues)
            {
                var idOt = (int)p_job_request["id_ot"];
                var t_obj_reporte = FabricaDocumentos.obtenerDocumentoServicio(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
                var idEstadoReporte = t_obj_reporte.f_int_obtenerIdEstadoDocumentoXOrdenUltimoCatalogo(idOt, jArray.ToString());
                if (idEstadoReporte > 0)
                {
                    doc_documento t_obj_documento = new doc_documento(idOt, this.m_int_idUsuario);
                    t_str_resultado = new samm_logica.Documento().f_str_cambiarEstadoDocumento(ref t_obj_documento, idEstadoReporte, this.m_str_eid, this.m_str_uid, this.m_int_idUsuario, this.m_str_eid, this.m_str_eid, string.Empty, new DateTime(1900, 1, 1), true, null, null, null, true);
                }
            }
            return t_str_resultado;
        }


        //guardar archivos adjuntos
        public string f_str_autoguardarAdjuntos(string p_str_request)
        {
            // Every image is cleaned only to validate it; the request is written unchanged, so the
            // stored base64 is the original.
            JObject requestJson = JObject.Parse(p_str_request);
            JObject adjuntosJson = JObject.Parse(requestJson["adjuntos"].ToString());
            JArray listadoArchivos = JArray.Parse(adjuntosJson["archivos"].ToString());
            foreach (JObject job_adjunto in listadoArchivos)
            {
                string t_str_base64 = job_adjunto["base64"].ToString();
                string t_str_imagen = f_str_limpiarBase64(t_str_base64);
                if (string.IsNullOrWhiteSpace(t_str_imagen))
                {
                    throw new ApplicationException("El campo base64 del archivo no puede estar vacío o nulo.");
                }
            }
            int id_programacion = int.Parse(adjuntosJson["id_programacion"].ToString());

            string t_str_nombre;
            // The draft name is the identificador when not blank, otherwise id_programacion, plus
            // "att.txt", the name f_str_cargarAdjuntosAutoguardado reads.
            if (string.IsNullOrWhiteSpace(adjuntosJson["identificador"]?.ToString()))
            {
                t_str_nombre = adjuntosJson["id_programacion"].ToString();
            }
            else
            {
                t_str_nombre = adjuntosJson["identificador"].ToString();
            }

            t_str_nombre = f_str_validarNombreAutoguardado(t_str_nombre) + "att.txt";
            string t_str_ruta = @"plantillas\soporte\autoguardadoapp";

            IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
            string rta = t_obj_funciones.f_str_crearYalamacenarTxt(t_str_nombre, t_str_ruta, p_str_request, false);
            return m_miscelanea.f_job_armarRespuesta(null, rta, id_programacion).ToString();
        }

        /// <summary>
        /// Appends one cleaned attachment to the "&lt;identificador&gt;att.txt" draft; when the
        /// file cannot be read or parsed, including when it does not exist yet, a new draft with
        /// just this attachment is written instead.
        /// </summary>
        public SAMMAPI.Models.DTO.BaseResponse f_str_autoguardarAdjunto(SAMMAPI.Models.DTO.Servicios.AdjuntoDTO p_obj_autoGuardarAdjunto)
        {
            IArchivo t_obj_funciones = FabricaArchivo.f_obj_obtenerArchivo();
            string t_str_nombre = f_str_validarNombreAutoguardado(p_obj_autoGuardarAdjunto.identificador) + @"att.txt";
            // HttpContext.Current may be null here; the ?. chain then yields a path that starts
            // without the site root.
            string t_str_rutaOrigen = HttpContext.Current?.Server?.MapPath("~/") + "plantillas\\soporte\\autoguardadoapp\\" + t_str_nombre;
            string t_str_imagen = f_str_limpiarBase64(p_obj_autoGuardarAdjunto.archivo.base64);
            if (string.IsNullOrWhiteSpace(t_str_imagen))
            {
                throw new ApplicationException("El campo base64 del archivo no puede estar vacío o nulo.");
            }
            // The cleaned image replaces the sent one, so this draft stores metadata-free JPEG
            // data.
            p_obj_autoGuardarAdjunto.archivo.base64 = t_str_imagen;
            SAMMAPI.Models.DTO.Servicios.AutoGuardarAdjuntosDTO t_lst_adjuntosDTO;
            string t_str_jsonFile, rta;
            try
            {
                t_str_jsonFile = t_obj_funciones.f_str_leerArchivoTxt(t_str_rutaOrigen, out _, true);
                t_lst_adjuntosDTO = Newtonsoft.Json.JsonConvert.DeserializeObject<SAMMAPI.Models.DTO.Servicios.AutoGuardarAdjuntosDTO>(t_str_jsonFile);
                t_lst_adjuntosDTO.adjuntos.archivos.Add(p_obj_autoGuardarAdjunto.archivo);
            }
            catch
            {
                t_lst_adjuntosDTO = new SAMMAPI.Models.DTO.Servicios.AutoGuardarAdjuntosDTO()
                {
                    adjuntos = new SAMMAPI.Models.DTO.Servicios.AdjuntosDTO()
                    {
                        id_ot = p_obj_autoGuardarAdjunto.id_ot,
                        identificador = p_obj_autoGuardarAdjunto.identificador,
                        id_programacion = p_obj_autoGuardarAdjunto.id_programacion,
                        archivos = new List<SAMMAPI.Models.DTO.Servicios.AutoGuardarArchivoAdjuntoDTO>() { p_obj_autoGuardarAdjunto.archivo }
                    }
                };
            }
            string t_str_ruta = @"plantillas\soporte\autoguardadoapp";
            rta = t_obj_funciones.f_str_crearYalamacenarTxt(t_str_nombre, t_str_ruta, Newtonsoft.Json.JsonConvert.SerializeObject(t_lst_adjuntosDTO), false);
            if (!rta.StartsWith(samcore.respuesta.ok.ToString()))
            {
                // A write result not starting with the ok code throws instead of returning an
                // error envelope.
                throw new ApplicationException("Error al guardar el archivo adjunto. Error: " + rta);
            }
            return Controllers.Miscelanea.MiscelaneaWS.f_obj_armarRespuestaExitosa("");
        }

        /// <summary>
        /// Collects drafts for each schedule of the work order and for the work order id itself,
        /// keyed by that id; only drafts whose id_ot matches are returned, each as base64 text.
        /// </summary>
        public string f_str_obtenerAutoguardadosXOT(int p_int_idOT)
        {
            DataTable t_dtt_programaciones = new samcore.ConsultaBD().f_dtt_datosXtabla("ort_programacion", $"[id_documento.ot] = {p_int_idOT}", "id", m_str_eid);
            JObject t_job_programaciones = new JObject();
            // agregar borradores de otras programaciones que no son el id_ot
            foreach (DataRow t_dtr_programaciones in t_dtt_programaciones.Rows)
            {
                JObject t_job_borrador = f_job_agregarBorrador(t_dtr_programaciones["id"].ToString(), p_int_idOT);
                if (t_job_borrador.Count > 0)
                {
                    t_job_programaciones.Add(t_dtr_programaciones["id"].ToString(), t_job_borrador);
                }
            }
            // agregar borradores de la OT
            JObject t_job_borradorOT = f_job_agregarBorrador(p_int_idOT.ToString(), p_int_idOT);
            if (t_job_borradorOT.Count > 0)
            {
                t_job_programaciones.Add(p_int_idOT.ToString(), t_job_borradorOT);
            }
            return t_job_programaciones.ToString();
        }


        //firmar reporte
        public string f_str_recibirFirmaServicios(string p_str_request)
        {
            // Signs each report id in a comma-separated list with the same base64 image; the first
            // "error|" reply stops the loop, and success returns the original request text.
            string t_str_mensaje = "";
            JObject t_job_request = JObject.Parse(p_str_request);
            if (t_job_request.SelectToken("id_reportes") == null || t_job_request.SelectToken("id_reportes").ToString() == "")
            {
                t_str_mensaje = "schema|No existe el campo id_reportes";
            }
            // Both checks write the same variable, so with both fields missing only the imagen
            // message is returned.
            if (t_job_request.SelectToken("imagen") == null || t_job_request.SelectToken("imagen").ToString() == "")
            {
                t_str_mensaje = "schema|No existe el campo imagen";
            }
            if (t_str_mensaje != "") return m_miscelanea.f_job_armarRespuesta(null, t_str_mensaje, 0).ToString();
            string t_str_id_reportes = t_job_request["id_reportes"].ToString();
            string t_str_base64 = t_job_request["imagen"].ToString();
            string[] t_str_Reportes = t_str_id_reportes.Split(',');
            if (t_str_mensaje == "")
            {
                foreach (string id in t_str_Reportes)
                {
                    // int.Parse throws for an entry that is not an integer, e.g. "12, 13" with a
                    // space is accepted but "12;13" is not.
                    int t_id_reporte = int.Parse(id);
                    //nombre de tabla fija, pasan en json los id de reportes
                    string t_str_tabla = "ort_reporteTecnico";
                    byte[] byteArray = Convert.FromBase64String(t_str_base64);

                    IFirmas t_obj_firma = FabricaFirmas.f_obj_obtenerFirma(m_str_eid, m_int_idUsuario);
                    string t_str_rta = t_obj_firma.f_str_firmarObjeto(t_id_reporte, t_str_tabla, "", byteArray);
                    if (t_str_rta.StartsWith("error|")) return m_miscelanea.f_job_armarRespuesta(null, t_str_rta, t_id_reporte).ToString();
                }
            }
            return p_str_request;
        }

        /// <summary>
        /// Creates an expense document for the work order from the expense lines and links it to
        /// the report; returns "" on success or "info|crearGasto: ..." otherwise, so expense
        /// failures do not stop the main chain.
        /// </summary>
        private string f_str_guardarGasto(JArray p_jar_detalleGasto, int p_idOT, DateTime p_fecha, ort_reporteTecnico p_reporte)
        {
            string respuesta = "";
            doc_documento_gasto doc_gasto = null;
            if (p_jar_detalleGasto.Count > 0)
            {
                JObject job_gasto = new JObject();
                doc_documento_ot t_ordenservicio = new doc_documento_ot(p_idOT, this.m_int_idUsuario);

                // The expense title is the work order's prefix, number and name, e.g. "OT - 15
                // Mantenimiento".
                job_gasto.Add("documento_gasto", t_ordenservicio.a_str_prefijo + " - " + t_ordenservicio.a_int_documento_numero.ToString() + "  " + t_ordenservicio.a_str_documento_ot);
                job_gasto.Add("fecha_ff", p_fecha);
                job_gasto.Add("fecha_fh", p_fecha);
                job_gasto.Add("id_subtipoDocumento", "REG");
                job_gasto.Add("id_prioridadDocumento", "ALTA");
                job_gasto.Add("id_moneda", 1);//id_moneda de pesos
                job_gasto.Add("id_usuario_solicitante", m_int_idUsuario);
                job_gasto.Add("concepto", "");
                job_gasto.Add("gas_detalleGasto", p_jar_detalleGasto);

                //crear objeto de gasto                
                IDocumentoGasto gasto = FabricaDocumentos.obtenerDocumentoGasto(m_int_idUsuario, m_str_eid, m_str_uid);
                respuesta = gasto.f_str_crearGasto(job_gasto, ref doc_gasto, true);
                // A reply like "ok|345" stores 345 on the report as its expense and is reduced to
                // "ok|", which then becomes "".
                if (respuesta != "" && respuesta.Split('|').Length > 1)
                {
                    var respuestaStr0 = respuesta.Split('|')[0];
                    var respuestaStr1 = respuesta.Split('|')[1];
                    respuesta = respuestaStr0 + "|";
                    p_reporte.a_int_id_documento_gasto = Convert.ToInt32(respuestaStr1);
                    p_reporte.f_strActualizar(null);
                }
                respuesta = respuesta != "ok|" ? "info|crearGasto: " + respuesta : "";
            }

            return respuesta;
        }//f_str_guardarGasto

        //encontrar archivos cargados en el servicio
        private JObject f_job_agregarBorrador(string p_str_nombreArchivo, int p_int_idOT)
        {
            // Looks for "<name>.txt" and "<name>att.txt" in the draft folder; existence is tested
            // with the mapped site root, while the read is given the path relative to it.
            string t_str_ruta = @"{0}plantillas\soporte\autoguardadoapp\{1}.txt";
            string t_str_rutaRaiz = HttpContext.Current.Server.MapPath("~/");
            string t_str_resultado;
            JObject t_job_adjunto = new JObject();
            if (File.Exists(string.Format(t_str_ruta, t_str_rutaRaiz, p_str_nombreArchivo)))
            {
                t_str_resultado = m_miscelanea.f_str_leerArchivo(string.Format(t_str_ruta, "", p_str_nombreArchivo), out string StrError);
                // A report draft is returned only when its top-level id_ot equals the work order.
                if (string.IsNullOrEmpty(StrError) && f_bol_autoguardadoPerteneceAOT(p_int_idOT, t_str_resultado))
                {
                    t_job_adjunto.Add("reporte", f_str_convertirToBase64(t_str_resultado));
                }
            }
            if (File.Exists(string.Format(t_str_ruta, t_str_rutaRaiz, p_str_nombreArchivo + "att")))
            {
                t_str_resultado = m_miscelanea.f_str_leerArchivo(string.Format(t_str_ruta, "", p_str_nombreArchivo + "att"), out string StrError);
                if (string.IsNullOrEmpty(StrError) && f_bol_autoguardadoAdjuntosPerteneceAOT(p_int_idOT, t_str_resultado))
                {
                    // The attachment draft keeps id_ot inside "adjuntos", checked by a separate
                    // helper.
                    t_job_adjunto.Add("adjunto", f_str_convertirToBase64(t_str_resultado));
                }
            }
            return t_job_adjunto;
        }

        private bool f_bol_autoguardadoAdjuntosPerteneceAOT(int p_int_idOT, string p_str_contenido)
        {
            JObject t_job_resultado = JObject.Parse(p_str_contenido);
            var t0_job_adjuntos = t_job_resultado["adjuntos"];
            // Delegates to f_bol_autoguardadoPerteneceAOT on the inner "adjuntos" object; a
            // missing or blank node means the draft does not belong.
            return t0_job_adjuntos != null && !string.IsNullOrWhiteSpace(t0_job_adjuntos.ToString()) && f_bol_autoguardadoPerteneceAOT(p_int_idOT, t0_job_adjuntos.ToString());
        }

        private bool f_bol_autoguardadoPerteneceAOT(int p_int_idOT, string p_str_contenido)
        {
            JObject t_job_resultado = JObject.Parse(p_str_contenido);
            var t0_id_ot = t_job_resultado["id_ot"];
            // Compares as text, e.g. id_ot 18379 matches work order 18379 whether stored as number
            // or string.
            return t0_id_ot != null && !string.IsNullOrWhiteSpace(t0_id_ot.ToString()) && t0_id_ot.ToString() == p_int_idOT.ToString();
        }

        private static byte[] RemoveExifData(byte[] imageData)
        {
            // Normalises a photo: applies the orientation tag to the pixels, resets it to 1, drops
            // every other metadata item and re-encodes the result as JPEG; Image.FromStream throws
            // for data that is not an image.
            using (var inputStream = new MemoryStream(imageData))
            {
                // Carga la imagen desde el flujo
                using (var image = Image.FromStream(inputStream))
                {
                    if (image.PropertyIdList.Contains(0x0112)) // 0x0112 es el ID de propiedad de orientación en EXIF
                    {
                        PropertyItem exifOrientation = image.GetPropertyItem(0x0112);
                        int orientation = BitConverter.ToInt16(exifOrientation.Value, 0);
                        // Ajusta la orientación de la imagen según el valor EXIF
                        switch (orientation)
                        {
                            case 1: // No rotation needed
                                break;
                            case 2:
                                // For orientations other than 3 the image is also turned 90° when
                                // it ends up wider than tall, so the output is portrait; e.g.
                                // orientation 6 on a 4000x3000 photo rotates to 3000x4000 and
                                // needs no extra turn.
                                image.RotateFlip(RotateFlipType.RotateNoneFlipX);
                                SetPropertyItemInt16(image, 0x0112, 1);
                                if (image.Width > image.Height) image.RotateFlip(RotateFlipType.Rotate90FlipNone);
                                break;
                            case 3:
                                // Orientation 3 is only turned 180°, with no portrait adjustment.
                                image.RotateFlip(RotateFlipType.Rotate180FlipNone);
                                SetPropertyItemInt16(image, 0x0112, 1);
                                break;
                            case 4:
                                image.RotateFlip(RotateFlipType.Rotate180FlipX);
                                SetPropertyItemInt16(image, 0x0112, 1);
                                if (image.Width > image.Height) image.RotateFlip(RotateFlipType.Rotate90FlipNone);
                                break;
                            case 5:
                                image.RotateFlip(RotateFlipType.Rotate90FlipX);
                                SetPropertyItemInt16(image, 0x0112, 1);
                                if (image.Width > image.Height) image.RotateFlip(RotateFlipType.Rotate90FlipNone);
                                break;
                            case 6:
                                image.RotateFlip(RotateFlipType.Rotate90FlipNone);
                                SetPropertyItemInt16(image, 0x0112, 1);
                                if (image.Width > image.Height) image.RotateFlip(RotateFlipType.Rotate90FlipNone);
                                break;
                            case 7:
                                image.RotateFlip(RotateFlipType.Rotate270FlipX);
                                SetPropertyItemInt16(image, 0x0112, 1);
                                if (image.Width > image.Height) image.RotateFlip(RotateFlipType.Rotate90FlipNone);
                                break;
                            case 8:
                                image.RotateFlip(RotateFlipType.Rotate270FlipNone);
                                SetPropertyItemInt16(image, 0x0112, 1);
                                if (image.Width > image.Height) image.RotateFlip(RotateFlipType.Rotate90FlipNone);
                                break;
                        }
                    }

                    // ToArray copies the ids first, since removing items while reading
                    // PropertyIdList directly would change the list being read.
                    foreach (var propertyId in image.PropertyIdList.ToArray())
                    {
                        if (propertyId != 0x0112)
                        {
                            image.RemovePropertyItem(propertyId);
                        }
                    }
                    // Guarda la imagen en un MemoryStream
                    using (var outputStream = new MemoryStream())
                    {
                        // Whatever the input format, the output is JPEG.
                        image.Save(outputStream, ImageFormat.Jpeg);
                        return outputStream.ToArray();
                    }
                }
            }
        }

        /// <summary>
        /// System.Drawing offers no public constructor for PropertyItem, so the first existing item
        /// is reused as a carrier; callers only reach this when the orientation item exists, so
        /// index 0 is present.
        /// </summary>
        private static void SetPropertyItemInt16(Image image, int id, short value)
        {
            PropertyItem pi = image.PropertyItems[0];
            pi.Id = id;
            pi.Type = 3; // SHORT
            pi.Len = 2;
            // The short value becomes 2 bytes, matching Len 2 and type 3 (SHORT).
            pi.Value = BitConverter.GetBytes(value);
            image.SetPropertyItem(pi);
        }

        private string f_str_convertirToBase64(string p_str_valor)
        {
            // Drafts are returned as base64 of their UTF-8 text, so the JSON travels as an opaque
            // string inside the response object.
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(p_str_valor));
        }
    }
}
