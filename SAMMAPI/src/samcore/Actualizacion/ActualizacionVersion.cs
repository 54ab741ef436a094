/*
 * Reads release and licence data by running named queries through tablas.f_dts_ejecutarDataSet and
 * returning the first table of each result. Null arguments are sent as empty strings.
 */
using System.Collections.Generic;
using System.Data;
using capadatos.samm_datos;

namespace samcore.Actualizacion
{
    internal class ActualizacionVersion : IActualizacion
    {
        /// <summary>La versión liberada más reciente (act_version); "" si no hay ninguna.</summary>
        public string f_str_utlimaVersionLiberada()
        {
            // Called with an empty parameter list, not null.
            DataTable dtt_version = tablas.f_dts_ejecutarDataSet("_ultimaVersionLiberada", new List<KeyValuePair<string, string>>()).Tables[0];
            // Only the version column of the first row is read. An empty result gives "" rather
            // than an exception.
            return dtt_version.Rows.Count == 0 ? "" : dtt_version.Rows[0]["version"].ToString();
        }

        public DataTable f_dtt_obtenerDetalleVersionCliente(string p_str_licencia)
        {
            // The licence string is the only filter passed to the query.
            return tablas.f_dts_ejecutarDataSet("_obtenerDetalleVersionCliente", new List<KeyValuePair<string, string>> {
                new KeyValuePair<string, string>("@p_licencia", p_str_licencia ?? "") }).Tables[0];
        }

        public DataTable f_dtt_obtenerSolicitudesAcerca(string p_str_versionCliente, string p_str_versionLiberada)
        {
            // Both version bounds are sent as strings; the query decides which versions between
            // them come back.
            return tablas.f_dts_ejecutarDataSet("_obtenerSolicitudesAcerca", new List<KeyValuePair<string, string>> {
                new KeyValuePair<string, string>("@p_versionCliente", p_str_versionCliente ?? ""),
                new KeyValuePair<string, string>("@p_versionLiberada", p_str_versionLiberada ?? "") }).Tables[0];
        }
    }
}
