using System;
using Newtonsoft.Json.Linq;

namespace Controllers.Clientes.Sincronizacion
{
    public partial class TALTAVEL
    {
        /// <summary>
        /// Imports spare parts only when "state" is true and "data" is a non-empty array: each one is
        /// added, or updated when its codigoInventario is already in the catalogue. A failure in one
        /// row is logged and the loop continues.
        /// </summary>
        private string f_str_getRepuestos()
        {
            string t_str_txtres = "";
            JObject t_jso_respuesta = JObject.Parse(m_webService.m_str_bodyResponse);
            bool t_bol_estado;
            capadatos.samm_datos.cat_catalogo_repuesto t_obj_repuesto = null;

            if (t_jso_respuesta["state"] != null && bool.TryParse(t_jso_respuesta["state"].ToString(), out t_bol_estado) && t_bol_estado)
            {
                if (t_jso_respuesta["data"] == null || t_jso_respuesta["data"].ToString() == string.Empty)
                    return t_str_txtres;

                JArray t_jar_data = JArray.Parse(t_jso_respuesta["data"].ToString());
                samcore.ICatalogo t_obj_catalogo = samcore.FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);
                foreach (JObject t_jso_nodo in t_jar_data)
                {
                    try
                    {
                        // Copies the camelCase fields into the column names the catalogue reads.
                        t_jso_nodo.Add("catalogo_repuesto", t_jso_nodo["catalogoRepuesto"] != null ? t_jso_nodo["catalogoRepuesto"].ToString() : string.Empty);
                        t_jso_nodo.Add("id_subtipoCatalogo", t_jso_nodo["idSubtipoCatalogo"] != null ? t_jso_nodo["idSubtipoCatalogo"].ToString() : string.Empty);
                        t_jso_nodo.Add("id_marca", t_jso_nodo["idMarca"] != null ? t_jso_nodo["idMarca"].ToString() : string.Empty);

                        string t_str_codigo = t_jso_nodo["codigoInventario"] != null ? t_jso_nodo["codigoInventario"].ToString() : string.Empty;
                        string t_str_temp = a_consultaDB.f_int_buscarValor("codigoInventario", t_str_codigo, "cat_catalogo") == 0
                            ? t_obj_catalogo.f_str_agregarRepuesto(t_jso_nodo, ref t_obj_repuesto)
                            : t_obj_catalogo.f_str_actualizarRepuesto(t_jso_nodo, ref t_obj_repuesto);
                        t_str_txtres += t_str_temp + "|" + t_obj_repuesto.a_int_id + "|" + Environment.NewLine;
                    }
                    catch (Exception exc)
                    {
                        t_str_txtres += exc.Message + "|" + exc.StackTrace + Environment.NewLine;
                    }
                }
            }
            return t_str_txtres;
        }
    }
}
