/*
 * Implements IUtilitario as a grab-bag of services that share the caller's identity (user id, eid,
 * uid) and site, report and API settings read from AppSettings when the object is built. Single
 * PDF reports are produced either through a report-service factory or through a SOAP web service
 * that answers with a file path. That file is then read from local disk and returned as Base64
 * JSON. Bulk reports come in two forms: a synchronous loop that keeps its progress in a
 * seg_registroPeticion row so a later call can resume, and a background run that writes one
 * log.xml row per record into a keyed temp folder and then zips it; f_str_estadoDescarga polls
 * that folder and zip. The remaining methods handle attachments, resending stored requests, app
 * definitions, exchange-rate updates, log compression, temp cleanup, report-section metadata and
 * stored-procedure execution.
 */
#region "using"

using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using System.Web;
using System.Web.Configuration;
using System.Web.UI.WebControls;
using capadatos;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using samcore.Modelos.ReportService;
using samcore.Modelos.Utilitario;
using samcore.ReportService;
using SAMMAPI;
using SAMMAPI.Models.Request;
using samm_logica;
using Aplicacion = samcore.Aplicacion;

#endregion

namespace Controllers.Utilitario
{
    /// <summary>
    /// Every method reads the identity and settings fixed at construction; the identity properties
    /// have public setters, so they can also be changed after the object is built.
    /// </summary>
    public class Utilitario : IUtilitario
    {
        #region "Declaración variables"

        /// <summary>
        /// Lookup helper used to turn a reporte_codigo into a report id and to read gen_config,
        /// rep_reporte and rep_campoReporte rows.
        /// </summary>
        private ConsultaBD a_consultaBD;

        /// <summary>
        /// Identity passed to every factory and data-layer call and used in the reporteMasivo
        /// filters; the parameterless constructor leaves these at 0 and null.
        /// </summary>
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        /// <summary>
        /// Base URL of the main web site, used for the logo URL in f_str_definiciones and as the
        /// URI given to temporary archive objects.
        /// </summary>
        private string m_str_sitioSammWeb { get; }

        /// <summary>
        /// URL used both as the base of the info_sammWeb.asmx endpoint and to turn physical report
        /// paths into download links.
        /// </summary>
        private string m_str_sitioSammReportes { get; }
        /// <summary>
        /// Physical root under which the bulk-report folders, log.xml files and zip files are
        /// created beneath archivos\temp.
        /// </summary>
        private string m_str_ubicacionSitioReportes { get; }
        private string m_str_ubicacionSitioPrincipal { get; }

        /// <summary>
        /// Endpoint handed to FabricaReportService together with the token and the main site path.
        /// </summary>
        private string m_str_urlReportService { get; }

        /// <summary>
        /// Trimmed integration selector; only when it equals the numeric value of
        /// enu_tipoIntegracionReporteServices.ReportService is the report-service path taken, and a
        /// missing key leaves it null, which selects the web-service path.
        /// </summary>
        private string m_str_tipoReportServices { get; }

        /// <summary>
        /// Instance helper used only by f_job_calcularTamanoAdjuntos; the other methods call static
        /// MiscelaneaWS members.
        /// </summary>
        private MiscelaneaWS m_miscelaneaWS { get; }

        #endregion

        #region "Declaración propiedades"

        #endregion

        #region "Constructores"

        //Constructor con parametros
        public Utilitario(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            m_str_sitioSammWeb = WebConfigurationManager.AppSettings["sitioSammWeb"];
            // The ?? fallback applies only when the key is absent; a key present with an empty
            // value is kept as empty and does not fall back to sitioSammWeb.
            m_str_sitioSammReportes = WebConfigurationManager.AppSettings["urlSAMMReportes"] ??
                                      WebConfigurationManager.AppSettings["sitioSammWeb"];
            m_str_ubicacionSitioReportes = WebConfigurationManager.AppSettings["ubicacionSitioReportes"] ??
                                           WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
            m_str_ubicacionSitioPrincipal = WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
            m_str_urlReportService = WebConfigurationManager.AppSettings["urlReportService"];
            // ?. keeps the value null when the key is missing, so a missing setting never throws
            // here.
            m_str_tipoReportServices = WebConfigurationManager.AppSettings["tipoReportServices"]?.Trim();
            m_miscelaneaWS = new MiscelaneaWS();
            a_consultaBD = new ConsultaBD();
        }

        /// <summary>
        /// Reads the same settings as the other constructor but sets no identity, so calls that
        /// filter by user run with id 0 and a null eid unless the properties are assigned first.
        /// </summary>
        public Utilitario()
        {
            m_str_sitioSammWeb = WebConfigurationManager.AppSettings["sitioSammWeb"];
            m_str_sitioSammReportes = WebConfigurationManager.AppSettings["urlSAMMReportes"] ??
                                      WebConfigurationManager.AppSettings["sitioSammWeb"];
            m_str_ubicacionSitioReportes = WebConfigurationManager.AppSettings["ubicacionSitioReportes"] ??
                                           WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
            m_str_ubicacionSitioPrincipal = WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
            m_str_urlReportService = WebConfigurationManager.AppSettings["urlReportService"];
            m_str_tipoReportServices = WebConfigurationManager.AppSettings["tipoReportServices"]?.Trim();
            m_miscelaneaWS = new MiscelaneaWS();
            a_consultaBD = new ConsultaBD();
        }
        //Constructor
        #endregion

        #region "Métodos"

        #region "Reporte"
        public string f_str_obtenerReportePDF(string p_str_request)
        {


            // Returns JSON with nombre, ubicacion and base64 on the report-service path, or nombre
            // and base64 on the web-service path; any other outcome ends in the
            // ApplicationException below.
            JObject v_job_reporte = JObject.Parse(p_str_request);
            // Returns an empty string when both required fields are present, otherwise a message
            // that starts with "schema|".
            string v_str_Mensaje = f_str_validarCamposPrincipalesReportePDF(v_job_reporte);

            if (v_str_Mensaje == "")
            {
                // Picks the integration from configuration; the request JSON itself does not
                // influence which path is used.
                if (m_str_tipoReportServices?.Trim() == ((int)enu_tipoIntegracionReporteServices.ReportService).ToString())
                {
                    var t_ser_ReportService = FabricaReportService.obtenerDatosReportService(m_int_idUsuario, m_str_eid, m_str_uid,
                        Global.g_str_token, m_str_ubicacionSitioPrincipal, m_str_urlReportService);
                    // The request is converted into a FiltroReporteModelo (report id, object id,
                    // parameters, table) before generation, so an unknown reporte_codigo throws
                    // from that conversion.
                    ArchivoBaseModel t_ser_Archivo = t_ser_ReportService.f_obj_generarReporte(f_obj_extraerDatosReporte(v_job_reporte));
                    return new JObject() { { "nombre", t_ser_Archivo.Nombre}, { "ubicacion", t_ser_Archivo.Ubicacion }, { "base64", Convert.ToBase64String(t_ser_Archivo.Archivo) } }.ToString();
                }
                else
                {
                    SAMMAPI.SAMM_info.info_sammWeb t_ser_reportes = new SAMMAPI.SAMM_info.info_sammWeb();
                    t_ser_reportes.Url = m_str_sitioSammReportes + "servicios/cli/info_sammWeb.asmx";
                    // The web service gets the raw request text plus user id and eid, and signals
                    // success by returning text that starts with "link|"; any other reply is kept
                    // as the error message.
                    v_str_Mensaje = t_ser_reportes.f_str_pathReporteGeneral(p_str_request, m_int_idUsuario, m_str_eid);
                    string t_str_prefijo = "link|";
                    if (v_str_Mensaje.StartsWith(t_str_prefijo))
                    {
                        // Strips the prefix, for example "link|C:\rep\a.pdf" gives "C:\rep\a.pdf";
                        // the path must be readable by this process because the bytes are loaded
                        // locally.
                        string t_str_path = v_str_Mensaje.Substring(t_str_prefijo.Length, v_str_Mensaje.Length - t_str_prefijo.Length);
                        byte[] bytes = File.ReadAllBytes(t_str_path);
                        string file = Convert.ToBase64String(bytes);
                        // Takes the text after the last backslash as the file name, so
                        // "C:\rep\a.pdf" gives "a.pdf"; with no backslash LastIndexOf is -1 and
                        // the whole path is used.
                        string t_str_nombreReporte = t_str_path.Substring(t_str_path.LastIndexOf("\\") + 1, t_str_path.Length - (t_str_path.LastIndexOf("\\") + 1));
                        return new JObject() { { "nombre", t_str_nombreReporte }, { "base64", file } }.ToString();
                    }
                }
            }

            // Reached when validation failed or the web service replied without the link prefix;
            // the exception carries whichever message was produced.
            throw new ApplicationException(v_str_Mensaje);
        }

        /// <summary>
        /// Always uses the report-service factory, whatever tipoReportServices says, and does all
        /// the work before returning an already completed Task.
        /// </summary>
        public Task<string> f_job_obtenerReportePdfSsrs(int idReporte, int idObjeto)
        {
            IReportService reportService = FabricaReportService.obtenerDatosReportService(
                        m_int_idUsuario,
                        m_str_eid,
                        m_str_uid,
                        Global.g_str_token,
                        m_str_ubicacionSitioPrincipal,
                        m_str_urlReportService
            );

            ArchivoBaseModel reporte = reportService.f_obj_generarReporte(idReporte, idObjeto);

            JObject objReporte = new JObject() { { "nombre", reporte.Nombre }, { "ubicacion", reporte.Ubicacion }, { "base64", Convert.ToBase64String(reporte.Archivo) } };
            // Task.FromResult wraps the finished string; nothing here runs asynchronously.
            return Task.FromResult(objReporte.ToString());
        }

        /// <summary>
        /// Same validation as f_str_obtenerReportePDF but generation is delegated to
        /// fp_str_generarReporte, and the reply omits ubicacion; generation errors arrive as
        /// ApplicationException prefixed with "fp_str_generarReporte : ".
        /// </summary>
        public string f_str_obtenerDocumentoPDF(string p_str_request)
        {
            JObject v_job_reporte = JObject.Parse(p_str_request);
            string v_str_Mensaje = f_str_validarCamposPrincipalesReportePDF(v_job_reporte);
            if (v_str_Mensaje == "")
            {
                ArchivoBaseModel reporte = fp_str_generarReporte(p_str_request);

                return new JObject() { { "nombre", reporte.Nombre }, { "base64", Convert.ToBase64String(reporte.Archivo) } }.ToString();
            }
            throw new ApplicationException(v_str_Mensaje);
        }

        /// <summary>
        /// Collects one message per missing field, each ending in ';', then adds "schema|" once;
        /// with both fields missing the result is "schema|" followed by both messages. An empty
        /// JSON array prints as "[]", so an empty campoReporte array passes this check.
        /// </summary>
        private string f_str_validarCamposPrincipalesReportePDF(JObject p_job_json)
        {
            string v_str_Error = "";

            if (p_job_json["reporte_codigo"] == null || p_job_json["reporte_codigo"].ToString() == "")
            {
                v_str_Error += "Es necesario el campo reporte_codigo no vacio/null;";
            }

            if (p_job_json["campoReporte"] == null || p_job_json["campoReporte"].ToString() == "")
            {
                v_str_Error += "Es necesario el campo campoReporte no vacio/null;";
            }

            if (v_str_Error != "")
                v_str_Error = "schema|" + v_str_Error;

            return v_str_Error;
        }
        #endregion

        #region "Peticiones"
        /// <summary>
        /// Reads the whole file at the given path as text; it supplies the stored request body for
        /// f_str_reenviarPeticiones.
        /// </summary>
        private string f_str_json( string p_str_path)
        {

            StreamReader objReader = new StreamReader(p_str_path);
            string json= objReader.ReadToEnd();

            return json;
        }
        /// <summary>
        /// Posts a Username/Password JSON body to urlAPI plus "api/login/authenticate" and returns
        /// the raw response body; it returns "" when there is no response stream and the URL plus
        /// the error text on a WebException. Errors while writing the body happen before the try
        /// and propagate.
        /// </summary>
        private string f_token(string p_usr, string p_pwd)
        {
            string v_url = WebConfigurationManager.AppSettings["urlAPI"] + "api/login/authenticate";

            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(v_url);
            request.Method = "POST";
            request.ContentType = "application/json";
            request.Accept = "application/json";

            using (StreamWriter sw = new StreamWriter(request.GetRequestStream()))
            {
                sw.Write("{\"Username\": \"" + p_usr + "\",\"Password\": \"" + p_pwd + "\"}");
                sw.Flush();
                sw.Close();
            }

            string strResponse = "";
            try
            {
                using (WebResponse response = request.GetResponse())
                {
                    using (Stream strReader = response.GetResponseStream())
                    {
                        if (strReader == null) return "";
                        using (StreamReader objReader = new StreamReader(strReader))
                        {
                            strResponse = objReader.ReadToEnd();
                        }
                    }
                }
            }
            catch (WebException ex)
            {
                return v_url + " " + ex.Message;
            }

            return strResponse;
        }
        /// <summary>
        /// Resends every row of v_peticionesReenviar: each row supplies a target URL (URLlimpia),
        /// an id and the path of a saved JSON body (rutaJSON). The result is a JSON array with
        /// either {respuesta, id_peticion} or {error, url} per row.
        /// </summary>
        public string f_str_reenviarPeticiones()
        {
            JArray datos = new JArray();

            string url = "";
            string strRes = "";

            HttpWebRequest request;
            string json = "";
            string id_peticion = "";
            var dtb_peticiones = capadatos.samm_datos.tablas.f_dtt_ejecutarcomando("select * from v_peticionesReenviar");
            foreach (DataRow registro in dtb_peticiones.Rows)
            {
                url = registro["URLlimpia"].ToString();
                id_peticion = registro["id"].ToString();
                request = (HttpWebRequest)WebRequest.Create(url);
                json = f_str_json(registro["rutaJSON"].ToString());
                request.Method = "POST";
                request.ContentType = "application/json";
                request.Accept = "application/json";
                // The header value is a user:password pair encoded as ISO-8859-1 bytes and then
                // Base64, which is the form Basic authentication expects.
                string credentials = Convert.ToBase64String(Encoding.GetEncoding("ISO-8859-1").GetBytes("USUARIO_SOPORTE:CLAVE_SOPORTE"));
                request.Headers.Add("Authorization", "Basic " + credentials);

                using (StreamWriter sw = new StreamWriter(request.GetRequestStream()))
                {
                    sw.Write(json);
                    sw.Flush();
                    sw.Close();
                }

                try
                {
                    using (WebResponse response = request.GetResponse())
                    {
                        using (Stream strReader = response.GetResponseStream())
                        {
                            // An empty response stream makes the whole method return "" at once,
                            // dropping the entries already gathered and skipping the remaining
                            // rows.
                            if (strReader == null) return "";
                            using (StreamReader objReader = new StreamReader(strReader))
                            {
                                string responseService = objReader.ReadToEnd();
                                responseService = responseService.Replace("\"", "");
                                // Double quotes and the Error tags are removed so the reply can
                                // sit inside the JSON string literal built on the next line; for
                                // example "<Error>bad</Error>" becomes "bad".
                                responseService = responseService.Replace("<Error>","").Replace("</Error>","").Replace("<", "").Replace("/>", "");
                                datos.Add(JObject.Parse("{\"respuesta\":\"" + responseService + "\",\"id_peticion\":\"" + id_peticion + "\"}"));
                            }
                        }
                    }
                }
                catch (WebException ex)
                {
                    // Only WebException is caught, so the loop continues to the next row; a
                    // missing JSON file or another exception type ends the method with that
                    // exception.
                    datos.Add(JObject.Parse("{\"error\":\"" + ex.Message + "\",\"url\":\"" +url + "\"}"));
                }

            }
            strRes = datos.ToString();
            return strRes;
        }

        #endregion

        #region "Utilitario"
        /// <summary>
        /// Expects an object whose first property name is the target table and whose value is an
        /// array of documents with id, codigo, descripcion, base64 and nombre. Each document is
        /// stored under &lt;ubicacionSitioPrincipal&gt;\archivos\&lt;tabla&gt;\&lt;id&gt;\, for
        /// example {"mitabla":[{"id":5,...}]} goes to ...\archivos\mitabla\5\. The reply holds one
        /// result entry per document.
        /// </summary>
        public string f_str_subirAdjunto(string p_str_request)
        {
            string estado;
            bool esPrincipal;
            string tipoArchivo;
            JArray jsonResult = new JArray();

            IArchivo archivo = FabricaArchivo.f_obj_obtenerArchivo(m_int_idUsuario, m_str_eid, m_str_uid);

            var ubicacion = ConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
            JObject request = JObject.Parse(p_str_request);
            // Only the first property is read; any further properties in the request object are
            // ignored.
            var tabla = ((JProperty)request.First).Name;
            JArray documentos = new JArray();
            JArray req = JArray.Parse(request[tabla].ToString());
            foreach (JObject objtDoc in req)
            {
                tipoArchivo = objtDoc["codigo"]?.ToString();
                // A document counts as principal only when codigo is exactly "PRINCIPAL"; a
                // missing codigo gives null and therefore false.
                esPrincipal = tipoArchivo == "PRINCIPAL" ? true : false;
                estado = archivo.f_str_cargarArchivo((int)objtDoc["id"], tabla, objtDoc["descripcion"].ToString(), objtDoc["base64"].ToString(), objtDoc["nombre"].ToString(), String.Format("{0}\\archivos\\{1}\\{2}\\",ubicacion, tabla, objtDoc["id"] ),esPrincipal, m_int_idUsuario, m_str_uid, m_str_eid);
                // An empty or whitespace reply from the upload counts as success and becomes
                // "ok|<descripcion>"; any other text is passed through as the outcome.
                if (String.IsNullOrWhiteSpace(estado)){
                    estado = String.Format("ok|{0}",objtDoc["descripcion"]);
                }
                jsonResult.Add(MiscelaneaWS.f_job_definirRespuesta(tipoArchivo, estado));
            }
            return jsonResult.ToString();
        }

        /// <summary>
        /// Builds a definitions object whose keys depend on the lower-cased app name: img for
        /// sammapplogistica, paginasolicitud and hotsite; pdfReporte for sammapplogistica,
        /// appcliente and hotsite; rol and secciones for sammapplogistica and hotsite; labels,
        /// fechaModRepuestos and urlAPI only for hotsite; esTextoEnriquecido for every app. For
        /// example "AppCliente" yields pdfReporte and esTextoEnriquecido. A null app name throws at
        /// ToLowerInvariant.
        /// </summary>
        public string f_str_definiciones(string p_str_app)
        {
            var job_estructura = new JObject();
            string app = p_str_app.ToLowerInvariant();
            string appHotsite = enu_aplicacion.hotsite.ToString().ToLowerInvariant();
            bool esLog = app == "sammapplogistica";
            bool esSolPage = app == "paginasolicitud";
            bool esAppMov = app == "appcliente";
            bool esLogHot = app == appHotsite;
            bool esComun = esLog || esSolPage || esLogHot;
            bool esAppMovEmp = esLog || esAppMov || esLogHot;
            bool esLogEmp = esLog || esLogHot;

            if (esComun)
            {
                job_estructura["img"] = m_str_sitioSammWeb + "images/interfaz/logoempresa.png";
            }

            if (esAppMovEmp)
            {
                // The formatoOT mobile parameter holds a report id as text.
                var v_int_idReporte = Aplicacion.f_str_parametroGeneral("formatoOT", "mobile", m_str_eid);
                if (!int.TryParse(v_int_idReporte, out int p_int_idReporte))
                {
                    // When the parameter is not an integer, only hotsite gets an explicit null
                    // pdfReporte; sammapplogistica and appcliente get no key at all.
                    if (esLogHot)
                    {
                        job_estructura["pdfReporte"] = null;
                    }
                }
                else if (!esLog || p_int_idReporte > 0)
                {
                    job_estructura["pdfReporte"] = new capadatos.samm_datos.rep_reporte(p_int_idReporte, -1).a_str_reporte_codigo;
                }
            }
            if (esLogEmp)
            {
                Usuario objUsuario = new Usuario(m_int_idUsuario, m_str_eid, m_str_uid);
                IDiarioTecnico objDiario = FabricaDiarioTecnico.f_obj_obtenerDiario(m_int_idUsuario, m_str_eid, m_str_uid);
                job_estructura["rol"] = objUsuario.f_str_rolApp();
                job_estructura["secciones"] = objDiario.f_str_seccionesReporte();
            }
            if (esLogHot)
            {
                job_estructura["lbltrabajos"] = Aplicacion.f_str_textoRecurso("res_metadata", "ort_reportetecnico_trabajos");
                job_estructura["lblcompromisos"] = Aplicacion.f_str_textoRecurso("res_metadata", "ort_reportetecnico_compromisos");
                job_estructura["lblrecomendaciones"] = Aplicacion.f_str_textoRecurso("res_metadata", "ort_reportetecnico_recomendaciones");
                // A 14-digit local timestamp in invariant culture, produced on every call.
                job_estructura["fechaModRepuestos"] = DateTime.Now.ToString("yyyyMMddHHmmss", CultureInfo.InvariantCulture);
                job_estructura["urlAPI"] = WebConfigurationManager.AppSettings["urlAPI"];
            }
            string textoEnriquecido = Aplicacion.f_str_parametroGeneral(enu_config.esTextoEnriquecido.ToString(), "ots", m_str_eid);
            // True only when the parameter is exactly "1"; any other value, including empty, gives
            // false.
            job_estructura["esTextoEnriquecido"] = (textoEnriquecido == "1");
            return job_estructura.ToString();
        }

        /// <summary>
        /// Updates the exchange rate at most once per day: the superfinancieraTrm config row's
        /// valor is a currency id, and when that currency has no active row modified today, the
        /// rate for today is queried from the TCRM web service and passed to f_str_cambioTrm.
        /// </summary>
        public void s_actualizarTRM()
        {
            string v_str_fecha = DateTime.Now.ToString("yyyy-MM-dd");//Formato requerido por la superfinanciera
            DataTable v_dtt_parametroModoActualizacion = capadatos.samm_datos.gen_config.f_dttgen_configes("config = 'superfinancieraTrm' and modulo = 'general' and  active = 1", "", "", m_str_eid);
            // A valor of 0 or less disables the update; a non-numeric valor makes Convert.ToInt32
            // throw.
            if (v_dtt_parametroModoActualizacion.Rows.Count > 0 && Convert.ToInt32(v_dtt_parametroModoActualizacion.Rows[0]["valor"]) > 0)
            {
                // CONVERT style 120 truncated to 10 characters gives yyyy-MM-dd, so the filter
                // compares only the calendar day of the last change with today.
                DataTable v_dtt_monedasActivas = capadatos.samm_datos.gen_moneda.f_dttgen_monedas("id = " + v_dtt_parametroModoActualizacion.Rows[0]["valor"].ToString() + " and active = 1  and CONVERT(VARCHAR(10),fechaModificacion,120) = '" + DateTime.Now.ToString("yyyy-MM-dd").ToString() + "'", "", "", m_str_eid);
                if (v_dtt_monedasActivas.Rows.Count == 0)
                {
                    // ServicePointManager.SecurityProtocol is process-wide, so this also affects
                    // later outgoing connections in the same process.
                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
                    SAMMAPI.TCRMServicesWebService.TcrmServicesInterfaceClient v_ser_trmSuperFinanciera = new SAMMAPI.TCRMServicesWebService.TcrmServicesInterfaceClient();
                    SAMMAPI.TCRMServicesWebService.tcrmResponse v_tcm_respuesta = new SAMMAPI.TCRMServicesWebService.tcrmResponse();
                    v_tcm_respuesta = v_ser_trmSuperFinanciera.queryTCRM(DateTime.Now.ToString("yyyy-MM-dd"));
                    float v_tcm_trmSuperFinanciera = v_tcm_respuesta.value;

                    IMoneda v_obj_monedaStatic = FabricaMoneda.obtenerMoneda(m_int_idUsuario, m_str_eid);
                    // float.ToString uses the current culture, so the decimal separator passed on
                    // depends on the server's culture settings.
                    string v_tcm_actualizacionTRM = v_obj_monedaStatic.f_str_cambioTrm(v_tcm_trmSuperFinanciera.ToString());

                }
            }
        }

        #endregion

        #region "Reporte masivo" 
        /// <summary>
        /// Runs the single-report validation and then adds tabla and filtro checks; filtro may be
        /// empty but not missing. The inner result already carries "schema|", so with
        /// reporte_codigo and tabla both missing the text becomes "schema|schema|" plus both
        /// messages.
        /// </summary>
        private string f_str_validarCamposPrincipalesReporteMasivo(JObject p_job_json)
        {
            string v_str_Error = "";
            v_str_Error += f_str_validarCamposPrincipalesReportePDF(p_job_json);
            if (p_job_json["tabla"] == null || p_job_json["tabla"].ToString() == "")
            {
                v_str_Error += "Es necesario el campo tabla no vacio/null;";
            }

            if (p_job_json["filtro"] == null)
            {
                v_str_Error += "Es necesario el campo filtro no vacio/null;";
            }

            if (v_str_Error != "")
                v_str_Error = "schema|" + v_str_Error;

            return v_str_Error;
        }

        private DataTable fp_dtt_consultarRegistros(JObject p_job_json)
        {
            // filtro arrives URL-encoded and is decoded here, for example "active%3D1" becomes
            // "active=1".
            string v_str_filtroDecodificado = HttpUtility.UrlDecode(p_job_json["filtro"].ToString());
            return fp_dtt_consultarRegistros(p_job_json["tabla"].ToString(), v_str_filtroDecodificado);
        }

        private DataTable fp_dtt_consultarRegistros(string p_str_tabla, string p_str_filtro)
        {
            // Selects id, <tabla>_prefijo as prefijo, <tabla>_documento_numero as numero and an
            // empty resultado column; for tabla "abc" the column list is "id,abc_prefijo
            // prefijo,abc_documento_numero numero,'' resultado". The empty resultado marks a
            // record as not yet processed.
            DataTable v_dtt_respuesta = samm_logica.Aplicacion.f_dtt_datosXtabla(p_str_tabla, p_str_filtro, "id," + p_str_tabla + "_prefijo prefijo," + p_str_tabla + "_documento_numero numero,'' resultado", m_str_eid);
            // The name "registro" is what the progress, result-recording and loop code look the
            // table up by.
            v_dtt_respuesta.TableName = "registro";
            return v_dtt_respuesta;
        }

        private void sp_asignarParametroReporteMasivo(ref DataTable p_dtt_configuracion, string p_str_parametro, string p_str_valor)
        {
            // Appends one parameter/valor row to the end of the configuration table.
            p_dtt_configuracion.Rows.Add(p_dtt_configuracion.NewRow());
            p_dtt_configuracion.Rows[p_dtt_configuracion.Rows.Count - 1]["parametro"] = p_str_parametro;
            p_dtt_configuracion.Rows[p_dtt_configuracion.Rows.Count - 1]["valor"] = p_str_valor;
        }

        /// <summary>
        /// Builds the "configuracion" key/value table; the key names written here (rutaCompresion,
        /// reporteCodigo, nombreUsuario, filtro, tabla, detalleAvance) are the ones later read and
        /// updated by name.
        /// </summary>
        private DataTable fp_dtt_generaTablaConfiguracionReporteMasivo(string p_str_rutaComprension, string p_str_reporteCodigo, string p_str_nombreUsuario, string p_str_filtro, string p_str_tabla, string p_str_avance)
        {
            DataTable v_dtt_respuesta = new DataTable("configuracion");
            v_dtt_respuesta.Columns.Add("parametro");
            v_dtt_respuesta.Columns.Add("valor");

            sp_asignarParametroReporteMasivo(ref v_dtt_respuesta, "rutaCompresion", p_str_rutaComprension);
            sp_asignarParametroReporteMasivo(ref v_dtt_respuesta, "reporteCodigo", p_str_reporteCodigo);
            sp_asignarParametroReporteMasivo(ref v_dtt_respuesta, "nombreUsuario", p_str_nombreUsuario);
            sp_asignarParametroReporteMasivo(ref v_dtt_respuesta, "filtro", p_str_filtro);
            sp_asignarParametroReporteMasivo(ref v_dtt_respuesta, "tabla", p_str_tabla);
            sp_asignarParametroReporteMasivo(ref v_dtt_respuesta, "detalleAvance", p_str_avance);

            v_dtt_respuesta.TableName = "configuracion";
            return v_dtt_respuesta;
        }

        /// <summary>
        /// Returns the working set for a bulk run. With no in-progress record for this user, a
        /// fresh run queries the records, saves the configuration and inserts the tracking record.
        /// Otherwise the stored configuration XML is reloaded and the records are queried again
        /// above the last processed id.
        /// </summary>
        private DataSet fp_ds_generarDetalleReporteMasivo(JObject p_job_json)
        {
            string v_str_rutaServer = m_str_ubicacionSitioReportes;
            string v_str_rutaComprension = v_str_rutaServer + "\\archivos\\temp\\" + DateTime.Now.ToString("yyyyMMddHHmmss");
            string v_str_xmlxonfiguracionReg = string.Empty;
            string v_str_filtroxConfig = string.Empty;
            DataSet v_ds_respuesta = new DataSet();

            //Validar si no existen registros en BD
            Directory.CreateDirectory(v_str_rutaComprension);
            // Both values stay empty unless exactly one in-progress record exists for the user,
            // which is what selects the fresh-start branch.
            sp_obtenerconfiguracionPerdida(ref v_str_xmlxonfiguracionReg, ref v_str_filtroxConfig);
            if (string.IsNullOrEmpty(v_str_xmlxonfiguracionReg) && string.IsNullOrEmpty(v_str_filtroxConfig))
            {
                v_ds_respuesta.Tables.Add(fp_dtt_consultarRegistros(p_job_json).Copy());
                // The registro table is added before this call on purpose, because the progress
                // text reads Tables["registro"].
                v_ds_respuesta.Tables.Add(fp_dtt_generaTablaConfiguracionReporteMasivo(v_str_rutaComprension,
                    p_job_json["reporte_codigo"].ToString(), p_job_json["nombreUsuario"].ToString(),
                    p_job_json["filtro"].ToString(),
                    p_job_json["tabla"].ToString(),fp_str_obtenerAvanceReporteMasivo(v_ds_respuesta)).Copy());
                // The first saved XML still includes the registro rows; later progress updates
                // save only the configuration.
                fp_str_registrarConfiguracionReporteMasivo(v_ds_respuesta);
            }
            else
            {
                StringReader v_sr = new StringReader(v_str_xmlxonfiguracionReg);
                // Loads the configuration (and registro, if it was saved) from the stored XML.
                v_ds_respuesta.ReadXml(v_sr);
                if (!string.IsNullOrEmpty(fp_str_obtenerValorParametroReporteMasivo(v_ds_respuesta, "filtro")))
                {
                    // Joins the stored filter with the id limit, for example "active=1" and "
                    // id>42" give "active=1 and  id>42". The stored filter is the request's filtro
                    // as received, without the URL decoding done on a fresh start.
                    v_str_filtroxConfig = fp_str_obtenerValorParametroReporteMasivo(v_ds_respuesta, "filtro") + " and " + v_str_filtroxConfig;
                }

                // After the first progress update the stored XML no longer holds registro, so the
                // remaining records are fetched again with the combined filter.
                if (!v_ds_respuesta.Tables.Contains("registro"))
                {
                    v_ds_respuesta.Tables.Add(fp_dtt_consultarRegistros(
                        fp_str_obtenerValorParametroReporteMasivo(v_ds_respuesta, "tabla"),
                        v_str_filtroxConfig
                    ).Copy());
                }
            }

            return v_ds_respuesta;
        }

        /// <summary>
        /// Counts registro rows by resultado: 'ok' as created, any other non-empty text as an
        /// inconsistency, and '' as pending. Progress is (created + inconsistencies) / total × 100,
        /// rounded to 2 decimals; 8 rows with 5 ok, 1 error and 2 empty give 75. The result stays 0
        /// when there are no rows.
        /// </summary>
        private string fp_str_obtenerAvanceReporteMasivo(DataSet p_ds_reporte)
        {
            string v_str_mensajeAvance = "Total registros: {0}" +
                                         Environment.NewLine + " Reportes creados: {1}" +
                                         Environment.NewLine + " Reportes con inconsistencias: {2}" +
                                         Environment.NewLine + " Reporte faltantes: {3}" +
                                         Environment.NewLine + " Porc.avance: {4}";
            double v_dbl_totalRegistros=0;
            double v_dbl_totalReportesCreados = 0;
            double v_dbl_totaleporteConInconsistencias = 0;
            double v_dbl_totalltaltantes = 0;
            double v_dbl_porcAvance = 0;

            v_dbl_totalRegistros = p_ds_reporte.Tables["registro"].Rows.Count;
            v_dbl_totalReportesCreados= p_ds_reporte.Tables["registro"].Select("resultado='ok'").Length;
            v_dbl_totaleporteConInconsistencias = p_ds_reporte.Tables["registro"].Select("resultado<>'ok' and resultado<>''").Length;
            v_dbl_totalltaltantes = p_ds_reporte.Tables["registro"].Select("resultado=''").Length;

            if (v_dbl_totalRegistros > 0)
            {
                v_dbl_porcAvance = ((v_dbl_totalReportesCreados + v_dbl_totaleporteConInconsistencias) / v_dbl_totalRegistros)*100;
                v_dbl_porcAvance = Math.Round(v_dbl_porcAvance, 2);
            }

            // Every space in the final text is replaced with '#', so "Total registros: 8" becomes
            // "Total#registros:#8"; the line breaks are kept.
            return string.Format(v_str_mensajeAvance, v_dbl_totalRegistros.ToString(), v_dbl_totalReportesCreados.ToString(),
                v_dbl_totaleporteConInconsistencias.ToString(), v_dbl_totalltaltantes.ToString(), v_dbl_porcAvance.ToString()).Replace(" ","#");
        }

        /// <summary>
        /// Inserts the tracking record with esExitosa false and code "reporteMasivo"; that
        /// combination is what the in-progress, cancel and other-user checks search for, and the
        /// dataset XML is kept in mensajeRespuesta.
        /// </summary>
        private string fp_str_registrarConfiguracionReporteMasivo(DataSet p_ds_detalleReporteMasivo)
        {
            string v_str_detalleReporteMasivoXML = p_ds_detalleReporteMasivo.GetXml();
            capadatos.samm_datos.seg_registroPeticion v_dtb_registroPeticion = new capadatos.samm_datos.seg_registroPeticion(m_int_idUsuario);
            v_dtb_registroPeticion.a_int_id_usuario = m_int_idUsuario;
            v_dtb_registroPeticion.a_bol_esExitosa = false;
            v_dtb_registroPeticion.a_str_aplicacion = "APIREPAMASIVO";
            v_dtb_registroPeticion.a_str_registroPeticion_codigo = "reporteMasivo";
            v_dtb_registroPeticion.a_str_mensajeRespuesta = v_str_detalleReporteMasivoXML;

            return v_dtb_registroPeticion.f_strInsertar(m_str_uid, m_str_eid, null);
        }

        private string fp_str_actualizaEstadoReporteMasivo( string p_str_idActual, string p_str_xmlConfiguracion)
        {
            DataTable v_dtb_reportes = capadatos.samm_datos.seg_registroPeticion.f_dttseg_registroPeticiones(
                "registroPeticion_codigo ='reporteMasivo' and active=1 and esexitosa=0 and id_usuario=" +
                m_int_idUsuario, "", "", m_str_eid);

            // Updates only when exactly one in-progress record exists for the user; zero or
            // several leave the database untouched and return the message below.
            if (v_dtb_reportes.Rows.Count == 1)
            {
                capadatos.samm_datos.seg_registroPeticion v_dtb_registroPeticion =
                    new capadatos.samm_datos.seg_registroPeticion(Convert.ToInt32(v_dtb_reportes.Rows[0]["id"]),
                        m_int_idUsuario);
                // registroPeticion keeps the last processed id, which
                // sp_obtenerconfiguracionPerdida turns into the " id>N" resume filter.
                v_dtb_registroPeticion.a_str_registroPeticion = p_str_idActual;
                v_dtb_registroPeticion.a_str_mensajeRespuesta = p_str_xmlConfiguracion;
                return v_dtb_registroPeticion.f_strActualizar(null);
            }

            return "No existe registro en BD de reportes masivos en proceso";
        }

        /// <summary>
        /// Fills both ref values only when the user has exactly one in-progress record; otherwise
        /// the caller's values are left as they were.
        /// </summary>
        private void sp_obtenerconfiguracionPerdida(ref string p_str_xmlconfiguracion, ref string p_str_filtroAdicional)
        {
            DataTable v_dtb_reportes = capadatos.samm_datos.seg_registroPeticion.f_dttseg_registroPeticiones(
                "registroPeticion_codigo ='reporteMasivo' and active=1 and esexitosa=0 and id_usuario=" +
                m_int_idUsuario, "", "", m_str_eid);

            if (v_dtb_reportes.Rows.Count == 1)
            {
                Int64 v_int_idActual;
                // Builds " id>N" from the stored last id, falling back to " id>0" when that value
                // is missing or not numeric.
                p_str_filtroAdicional = " id>" +
                                        (Int64.TryParse(v_dtb_reportes.Rows[0]["registroPeticion"].ToString(),
                                            out v_int_idActual)
                                            ? v_dtb_reportes.Rows[0]["registroPeticion"].ToString()
                                            : "0");
                p_str_xmlconfiguracion = v_dtb_reportes.Rows[0]["mensajeRespuesta"].ToString();
            }
        }

        /// <summary>
        /// p_str_respuesta is either the path of a generated file or an error message. An existing
        /// file marks the row "ok" and is copied into rutaCompresion; anything else is stored as
        /// resultado and appended to log.txt as "&lt;prefijo&gt;-&lt;numero&gt;|&lt;message&gt;",
        /// for example prefijo "A", numero 12 and "fallo" give "A-12|fallo".
        /// </summary>
        private void s_registrarResultadoReporte(string p_str_id, string p_str_respuesta, ref DataSet p_ds_reporteMasivo)
        {
            foreach (DataRow v_dtt_registro in p_ds_reporteMasivo.Tables["registro"].Select("id ='" + p_str_id + "'",
                "id asc"))
            {
                string v_str_rutaComprension = fp_str_obtenerValorParametroReporteMasivo(p_ds_reporteMasivo,
                    "rutaCompresion");
                // Because resultado receives the message itself, a failed row counts as an
                // inconsistency in the progress text rather than as pending.
                v_dtt_registro["resultado"] = File.Exists(p_str_respuesta) ? "ok" : p_str_respuesta;
                if (File.Exists(p_str_respuesta))
                {   
                    byte[] v_bte_archivo = File.ReadAllBytes(p_str_respuesta);
                    string v_str_nombreArchivo = p_str_respuesta.Split('\\')[p_str_respuesta.Split('\\').Length-1].ToString();
                    File.WriteAllBytes(v_str_rutaComprension + "\\" + v_str_nombreArchivo, v_bte_archivo);
                }
                else
                {
                    File.AppendAllText(v_str_rutaComprension + "\\log.txt", v_dtt_registro["prefijo"] + "-" + v_dtt_registro["numero"] +
                        "|" + p_str_respuesta + Environment.NewLine);
                }

                string v_dtb_avance=fp_str_obtenerAvanceReporteMasivo(p_ds_reporteMasivo);
                fp_str_asignarValorParametroReporteMasivo(ref p_ds_reporteMasivo, "detalleAvance", v_dtb_avance);
                // The copy without registro is what gets saved, so the stored XML holds only the
                // configuration plus progress, and resuming depends on the id saved alongside it.
                DataSet v_dtb_detalleReporteMasivo = p_ds_reporteMasivo.Copy();
                v_dtb_detalleReporteMasivo.Tables.Remove("registro");
                fp_str_actualizaEstadoReporteMasivo(p_str_id, v_dtb_detalleReporteMasivo.GetXml());
            }
        }

        /// <summary>
        /// Reads the object id from campoReporte[0].valor and the report id from reporte_codigo,
        /// then generates through the report service or the web service depending on configuration.
        /// Errors inside the try come back as ApplicationException prefixed with
        /// "fp_str_generarReporte : "; parsing and lookup errors before it propagate unchanged.
        /// </summary>
        private ArchivoBaseModel fp_str_generarReporte(string p_str_request)
        {
            JObject v_job_reporte = JObject.Parse(p_str_request);
            int v_int_idObjeto = (int)v_job_reporte.SelectToken("campoReporte")[0].SelectToken("valor");
            // The lookup runs before the branch, so a failing lookup stops either integration
            // path.
            int v_int_idReporte = a_consultaBD.f_int_buscarValor("reporte_codigo", v_job_reporte.SelectToken("reporte_codigo").ToString(), "rep_reporte");
            try
            {
                ArchivoBaseModel objArchivo;
                if (m_str_tipoReportServices?.Trim() == ((int)enu_tipoIntegracionReporteServices.ReportService).ToString())
                {
                    IReportService reportService = FabricaReportService.obtenerDatosReportService(
                        m_int_idUsuario,
                        m_str_eid,
                        m_str_uid,
                        Global.g_str_token,
                        m_str_ubicacionSitioPrincipal,
                        m_str_urlReportService
                    );

                    objArchivo = reportService.f_obj_generarReporte(f_obj_extraerDatosReporte(v_job_reporte));
                }
                else
                {
                    SAMMAPI.SAMM_info.info_sammWeb v_ser_reportes = new SAMMAPI.SAMM_info.info_sammWeb();
                    v_ser_reportes.Url = m_str_sitioSammReportes + "servicios/cli/info_sammWeb.asmx";
                    // The web service returns a server file path; the name is the text after the
                    // last backslash, and the bytes are read from that path on this machine.
                    string v_str_fichero = v_ser_reportes.f_str_pathReporteById(v_int_idObjeto, v_int_idReporte, m_str_eid);
                    string v_str_nombrearchivo = v_str_fichero.Substring(v_str_fichero.LastIndexOf("\\") + 1,
                        v_str_fichero.Length - (v_str_fichero.LastIndexOf("\\") + 1));
                    objArchivo = new ArchivoBaseModel()
                    {
                        Nombre = v_str_nombrearchivo,
                        Ubicacion = v_str_fichero,
                        Archivo = File.ReadAllBytes(v_str_fichero)
                    };

                }
                return objArchivo;
            }
            catch (Exception ex)
            {
                throw new ApplicationException("fp_str_generarReporte : " + ex.Message);
            }
        }

        /// <summary>
        /// Loads the whole file into memory and returns a reader over the text; read failures are
        /// rethrown with "No se pudo leer &lt;path&gt;" and the original as inner exception.
        /// </summary>
        private StringReader xmlSR(string p_str_pathArchivo)
        {
            string xmlin = "";
            try
            {
                StreamReader sr = new StreamReader(p_str_pathArchivo);
                xmlin = sr.ReadToEnd();
                sr.Close();
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("No se pudo leer {0}. {1}", p_str_pathArchivo, ex.Message), ex);
            }
            return new StringReader(xmlin);
        }

        /// <summary>
        /// Generates one record's report through f_str_pathReporteDocumento, moves the file into
        /// the run folder and appends an id/estado/mensaje row to that folder's log.xml. It has no
        /// await, so it finishes synchronously before returning its Task.
        /// </summary>
        private async Task fp_str_generarReporteAsync(string p_str_request,string p_str_dir )
        {
            DataSet iDSet = new DataSet();
            string i_strLog = m_str_ubicacionSitioReportes + "/archivos/temp/" + p_str_dir + "/log.xml";
            string i_strEstado = "FALLO";

            // The schema-only log file is created on first use so that Tables[0] exists with id,
            // estado and mensaje columns when it is read back.
            if (!File.Exists(i_strLog))
            {
                fp_dtt_estructura(i_strLog);
            }
            iDSet.ReadXml(xmlSR(i_strLog), XmlReadMode.Auto);

            JObject v_job_reporte = JObject.Parse(p_str_request);
            SAMMAPI.SAMM_info.info_sammWeb i_ws;
            i_ws = new SAMMAPI.SAMM_info.info_sammWeb();
            i_ws.Url = m_str_sitioSammReportes + "servicios/cli/info_sammWeb.asmx";
            int i_intId = (int)v_job_reporte.SelectToken("campoReporte")[0].SelectToken("valor");
            var consulta = new ConsultaBD();
            int i_intReportcodigo = consulta.f_int_buscarValor("reporte_codigo", v_job_reporte.SelectToken("reporte_codigo").ToString(), "rep_reporte");
            string i_strReporteRuta = string.Empty;
            try
            {
                i_strReporteRuta = i_ws.f_str_pathReporteDocumento(i_intId, i_intReportcodigo, m_str_eid);
                if (File.Exists(i_strReporteRuta))
                {
                    // Moves the file into the run folder, for example ...\archivos\temp\r.pdf goes
                    // to ...\archivos\temp\<dir>\r.pdf. If the file is missing, estado stays FALLO
                    // and mensaje holds the returned path.
                    System.IO.File.Move(i_strReporteRuta, i_strReporteRuta.Replace("archivos\\temp", "archivos\\temp\\" + p_str_dir));
                    i_strEstado = "OK";
                }
            }
            catch (Exception ex)
            {
                // On an exception the message replaces the path so the log row records the error
                // text.
                i_strReporteRuta = ex.Message;
            }
            DataRow iRegistro = iDSet.Tables[0].NewRow();
            iRegistro["id"] = i_intId;
            iRegistro["estado"] = i_strEstado;
            iRegistro["mensaje"] = i_strReporteRuta;
            iDSet.Tables[0].Rows.Add(iRegistro);
            // Rewrites the whole log with the new row added; calls for the same folder must not
            // overlap, since each one reads and then rewrites the file.
            iDSet.WriteXml(i_strLog);
        }

        /// <summary>
        /// Per-record step of the background bulk run: posts a one-field report request to this
        /// API's /api/util/documentopdf with the caller's token, takes nombre from the JSON reply,
        /// moves that file from archivos\temp into the run folder and logs the outcome. It has no
        /// await, so it completes synchronously.
        /// </summary>
        private async Task fp_generarReporteAsync(string p_str_request, string p_str_dir, string p_str_authToken)
        {
            DataSet iDSet = new DataSet();
            string i_strEstado = "FALLO";
            string i_strLog = m_str_ubicacionSitioReportes + "/archivos/temp/" + p_str_dir + "/log.xml";

            if (!File.Exists(i_strLog))
            {
                fp_dtt_estructura(i_strLog);
            }
            iDSet.ReadXml(xmlSR(i_strLog), XmlReadMode.Auto);

            JObject v_job_reporte = JObject.Parse(p_str_request);
            int i_intId = (int)v_job_reporte.SelectToken("campoReporte")[0].SelectToken("valor");

            string i_strUrlGenerarPDF = WebConfigurationManager.AppSettings["urlAPI"] + "/api/util/documentopdf";
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create(i_strUrlGenerarPDF);
            request.Headers.Add("Authorization", p_str_authToken);
            request.Method = "POST";
            request.ContentType = "application/json";
            request.Accept = "application/json";
            using (StreamWriter sw = new StreamWriter(request.GetRequestStream()))
            {
                // The body uses the same shape as f_str_obtenerDocumentoPDF expects, with the
                // object id sent as a string.
                sw.Write("{\"reporte_codigo\": \"" + v_job_reporte.SelectToken("reporte_codigo").ToString() + "\",\"campoReporte\": [" +
                         "{\"campo\": \"id\",\"valor\": \"" + i_intId + "\"}]}");
                sw.Flush();
                sw.Close();
            }

            string v_str_Respuesta = "";
            string i_strReporteRuta = "";
            try
            {
                using (WebResponse response = request.GetResponse())
                {
                    using (Stream strReader = response.GetResponseStream())
                    {
                        // With no response stream the method returns without writing a log row, so
                        // that record never appears in log.xml.
                        if (strReader == null) return;
                        using (StreamReader objReader = new StreamReader(strReader))
                        {
                            v_str_Respuesta = objReader.ReadToEnd();
                            // OK here only means the HTTP call returned a body; whether the file
                            // was found is seen from the mensaje path.
                            i_strEstado = "OK";
                        }
                    }
                }
            }
            catch (WebException ex)
            {
                i_strReporteRuta = i_strUrlGenerarPDF + " " + ex.Message;
            }
            // For a reply naming "r15.pdf", the file is looked up as
            // <ubicacionSitioReportes>\archivos\temp\r15.pdf; an empty reply gives an empty path,
            // which File.Exists rejects.
            string path = string.IsNullOrEmpty(v_str_Respuesta) ? string.Empty :
                          m_str_ubicacionSitioReportes + "\\archivos\\temp\\" +
                          JObject.Parse(v_str_Respuesta).SelectToken("nombre").ToString();
            if (File.Exists(path))
            {
                try
                {
                    File.Move(path, path.Replace("archivos\\temp", "archivos\\temp\\" + p_str_dir));
                }
                catch (WebException ex)
                {
                    i_strReporteRuta = i_strUrlGenerarPDF + " " + ex.Message;
                }
            }
            DataRow iRegistro = iDSet.Tables[0].NewRow();
            iRegistro["id"] = i_intId;
            iRegistro["estado"] = i_strEstado;
            // mensaje holds the error text when one was recorded, otherwise the file path (empty
            // if the call failed).
            iRegistro["mensaje"] = ( i_strReporteRuta==string.Empty ? path : i_strReporteRuta);
            iDSet.Tables[0].Rows.Add(iRegistro);
            iDSet.WriteXml(i_strLog);
        }

        /// <summary>
        /// Creates the folder and a schema-only log file with id, estado and mensaje columns. The
        /// directory created is the path minus its last four characters, so ".../abc/log.xml"
        /// creates ".../abc/log" and with it ".../abc". The returned table is empty.
        /// </summary>
        private DataTable fp_dtt_estructura(string strPath)
        {
            DataTable requestTable = new DataTable();

            try
            {

                if (!Directory.Exists(strPath.Substring(0, strPath.Length - 4)))
                {
                    Directory.CreateDirectory(strPath.Substring(0, strPath.Length - 4));
                }
                if (!File.Exists(strPath))
                {
                    DataSet requestDataSet = new DataSet();
                    requestTable.Columns.Add("id");
                    requestTable.Columns.Add("estado");
                    requestTable.Columns.Add("mensaje");
                    requestDataSet.Tables.Add(requestTable);
                    requestDataSet.WriteXmlSchema(strPath);
                }

            }
            catch (Exception e)
            {
                throw new Exception(string.Format("No se pudo leer {0}. {1}", strPath, e.Message), e);
            }
            return requestTable;
        }

        private string fp_str_obtenerValorParametroReporteMasivo(DataSet p_ds, string p_str_parametro)
        {
            // Returns the valor of the first matching parameter row; an unknown name leaves Select
            // empty and indexing [0] throws.
            var v_str_valorparametro = p_ds.Tables["configuracion"].Select("parametro='" + p_str_parametro + "'")[0]["valor"].ToString();
            return v_str_valorparametro;
        }

        private void fp_str_asignarValorParametroReporteMasivo(ref DataSet p_ds, string p_str_parametro,string p_str_valor)
        {
            // Changes the value only when the parameter exists; an unknown name is ignored.
            if (p_ds.Tables["configuracion"].Select("parametro='" + p_str_parametro + "'").Length > 0)
            {
               p_ds.Tables["configuracion"].Select("parametro='" + p_str_parametro + "'")[0]["valor"]= p_str_valor;
            }
        }

        /// <summary>
        /// Returns true when the user no longer has any in-progress reporteMasivo record, so
        /// deactivating that record or marking it successful stops the synchronous loop at the next
        /// row.
        /// </summary>
        private bool fp_bol_reporteMasivoCancelado()
        {
            bool v_bol_respuesta=true;
            DataTable v_dtb_reportesMasivosEnProceso = capadatos.samm_datos.seg_registroPeticion.f_dttseg_registroPeticiones(
                "registroPeticion_codigo ='reporteMasivo' and active=1 and esexitosa=0 and id_usuario=" +
                m_int_idUsuario, "", "", m_str_eid);

            if (v_dtb_reportesMasivosEnProceso.Rows.Count > 0)
            {
                v_bol_respuesta = false;
            }

            return v_bol_respuesta;
        }

        /// <summary>
        /// With a dataset, the reply holds the run folder, the filter and a download link built by
        /// swapping the physical root for the reports URL and adding ".zip", for example
        /// "&lt;root&gt;\archivos\temp\X" becomes "&lt;reportsUrl&gt;\archivos\temp\X.zip". Without
        /// one, detalle carries the error text; resultado is "0" in both cases.
        /// </summary>
        private string f_str_manejoResultadosReporteMasivo(DataSet p_ds, string p_str_error)
        {
            JObject v_job_respuesta = new JObject();
            if (p_ds != null)
            {
                string v_str_rutaServer = m_str_ubicacionSitioReportes; 
                string v_str_servidor = m_str_sitioSammReportes; 
                v_job_respuesta.Add("resultado", "0");
                v_job_respuesta.Add("detalle", fp_str_obtenerValorParametroReporteMasivo(p_ds, "rutaCompresion"));
                v_job_respuesta.Add("filtro", fp_str_obtenerValorParametroReporteMasivo(p_ds, "filtro"));
                v_job_respuesta.Add("descarga", fp_str_obtenerValorParametroReporteMasivo(p_ds, "rutaCompresion").Replace(v_str_rutaServer,v_str_servidor) + ".zip");
            }
            else
            {
                v_job_respuesta.Add("resultado", "0");
                v_job_respuesta.Add("detalle", p_str_error);
            }
            return v_job_respuesta.ToString();
        }

        /// <summary>
        /// Returns a resource message naming the user of the first in-progress bulk run owned by
        /// someone else, or an empty string when there is none.
        /// </summary>
        private string fp_str_validarReporteMasivoOtrosUsuario()
        {
            string v_str_mensaje=string.Empty;
            DataTable v_dtb_reportesMasivosEnProceso = capadatos.samm_datos.seg_registroPeticion.f_dttseg_registroPeticiones(
                "registroPeticion_codigo ='reporteMasivo' and active=1 and esexitosa=0 and id_usuario not in (" +
                m_int_idUsuario+")", "", "", m_str_eid);

            if (v_dtb_reportesMasivosEnProceso.Rows.Count > 0)
            {
                v_str_mensaje = string.Format(samm_logica.Aplicacion.f_str_textoRecurso("res_mensajes", "usuarioconReporte"),
                    v_dtb_reportesMasivosEnProceso.Rows[0]["seg_usuario_nombre"].ToString());
            }

            return v_str_mensaje;
        }
        
        /// <summary>
        /// Synchronous bulk run: validate, refuse if another user has a run in progress, build or
        /// resume the working set, then generate one report per registro row, recording each result
        /// and stopping if the tracking record disappears. Validation failures are thrown; every
        /// other outcome comes back as JSON.
        /// </summary>
        public string f_str_ejecutarReporteMasivo(string p_str_request)
        {
            JObject v_job_reporte = JObject.Parse(p_str_request);
            string v_str_Mensaje = f_str_validarCamposPrincipalesReporteMasivo(v_job_reporte);
            // Braces are written as | and - and swapped back after string.Format so Format does
            // not read them as placeholders; "R1" and 15 become
            // "{reporte_codigo:'R1',campoReporte:[{campo:'id',valor:'15'}]}". A report code
            // containing | or - is therefore changed as well.
            string v_str_formato = "|reporte_codigo:'{0}',campoReporte:[|campo:'id',valor:'{1}'-]-";
            if (string.IsNullOrEmpty(v_str_Mensaje))
            {
                v_str_Mensaje= fp_str_validarReporteMasivoOtrosUsuario();
                if (string.IsNullOrEmpty(v_str_Mensaje))
                {
                    DataSet v_ds_detalleReporteMasivoEnProceso = fp_ds_generarDetalleReporteMasivo(v_job_reporte);
                    foreach (DataRow v_dtt_reporte in v_ds_detalleReporteMasivoEnProceso.Tables["registro"].Rows)
                    {
                        // The in-progress check queries the database once per record, so a
                        // cancellation takes effect before the next report.
                        if (!fp_bol_reporteMasivoCancelado())
                        {
                            try
                            {
                                // Success leaves the generated file path in the message; a failure
                                // leaves the exception text, and s_registrarResultadoReporte tells
                                // the two apart by checking whether the file exists.
                                v_str_Mensaje = fp_str_generarReporte(string.Format(v_str_formato, v_job_reporte["reporte_codigo"], v_dtt_reporte["id"]).Replace("|", "{").Replace("-", "}")).Ubicacion;
                            }
                            catch (Exception e)
                            {
                                v_str_Mensaje = e.Message;
                            }

                            s_registrarResultadoReporte(v_dtt_reporte["id"].ToString(), v_str_Mensaje, ref v_ds_detalleReporteMasivoEnProceso);
                        }
                        else
                        {
                            v_str_Mensaje = "error|Reporte cancelado por el usuario";
                            break;
                        }
                    }
                    // Only the last message is inspected: a cancellation ("error|...") gives the
                    // error reply with "Reporte cancelado por el usuario", while an empty set of
                    // rows leaves "" and gives the success reply.
                    v_str_Mensaje = f_str_manejoResultadosReporteMasivo(v_str_Mensaje.Contains("error") ? null : v_ds_detalleReporteMasivoEnProceso, v_str_Mensaje.Replace("error|", ""));
                }
                else
                {
                    v_str_Mensaje = f_str_manejoResultadosReporteMasivo(null, v_str_Mensaje.Replace("error|", ""));
                }
                return v_str_Mensaje;
            }
            // Reached only when validation failed; the message starts with "schema|".
            throw new ApplicationException(v_str_Mensaje);
        }

        /// <summary>
        /// Starts a background bulk run and returns at once with the record count and a folder key.
        /// The key is the yyMMddHHmmss local time followed by the user id, so user 7 gives 12
        /// digits plus "7". f_str_estadoDescarga uses the key to report progress and the final zip.
        /// </summary>
        public async Task<string> f_str_iniciarReporteMasivoAsync(string p_str_request)
        {
            JObject t_job = JObject.Parse(p_str_request);
            string t_str_message = f_str_validarCamposPrincipalesReporteMasivo(t_job);
            string t_str_formato = "|reporte_codigo:'{0}',campoReporte:[|campo:'id',valor:'{1}'-]-" ;
            string strCarpeta = DateTime.Now.ToString("yyMMddHHmmss") + m_int_idUsuario;
            // Validation failures are thrown here, so the code below always sees an empty message.
            if (!string.IsNullOrEmpty(t_str_message))
                throw new ApplicationException(t_str_message);
            if (string.IsNullOrEmpty(t_str_message))
            {
                // Records are queried before the background task starts, so the reported count
                // matches the rows it will process.
                DataTable dtt_OTTs = fp_dtt_consultarRegistros(t_job);
                // The token is copied into a local so every background request uses the value
                // present at this moment.
                var t_str_authToken = Global.g_str_token;
                // The task is not awaited. Because fp_generarReporteAsync completes synchronously,
                // the rows are processed one after another and the zip is made after the last one.
                // An exception in one row is stored in that call's unobserved Task and the loop
                // moves on.
                Task.Run(async () =>
                    {
                        foreach (DataRow row in dtt_OTTs.Rows)
                        {
                            fp_generarReporteAsync(string.Format(t_str_formato, t_job["reporte_codigo"], row["id"]).Replace("|", "{").Replace("-", "}"), strCarpeta, t_str_authToken);
                        }

                        sp_finalizarRegistroReporteMasivo(strCarpeta);
                    }
                );
                t_str_message = fp_str_respuestaIniciar(dtt_OTTs.Rows.Count, strCarpeta);
            }
            else
            {
                t_str_message = f_str_manejoResultadosReporteMasivo(null, t_str_message.Replace("error|", ""));
            }
            return t_str_message;
        }

        /// <summary>
        /// Returns the generated file path, or the exception message as plain text, so callers can
        /// only tell them apart by content.
        /// </summary>
        public string f_str_generarReporte(string p_str_request)
        {
            try
            {
                return fp_str_generarReporte(p_str_request).Ubicacion;
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }
        
        /// <summary>
        /// Reply for a started background run: resultado carries the record count as text and
        /// keyGen the folder key used for polling.
        /// </summary>
        private string fp_str_respuestaIniciar(int p_int_cantidadRegistros,string keyGen)
        {
            JObject v_job_respuesta = new JObject();
            v_job_respuesta.Add("resultado", p_int_cantidadRegistros.ToString());
            v_job_respuesta.Add("detalle", "Inicia proceso");
            v_job_respuesta.Add("keyGen", keyGen);
            return v_job_respuesta.ToString();
        }

        private void sp_finalizarRegistroReporteMasivo(string p_str_dir)
        {
            string v_str_rutaComprension = m_str_ubicacionSitioReportes + "/archivos/temp/" + p_str_dir;
            // Zips the run folder into a sibling "<dir>.zip"; CreateFromDirectory throws if that
            // zip already exists.
            ZipFile.CreateFromDirectory(v_str_rutaComprension,v_str_rutaComprension+".zip");
        }

        public JObject f_job_calcularTamanoAdjuntos()
        {
            // Uses the parameterless factory overload, so no user identity is passed for the size
            // calculation.
            IArchivo v_obj_Archivo = FabricaArchivo.f_obj_obtenerArchivo();
            v_obj_Archivo.f_calcularTamanoArchivos();
            return m_miscelaneaWS.f_job_armarRespuesta(null,"ok|");
        }

        public JObject f_job_obtenerTextoRecurso(string p_str_archivo, string p_str_key)
        {
            // Looks up one resource text by file and key and adds it as textoRecurso to a success
            // reply.
            string recurso = Aplicacion.f_str_textoRecurso(p_str_archivo, p_str_key);
            var job_respuesta = MiscelaneaWS.f_job_armarRespuestaExitosa("");
            job_respuesta.Add("textoRecurso", recurso);

            return job_respuesta;
        }

        public JObject f_job_obtenerRecursosXArchivo(string p_str_archivo)
        {
            // Projects every resource of the file into {nombre, recurso} pairs under "recursos".
            var arr_recursos = JArray.FromObject(Aplicacion.f_ien_obtenerTextosRecursoXArchivo(p_str_archivo).Select(recurso => new { nombre = recurso.m_str_key, recurso = recurso.m_str_valor }));
            var job_respuesta = MiscelaneaWS.f_job_armarRespuestaExitosa("");
            job_respuesta.Add("recursos", arr_recursos);

            return job_respuesta;
        }


        /// <summary>
        /// Lists a record's attachments as {nombre, url, descripcion, tipoArchivo}. .Result blocks
        /// until the asynchronous lookup finishes, and a non-numeric p_str_id makes int.Parse throw
        /// after the lookup.
        /// </summary>
        public JObject f_job_obtenerAdjuntosXtabla(string p_str_tabla, string p_str_id)
        {
            IArchivo archivo;
            List<ArchivoModel> archivos;
            JObject job_respuesta;
            archivo = FabricaArchivo.f_obj_obtenerArchivo(m_int_idUsuario, m_str_eid, m_str_uid);
            // Both settings are required here; a missing key makes .ToString() throw before any
            // lookup.
            archivo.PathSammweb = ConfigurationManager.AppSettings["ubicacionSitioPrincipal"].ToString();
            archivo.UriSammweb = ConfigurationManager.AppSettings["sitioSammWeb"].ToString();
            archivos = archivo.f_lst_obtenerArchivosXTablaAsync(p_str_tabla, p_str_id).Result;
            job_respuesta = MiscelaneaWS.f_job_definirRespuesta(null, "ok|", int.Parse(p_str_id));
            job_respuesta.Add("archivos", JArray.FromObject(archivos.Select(x => new { nombre = x.Nombre, url = x.Url, descripcion = x.Descripcion, tipoArchivo = x.TipoArchivo })));
            return job_respuesta;
        }

        public ArchivoModel f_obj_obtenerImagenReporteXNombre(string p_str_nombreImagen)
        {
            IArchivo archivo;
            archivo = FabricaArchivo.f_obj_obtenerArchivo(m_int_idUsuario, m_str_eid, m_str_uid);
            archivo.PathSammweb = ConfigurationManager.AppSettings["ubicacionSitioPrincipal"].ToString();
            archivo.UriSammweb = ConfigurationManager.AppSettings["sitioSammWeb"].ToString();
            // Images are looked up by name in the "reportes" area of the main site.
            return archivo.f_obj_obtenerImagenArchivo("reportes", p_str_nombreImagen);
        }

        public ArchivoModel f_obj_obtenerArchivoXId(int p_int_idArchivo)
        {
            IArchivo archivo;
            archivo = FabricaArchivo.f_obj_obtenerArchivo(m_int_idUsuario, m_str_eid, m_str_uid);
            archivo.PathSammweb = ConfigurationManager.AppSettings["ubicacionSitioPrincipal"].ToString();
            archivo.UriSammweb = ConfigurationManager.AppSettings["sitioSammWeb"].ToString();
            return archivo.f_obj_obtenerArchivo(p_int_idArchivo);
        }

        /// <summary>
        /// Adds the identifier before the extension, so "foto.jpg" with "abc" is stored as
        /// "foto__abc.jpg", and returns the resulting URL.
        /// </summary>
        public JObject f_obj_subirArchivoTemporal(byte[] p_bte_archivo, string p_str_nombreArchivo, string p_str_identificador)
        {
            IArchivo archivo = FabricaArchivo.f_obj_obtenerArchivo();
            archivo.PathSammweb = m_str_ubicacionSitioPrincipal;
            archivo.UriSammweb = m_str_sitioSammWeb;

            var extension = Path.GetExtension(p_str_nombreArchivo);
            var path = Path.GetFileNameWithoutExtension(p_str_nombreArchivo);
            path += "__" + p_str_identificador + extension;
            var mensaje = archivo.f_obj_generarArchivoTemporal(p_bte_archivo, path);
            JObject job_respuesta = MiscelaneaWS.f_job_armarRespuestaExitosa("");
            job_respuesta.Add("url", mensaje.Url);

            return job_respuesta;
        }

        #endregion

        #region "Metodos unificados Log"
        /// <summary>
        /// Moves logs newer than fechaCompresion from &lt;path&gt;\plantillas\logs into datelogs,
        /// zips them to ziplogs\f_str_&lt;dd MMMM yyyy HH mm&gt;.zip and empties datelogs. The
        /// month name in the zip name follows the current culture. Failures are rethrown as a new
        /// Exception carrying only the message.
        /// </summary>
        public void f_vd_logComprimir(string p_str_path, string fechaCompresion)
        {
            try
            {
                string path = p_str_path + "\\plantillas\\logs";
                string finalPath = p_str_path + "\\plantillas\\ziplogs";
                string namepath = p_str_path + "\\plantillas\\ziplogs\\f_str_" + DateTime.Now.ToString("dd MMMM yyyy HH mm") + ".zip";
                string datelogpath = p_str_path + "\\plantillas\\datelogs";

                string[] filesList = Directory.GetFiles(path);
                string[] directoryList = Directory.GetDirectories(path);

                f_vd_comprimirLogs(path, finalPath, namepath, datelogpath, fechaCompresion, filesList, directoryList);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }

        private void f_vd_comprimirLogs(string startPath, string finalPath, string namePath, string dateTimePath, string fechaCompresion, string[] fileList, string[] directoryList)
        {
            string dir = "";
            // Parsed with the current culture, so the accepted date formats depend on server
            // settings.
            DateTime dateCompresion = DateTime.Parse(fechaCompresion);

            if (!Directory.Exists(finalPath))
            {
                Directory.CreateDirectory(finalPath);
            }

            if (!Directory.Exists(dateTimePath))
            {
                Directory.CreateDirectory(dateTimePath);
            }

            try
            {
                // Clearing datelogs first makes the zip contain only files moved in this run.
                eliminarLogs(dateTimePath);

                foreach (string subdirectories in directoryList)
                {
                    string[] fileListSubdirectories = Directory.GetFiles(subdirectories);

                    foreach (string file in fileListSubdirectories)
                    {
                        string parentDir = Path.GetFileName(Path.GetDirectoryName(file));
                        string fileName = Path.GetFileName(file);

                        DateTime dateFile = Directory.GetLastWriteTime(file);
                        // Only files written strictly after the cut-off are moved; subfolder files
                        // go to datelogs\<subfolder name>, and only one level of subfolders is
                        // scanned.
                        if (dateFile > dateCompresion)
                        {
                            dir = dateTimePath + "\\" + parentDir;
                            Directory.CreateDirectory(dir);
                            string fileFinalPath = dir + "\\" + fileName;
                            File.Move(file, fileFinalPath);
                        }
                    }
                }

                foreach (string file in fileList)
                {
                    string fileName = Path.GetFileName(file);
                    DateTime dateFile = Directory.GetLastWriteTime(file);

                    if (dateFile > dateCompresion)
                    {
                        dir = dateTimePath;
                        // A top-level file is skipped when a file with the same name is already in
                        // datelogs, and it stays in logs.
                        if (!File.Exists(dir + "\\" + fileName))
                        {
                            File.Move(file, dir + "\\" + fileName);
                        }
                    }
                }

                // Two runs within the same minute produce the same zip name, and the second
                // CreateFromDirectory throws because the file exists.
                ZipFile.CreateFromDirectory(dateTimePath, namePath);
                eliminarLogs(dateTimePath);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Deletes every file and, recursively, every subfolder inside the given folder, but keeps
        /// the folder itself.
        /// </summary>
        private void eliminarLogs(string dateTimePath)
        {
            string[] directoryList = Directory.GetDirectories(dateTimePath);
            string[] fileList = Directory.GetFiles(dateTimePath);

            foreach (string file in fileList)
            {
                File.Delete(file);
            }

            foreach (string directory in directoryList)
            {
                Directory.Delete(directory, true);
            }
        }

        public void f_vd_eliminarTemp()
        {
            // The setting is concatenated directly, so it must end with a path separator for this
            // to point at archivos\temp.
            string filePath = ConfigurationManager.AppSettings["ubicacionSitioPrincipal"].ToString() + "archivos\\temp";

            string[] filesTmp = Directory.GetFiles(filePath);
            string[] directoryTmp = Directory.GetDirectories(filePath);

            foreach (string file in filesTmp)
            {
                File.Delete(file);
            }

            // Only files one level below temp are deleted; subfolders themselves and anything
            // deeper remain.
            foreach (string subdirectories in directoryTmp)
            {
                string[] fileListSubdirectories = Directory.GetFiles(subdirectories);
                foreach (string file in fileListSubdirectories)
                {
                    File.Delete(file);
                }
            }
        }

        /// <summary>
        /// Turns the comma-separated seccionesreporte config value into section names in stored
        /// order, leaving out firma, evaluacion and gastos, and returns [{"seccion": name}, ...].
        /// </summary>
        public string f_job_mostrarOrd()
        {
            IList<Dictionary<String, Object>> rows = new List<Dictionary<String, Object>>();
            DataTable v_str_param = a_consultaBD.f_dtt_datosXtabla("gen_config", "config = 'seccionesreporte'", "valor", m_str_eid);

            DataTable v_str_columnas = capadatos.samm_datos.columnas.f_dtt_columnas("ort_reporteTecnico");

            // Rows are joined with a line break, so more than one config row produces a piece like
            // "2\r\n3" that int.Parse rejects.
            var parametrosSec = string.Join(Environment.NewLine, 
                                v_str_param.Rows.OfType<DataRow>()
                                .Select(x => string.Join(" ; ", x.ItemArray)));
            var ordenSeccion = parametrosSec.Split(',').ToList();
            var ordenSeccionesint = ordenSeccion.Select(int.Parse).ToList();
            // RemoveAt drops only the first occurrence; a repeated section value stays in the
            // list.
            int posElement1 = ordenSeccionesint.IndexOf((int)enu_seccionesReporte.firma);
            if (posElement1 != -1)
            {
                ordenSeccionesint.RemoveAt(posElement1);
            }
            int posElement2 = ordenSeccionesint.IndexOf((int)enu_seccionesReporte.evaluacion);
            if (posElement2 != -1)
            {
                ordenSeccionesint.RemoveAt(posElement2);
            }
            int posElement3 = ordenSeccionesint.IndexOf((int)enu_seccionesReporte.gastos);
            if (posElement3 != -1)
            {
                ordenSeccionesint.RemoveAt(posElement3);
            }

            List<string> ordenSeccionesStr = new List<string>();
            ordenSeccionesStr=ordenarXEnumSeccionesReporte(ordenSeccionesint);

            foreach (string id in ordenSeccionesStr)
            {
                        Dictionary<String, Object> row = new Dictionary<String, Object>();

                        string lblTexto = Aplicacion.f_str_textoRecurso("res_metadata", "gen_config_valor");
                        row.Add("seccion", id);
                    rows.Add(row);
            }
            string collection = JsonConvert.SerializeObject(rows);
            return collection;
                
        }

        /// <summary>
        /// Describes the trabajos, recomendaciones, compromisos and canalServicio columns of
        /// ort_reporteTecnico in ordenGrilla order, each with name, requerido, label and type.
        /// CopyToDataTable throws if none of those columns are found.
        /// </summary>
        public string f_job_mostrarOrd(string  infoBasica)
        {
            IList<Dictionary<String, Object>> rows = new List<Dictionary<String, Object>>();
            
            DataTable v_str_columnas = capadatos.samm_datos.columnas.f_dtt_columnas("ort_reporteTecnico");
            DataTable v_str_columnasCopia = v_str_columnas.Select("tabla = 'ort_reporteTecnico' and columna in ('trabajos', 'recomendaciones', 'compromisos', 'canalServicio')", "ordenGrilla").CopyToDataTable();

            foreach (DataRow fila in v_str_columnasCopia.Rows)
            {
                        string cadena = "texto";
                        string lista = "lista";
                        Dictionary<String, Object> row = new Dictionary<String, Object>();

                        string lblTexto = Aplicacion.f_str_textoRecurso("res_metadata", "ort_reportetecnico_" + fila["columna"].ToString());
                        row.Add("nombre", fila["columna"].ToString());
                        row.Add("requerido",fila["requerido"]);
                        row.Add("recurso", lblTexto);
                        // Only nvarchar and varchar map to "texto"; every other type is reported
                        // as "lista".
                        if (fila["tipo"].ToString().Equals("nvarchar") || fila["tipo"].ToString().Equals("varchar"))
                        {
                            row.Add("tipo", cadena);
                        }
                        else
                        {
                            row.Add("tipo", lista);
                        }
                        // canalServicio is the one column that also names its source table for
                        // list values.
                        if (fila["columna"].ToString().Equals("canalServicio"))
                        {
                            row.Add("tabla", "ort_canalAtencion");
                        }
                        rows.Add(row);   
            }
            string collection = JsonConvert.SerializeObject(rows);
            return collection;

        }

        /// <summary>
        /// Converts each value to its enu_seccionesReporte name in the given order, without
        /// sorting; a value with no enum member becomes its number as text.
        /// </summary>
        public List<string> ordenarXEnumSeccionesReporte(List<int> listaOrdenSecciones)
        {
            List<string> listSeccionesOrdenadas = new List<string>();
            List<string> listSecciones = new List<string>();
            
            foreach (int id in listaOrdenSecciones)
            {
                listSecciones.Add(((enu_seccionesReporte)id).ToString());
            }
            return listSecciones;
        }

        /// <summary>
        /// Polling endpoint for a background run: descarga is the zip URL once the zip exists,
        /// otherwise null, and resultado is the number of log rows written so far, or null when the
        /// log is missing. For example 3 logged rows and no zip give {"descarga": null,
        /// "resultado": "3"}.
        /// </summary>
        public string f_str_estadoDescarga(string keyGen)
        {
            string i_strZipFile = m_str_ubicacionSitioReportes + "/archivos/temp/" + keyGen + ".zip";
            string i_strLog = m_str_ubicacionSitioReportes + "/archivos/temp/" + keyGen + "/log.xml";
            var v_str_rutaServer = m_str_ubicacionSitioReportes;
            var v_str_servidor = m_str_sitioSammReportes;
            DataSet iDSet = new DataSet();

            if (File.Exists(i_strLog))
            {
                iDSet.ReadXml(xmlSR(i_strLog), XmlReadMode.Auto);
            }

            JObject v_job_respuesta = new JObject();
            v_job_respuesta.Add("descarga", (File.Exists(i_strZipFile) ? v_str_servidor + "/archivos/temp/" + keyGen + ".zip" : null));
            // The count is given only when the log holds exactly one table; comparing it with the
            // count from fp_str_respuestaIniciar shows how far the run has got.
            v_job_respuesta.Add("resultado", (iDSet.Tables.Count == 1 ? iDSet.Tables[0].Rows.Count.ToString() : null));
            return v_job_respuesta.ToString();
        }
        #endregion

        #region "PROC-ALM API"

        public string f_job_ejecutarSP(string p_str_nombreSP, string p_str_idUsuario)
        {
            string v_json = "";
            try
            {
                var validCaracteres = "!\"·$%&/()=¿¡?':;,|@#€*+.";
                bool existe = validCaracteres.Intersect(p_str_nombreSP).Count() > 0 || p_str_nombreSP.Any(char.IsWhiteSpace);

                if (existe)
                {
                    throw new System.InvalidOperationException("El nombre del SP no debe contener caracteres especiales");
                }

                string v_str_idUsuario = long.TryParse(p_str_idUsuario, out long v_lng_idUsuario) ? v_lng_idUsuario.ToString() : "NULL";
                var v_dtt_consulta = capadatos.samm_datos.tablas.f_dtt_mobsp("Exec " + p_str_nombreSP + " @p_id_usuario = " + v_str_idUsuario + ";");

                v_json = JsonConvert.SerializeObject(v_dtt_consulta);

            }
            catch (Exception wa)
            {
                throw wa;
            }
            return v_json;
        }

        /// <summary>
        /// Runs a procedure through the parameterized data call and returns the first result table
        /// as JSON, or "[]" when none is returned. The same symbol check applies, but whitespace is
        /// not checked in this overload. A null result from the data layer is turned into an
        /// InvalidOperationException.
        /// </summary>
        public string f_job_ejecutarSP(string p_str_nombreSP, string p_str_idUsuario, List<KeyValuePair<string, string>> p_lst_parametros)
        {
            string v_json = "";
            try
            {
                var validCaracteres = "!\"·$%&/()=¿¡?':;,|@#€*+.";
                bool existe = validCaracteres.Intersect(p_str_nombreSP).Count() > 0;

                if (existe)
                {
                    throw new System.InvalidOperationException("El nombre del SP no debe contener caracteres especiales");
                }
                // Clonamos parámetros y aseguramos que @p_id_usuario esté presente
                var parametros = (p_lst_parametros ?? new List<KeyValuePair<string, string>>())
                    .Where(p => !string.Equals(p.Key.TrimStart('@'), "p_id_usuario", StringComparison.OrdinalIgnoreCase))
                    .ToList();
                // The appended @p_id_usuario replaces any caller-supplied entry, with or without
                // "@" and in any case, and keeps the raw string, not a parsed number.
                parametros.Add(new KeyValuePair<string, string>("@p_id_usuario", p_str_idUsuario));
                
                var v_dts_consulta = capadatos.samm_datos.tablas.f_dts_ejecutarDataSet(p_str_nombreSP, parametros);


                if (v_dts_consulta == null)
                {
                    throw new System.InvalidOperationException("Error al ejecutar el procedimiento almacenado. Verifique que exista y que los parámetros enviados coincidan con los que espera");
                }
                // Usamos el primer DataTable del DataSet
                var v_dtt_consulta = v_dts_consulta.Tables.Count > 0 ? v_dts_consulta.Tables[0] : new System.Data.DataTable();
                v_json = JsonConvert.SerializeObject(v_dtt_consulta);
            }
            catch (Exception wa)
            {
                throw wa;
            }
            return v_json;
        }
        #endregion

        /// <summary>
        /// Explicit interface implementation, callable only through an IUtilitario reference; it
        /// builds a MiscelaneaWS with this identity and reports success or the "No se registró
        /// error" error reply.
        /// </summary>
        string IUtilitario.f_registrarLogAplicacion(RegistrarErroresRequest log)
        {

            bool registro = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid).RegistrarLog(log);
            if (registro)
            {
                return MiscelaneaWS.f_job_armarRespuestaExitosa("").ToString();
            }
            return MiscelaneaWS.f_job_armarRespuestaError("No se registró error").ToString();
        }

        /// <summary>
        /// Builds the report-service filter: finds the report by code (single quotes doubled),
        /// loads its fields except p_id, and splits the request's campoReporte into the object id
        /// and named parameters. For [{campo:'id',valor:15},{campo:'fecha',valor:'x'}], IdObjeto is
        /// 15 and fecha becomes a parameter only if the report defines that field.
        /// </summary>
        private FiltroReporteModelo f_obj_extraerDatosReporte(JObject p_job_reporte)
        {
            DataTable _dtt_reporte = a_consultaBD.f_dtt_datosXtabla("rep_reporte", String.Format("reporte_codigo = '{0}'", p_job_reporte["reporte_codigo"]?.ToString().Replace("'", "''")), "id, tabla", m_str_eid);
            // Only a missing report raises this error; when several rows match, the first is used.
            if (_dtt_reporte.Rows.Count == 0)
            {
                throw new Exception(String.Format("El reporte con codigo {0} no fue encontrado o esta repetido", p_job_reporte["reporte_codigo"]));
            }

            DataTable _dtt_campoReporte = a_consultaBD.f_dtt_datosXtabla("rep_campoReporte", String.Format("id_reporte = {0} and campoReporte_codigo <> 'p_id'", _dtt_reporte.Rows[0]["id"]), "id, campoReporte, campoReporte_codigo", m_str_eid);
            JArray _job_CamposReporte = JArray.Parse(p_job_reporte["campoReporte"].ToString());
            List<ParametroReporteModelo> _lst_parametros = new List<ParametroReporteModelo>();
            int? _int_idObjecto = null;

            foreach (var item in _job_CamposReporte.Cast<JObject>())
            {
                // The "id" entry is matched in any case and becomes IdObjeto instead of a
                // parameter; with no such entry IdObjeto stays null.
                if (item["campo"].ToString().ToLower() == "id")
                {
                    _int_idObjecto = (int)item["valor"];
                    continue;
                }
                DataRow[] filas = _dtt_campoReporte.Select(String.Format("campoReporte = '{0}'", item["campo"]));
                // Entries naming a field the report does not define are skipped without error;
                // only the first matching field row is used.
                if (filas.Length > 0)
                    _lst_parametros.Add(new ParametroReporteModelo() { Id = (int)filas[0]["id"], Valor = item["valor"].ToString() });
            }

            return new FiltroReporteModelo()
            {
                IdReporte = (int)_dtt_reporte.Rows[0]["id"],
                IdObjeto = _int_idObjecto,
                Parametros = _lst_parametros,
                Tabla = _dtt_reporte.Rows[0]["tabla"].ToString()
            };
        }
        #endregion
    }
}
