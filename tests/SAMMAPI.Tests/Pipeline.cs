using System.Globalization;
using System.Net.Http;
using System.Web.Http;
using SAMMAPI.App_Start;
using Xunit;

// The tests share one ASP.NET configuration system and static settings: run them one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SAMMAPI.Tests
{
    /// <summary>The API's pipeline in memory, configured as Global.Application_Start does.</summary>
    public static class Pipeline
    {
        /// <summary>As the site's Web.config (globalization) has it, the API runs in the culture of Colombia.</summary>
        static Pipeline()
        {
            CultureInfo.DefaultThreadCurrentCulture = CultureInfo.DefaultThreadCurrentUICulture = new CultureInfo("es-CO");
        }

        public static HttpClient Cliente()
        {
            var config = new HttpConfiguration();
            WebApiConfig.Register(config);
            config.EnsureInitialized();
            return new HttpClient(new HttpServer(config)) { BaseAddress = new System.Uri("http://localhost/") };
        }
    }
}
