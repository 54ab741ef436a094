namespace samm_logica
{
    /// <summary>Kinds of movement in the equipment's history (equ_trazabilidad.id_tipoTrazabilidad); 0 is a change of state.</summary>
    public enum enu_trazabilidadTipo
    {
        HOROMETRO = 1
    }

    /// <summary>Kinds of programming (ort_programacion.id_tipoProgramacion).</summary>
    public enum enu_tipoProgramacion
    {
        OT = 1
    }

    /// <summary>The machine session a programming was made in; the app has none.</summary>
    public enum enu_sesionMaquina
    {
        SIN_SESION_MAQUINA = 0
    }
}
