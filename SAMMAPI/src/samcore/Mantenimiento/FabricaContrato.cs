/*
 * Both factories build the same ContratoCore; GetContrato takes its arguments in a different order
 * (eid, uid, user id), so match that order when calling it.
 */
namespace samcore
{
    /// <summary>The contract service for the caller (user id, eid, uid).</summary>
    public static class FabricaContrato
    {
        public static IContrato f_obj_obtenerContrato(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new ContratoCore(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        public static IContrato GetContrato(string p_str_eid, string p_str_uid, int p_int_idUsuario)
        {
            return new ContratoCore(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
