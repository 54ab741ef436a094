/*
 * Serves the configurations that tie a certificate kind to one row of a table, and reuses
 * RegistrosCertificado for array processing, mapping and not-found envelopes. Adds and updates map
 * the JSON onto the record first. Then f_str_validar requires a table, a non-zero row id and an
 * existing active certificate before anything is saved. Deletion clears the active flag, and the
 * issued-certificate class checks that flag before accepting a certificate for a configuration.
 */
using System;
using System.Data;
using capadatos.samm_datos;
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;
using samcore;
using SAMMAPI.Models.DTO.CertificadoConfiguracion;

namespace SAMMAPI.Controllers.Mantenimiento
{
    /// <summary>
    /// The certificates a row of a table must hold (equ_certificadoConfiguracion: id_certificado,
    /// tabla, idObjeto). Deleting one makes it inactive.
    /// </summary>
    public class CertificadoConfiguracion : ICertificadoConfiguracion
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public CertificadoConfiguracion(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public CertificadoConfiguracionDTO f_obj_consultarCertificadoConfiguracion(int id)
        {
            var cer_configuracion = new equ_certificadoConfiguracion(id, m_int_idUsuario);
            // An unknown or inactive configuration throws, with the not-found envelope as the
            // message text.
            if (cer_configuracion.a_int_id == 0 || !cer_configuracion.a_bol_active)
                throw new Exception(RegistrosCertificado.f_job_noExiste("la configuración de certificado", id).ToString());
            DataTable dtt_configuracion = equ_certificadoConfiguracion.f_dttequ_certificadoConfiguraciones("id = " + id, "", "", m_str_eid);
            return JArray.FromObject(dtt_configuracion)[0].ToObject<CertificadoConfiguracionDTO>();
        }

        public string f_str_consultarCertificadoConfiguraciones()
        {
            // Returns only active rows, ordered by id and filtered by the entity eid.
            return Newtonsoft.Json.JsonConvert.SerializeObject(equ_certificadoConfiguracion.f_dttequ_certificadoConfiguraciones("active = 1", "id", "", m_str_eid));
        }

        /// <summary>
        /// Adds each record of the array equ_certificadoConfiguracion: an active certificate
        /// (id_certificado) for the row idObjeto of the table.
        /// </summary>
        public string f_str_agregarCertificadoConfiguracion(string p_str_json)
        {
            return RegistrosCertificado.f_str_procesar(p_str_json, "equ_certificadoConfiguracion", "certificadoConfiguracion_codigo", job_registro =>
            {
                var cer_configuracion = new equ_certificadoConfiguracion(m_int_idUsuario);
                string str_error = RegistrosCertificado.f_str_asignar(job_registro, cer_configuracion);
                // Validation runs only after a clean mapping, so it checks the values the request
                // supplied. A mapping error skips both validation and the insert.
                if (str_error == "") str_error = f_str_validar(cer_configuracion);
                if (str_error == "") str_error = cer_configuracion.f_strInsertar(m_str_uid, m_str_eid);
                return Tuple.Create(str_error == "" ? "ok|" + cer_configuracion.a_str_certificadoConfiguracion : str_error, cer_configuracion.a_int_id);
            });
        }

        /// <summary>Updates each record of the array equ_certificadoConfiguracion, found by its id.</summary>
        public string f_str_actualizarCertificadoConfiguracion(string p_str_json)
        {
            return RegistrosCertificado.f_str_procesar(p_str_json, "equ_certificadoConfiguracion", "certificadoConfiguracion_codigo", job_registro =>
            {
                int int_id = RegistrosCertificado.f_int_id(job_registro);
                var cer_configuracion = new equ_certificadoConfiguracion(int_id, m_int_idUsuario);
                // Only a record that loads with id 0 is refused; an inactive configuration can
                // still be updated.
                if (cer_configuracion.a_int_id == 0) return Tuple.Create("noexist|No existe la configuración de certificado " + int_id, int_id);
                string str_error = RegistrosCertificado.f_str_asignar(job_registro, cer_configuracion);
                // The loaded record, with the request's fields mapped onto it, is validated before
                // f_strActualizar runs.
                if (str_error == "") str_error = f_str_validar(cer_configuracion);
                if (str_error == "") str_error = cer_configuracion.f_strActualizar();
                return Tuple.Create(str_error == "" ? "ok|" + cer_configuracion.a_str_certificadoConfiguracion : str_error, int_id);
            });
        }

        public string f_str_eliminarCertificadoConfiguracion(int id)
        {
            var cer_configuracion = new equ_certificadoConfiguracion(id, m_int_idUsuario);
            if (cer_configuracion.a_int_id == 0) return RegistrosCertificado.f_job_noExiste("la configuración de certificado", id).ToString();
            // This is a soft delete through f_strActivar. Afterwards, issued certificates can no
            // longer be added to or updated against this configuration.
            cer_configuracion.a_bol_active = false;
            string str_error = cer_configuracion.f_strActivar();
            return MiscelaneaWS.f_job_definirRespuesta(null, str_error == "" ? "ok|Configuración de certificado eliminada" : str_error, id).ToString();
        }

        private string f_str_validar(equ_certificadoConfiguracion p_cer_configuracion)
        {
            // tabla must be non-blank and idObjeto non-zero. For example, idObjeto 0 gives the
            // schema error before the certificate is looked up.
            if (string.IsNullOrWhiteSpace(p_cer_configuracion.a_str_tabla) || p_cer_configuracion.a_int_idObjeto == 0)
                return "schema|Los campos tabla e idObjeto son obligatorios";
            var cer_certificado = new equ_certificado(p_cer_configuracion.a_int_id_certificado, m_int_idUsuario);
            // The certificate must exist and be active. For example, an inactive id_certificado 7
            // gives "noexist|No existe el certificado 7".
            if (cer_certificado.a_int_id == 0 || !cer_certificado.a_bol_active)
                return "noexist|No existe el certificado " + p_cer_configuracion.a_int_id_certificado;
            return "";
        }
    }
}
