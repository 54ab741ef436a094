namespace samcore.Modelos.Documentos
{
    /// <summary>Un documento pendiente de sincronizar con un punto de integración.</summary>
    public class DocumentosASincronizar
    {
        public int id_documento { get; set; }
        public int id_puntoIntegracion { get; set; }
    }
}
