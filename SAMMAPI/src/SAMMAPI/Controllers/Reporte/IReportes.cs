using samcore.Modelos.ReportService;
using SAMMAPI.Models.ReportService;

namespace SAMMAPI.Controllers.Reporte
{
    /// <summary>
    /// Contract for finding reports by search filter or by interface action.
    /// </summary>
    public interface IReportes
    {
        /// <summary>
        /// Obtener reportes filtrados por filtro
        /// </summary>
        /// <param name="filtroBuscador"></param>
        /// <returns></returns>
        SearchResultDTO<ResourceDTO> f_obj_obtenerRecursosXFiltro(SearchFilterDTO filtroBuscador);

        /// <summary>
        /// Obtener reportes filtrados por acciones de interfaz o códigos
        /// </summary>
        /// <param name="p_str_codigo">Código de la interfaz (ej: matricula/crearFamilia)"</param>
        /// <param name="p_int_idObjeto">Identificador de la accion dentro de código</param>
        /// <returns></returns>
        CategoriasReporteDTO f_obj_obtenerReportesXCategorias(string p_str_codigo, int? p_int_idObjeto);
    }
}
