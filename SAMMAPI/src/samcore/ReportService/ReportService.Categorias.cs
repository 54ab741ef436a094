/*
 * Reads the report categories for a screen code from the report server and returns the reply text
 * unparsed. It uses the token and server address set by the ReportService constructor.
 */
using System;
using System.IO;
using System.Net;

namespace samcore.ReportService
{
    public partial interface IReportService
    {
        /// <summary>The report server's answer (JSON, categories under Data) for the screen code and object.</summary>
        string f_str_obtenerReportesXCategorias(string p_str_codigo, int? p_int_idObjeto);
    }

    /// <summary>Where the report categories are read (setting tipoReportServices, by name).</summary>
    public enum TipoReportServices
    {
        Datawarehouse,
        ReportService
    }

    public partial class ReportService
    {
        /// <summary>GET {urlReportService}api/reportes/categorias?codigo=&amp;idObjeto= with the caller's Authorization.</summary>
        public string f_str_obtenerReportesXCategorias(string p_str_codigo, int? p_int_idObjeto)
        {
            string l_str_url = m_str_urlReportService.TrimEnd('/') + "/api/reportes/categorias?codigo=" + Uri.EscapeDataString(p_str_codigo ?? "")
                + (p_int_idObjeto.HasValue ? "&idObjeto=" + p_int_idObjeto.Value : "");
            HttpWebRequest l_obj_peticion = (HttpWebRequest)WebRequest.Create(l_str_url);
            l_obj_peticion.Accept = "application/json";
            if (!string.IsNullOrEmpty(m_str_token))
            {
                // The stored token is sent verbatim as the Authorization value; an empty token
                // sends no header.
                l_obj_peticion.Headers.Add("Authorization", m_str_token);
            }
            try
            {
                using (HttpWebResponse l_obj_respuesta = (HttpWebResponse)l_obj_peticion.GetResponse())
                using (StreamReader l_obj_lector = new StreamReader(l_obj_respuesta.GetResponseStream()))
                {
                    return l_obj_lector.ReadToEnd();
                }
            }
            catch (WebException ex) when (ex.Response != null)
            {
                // An error reply that has a body becomes an ApplicationException carrying that
                // body. A WebException with no response, such as a refused connection, passes
                // through unchanged.
                using (StreamReader l_obj_lector = new StreamReader(ex.Response.GetResponseStream()))
                {
                    throw new ApplicationException("ReportService: " + l_obj_lector.ReadToEnd(), ex);
                }
            }
        }
    }
}
