/*
 * Reads indicators and the report catalogue through database procedures scoped to the eid and user
 * given at construction, and turns the rows into JSON or DTOs. Running an indicator takes two
 * steps: a lookup of the indicator's row, whose tabla column names a procedure, and then a call of
 * that procedure with the caller's parameters plus the user and eid. The report tree is built in
 * memory from two result tables, categories and reports, linked by id_categoria.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;
using samcore.BancoDatos;

namespace samcore.Utilitario.Reportes
{
    internal class Indicador : IIndicador
    {
        private readonly string m_str_eid;
        private readonly int m_int_idUsuario;

        public Indicador(string p_str_eid, int p_int_idUsuario)
        {
            m_str_eid = p_str_eid;
            m_int_idUsuario = p_int_idUsuario;
        }

        public JArray f_jar_obtenerListadoIndicadores()
        {
            return JArray.FromObject(Documento.f_dts_ejecutar("_listarIndicadores", Documento.p("p_eid", m_str_eid)).Tables[0]);
        }

        public JObject f_jar_ejecutarIndicador(JObject p_job_indicador)
        {
            // A missing or non-numeric id leaves 0, so the lookup then rests on indicador_codigo.
            int.TryParse(p_job_indicador["id"]?.ToString(), out int t_int_id);
            DataTable t_dtt_indicador = Documento.f_dts_ejecutar("_obtenerIndicador", Documento.p("p_id", t_int_id),
                Documento.p("p_indicador_codigo", p_job_indicador["indicador_codigo"]?.ToString()), Documento.p("p_eid", m_str_eid)).Tables[0];
            if (t_dtt_indicador.Rows.Count == 0)
            {
                // The message names the code when one was sent, otherwise the id as received.
                throw new Exception("No existe el indicador " + (p_job_indicador["indicador_codigo"] ?? p_job_indicador["id"]));
            }
            DataRow t_dtr_indicador = t_dtt_indicador.Rows[0];
            // Column tabla holds the name of the procedure to run, not a table.
            string t_str_procedimiento = t_dtr_indicador["tabla"].ToString();
            if (string.IsNullOrWhiteSpace(t_str_procedimiento))
            {
                throw new Exception("El reporte del indicador " + t_dtr_indicador["indicador_codigo"] + " no tiene procedimiento");
            }
            List<KeyValuePair<string, string>> t_lst_parametros = new List<KeyValuePair<string, string>>();
            if (p_job_indicador["parametros"] is JObject t_job_parametros)
            {
                // Each property of parametros becomes a parameter named @p_ plus its name, with
                // its value as text, so {"desde": 5} gives (@p_desde, "5"). A parametros value
                // that is not an object is ignored.
                t_lst_parametros.AddRange(t_job_parametros.Properties().Select(x => new KeyValuePair<string, string>("@p_" + x.Name, x.Value.ToString())));
            }
            // User and eid come from this object and are added after the caller's parameters.
            t_lst_parametros.Add(new KeyValuePair<string, string>("@p_id_usuario", m_int_idUsuario.ToString()));
            t_lst_parametros.Add(new KeyValuePair<string, string>("@p_eid", m_str_eid));
            DataSet t_dts_datos = tablas.f_dts_ejecutarDataSet(t_str_procedimiento, t_lst_parametros);
            if (t_dts_datos == null)
            {
                throw new Exception("No se pudo ejecutar el indicador " + t_dtr_indicador["indicador_codigo"]);
            }
            // Only the first result table becomes datos. A procedure that returns no table gives
            // an empty array.
            return new JObject
            {
                { "id", Convert.ToInt32(t_dtr_indicador["id"]) },
                { "indicador", t_dtr_indicador["indicador"].ToString() },
                { "indicador_codigo", t_dtr_indicador["indicador_codigo"].ToString() },
                { "titulo", t_dtr_indicador["titulo"].ToString() },
                { "descripcion", t_dtr_indicador["descripcion"].ToString() },
                { "datos", t_dts_datos.Tables.Count == 0 ? new JArray() : JArray.FromObject(t_dts_datos.Tables[0]) }
            };
        }

        public List<string> f_jar_obtenerFormatoCodigo(string p_str_codigo, int p_int_idObjeto)
        {
            // Each row's codigo column becomes one entry, in row order.
            return rep_reporte.f_dtt_obtenerCodigos(p_str_codigo, p_int_idObjeto, m_int_idUsuario, m_str_eid).Rows.Cast<DataRow>()
                .Select(r => r["codigo"].ToString()).ToList();
        }

        public string f_str_obtenerNombreReporte(string p_str_codigo, int p_int_idObjeto)
        {
            return rep_reporte.f_str_obtenerNombreReporte(p_str_codigo, p_int_idObjeto, m_int_idUsuario, m_str_eid);
        }

        public JToken f_job_obtenerReportesXCategorias(string p_str_codigo, int? p_int_idObjeto)
        {
            // The first table holds the categories (id, parent in id_categoria, categoria) and the
            // second the reports (id, id_categoria, reporte, orden).
            DataSet t_dts_arbol = Documento.f_dts_ejecutar("_obtenerReportesXCategorias", Documento.p("p_codigo", p_str_codigo), Documento.p("p_eid", m_str_eid));
            List<DataRow> t_lst_categorias = t_dts_arbol.Tables[0].Rows.Cast<DataRow>().ToList();
            List<DataRow> t_lst_reportes = t_dts_arbol.Tables[1].Rows.Cast<DataRow>().ToList();
            // Declared null first so that the lambda below can call itself for nested categories.
            Func<int, JArray> t_fnc_hijas = null;
            // For a parent id, each category whose id_categoria equals it becomes an object with
            // its own reports and, recursively, its children. With categories 3 (parent 0) and 7
            // (parent 3), category 7 ends up in the Children of 3.
            t_fnc_hijas = p_int_padre => new JArray(t_lst_categorias.Where(c => Convert.ToInt32(c["id_categoria"]) == p_int_padre).Select(c =>
            {
                int t_int_id = Convert.ToInt32(c["id"]);
                return new JObject
                {
                    { "Id", t_int_id },
                    { "Category", c["categoria"].ToString() },
                    { "Reports", new JArray(t_lst_reportes.Where(r => Convert.ToInt32(r["id_categoria"]) == t_int_id).Select(r => new JObject
                        {
                            { "Id", Convert.ToInt32(r["id"]) }, { "Report", r["reporte"].ToString() }, { "Order", Convert.ToInt32(r["orden"]) }
                        })) },
                    { "Children", t_fnc_hijas(t_int_id) }
                };
            }));
            // Categories with id_categoria 0 form the top level.
            return new JObject { { "Categories", t_fnc_hijas(0) } };
        }

        public RecursosFiltroResultadoDTO f_obj_obtenerCampoReporteValores(RecursosFiltroDTO p_obj_filtro)
        {
            // Dependencies go to the data layer as a Key/Value table with one row per dependency
            // (Codigo, Valor). Null Dependencias gives an empty table.
            DataTable t_dtt_dependencias = new DataTable();
            t_dtt_dependencias.Columns.Add("Key", typeof(string));
            t_dtt_dependencias.Columns.Add("Value", typeof(string));
            foreach (RecursosFiltroDependenciaDTO t_obj_dependencia in p_obj_filtro.Dependencias ?? new List<RecursosFiltroDependenciaDTO>())
            {
                t_dtt_dependencias.Rows.Add(t_obj_dependencia.Codigo, t_obj_dependencia.Valor);
            }
            int t_int_total = 0;
            // The query fills t_int_total through ref. A null MaximoRegistros is passed as 0.
            DataTable t_dtt_valores = rep_campoReporte.f_obj_consultarCampoReporteValores(p_obj_filtro.Tabla, p_obj_filtro.PalabraClave,
                p_obj_filtro.MaximoRegistros ?? 0, t_dtt_dependencias, ref t_int_total, m_int_idUsuario, m_str_eid, p_obj_filtro.Condicion);
            // The query's columns Id, Resource and Code fill each RecursoValorDTO.
            return new RecursosFiltroResultadoDTO
            {
                TotalRegistros = t_int_total,
                Registros = t_dtt_valores.Rows.Cast<DataRow>().Select(r => new RecursoValorDTO
                {
                    Id = Convert.ToInt32(r["Id"]),
                    Recurso = r["Resource"].ToString(),
                    Codigo = r["Code"].ToString()
                }).ToList()
            };
        }
    }
}
