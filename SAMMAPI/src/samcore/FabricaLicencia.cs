using System.Configuration;

namespace samcore
{
    public static class FabricaLicencia
    {
        /// <summary>El servidor de licencias es el API del fabricante, el que nombra el ajuste urlApiQUAVAVAN.</summary>
        public static ILicencia f_obj_obtenerLicencia()
        {
            return new Licencia(ConfigurationManager.AppSettings["urlApiQUAVAVAN"]);
        }
    }
}
