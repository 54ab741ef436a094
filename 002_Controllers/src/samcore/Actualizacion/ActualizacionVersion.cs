using System.Data;

namespace samcore.Actualizacion
{
    internal class ActualizacionVersion : IActualizacion
    {
        /// <summary>La versión liberada más reciente (act_version); "" si no hay ninguna.</summary>
        public string f_str_utlimaVersionLiberada()
        {
            DataTable dtt_version = ProcedimientoBD.f_dtt_ejecutar("_ultimaVersionLiberada");
            return dtt_version.Rows.Count == 0 ? "" : dtt_version.Rows[0]["version"].ToString();
        }

        public DataTable f_dtt_obtenerDetalleVersionCliente(string p_str_licencia)
        {
            return ProcedimientoBD.f_dtt_ejecutar("_obtenerDetalleVersionCliente", "@p_licencia", p_str_licencia ?? "");
        }

        public DataTable f_dtt_obtenerSolicitudesAcerca(string p_str_versionCliente, string p_str_versionLiberada)
        {
            return ProcedimientoBD.f_dtt_ejecutar("_obtenerSolicitudesAcerca", "@p_versionCliente", p_str_versionCliente ?? "", "@p_versionLiberada", p_str_versionLiberada ?? "");
        }
    }
}
