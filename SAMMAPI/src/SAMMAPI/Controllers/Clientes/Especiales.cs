namespace SAMMAPI.Controllers.Clientes
{
    /// <summary>
    /// Work done for particular customers. The SELVIRO document is created in SELVIRO's own
    /// system, an outside system that can't be had here (no stand-in exists for it), so the call
    /// reports that it was not made.
    /// </summary>
    internal class Especiales : IEspeciales
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public Especiales(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public string f_str_crearDocumentoSELVIRO(int p_int_idSolicitud)
        {
            return "error|No se creó el documento en SELVIRO para el documento " + p_int_idSolicitud + ": el sistema SELVIRO no está disponible";
        }
    }
}
