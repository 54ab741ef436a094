/*
 * Stores the survey answered on a document. It checks the JSON, then fetches the evaluations of
 * the answered questions from doc_pregunta in one query. It inserts one doc_documento_evaluacion
 * per distinct evaluation, then one doc_documento_opcionRespuesta per answer. Replies use the
 * "kind|message" form, where "" means saved. Each insert is checked before the next, so a failure
 * returns at once with whatever was inserted before it.
 */
using System;
using System.Data;
using System.Linq;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    public partial interface IEvaluacion
    {
        /// <summary>
        /// Saves the evaluation answered on the document: {personaEncuestada, observaciones,
        /// respuestas: [{id_pregunta, id_opcionRespuesta}]}, one doc_documento_evaluacion per evaluation
        /// the questions belong to and one answer each. "" when saved, otherwise why not.
        /// </summary>
        string f_str_guardarEvaluacion(JObject p_job_evaluacion, int p_int_idDocumento, DateTime p_dat_fecha);
    }

    internal partial class Evaluacion
    {
        public string f_str_guardarEvaluacion(JObject p_job_evaluacion, int p_int_idDocumento, DateTime p_dat_fecha)
        {
            // A missing or null personaEncuestada becomes "", which is rejected only when the
            // general parameter requires it.
            string t_str_persona = p_job_evaluacion["personaEncuestada"]?.ToString() ?? "";
            if (t_str_persona == "" && f_bol_esRequeridoPersonaEncuestada())
            {
                return "schema|Es requerido el campo personaEncuestada en evaluacion";
            }
            // A missing or non-array respuestas counts as no answers, and OfType drops any element
            // that is not an object.
            JObject[] t_objV_respuestas = (p_job_evaluacion["respuestas"] as JArray ?? new JArray()).OfType<JObject>().ToArray();
            // Casting a missing key or a JSON null to int? gives null, so every answer must carry
            // both ids before anything is written.
            if (t_objV_respuestas.Any(x => (int?)x["id_pregunta"] == null || (int?)x["id_opcionRespuesta"] == null))
            {
                return "schema|Cada respuesta de evaluacion requiere id_pregunta e id_opcionRespuesta";
            }
            // With no answers nothing is stored, not even an evaluation header, and the call still
            // reports success.
            if (t_objV_respuestas.Length == 0) return "";
            // Distinct keeps the id list short: answers to questions 4, 4 and 9 give the filter
            // "id in (4,9)".
            DataTable t_dtt_preguntas = new ConsultaBD().f_dtt_datosXtabla("doc_pregunta",
                "id in (" + string.Join(",", t_objV_respuestas.Select(x => (int)x["id_pregunta"]).Distinct()) + ")", "id, id_evaluacion", m_str_eid);
            // Each evaluation gets one header row, however many of its questions were answered; a
            // question id the query did not find adds no header.
            foreach (int t_int_idEvaluacion in t_dtt_preguntas.Rows.Cast<DataRow>().Select(r => Convert.ToInt32(r["id_evaluacion"])).Distinct())
            {
                doc_documento_evaluacion t_doc_evaluacion = new doc_documento_evaluacion(m_int_idUsuario)
                {
                    a_str_personaEncuestada = t_str_persona,
                    a_dat_fechaEncuesta_ff = p_dat_fecha,
                    a_int_id_documento = p_int_idDocumento,
                    a_int_id_evaluacion = t_int_idEvaluacion,
                    a_str_observaciones = p_job_evaluacion["observaciones"]?.ToString() ?? ""
                };
                string t_str_res = t_doc_evaluacion.f_strInsertar(m_str_uid, m_str_eid);
                if (t_str_res != "") return "error|" + t_str_res;
            }
            foreach (JObject t_job_respuesta in t_objV_respuestas)
            {
                int t_int_idPregunta = (int)t_job_respuesta["id_pregunta"];
                // An id the query did not return means the question does not exist, but the
                // evaluation headers are already inserted by this point.
                if (!t_dtt_preguntas.Rows.Cast<DataRow>().Any(r => Convert.ToInt32(r["id"]) == t_int_idPregunta))
                {
                    return "noexist|No existe la pregunta " + t_int_idPregunta;
                }
                string t_str_res = new doc_documento_opcionRespuesta(m_int_idUsuario)
                {
                    a_int_id_documento = p_int_idDocumento,
                    a_int_id_pregunta = t_int_idPregunta,
                    a_int_id_opcionRespuesta = (int)t_job_respuesta["id_opcionRespuesta"]
                }.f_strInsertar(m_str_uid, m_str_eid);
                if (t_str_res != "") return "error|" + t_str_res;
            }
            return "";
        }
    }
}
