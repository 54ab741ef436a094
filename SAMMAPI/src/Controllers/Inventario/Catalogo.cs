/*
 * Takes JSON batches of repuesto, equipo, actividad, tempario, producto and otro items, plus
 * per-bodega stock records, and answers each batch with a JSON array that holds one result object
 * per input element. Each create method first looks up cat_catalogo by codigoInventario through
 * a_consultaBD, then calls either the add or the update operation on a catalog object from
 * FabricaCatalogo. Each update method calls the update operation directly. An empty result string
 * from those operations means success and is rewritten to "ok|" plus the stored catalog code
 * before f_job_armarRespuesta packs it. The read methods build a where clause and a column list,
 * query cat_catalogo_bodega or cat_catalogo_equipo, and turn every returned row into a JSON
 * object. The user id, eid and uid given to the constructor are passed on to every helper and
 * factory call.
 */
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;
using System;
using System.Data;
using capadatos.samm_datos;
using samcore;
using Newtonsoft.Json;

namespace Controllers.Inventario
{
    /// <summary>
    /// Each public method parses its own request string and keeps no result between calls. The only
    /// instance state is the three identity values and the ConsultaBD used for existence lookups.
    /// </summary>
    public class Catalogo : ICatalogo
    {
        /// <summary>
        /// Given to MiscelaneaWS, to both factories and to the constructors of the cat_catalogo_*
        /// detail objects. The exception is cat_catalogo_producto, which is built without it.
        /// </summary>
        public int m_int_idUsuario { get; set; }
        /// <summary>
        /// Passed to the factories and to MiscelaneaWS. It is also the last argument of every
        /// cat_catalogo existence query in the create methods.
        /// </summary>
        public string m_str_eid { get; set; }
        /// <summary>
        /// Forwarded unchanged to MiscelaneaWS, FabricaCatalogo and FabricaBodega; this class reads
        /// it nowhere else.
        /// </summary>
        public string m_str_uid { get; set; }

        /// <summary>
        /// Created with the instance and shared by all create methods. They use it only to test
        /// whether a codigoInventario already exists in cat_catalogo before choosing add or update.
        /// </summary>
        protected ConsultaBD a_consultaBD = new ConsultaBD();
        /// <summary>
        /// Only stores the three values. No database or factory work happens here, so construction
        /// cannot fail because of them.
        /// </summary>
        public Catalogo(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            this.m_int_idUsuario = p_int_idUsuario;
            this.m_str_eid = p_str_eid;
            this.m_str_uid = p_str_uid;
        }

        #region Interface ICatalogo



        /// <summary>
        /// Adds or updates each element of the "cat_catalogo_repuesto" array and returns a JSON
        /// array string with one response per element, in input order. The request must be a JSON
        /// object whose "cat_catalogo_repuesto" member is an array of objects, because each element
        /// is cast to JObject by the foreach. An empty array yields "[]". An element whose add or
        /// update returns error text still gets its own response, and the loop goes on to the next
        /// element.
        /// </summary>
        public string f_str_crearRepuestos(string p_str_request)
        {
            // Reassigned in every branch on each pass, so one element's result never carries into
            // the next element's response.
            string l_str_retorno = "";
            // Provides both the attribute-name conversion and f_job_armarRespuesta, which builds
            // each response from the code, the result text and the id.
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            // The array is reparsed from its token text and passed through
            // f_jar_convertirMinusculasNombresAtributos with the "cat_catalogo.repuesto" key
            // before any field is read. The lookups below use the exact name "codigoInventario",
            // so they rely on the names this call returns.
            JArray l_jar_repuestos = l_miscelaneaWS.f_jar_convertirMinusculasNombresAtributos(JArray.Parse(l_job_request.SelectToken("cat_catalogo_repuesto").ToString()), "cat_catalogo.repuesto");
            foreach (JObject l_job_repuestoConsultado in l_jar_repuestos)
            {
                // These stay null and 0 when the element has no codigoInventario, so that
                // element's response carries no code and no id beside the error text.
                string l_str_codigoInventario = null;
                int l_int_idRepuesto = 0;
                // A missing member gives null from SelectToken and an empty value gives ""; both
                // go to the else branch and never reach the database.
                if (l_job_repuestoConsultado.SelectToken("codigoInventario") != null && l_job_repuestoConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    // A fresh catalog object is taken from the factory for each element, not once
                    // per batch.
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    // Single quotes in the code are doubled before it is placed between quotes in
                    // the filter; for example AB'1 becomes codigoInventario = 'AB''1'. Only the
                    // row count of the result is used.
                    DataTable l_dtt_registro_existe = a_consultaBD.f_dtt_datosXtabla("cat_catalogo", "codigoInventario = '"
                                                                        + l_job_repuestoConsultado.SelectToken("codigoInventario").ToString().Replace("'", "''")
                                                    + "'", "id", m_str_eid);
                    // Passed by ref so the add or update call can fill it. Its
                    // a_str_catalogo_codigo and a_int_id then feed the response.
                    cat_catalogo_repuesto l_obj_grid_detalle = new cat_catalogo_repuesto(m_int_idUsuario);
                    // No matching row means the code is new, so the element is added. One or more
                    // matching rows send it to the update path instead.
                    if (l_dtt_registro_existe.Rows.Count == 0)
                    {
                        l_str_retorno = l_catalogo.f_str_agregarRepuesto(l_job_repuestoConsultado, ref l_obj_grid_detalle);
                    }
                    else
                    {
                        l_str_retorno = l_catalogo.f_str_actualizarRepuesto(l_job_repuestoConsultado, ref l_obj_grid_detalle);
                    }

                    // The catalog operation returns an empty string on success. Any other text is
                    // an error and goes into the response unchanged.
                    if (l_str_retorno == "")
                    {
                        // For example, a stored catalog code R-100 gives "ok|R-100".
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    // The code is read again from the element, so the response echoes what the
                    // caller sent.
                    l_str_codigoInventario = l_job_repuestoConsultado.SelectToken("codigoInventario").ToString();
                    // Read on failure as well, so the id is whatever the add or update left in the
                    // detail object.
                    l_int_idRepuesto = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    // Unlike the update methods, this message has no "schema|" prefix.
                    l_str_retorno = "Es requerido el campo codigoInventario";
                }
                // Adds exactly one response per element, whether it succeeded, failed or lacked
                // the code.
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idRepuesto));
            }
            return l_jar_respuestas.ToString();
        }
        /// <summary>
        /// Runs the same loop as f_str_crearRepuestos over the same "cat_catalogo_repuesto" array,
        /// but without the existence lookup. Every element with a codigoInventario goes straight to
        /// f_str_actualizarRepuesto, so what happens to a code not yet stored is decided by that
        /// call alone.
        /// </summary>
        public string f_str_actualizarRepuestos(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            // Names are converted with the same "cat_catalogo.repuesto" key as in the create
            // method, so both accept the same element shape.
            JArray l_jar_repuestos = l_miscelaneaWS.f_jar_convertirMinusculasNombresAtributos(JArray.Parse(l_job_request.SelectToken("cat_catalogo_repuesto").ToString()), "cat_catalogo.repuesto");
            foreach (JObject l_job_repuestoConsultado in l_jar_repuestos)
            {
                string l_str_codigoInventario = null;
                int l_int_idRepuesto = 0;
                if (l_job_repuestoConsultado.SelectToken("codigoInventario") != null && l_job_repuestoConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    cat_catalogo_repuesto l_obj_grid_detalle = new cat_catalogo_repuesto(m_int_idUsuario);
                    // No add path exists here; the result string follows the same
                    // empty-means-success rule.
                    l_str_retorno = l_catalogo.f_str_actualizarRepuesto(l_job_repuestoConsultado, ref l_obj_grid_detalle);

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }

                    l_str_codigoInventario = l_job_repuestoConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idRepuesto = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    // The "schema|" prefix marks the missing-field case in every update method;
                    // the create methods send the same text without it.
                    l_str_retorno = "schema|Es requerido el campo codigoInventario";
                }

                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idRepuesto));
            }
            return l_jar_respuestas.ToString();
        }

        /// <summary>
        /// Equipo counterpart of f_str_crearRepuestos. It reads "cat_catalogo_equipo", converts
        /// names with the "cat_catalogo.equipo" key, looks up cat_catalogo by codigoInventario,
        /// then adds or updates through the equipo operations.
        /// </summary>
        public string f_str_crearEquipos(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            JArray l_jar_equipos = l_miscelaneaWS.f_jar_convertirMinusculasNombresAtributos(JArray.Parse(l_job_request.SelectToken("cat_catalogo_equipo").ToString()), "cat_catalogo.equipo");
            foreach (JObject l_job_equipoConsultado in l_jar_equipos)
            {
                string l_str_codigoInventario = null;
                int l_int_idEquipo = 0;
                if (l_job_equipoConsultado.SelectToken("codigoInventario") != null && l_job_equipoConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    // The lookup runs against cat_catalogo with no filter on item kind. Any
                    // existing row with this code sends the element to f_str_actualizarEquipo.
                    DataTable l_dtt_registro_existe = a_consultaBD.f_dtt_datosXtabla("cat_catalogo", "codigoInventario = '"
                                                                        + l_job_equipoConsultado.SelectToken("codigoInventario").ToString().Replace("'", "''")
                                                    + "'", "id", m_str_eid);
                    // Filled by the add or update call through ref. Its catalog code and id feed
                    // the response exactly as in the repuesto methods.
                    cat_catalogo_equipo l_obj_grid_detalle = new cat_catalogo_equipo(m_int_idUsuario);
                    if (l_dtt_registro_existe.Rows.Count == 0)
                    {
                        l_str_retorno = l_catalogo.f_str_agregarEquipo(l_job_equipoConsultado, ref l_obj_grid_detalle);
                    }
                    else
                    {
                        l_str_retorno = l_catalogo.f_str_actualizarEquipo(l_job_equipoConsultado, ref l_obj_grid_detalle);
                    }

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    l_str_codigoInventario = l_job_equipoConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idEquipo = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    l_str_retorno = "Es requerido el campo codigoInventario";
                }
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idEquipo));
            }
            return l_jar_respuestas.ToString();
        }

        /// <summary>
        /// Update-only equipo batch: every element that has a codigoInventario goes to
        /// f_str_actualizarEquipo, with no existence check first.
        /// </summary>
        public string f_str_actualizarEquipos(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            // Uses the same "cat_catalogo.equipo" conversion key as f_str_crearEquipos.
            JArray l_jar_equipos = l_miscelaneaWS.f_jar_convertirMinusculasNombresAtributos(JArray.Parse(l_job_request.SelectToken("cat_catalogo_equipo").ToString()), "cat_catalogo.equipo");
            foreach (JObject l_job_equipoConsultado in l_jar_equipos)
            {
                string l_str_codigoInventario = null;
                int l_int_idEquipo = 0;
                if (l_job_equipoConsultado.SelectToken("codigoInventario") != null && l_job_equipoConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    cat_catalogo_equipo l_obj_grid_detalle = new cat_catalogo_equipo(m_int_idUsuario);
                    l_str_retorno = l_catalogo.f_str_actualizarEquipo(l_job_equipoConsultado, ref l_obj_grid_detalle);

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    l_str_codigoInventario = l_job_equipoConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idEquipo = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    // Uses the same "schema|" prefixed message as the other update methods.
                    l_str_retorno = "schema|Es requerido el campo codigoInventario";
                }
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idEquipo));
            }
            return l_jar_respuestas.ToString();
        }


        /// <summary>
        /// Create path for actividad items, with the same lookup-then-add-or-update flow and the
        /// same response format as the repuesto and equipo methods.
        /// </summary>
        public string f_str_crearActividades(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            // Unlike the repuesto and equipo methods, this array is used as sent, without
            // f_jar_convertirMinusculasNombresAtributos. Each element must therefore already spell
            // "codigoInventario" with exactly this casing.
            JArray l_jar_actividades = JArray.Parse(l_job_request.SelectToken("cat_catalogo_actividad").ToString());
            foreach (JObject l_job_actividadConsultado in l_jar_actividades)
            {
                string l_str_codigoInventario = null;
                int l_int_idActividad = 0;
                if (l_job_actividadConsultado.SelectToken("codigoInventario") != null && l_job_actividadConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    // Same quote-doubling existence query as the other create methods; only
                    // whether rows come back matters.
                    DataTable l_dtt_registro_existe = a_consultaBD.f_dtt_datosXtabla("cat_catalogo", "codigoInventario = '"
                                                                        + l_job_actividadConsultado.SelectToken("codigoInventario").ToString().Replace("'", "''")
                                                    + "'", "id", m_str_eid);
                    cat_catalogo_actividad l_obj_grid_detalle = new cat_catalogo_actividad(m_int_idUsuario);
                    if (l_dtt_registro_existe.Rows.Count == 0)
                    {
                        l_str_retorno = l_catalogo.f_str_agregarActividad(l_job_actividadConsultado, ref l_obj_grid_detalle);
                    }
                    else
                    {
                        l_str_retorno = l_catalogo.f_str_actualizarActividad(l_job_actividadConsultado, ref l_obj_grid_detalle);
                    }

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    l_str_codigoInventario = l_job_actividadConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idActividad = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    l_str_retorno = "Es requerido el campo codigoInventario";
                }
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idActividad));
            }
            return l_jar_respuestas.ToString();
        }

        /// <summary>
        /// Update-only actividad batch. Elements go to f_str_actualizarActividad without name
        /// conversion or an existence check.
        /// </summary>
        public string f_str_actualizarActividades(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            JArray l_jar_actividades = JArray.Parse(l_job_request.SelectToken("cat_catalogo_actividad").ToString());
            foreach (JObject l_job_actividadConsultado in l_jar_actividades)
            {
                string l_str_codigoInventario = null;
                int l_int_idActividad = 0;
                if (l_job_actividadConsultado.SelectToken("codigoInventario") != null && l_job_actividadConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    cat_catalogo_actividad l_obj_grid_detalle = new cat_catalogo_actividad(m_int_idUsuario);
                    l_str_retorno = l_catalogo.f_str_actualizarActividad(l_job_actividadConsultado, ref l_obj_grid_detalle);

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    l_str_codigoInventario = l_job_actividadConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idActividad = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    l_str_retorno = "schema|Es requerido el campo codigoInventario";
                }
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idActividad));
            }
            return l_jar_respuestas.ToString();
        }

        /// <summary>
        /// Create path for tempario items, using the same lookup in cat_catalogo and the same
        /// add-or-update choice.
        /// </summary>
        public string f_str_crearTemparios(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            // No name conversion here either, so member names are read exactly as sent.
            JArray l_jar_temparios = JArray.Parse(l_job_request.SelectToken("cat_catalogo_tempario").ToString());
            foreach (JObject l_job_temparioConsultado in l_jar_temparios)
            {
                string l_str_codigoInventario = null;
                int l_int_idTempario = 0;
                if (l_job_temparioConsultado.SelectToken("codigoInventario") != null && l_job_temparioConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    DataTable l_dtt_registro_existe = a_consultaBD.f_dtt_datosXtabla("cat_catalogo", "codigoInventario = '"
                                                                        + l_job_temparioConsultado.SelectToken("codigoInventario").ToString().Replace("'", "''")
                                                    + "'", "id", m_str_eid);
                    cat_catalogo_tempario l_obj_grid_detalle = new cat_catalogo_tempario(m_int_idUsuario);
                    if (l_dtt_registro_existe.Rows.Count == 0)
                    {
                        l_str_retorno = l_catalogo.f_str_agregarTempario(l_job_temparioConsultado, ref l_obj_grid_detalle);
                    }
                    else
                    {
                        l_str_retorno = l_catalogo.f_str_actualizarTempario(l_job_temparioConsultado, ref l_obj_grid_detalle);
                    }

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    l_str_codigoInventario = l_job_temparioConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idTempario = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    l_str_retorno = "Es requerido el campo codigoInventario";
                }
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idTempario));
            }
            return l_jar_respuestas.ToString();
        }

        /// <summary>
        /// Update-only tempario batch; every element that has a codigoInventario goes to
        /// f_str_actualizarTempario.
        /// </summary>
        public string f_str_actualizarTemparios(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            JArray l_jar_temparios = JArray.Parse(l_job_request.SelectToken("cat_catalogo_tempario").ToString());
            foreach (JObject l_job_temparioConsultado in l_jar_temparios)
            {
                string l_str_codigoInventario = null;
                int l_int_idTempario = 0;
                if (l_job_temparioConsultado.SelectToken("codigoInventario") != null && l_job_temparioConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    cat_catalogo_tempario l_obj_grid_detalle = new cat_catalogo_tempario(m_int_idUsuario);
                    l_str_retorno = l_catalogo.f_str_actualizarTempario(l_job_temparioConsultado, ref l_obj_grid_detalle);

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    l_str_codigoInventario = l_job_temparioConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idTempario = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    l_str_retorno = "schema|Es requerido el campo codigoInventario";
                }
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idTempario));
            }
            return l_jar_respuestas.ToString();
        }

        /// <summary>
        /// Create path for producto items, with the same flow as the other create methods.
        /// </summary>
        public string f_str_crearProductos(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            JArray l_jar_productos = JArray.Parse(l_job_request.SelectToken("cat_catalogo_producto").ToString());
            foreach (JObject l_job_productoConsultado in l_jar_productos)
            {
                string l_str_codigoInventario = null;
                int l_int_idProducto = 0;
                if (l_job_productoConsultado.SelectToken("codigoInventario") != null && l_job_productoConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    DataTable l_dtt_registro_existe = a_consultaBD.f_dtt_datosXtabla("cat_catalogo", "codigoInventario = '"
                                                                        + l_job_productoConsultado.SelectToken("codigoInventario").ToString().Replace("'", "''")
                                                    + "'", "id", m_str_eid);
                    // Unlike the other detail objects, cat_catalogo_producto is built with its
                    // parameterless constructor, so m_int_idUsuario is not passed in here.
                    cat_catalogo_producto l_obj_grid_detalle = new cat_catalogo_producto();
                    if (l_dtt_registro_existe.Rows.Count == 0)
                    {
                        l_str_retorno = l_catalogo.f_str_agregarProducto(l_job_productoConsultado, ref l_obj_grid_detalle);
                    }
                    else
                    {
                        l_str_retorno = l_catalogo.f_str_actualizarProducto(l_job_productoConsultado, ref l_obj_grid_detalle);
                    }

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    l_str_codigoInventario = l_job_productoConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idProducto = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    l_str_retorno = "Es requerido el campo codigoInventario";
                }
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idProducto));
            }
            return l_jar_respuestas.ToString();
        }

        /// <summary>
        /// Update-only producto batch; every element that has a codigoInventario goes to
        /// f_str_actualizarProducto.
        /// </summary>
        public string f_str_actualizarProductos(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            JArray l_jar_productos = JArray.Parse(l_job_request.SelectToken("cat_catalogo_producto").ToString());
            foreach (JObject l_job_productoConsultado in l_jar_productos)
            {
                string l_str_codigoInventario = null;
                int l_int_idProducto = 0;
                if (l_job_productoConsultado.SelectToken("codigoInventario") != null && l_job_productoConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    // Built without the user id, as in f_str_crearProductos.
                    cat_catalogo_producto l_obj_grid_detalle = new cat_catalogo_producto();
                    l_str_retorno = l_catalogo.f_str_actualizarProducto(l_job_productoConsultado, ref l_obj_grid_detalle);

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    l_str_codigoInventario = l_job_productoConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idProducto = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    l_str_retorno = "schema|Es requerido el campo codigoInventario";
                }
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idProducto));
            }
            return l_jar_respuestas.ToString();
        }

        /// <summary>
        /// Create path for otro items, with the same lookup-then-add-or-update flow as the other
        /// create methods.
        /// </summary>
        public string f_str_crearOtros(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            JArray l_jar_otros = JArray.Parse(l_job_request.SelectToken("cat_catalogo_otro").ToString());
            foreach (JObject l_job_otroConsultado in l_jar_otros)
            {
                string l_str_codigoInventario = null;
                int l_int_idOtro = 0;
                if (l_job_otroConsultado.SelectToken("codigoInventario") != null && l_job_otroConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    DataTable l_dtt_registro_existe = a_consultaBD.f_dtt_datosXtabla("cat_catalogo", "codigoInventario = '"
                                                                        + l_job_otroConsultado.SelectToken("codigoInventario").ToString().Replace("'", "''")
                                                    + "'", "id", m_str_eid);
                    cat_catalogo_otro l_obj_grid_detalle = new cat_catalogo_otro(m_int_idUsuario);
                    if (l_dtt_registro_existe.Rows.Count == 0)
                    {
                        l_str_retorno = l_catalogo.f_str_agregarOtro(l_job_otroConsultado, ref l_obj_grid_detalle);
                    }
                    else
                    {
                        l_str_retorno = l_catalogo.f_str_actualizarOtro(l_job_otroConsultado, ref l_obj_grid_detalle);
                    }

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    l_str_codigoInventario = l_job_otroConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idOtro = l_obj_grid_detalle.a_int_id;
                }
                else
                {
                    l_str_retorno = "Es requerido el campo codigoInventario";
                }
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idOtro));
            }
            return l_jar_respuestas.ToString();
        }

        /// <summary>
        /// Update-only otro batch; every element that has a codigoInventario goes to
        /// f_str_actualizarOtro.
        /// </summary>
        public string f_str_actualizarOtros(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            JArray l_jar_otros = JArray.Parse(l_job_request.SelectToken("cat_catalogo_otro").ToString());
            foreach (JObject l_job_otroConsultado in l_jar_otros)
            {
                string l_str_codigoInventario = null;
                int l_int_idOtro = 0;
                if (l_job_otroConsultado.SelectToken("codigoInventario") != null && l_job_otroConsultado.SelectToken("codigoInventario").ToString() != "")
                {
                    samcore.ICatalogo l_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

                    cat_catalogo_otro l_obj_grid_detalle = new cat_catalogo_otro(m_int_idUsuario);
                    l_str_retorno = l_catalogo.f_str_actualizarOtro(l_job_otroConsultado, ref l_obj_grid_detalle);

                    if (l_str_retorno == "")
                    {
                        l_str_retorno = "ok|" + l_obj_grid_detalle.a_str_catalogo_codigo;
                    }
                    l_str_codigoInventario = l_job_otroConsultado.SelectToken("codigoInventario").ToString();
                    l_int_idOtro = l_obj_grid_detalle.a_int_id;

                }
                else
                {
                    l_str_retorno = "schema|Es requerido el campo codigoInventario";
                }
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idOtro));
            }
            return l_jar_respuestas.ToString();
        }




        /// <summary>
        /// Records stock for each element of the "cat_catalogo_bodega" array through an IBodega
        /// from FabricaBodega and returns one response per element. Nothing is looked up
        /// beforehand, and no field is checked before the call; each element goes straight to
        /// f_str_agregarInventario.
        /// </summary>
        public string f_str_agregarInventario(string p_str_request)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);

            JObject l_job_request = JObject.Parse(p_str_request);
            JArray l_jar_respuestas = new JArray();
            JArray l_jar_bodegas = JArray.Parse(l_job_request.SelectToken("cat_catalogo_bodega").ToString());
            foreach (JObject l_job_bodegaConsultada in l_jar_bodegas)
            {
                string l_str_codigoInventario = null;
                int l_int_idBodega = 0;

                // A fresh bodega object is taken from the factory for every element.
                samcore.IBodega l_bodega = FabricaBodega.f_obj_obtenerBodega(m_int_idUsuario, m_str_eid, m_str_uid);

                // Passed by ref so the add call can set a_int_id, which becomes the response id on
                // success.
                cat_catalogo_bodega l_obj_cat_catalogo_bodega = new cat_catalogo_bodega(m_int_idUsuario);
                l_str_retorno = l_bodega.f_str_agregarInventario(l_job_bodegaConsultada, ref l_obj_cat_catalogo_bodega);

                if (l_str_retorno == "")
                {
                    // On success the result is just "ok|", with no catalog code appended, unlike
                    // the catalog methods.
                    l_str_retorno = "ok|";
                    // The response code joins id_catalogo and id_bodega with "|"; for example
                    // R-100 and B01 give "R-100|B01". Both members must be present for a
                    // successful element, since their tokens are read and turned to text here.
                    l_str_codigoInventario = l_job_bodegaConsultada.SelectToken("id_catalogo").ToString() + "|" + l_job_bodegaConsultada.SelectToken("id_bodega").ToString();
                    l_int_idBodega = l_obj_cat_catalogo_bodega.a_int_id;
                }

                // On failure the code stays null, the id stays 0 and the result holds the error
                // text returned by the bodega call.
                l_jar_respuestas.Add(l_miscelaneaWS.f_job_armarRespuesta(l_str_codigoInventario, l_str_retorno, l_int_idBodega));
            }
            return l_jar_respuestas.ToString();
        }

        /// <summary>
        /// Returns stock rows for one catalog code, optionally narrowed to one bodega code, as a
        /// JSON array string.
        /// </summary>
        public string f_str_traerBodegas(string codigoInventario, string codigoBodega)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            DataTable l_dtt_datos;
            // A null codigoInventario becomes an empty string, so the query then matches only rows
            // with an empty code rather than dropping the filter.
            string l_str_where = "cat_catalogo_codigoInventario='" + (codigoInventario ?? "").Replace("'", "''") + "'";

            // Only null skips the bodega filter. An empty string still adds
            // gen_bodega_bodega_codigo=''.
            if (codigoBodega != null)
                l_str_where += " and gen_bodega_bodega_codigo='" + codigoBodega.Replace("'", "''") + "'";

            // The call's other arguments are fixed, so rows are selected only by the where text
            // built above.
            l_dtt_datos = cat_catalogo_bodega.f_dttcat_catalogo_bodegas(l_str_where, "", "", "01");
            JArray l_jArray = new JArray();
            if (l_dtt_datos.Rows.Count > 0)
            {
                foreach (DataRow l_filaTabla in l_dtt_datos.Rows)
                {
                    JObject l_job_registoTabla = new JObject();
                    // The two code columns are sent under new names, id_catalogo and id_bodega,
                    // which are the same names f_str_agregarInventario reads from its input
                    // elements.
                    l_job_registoTabla["id_catalogo"] = JToken.FromObject(l_filaTabla["cat_catalogo_catalogo_codigo"]);
                    l_job_registoTabla["id_bodega"] = JToken.FromObject(l_filaTabla["gen_bodega_bodega_codigo"]);




                    // Every other column is copied under its own name only if it is one of the
                    // nine listed below; any other column the query returns is left out of the
                    // JSON.
                    foreach (DataColumn l_columna in l_dtt_datos.Columns)
                    {
                        string l_columna_nombre = l_columna.ToString();
                        if (l_columna_nombre != "cat_catalogo_catalogo_codigo"
                            && l_columna_nombre != "gen_bodega_bodega_codigo")
                        {
                            if (l_columna_nombre == "existencia"
                                || l_columna_nombre == "reservado"
                                || l_columna_nombre == "costo"
                                || l_columna_nombre == "disponible"
                                || l_columna_nombre == "enOrdenes"
                                || l_columna_nombre == "existenciaMaxima"
                                || l_columna_nombre == "existenciaMinima"
                                || l_columna_nombre == "catalogo_bodega"
                                || l_columna_nombre == "localizacion")
                            {
                                // The value is copied as the row holds it, with no conversion or
                                // formatting.
                                l_job_registoTabla[l_columna.ColumnName] = JToken.FromObject(l_filaTabla[l_columna]);
                            }
                        }
                    }
                    l_jArray.Add(l_job_registoTabla);
                }
            }
            else
            {
                // An empty result still yields a one-element array. Callers have to check for the
                // "Mensaje" member rather than for an empty array.
                JObject l_job_registoTabla = new JObject();
                l_job_registoTabla["Mensaje"] = "No se encontraron resultados";
                l_jArray.Add(l_job_registoTabla);
            }

            l_str_retorno = l_jArray.ToString();
            return l_str_retorno;
        }

        /// <summary>
        /// Returns equipo rows as a JSON array string. The column list is built from the columnas
        /// metadata for the base catalog and for equipo, and results are filtered by
        /// codigoInventario when one is given.
        /// </summary>
        public string f_str_traerEquipos(string p_str_codigoInventario)
        {
            string l_str_retorno = "";
            IMiscelaneaWS l_miscelaneaWS = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            // Columns of "cat_catalogo.equipo" flagged mostrarEnAPI=1. ToTable makes a new table,
            // so the renaming below does not change the table returned by columnas.f_dtt_columnas.
            DataTable l_dtt_columnas_codigoInventario = new DataView(columnas.f_dtt_columnas("cat_catalogo.equipo"), "mostrarEnAPI=1", "", DataViewRowState.CurrentRows).ToTable();
            // Base catalog columns flagged mostrarEnAPI=1, leaving out the listed key, identity
            // and audit columns, so none of them reach the select list.
            DataTable l_dtt_columnas = new DataView(columnas.f_dtt_columnas("cat_catalogo"), "mostrarEnAPI=1 and columna not in ('id','eid','uid','id_usuario_creo','id_usuario_modifico','catalogo')", "", DataViewRowState.CurrentRows).ToTable();


            foreach (DataRow dr1 in l_dtt_columnas_codigoInventario.Rows)
            {
                // Equipo-specific column names are only wrapped in brackets, so they keep their
                // plain names in the result.
                dr1["columna"] = "[" + dr1["columna"] + "]";

            }
            foreach (DataRow dr1 in l_dtt_columnas.Rows)
            {
                // Base columns get the cat_catalogo_equipo_ prefix; for example descripcion
                // becomes [cat_catalogo_equipo_descripcion].
                dr1["columna"] = "[cat_catalogo_equipo_" + dr1["columna"] + "]";

            }
            // Combines both lists into one table so a single comma-separated select list can be
            // built from its columna field.
            l_dtt_columnas.Merge(l_dtt_columnas_codigoInventario);
            // Only an empty string removes the filter and returns every equipo. A null is not
            // equal to string.Empty, so it takes the filtering branch, where ?? turns it into ''
            // and only rows with an empty code match.
            DataTable l_dtt_datos = cat_catalogo_equipo.f_dttcat_catalogo_equipos(p_str_codigoInventario == string.Empty ? "" : "cat_catalogo_equipo_codigoInventario='" + (p_str_codigoInventario ?? "").Replace("'", "''") + "'"
                , "", samcore.Miscelanea.f_str_arraylistSeparadoporCaracter(samcore.Miscelanea.f_lis_tablaALista(l_dtt_columnas, "columna"), ","), "01");

            JArray l_jArray = new JArray();
            if (l_dtt_datos.Rows.Count > 0)
            {
                foreach (DataRow l_filaTabla in l_dtt_datos.Rows)
                {
                    JObject l_job_registoTabla = new JObject();
                    foreach (DataColumn l_columna in l_dtt_datos.Columns)
                    {
                        // Removing the prefix turns cat_catalogo_equipo_descripcion back into
                        // descripcion. Equipo-specific columns never had the prefix and keep their
                        // names. Replace removes the text wherever it appears in the name, not
                        // only at the start.
                        l_job_registoTabla[l_columna.ColumnName.Replace("cat_catalogo_equipo_", "")] = JToken.FromObject(l_filaTabla[l_columna]);
                    }
                    l_jArray.Add(l_job_registoTabla);
                }
            }
            else
            {
                // As in f_str_traerBodegas, no rows still yields one "Mensaje" object instead of
                // an empty array.
                JObject l_job_registoTabla = new JObject();
                l_job_registoTabla["Mensaje"] = "No se encontraron resultados";
                l_jArray.Add(l_job_registoTabla);
            }

            l_str_retorno = l_jArray.ToString();
            return l_str_retorno;

        }
        /// <summary>
        /// Passes string.Empty, which skips the codigoInventario filter and returns every equipo
        /// row.
        /// </summary>
        public string f_str_traerEquipos()
        {
            return f_str_traerEquipos(string.Empty);
        }

        #endregion
    }
}
