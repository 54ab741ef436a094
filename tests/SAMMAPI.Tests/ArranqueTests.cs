using System.Net;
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
    }
}
