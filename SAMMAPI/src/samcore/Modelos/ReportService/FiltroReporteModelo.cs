using System.Collections.Generic;

namespace samcore.Modelos.ReportService
{
    /// <summary>What the report server is asked for: report, object, its table and parameter values.</summary>
    public class FiltroReporteModelo
    {
        public int IdReporte { get; set; }
        public int? IdObjeto { get; set; }
        public string Tabla { get; set; }
        public List<ParametroReporteModelo> Parametros { get; set; }
    }

    /// <summary>Value of one parameter (rep_campoReporte id) of a report.</summary>
    public class ParametroReporteModelo
    {
        public int Id { get; set; }
        public string Valor { get; set; }
    }
}
