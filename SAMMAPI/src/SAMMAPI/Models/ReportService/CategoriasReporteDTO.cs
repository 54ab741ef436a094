/*
 * Shapes a report catalog as a tree: the root holds top-level categories, and each category lists
 * its reports and child categories of the same type, to any depth.
 */
using System.Collections.Generic;

namespace SAMMAPI.Models.ReportService
{
    public class CategoriasReporteDTO
    {
        public List<CategoriaReporteDTO> Categorias { get; set; } = new List<CategoriaReporteDTO>();
    }

    public class CategoriaReporteDTO
    {
        public int Id { get; set; }
        public string Categoria { get; set; }
        /// <summary>
        /// The lists start empty, so a new object has no null list unless one is assigned.
        /// </summary>
        public List<ReporteCategoriaDTO> Reportes { get; set; } = new List<ReporteCategoriaDTO>();
        public List<CategoriaReporteDTO> Hijos { get; set; } = new List<CategoriaReporteDTO>();
    }

    public class ReporteCategoriaDTO
    {
        public int Id { get; set; }
        public string Reporte { get; set; }
        public int Orden { get; set; }
    }

}
