using System;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Reflection;
using System.Net.Http.Headers;
using System.Runtime.Remoting.Messaging;
using System.Security.Principal;
using System.Text;
using System.Web;
using System.Web.Http;
using System.Web.Http.Controllers;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json.Linq;
using SAMMAPI.ActionFilters;
using Xunit;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// A route of the tests only: says who is calling, as Usuario sees it, under the request log
    /// of LogRequest; "fallar" makes it throw.
    /// </summary>
    [Authorize]
    public class SondaPlumbingController : ApiController
    {
        [HttpGet, Route("api/pruebas/sonda")]
        [LogRequest("pruebas", "sonda")]
        public JObject Get(bool fallar = false)
        {
            if (fallar)
                throw new ApplicationException("error|La sonda falló a propósito");
            var usuario = new Usuario();
            return new JObject { { "id", usuario.m_int_idUsuario }, { "eid", usuario.m_str_eid }, { "uid", usuario.m_str_uid } };
        }
    }

    public class PlumbingTests
    {
        [Fact]
        public void El_sobre_lleva_el_tipo_del_mensaje_y_sin_tipo_es_error_de_aplicacion()
        {
            var sobre = new MiscelaneaWS().f_job_armarRespuesta("R-1", "schema|Falta el campo codigo", 7);
            Assert.Equal(400, (int)sobre["respuesta"]);
            Assert.Equal("R-1", (string)sobre["codigo"]);
            Assert.Equal("Falta el campo codigo", (string)sobre["descripcion"]);
            Assert.Equal(7, (int)sobre["id"]);

            var error = MiscelaneaWS.f_job_armarRespuestaError("Objeto no encontrado | detalle");
            Assert.Equal(402, (int)error["respuesta"]);
            Assert.Equal("Objeto no encontrado | detalle", (string)error["descripcion"]);
        }

        [Fact]
        public void Quien_llama_por_Basic_queda_en_la_respuesta_y_en_el_registro_de_la_peticion()
        {
            string usuario = "sonda" + Guid.NewGuid().ToString("N").Substring(0, 8);
            int idUsuario = Convert.ToInt32(Sql("INSERT INTO seg_usuario (eid, usuario, nombre) VALUES ('07', @v, 'Sonda'); SELECT LAST_INSERT_ID();", usuario));

            JObject quien = JObject.Parse(Get("api/pruebas/sonda", usuario));
            Assert.Equal(idUsuario, (int)quien["id"]);
            Assert.Equal("07", (string)quien["eid"]);
            Assert.Equal(ConfigurationManager.AppSettings["licencia"], (string)quien["uid"]);

            JObject error = JObject.Parse(Get("api/pruebas/sonda?fallar=true", usuario));
            Assert.Equal(402, (int)error["respuesta"]);
            Assert.Equal("La sonda falló a propósito", (string)error["descripcion"]);

            string marcas = (string)Sql("SELECT GROUP_CONCAT(CONCAT(esExitosa, ':', SUBSTRING_INDEX(mensajeRespuesta, '|', 1)) ORDER BY id SEPARATOR ',') " +
                                        "FROM seg_registroPeticion WHERE id_usuario = @v AND modulo = 'pruebas' AND aplicacion = 'sonda'", idUsuario);
            Assert.Equal("1:Ok,0:NoOk ", marcas);
        }

        [Fact]
        public void Una_version_ilegible_da_el_sobre_de_error_y_marca_la_peticion_fallida()
        {
            string valor = "no-es-base64-" + Guid.NewGuid().ToString("N");
            JObject sobre = JObject.Parse(Get("api/actualizacion/validarVersion/" + valor, null));
            Assert.Equal(402, (int)sobre["respuesta"]);

            string marca = (string)Sql("SELECT CONCAT(esExitosa, ':', SUBSTRING_INDEX(mensajeRespuesta, '|', 1)) FROM seg_registroPeticion " +
                                       "WHERE aplicacion = 'f_str_validarVersion' AND registroPeticion = @v", valor);
            Assert.Equal("0:fallido", marca);
        }

        /// <summary>
        /// Outside a host, Mono's System.Web would read the settings of a web site for each
        /// ASP.NET context; the tests keep them read from their own App.config.
        /// </summary>
        static PlumbingTests()
        {
            var campos = new[] { "configSystem", "configFactory" }
                .Select(n => typeof(ConfigurationManager).GetField(n, BindingFlags.NonPublic | BindingFlags.Static)).ToArray();
            var _ = ConfigurationManager.ConnectionStrings;
            object[] propios = campos.Select(c => c.GetValue(null)).ToArray();
            var __ = System.Web.Configuration.WebConfigurationManager.AppSettings;
            new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(TextWriter.Null));
            for (int i = 0; i < campos.Length; i++)
                campos[i].SetValue(null, propios[i]);
        }

        /// <summary>
        /// GET through the pipeline. The ASP.NET context the code reads (HttpContext.Current) is
        /// put in the logical call context, where Mono's HttpContext looks for it, so it follows
        /// the request across awaits as the host's own context does.
        /// </summary>
        private static string Get(string ruta, string usuario)
        {
            var url = new Uri("http://localhost/" + ruta);
            var contexto = new HttpContext(new HttpRequest("", url.GetLeftPart(UriPartial.Path), url.Query.TrimStart('?')), new HttpResponse(TextWriter.Null));
            contexto.User = new GenericPrincipal(new GenericIdentity(""), new string[0]);
            CallContext.LogicalSetData("c", contexto);
            try
            {
                var peticion = new HttpRequestMessage(HttpMethod.Get, ruta);
                peticion.SetRequestContext(new ContextoDelHost());
                if (usuario != null)
                    peticion.Headers.Authorization = new AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(usuario + ":clave")));
                return Pipeline.Cliente().SendAsync(peticion).Result.Content.ReadAsStringAsync().Result;
            }
            finally
            {
                CallContext.FreeNamedDataSlot("c");
            }
        }

        /// <summary>As on the host, the caller is the ASP.NET context's user.</summary>
        private class ContextoDelHost : HttpRequestContext
        {
            public override IPrincipal Principal
            {
                get { return HttpContext.Current.User; }
                set { HttpContext.Current.User = value; }
            }
        }

        private static object Sql(string sql, object valor)
        {
            using (var conexion = new SqlConnection(ConfigurationManager.ConnectionStrings["SAMM"].ConnectionString))
            using (var comando = new SqlCommand(sql, conexion))
            {
                comando.Parameters.AddWithValue("@v", valor);
                conexion.Open();
                return comando.ExecuteScalar();
            }
        }
    }
}
