/*
 * Handles license activation, lookup of database script packages, database updates and swl
 * retrieval for one user, eid and uid, delegating to ILicencia and IActualizacionBD objects from
 * factories. Activation writes the new serial into the "licencia" appSettings entry of two
 * web.config files: the main site at the "ubicacionSitioPrincipal" path, then this application's
 * physical path. Script packages are served only when MiscelaneaWS.f_bol_esApiQuavavan is true and
 * the license is active. Failures are raised as ApplicationException messages shaped "code|text",
 * such as "403|No valido". Updates run with a URL from app settings and a local scriptsBD folder,
 * and that folder is removed afterwards unless the same check is true.
 */
using System;
using System.Configuration;
using System.IO;
using System.Threading.Tasks;
using System.Web;
using System.Xml;
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;
using SAMMAPI.Controllers.Seguridad;
using SAMMAPI.Models.Request;
using samcore;
using samcore.Actualizacion;

namespace Controllers.Seguridad {
    public class LicenciaAPI : ILicenciaAPI {
        private int m_int_idUsuario { get; }
        private string m_str_eid { get; }
        private string m_str_uid { get; }
        private ILicencia m_licencia { get; }
        private ConsultaBD m_consultaBD { get; }
        private IArchivo m_archivo { get; }

        public LicenciaAPI(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            m_licencia = FabricaLicencia.f_obj_obtenerLicencia();
            m_consultaBD = new ConsultaBD();
            m_archivo = FabricaArchivo.f_obj_obtenerArchivo(m_int_idUsuario, m_str_eid, m_str_uid);
        }

        public JObject f_job_activarLicencia(ActivarLicenciaRequest request)
        {
            // Only ids of 1 or less may activate; for example, user 2 gets an ArgumentException
            // before any license call.
            if (m_int_idUsuario > 1)
            {
                throw new ArgumentException("acción permitida solo al superadministrador");
            }

            ILicencia licencia = FabricaLicencia.f_obj_obtenerLicencia();
            string letrero = licencia.f_str_activarLicencia(request.SerialAnterior, request.Serial, request.swl);

            // A non-empty message means activation failed; it is returned as "error|..." and
            // neither config file is touched.
            if (letrero != "")
            {
                return MiscelaneaWS.f_job_armarRespuestaError($"error|{letrero}");
            }

            // The main site is written first; if that write throws, this application's config is
            // not written.
            s_editarConfig(request.Serial, ConfigurationManager.AppSettings["ubicacionSitioPrincipal"]);

            s_editarConfig(request.Serial, HttpContext.Current.Request.PhysicalApplicationPath);

            return MiscelaneaWS.f_job_armarRespuestaExitosa("activación completa");
        }

        public (respuesta booResultado, string strRuta) f_str_obtenerRutaScriptsBD(string p_str_grupoScripts, string p_str_licencia)
        {
            // {0} is the mapped site root and {1} is the script group; for example, group "7"
            // names actualizacionbd7.zip under the root's scriptsBD folder.
            string str_plantilla = "{0}\\scriptsBD\\actualizacionbd{1}.zip";
            string rutaServidorPlantillas = HttpContext.Current?.Server?.MapPath("~/");

            if (!MiscelaneaWS.f_bol_esApiQuavavan())
            {
                throw new ApplicationException("403|No disponible");
            }

            if(m_licencia.f_bol_esLicenciaActiva(p_str_licencia)) {
                string str_carpetaScripts = Path.GetFullPath(string.Format("{0}\\scriptsBD\\", rutaServidorPlantillas));
                str_plantilla = string.Format(str_plantilla, rutaServidorPlantillas, p_str_grupoScripts);

                // Both paths are fully resolved before the prefix test, so a group whose ".."
                // segments lead outside scriptsBD is reported as not found, the same as a missing
                // file.
                if (!Path.GetFullPath(str_plantilla).StartsWith(str_carpetaScripts, StringComparison.OrdinalIgnoreCase) ||
                    !File.Exists(str_plantilla))
                {
                    throw new ApplicationException("noexist|Archivo no encontrado");
                }

                return (respuesta.ok, str_plantilla);
            }
            else
            {
                throw new ApplicationException("403|No valido");
            }
        }

        public async Task<JObject> f_job_actualizarBD(bool p_bol_ejecutarPersonalizados = false)
        {
            // Stays null if the factory throws, which is why the version is read with ?. below.
            IActualizacionBD la_actualizacion = null;
            string r_str_urlApiQUAVAVAN = ConfigurationManager.AppSettings["urlApiQUAVAVAN"];
            string ms_str_rutaScriptsBD = $@"{HttpContext.Current?.Server?.MapPath("~/")}scriptsBD\";
            (ResultadoActualizacionBD resultado, string mensaje) tupla = default;
            try
            {
                la_actualizacion = FabricaActualizacion.f_obtenerActualizacionBD(m_int_idUsuario, m_str_eid, m_str_uid, r_str_urlApiQUAVAVAN,
                    ms_str_rutaScriptsBD);
                tupla = await la_actualizacion.f_dpl_actualizarBD(p_bol_ejecutarPersonalizados);
            }
            catch (Exception ex)
            {
                // Any failure in creating or running the update becomes an error result carrying
                // the exception message instead of propagating.
                tupla.resultado = ResultadoActualizacionBD.error;
                tupla.mensaje = ex.Message;
            }
            finally
            {
                // Runs on success and on error; the folder and everything in it are deleted
                // recursively.
                if (Directory.Exists(ms_str_rutaScriptsBD) && !MiscelaneaWS.f_bol_esApiQuavavan())
                    Directory.Delete(ms_str_rutaScriptsBD, true);
            }

            // The result enum is passed as its integer value, together with the current database
            // version when one is available.
            return MiscelaneaWS.f_job_definirRespuesta((int)tupla.resultado, la_actualizacion?.m_str_versionBDActual?.ToString(), tupla.mensaje);
        }

        #region Privados
        private void s_editarConfig(string p_str_licencia, string p_str_path)
        {
            // Trailing backslashes are trimmed first, so "C:\app\" and "C:\app" both give
            // "C:\app\web.config".
            WriteSetting("licencia", p_str_licencia, p_str_path.TrimEnd('\\') + @"\web.config");
        }

        private XmlDocument loadConfigDocument(string path)
        {
            XmlDocument doc = null;
            try
            {
                doc = new XmlDocument();
                doc.Load(path);
                return doc;
            }
            catch (FileNotFoundException e)
            {
                // Only a missing file is wrapped; other load errors, such as malformed XML,
                // propagate unchanged.
                throw new Exception("No configuration file found.", e);
            }
        }

        public async Task<string> f_str_obtenerSwl(string t_str_licencia)
        {
            // An inactive license is rejected with "403|No valido" before any swl lookup.
            if (!m_licencia.f_bol_esLicenciaActiva(t_str_licencia))
            {
                throw new ApplicationException("403|No valido");
            }

            string r_str_swl = await m_licencia.f_str_obtenerSwlSerial(t_str_licencia);

            return r_str_swl;
        }

        private void WriteSetting(string key, string value, string path)
        {
            XmlDocument doc = loadConfigDocument(path);

            // retrieve appSettings node
            XmlNode node = doc.SelectSingleNode("//appSettings");

            if (node == null)
                throw new InvalidOperationException("appSettings section not found in config file.");

            try
            {
                // select the 'add' element that contains the key
                XmlElement elem = (XmlElement)node.SelectSingleNode(string.Format("//add[@key='{0}']", key));

                if (elem != null)
                {
                    // if it exists, update its value
                    elem.SetAttribute("value", value);
                }
                else
                {
                    // When the key is absent, a new add element is appended at the end of
                    // appSettings.
                    elem = doc.CreateElement("add");
                    elem.SetAttribute("key", key);
                    elem.SetAttribute("value", value);
                    node.AppendChild(elem);
                }

                // save the config file
                doc.Save(path);
            }
            catch
            {
                throw;
            }
        }
        #endregion
    }
}
