/*
 * Pushes the rows of a DataSet to a SharePoint Online list and, depending on each row's status,
 * uploads document files as attachments to the matching list item. f_enviarInformacion finds the
 * item by the row's ID column, copies the other columns onto it and saves it. For the finished
 * status it resolves a work order through f_gestionSamm and calls sp_enviarArchivos; for the
 * pending-quotation status it calls s_enviarCotizacion. Both upload paths first call
 * s_buscarCredenciales, which can overwrite the inherited URL, user and password fields that later
 * calls on the same instance then use. Failures are kept in m_str_resultadoEnvioDatos, which
 * f_manejarRespuesta turns into an exception.
 */
using Microsoft.SharePoint.Client;
using SAMMAPI.SAMM_info;
using System;
using System.Configuration;
using System.Data;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Security;
using System.Threading;
using capadatos;
using System.Web.Configuration;
using samcore;

namespace Controllers.Clientes.Sincronizacion
{
    /// <summary>
    /// Relies on the base SistemaIntegrar fields m_str_urlConsumir, m_str_usuario, m_str_clave,
    /// m_int_idObjetoSAMM, m_str_eid and m_str_resultadoEnvioDatos, and reads and writes them
    /// across its methods.
    /// </summary>
    public class JalveVia_Claro : SistemaIntegrar
    {
        private string m_str_nombreLista { get;set;}
        /// <summary>
        /// Report id passed to the web service in f_pathPDFaShare when asking for the path of the
        /// generated report file.
        /// </summary>
        private readonly int IDREPORTE = 1;
        private readonly int IDPUNTOINTEGRACION = 6;
        /// <summary>
        /// Serves both as the description given to the PDF stored on a request and as the filter
        /// f_bln_existePDF uses to detect it, so changing it makes PDFs that were already stored
        /// invisible to that check.
        /// </summary>
        private readonly string DESC_PDF = "Archivo enviado a SharePoint";
        public JalveVia_Claro(int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_usuario, string p_str_clave, string p_str_urlConsumir, int p_int_idObjetoSAMM, capadatos.samm_datos.syn_puntoIntegracion p_obj_puntoIntegracion) : base(p_int_idUsuario, p_str_eid, p_str_uid, p_str_usuario, p_str_clave, p_str_urlConsumir, p_int_idObjetoSAMM, p_obj_puntoIntegracion)
        {
        }
        /// <summary>
        /// Processes the first table only; its TableName must be the title of the target SharePoint
        /// list, and it must have an "ID" column holding the list item ID.
        /// </summary>
        public override void f_enviarInformacion(System.Data.DataSet p_dts_datos)
        {
            string str_campoId = "ID";
            // With no tables or no ID column nothing is sent, but the log at the end is still
            // written with whatever result text is already set.
            if (p_dts_datos.Tables.Count > 0 && p_dts_datos.Tables[0].Columns.Contains(str_campoId))
            {
                DataTable dtbTabla = p_dts_datos.Tables[0];
                string str_sitioSammPrincipal = ConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
                try
                {                
                    SecureString passWord = new SecureString();
                    // Switches the culture of the whole current thread to en-US, so this stays in
                    // effect for anything else that runs later on the same thread.
                    Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
                    foreach (char c in m_str_clave)
                        passWord.AppendChar(c);
                    ClientContext clientContext = new ClientContext(m_str_urlConsumir);
                    clientContext.Credentials = new SharePointOnlineCredentials(m_str_usuario, passWord);
                    List myList = clientContext.Web.Lists.GetByTitle(dtbTabla.TableName);
                    foreach (DataRow dr in dtbTabla.Rows)
                    {
                        // The row's ID value is inserted into the CAML text as it is, inside an Eq
                        // filter on the ID field.
                        string caml = "<View><Query><Where><Eq><FieldRef Name='"+str_campoId+"'/><Value Type='text'>" + dr[str_campoId].ToString() + "</Value></Eq></Where></Query></View>";
                        string estado = "";
                        base.f_generarLog("enviarABClaro", caml + Environment.NewLine + estado);
                        var camlQuery = new CamlQuery
                        {
                            ViewXml = string.Format(caml, estado)
                        };
                        var items = myList.GetItems(camlQuery);
                        clientContext.Load(items);
                        // Each row costs one round trip to find its item, plus another to save it.
                        clientContext.ExecuteQuery();
                        if (items.Count > 0)
                        {
                            // Only the first matching item is updated, even if the query returns
                            // several.
                            var item = items[0];
                            // Every column except ID is written to the list field of the same
                            // name, so column names must match the list's field names. The status
                            // is picked up from a column named "estado" in any letter case.
                            foreach (DataColumn dc in dtbTabla.Columns)
                            {
                                if (dc.ColumnName != str_campoId) { 
                                    item[dc.ColumnName] = dr[dc.ColumnName];
                                }
                                if (dc.ColumnName.ToLower() == "estado") {
                                    estado = dr[dc.ColumnName].ToString();
                                }
                            }
                            // The item update is committed before any file upload, so a later
                            // upload failure still leaves the field changes saved.
                            item.Update();
                            clientContext.ExecuteQuery();
                            if (estado == "FINALIZADO EJECUTADO" || estado == "PENDIENTE POR APROBAR COTIZACION CLARO")
                            {
                                int id_OTRel;
                                // Returns whether the order has the closing state record and,
                                // through the out value, the order id it found (0 if none), which
                                // sp_enviarArchivos then uses.
                                bool bln_finalizado = f_gestionSamm(dr[str_campoId].ToString(), out id_OTRel);
                                // Files are sent only for the finished status and only when the
                                // order has that state record; the quotation branch below does not
                                // depend on it.
                                if (bln_finalizado && estado == "FINALIZADO EJECUTADO")
                                {
                                    sp_enviarArchivos(dr[str_campoId].ToString(), dtbTabla.TableName, id_OTRel);
                                }
                                if (estado == "PENDIENTE POR APROBAR COTIZACION CLARO") {
                                    s_enviarCotizacion(dr[str_campoId].ToString(), dtbTabla.TableName);
                                }
                            }
                        }
                        else
                        {
                            // Overwrites any earlier message and is not cleared when a later row
                            // succeeds, so it holds the latest failure. Processing continues with
                            // the next row.
                            m_str_resultadoEnvioDatos = "La lista para el ID " + dr[str_campoId].ToString() + " retorna cero items";
                        }
                    }                    
                }
                catch (Exception ex)
                {
                    // Any exception, including one thrown from the upload methods, stops the loop,
                    // so later rows are not processed.
                    m_str_resultadoEnvioDatos = ex.Message + Environment.NewLine + ex.StackTrace;
                }
            }
            base.f_generarLog("recibirABClaro", m_str_resultadoEnvioDatos);
        }
        /// <summary>
        /// Calls the base handling first, then throws an ApplicationException prefixed with
        /// "error|" if any result text is not blank.
        /// </summary>
        public override void f_manejarRespuesta()
        {            
            base.f_manejarRespuesta();
            if (!(string.IsNullOrEmpty(m_str_resultadoEnvioDatos) || string.IsNullOrWhiteSpace(m_str_resultadoEnvioDatos)))
            {
                throw new System.ApplicationException("error|" + m_str_resultadoEnvioDatos);
            }
        }
        private void s_esperarProcesamiento() {
            long ln_segundos = DateTime.Now.Ticks;
            DataTable mydtt = capadatos.samm_datos.seg_registroPeticion.f_dttseg_registroPeticiones("aplicacion='f_str_reportarArchivo-clickSoftware' and mensajerespuesta=''", "", "id,fechacreacion", "");
            bool bln_procesado = mydtt.Rows.Count == 0;
            while (!bln_procesado)
            {
                mydtt = capadatos.samm_datos.seg_registroPeticion.f_dttseg_registroPeticiones("aplicacion='f_str_reportarArchivo-clickSoftware' and mensajerespuesta=''", "", "id,fechacreacion", "");               
                if (mydtt.Rows.Count == 0) { bln_procesado = true; }
                if ((DateTime.Now.Ticks > (ln_segundos + 50000))) { bln_procesado = true; }
            }
        }
        /// <summary>
        /// Public entry point that uploads files for a known list item without going through a row
        /// update; passing 0 as the order id makes sp_enviarArchivos look it up.
        /// </summary>
        public void s_enviarArchivos(string p_str_idClaro, string p_str_listaSharePoint,int p_id_OT) {
            sp_enviarArchivos(p_str_idClaro, p_str_listaSharePoint, p_id_OT);
        }
        /// <summary>
        /// Gathers the files for the order's current state, adds the report PDF when one was
        /// prepared, and attaches them all to the single list item whose ID is p_str_idClaro.
        /// </summary>
        private void sp_enviarArchivos(string p_str_idClaro, string p_str_listaSharePoint,int p_id_OT)
        {
            string b_pdfAModificar = "";
            string path_archivoIndividual = "";

            string[] ar_archivos;
            int id_OT = p_id_OT;
            // An order id of 0 means the order is taken from the first order row linked to
            // m_int_idObjetoSAMM.
            if (p_id_OT == 0)
            {
                DataTable dtt_ot = capadatos.samm_datos.doc_documento_ot.f_dttdoc_documento_otes("doc_documento_ot_id_documento=" + m_int_idObjetoSAMM.ToString(), "", "id", "");
                if (dtt_ot.Rows.Count > 0)
                {
                    id_OT = (int)dtt_ot.Rows[0]["id"];
                }
            }
            if (id_OT == 0) { throw new Exception("no fue posible determinar el id_ot para enviar archivos a sharepoint al id claro " + p_str_idClaro); }
            // The report PDF is added only when the rdlEnvioSharePoint setting is not blank.
            if (f_bln_enviarPDF(out b_pdfAModificar))
            {                
                // Yields an empty string when no file exists or the request already has the PDF,
                // in which case no extra row is added below.
                path_archivoIndividual = f_pathPDFaShare(id_OT, b_pdfAModificar);
            }
            capadatos.samm_datos.doc_documento objDocumento = new capadatos.samm_datos.doc_documento(id_OT, -1);
            capadatos.samm_datos.doc_estadoTipoDocumento objEstadoTipoDocumento = new capadatos.samm_datos.doc_estadoTipoDocumento(objDocumento.a_int_id_estadoTipoDocumento, -1);
            string str_tipoDocumento = objEstadoTipoDocumento.a_str_estadoTipoDocumento_codigo;
            // The files are selected by the code of the order's current document state, so the
            // same order can send different files in different states.
            System.Data.DataTable mydtt = capadatos.samm_datos.gen_archivo.f_dtt_obtenerArchivosXEstadoDocumento(id_OT, str_tipoDocumento, m_int_idUsuario);
            if (path_archivoIndividual!="") {
                // The added row only has its "ruta" value set; the loop below reads nothing else.
                System.Data.DataRow mydr = mydtt.NewRow();
                mydr["ruta"] = path_archivoIndividual;
                mydtt.Rows.Add(mydr);
            }
            if (mydtt.Rows.Count > 0)
            {
                ar_archivos = new string[mydtt.Rows.Count];
                int ln_contarArchivos = 0;
                string str_sitioSammPrincipal = ConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
                foreach (DataRow dr in mydtt.Rows)
                {
                    // Paths are relative to the site root set in ubicacionSitioPrincipal; for
                    // example, a root of "D:\sitio" plus "\archivos\temp\r.pdf" gives
                    // "D:\sitio\archivos\temp\r.pdf".
                    ar_archivos[ln_contarArchivos] = str_sitioSammPrincipal + dr["ruta"].ToString();
                    ln_contarArchivos++;
                }
                // Can replace the URL, user and password on this instance with those stored for
                // the integration point named after the list.
                s_buscarCredenciales(p_str_listaSharePoint);
                // Only an empty URL skips the upload; if no credentials were found, the URL
                // inherited from the constructor is used.
                if (m_str_urlConsumir != "")
                {
                    base.f_generarLog("enviarAdjClaro", "cantidad archivos:" + mydtt.Rows.Count.ToString() + " - idsamm:" + m_int_idObjetoSAMM.ToString());
                    string caml = "<View><Query><Where><Eq><FieldRef Name='ID'/><Value Type='text'>" + p_str_idClaro + "</Value></Eq></Where></Query></View>";

                    SecureString passWord = new SecureString();
                    Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
                    foreach (char c in m_str_clave)
                        passWord.AppendChar(c);
                    ClientContext clientContext = new ClientContext(m_str_urlConsumir);
                    clientContext.Credentials = new SharePointOnlineCredentials(m_str_usuario, passWord);
                    List myList = clientContext.Web.Lists.GetByTitle(p_str_listaSharePoint);
                    var camlQuery = new CamlQuery
                    {
                        ViewXml = string.Format(caml, "")
                    };
                    var items = myList.GetItems(camlQuery);
                    clientContext.Load(items);
                    clientContext.ExecuteQuery();
                    // Anything other than exactly one matching item throws, and no file is
                    // attached.
                    if (items.Count == 1)
                    {
                        var item = items[0];
                        foreach (string str_archivo in ar_archivos)
                        {
                            var attachInfo = new AttachmentCreationInformation();
                            // The file name without its folder is used as the attachment file name.
                            attachInfo.FileName = Path.GetFileName(str_archivo.Replace('\\', '/'));
                            // Reads each whole file into memory. A missing file throws here,
                            // before the final ExecuteQuery, so none of the files are attached.
                            attachInfo.ContentStream = new MemoryStream(System.IO.File.ReadAllBytes(str_archivo));
                            item.AttachmentFiles.Add(attachInfo);
                            AttachmentCollection attachments = item.AttachmentFiles;
                            clientContext.Load(attachments);
                        }
                        // All queued attachments go to the server in this single request.
                        clientContext.ExecuteQuery();
                    }
                    else {
                        throw new Exception("s_enviarArchivos: no se encuentra lista unica con query: " + caml);
                    }
                }
            }
        }
        /// <summary>
        /// Attaches the order's files of archive types 0 and 9 to the list item whose ID is
        /// p_str_idClaro. It adds no report PDF, and it resolves the order differently from
        /// sp_enviarArchivos.
        /// </summary>
        public void s_enviarCotizacion(string p_str_idClaro, string p_str_listaSharePoint) {
            string[] ar_archivos; 
            int id_OT = 0;
            // When the SAMM object is itself of document type 2 it is used as the order; otherwise
            // the first order linked to it is used.
            if (m_int_idObjetoSAMM > 0) {
                capadatos.samm_datos.doc_documento doc_documento_padre = new capadatos.samm_datos.doc_documento(m_int_idObjetoSAMM,-1);
                if (doc_documento_padre.a_int_id_tipodocumento() == 2)
                {
                    id_OT = m_int_idObjetoSAMM;
                }
            }
            if (id_OT == 0) {
                DataTable dtt_ot = capadatos.samm_datos.doc_documento_ot.f_dttdoc_documento_otes("doc_documento_ot_id_documento=" + m_int_idObjetoSAMM.ToString(), "", "id", "");
                if (dtt_ot.Rows.Count > 0)
                {
                    id_OT = (int)dtt_ot.Rows[0]["id"];
                }
            }
            if (id_OT == 0)
            {
                throw new Exception("no fue posible determinar el id_ot para enviar archivos a sharepoint al id claro " + p_str_idClaro);
            }
            capadatos.samm_datos.doc_documento objDocumento = new capadatos.samm_datos.doc_documento(id_OT, -1);
            capadatos.samm_datos.doc_estadoTipoDocumento objEstadoTipoDocumento = new capadatos.samm_datos.doc_estadoTipoDocumento(objDocumento.a_int_id_estadoTipoDocumento, -1);
            string str_tipoDocumento = objEstadoTipoDocumento.a_str_estadoTipoDocumento_codigo;
            // The select expression builds "ruta" as "\archivos\doc_documento_ot\<id>\" plus the
            // file name; for example, order 57 and file "a.pdf" give
            // "\archivos\doc_documento_ot\57\a.pdf".
            DataTable dtt_archivos_doc_documento_ot = capadatos.samm_datos.gen_archivo.f_dttgen_archivos("idobjeto=" + id_OT.ToString() + " and id_tipoarchivo in(0,9)", "", "'\\archivos\\doc_documento_ot\\" + id_OT.ToString() + "\\'+archivo ruta ", "");
            if (dtt_archivos_doc_documento_ot.Rows.Count > 0)
            {
                ar_archivos = new string[dtt_archivos_doc_documento_ot.Rows.Count];
                int ln_contarArchivos = 0;
                string str_sitioSammPrincipal = ConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
                foreach (DataRow dr in dtt_archivos_doc_documento_ot.Rows)
                {
                    ar_archivos[ln_contarArchivos] = str_sitioSammPrincipal + dr["ruta"].ToString();
                    ln_contarArchivos++;
                }
                s_buscarCredenciales(p_str_listaSharePoint);
                // As in sp_enviarArchivos, the upload is skipped only when the URL is empty after
                // the credential lookup.
                if (m_str_urlConsumir != "")
                {
                    base.f_generarLog("enviarCOTClaro", "cantidad archivos:" + dtt_archivos_doc_documento_ot.Rows.Count.ToString() + " - idsamm:" + m_int_idObjetoSAMM.ToString());
                    string caml = "<View><Query><Where><Eq><FieldRef Name='ID'/><Value Type='text'>" + p_str_idClaro + "</Value></Eq></Where></Query></View>";

                    SecureString passWord = new SecureString();
                    Thread.CurrentThread.CurrentCulture = new CultureInfo("en-US");
                    foreach (char c in m_str_clave)
                        passWord.AppendChar(c);
                    ClientContext clientContext = new ClientContext(m_str_urlConsumir);
                    clientContext.Credentials = new SharePointOnlineCredentials(m_str_usuario, passWord);
                    List myList = clientContext.Web.Lists.GetByTitle(p_str_listaSharePoint);
                    var camlQuery = new CamlQuery
                    {
                        ViewXml = string.Format(caml, "")
                    };
                    var items = myList.GetItems(camlQuery);
                    clientContext.Load(items);
                    clientContext.ExecuteQuery();
                    // Requires exactly one matching item; otherwise it throws before reading any
                    // file.
                    if (items.Count == 1)
                    {
                        var item = items[0];
                        foreach (string str_archivo in ar_archivos)
                        {
                            var attachInfo = new AttachmentCreationInformation();
                            attachInfo.FileName = Path.GetFileName(str_archivo.Replace('\\', '/'));
                            attachInfo.ContentStream = new MemoryStream(System.IO.File.ReadAllBytes(str_archivo));
                            item.AttachmentFiles.Add(attachInfo);
                            AttachmentCollection attachments = item.AttachmentFiles;
                            clientContext.Load(attachments);
                        }
                        // Sends all queued attachments in one request, so a missing file stops the
                        // whole batch before anything is uploaded.
                        clientContext.ExecuteQuery();
                    }
                    else
                    {
                        throw new Exception("s_enviarCotizacion: no se encuentra lista unica con query: " + caml);
                    }
                }
            }
        }
        /// <summary>
        /// Looks up the integration point whose name equals the list name, with single quotes
        /// doubled inside the filter. The three connection fields change only when exactly one row
        /// is found and its system record has an id above 0; otherwise they keep their current
        /// values.
        /// </summary>
        private void s_buscarCredenciales(string p_str_listaSharePoint) {
            DataTable dtt_pntInt = capadatos.samm_datos.syn_puntoIntegracion.f_dttsyn_puntoIntegraciones("puntoIntegracion='" + (p_str_listaSharePoint ?? "").Replace("'", "''") + "'", "", "id,urlConsumir,id_sistemaIntegrar", m_str_eid);
            if (dtt_pntInt.Rows.Count == 1)
            {
                capadatos.samm_datos.syn_sistemaIntegrar obj_sistema = new capadatos.samm_datos.syn_sistemaIntegrar((int)dtt_pntInt.Rows[0]["id_sistemaIntegrar"], -1);
                if (obj_sistema.a_int_id > 0)
                {
                    m_str_urlConsumir = dtt_pntInt.Rows[0]["urlConsumir"].ToString();
                    m_str_clave = obj_sistema.a_str_clave;
                    m_str_usuario = obj_sistema.a_str_usuario;
                }
            }
        }
        /// <summary>
        /// Returns true and the rdlEnvioSharePoint setting when it is not blank; otherwise it
        /// returns false and an empty string.
        /// </summary>
        public bool f_bln_enviarPDF(out string p_str_rdl) {
            string str_rdl = ConfigurationManager.AppSettings["rdlEnvioSharePoint"];
            if (string.IsNullOrEmpty(str_rdl)|| string.IsNullOrWhiteSpace(str_rdl)) {                
                p_str_rdl = "";
                return false;
            }
            p_str_rdl = str_rdl;
            return true;
        }
        /// <summary>
        /// Gets the path of the order's report file from the web service at the sitioSammWeb
        /// setting. If the file exists and the request above the order has no PDF yet, it stores a
        /// copy on that request and returns the path from "\archivos\temp" onward; otherwise it
        /// returns an empty string.
        /// </summary>
        private string f_pathPDFaShare(int p_int_idOT, string p_str_rdlc) {
            info_sammWeb service = new info_sammWeb();
            string str_servicioSamm = WebConfigurationManager.AppSettings["sitioSammWeb"];
            string str_strCampos = "{\"reporte_codigo\":\"" + p_str_rdlc + "\",\"campoReporte\":[{\"campo\": \"id\",\"valor\": \"" + p_int_idOT.ToString() + "\"}]}";

            service.Url = str_servicioSamm + "servicios/cli/info_sammWeb.asmx";
            string path = service.f_str_pathReporteDocumento(p_int_idOT, IDREPORTE,m_str_eid);
            if (System.IO.File.Exists(path))
            {
                string nombreSharepoint = new capadatos.samm_datos.syn_puntoIntegracion(IDPUNTOINTEGRACION, -1).a_str_puntoIntegracion;
                capadatos.samm_datos.doc_documento objDocumento = new capadatos.samm_datos.doc_documento(p_int_idOT, -1);
                if (objDocumento.a_int_id_documento > 0)
                {
                    capadatos.samm_datos.doc_documento objDocumentoPadre = new capadatos.samm_datos.doc_documento(objDocumento.a_int_id_documento, -1);
                    string documentoClaroCod = "";
                    int solicitud_samm = 0;
                    // A parent of document type 1 is itself the request; any other parent is
                    // treated as a child of the request and its own parent is loaded instead.
                    if (objDocumentoPadre.a_int_id_tipodocumento() == 1)
                    {
                        documentoClaroCod = objDocumentoPadre.a_str_documento_codigo;
                        solicitud_samm = objDocumentoPadre.a_int_id;
                    }
                    else {
                        capadatos.samm_datos.doc_documento objSolicitud = new capadatos.samm_datos.doc_documento_solicitud(objDocumentoPadre.a_int_id_documento, -1);
                        documentoClaroCod = objSolicitud.a_str_documento_codigo;
                        solicitud_samm = objDocumentoPadre.a_int_id_documento;
                    }
                    // A request that already has a file with DESC_PDF is skipped, so the PDF is
                    // not stored or sent again for it.
                    if (documentoClaroCod != "" && solicitud_samm > 0 && !f_bln_existePDF(solicitud_samm))
                    {
                        s_adjuntarEnSol(path, solicitud_samm);
                        // Cuts the path down to start at "\archivos\temp" so that
                        // sp_enviarArchivos can prefix the site root. If the path lacks that
                        // segment, IndexOf returns -1 and Remove throws.
                        return path.Remove(0, path.IndexOf(@"\archivos\temp"));
                    }
                }
            }
            return "";
        }
        /// <summary>
        /// True when any file on the request has the DESC_PDF description.
        /// </summary>
        private bool f_bln_existePDF(int idSolicitud) {
            samcore.IArchivo archivo = samcore.FabricaArchivo.f_obj_obtenerArchivo();
            DataTable dtt_archivos = archivo.p_dtt_archivosXTabla("doc_documento_solicitud", idSolicitud);
            DataRow[] mydrs = dtt_archivos.Select("descripcion='"+DESC_PDF+"'");
            return mydrs.Length!=0;
        }
        /// <summary>
        /// Uploads the file as base64 to the request's files. The target folder is the source
        /// folder with "\temp" swapped for the request folder: "...\archivos\temp\r.pdf" for
        /// request 12 becomes the folder "...\archivos\doc_documento_solicitud\12\" and the name
        /// "r.pdf".
        /// </summary>
        private void s_adjuntarEnSol(string p_str_ar, int p_idSol) {            
            samcore.IArchivo archivo = samcore.FabricaArchivo.f_obj_obtenerArchivo();
            byte[] inputBytes = System.IO.File.ReadAllBytes(p_str_ar);
            string str_base64 = System.Convert.ToBase64String(inputBytes);
            string str_nombreArchivo = "";
            string str_rutaFisicaEscritura = "";
            str_nombreArchivo = p_str_ar.Substring(p_str_ar.LastIndexOf(@"\") + 1, p_str_ar.Length - (p_str_ar.LastIndexOf(@"\") + 1));
            str_rutaFisicaEscritura = p_str_ar.Replace(str_nombreArchivo, "").Replace(@"\temp",@"\doc_documento_solicitud\"+p_idSol.ToString());
            string response = archivo.f_str_cargarArchivo(p_idSol, "doc_documento_solicitud", DESC_PDF, str_base64, str_nombreArchivo, str_rutaFisicaEscritura, false, m_int_idUsuario, m_str_uid, this.m_str_eid);
            // Any non-empty response is treated as an error and thrown with the response text
            // appended.
            if (response!="")
            {
                throw new Exception("s_adjuntarEnSol.f_str_cargarArchivo"+response);
            }
        }

        /// <summary>
        /// Resolves the order: the SAMM object if it is of document type 2, otherwise the first
        /// order whose parent document code equals p_strCodClaro. Returns true only when that order
        /// has a state record with motive 1014; the out id is 0 when no order is found.
        /// </summary>
        private bool f_gestionSamm(string p_strCodClaro,out int p_int_idOT) {
            int id_OT = 0;
            bool bln_finalizado = false;
            if (m_int_idObjetoSAMM > 0)
            {
                capadatos.samm_datos.doc_documento doc_documento_padre = new capadatos.samm_datos.doc_documento(m_int_idObjetoSAMM, -1);
                if (doc_documento_padre.a_int_id_tipodocumento() == 2)
                {
                    id_OT = m_int_idObjetoSAMM;
                }
            }
            if (id_OT == 0)
            {
                DataTable dtt_ot = capadatos.samm_datos.doc_documento_ot.f_dttdoc_documento_otes("doc_documento_ot_doc_documento_padre_documento_codigo='" + (p_strCodClaro ?? "").Replace("'", "''") + "'", "", "id", "");
                if (dtt_ot.Rows.Count > 0)
                {
                    id_OT = (int)dtt_ot.Rows[0]["id"];
                }
            }
            if (id_OT > 0)
            {
                DataTable dtt_ot_claro = capadatos.samm_datos.doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos("id_documento=" + id_OT.ToString()+"and id_motivoestado=1014", "", "id", "");
                bln_finalizado = dtt_ot_claro.Rows.Count > 0;
            }
            p_int_idOT = id_OT;
            return bln_finalizado;
        }
    }
}
