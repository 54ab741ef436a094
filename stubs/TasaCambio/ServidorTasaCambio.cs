// Stand-in for the exchange-rate (TCRM) SOAP service that Web.config's <system.serviceModel><client>
// endpoint names. It answers queryTCRM with the rate in force on the asked date: the rate of the
// latest date on or before it among the rates it is given (a file with lines "yyyy-MM-dd value").
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace Stubs
{
    public class ServidorTasaCambio
    {
        private const string c_str_ns = "http://action.trm.services.generic.action.superservicio.superintendencia.gov.co/";
        private readonly HttpListener m_http = new HttpListener();
        private readonly SortedDictionary<DateTime, string> m_tasas = new SortedDictionary<DateTime, string>();

        public ServidorTasaCambio(int p_int_puerto, string p_str_archivoTasas)
        {
            m_http.Prefixes.Add("http://127.0.0.1:" + p_int_puerto + "/");
            foreach (string linea in File.ReadAllLines(p_str_archivoTasas).Where(l => l.Trim() != "" && !l.StartsWith("#")))
            {
                string[] partes = linea.Split(new[] { ' ', '\t', ';' }, StringSplitOptions.RemoveEmptyEntries);
                m_tasas[DateTime.ParseExact(partes[0], "yyyy-MM-dd", CultureInfo.InvariantCulture)] = partes[1];
            }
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
            XNamespace soap = "http://schemas.xmlsoap.org/soap/envelope/";
            XNamespace ns = c_str_ns;
            int estado = 200;
            XElement cuerpo;
            try
            {
                XDocument peticion = XDocument.Load(p_contexto.Request.InputStream);
                string fecha = peticion.Descendants().First(e => e.Name.LocalName == "tcrmQueryAssociatedDate").Value.Trim();
                DateTime dia = DateTime.ParseExact(fecha.Substring(0, 10), "yyyy-MM-dd", CultureInfo.InvariantCulture);
                KeyValuePair<DateTime, string> tasa = m_tasas.LastOrDefault(t => t.Key <= dia);
                if (tasa.Value == null) throw new InvalidOperationException("No rate on or before " + fecha);
                cuerpo = new XElement(ns + "queryTCRMResponse", new XAttribute(XNamespace.Xmlns + "ns2", ns),
                    new XElement("return",
                        new XElement("unit", "COP"),
                        new XElement("validityFrom", tasa.Key.ToString("yyyy-MM-dd")),
                        new XElement("value", tasa.Value),
                        new XElement("success", "true")));
            }
            catch (Exception ex)
            {
                estado = 500;
                cuerpo = new XElement(soap + "Fault", new XElement("faultcode", "soap:Server"), new XElement("faultstring", ex.Message));
            }
            byte[] bytes = Encoding.UTF8.GetBytes(new XDocument(new XElement(soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", soap), new XElement(soap + "Body", cuerpo))).ToString());
            p_contexto.Response.StatusCode = estado;
            p_contexto.Response.ContentType = "text/xml; charset=utf-8";
            p_contexto.Response.ContentLength64 = bytes.Length;
            p_contexto.Response.OutputStream.Write(bytes, 0, bytes.Length);
            p_contexto.Response.Close();
        }
    }
}
