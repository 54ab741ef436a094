/*
 * Creates the file service, either without caller data or bound to the caller's user id, eid and
 * uid.
 */
namespace samcore
{
    public static class FabricaArchivo
    {
        public static IArchivo f_obj_obtenerArchivo()
        {
            return new Archivo();
        }

        public static IArchivo f_obj_obtenerArchivo(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new Archivo(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
