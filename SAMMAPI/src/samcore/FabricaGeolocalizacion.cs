using System.Configuration;

namespace samcore
{
    public static class FabricaGeolocalizacion
    {
        /// <summary>The installation serial (appSetting licencia) is the uid of new positions.</summary>
        public static IGeolocalizacion f_str_obtenerGeolocalizacion(string p_str_eid, int p_int_idUsuario)
        {
            return new Ubicacion(p_int_idUsuario, p_str_eid, ConfigurationManager.AppSettings["licencia"]);
        }
    }
}
