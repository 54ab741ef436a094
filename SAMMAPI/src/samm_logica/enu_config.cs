namespace samm_logica
{
    /// <summary>Names of general parameters (gen_config.config) read through samcore.Aplicacion.f_str_parametroGeneral.</summary>
    public enum enu_config
    {
        _105,
        esTextoEnriquecido
    }
}
