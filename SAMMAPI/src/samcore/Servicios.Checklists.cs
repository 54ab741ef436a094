using System;
using System.Data;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>The technician's services in the app: the start checklist and the checklist templates.</summary>
    public partial interface IServicios
    {
        /// <summary>The start checklist of the user (mob_plantillaListaInicio), a JSON array.</summary>
        JArray f_jar_listaChequeoInicio();
        /// <summary>Saves the answers of a start checklist; empty text when saved, else the fault.</summary>
        string f_str_guardarListaChequeoInicio(JObject p_job_listaChequeo);
        /// <summary>Every checklist template the user fills (mob_plantillasListaChequeo), a JSON array.</summary>
        JArray f_jar_obtenerListasChequeo();
    }

    internal partial class Servicios
    {
        public JArray f_jar_listaChequeoInicio()
        {
            return f_jar_aArreglo(cat_pruebaCheckList.f_str_itemsListaInicio(m_int_idUsuario, m_str_eid));
        }

        public JArray f_jar_obtenerListasChequeo()
        {
            return f_jar_aArreglo(cat_pruebaCheckList.f_str_itemsListasChequeo(m_int_idUsuario, m_str_eid));
        }

        private static JArray f_jar_aArreglo(string p_str_json)
        {
            return string.IsNullOrWhiteSpace(p_str_json) ? new JArray() : JArray.Parse(p_str_json);
        }

        /// <summary>
        /// Each answer becomes an equ_equipoAtributo row of the list (id_lista), one per chosen option, or
        /// one with the text when none is chosen; a required attribute needs a text or an option.
        /// </summary>
        public string f_str_guardarListaChequeoInicio(JObject p_job_listaChequeo)
        {
            if (!(p_job_listaChequeo["checkList"] is JArray t_jar_checkList) || t_jar_checkList.Count == 0)
            {
                return "No existe el campo checkList";
            }
            int.TryParse(p_job_listaChequeo["id_lista"]?.ToString(), out int t_int_idLista);
            ConsultaBD t_obj_consultaBD = new ConsultaBD();
            DateTime t_dat_fecha = DateTime.Now;
            foreach (JObject t_job_item in t_jar_checkList)
            {
                if (!int.TryParse(t_job_item["id"]?.ToString(), out int t_int_idAtributo))
                {
                    return "Falta el campo id en checkList";
                }
                DataTable t_dtt_atributo = t_obj_consultaBD.f_dtt_datosXtabla("cat_atributo", "id = " + t_int_idAtributo, "id, atributo, esObligatorio", m_str_eid);
                if (t_dtt_atributo.Rows.Count != 1)
                {
                    return "No existe el atributo con id = " + t_int_idAtributo;
                }
                string t_str_texto = t_job_item["texto"]?.ToString() ?? string.Empty;
                JArray t_jar_seleccionados = t_job_item["seleccionados"] as JArray ?? new JArray();
                if (t_str_texto == string.Empty && t_jar_seleccionados.Count == 0 && Convert.ToBoolean(t_dtt_atributo.Rows[0]["esObligatorio"]))
                {
                    return "Es requerido el campo texto en checkList para el atributo " + t_dtt_atributo.Rows[0]["atributo"] + " con id = " + t_int_idAtributo;
                }
                if (t_jar_seleccionados.Count == 0)
                {
                    t_jar_seleccionados.Add(0);
                }
                foreach (JToken t_jtk_opcion in t_jar_seleccionados)
                {
                    equ_equipoAtributo t_obj_respuesta = new equ_equipoAtributo(m_int_idUsuario)
                    {
                        a_int_id_atributo = t_int_idAtributo,
                        a_int_id_pruebaCheckList = t_int_idLista,
                        a_int_id_opcionAtributo = (int)t_jtk_opcion,
                        a_str_equipoAtributo = t_str_texto,
                        a_dat_fecha_ff = t_dat_fecha
                    };
                    string t_str_resultado = t_obj_respuesta.f_strInsertar(m_str_uid, m_str_eid, null);
                    if (t_str_resultado != string.Empty)
                    {
                        return t_str_resultado;
                    }
                }
            }
            return string.Empty;
        }
    }
}
