namespace samcore.Modelos.Utilitario
{
    /// <summary>A stored file: its content and what the API shows of it.</summary>
    public class ArchivoModel
    {
        public string Nombre { get; set; }
        public string Descripcion { get; set; }
        public string TipoArchivo { get; set; }
        public string Url { get; set; }
        public byte[] Contenido { get; set; }
    }
}
