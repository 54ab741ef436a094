/*
 * Creates a new warehouse service bound to the caller's user id, eid and uid.
 */
namespace samcore
{
    public static class FabricaBodega
    {
        public static IBodega f_obj_obtenerBodega(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new Bodega(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
