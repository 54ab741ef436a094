/*
 * Creates or updates attribute records from a JSON request and builds the option lists that each
 * attribute returns as JSON. The save path reads each item's code, checks the cat_atributo table
 * for an existing row, and hands the item to a samcore attribute for creation or update. The
 * option path works in two steps: f_dpl_obtenerOpcionesAtributo loads the options and their
 * dependency links for all attribute ids at once, and f_jar_obtenerOpciones then filters those
 * in-memory tables for one attribute. The user id, eid and uid given to the constructor are passed
 * on to every helper and query.
 */
namespace Controllers.Maestros
{
    using Controllers.Miscelanea;
    using Newtonsoft.Json.Linq;
    using samcore;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using capadatos.samm_datos;

    public class Atributo : IAtributo
    {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        protected ConsultaBD a_consultaBD = new ConsultaBD();

        public Atributo(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }


        /// <summary>
        /// Returns a JSON array with one reply per element of the request's cat_atributo array, in
        /// the same order, so a bad item never stops the rest.
        /// </summary>
        public string f_str_crearAtributo(string p_str_request)
        {
            string stre;
            string str_campoCodigo = "atributo_codigo";
            IMiscelaneaWS mis = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            JObject obj_jsonResultado = JObject.Parse(p_str_request);
            JArray jarr_respuesta = new JArray();
            JArray jarr_atributos = JArray.Parse(obj_jsonResultado
                                  .SelectToken("cat_atributo").ToString());
            foreach (JObject json1 in jarr_atributos)
            {
                int intId = 0;
                string t_str_codigo = null;
                // A missing or empty code skips the database entirely and yields a schema reply
                // with id 0 and a null code.
                if (json1.SelectToken(str_campoCodigo) != null && json1.SelectToken(str_campoCodigo).ToString() != "")
                {
                    t_str_codigo = json1.SelectToken(str_campoCodigo).ToString() == null ? null : json1.SelectToken(str_campoCodigo).ToString();
                    samcore.IAtributo atri = FabricaAtributo.f_obj_obtenerAtributo(m_int_idUsuario, m_str_eid, m_str_uid);
                    cat_atributo obj_atributo;
                    // Doubling single quotes keeps a code such as O'Neil inside the SQL string
                    // literal as O''Neil.
                    DataTable dtt_atributo = a_consultaBD.f_dtt_datosXtabla("cat_atributo"
                                                                    , str_campoCodigo + " = '" + json1.SelectToken(str_campoCodigo).ToString().Replace("'", "''") + "'"
                                                                    , "id"
                                                                    , m_str_eid);
                    // The code alone decides the path: no row with that code means insert, any
                    // match means update.
                    if (dtt_atributo.Rows.Count == 0)
                    {
                        stre = atri.f_str_crearAtributo(json1, out obj_atributo);
                    }
                    else
                    {
                        stre = atri.f_str_actualizarAtributo(json1, out obj_atributo);
                    }


                    // A reply starting with ok| (any case), or an empty reply, is rewritten to ok|
                    // followed by the saved attribute's text; any other reply is passed on
                    // unchanged.
                    if ((stre.ToLower().StartsWith("ok|")) || (stre == ""))
                    {
                        stre = "ok|" + obj_atributo.a_str_atributo;
                    }
                    intId = obj_atributo.a_int_id;

                }
                else
                {
                    stre = "schema|El campo " + str_campoCodigo + " es obligatorio";
                }
                jarr_respuesta.Add(mis.f_job_armarRespuesta(t_str_codigo, stre, intId));
            }

            return jarr_respuesta.ToString();
        }

        /// <summary>
        /// Meant to be called once for a whole list of attributes, so that f_jar_obtenerOpciones
        /// can then work per attribute without another query.
        /// </summary>
        public (DataTable dttopcionesAtributo, DataTable dtt_atributo_opcionAtributo) f_dpl_obtenerOpcionesAtributo(List<int> p_intV_idAtributos)
        {
            DataTable dtt_opcionesAtributo,  dtt_atributo_opcionAtributo;
            // An empty list gives the filter 1=0, which matches nothing and returns empty tables
            // instead of invalid SQL such as in ().
            string t_str_filtro_opcionAtributo = p_intV_idAtributos.Count > 0 ?
                                         "id_atributo in (" + string.Join(",", p_intV_idAtributos) + ")"
                                         : "1=0";
            dtt_opcionesAtributo = equ_opcionAtributo.f_dttequ_opcionAtributos(t_str_filtro_opcionAtributo,
                                        "orden",
                                        "id, opcionAtributo, id_atributo, orden", "");

            // The links are read only for the options just loaded, so both tables cover the same
            // set of ids.
            string t_str_filtro_atributo_opcionAtributo = dtt_opcionesAtributo.Rows.Count > 0 ?
                                "id_opcionAtributo in (" + string.Join(",", dtt_opcionesAtributo.AsEnumerable().Select(x => (int)x["id"])) + ")"
                                : "1=0";

            dtt_atributo_opcionAtributo = cat_atributo_opcionAtributo.f_dttcat_atributo_opcionAtributos(
                                t_str_filtro_atributo_opcionAtributo, "", "id_opcionAtributo, id_atributo", "");

            return (dtt_opcionesAtributo, dtt_atributo_opcionAtributo);


        }


        public JArray f_jar_obtenerOpcionesAtributo(DataRow[] p_dtrV_opcionesAtributo, DataRow[] p_dtrV_atributo_opcionAtributo)
        {
            JArray jar_opciones = new JArray();
            string t_str_atributoDependiente;
            foreach (DataRow t_dtr_opcionAtributo in p_dtrV_opcionesAtributo)
            {
                 // Each option's dependent attributes are the id_atributo values of the link rows
                 // that point at that option.
                 var t_intV_listaAtributosDependientes = p_dtrV_atributo_opcionAtributo
                                                    .Where(x => (int)x["id_opcionAtributo"] == (int)t_dtr_opcionAtributo["id"])
                                                    .Select(x => (int)x["id_atributo"])
                                                    .ToList<int>();

                // Example: links (10,8) and (10,9) give option 10 the text "8,9"; an option with
                // no links gets null.
                t_str_atributoDependiente = t_intV_listaAtributosDependientes.Count > 0 ?
                     string.Join(",", t_intV_listaAtributosDependientes)
                   : null;

                jar_opciones.Add(new JObject
                {
                    {"id",(int)t_dtr_opcionAtributo["id"]},
                    {"opcion",t_dtr_opcionAtributo["opcionAtributo"].ToString()},
                    {"atributoDependiente",t_str_atributoDependiente}
                });
            }

            return jar_opciones;
        }

        /// <summary>
        /// Works only on the tables from f_dpl_obtenerOpcionesAtributo; an attribute missing from
        /// them yields an empty array.
        /// </summary>
        public JArray f_jar_obtenerOpciones(int t_int_idAtributo, (DataTable dttopcionesAtributo, DataTable dtt_atributo_opcionAtributo) p_dpl_opcionesAtributoDetalle)
        {
            DataRow[] dtrV_opcionesAtributo = p_dpl_opcionesAtributoDetalle.dttopcionesAtributo.Select($"id_atributo = {t_int_idAtributo}");

            var intV_opcionesAtributo = dtrV_opcionesAtributo.AsEnumerable().Select(x => x.Field<int>("id")).ToList<int>();

            // DataTable.Select takes the same in (...) syntax, and 1=0 again keeps an attribute
            // with no options from selecting any link rows.
            string t_str_listaOpcionesAtributo = intV_opcionesAtributo.Count > 0 ?
                     "id_opcionAtributo in (" + string.Join(",", intV_opcionesAtributo) + ")"
                    : "1=0";

            DataRow[] dtrV_atributo_opcionAtributo = p_dpl_opcionesAtributoDetalle.dtt_atributo_opcionAtributo.Select(t_str_listaOpcionesAtributo);

            return f_jar_obtenerOpcionesAtributo(dtrV_opcionesAtributo, dtrV_atributo_opcionAtributo);

        }

    }
}
