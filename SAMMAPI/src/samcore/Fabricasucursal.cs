using System.Configuration;

namespace samcore
{
    public static class Fabricasucursal
    {
        /// <summary>The installation serial (appSetting licencia) is the uid of new branches.</summary>
        public static Isucursal obtenerSucursal(int p_int_idUsuario, string p_str_eid)
        {
            return new Sucursal(p_int_idUsuario, p_str_eid, ConfigurationManager.AppSettings["licencia"]);
        }
    }
}
