/*
 * Builds an Equipo without uid, so m_str_uid stays null; insertion needs the three-argument
 * overload.
 */
namespace samcore.Mantenimiento
{
    public static partial class FabricaEquipo
    {
        public static IEquipo f_str_CrearEquipo(int p_int_idUsuario, string p_str_eid)
        {
            return new Equipo(p_int_idUsuario, p_str_eid);
        }
    }
}
