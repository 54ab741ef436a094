/*
 * Declares a settable m_str_mensaje and one void call whose m_tipoConfirmacion value, 0 to 2,
 * selects one of three kinds.
 */
namespace Controllers.Servicios.Click
{
    public interface IEnvioClick
    {
        string m_str_mensaje { get; set; }
        void s_envioConfirmacion(m_tipoConfirmacion p_tipo, string p_strPeticion);
    }

    public enum m_tipoConfirmacion
    {
        CONF_SERVICIO = 0,
        CONF_IMAGEN = 1,
        CONF_COMPLETO = 2,
    }
}
