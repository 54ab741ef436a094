namespace Controllers.Servicios.PRITALIO
{
    internal interface IPRITALIO
    {
        /// <summary>
        /// Takes the raw request text and returns a string reply.
        /// </summary>
        string f_str_crearSolicitudLlamada(string p_str_request);
    }
}
