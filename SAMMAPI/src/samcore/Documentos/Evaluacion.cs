/*
 * Reads the questions and answer options of a document subtype's evaluations, and the parameter
 * that decides whether the person surveyed is required. The factory builds each instance with the
 * caller's user id, eid and uid. The other part of this class reads those same fields when it
 * inserts answers.
 */
using System.Data;
using capadatos.samm_datos;

namespace samcore
{
    /// <summary>The evaluations (surveys) that documents of a subtype carry.</summary>
    public partial interface IEvaluacion
    {
        /// <summary>The questions (table doc_pregunta) and their options (table doc_opcionRespuesta) of the subtype's evaluations.</summary>
        DataSet f_dts_consultarEvaluacionesXsubtipoDocumento(int p_int_idSubtipoDocumento);

        /// <summary>Whether an evaluation must name the person surveyed (general parameter esRequeridoPersonaEncuestada).</summary>
        bool f_bol_esRequeridoPersonaEncuestada();
    }

    public static partial class FabricaEvaluacion
    {
        public static IEvaluacion f_obtenerEvaluacion(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new Evaluacion(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }

    internal partial class Evaluacion : IEvaluacion
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public Evaluacion(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public DataSet f_dts_consultarEvaluacionesXsubtipoDocumento(int p_int_idSubtipoDocumento)
        {
            // The renames rely on the data layer returning questions first and options second, and
            // on there being at least two tables.
            DataSet t_dts_evaluaciones = doc_evaluacion.f_dts_evaluacionesXsubtipoDocumento(p_int_idSubtipoDocumento, m_int_idUsuario);
            t_dts_evaluaciones.Tables[0].TableName = "doc_pregunta";
            t_dts_evaluaciones.Tables[1].TableName = "doc_opcionRespuesta";
            return t_dts_evaluaciones;
        }

        public bool f_bol_esRequeridoPersonaEncuestada()
        {
            string t_str_valor = Aplicacion.f_str_parametroGeneral("esRequeridoPersonaEncuestada", "general", m_str_eid);
            // Only "1", or "true" in any letter case, turns the requirement on: "True" gives true,
            // while "yes" or "" gives false.
            return t_str_valor == "1" || t_str_valor.Equals("true", System.StringComparison.OrdinalIgnoreCase);
        }
    }
}
