using System;
using System.Collections.Specialized;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Security.Principal;
using System.Text;
using System.Web;
using System.Web.Http;
using System.Web.Http.Controllers;
using Newtonsoft.Json.Linq;

namespace SAMMAPI.Tests
{
    /// <summary>What several test classes share: SQL with parameters and calls through the pipeline as a user.</summary>
    internal static class Ayudas
    {
        /// <summary>Runs SQL with the values as @p0, @p1... and gives the first column of its first row (0 when none or NULL).</summary>
        internal static int Sql(string p_str_sql, params object[] p_objV_valores)
        {
            object t_obj = Valor(p_str_sql, p_objV_valores);
            return t_obj == null || t_obj == DBNull.Value ? 0 : Convert.ToInt32(t_obj);
        }

        /// <summary>As Sql, the first column of the first row as it comes (null when no row); a null value is NULL.</summary>
        internal static object Valor(string p_str_sql, params object[] p_objV_valores)
        {
            using (var t_cnx = new SqlConnection(ConfigurationManager.ConnectionStrings["SAMM"].ConnectionString))
            using (var t_cmd = new SqlCommand(p_str_sql, t_cnx))
            {
                for (int i = 0; i < p_objV_valores.Length; i++) t_cmd.Parameters.AddWithValue("@p" + i, p_objV_valores[i] ?? DBNull.Value);
                t_cnx.Open();
                return t_cmd.ExecuteScalar();
            }
        }

        /// <summary>As Sql, the first column of the first row as text ("" when none or NULL).</summary>
        internal static string Texto(string p_str_sql, params object[] p_objV_valores)
        {
            return Convert.ToString(Valor(p_str_sql, p_objV_valores));
        }

        /// <summary>The Basic authorization of the user with the password (by default "clave", the tests' users').</summary>
        internal static string Basic(string p_str_usuario, string p_str_clave = "clave")
        {
            return "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(p_str_usuario + ":" + p_str_clave));
        }

        /// <summary>
        /// Calls the route as the user (Basic, as the apps send it) and reads the reply as JSON; a
        /// JSON text sent back as a JSON string is read as the JSON it holds.
        /// </summary>
        internal static JToken Llamar(HttpMethod p_mtd_metodo, string p_str_ruta, string p_str_usuario, string p_str_cuerpo = null)
        {
            JToken t_jtk = JToken.Parse(Enviar(p_mtd_metodo, p_str_ruta, Basic(p_str_usuario), p_str_cuerpo).Texto);
            string t_str_texto = t_jtk.Type == JTokenType.String ? ((string)t_jtk).TrimStart() : "";
            return t_str_texto.StartsWith("{") || t_str_texto.StartsWith("[") ? JToken.Parse(t_str_texto) : t_jtk;
        }

        /// <summary>A reply: its status, its text (UTF-8) and its bytes.</summary>
        internal class Respuesta
        {
            public HttpStatusCode Estado;
            public string Texto;
            public byte[] Bytes;
            public JObject Json => JObject.Parse(Texto);
        }

        /// <summary>
        /// Sends the request through the pipeline with the authorization and the other headers
        /// given (none when null). The ASP.NET context the code reads (with the body and those
        /// headers) goes in the logical call context, where Mono's HttpContext.Current looks for
        /// it; with a worker request (p_hwr_sitio) that context is of the request it describes.
        /// </summary>
        internal static Respuesta Enviar(HttpMethod p_mtd_metodo, string p_str_ruta, string p_str_autorizacion, string p_str_cuerpo = null,
                                         string p_str_licencia = null, HttpWorkerRequest p_hwr_sitio = null)
        {
            var t_uri_url = new Uri("http://localhost/" + p_str_ruta);
            var t_htc_contexto = p_hwr_sitio != null ? new HttpContext(p_hwr_sitio)
                : new HttpContext(new HttpRequest("", t_uri_url.AbsoluteUri, t_uri_url.Query.TrimStart('?')), new HttpResponse(TextWriter.Null));
            t_htc_contexto.User = new GenericPrincipal(new GenericIdentity(""), new string[0]);
            // The body, as the host gives it to code that reads the ASP.NET request (Mono's own field).
            typeof(HttpRequest).GetField("input_stream", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(t_htc_contexto.Request, new MemoryStream(Encoding.UTF8.GetBytes(p_str_cuerpo ?? "")));
            typeof(HttpRequest).GetField("content_length", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(t_htc_contexto.Request, Encoding.UTF8.GetByteCount(p_str_cuerpo ?? ""));
            var t_nvc_encabezados = t_htc_contexto.Request.Headers;
            typeof(NameObjectCollectionBase).GetProperty("IsReadOnly", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(t_nvc_encabezados, false);
            if (p_str_autorizacion != null) t_nvc_encabezados.Add("Authorization", p_str_autorizacion);
            if (p_str_licencia != null) t_nvc_encabezados.Add("licencia", p_str_licencia);
            CallContext.LogicalSetData("c", t_htc_contexto);
            s_configuracionDeLaAplicacion();
            try
            {
                var t_msg_pedido = new HttpRequestMessage(p_mtd_metodo, p_str_ruta);
                if (p_str_autorizacion != null) t_msg_pedido.Headers.Authorization = AuthenticationHeaderValue.Parse(p_str_autorizacion);
                if (p_str_licencia != null) t_msg_pedido.Headers.Add("licencia", p_str_licencia);
                t_msg_pedido.SetRequestContext(new ContextoDelHost());
                if (p_str_cuerpo != null) t_msg_pedido.Content = new StringContent(p_str_cuerpo, Encoding.UTF8, "application/json");
                HttpResponseMessage t_msg_respuesta = Pipeline.Cliente().SendAsync(t_msg_pedido).Result;
                byte[] t_byt_bytes = t_msg_respuesta.Content?.ReadAsByteArrayAsync().Result ?? new byte[0];
                return new Respuesta { Estado = t_msg_respuesta.StatusCode, Texto = Encoding.UTF8.GetString(t_byt_bytes), Bytes = t_byt_bytes };
            }
            finally
            {
                CallContext.FreeNamedDataSlot("c");
            }
        }

        /// <summary>As on the host, the caller is the ASP.NET context's user (set by TokenValidationHandler).</summary>
        private class ContextoDelHost : HttpRequestContext
        {
            public override IPrincipal Principal
            {
                get { return HttpContext.Current.User; }
                set { HttpContext.Current.User = value; }
            }
        }

        /// <summary>
        /// Mono's HttpRuntime, started by the first HttpContext, puts the web configuration system
        /// in place of the application's; outside a host it finds no settings, so the
        /// application's (App.config) is put back.
        /// </summary>
        internal static void s_configuracionDeLaAplicacion()
        {
            FieldInfo t_fld_sistema = typeof(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic | BindingFlags.Static);
            object t_obj_sistema = t_fld_sistema.GetValue(null);
            if (t_obj_sistema.GetType().Name == "HttpConfigurationSystem")
                t_fld_sistema.SetValue(null, s_obj_sistemaAplicacion ?? (s_obj_sistemaAplicacion = Activator.CreateInstance(typeof(ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem"), true)));
            else
                s_obj_sistemaAplicacion = t_obj_sistema;
        }

        /// <summary>
        /// Outside a host, Mono's System.Web would read the settings of a web site for each ASP.NET
        /// context: starts its runtime once with an ASP.NET context and puts the application's
        /// configuration back, so that settings are read from the tests' App.config from then on.
        /// </summary>
        internal static void s_configuracionAntesDelContexto()
        {
            var t_fldV_campos = new[] { "configSystem", "configFactory" }
                .Select(n => typeof(ConfigurationManager).GetField(n, BindingFlags.NonPublic | BindingFlags.Static)).ToArray();
            _ = ConfigurationManager.ConnectionStrings;
            object[] t_objV_propios = t_fldV_campos.Select(c => c.GetValue(null)).ToArray();
            _ = System.Web.Configuration.WebConfigurationManager.AppSettings;
            new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(TextWriter.Null));
            for (int i = 0; i < t_fldV_campos.Length; i++)
                t_fldV_campos[i].SetValue(null, t_objV_propios[i]);
        }

        /// <summary>The application's configuration system, kept so that a setting a test changes stays changed across calls.</summary>
        private static object s_obj_sistemaAplicacion;

        /// <summary>The application's configuration as the code reads it; a setting changed here is what the next call reads.</summary>
        internal static Configuration f_obj_configuracionDeLaAplicacion()
        {
            s_configuracionDeLaAplicacion();
            object t_obj_sistema = typeof(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            return (Configuration)t_obj_sistema.GetType().GetProperty("Configuration", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(t_obj_sistema);
        }
    }
}
