/*
 * Serves report data in two ways: a resource search and a tree of report categories. The search
 * maps the incoming SearchFilterDTO into a RecursosFiltroDTO, runs it through a_indicador and maps
 * the result back. For the category tree, the tipoReportServices setting picks the source. With
 * Datawarehouse, a_indicador supplies the JSON. With ReportService, an external service returns a
 * string whose Data member is parsed. Both sources end in the same recursive mapping, which reads
 * every JSON property in PascalCase first and camelCase second. The indicator and the three
 * settings are fixed in the constructor, so every later call on the instance uses them.
 */
using samcore;
using samcore.BancoDatos;
using samcore.Modelos.ReportService;
using samcore.ReportService;
using System;
using System.Collections.Generic;
using System.Web.Http;
using System.Web.Http.Description;
using Newtonsoft.Json.Linq;
using samcore.Utilitario.Reportes;
using IIndicador = samcore.Utilitario.Reportes.IIndicador;
using System.Web.Configuration;

namespace SAMMAPI.Controllers.Reporte
{
    public class Reportes : IReportes
    {
        /// <summary>
        /// Built once from the constructor's eid and user id, and used by the search and by the
        /// Datawarehouse branch.
        /// </summary>
        private readonly IIndicador a_indicador;
        private readonly string m_str_tipoReportServices;
        private readonly string m_str_urlReportService;
        private readonly string m_str_ubicacionSitioPrincipal;

        /// <summary>
        /// These three values go to FabricaReportService. Because they are settable, a change after
        /// construction reaches that call but not a_indicador, which keeps the constructor
        /// arguments.
        /// </summary>
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        public Reportes(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;

            a_indicador = FabricaReportes.f_obj_obtenerReportes(p_str_eid, p_int_idUsuario);

            // The setting is trimmed so stray whitespace can't break the exact match against the
            // enum names. A missing key stays null, and the category call then throws
            // NotImplementedException.
            m_str_tipoReportServices = WebConfigurationManager.AppSettings["tipoReportServices"]?.Trim();
            m_str_urlReportService = WebConfigurationManager.AppSettings["urlReportService"];
            m_str_ubicacionSitioPrincipal = WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
        }

        public SearchResultDTO<ResourceDTO> f_obj_obtenerRecursosXFiltro(SearchFilterDTO p_obj_filtroBuscador)
        {
            var t_obj_filtro = f_obj_mapearFiltroRecursos(p_obj_filtroBuscador);
            var t_obj_resultado = a_indicador.f_obj_obtenerCampoReporteValores(t_obj_filtro);

            return f_obj_mapearCamposReporteValoresResultado(t_obj_resultado);
        }

        public SAMMAPI.Models.ReportService.CategoriasReporteDTO f_obj_obtenerReportesXCategorias(string p_str_codigo, int? p_int_idObjeto)
        {
            // The comparison is ordinal and case-sensitive, so a setting of "datawarehouse"
            // matches neither branch and throws.
            if (m_str_tipoReportServices == TipoReportServices.Datawarehouse.ToString())
            {
                return f_obj_mapearCategoriasReporte(a_indicador.f_job_obtenerReportesXCategorias(p_str_codigo, p_int_idObjeto));
            }

            if (m_str_tipoReportServices != TipoReportServices.ReportService.ToString())
            {
                throw new NotImplementedException("El valor configurado para tipoReportServices no está implementado.");
            }

            // The external service gets the authorization header of the current request (Global.g_str_token).
            IReportService reportService = FabricaReportService.obtenerDatosReportService(m_int_idUsuario, m_str_eid, m_str_uid, Global.g_str_token, m_str_ubicacionSitioPrincipal, m_str_urlReportService);
            string t_str_respuesta = reportService.f_str_obtenerReportesXCategorias(p_str_codigo, p_int_idObjeto);

            JObject t_job_respuesta = JObject.Parse(t_str_respuesta);
            // JObject.Parse fails unless the response is a JSON object. Both {"Data":{...}} and
            // {"data":{...}} are accepted.
            JToken t_jtk_datos = t_job_respuesta["Data"] ?? t_job_respuesta["data"];

            // A response with neither spelling throws. A response whose Data lacks a Categories
            // array instead yields an empty result.
            if (t_jtk_datos == null)
            {
                throw new Exception("No existe la propiedad Data en la respuesta del Report Service.");
            }

            return f_obj_mapearCategoriasReporte(t_jtk_datos);
        }

        private static RecursosFiltroDTO f_obj_mapearFiltroRecursos(SearchFilterDTO p_obj_filtroBuscador)
        {
            // A null filter becomes an empty one, so every field maps to its default instead of
            // throwing.
            p_obj_filtroBuscador = p_obj_filtroBuscador ?? new SearchFilterDTO();

            // Dependencias is always a list, even when the caller sent no dependencies.
            RecursosFiltroDTO t_obj_filtro = new RecursosFiltroDTO
            {
                Tabla = p_obj_filtroBuscador.Code,
                PalabraClave = p_obj_filtroBuscador.Keyword,
                MaximoRegistros = p_obj_filtroBuscador.MaxRecords,
                Condicion = p_obj_filtroBuscador.Condition,
                Dependencias = new List<RecursosFiltroDependenciaDTO>()
            };

            if (p_obj_filtroBuscador.Dependencies != null)
            {
                // Each dependency is copied as a Codigo/Valor pair, keeping the incoming order.
                foreach (DependencyDTO t_obj_dependencia in p_obj_filtroBuscador.Dependencies)
                {
                    t_obj_filtro.Dependencias.Add(new RecursosFiltroDependenciaDTO
                    {
                        Codigo = t_obj_dependencia.Code,
                        Valor = t_obj_dependencia.Value
                    });
                }
            }

            return t_obj_filtro;
        }

        private static SearchResultDTO<ResourceDTO> f_obj_mapearCamposReporteValoresResultado(RecursosFiltroResultadoDTO p_obj_resultado)
        {
            // TotalRecords is copied as the indicator reports it, independent of how many Records
            // are mapped below.
            SearchResultDTO<ResourceDTO> t_obj_resultadoRecursos = new SearchResultDTO<ResourceDTO>
            {
                Records = new List<ResourceDTO>(),
                TotalRecords = p_obj_resultado.TotalRegistros
            };

            // A null Registros leaves Records as an empty list rather than null.
            if (p_obj_resultado.Registros != null)
            {
                foreach (RecursoValorDTO t_obj_recurso in p_obj_resultado.Registros)
                {
                    t_obj_resultadoRecursos.Records.Add(new ResourceDTO
                    {
                        Id = t_obj_recurso.Id,
                        Resource = t_obj_recurso.Recurso,
                        Code = t_obj_recurso.Codigo
                    });
                }
            }

            return t_obj_resultadoRecursos;
        }

        private static SAMMAPI.Models.ReportService.CategoriasReporteDTO f_obj_mapearCategoriasReporte(JToken p_jtk_datos)
        {
            SAMMAPI.Models.ReportService.CategoriasReporteDTO t_obj_resultado = new SAMMAPI.Models.ReportService.CategoriasReporteDTO();
            // Because of "as JArray", a Categories value that is not an array counts as absent and
            // returns the empty result.
            JArray t_jar_categorias = (p_jtk_datos["Categories"] as JArray) ?? (p_jtk_datos["categories"] as JArray);

            if (t_jar_categorias == null)
            {
                return t_obj_resultado;
            }

            foreach (JToken t_jtk_categoria in t_jar_categorias)
            {
                // Each element is cast to JObject, so a non-object entry throws
                // InvalidCastException.
                t_obj_resultado.Categorias.Add(f_obj_mapearCategoriaReporte((JObject)t_jtk_categoria));
            }

            return t_obj_resultado;
        }

        private static SAMMAPI.Models.ReportService.CategoriaReporteDTO f_obj_mapearCategoriaReporte(JObject p_job_categoria)
        {
            // Each field falls back from PascalCase to camelCase, then to a default. For example,
            // {"id":7,"category":"Ventas"} gives Id 7, and an object with no id at all gives 0.
            SAMMAPI.Models.ReportService.CategoriaReporteDTO t_obj_categoria = new SAMMAPI.Models.ReportService.CategoriaReporteDTO
            {
                Id = p_job_categoria["Id"]?.Value<int>() ?? p_job_categoria["id"]?.Value<int>() ?? 0,
                Categoria = p_job_categoria["Category"]?.Value<string>() ?? p_job_categoria["category"]?.Value<string>()
            };

            // Reports and Children are read independently, so one category can hold both reports
            // and subcategories.
            JArray t_jar_reportes = (p_job_categoria["Reports"] as JArray) ?? (p_job_categoria["reports"] as JArray);
            JArray t_jar_hijos = (p_job_categoria["Children"] as JArray) ?? (p_job_categoria["children"] as JArray);

            if (t_jar_reportes != null)
            {
                foreach (JToken t_jtk_reporte in t_jar_reportes)
                {
                    JObject t_job_reporte = (JObject)t_jtk_reporte;
                    // Orden is read with the same fallback and defaults to 0 when missing. Reports
                    // keep their JSON order and are not sorted by Orden.
                    t_obj_categoria.Reportes.Add(new SAMMAPI.Models.ReportService.ReporteCategoriaDTO
                    {
                        Id = t_job_reporte["Id"]?.Value<int>() ?? t_job_reporte["id"]?.Value<int>() ?? 0,
                        Reporte = t_job_reporte["Report"]?.Value<string>() ?? t_job_reporte["report"]?.Value<string>(),
                        Orden = t_job_reporte["Order"]?.Value<int>() ?? t_job_reporte["order"]?.Value<int>() ?? 0
                    });
                }
            }

            if (t_jar_hijos != null)
            {
                foreach (JToken t_jtk_hijo in t_jar_hijos)
                {
                    // Each child goes through this same method, so the nesting depth of the result
                    // mirrors the JSON.
                    t_obj_categoria.Hijos.Add(f_obj_mapearCategoriaReporte((JObject)t_jtk_hijo));
                }
            }

            return t_obj_categoria;
        }
    }
}
