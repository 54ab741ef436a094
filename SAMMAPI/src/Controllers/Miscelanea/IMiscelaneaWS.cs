/*
 * Declares shared helpers together with the caller context as settable m_int_idUsuario, m_str_eid
 * and m_str_uid properties. Two f_job_armarRespuesta overloads build a JObject answer, one from a
 * code, a description and an id, the other from two texts. f_str_leerArchivo reports failure
 * through an out error text.
 */
using Newtonsoft.Json.Linq;
using System.Data;

namespace Controllers.Miscelanea
{
    internal interface IMiscelaneaWS
    {
        int m_int_idUsuario { get; set; }
        string m_str_eid { get; set; }
        string m_str_uid { get; set; }
        JObject f_job_armarRespuesta(string p_str_codigo, string p_str_descripcion, int p_int_id);
        JObject f_job_armarRespuesta(string respuesta, string mensaje);
        JObject f_job_dataRowToJObject(DataRow p_dtr_registro);
        string GetUserIP();
        string f_str_obtenerVersionSammapi();
        string f_str_leerArchivo(string p_str_ruta, out string p_str_error);
        bool f_bol_permitirRegistrarLog(string p_str_aplicacion);
        JArray f_jar_convertirMinusculasNombresAtributos(JArray p_jar_objetos, string p_str_propiedadHijos);
    }
}
