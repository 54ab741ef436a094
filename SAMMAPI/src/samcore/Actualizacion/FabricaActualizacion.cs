/*
 * Builds the update services behind their interfaces: ActualizacionVersion for release queries,
 * and ActualizacionBD configured with the installation's eid, serial, vendor API address and
 * scripts folder.
 */
namespace samcore.Actualizacion
{
    public static class FabricaActualizacion
    {
        public static IActualizacion f_obtenerActualizacion(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new ActualizacionVersion();
        }

        public static IActualizacionBD f_obtenerActualizacionBD(int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_urlApiQUAVAVAN, string p_str_rutaScriptsBD)
        {
            return new ActualizacionBD(p_str_eid, p_str_uid, p_str_urlApiQUAVAVAN, p_str_rutaScriptsBD);
        }
    }
}
