using samcore.Modelos.ReportService;
using samcore.Modelos.Utilitario;

namespace samcore.ReportService
{
    /// <summary>PDFs made by the report server at the setting urlReportService.</summary>
    public partial interface IReportService
    {
        /// <summary>The PDF of the report for the filter, kept in the site's temp folder.</summary>
        ArchivoBaseModel f_obj_generarReporte(FiltroReporteModelo p_obj_filtro);

        /// <summary>The PDF of report p_int_idReporte for object p_int_idObjeto.</summary>
        ArchivoBaseModel f_obj_generarReporte(int p_int_idReporte, int p_int_idObjeto);
    }

    /// <summary>Values of the setting tipoReportServices.</summary>
    public enum enu_tipoIntegracionReporteServices
    {
        ReportService = 1
    }
}
