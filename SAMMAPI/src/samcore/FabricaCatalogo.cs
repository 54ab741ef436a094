/*
 * Creates catalog services. The catalog core uses the caller's uid, or the installation serial
 * from configuration when no uid is passed. The technical report catalog takes only eid and user
 * id.
 */
using System.Configuration;

namespace samcore
{
    public static class FabricaCatalogo
    {
        public static ICatalogo f_obj_crearcata(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new CatalogoCore(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        /// <summary>The installation serial (appSetting licencia) is the uid of new items.</summary>
        public static ICatalogo f_obj_crearcata(int p_int_idUsuario, string p_str_eid)
        {
            return new CatalogoCore(p_int_idUsuario, p_str_eid, ConfigurationManager.AppSettings["licencia"]);
        }

        public static ICatalogoReporteTecnico f_obj_obtenerCatalogoReporte(string p_str_eid, int p_int_idUsuario)
        {
            return new CatalogoReporteTecnico(p_str_eid, p_int_idUsuario);
        }
    }
}
