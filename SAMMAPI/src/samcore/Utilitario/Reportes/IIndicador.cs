using System.Collections.Generic;
using Newtonsoft.Json.Linq;
using samcore.BancoDatos;

namespace samcore.Utilitario.Reportes
{
    /// <summary>Indicators and the report catalogue read from the database (reports, formats, categories).</summary>
    public interface IIndicador
    {
        /// <summary>The active indicators: id, name, code, title, description and report.</summary>
        JArray f_jar_obtenerListadoIndicadores();

        /// <summary>
        /// Runs the indicator {"id" or "indicador_codigo", "parametros": {name: value}}: the
        /// procedure its report names (column tabla) with the parameters, the caller and the eid.
        /// </summary>
        JObject f_jar_ejecutarIndicador(JObject p_job_indicador);

        /// <summary>Codes of the formats (reports marked esFormato) of the screen or table code for the object.</summary>
        List<string> f_jar_obtenerFormatoCodigo(string p_str_codigo, int p_int_idObjeto);

        /// <summary>The name a format of the code gives the object's report; "" when there is none.</summary>
        string f_str_obtenerNombreReporte(string p_str_codigo, int p_int_idObjeto);

        /// <summary>{"Categories": [{Id, Category, Reports: [{Id, Report, Order}], Children: [...]}]}: the report tree, only the reports of the code when one is given.</summary>
        JToken f_job_obtenerReportesXCategorias(string p_str_codigo, int? p_int_idObjeto);

        /// <summary>The rows of a table that a report field offers, searched by keyword and dependencies.</summary>
        RecursosFiltroResultadoDTO f_obj_obtenerCampoReporteValores(RecursosFiltroDTO p_obj_filtro);
    }

    public static class FabricaReportes
    {
        public static IIndicador f_obj_obtenerReportes(string p_str_eid, int p_int_idUsuario)
        {
            return new Indicador(p_str_eid, p_int_idUsuario);
        }
    }
}
