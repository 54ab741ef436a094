namespace samcore.Modelos.Utilitario
{
    /// <summary>A file on its way in or out: name, path on this machine and bytes.</summary>
    public class ArchivoBaseModel
    {
        public string Nombre { get; set; }
        public string Ubicacion { get; set; }
        public byte[] Archivo { get; set; }
    }
}
