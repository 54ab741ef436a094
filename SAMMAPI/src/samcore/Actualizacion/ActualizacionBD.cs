/*
 * Brings the database up to date from script packages. For each requested group it fetches a zip
 * from the vendor API, writes the zip into the scripts folder and extracts it to a subfolder named
 * after the group. It then runs every .sql file found there through
 * Quavavan.f_str_ejecutarComandoSQLConGO. Groups run in array order, principal first. The first
 * rejected download or failing script ends the update with an error result, and no later script or
 * group runs. The general versionbd parameter is read before and after, so m_str_versionBDActual
 * shows the version once the update stops.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using capadatos.samm_datos;

namespace samcore.Actualizacion
{
    /// <summary>
    /// Descarga del API del fabricante (GET api/lic/obtenerScriptsBD/{grupo}, encabezado licencia
    /// = el serial de la instalación) el zip de scripts de cada grupo, lo extrae en la carpeta de
    /// scripts y ejecuta sus .sql en orden de nombre. El grupo "principal" va siempre; el grupo
    /// "personalizados" solo si se pide.
    /// </summary>
    internal class ActualizacionBD : IActualizacionBD
    {
        private readonly string m_str_eid;
        private readonly string m_str_uid;
        private readonly string m_str_urlApiQUAVAVAN;
        private readonly string m_str_rutaScriptsBD;

        public string m_str_versionBDActual { get; private set; }

        public ActualizacionBD(string p_str_eid, string p_str_uid, string p_str_urlApiQUAVAVAN, string p_str_rutaScriptsBD)
        {
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            m_str_urlApiQUAVAVAN = p_str_urlApiQUAVAVAN;
            m_str_rutaScriptsBD = p_str_rutaScriptsBD;
        }

        public async Task<(ResultadoActualizacionBD resultado, string mensaje)> f_dpl_actualizarBD(bool p_bol_ejecutarPersonalizados)
        {
            // Read first so the property holds the current version even when the method returns
            // early with an error.
            m_str_versionBDActual = Aplicacion.f_str_parametroGeneral("versionbd", "general", m_str_eid);
            // The order of this array is the order of execution, so principal scripts always run
            // before personalizados.
            string[] str_grupos = p_bol_ejecutarPersonalizados ? new[] { "principal", "personalizados" } : new[] { "principal" };

            // A download longer than five minutes makes SendAsync throw rather than return an
            // error result.
            using (HttpClient htc_cliente = new HttpClient { Timeout = TimeSpan.FromMinutes(5) })
            {
                foreach (string str_grupo in str_grupos)
                {
                    // TrimEnd keeps exactly one slash whether or not the configured address ends
                    // with one, e.g. both "base/" and "base" give
                    // base/api/lic/obtenerScriptsBD/principal.
                    HttpRequestMessage hrq_peticion = new HttpRequestMessage(HttpMethod.Get, m_str_urlApiQUAVAVAN.TrimEnd('/') + "/api/lic/obtenerScriptsBD/" + str_grupo);
                    // The installation is identified by its serial in the licencia header; a null
                    // serial is sent as an empty value.
                    hrq_peticion.Headers.Add("licencia", m_str_uid ?? "");
                    HttpResponseMessage hrm_respuesta = await htc_cliente.SendAsync(hrq_peticion).ConfigureAwait(false);
                    // Any non-success status stops the update before anything for this group is
                    // written to disk.
                    if (!hrm_respuesta.IsSuccessStatusCode)
                        return (ResultadoActualizacionBD.error, $"El API del fabricante rechazó la descarga de los scripts ({(int)hrm_respuesta.StatusCode})");

                    Directory.CreateDirectory(m_str_rutaScriptsBD);
                    string str_carpeta = Path.Combine(m_str_rutaScriptsBD, str_grupo);
                    // The zip is kept beside the group folders, one per group, e.g.
                    // actualizacionbdprincipal.zip next to the principal folder; WriteAllBytes
                    // replaces an earlier download of the same name.
                    string str_zip = Path.Combine(m_str_rutaScriptsBD, "actualizacionbd" + str_grupo + ".zip");
                    File.WriteAllBytes(str_zip, await hrm_respuesta.Content.ReadAsByteArrayAsync().ConfigureAwait(false));
                    ZipFile.ExtractToDirectory(str_zip, str_carpeta);

                    // Ordinal ordering over full paths sorts by character code, folder first and
                    // then name. For example, 001_a.sql runs before 002_b.sql, uppercase sorts
                    // before lowercase, and 10_x.sql sorts before 9_x.sql, so numeric prefixes
                    // need the same width.
                    foreach (string str_script in Directory.GetFiles(str_carpeta, "*.sql", SearchOption.AllDirectories).OrderBy(s => s, StringComparer.Ordinal))
                    {
                        string str_error = Quavavan.f_str_ejecutarComandoSQLConGO(File.ReadAllText(str_script));
                        // A non-empty string from the executor is its error text. It is returned
                        // with the script's file name so the caller sees which script failed.
                        if (str_error != "")
                            return (ResultadoActualizacionBD.error, Path.GetFileName(str_script) + ": " + str_error);
                    }
                }
            }

            // Read again after all scripts have run, so a version change written by the scripts
            // shows in the property.
            m_str_versionBDActual = Aplicacion.f_str_parametroGeneral("versionbd", "general", m_str_eid);
            return (ResultadoActualizacionBD.exitoso, "Actualización exitosa");
        }
    }
}
