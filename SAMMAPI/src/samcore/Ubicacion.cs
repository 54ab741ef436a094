/*
 * Records a position (latitude, longitude, time) of one row of a table as a geo_ubicacion, inserts
 * it and gives back the insert's answer.
 */
using System;
using capadatos.samm_datos;

namespace samcore
{
    internal class Ubicacion : IGeolocalizacion
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public Ubicacion(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        /// <summary>
        /// The code of a position is its table, row and time (tabla|idObjeto|yyyyMMddHHmmss), so the
        /// caller can tell which of the positions it sent each answer belongs to.
        /// </summary>
        public string f_str_registrarUbicacion(double? p_dbl_latitud, double? p_dbl_longitud, string p_str_tabla, int p_int_idObjeto, DateTime p_dat_fecha, out geo_ubicacion p_geo_ubicacion, string p_str_clase)
        {
            p_geo_ubicacion = new geo_ubicacion(m_int_idUsuario);
            p_geo_ubicacion.a_str_tabla = p_str_tabla;
            p_geo_ubicacion.a_int_idObjeto = p_int_idObjeto;
            // A missing coordinate is stored as 0 rather than left empty.
            p_geo_ubicacion.a_dbl_latitud = p_dbl_latitud ?? 0;
            p_geo_ubicacion.a_dbl_longitud = p_dbl_longitud ?? 0;
            p_geo_ubicacion.a_dat_fecha_fh = p_dat_fecha;
            // The class text goes into a_str_ubicacion, or empty when none is given.
            p_geo_ubicacion.a_str_ubicacion = p_str_clase ?? "";
            // Example: table t, row 15 and a time whose yyyyMMddHHmmss text is fourteen digits
            // give t|15| followed by those digits.
            p_geo_ubicacion.a_str_ubicacion_codigo = p_str_tabla + "|" + p_int_idObjeto + "|" + p_dat_fecha.ToString("yyyyMMddHHmmss");

            // The insert uses the uid and eid from the constructor. The out record stays with the
            // caller whatever the result.
            string t_str_resultado = p_geo_ubicacion.f_strInsertar(m_str_uid, m_str_eid);
            if (t_str_resultado == "" && p_str_clase != null)
            {
                t_str_resultado = p_str_clase + "|La latitud o la longitud no es un número";
            }
            return t_str_resultado;
        }
    }
}
