// Stand-in for the mail (SMTP) server that the senders in gen_remitenteCorreo name (servidor,
// puerto). It accepts SMTP on 127.0.0.1:<port>, any AUTH, no TLS, and keeps each message as a file
// <folder>/<time>_<n>.eml: the envelope (X-Envelope-From, X-Envelope-To) then the message as sent.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Stubs
{
    /// <summary>
    /// Unlike a real SMTP server, it relays nothing and checks neither credentials nor command
    /// order: each connection gets its own background thread, which answers the commands and writes
    /// each DATA message to a file.
    /// </summary>
    public class ServidorCorreo
    {
        private readonly TcpListener m_tcp;
        private readonly string m_str_carpeta;
        private int m_int_mensajes;

        public ServidorCorreo(int p_int_puerto, string p_str_carpeta)
        {
            m_tcp = new TcpListener(IPAddress.Loopback, p_int_puerto);
            m_str_carpeta = p_str_carpeta;
        }

        public int Puerto { get { return ((IPEndPoint)m_tcp.LocalEndpoint).Port; } }

        public void Iniciar()
        {
            Directory.CreateDirectory(m_str_carpeta);
            m_tcp.Start();
            new Thread(() =>
            {
                while (true)
                {
                    TcpClient cliente;
                    try { cliente = m_tcp.AcceptTcpClient(); } catch { return; }
                    new Thread(() => Atender(cliente)) { IsBackground = true }.Start();
                }
            }) { IsBackground = true }.Start();
        }

        public void Detener() { m_tcp.Stop(); }

        private void Atender(TcpClient p_cliente)
        {
            using (p_cliente)
            using (NetworkStream red = p_cliente.GetStream())
            using (StreamReader lector = new StreamReader(red, Encoding.ASCII))
            using (StreamWriter escritor = new StreamWriter(red, Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true })
            {
                string de = "";
                List<string> para = new List<string>();
                escritor.WriteLine("220 127.0.0.1 stand-in SMTP");
                string linea;
                while ((linea = lector.ReadLine()) != null)
                {
                    string orden = linea.Length >= 4 ? linea.Substring(0, 4).ToUpperInvariant() : linea.ToUpperInvariant();
                    if (orden == "EHLO") { escritor.WriteLine("250-127.0.0.1"); escritor.WriteLine("250-AUTH PLAIN LOGIN"); escritor.WriteLine("250 8BITMIME"); }
                    else if (orden == "HELO") escritor.WriteLine("250 127.0.0.1");
                    else if (orden == "AUTH")
                    {
                        string[] partes = linea.Split(' ');
                        if (partes.Length > 1 && partes[1].ToUpperInvariant() == "LOGIN")
                        {
                            if (partes.Length < 3) { escritor.WriteLine("334 VXNlcm5hbWU6"); lector.ReadLine(); }
                            escritor.WriteLine("334 UGFzc3dvcmQ6"); lector.ReadLine();
                        }
                        else if (partes.Length == 2) { escritor.WriteLine("334 "); lector.ReadLine(); }
                        escritor.WriteLine("235 2.7.0 Authentication successful");
                    }
                    else if (orden == "MAIL") { de = Direccion(linea); para.Clear(); escritor.WriteLine("250 OK"); }
                    else if (orden == "RCPT") { para.Add(Direccion(linea)); escritor.WriteLine("250 OK"); }
                    else if (orden == "DATA")
                    {
                        escritor.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                        StringBuilder mensaje = new StringBuilder();
                        while ((linea = lector.ReadLine()) != null && linea != ".")
                        {
                            mensaje.Append(linea.StartsWith("..") ? linea.Substring(1) : linea).Append("\r\n");
                        }
                        int n = Interlocked.Increment(ref m_int_mensajes);
                        string ruta = Path.Combine(m_str_carpeta, DateTime.Now.ToString("yyyyMMddHHmmssfff") + "_" + n + ".eml");
                        File.WriteAllText(ruta + ".tmp", "X-Envelope-From: " + de + "\r\nX-Envelope-To: " + string.Join(", ", para) + "\r\n" + mensaje);
                        File.Move(ruta + ".tmp", ruta);
                        escritor.WriteLine("250 OK queued as " + n);
                    }
                    else if (orden == "QUIT") { escritor.WriteLine("221 Bye"); return; }
                    else if (orden == "RSET" || orden == "NOOP") escritor.WriteLine("250 OK");
                    else escritor.WriteLine("502 Command not implemented");
                }
            }
        }

        private static string Direccion(string p_str_linea)
        {
            int i = p_str_linea.IndexOf('<'), f = p_str_linea.IndexOf('>');
            return i >= 0 && f > i ? p_str_linea.Substring(i + 1, f - i - 1) : p_str_linea.Substring(p_str_linea.IndexOf(':') + 1).Trim();
        }
    }
}
