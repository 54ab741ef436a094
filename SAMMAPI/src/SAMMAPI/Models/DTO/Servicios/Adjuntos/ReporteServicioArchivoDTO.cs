namespace SAMMAPI.Models.DTO.Servicios.Adjuntos
{
    /// <summary>A file of a service report: the order, the report, the programming, and the checklist
    /// attribute it answers when id_atributo is given.</summary>
    public class ReporteServicioArchivoDTO
    {
        public string identificador { get; set; }
        public int id_ot { get; set; }
        public int id_reporte { get; set; }
        public int id_programacion { get; set; }
        public int id_lista { get; set; }
        public int id_atributo { get; set; }
        public string descripcion { get; set; }
        public ImagenReporteServicioDTO imagen { get; set; }
    }

    public class ImagenReporteServicioDTO
    {
        public string base64 { get; set; }
        public string tipo { get; set; }
    }
}
