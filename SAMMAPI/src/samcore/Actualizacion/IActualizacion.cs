using System.Data;
using System.Threading.Tasks;

namespace samcore.Actualizacion
{
    /// <summary>Versiones liberadas, sus cambios y el soporte de la licencia de un cliente.</summary>
    public interface IActualizacion
    {
        string f_str_utlimaVersionLiberada();

        /// <summary>horas, fechaVencimiento y soporteActivo de la licencia.</summary>
        DataTable f_dtt_obtenerDetalleVersionCliente(string p_str_licencia);

        /// <summary>version y cambio de las versiones entre la del cliente y la liberada.</summary>
        DataTable f_dtt_obtenerSolicitudesAcerca(string p_str_versionCliente, string p_str_versionLiberada);
    }

    /// <summary>Actualización de la base de datos con los scripts que entrega el API del fabricante.</summary>
    public interface IActualizacionBD
    {
        /// <summary>La versión de la base de datos (gen_config general/versionbd) tras la última actualización.</summary>
        string m_str_versionBDActual { get; }

        Task<(ResultadoActualizacionBD resultado, string mensaje)> f_dpl_actualizarBD(bool p_bol_ejecutarPersonalizados);
    }
}
