using System.Data;
using System.Threading.Tasks;

namespace samcore
{
    /// <summary>Licencias de la instalación (lic_licencia, lic_licencia_parametro).</summary>
    public interface ILicencia
    {
        /// <summary>Empresas cuya licencia acepta la aplicación: empresa, licencia, url, imagenUrl.</summary>
        DataTable f_dtt_obtenerEmpresas(string p_str_app);

        /// <summary>Si la licencia de ese serial está activa y vigente hoy.</summary>
        bool f_bol_esLicenciaActiva(string p_str_licencia);

        /// <summary>"" si el servidor de licencias aceptó el serial y su SWL; si no, el motivo.</summary>
        string f_str_activarLicencia(string p_str_serialAnterior, string p_str_serial, string p_str_swl);

        /// <summary>El SWL de la licencia de ese serial.</summary>
        Task<string> f_str_obtenerSwlSerial(string p_str_licencia);
    }
}
