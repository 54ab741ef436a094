using System.Linq;
using System.Net;
using System.Web.Http;
using System.Web.Http.Controllers;
using SAMMAPI.App_Start;
using Xunit;

namespace SAMMAPI.Tests
{
    public class ArranqueTests
    {
        [Fact]
        public void Una_ruta_desconocida_da_el_404_de_Web_API()
        {
            var respuesta = Pipeline.Cliente().GetAsync("api/noexiste").Result;
            Assert.Equal(HttpStatusCode.NotFound, respuesta.StatusCode);
            Assert.Contains("No HTTP resource was found", respuesta.Content.ReadAsStringAsync().Result);
        }

        [Fact]
        public void Las_rutas_registradas_llevan_a_cada_controlador_del_build()
        {
            var config = new HttpConfiguration();
            WebApiConfig.Register(config);
            config.EnsureInitialized();
            var enRutas = config.Services.GetApiExplorer().ApiDescriptions
                .Select(d => d.ActionDescriptor.ControllerDescriptor.ControllerType).Distinct().ToList();
            var controladores = typeof(Global).Assembly.GetTypes()
                .Where(t => typeof(IHttpController).IsAssignableFrom(t) && !t.IsAbstract);
            Assert.All(controladores, c => Assert.Contains(c, enRutas));
        }
    }
}
