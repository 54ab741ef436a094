using Newtonsoft.Json.Linq;
using SAMMAPI.Models.Request;
using System.Net.Mail;
using System.Threading.Tasks;


namespace SAMMAPI.Controllers.Seguridad
{
    /// <summary>
    /// INTERFAZ CRUD DE ENTIDAD DE SEGURIDAD.LICENCIA API
    /// </summary>
    public interface ILicenciaAPI
    {

        /// <summary>
        /// Guarda la licencia en el archivo de configuración del sistema y en el WebConfig
        /// </summary>
        /// <param name="request">Clave de la licencia informada por el cliente</param>
        Newtonsoft.Json.Linq.JObject f_job_activarLicencia(ActivarLicenciaRequest request);

        /// <summary>
        /// Obtiene la ruta de los procedimientos almacenados que se ejecutarán
        /// </summary>
        /// <param name="p_str_grupoScripts">GrupoScripts que indica si el proceso debe ejecutarse ya sea en BD principal o ScriptsProcesados</param>
        /// <param name="p_str_licencia">Licencia activa en el Web.Config</param>
        (samcore.respuesta booResultado, string strRuta) f_str_obtenerRutaScriptsBD(string p_str_grupoScripts, string p_str_licencia);

        /// <summary>
        /// Actualiza la base de datos ejecutatndo los scripts necesarios según la versión actual de AGENT
        /// </summary>
        /// <param name="p_bol_ejecutarPersonalizados"></param>
        /// <returns>informacion de resultado de procesamiento</returns>
        Task<JObject> f_job_actualizarBD(bool p_bol_ejecutarPersonalizados = false);

        /// <summary>
        /// Obtiene el SWL de salida para validación de KEY
        /// </summary>
        /// <param name="t_str_licencia">licencia para crear JWT</param>
        /// <returns>swl para registro licencia</returns>
        Task<string> f_str_obtenerSwl(string t_str_licencia);
    }
}
