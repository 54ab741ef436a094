namespace samcore
{
    /// <summary>Resultado de validar un usuario y su clave.</summary>
    public struct est_VariablesAutenticacion
    {
        public bool bln_autenticado;
        public int int_id_usuario;
        /// <summary>Motivo del rechazo; vacío cuando el usuario quedó autenticado.</summary>
        public string str_mensaje;
    }
}
