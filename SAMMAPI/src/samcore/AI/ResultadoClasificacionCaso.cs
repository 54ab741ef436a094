namespace samcore.AI
{
    /// <summary>The answer of the AI service to a case, with its analysis.</summary>
    public class ResultadoClasificacionCaso
    {
        public string Respuesta { get; set; }
        public AnalisisCaso Analisis { get; set; }
    }

    /// <summary>Priority, reasoning, the user assigned (id and name) and guidance for the case.</summary>
    public class AnalisisCaso
    {
        public string Prioridad { get; set; }
        public string Razonamiento { get; set; }
        public int IdAsignado { get; set; }
        public string UsuarioAsignado { get; set; }
        public string Orientacion { get; set; }
    }
}
