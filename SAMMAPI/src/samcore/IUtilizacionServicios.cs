namespace samcore
{
    /// <summary>
    /// The request log: every call of the API is written to seg_registroPeticion and later marked
    /// with its outcome.
    /// </summary>
    public interface IUtilizacionServicios
    {
        /// <summary>Writes the request and returns the id of its row.</summary>
        int f_int_registrarPeticion(int p_int_idUsuario, string p_str_ip, string p_str_modulo, string p_str_nombre, string p_str_contenido);

        /// <summary>Records the outcome on the row of the request <paramref name="IdDetallePeticion"/>.</summary>
        void s_marcarRespuestaPeticion(int IdDetallePeticion, bool Estado, string Respuesta, bool p_bol_respuestaEnArchivo = false, string p_str_codigoPeticion = "");

        /// <summary>Records the outcome on the row of the last request this instance registered.</summary>
        void s_marcarRespuestaPeticion(bool Estado, string Respuesta, bool p_bol_respuestaEnArchivo = false, string p_str_codigoPeticion = "");
    }
}
