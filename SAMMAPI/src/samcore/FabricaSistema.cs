/*
 * Creates a new system service bound to the caller's user id, eid and uid.
 */
namespace samcore
{
    public static class FabricaSistema
    {
        public static ISistema f_obtenerSistema(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new Sistema(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
