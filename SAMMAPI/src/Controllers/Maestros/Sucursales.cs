/*
 * Reads and writes branch records (ter_sucursal) for the enterprise identified by eid.
 * f_str_obtenerSucursales maps database rows to JSON objects. f_str_agregarSucursal inserts or
 * updates each element of the request's "ter_sucursal" array, depending on whether its
 * sucursal_codigo already exists. f_str_actualizarSucursal always updates. Both write methods
 * return one result object per element, built by MiscelaneaWS from the branch code, a
 * "status|text" message and the record id.
 */
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;
using samcore;
using SAMMAPI.Models.Response;
using Swashbuckle.Swagger.Annotations;
using System;
using System.Data;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using System.Web.Http.Cors;

namespace Controllers.Maestros
{
    public class Sucursales : Isucursal
    {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        /// <summary>
        /// Used only by f_str_agregarSucursal, to check whether a branch code already exists.
        /// </summary>
        protected ConsultaBD a_consultaBD = new ConsultaBD();

        public Sucursales(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }
        /// <summary>
        /// Leaves the user id at 0 and eid and uid null; any query then runs with a null eid.
        /// </summary>
        public Sucursales()
        {

        }
        public string f_str_obtenerSucursales()
        {
            string JSONresponse = "";

            JArray t_jar_salida = new JArray();
            DataTable t_tableSucursal;


            // The column list must include every field read below; the label combines the branch
            // name with the short name of its owning party.
            t_tableSucursal = ter_sucursal.f_dttter_sucursales("", "", "id,sucursal, sucursal_codigo, direccion, ter_tercero_tercero_nombreCorto", m_str_eid);
            foreach (DataRow r in t_tableSucursal.Rows)
            {
                JObject t_job_salida = new JObject();
                // int.Parse throws if an id cell is empty or not integer text, which aborts the
                // whole listing.
                t_job_salida.Add("id", int.Parse(r["id"].ToString()));
                // For example, a branch "Centro" owned by party "Tienda" is emitted as
                // "Centro[Tienda]".
                t_job_salida.Add("sucursal", r["sucursal"].ToString() + "[" + r["ter_tercero_tercero_nombreCorto"].ToString() + "]");
                t_job_salida.Add("sucursal_codigo", r["sucursal_codigo"].ToString());
                t_job_salida.Add("direccion", r["direccion"].ToString());
                
                t_jar_salida.Add(t_job_salida);
            }

            JSONresponse = t_jar_salida.ToString();


            return JSONresponse;
        }


        /// <summary>
        /// Expects an object with a "ter_sucursal" array. SelectToken gives null when that key is
        /// missing, and the ToString call then throws before any element is processed.
        /// </summary>
        public string f_str_agregarSucursal(string p_str_request)
        {
            string JSONresponse = "";

            string t_str_campoCodigo = "sucursal_codigo";
            Controllers.Miscelanea.IMiscelaneaWS t_miscelanea = new Controllers.Miscelanea.MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject t_job_request = JObject.Parse(p_str_request);
            JArray t_jar_respuesta = new JArray();


            JArray t_jAray_datos = JArray.Parse(t_job_request.SelectToken("ter_sucursal").ToString());
            // A single record variable is passed by ref for every element; its name and id are
            // read back after each registrar call.
            ter_sucursal r_ter_sucursal = default;
            foreach (JObject t_job_registro in t_jAray_datos)
            {

                int t_int_idSucursal = 0;
                string t_str_nSucursal = null;
                // A missing or empty code skips the database entirely. The result gets a "schema|"
                // message, a null code and id 0.
                if (t_job_registro.SelectToken(t_str_campoCodigo) != null && t_job_registro.SelectToken(t_str_campoCodigo).ToString() != "")
                {
                   
                    t_str_nSucursal = t_job_registro.SelectToken(t_str_campoCodigo) == null ? null : t_job_registro.SelectToken(t_str_campoCodigo).ToString();
                    
                    samcore.Isucursal t_sucursal_obtenerSucursal = Fabricasucursal.obtenerSucursal(m_int_idUsuario, m_str_eid);

                    // Single quotes are doubled before the code is embedded in the filter; for
                    // example, A'1 becomes 'A''1'.
                    DataTable t_dtt_sucursal = a_consultaBD.f_dtt_datosXtabla("ter_sucursal", "sucursal_codigo = '" + t_job_registro.SelectToken(t_str_campoCodigo).ToString().Replace("'", "''") + "'", "id", m_str_eid);
                    // No matching row means an insert; one or more rows means an update.
                    if (t_dtt_sucursal.Rows.Count == 0)
                    {
                        JSONresponse = t_sucursal_obtenerSucursal.f_str_agregarSucursal(t_job_registro, ref r_ter_sucursal);
                    }
                    else
                    {
                        JSONresponse = t_sucursal_obtenerSucursal.f_str_actualizarSucursal(t_job_registro, ref r_ter_sucursal);
                    }

                    // An "ok|" prefix in any letter case, or an empty message, is normalised to
                    // "ok|" plus the branch name. For example, "OK|x" with branch "Centro" becomes
                    // "ok|Centro". Any other message is passed through unchanged.
                    if (JSONresponse.ToLower().StartsWith("ok|") || JSONresponse == "")
                    {
                        JSONresponse = "ok|" + r_ter_sucursal.a_str_sucursal;
                    }

                    t_int_idSucursal = r_ter_sucursal.a_int_id;
                }
                else
                {
                    JSONresponse = "schema|" + "El campo " + t_str_campoCodigo + " es obligatorio";
                }

                // Exactly one result is appended per input element, in order, so callers can match
                // results by position.
                t_jar_respuesta.Add(t_miscelanea.f_job_armarRespuesta(t_str_nSucursal, JSONresponse, t_int_idSucursal));
            }

            return (t_jar_respuesta.ToString());
        }

        /// <summary>
        /// Same request shape and per-element results as f_str_agregarSucursal, but there is no
        /// existence lookup; the update path is always taken.
        /// </summary>
        public string f_str_actualizarSucursal(string p_str_request)
        {
            string JSONresponse = "";
            string t_str_campoCodigo = "sucursal_codigo";
            Controllers.Miscelanea.IMiscelaneaWS t_miscelanea = new Controllers.Miscelanea.MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject t_job_request = JObject.Parse(p_str_request);
            JArray t_jar_respuesta = new JArray();


            JArray t_jAray_datos = JArray.Parse(t_job_request.SelectToken("ter_sucursal").ToString());
            ter_sucursal r_ter_sucursal = default;
            foreach (JObject t_job_registro in t_jAray_datos)
            {

                int t_int_idSucursal = 0;
                string t_str_nSucursal = null;
                if (t_job_registro.SelectToken(t_str_campoCodigo) != null && t_job_registro.SelectToken(t_str_campoCodigo).ToString() != "")
                {

                    t_str_nSucursal = t_job_registro.SelectToken(t_str_campoCodigo) == null ? null : t_job_registro.SelectToken(t_str_campoCodigo).ToString();

                    samcore.Isucursal t_sucursal_obtenerSucursal = Fabricasucursal.obtenerSucursal(m_int_idUsuario, m_str_eid);

                    JSONresponse = t_sucursal_obtenerSucursal.f_str_actualizarSucursal(t_job_registro, ref r_ter_sucursal);

                    // Only an empty message is normalised here. A message already starting with
                    // "ok|" is returned as the registrar wrote it, unlike the add path.
                    if (JSONresponse == "")
                    {
                        JSONresponse = "ok|" + r_ter_sucursal.a_str_sucursal;
                    }

                    t_int_idSucursal = r_ter_sucursal.a_int_id;
                }
                else
                {
                    JSONresponse = "schema|" + "El campo " + t_str_campoCodigo + " es obligatorio";
                }

                t_jar_respuesta.Add(t_miscelanea.f_job_armarRespuesta(t_str_nSucursal, JSONresponse, t_int_idSucursal));
            }

            return (t_jar_respuesta.ToString());
        }

    }
}
