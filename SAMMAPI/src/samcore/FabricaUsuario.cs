/*
 * Creates the user service. The call without arguments uses user 0, eid "01" and the configured
 * serial, so it can authenticate before the caller is known.
 */
namespace samcore
{
    public static class FabricaUsuario
    {
        /// <summary>Para autenticar, cuando aún no se sabe quién llama.</summary>
        public static IUsuarioCore f_obtenerUsuario()
        {
            return new UsuarioCore(0, "01", System.Configuration.ConfigurationManager.AppSettings["licencia"]);
        }

        public static IUsuarioCore f_obtenerUsuario(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new UsuarioCore(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
