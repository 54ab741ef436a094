/*
 * Serves the certificate kinds of the session's user and entity. Single and active-list queries
 * read through equ_certificado. Adds and updates take a JSON object whose equ_certificado array
 * goes record by record through RegistrosCertificado.f_str_procesar, which collects one envelope
 * per record. RegistrosCertificado is also what the configuration and issued-certificate classes
 * use for array handling, id reading, field mapping and not-found envelopes.
 */
using System;
using System.Data;
using capadatos.samm_datos;
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;
using samcore;
using SAMMAPI.Models.DTO.Certificado;

namespace SAMMAPI.Controllers.Mantenimiento
{
    /// <summary>
    /// The kinds of certificate (equ_certificado): name, component, unit, category, scope and the
    /// days an issued certificate lasts. Deleting one makes it inactive.
    /// </summary>
    public class Certificado : ICertificado
    {
        /// <summary>
        /// The user id goes to every record constructor. eid filters every list query and is passed
        /// to inserts, and uid is passed only to inserts.
        /// </summary>
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public Certificado(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public CertificadoDTO f_obj_consultarCertificado(int id)
        {
            var cer_certificado = new equ_certificado(id, m_int_idUsuario);
            // An unknown or deleted certificate throws before the row query runs. The Exception's
            // message is the not-found envelope as JSON text.
            if (cer_certificado.a_int_id == 0 || !cer_certificado.a_bol_active)
                throw new Exception(RegistrosCertificado.f_job_noExiste("el certificado", id).ToString());
            DataTable dtt_certificado = equ_certificado.f_dttequ_certificados("id = " + id, "", "", m_str_eid);
            // The DataTable is turned into a JSON array, and its first row is mapped to the DTO.
            return JArray.FromObject(dtt_certificado)[0].ToObject<CertificadoDTO>();
        }

        public string f_str_consultarCertificados()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(equ_certificado.f_dttequ_certificados("active = 1", "id", "", m_str_eid));
        }

        /// <summary>Adds each record of the array equ_certificado; its name (certificado) is required.</summary>
        public string f_str_agregarCertificado(string p_str_json)
        {
            return RegistrosCertificado.f_str_procesar(p_str_json, "equ_certificado", "certificado_codigo", job_registro =>
            {
                // The name is checked on the raw JSON before mapping. A missing, null or blank
                // certificado gives a schema envelope with id 0, and nothing is inserted.
                if (string.IsNullOrWhiteSpace(job_registro["certificado"]?.ToString()))
                    return Tuple.Create("schema|El campo certificado es obligatorio", 0);
                var cer_certificado = new equ_certificado(m_int_idUsuario);
                string str_error = RegistrosCertificado.f_str_asignar(job_registro, cer_certificado);
                // The insert runs only when mapping returned "". An empty string from either step
                // means success, and the id reported is the one the insert set on the record.
                if (str_error == "") str_error = cer_certificado.f_strInsertar(m_str_uid, m_str_eid);
                return Tuple.Create(str_error == "" ? "ok|" + cer_certificado.a_str_certificado : str_error, cer_certificado.a_int_id);
            });
        }

        /// <summary>Updates each record of the array equ_certificado, found by its id.</summary>
        public string f_str_actualizarCertificado(string p_str_json)
        {
            return RegistrosCertificado.f_str_procesar(p_str_json, "equ_certificado", "certificado_codigo", job_registro =>
            {
                int int_id = RegistrosCertificado.f_int_id(job_registro);
                var cer_certificado = new equ_certificado(int_id, m_int_idUsuario);
                // Only a record that loads with id 0 is refused here; an inactive one is still
                // updated.
                if (cer_certificado.a_int_id == 0) return Tuple.Create("noexist|No existe el certificado " + int_id, int_id);
                string str_error = RegistrosCertificado.f_str_asignar(job_registro, cer_certificado);
                if (str_error == "") str_error = cer_certificado.f_strActualizar();
                return Tuple.Create(str_error == "" ? "ok|" + cer_certificado.a_str_certificado : str_error, int_id);
            });
        }

        public string f_str_eliminarCertificado(int id)
        {
            var cer_certificado = new equ_certificado(id, m_int_idUsuario);
            if (cer_certificado.a_int_id == 0) return RegistrosCertificado.f_job_noExiste("el certificado", id).ToString();
            // Deleting only clears the active flag and saves it through f_strActivar. The row
            // stays, but the single and active-list queries no longer return it.
            cer_certificado.a_bol_active = false;
            string str_error = cer_certificado.f_strActivar();
            return MiscelaneaWS.f_job_definirRespuesta(null, str_error == "" ? "ok|Certificado eliminado" : str_error, id).ToString();
        }
    }

    /// <summary>What the three certificate classes share: the array of records of a request, one envelope each.</summary>
    internal static class RegistrosCertificado
    {
        /// <summary>Runs the action on each record of the array under the key; one envelope per record.</summary>
        internal static string f_str_procesar(string p_str_json, string p_str_llave, string p_str_campoCodigo, Func<JObject, Tuple<string, int>> p_fun_accion)
        {
            JObject job_request = JObject.Parse(p_str_json);
            var jar_respuesta = new JArray();
            // A missing key, or a value that is not an array, gives a one-element array holding a
            // schema envelope. Callers therefore always receive a JSON array.
            if (!(job_request[p_str_llave] is JArray jar_registros))
            {
                jar_respuesta.Add(MiscelaneaWS.f_job_definirRespuesta(null, "schema|El campo " + p_str_llave + " es obligatorio", 0));
                return jar_respuesta.ToString();
            }
            // Each element is cast to JObject, so a non-object element throws. Each record's code
            // field, when present, is echoed in its envelope so results can be matched to inputs.
            foreach (JObject job_registro in jar_registros)
            {
                Tuple<string, int> tup_resultado = p_fun_accion(job_registro);
                jar_respuesta.Add(MiscelaneaWS.f_job_definirRespuesta(job_registro[p_str_campoCodigo]?.ToString(), tup_resultado.Item1, tup_resultado.Item2));
            }
            return jar_respuesta.ToString();
        }

        internal static int f_int_id(JObject p_job_registro)
        {
            // Only a JSON integer is read. A string such as "5", a missing id or any other token
            // type gives 0.
            return p_job_registro["id"]?.Type == JTokenType.Integer ? (int)p_job_registro["id"] : 0;
        }

        internal static string f_str_asignar(JObject p_job_registro, object p_obj_registro)
        {
            try
            {
                // Only a FormatException from the mapping becomes the record's error message. Any
                // other exception ends the whole request.
                MapeoJson.s_asignarCampos(p_job_registro, p_obj_registro);
                return "";
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
        }

        internal static JObject f_job_noExiste(string p_str_que, int p_int_id)
        {
            return MiscelaneaWS.f_job_definirRespuesta(null, "noexist|No existe " + p_str_que + " " + p_int_id, p_int_id);
        }
    }
}
