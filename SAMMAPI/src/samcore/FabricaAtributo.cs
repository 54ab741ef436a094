/*
 * Creates the attribute service, an AtributoCatalogo bound to the caller's user id, eid and uid.
 */
namespace samcore
{
    public static class FabricaAtributo
    {
        public static IAtributo f_obj_obtenerAtributo(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new AtributoCatalogo(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
