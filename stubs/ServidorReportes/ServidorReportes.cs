// Stand-in for the report server the settings name: the web site's ASMX service
// (<urlSAMMReportes>servicios/cli/info_sammWeb.asmx: f_str_pathReporteGeneral, f_str_pathReporteById,
// f_str_pathReporteDocumento) and the ReportService (POST <urlReportService>api/reportes/generar with
// the filter as JSON). Each request gets a one-page PDF that lists what was asked. The ASMX writes it
// under <folder>\archivos\temp\ (the reports site's folder) and answers its path, as the site does;
// the ReportService answers the PDF itself. GET <urlReportService>api/reportes/categorias answers one
// category holding one report named after the code and object asked for.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace Stubs
{
    public class ServidorReportes
    {
        private readonly HttpListener m_http = new HttpListener();
        private readonly string m_str_carpeta;
        private int m_int_archivos;

        public ServidorReportes(int p_int_puerto, string p_str_carpeta)
        {
            m_http.Prefixes.Add("http://127.0.0.1:" + p_int_puerto + "/");
            m_str_carpeta = p_str_carpeta.TrimEnd('/');
        }

        public void Iniciar()
        {
            m_http.Start();
            new Thread(() =>
            {
                while (m_http.IsListening)
                {
                    HttpListenerContext contexto;
                    try { contexto = m_http.GetContext(); } catch { return; }
                    ThreadPool.QueueUserWorkItem(_ => Atender(contexto));
                }
            }) { IsBackground = true }.Start();
        }

        public void Detener() { m_http.Stop(); }

        private void Atender(HttpListenerContext p_contexto)
        {
            HttpListenerResponse respuesta = p_contexto.Response;
            try
            {
                string cuerpo = new StreamReader(p_contexto.Request.InputStream, Encoding.UTF8).ReadToEnd();
                string ruta = p_contexto.Request.Url.AbsolutePath.ToLowerInvariant();
                if (ruta.EndsWith("/servicios/cli/info_sammweb.asmx"))
                {
                    Escribir(respuesta, 200, "text/xml; charset=utf-8", Encoding.UTF8.GetBytes(Asmx(cuerpo)));
                }
                else if (ruta.EndsWith("/api/reportes/generar"))
                {
                    Newtonsoft.Json.Linq.JObject filtro = Newtonsoft.Json.Linq.JObject.Parse(cuerpo);
                    List<string> lineas = new List<string> { "ReportService", "IdReporte: " + filtro["IdReporte"], "IdObjeto: " + filtro["IdObjeto"], "Tabla: " + filtro["Tabla"] };
                    foreach (var parametro in (filtro["Parametros"] as Newtonsoft.Json.Linq.JArray) ?? new Newtonsoft.Json.Linq.JArray())
                        lineas.Add("Parametro " + parametro["Id"] + ": " + parametro["Valor"]);
                    lineas.Add("Authorization: " + (p_contexto.Request.Headers["Authorization"] ?? ""));
                    respuesta.AddHeader("Content-Disposition", "attachment; filename=reporte_" + filtro["IdReporte"] + "_" + filtro["IdObjeto"] + ".pdf");
                    Escribir(respuesta, 200, "application/pdf", Pdf(lineas));
                }
                else if (ruta.EndsWith("/api/reportes/categorias"))
                {
                    string codigo = p_contexto.Request.QueryString["codigo"] ?? "", objeto = p_contexto.Request.QueryString["idObjeto"] ?? "";
                    var reporte = new Newtonsoft.Json.Linq.JObject { { "Id", 1 }, { "Report", ("Reporte " + codigo + " " + objeto).Trim() }, { "Order", 1 } };
                    var categoria = new Newtonsoft.Json.Linq.JObject { { "Id", 1 }, { "Category", "ReportService" }, { "Reports", new Newtonsoft.Json.Linq.JArray(reporte) }, { "Children", new Newtonsoft.Json.Linq.JArray() } };
                    var datos = new Newtonsoft.Json.Linq.JObject { { "Data", new Newtonsoft.Json.Linq.JObject { { "Categories", new Newtonsoft.Json.Linq.JArray(categoria) } } } };
                    Escribir(respuesta, 200, "application/json", Encoding.UTF8.GetBytes(datos.ToString()));
                }
                else
                {
                    Escribir(respuesta, 404, "text/plain", Encoding.UTF8.GetBytes("not found"));
                }
            }
            catch (Exception ex)
            {
                // Any failure, including a malformed envelope or bad JSON, comes back as a
                // plain-text 500 carrying the exception message, where an ASMX service reports
                // errors as a SOAP Fault envelope.
                Escribir(respuesta, 500, "text/plain", Encoding.UTF8.GetBytes(ex.Message));
            }
        }

        /// <summary>Answers one SOAP call of info_sammWeb: the path of the PDF made for it.</summary>
        private string Asmx(string p_str_sobre)
        {
            XNamespace soap = "http://schemas.xmlsoap.org/soap/envelope/";
            XElement llamada = XDocument.Parse(p_str_sobre).Root.Element(soap + "Body").Elements().First();
            string metodo = llamada.Name.LocalName;
            Dictionary<string, string> parametros = llamada.Elements().ToDictionary(e => e.Name.LocalName, e => e.Value);
            List<string> lineas = new List<string> { "info_sammWeb." + metodo };
            lineas.AddRange(parametros.Select(p => p.Key + ": " + p.Value));

            string nombre = metodo.Replace("f_str_path", "") + "_" + string.Join("_", parametros.Values.Where(v => v.Length < 20 && v.All(char.IsLetterOrDigit))) + "_" + Interlocked.Increment(ref m_int_archivos) + ".pdf";
            Directory.CreateDirectory(Path.Combine(m_str_carpeta, "archivos", "temp"));
            File.WriteAllBytes(Path.Combine(m_str_carpeta, "archivos", "temp", nombre), Pdf(lineas));
            string resultado = m_str_carpeta + "\\archivos\\temp\\" + nombre;
            if (metodo == "f_str_pathReporteGeneral") resultado = "link|" + resultado;

            XNamespace tns = "http://tempuri.org/";
            return new XDocument(new XElement(soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", soap),
                new XElement(soap + "Body", new XElement(tns + (metodo + "Response"), new XElement(tns + (metodo + "Result"), resultado))))).ToString();
        }

        private static void Escribir(HttpListenerResponse p_respuesta, int p_int_estado, string p_str_tipo, byte[] p_bte_cuerpo)
        {
            p_respuesta.StatusCode = p_int_estado;
            p_respuesta.ContentType = p_str_tipo;
            p_respuesta.ContentLength64 = p_bte_cuerpo.Length;
            p_respuesta.OutputStream.Write(p_bte_cuerpo, 0, p_bte_cuerpo.Length);
            p_respuesta.Close();
        }

        /// <summary>A one-page PDF (Helvetica) with one line of text per entry.</summary>
        public static byte[] Pdf(IEnumerable<string> p_lineas)
        {
            StringBuilder texto = new StringBuilder("BT /F1 11 Tf 50 800 Td 14 TL\n");
            foreach (string linea in p_lineas)
            {
                string limpia = new string(linea.Select(c => c < 32 || c > 126 ? '?' : c).ToArray());
                texto.Append("(").Append(limpia.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)")).Append(") Tj T*\n");
            }
            texto.Append("ET");
            string[] objetos =
            {
                "<< /Type /Catalog /Pages 2 0 R >>",
                "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
                "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>",
                "<< /Length " + texto.Length + " >>\nstream\n" + texto + "\nendstream"
            };
            StringBuilder pdf = new StringBuilder("%PDF-1.4\n");
            List<int> posiciones = new List<int>();
            for (int i = 0; i < objetos.Length; i++)
            {
                posiciones.Add(pdf.Length);
                pdf.Append(i + 1).Append(" 0 obj\n").Append(objetos[i]).Append("\nendobj\n");
            }
            int xref = pdf.Length;
            pdf.Append("xref\n0 ").Append(objetos.Length + 1).Append("\n0000000000 65535 f \n");
            foreach (int posicion in posiciones) pdf.Append(posicion.ToString("D10")).Append(" 00000 n \n");
            pdf.Append("trailer\n<< /Size ").Append(objetos.Length + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            return Encoding.ASCII.GetBytes(pdf.ToString());
        }
    }
}
