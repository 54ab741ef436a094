/*
 * Exchanges data with the Ciber client system and turns its replies into SAMM equipment. Sending
 * keeps the given DataSet and uses the lowercased integration-point code to build request
 * parameters from the point's table for the base class's send overload. Reply handling uses the
 * same code to choose a handler. That handler deserializes the body into the CiberModels types,
 * reshapes it into an {"equipos": [...]} document and passes it to the equipment service's
 * f_str_crearEquipos. Both halves share the base class's m_webService, whose success flag and body
 * drive the reply step, and the service's returned text is what gets logged.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Controllers.Clientes.Sincronizacion.CiberModels;
using Controllers.Mantenimiento;
using Newtonsoft.Json;

namespace Controllers.Clientes.Sincronizacion
{
    /// <summary>
    /// Adapter for Ciber: it fetches equipment from the client and creates or updates it through
    /// the equipment service. The integration-point code picks the operation.
    /// </summary>
    public class Ciber: SistemaIntegrar
    {
        /// <summary>
        /// Holds the DataSet from the latest f_enviarInformacion call; the two send helpers read it
        /// instead of taking a parameter.
        /// </summary>
        private DataSet a_dts_datos { get; set; }

        /// <summary>
        /// Both codes are lowercase because each switch compares them against the code after
        /// ToLower, so a stored code such as "GET_ALL_EQUIPOS" also matches.
        /// </summary>
        private const string GET_EQUIPOS_AND_UPDATE_ATRIBUTOS = "get_equipos_and_update_atributos";
        private const string GET_ALL_EQUIPOS = "get_all_equipos";

        public Ciber(capadatos.samm_datos.syn_sistemaIntegrar p_obj_sistemaIntegrar, int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_urlConsumir, int p_int_idObjetoSAMM, capadatos.samm_datos.syn_puntoIntegracion p_obj_puntoIntegracion)
            : base(p_obj_sistemaIntegrar, p_int_idUsuario, p_str_eid, p_str_uid, p_str_urlConsumir, p_int_idObjetoSAMM, p_obj_puntoIntegracion)
        {
        }

        public override void f_enviarInformacion(DataSet p_dts_datos)
        {
            a_dts_datos = p_dts_datos;
            // Codes other than the two constants send nothing.
            switch (m_obj_puntoIntegracion.a_str_puntoIntegracion_codigo.ToLower())
            {
              
                case GET_EQUIPOS_AND_UPDATE_ATRIBUTOS:
                    f_obtenerEquipos_enviar();
                    break;
                case GET_ALL_EQUIPOS:
                    f_obtenerTodosEquipos_enviar();
                    break;

            }
        }

        public override void f_manejarRespuesta()
        {
           
            string t_str_resultado = String.Empty;      

            // Nothing is imported when the call failed or the body is blank; an empty result is
            // still logged.
            if (m_webService.m_bol_consumoExitoso && !string.IsNullOrWhiteSpace(m_webService.m_str_bodyResponse))
            {
                
                switch (m_obj_puntoIntegracion.a_str_puntoIntegracion_codigo.ToLower())
                {
                    case GET_EQUIPOS_AND_UPDATE_ATRIBUTOS:
                        t_str_resultado = f_obtenerEquipo_manejoResp();
                        break;
                    case GET_ALL_EQUIPOS:
                        t_str_resultado = f_obtenerTodosEquipos_manejoResp();
                        break;
                    // This text is reachable only after a successful call with a non-blank body
                    // whose code matches neither constant.
                    default:
                        t_str_resultado = "No tiene manejo";
                        break;


                }
            }
            f_generarLog("logManejoResp_" + m_obj_sistemaIntegrar.a_str_sistemaIntegrar_codigo, t_str_resultado);
        }

        private void f_obtenerEquipos_enviar()
        {
            IDictionary<string, string> t_dtc_atributos = new Dictionary<string, string>();

            // The table is looked up by the integration point's name. Only its first row becomes
            // the request parameters, one per column.
            DataTable t_dtt_atributos = a_dts_datos.Tables[m_obj_puntoIntegracion.a_str_puntoIntegracion];
            // The table must exist and have a row: an unknown name yields a null table and an
            // empty table fails at Rows[0], and either way the send throws.
            foreach (DataColumn r_dtt_atributos in t_dtt_atributos.Columns)
            {
                t_dtc_atributos.Add(r_dtt_atributos.ColumnName,
                    t_dtt_atributos.Rows[0][r_dtt_atributos.ColumnName].ToString());
            }

            // The empty first argument and the column-to-value dictionary are handed to the base
            // class's two-argument overload.
            f_enviarInformacion(String.Empty, t_dtc_atributos);
        }
        /// <summary>
        /// Maps one asset detail into a single equipment entry, with one attribute per asset
        /// attribute, all keyed by slcid.
        /// </summary>
        private string f_obtenerEquipo_manejoResp()
        {
            string t_str_resultado;

            // Newtonsoft maps the body onto AssetDetail by property name; fields missing from the
            // body keep their default values.
            AssetDetail t_obj_assetDetail = JsonConvert.DeserializeObject<AssetDetail>(m_webService.m_str_bodyResponse);

            var t_obj_datosEquipos = new
            {
                equipos = new List<object>
                {
                    new
                    {
                        // SelectMany flattens the attributes of all assets into one list, so two
                        // assets with 3 and 2 attributes give 5 atributos entries, each repeating
                        // slcid as text. The query is deferred and runs inside SerializeObject
                        // below.
                        id_luminaria = t_obj_assetDetail.slcid,
                        atributos = t_obj_assetDetail.assets.SelectMany(x => x.attributes.Select(atributo => new
                        {
                            luminaria = atributo.attributeValue,
                            tipo_atributo = atributo.attributeName.ToString(),
                            id_luminaria = t_obj_assetDetail.slcid.ToString()
                        }))
                    }
                }
            };

            IEquipo t_obj_equipo = new Equipo(m_int_idUsuario, m_str_eid, m_str_uid);
            // The anonymous object serializes with its property names as written, giving
            // {"equipos":[{"id_luminaria":...,"atributos":[...]}]}. The service's return string
            // becomes the logged result.
            t_str_resultado = t_obj_equipo.f_str_crearEquipos(JsonConvert.SerializeObject(t_obj_datosEquipos));
            return t_str_resultado;
        }

        /// <summary>
        /// Builds the request parameters the same way as f_obtenerEquipos_enviar; only the reply
        /// handling differs.
        /// </summary>
        private void f_obtenerTodosEquipos_enviar()
        {
            IDictionary<string, string> t_dtc_atributos = new Dictionary<string, string>();

            DataTable t_dtt_atributos = a_dts_datos.Tables[m_obj_puntoIntegracion.a_str_puntoIntegracion];
            foreach (DataColumn r_dtt_atributos in t_dtt_atributos.Columns)
            {
                t_dtc_atributos.Add(r_dtt_atributos.ColumnName,
                    t_dtt_atributos.Rows[0][r_dtt_atributos.ColumnName].ToString());
            }

            f_enviarInformacion(String.Empty, t_dtc_atributos);
        }
        private string f_obtenerTodosEquipos_manejoResp()
        {
            // Default date for equipment whose connected_since is "N/A".
            DateTime t_obj_fechaDefecto = new DateTime(1900, 1, 1);
            string t_str_resultado;

            // The list is read from data.allslcslist; if data or the list is missing, building the
            // equipos list below throws.
            AllslcslistData t_obj_allslcslistData = JsonConvert.DeserializeObject<AllslcslistData>(m_webService.m_str_bodyResponse);

            // Each list item becomes one equipo, with tipo_luminaria always "LUMINARIA". Only the
            // exact text "N/A" is replaced by the 1900-01-01 date, formatted by DateTime.ToString
            // under the current culture; any other connected_since text passes through unchanged.
            var t_obj_datosEquipos = new
            {
                equipos = t_obj_allslcslistData.data.allslcslist.Select(equipo => new
                {
                    id_luminaria = equipo.slc_number,
                    luminaria = equipo.slc_name,
                    direccion = equipo.address,
                    ultima_senal = equipo.connected_since == "N/A" ? t_obj_fechaDefecto.ToString() : equipo.connected_since,
                    tipo_luminaria = "LUMINARIA"
                })
            };

            IEquipo t_obj_equipo = new Equipo(m_int_idUsuario, m_str_eid, m_str_uid);
            // The whole list goes to the equipment service in a single call.
            t_str_resultado = t_obj_equipo.f_str_crearEquipos(JsonConvert.SerializeObject(t_obj_datosEquipos));
            return t_str_resultado;
        }

    }
}
