/*
 * Reads licences through the stored procedure _obtenerLicenciaXSerial and the lic_licencia lister,
 * and checks a serial against the licence server whose base URL the constructor receives. The
 * activity check and the stored SWL both come from the one row that f_dtr_licenciaXSerial finds,
 * or from null when there is none. Activation only compares what the server returns and writes
 * nothing.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Net.Http;
using System.Threading.Tasks;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    internal class Licencia : ILicencia
    {
        /// <summary>
        /// A trailing "/" is trimmed before "/api/lic/obtenerSwl" is appended, so a base URL given
        /// with or without it reaches the same endpoint.
        /// </summary>
        private readonly string m_str_urlServidorLicencias;

        public Licencia(string p_str_urlServidorLicencias)
        {
            m_str_urlServidorLicencias = p_str_urlServidorLicencias;
        }

        public DataTable f_dtt_obtenerEmpresas(string p_str_app)
        {
            return lic_licencia.f_dtt_listarEmpresasXApp(p_str_app);
        }

        /// <summary>Activa (active) y con fechaInicio_ff &lt;= hoy &lt;= fechaFin_ff.</summary>
        public bool f_bol_esLicenciaActiva(string p_str_licencia)
        {
            DataRow dtr_licencia = f_dtr_licenciaXSerial(p_str_licencia);
            // A null row (no licence for the serial) short-circuits to false before any column is
            // read. The dates are compared by day, so a licence whose fechaFin_ff is today stays
            // active for all of today.
            return dtr_licencia != null && Convert.ToBoolean(dtr_licencia["active"]) &&
                Convert.ToDateTime(dtr_licencia["fechaInicio_ff"]).Date <= DateTime.Today &&
                DateTime.Today <= Convert.ToDateTime(dtr_licencia["fechaFin_ff"]).Date;
        }

        /// <summary>
        /// Pide al servidor de licencias el SWL del serial nuevo (GET api/lic/obtenerSwl con el
        /// encabezado licencia) y lo compara con el recibido. Cualquier rechazo o falla del
        /// servidor deja la licencia sin activar. El serial anterior no interviene.
        /// </summary>
        public string f_str_activarLicencia(string p_str_serialAnterior, string p_str_serial, string p_str_swl)
        {
            try
            {
                using (HttpClient htc_cliente = new HttpClient { Timeout = TimeSpan.FromSeconds(20) })
                using (HttpRequestMessage hrq_peticion = new HttpRequestMessage(HttpMethod.Get, m_str_urlServidorLicencias.TrimEnd('/') + "/api/lic/obtenerSwl"))
                {
                    hrq_peticion.Headers.Add("licencia", p_str_serial ?? "");
                    // The send and the body read block on Result; a timeout or network failure
                    // comes out in the catch, whose GetBaseException message names the inner error
                    // rather than the aggregate wrapper.
                    HttpResponseMessage hrm_respuesta = htc_cliente.SendAsync(hrq_peticion).Result;
                    if (!hrm_respuesta.IsSuccessStatusCode)
                        return $"El servidor de licencias rechazó la licencia ({(int)hrm_respuesta.StatusCode})";
                    // The body must parse as a JSON object whose "descripcion" holds the SWL; a
                    // body that is not JSON falls into the catch. The comparison is ordinal and
                    // case-sensitive.
                    string str_swl = JObject.Parse(hrm_respuesta.Content.ReadAsStringAsync().Result).Value<string>("descripcion");
                    return str_swl == p_str_swl ? "" : "El SWL no corresponde a la licencia";
                }
            }
            catch (Exception ex)
            {
                return "No se pudo consultar el servidor de licencias: " + (ex.GetBaseException().Message);
            }
        }

        /// <summary>El SWL de una licencia es su clave guardada (lic_licencia.clave).</summary>
        public Task<string> f_str_obtenerSwlSerial(string p_str_licencia)
        {
            DataRow dtr_licencia = f_dtr_licenciaXSerial(p_str_licencia);
            // An unknown serial yields "" rather than null, and the task is already complete when
            // returned.
            return Task.FromResult(dtr_licencia == null ? "" : dtr_licencia["clave"].ToString());
        }

        private static DataRow f_dtr_licenciaXSerial(string p_str_serial)
        {
            // A null serial is sent as "", so the procedure still runs; only its first result set
            // is read.
            DataTable dtt_licencia = tablas.f_dts_ejecutarDataSet("_obtenerLicenciaXSerial", new List<KeyValuePair<string, string>> {
                new KeyValuePair<string, string>("@p_serial", p_str_serial ?? "") }).Tables[0];
            // When several rows match, only the first is used.
            return dtt_licencia.Rows.Count == 0 ? null : dtt_licencia.Rows[0];
        }
    }
}
