using System;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Security.Principal;
using System.Text;
using System.Web;
using System.Web.Hosting;
using System.Web.Http.Controllers;

namespace SAMMAPI.Tests
{
    /// <summary>Helpers shared by the test classes: SQL on the test database and calls through the pipeline.</summary>
    internal static class Ayudas
    {
        internal const string c_str_clave = "clave";
        internal static readonly string c_str_sitio = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../002_Controllers/src/"));

        /// <summary>Runs SQL with the values as @p0, @p1... and gives the first column of its first row.</summary>
        internal static object Sql(string p_str_sql, params object[] p_objV_valores)
        {
            using (var t_cnx = new SqlConnection(ConfigurationManager.ConnectionStrings["SAMM"].ConnectionString))
            using (var t_cmd = new SqlCommand(p_str_sql, t_cnx))
            {
                for (int i = 0; i < p_objV_valores.Length; i++) t_cmd.Parameters.AddWithValue("@p" + i, p_objV_valores[i] ?? DBNull.Value);
                t_cnx.Open();
                return t_cmd.ExecuteScalar();
            }
        }

        /// <summary>Inserts a row and gives its id (the statement is followed by SELECT LAST_INSERT_ID()).</summary>
        internal static int Insertar(string p_str_sql, params object[] p_objV_valores)
        {
            return Convert.ToInt32(Sql(p_str_sql + "; SELECT LAST_INSERT_ID()", p_objV_valores));
        }

        /// <summary>A user of ente 01 whose password is <see cref="c_str_clave"/> (SHA-256 hex, as the API's own hash).</summary>
        internal static string CrearUsuario()
        {
            string t_str_usuario = "u" + Guid.NewGuid().ToString("N").Substring(0, 10);
            Sql("INSERT INTO seg_usuario (uid, eid, usuario, nombre, clave, cambiarClave) VALUES ('SIN-LICENCIA', '01', @p0, @p0, SHA2(@p1, 256), 0)", t_str_usuario, c_str_clave);
            return t_str_usuario;
        }

        /// <summary>
        /// A call through the pipeline as the user (Basic with <see cref="c_str_clave"/>), with the
        /// ASP.NET context in the logical call context, where Mono's HttpContext.Current looks for
        /// it. Gives the status and the text of the reply.
        /// </summary>
        internal static Tuple<int, string> Enviar(HttpMethod p_mtd_metodo, string p_str_ruta, string p_str_usuario, string p_str_cuerpo = null)
        {
            var t_uri_url = new Uri("http://localhost/" + p_str_ruta);
            // A worker request on the site's folder, so that Server.MapPath("~/...") maps as on the host.
            var t_htc_contexto = new HttpContext(new PeticionDelSitio(t_uri_url));
            t_htc_contexto.User = new GenericPrincipal(new GenericIdentity(""), new string[0]);
            CallContext.LogicalSetData("c", t_htc_contexto);
            s_configuracionDeLaAplicacion();
            try
            {
                var t_msg_pedido = new HttpRequestMessage(p_mtd_metodo, p_str_ruta);
                t_msg_pedido.Headers.Authorization = new AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(p_str_usuario + ":" + c_str_clave)));
                t_msg_pedido.SetRequestContext(new ContextoDelHost());
                if (p_str_cuerpo != null) t_msg_pedido.Content = new StringContent(p_str_cuerpo, Encoding.UTF8, "application/json");
                HttpResponseMessage t_msg_respuesta = Pipeline.Cliente().SendAsync(t_msg_pedido).Result;
                return Tuple.Create((int)t_msg_respuesta.StatusCode, t_msg_respuesta.Content.ReadAsStringAsync().Result);
            }
            finally
            {
                CallContext.FreeNamedDataSlot("c");
            }
        }

        /// <summary>A request of the site at its folder: "~/x" maps to &lt;site&gt;/x, as on the host.</summary>
        private class PeticionDelSitio : SimpleWorkerRequest
        {
            static PeticionDelSitio()
            {
                AppDomain.CurrentDomain.SetData(".appPath", c_str_sitio);
                AppDomain.CurrentDomain.SetData(".appVPath", "/");
            }

            public PeticionDelSitio(Uri p_uri_url)
                : base("/", c_str_sitio, p_uri_url.AbsolutePath.TrimStart('/'), p_uri_url.Query.TrimStart('?'), TextWriter.Null) { }

            public override string MapPath(string p_str_ruta)
            {
                return Path.Combine(c_str_sitio, p_str_ruta.TrimStart('/'));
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
        private static void s_configuracionDeLaAplicacion()
        {
            FieldInfo t_fld_sistema = typeof(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic | BindingFlags.Static);
            if (t_fld_sistema.GetValue(null).GetType().Name == "HttpConfigurationSystem")
                t_fld_sistema.SetValue(null, Activator.CreateInstance(typeof(ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem"), true));
        }
    }
}
