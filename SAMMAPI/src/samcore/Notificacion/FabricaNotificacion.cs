/*
 * Builds the INotificacion used to send mail: a Notificacion bound to the given user, eid and uid.
 */
namespace samcore.Notificacion
{
    public static class FabricaNotificacion
    {
        public static INotificacion obtenerDatosNotificacion(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new Notificacion(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
