namespace samcore
{
    /// <summary>
    /// Result words written at the head of replies and of the request log ("ok|...", "error|...").
    /// Callers use the member names as text (ToString), so each name keeps its own value.
    /// </summary>
    public enum respuesta
    {
        ok,
        OK,
        Ok,
        error,
        ERROR,
        exito,
        Exito,
        exitosa,
        exitoso,
        fallido,
        Fallo,
        Fracaso,
        ErrorNegocio,
        por_procesar,
        MensajeOkSimple,
        NoOk,
        positivo,
        success,
        Datos_ok,
        JOB_OK,
        JOB_ERROR
    }
}
