/*
 * Turns a JSON array of user location readings into stored location records and returns a JSON
 * array with one result per reading. f_str_crearUbicacionUsuario parses the request and, for each
 * element, gets a fresh registrar from FabricaGeolocalizacion and passes it to
 * f_procesarUbicacion. That method converts the latitude and longitude text to the current
 * culture's decimal separator, parses both values, and hands them to the registrar; a value that
 * will not parse is marked as invalid rather than rejected. The user id, eid and uid set in the
 * constructor are shared by every call.
 */
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;
using samcore;
using System;
using System.Drawing.Imaging;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using System.Web.Http.Cors;
using Controllers.Miscelanea;
using System.Globalization;

namespace Controllers.Geolocalizacion
{
    public class Geolocalizacion : IGeolocalizacion
    {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        protected ConsultaBD a_consultaBD = new ConsultaBD();

        #region Constructor
        public Geolocalizacion(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }
        #endregion

        #region Crear
        /// <summary>
        /// Returns a JSON array string with one response object per input element, in input order.
        /// JArray.Parse throws if the body is not a JSON array, and the foreach cast throws if any
        /// element is not an object. Either exception leaves the method before any array is
        /// returned.
        /// </summary>
        public string f_str_crearUbicacionUsuario(string p_str_request)
        {


            IMiscelaneaWS miscelanea = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JArray salidaUbicaciones = new JArray();
            JArray jsonArrayUbicacionesUsuarios = JArray.Parse(p_str_request);

            foreach (JObject infoUbicacion in jsonArrayUbicacionesUsuarios)
            {
                // A new registrar is requested for each element, so no registrar state carries
                // over from one reading to the next.
                samcore.IGeolocalizacion t_geolocalizacion = FabricaGeolocalizacion.f_str_obtenerGeolocalizacion(m_str_eid, m_int_idUsuario);
                f_procesarUbicacion(infoUbicacion, t_geolocalizacion, miscelanea, salidaUbicaciones);
            }


            return salidaUbicaciones.ToString();


        }

        /// <summary>
        /// Appends exactly one response object to t_jar_respuesta, whether or not the coordinates
        /// parse.
        /// </summary>
        private void f_procesarUbicacion(JObject t_job_ubicacion, samcore.IGeolocalizacion t_geolocalizacion, IMiscelaneaWS t_miscelanea, JArray t_jar_respuesta)
        {



            //verificar si tenemos parametrizado el simbolo . o , 

            string simboloDecimal = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;

            string latitud = t_job_ubicacion["latitud"]?.ToString();
            string longitud = t_job_ubicacion["longitud"]?.ToString();

            if (!string.IsNullOrEmpty(latitud))
            {
                // Swaps whichever separator the culture does not use for the one it does. Under a
                // "," culture, "4.5981" becomes "4,5981"; under a "." culture, "4,5981" becomes
                // "4.5981".
                latitud = latitud.Replace(simboloDecimal == "." ? "," : ".", simboloDecimal);
            }

            if (!string.IsNullOrEmpty(longitud))
            {
                longitud = longitud.Replace(simboloDecimal == "." ? "," : ".", simboloDecimal);
            }


            // TryParse uses the current culture, which the replacement above relies on. Missing or
            // unparsable text gives false, and the value becomes null below instead of failing the
            // element.
            bool esLatitudValida = double.TryParse(latitud, out double latitudNumerica);
            bool esLongitudValida = double.TryParse(longitud, out double longitudNumerica);
            // A null class means both coordinates parsed. If either failed, the reading is still
            // registered, tagged "GeolocalizacionInvalida".
            string t_str_clase = esLatitudValida && esLongitudValida ? null : "GeolocalizacionInvalida";
            // Convertimos a los tipos esperados por el método (double?)
            double? latitudFinal = esLatitudValida ? (double?)latitudNumerica : null;
            double? longitudFinal = esLongitudValida ? (double?)longitudNumerica : null;




            // The explicit DateTime conversion throws if "fecha" is missing or not a date. That
            // exception escapes the loop and aborts the whole batch, not just this element.
            string t_str_mensaje = t_geolocalizacion.f_str_registrarUbicacion(latitudFinal, longitudFinal, "seg_usuario", m_int_idUsuario, (DateTime)t_job_ubicacion["fecha"], out geo_ubicacion vLoc, t_str_clase);
            // An empty or null message from the registrar counts as success and is reported as
            // "ok|".
            t_str_mensaje = string.IsNullOrEmpty(t_str_mensaje) ? "ok|" : t_str_mensaje;
            t_jar_respuesta.Add(t_miscelanea.f_job_armarRespuesta(vLoc.a_str_ubicacion_codigo, t_str_mensaje, vLoc.a_int_id));
        }


        #endregion


    }


}
