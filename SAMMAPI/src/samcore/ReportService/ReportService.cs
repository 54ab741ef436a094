/*
 * Gets report PDFs from the report server and keeps a copy on disk. The (report, object) overload
 * fills a filter with the report's table from rep_reporte and passes it to the filter overload.
 * That overload posts the filter as JSON, reads the whole PDF into memory, names it from the
 * Content-Disposition header or from the ids, writes it to the temp folder and returns name, path
 * and bytes. All fields are set once in the constructor.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using samcore.Modelos.ReportService;
using samcore.Modelos.Utilitario;

namespace samcore.ReportService
{
    /// <summary>
    /// Asks the report server (POST {urlReportService}api/reportes/generar, the filter as JSON and the
    /// caller's Authorization) for a PDF, and keeps it in {ubicacionSitioPrincipal}archivos/temp/.
    /// </summary>
    public partial class ReportService : IReportService
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;
        private readonly string m_str_token;
        private readonly string m_str_ubicacionSitioPrincipal;
        private readonly string m_str_urlReportService;

        public ReportService(int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_token, string p_str_ubicacionSitioPrincipal, string p_str_urlReportService)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            m_str_token = p_str_token;
            m_str_ubicacionSitioPrincipal = p_str_ubicacionSitioPrincipal;
            m_str_urlReportService = p_str_urlReportService;
        }

        public ArchivoBaseModel f_obj_generarReporte(int p_int_idReporte, int p_int_idObjeto)
        {
            // Parametros stays null here, so the JSON sends it as null.
            return f_obj_generarReporte(new FiltroReporteModelo
            {
                IdReporte = p_int_idReporte,
                IdObjeto = p_int_idObjeto,
                Tabla = new capadatos.samm_datos.rep_reporte(p_int_idReporte, m_int_idUsuario).a_str_tabla
            });
        }

        public ArchivoBaseModel f_obj_generarReporte(FiltroReporteModelo p_obj_filtro)
        {
            // Trimming the trailing slash gives exactly one slash before api whether or not the
            // address ends in one.
            HttpWebRequest l_obj_peticion = (HttpWebRequest)WebRequest.Create(m_str_urlReportService.TrimEnd('/') + "/api/reportes/generar");
            l_obj_peticion.Method = "POST";
            l_obj_peticion.ContentType = "application/json";
            l_obj_peticion.Accept = "application/pdf";
            if (!string.IsNullOrEmpty(m_str_token))
            {
                l_obj_peticion.Headers.Add("Authorization", m_str_token);
            }
            byte[] l_bte_cuerpo = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(p_obj_filtro));
            // The body is written and its stream closed before GetResponse, which then sends the
            // request.
            using (Stream l_stm_peticion = l_obj_peticion.GetRequestStream())
            {
                l_stm_peticion.Write(l_bte_cuerpo, 0, l_bte_cuerpo.Length);
            }

            try
            {
                using (HttpWebResponse l_obj_respuesta = (HttpWebResponse)l_obj_peticion.GetResponse())
                using (MemoryStream l_stm_pdf = new MemoryStream())
                {
                    l_obj_respuesta.GetResponseStream().CopyTo(l_stm_pdf);
                    string l_str_nombre = f_str_nombreArchivo(l_obj_respuesta.Headers["Content-Disposition"], p_obj_filtro);
                    string l_str_carpeta = Path.Combine(m_str_ubicacionSitioPrincipal, "archivos", "temp");
                    // CreateDirectory does nothing when the folder exists. WriteAllBytes replaces
                    // any file of the same name, so two requests that produce the same name share
                    // one path.
                    Directory.CreateDirectory(l_str_carpeta);
                    string l_str_ubicacion = Path.Combine(l_str_carpeta, l_str_nombre);
                    File.WriteAllBytes(l_str_ubicacion, l_stm_pdf.ToArray());
                    return new ArchivoBaseModel { Nombre = l_str_nombre, Ubicacion = l_str_ubicacion, Archivo = l_stm_pdf.ToArray() };
                }
            }
            catch (WebException ex) when (ex.Response != null)
            {
                // As in the categories call, an error reply body becomes the message of an
                // ApplicationException; failures without a response propagate as WebException.
                using (StreamReader l_obj_lector = new StreamReader(ex.Response.GetResponseStream()))
                {
                    throw new ApplicationException("ReportService: " + l_obj_lector.ReadToEnd(), ex);
                }
            }
        }

        private static string f_str_nombreArchivo(string p_str_disposicion, FiltroReporteModelo p_obj_filtro)
        {
            const string c_str_clave = "filename=";
            // For the header attachment; filename="OT 12.pdf", the text after filename= is
            // stripped of quotes, spaces and semicolons, giving OT 12.pdf. Path.GetFileName then
            // drops any directory part.
            int l_int_posicion = (p_str_disposicion ?? "").IndexOf(c_str_clave, StringComparison.OrdinalIgnoreCase);
            if (l_int_posicion >= 0)
            {
                return Path.GetFileName(p_str_disposicion.Substring(l_int_posicion + c_str_clave.Length).Trim('"', ' ', ';'));
            }
            // Without a filename, IdReporte 7 and IdObjeto 9 give reporte_7_9.pdf; a null IdObjeto
            // gives reporte_7_.pdf.
            return "reporte_" + p_obj_filtro.IdReporte + "_" + p_obj_filtro.IdObjeto + ".pdf";
        }
    }
}
