using System;
using capadatos.samm_datos;

namespace samcore
{
    /// <summary>Positions (geo_ubicacion) recorded against any row of any table.</summary>
    public interface IGeolocalizacion
    {
        /// <summary>
        /// Records the position of row <paramref name="p_int_idObjeto"/> of
        /// <paramref name="p_str_tabla"/> at <paramref name="p_dat_fecha"/>. A coordinate that
        /// could not be read comes as null and is stored as 0. A non-null
        /// <paramref name="p_str_clase"/> classes the result ("clase|mensaje") once the position is
        /// stored; otherwise the result is "" or the reason the write failed.
        /// </summary>
        string f_str_registrarUbicacion(double? p_dbl_latitud, double? p_dbl_longitud, string p_str_tabla, int p_int_idObjeto, DateTime p_dat_fecha, out geo_ubicacion p_geo_ubicacion, string p_str_clase);
    }
}
