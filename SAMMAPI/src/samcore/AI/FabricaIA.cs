namespace samcore.AI
{
    public static class FabricaIA
    {
        /// <summary>The case classifier of the user; each call to the AI service is written to the log folder.</summary>
        public static IClasificadorCasoAI f_obj_obtenerClasificadorCaso(int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_carpetaLogs)
        {
            return new ClasificadorCasoAI(p_int_idUsuario, p_str_eid, p_str_uid, p_str_carpetaLogs);
        }
    }
}
