namespace samcore
{
    /// <summary>
    /// Sections of the technical report, by the number gen_config "seccionesreporte" lists them with
    /// (a comma-separated order).
    /// </summary>
    public enum enu_seccionesReporte
    {
        datosGenerales = 1,
        tiempos = 2,
        trabajos = 3,
        recomendaciones = 4,
        compromisos = 5,
        repuestos = 6,
        checkList = 7,
        firma = 8,
        evaluacion = 9,
        adjuntos = 10,
        gastos = 11
    }
}
