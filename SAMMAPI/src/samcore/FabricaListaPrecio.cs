/*
 * Creates a new price list service bound to the caller's user id, eid and uid.
 */
namespace samcore
{
    public static class FabricaListaPrecio
    {
        public static IListaPrecio obtenerLista(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new ListaPrecio(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
