/*
 * Handles the equipment endpoints over JSON text. Batch create and update share
 * f_str_procesarEquipos: it requires a serial on each element, runs a lambda that returns a
 * message and id, and wraps each result in an envelope. Request fields are copied onto record
 * objects by MapeoJson through f_str_asignar, where a FormatException message becomes the error
 * text and stops the save. Variable readings always insert a new attribute row, while
 * characteristics update the newest active row for the same equipment and attribute. Query-string
 * filters become SQL conditions only for keys that match real columns of the queried table.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using capadatos.samm_datos;
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;
using samcore;

namespace Controllers.Mantenimiento
{
    /// <summary>
    /// Equipment of the API (api/equ): equipment records keyed by their serial, their attribute
    /// values (characteristics and readings of variables), their events and the attributes their
    /// model defines. Replies are written in the envelope {respuesta, codigo, descripcion, id}.
    /// </summary>
    public class Equipo : IEquipo
    {
        /// <summary>
        /// The serial is the key field. f_str_procesarEquipos requires it, f_int_idEquipo looks
        /// equipment up by it, and it is echoed as the envelope code.
        /// </summary>
        private const string c_str_serial = "equipo_serial";
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;
        /// <summary>
        /// Built once with the same user, eid and uid, and reused for every envelope this instance
        /// produces.
        /// </summary>
        private readonly IMiscelaneaWS a_miscelanea;

        public Equipo(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            a_miscelanea = new MiscelaneaWS(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        #region Equipos

        /// <summary>Creates each record of the array equ_equipo; equipo_serial is required.</summary>
        public string f_str_crearEquipos(string p_str_request)
        {
            // The serial is not looked up before the insert in this method. An assignment error
            // skips the insert, and a non-empty insert result is returned unchanged as the
            // message.
            return f_str_procesarEquipos(p_str_request, (job_equipo, str_serial) =>
            {
                var equ_equipo = new equ_equipo(m_int_idUsuario);
                string str_error = f_str_asignar(job_equipo, equ_equipo);
                if (str_error == "") str_error = equ_equipo.f_strInsertar(m_str_uid, m_str_eid);
                return Tuple.Create(str_error == "" ? "ok|" + equ_equipo.a_str_equipo : str_error, equ_equipo.a_int_id);
            });
        }

        /// <summary>Updates each record of the array equ_equipo, found by its equipo_serial.</summary>
        public string f_str_actualizarEquipos(string p_str_request)
        {
            return f_str_procesarEquipos(p_str_request, (job_equipo, str_serial) =>
            {
                // An id of 0 means no equipment has that serial. The entry is then reported as
                // noexist with id 0, and no record is loaded or saved.
                int int_id = f_int_idEquipo(str_serial);
                if (int_id == 0) return Tuple.Create("noexist|No existe el equipo con serial " + str_serial, 0);
                var equ_equipo = new equ_equipo(int_id, m_int_idUsuario);
                string str_error = f_str_asignar(job_equipo, equ_equipo);
                if (str_error == "") str_error = equ_equipo.f_strActualizar();
                return Tuple.Create(str_error == "" ? "ok|" + equ_equipo.a_str_equipo : str_error, int_id);
            });
        }

        /// <summary>
        /// The equipment with the serial as {equ_equipo: {...}}: each column as {recurso, valor}
        /// (the record's metadata under the resource metadata_{column}), the foreign ids only when
        /// asked, whether its model keeps an hour meter, its main image (base64) and the values of
        /// its attributes.
        /// </summary>
        public string f_str_consultarEquipo(string p_str_serial, bool conForeignIds)
        {
            // There are two not-found exits: the serial lookup returning 0, and the reload by id
            // returning no row. Both give the same noexist envelope.
            int int_id = f_int_idEquipo(p_str_serial);
            if (int_id == 0)
                return a_miscelanea.f_job_armarRespuesta(p_str_serial, "noexist|No existe el equipo con serial " + p_str_serial, 0).ToString();

            DataTable dtt_equipo = equ_equipo.f_dttequ_equipos("id = " + int_id, "", "", m_str_eid);
            if (dtt_equipo.Rows.Count == 0)
                return a_miscelanea.f_job_armarRespuesta(p_str_serial, "noexist|No existe el equipo con serial " + p_str_serial, 0).ToString();
            DataRow dtr_equipo = dtt_equipo.Rows[0];
            // These columns are reported under a prefixed resource name. For example,
            // fechaCreacion becomes {"recurso": "metadata_fechaCreacion", "valor": ...}. Every
            // other column uses its own name as the resource.
            string[] str_metadatos = { "uid", "eid", "fechaModificacion", "fechaCreacion", "active" };

            // The id is added first as a string, so the column loop skips it and does not add it a
            // second time.
            var job_equipo = new JObject { { "id", dtr_equipo["id"].ToString() } };
            foreach (DataColumn dtc_columna in dtt_equipo.Columns)
            {
                string str_columna = dtc_columna.ColumnName;
                object obj_valor = dtr_equipo[dtc_columna];
                if (str_columna == "id") continue;
                // Columns starting with "id_" are treated as foreign keys. When conForeignIds is
                // true they are emitted as plain nullable ints (id_tercero 12 becomes
                // "id_tercero": 12). Otherwise they are left out entirely.
                if (str_columna.StartsWith("id_"))
                {
                    if (conForeignIds) job_equipo.Add(str_columna, obj_valor == DBNull.Value ? null : (int?)Convert.ToInt32(obj_valor));
                    continue;
                }
                job_equipo.Add(str_columna, new JObject
                {
                    { "recurso", str_metadatos.Contains(str_columna) ? "metadata_" + str_columna : str_columna },
                    { "valor", obj_valor == DBNull.Value ? null : obj_valor.ToString() }
                });
            }
            var equipo = new equ_equipo(int_id, m_int_idUsuario);
            // The model row is found through the record's catalog id. If no row is found,
            // manejaHorometro is null rather than false.
            DataTable dtt_modelo = new ConsultaBD().f_dtt_datosXtabla("cat_catalogo_equipo", "id = " + equipo.a_int_id_catalogo_equipo, "manejaHorometro", m_str_eid);
            job_equipo.Add("manejaHorometro", dtt_modelo.Rows.Count == 0 ? null : (bool?)Convert.ToBoolean(dtt_modelo.Rows[0]["manejaHorometro"]));
            job_equipo.Add("imagen", new Archivo(m_int_idUsuario, m_str_eid, m_str_uid).f_str_base64ArchivoPrincipal("equ_equipo", int_id));
            job_equipo.Add("equ_equipoAtributo", JArray.FromObject(equipo.f_dtt_equipoAtributos(m_str_eid)));
            return new JObject { { "equ_equipo", job_equipo } }.ToString();
        }

        /// <summary>
        /// The attributes (fields) the equipment model defines, in order, as {campos: [...]}; each
        /// pair of the query string narrows them to the rows whose column holds the value.
        /// </summary>
        public string f_str_consultarCampos(string p_idCatalogoEquipo, List<KeyValuePair<string, string>> p_lst_filtrosDinamicos)
        {
            // A model that is not an integer, such as "abc", returns a schema error before any
            // query runs. Only the parsed int is concatenated into the filter.
            if (!int.TryParse(p_idCatalogoEquipo, out int int_idCatalogo))
                return a_miscelanea.f_job_armarRespuesta(null, "schema|Es obligatorio el modelo (debe ser un valor tipo int)", 0).ToString();

            // The dynamic filter starts with " and ", so it extends the model condition. Keys are
            // checked against the columns of v_cat_catalogo_equipo_atributo. Rows are ordered by
            // section, then order, then attribute id.
            DataTable dtt_campos = cat_catalogo_equipo_atributo.f_dttcat_catalogo_equipo_atributos(
                "id_catalogo_equipo = " + int_idCatalogo + f_str_filtroDinamico("v_cat_catalogo_equipo_atributo", p_lst_filtrosDinamicos),
                "ordenSeccion, orden, id_atributo", "", m_str_eid);
            return new JObject { { "campos", JArray.FromObject(dtt_campos) } }.ToString();
        }

        /// <summary>The attributes of the equipment's model with their options and last value.</summary>
        public string f_obtenerChecklistXEquipo(int p_int_idEquipo)
        {
            DataTable dtt_atributos = equ_equipoAtributo.f_dtt_obtenerAtributosXEquipo(p_int_idEquipo, m_str_eid, m_int_idUsuario);
            var jar_atributos = new JArray();
            foreach (DataRow dtr_atributo in dtt_atributos.Rows)
            {
                JObject job_atributo = a_miscelanea.f_job_dataRowToJObject(dtr_atributo);
                // Option ids and texts are comma lists paired by position. For example,
                // IDsOpciones "4,7" with textosOpciones "Sí,No" gives [{id:4, opcion:"Sí"}, {id:7,
                // opcion:"No"}]. An id with no text at its position gets "".
                string[] str_ids = dtr_atributo["IDsOpciones"].ToString().Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                string[] str_textos = dtr_atributo["textosOpciones"].ToString().Split(',');
                var jar_opciones = new JArray();
                for (int i = 0; i < str_ids.Length; i++)
                    jar_opciones.Add(new JObject { { "id", int.Parse(str_ids[i]) }, { "opcion", i < str_textos.Length ? str_textos[i] : "" } });
                job_atributo["opciones"] = jar_opciones;
                jar_atributos.Add(job_atributo);
            }
            return jar_atributos.ToString();
        }

        /// <summary>The active equipment the user may see: a client's user only its third party's.</summary>
        public string f_str_listarEquipos(int id_usuario)
        {
            // A positive third-party id limits the list to that third party's equipment. Zero or
            // less adds no restriction. Results are sorted by the equipment name.
            int int_idTercero = samm_logica.Seguridad.f_int_terceroClienteAutenticado(id_usuario, m_str_eid);
            DataTable dtt_equipos = equ_equipo.f_dttequ_equipos("active = 1" + (int_idTercero > 0 ? " and id_tercero = " + int_idTercero : ""), "equipo",
                "id, equipo, equipo_codigo, equipo_serial, ubicacion, id_tercero, id_sucursal", m_str_eid);
            return Newtonsoft.Json.JsonConvert.SerializeObject(dtt_equipos);
        }

        /// <summary>The variables of the equipment's model with their last reading (JSON text).</summary>
        public string f_str_configuracionVariables(int t_idEquipo)
        {
            return equ_equipo.f_str_variablesXEquipo(t_idEquipo, m_str_eid);
        }

        #endregion

        #region Atributos del equipo

        /// <summary>
        /// A reading of a variable: a new value of the attribute on the equipment, dated now, kept
        /// beside the earlier readings.
        /// </summary>
        public JObject f_job_registrarVariable(string p_str_request)
        {
            JObject job_variable = JObject.Parse(p_str_request);
            // Both ids must be JSON integers. A string such as "5" fails this check and nothing is
            // assigned or saved.
            string str_error = f_str_validarAtributo(job_variable);
            if (str_error != "") return a_miscelanea.f_job_armarRespuesta(null, str_error, 0);

            var equ_valor = new equ_equipoAtributo(m_int_idUsuario);
            str_error = f_str_asignar(job_variable, equ_valor);
            if (str_error != "") return a_miscelanea.f_job_armarRespuesta(null, str_error, 0);
            // The date is set after the field assignment, so any date sent in the request is
            // overwritten with the current time.
            equ_valor.a_dat_fecha_ff = DateTime.Now;
            str_error = equ_valor.f_strInsertar(m_str_uid, m_str_eid);
            return a_miscelanea.f_job_armarRespuesta(null, str_error == "" ? "ok|" + equ_valor.a_str_equipoAtributo : str_error, equ_valor.a_int_id);
        }

        /// <summary>
        /// A characteristic: the value of the attribute on the equipment, which replaces the value
        /// it had (or is added when it had none).
        /// </summary>
        public JObject f_job_guardarCaracteristica(string p_str_request)
        {
            JObject job_caracteristica = JObject.Parse(p_str_request);
            string str_error = f_str_validarAtributo(job_caracteristica);
            if (str_error != "") return a_miscelanea.f_job_armarRespuesta(null, str_error, 0);

            // Only the newest active row (id desc) for the equipment and attribute pair is reused.
            // Both ids were validated as JSON integers, so the filter holds only numbers.
            DataTable dtt_actual = equ_equipoAtributo.f_dttequ_equipoAtributos(
                "id_equipo = " + (int)job_caracteristica["id_equipo"] + " and id_atributo = " + (int)job_caracteristica["id_atributo"] + " and active = 1",
                "id desc", "id", m_str_eid);
            var equ_valor = dtt_actual.Rows.Count > 0
                ? new equ_equipoAtributo(Convert.ToInt32(dtt_actual.Rows[0]["id"]), m_int_idUsuario)
                : new equ_equipoAtributo(m_int_idUsuario);
            str_error = f_str_asignar(job_caracteristica, equ_valor);
            if (str_error != "") return a_miscelanea.f_job_armarRespuesta(null, str_error, 0);
            equ_valor.a_dat_fecha_ff = DateTime.Now;
            // An id above 0 means an existing row was loaded and is updated; otherwise a new row
            // is inserted.
            str_error = equ_valor.a_int_id > 0 ? equ_valor.f_strActualizar() : equ_valor.f_strInsertar(m_str_uid, m_str_eid);
            return a_miscelanea.f_job_armarRespuesta(null, str_error == "" ? "ok|" + equ_valor.a_str_equipoAtributo : str_error, equ_valor.a_int_id);
        }

        #endregion

        #region Eventos

        /// <summary>
        /// Registers each event of the array dis_evento (Inicio/Fin give its start and length) for
        /// the user; an hour-meter reading (horometro) becomes the equipment's current reading at
        /// the end of the event. One envelope per event.
        /// </summary>
        public string f_str_registrarEvento(string p_str_request)
        {
            JObject job_request = JObject.Parse(p_str_request);
            var jar_respuesta = new JArray();
            // A missing or non-array dis_evento returns a single schema envelope instead of one
            // per event.
            if (!(job_request["dis_evento"] is JArray jar_eventos))
            {
                jar_respuesta.Add(a_miscelanea.f_job_armarRespuesta(null, "schema|El campo dis_evento es obligatorio", 0));
                return jar_respuesta.ToString();
            }
            foreach (JObject job_evento in jar_eventos)
            {
                string str_codigo = job_evento["evento_codigo"]?.ToString();
                // An id_equipo that is not a JSON integer counts as 0. The equipment must also
                // load with a nonzero id, otherwise the event is reported as noexist and nothing
                // is saved.
                int int_idEquipo = job_evento["id_equipo"]?.Type == JTokenType.Integer ? (int)job_evento["id_equipo"] : 0;
                if (int_idEquipo == 0 || new equ_equipo(int_idEquipo, m_int_idUsuario).a_int_id == 0)
                {
                    jar_respuesta.Add(a_miscelanea.f_job_armarRespuesta(str_codigo, "noexist|No existe el equipo " + job_evento["id_equipo"], 0));
                    continue;
                }
                var dis_evento = new dis_evento(m_int_idUsuario);
                string str_error = f_str_asignar(job_evento, dis_evento);
                // Inicio defaults to now and Fin defaults to Inicio, so an event sent without
                // either has zero duration.
                DateTime dat_inicio = job_evento["Inicio"]?.ToObject<DateTime?>() ?? DateTime.Now;
                DateTime dat_fin = job_evento["Fin"]?.ToObject<DateTime?>() ?? dat_inicio;
                // Assignment errors take precedence. The order check only runs when the fields
                // mapped cleanly.
                if (str_error == "" && dat_fin < dat_inicio) str_error = "schema|El fin del evento es anterior a su inicio";
                if (str_error == "")
                {
                    dis_evento.a_dat_fechaHoraInicio_ff = dat_inicio;
                    // The duration is stored as an offset from 1900-01-01. For example, Inicio
                    // 08:00 and Fin 10:30 give 1900-01-01 02:30, and a span of 26 hours gives
                    // 1900-01-02 02:00.
                    dis_evento.a_dat_duracion_hh = new DateTime(1900, 1, 1) + (dat_fin - dat_inicio);
                    dis_evento.a_int_id_usuario = m_int_idUsuario;
                    str_error = dis_evento.f_strInsertar(m_str_uid, m_str_eid);
                }
                // Only numeric JSON values count as an hour-meter reading. Absent, string or
                // non-positive values leave the equipment unchanged.
                double dbl_horometro = job_evento["horometro"]?.Type == JTokenType.Integer || job_evento["horometro"]?.Type == JTokenType.Float ? (double)job_evento["horometro"] : 0;
                if (str_error == "" && dbl_horometro > 0)
                {
                    // This runs only after the event was inserted. If the equipment update fails,
                    // its message replaces the ok, but the event stays saved and the envelope
                    // still carries the event's id.
                    var equ_equipo = new equ_equipo(int_idEquipo, m_int_idUsuario);
                    equ_equipo.a_dbl_horometroActual = dbl_horometro;
                    equ_equipo.a_dat_ultimaLectura_fh = dat_fin;
                    str_error = equ_equipo.f_strActualizar();
                }
                jar_respuesta.Add(a_miscelanea.f_job_armarRespuesta(str_codigo, str_error == "" ? "ok|" + dis_evento.a_str_evento : str_error, dis_evento.a_int_id));
            }
            return jar_respuesta.ToString();
        }

        /// <summary>The events whose columns hold the values of the query string, as {dis_evento: [...]}.</summary>
        public string f_str_consultarEventoCampos(List<KeyValuePair<string, string>> t_lst_filtrosDinamicos)
        {
            string str_filtro = f_str_filtroDinamico("dis_evento", t_lst_filtrosDinamicos);
            // The filter is built with a leading " and ", so that prefix is cut off here. When no
            // key matches a column, an empty filter is passed.
            DataTable dtt_eventos = dis_evento.f_dttdis_eventos(str_filtro == "" ? "" : str_filtro.Substring(" and ".Length), "id", "", m_str_eid);
            return new JObject { { "dis_evento", JArray.FromObject(dtt_eventos) } }.ToString();
        }

        #endregion

        #region Privados

        private int f_int_idEquipo(string p_str_serial)
        {
            // A blank or whitespace serial returns 0 without querying the database.
            return string.IsNullOrWhiteSpace(p_str_serial) ? 0 : new ConsultaBD().f_int_buscarValor(c_str_serial, p_str_serial, "equ_equipo");
        }

        /// <summary>Runs the action on each record of the array equ_equipo that carries a serial.</summary>
        private string f_str_procesarEquipos(string p_str_request, Func<JObject, string, Tuple<string, int>> p_fun_accion)
        {
            JObject job_request = JObject.Parse(p_str_request);
            var jar_respuesta = new JArray();
            if (!(job_request["equ_equipo"] is JArray jar_equipos))
            {
                jar_respuesta.Add(a_miscelanea.f_job_armarRespuesta(null, "schema|El campo equ_equipo es obligatorio", 0));
                return jar_respuesta.ToString();
            }
            foreach (JObject job_equipo in jar_equipos)
            {
                string str_serial = job_equipo[c_str_serial]?.ToString();
                // A blank serial produces a schema error with id 0, and the action is never run
                // for that element.
                Tuple<string, int> tup_resultado = string.IsNullOrWhiteSpace(str_serial)
                    ? Tuple.Create("schema|El campo " + c_str_serial + " es obligatorio", 0)
                    : p_fun_accion(job_equipo, str_serial);
                jar_respuesta.Add(a_miscelanea.f_job_armarRespuesta(str_serial, tup_resultado.Item1, tup_resultado.Item2));
            }
            return jar_respuesta.ToString();
        }

        private static string f_str_validarAtributo(JObject p_job_valor)
        {
            // The fields are checked in order, so when both are invalid the error names id_equipo.
            foreach (string str_campo in new[] { "id_equipo", "id_atributo" })
                if (p_job_valor[str_campo]?.Type != JTokenType.Integer)
                    return "schema|El campo " + str_campo + " es obligatorio";
            return "";
        }

        /// <summary>
        /// Only FormatException is caught, and its message becomes the returned error text. Any
        /// other exception propagates to the caller.
        /// </summary>
        private static string f_str_asignar(JObject p_job_registro, object p_obj_registro)
        {
            try
            {
                MapeoJson.s_asignarCampos(p_job_registro, p_obj_registro);
                return "";
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
        }

        /// <summary>
        /// " and [columna] = 'valor'" for each pair whose key is a column of the table (others are
        /// left out); the values are escaped.
        /// </summary>
        private static string f_str_filtroDinamico(string p_str_tabla, List<KeyValuePair<string, string>> p_lst_filtros)
        {
            // Keys are matched to the table's columns case-insensitively, but the column's own
            // spelling is used in the brackets. For example, ("ESTADO", "A") on a table with
            // column estado gives " and [estado] = 'A'" when the value needs no escaping. A null
            // list is treated as empty.
            var lst_columnas = columnas.f_dtt_columnas(p_str_tabla).AsEnumerable().Select(r => r["columna"].ToString()).ToList();
            string str_filtro = "";
            foreach (var kvp_filtro in p_lst_filtros ?? new List<KeyValuePair<string, string>>())
            {
                string str_columna = lst_columnas.FirstOrDefault(c => c.Equals(kvp_filtro.Key, StringComparison.OrdinalIgnoreCase));
                if (str_columna != null)
                    str_filtro += " and [" + str_columna + "] = '" + MiscelaneaBD.f_str_AsegurarSQL(kvp_filtro.Value, false) + "'";
            }
            return str_filtro;
        }

        #endregion
    }
}
