using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Utilitario
{
    /// <summary>A report PDF: file name, where it was kept and its content in base64.</summary>
    public class ReporteDTO
    {
        public string nombre { get; set; }
        public string ubicacion { get; set; }
        public string base64 { get; set; }
    }

    /// <summary>Which report to make: its code and the values of its fields (campo "id" = the object).</summary>
    public class ReporteFiltroDTO
    {
        public string reporte_codigo { get; set; }
        public List<CampoReporteFiltroDTO> campoReporte { get; set; }
    }

    public class CampoReporteFiltroDTO
    {
        public string campo { get; set; }
        public string valor { get; set; }
    }
}
