/*
 * Creates a new client service bound to the caller's user id, eid and uid.
 */
namespace samcore
{
    public static class Fabricacliente
    {
        public static Iclientes obtenerCliente(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new Cliente(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
