/*
 * Runs the contract and preventive-visit routes and the monthly-order route end to end, then
 * checks what they wrote in the contract and document tables. The static constructor seeds, with
 * SQL, the shared user, the request and work-order types with their subtypes and states, and one
 * state move. Each test builds its contract, contract equipment, visits and catalogue lines with
 * ContratoEquipo, Visita and direct inserts, then calls a route. The local Llamar posts as
 * s_usuario; the monthly route is a GET and goes through Ayudas.Llamar directly. Two tests change
 * data other tests see, the visit of an invalid contract and a gen_config flag, and undo it in a
 * finally block.
 */
using System;
using System.Configuration;
using System.Net.Http;
using Newtonsoft.Json.Linq;
using Xunit;
using static SAMMAPI.Tests.Ayudas;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// Contracts and preventive visits through the API's pipeline (api/cnt) and the monthly
    /// work orders (api/cli/fenrofen). Each run makes its own user, document types, subtypes,
    /// states and contracts with SQL; the visits made through api/cnt fall in later years than the
    /// month the monthly orders work on.
    /// </summary>
    public class ContratosTests
    {
        /// <summary>
        /// Six hex characters of a new GUID, shared by every code, prefix and user name of this
        /// run.
        /// </summary>
        private static readonly string s_sufijo = Guid.NewGuid().ToString("N").Substring(0, 6);
        private static readonly string s_usuario = "cnt_" + s_sufijo;
        /// <summary>
        /// Ids kept from the static constructor: the request and OT subtypes, and the OT states NUE
        /// and APR.
        /// </summary>
        private static readonly int s_int_subSol, s_int_subOt, s_int_nueOt, s_int_aprOt;

        static ContratosTests()
        {
            // The user's uid comes from the licencia app setting, and the password is stored as a
            // SHA2-256 hash of 'clave'. Access is on and no password change is required, and @p1
            // fills both usuario and nombre.
            Sql("INSERT INTO seg_usuario (uid, eid, usuario, clave, nombre, accesoActivo, cambiarClave) VALUES (@p0, '01', @p1, SHA2('clave', 256), @p1, 1, 0)",
                ConfigurationManager.AppSettings["licencia"], s_usuario);
            int t_int_tipoSol = Sql("INSERT INTO doc_tipoDocumento (eid, tipoDocumento, tipoDocumento_codigo) VALUES ('01', 'Solicitud', @p0); SELECT LAST_INSERT_ID()", "CS" + s_sufijo);
            int t_int_tipoOt = Sql("INSERT INTO doc_tipoDocumento (eid, tipoDocumento, tipoDocumento_codigo) VALUES ('01', 'OT', @p0); SELECT LAST_INSERT_ID()", "CO" + s_sufijo);
            // @p0 fills both the subtype code and its prefix, so this subtype's document numbers
            // start with "S" plus the suffix.
            s_int_subSol = Sql("INSERT INTO doc_subtipoDocumento (eid, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento) VALUES ('01', 'SOL', @p0, @p0, @p1); SELECT LAST_INSERT_ID()", "S" + s_sufijo, t_int_tipoSol);
            s_int_subOt = Sql("INSERT INTO doc_subtipoDocumento (eid, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento) VALUES ('01', 'OT', @p0, @p0, @p1); SELECT LAST_INSERT_ID()", "O" + s_sufijo, t_int_tipoOt);
            // The request type needs its own NUE state, but no test uses its id, so it is not
            // kept.
            Sql("INSERT INTO doc_estadoTipoDocumento (eid, estadoTipoDocumento, estadoTipoDocumento_codigo, id_tipoDocumento) VALUES ('01', 'NUE', 'NUE', @p0)", t_int_tipoSol);
            s_int_nueOt = Sql("INSERT INTO doc_estadoTipoDocumento (eid, estadoTipoDocumento, estadoTipoDocumento_codigo, id_tipoDocumento) VALUES ('01', 'NUE', 'NUE', @p0); SELECT LAST_INSERT_ID()", t_int_tipoOt);
            s_int_aprOt = Sql("INSERT INTO doc_estadoTipoDocumento (eid, estadoTipoDocumento, estadoTipoDocumento_codigo, id_tipoDocumento) VALUES ('01', 'APR', 'APR', @p0); SELECT LAST_INSERT_ID()", t_int_tipoOt);
            // A new order is confirmed in its state "NUE" (the move the contract's state change makes).
            Sql("INSERT INTO doc_estadoTipoDocumento_subtipoDocumento (eid, id_estadoTipoDocumento, id_subtipoDocumento, id_estadoTipoDocumento_destino) VALUES ('01', @p0, @p1, @p0)", s_int_nueOt, s_int_subOt);
        }

        [Fact]
        public void Guardar_contrato_y_proyectar_sus_visitas()
        {
            // The second contract has no numero and must be rejected on its own with 400.
            JArray t_jar = (JArray)Llamar("api/cnt/contrato", "{\"cnt_contrato\":[{\"numero\":\"N" + s_sufijo + "\",\"contrato\":\"Compresores\",\"id_subtipoDocumento\":" + s_int_subOt + "},{\"contrato\":\"sin numero\"}]}");
            int t_int_contrato = (int)t_jar[0]["id"];
            // Sending the same numero again must update the first contract, keeping its id and
            // replacing its name.
            JArray t_jar_otra = (JArray)Llamar("api/cnt/contrato", "{\"cnt_contrato\":[{\"numero\":\"N" + s_sufijo + "\",\"contrato\":\"Compresores de planta\"}]}");
            // The contract's equipment is inserted with SQL against the id the API returned.
            int t_int_equipo = Sql("INSERT INTO cnt_contratoEquipo (eid, contratoEquipo, id_equipo, id_contrato) VALUES ('01', 'Compresor', 40, @p0); SELECT LAST_INSERT_ID()", t_int_contrato);

            // Two projections for the same equipment: one every 10 days, and one with cadaNDias 0,
            // which the log must show as rejected.
            JToken t_jtk = Llamar("api/cnt/proyectarVisitasPeriodicas", new JArray(
                new JObject { { "id_contratoEquipo", t_int_equipo }, { "visitaFija", "Preventivo" }, { "fechaInicio", "2031-01-01" }, { "fechaFin", "2031-01-31" }, { "cadaNDias", 10 } },
                new JObject { { "id_contratoEquipo", t_int_equipo }, { "visitaFija", "Preventivo" }, { "fechaInicio", "2031-01-01" }, { "fechaFin", "2031-01-31" }, { "cadaNDias", 0 } }).ToString());

            Assert.Equal("Compresores", (string)t_jar[0]["descripcion"]);
            Assert.Equal(400, (int)t_jar[1]["respuesta"]);
            Assert.Equal(t_int_contrato, (int)t_jar_otra[0]["id"]);
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM cnt_contrato WHERE numero = @p0 AND contrato = 'Compresores de planta'", "N" + s_sufijo));
            // The log has one entry per projection in order: the first starts "ok|4 visitas", the
            // second "schema|".
            Assert.StartsWith("ok|4 visitas", (string)t_jtk["log"][0]);
            Assert.StartsWith("schema|", (string)t_jtk["log"][1]);
            // Starting at January 1 and stepping 10 days up to the end date, the visits fall on
            // the 1st, 11th, 21st and 31st; the 31st is included because it equals fechaFin.
            Assert.Equal("2031-01-01,2031-01-11,2031-01-21,2031-01-31", Texto("SELECT GROUP_CONCAT(DATE(fecha_ff) ORDER BY fecha_ff) FROM cnt_visitaFija WHERE id_contratoEquipo = @p0", t_int_equipo));
        }

        [Fact]
        public void OT_unificada_de_visitas_su_detalle_su_solicitud_y_su_estado()
        {
            int t_int_equipo = ContratoEquipo(s_int_subOt);
            // The dates fall in 2032, away from the month the monthly-order route works on.
            int t_int_v1 = Visita(t_int_equipo, "2032-02-01"), t_int_v2 = Visita(t_int_equipo, "2032-02-15");
            // Catalogue lines for the two visits: 2 × 15 = 30 on the first and 1 × 40 = 40 on the
            // second, which add up to the 70 checked below.
            Sql("INSERT INTO cnt_visitaFija_catalogo (eid, visitaFija_catalogo, cantidad, precio, id_visitaFija, id_catalogo) VALUES ('01', 'Filtro', 2, 15, @p0, 31), ('01', 'Aceite', 1, 40, @p1, 32)", t_int_v1, t_int_v2);
            string t_str_visitas = "[" + t_int_v1 + "," + t_int_v2 + "]";

            // With unificar true, both visits go into one order, and the answer holds one entry
            // per visit.
            JToken t_jtk = Llamar("api/cnt/ot/visita", "{\"unificar\":true,\"visitas\":" + t_str_visitas + ",\"allVisitas\":" + t_str_visitas + "}");
            int t_int_ot = (int)t_jtk["ots"][0]["id"];
            // Fills the order's detail from the visits' catalogue lines.
            JToken t_jtk_detalle = Llamar("api/cnt/postCrearOt", "{\"visitas\":" + t_str_visitas + ",\"ots\":[" + t_int_ot + "]}");
            // Creates the request document for the order, using the contract's request subtype.
            JToken t_jtk_sol = Llamar("api/cnt/otXSol", "[" + t_int_ot + "]");
            JToken t_jtk_estado = Llamar("api/cnt/cambiarEstado", "{\"id_doc\":" + t_int_ot + "}");

            Assert.Equal(200, (int)t_jtk["ots"][0]["respuesta"]);
            // The second visit answers 201 with the same id, meaning it joined the order made for
            // the first.
            Assert.Equal(201, (int)t_jtk["ots"][1]["respuesta"]);
            Assert.Equal(t_int_ot, (int)t_jtk["ots"][1]["id"]);
            Assert.Equal(2, Sql("SELECT COUNT(*) FROM cnt_visitaFija WHERE id_documento_ot = @p0", t_int_ot));
            Assert.Equal(200, (int)t_jtk_detalle["respuesta"]);
            Assert.Equal(70, Sql("SELECT totalPlaneado FROM doc_documento WHERE id = @p0", t_int_ot));
            // The order's reason joins each visit's name, 'Preventivo', with ", ".
            Assert.Equal("Preventivo, Preventivo", Texto("SELECT motivoServicio FROM doc_documento_ot WHERE id = @p0", t_int_ot));
            Assert.Equal(200, (int)t_jtk_sol["respuesta"]);
            // The request is linked through the order's id_documento and has the request subtype
            // of this run.
            Assert.Equal(s_int_subSol, Sql("SELECT s.id_subtipoDocumento FROM doc_documento o JOIN doc_documento s ON s.id = o.id_documento WHERE o.id = @p0", t_int_ot));
            Assert.Equal("", (string)t_jtk_estado["descripcion"]);
            // Two history rows in NUE are expected once the state change has gone through the NUE
            // to NUE move set up in the static constructor.
            Assert.Equal(2, Sql("SELECT COUNT(*) FROM doc_documento_estadoTipoDocumento WHERE id_documento = @p0 AND id_estadoTipoDocumento = @p1", t_int_ot, s_int_nueOt));
        }

        [Fact]
        public void OT_unificada_deja_su_OT_a_una_visita_seleccionada_que_ya_la_tenia()
        {
            int t_int_equipo = ContratoEquipo(s_int_subOt);
            int t_int_v1 = Visita(t_int_equipo, "2032-04-01"), t_int_v2 = Visita(t_int_equipo, "2032-04-15");
            // With unificar false, the second visit first gets an order of its own.
            int t_int_otV2 = (int)Llamar("api/cnt/ot/visita", "{\"unificar\":false,\"visitas\":[" + t_int_v2 + "],\"allVisitas\":[]}")["ots"][0]["id"];

            // A unified request that selects only the first visit, while allVisitas names both.
            JToken t_jtk = Llamar("api/cnt/ot/visita", "{\"unificar\":true,\"visitas\":[" + t_int_v1 + "],\"allVisitas\":[" + t_int_v1 + "," + t_int_v2 + "]}");

            Assert.Equal(200, (int)t_jtk["ots"][0]["respuesta"]);
            // The second visit must still point at the order it already had.
            Assert.Equal(t_int_otV2, Sql("SELECT id_documento_ot FROM cnt_visitaFija WHERE id = @p0", t_int_v2));
        }

        [Fact]
        public void OTs_mensuales_una_por_contrato_y_equipo_con_las_visitas_del_mes()
        {
            int t_int_equipo = ContratoEquipo(s_int_subOt);
            // The first day of the current month, because the monthly route works on that month.
            DateTime t_dat_mes = new DateTime(DateTime.Now.Year, DateTime.Now.Month, 1);
            // One visit on the 1st and one 20 days later, so both stay inside the month.
            int t_int_v1 = Visita(t_int_equipo, t_dat_mes.ToString("yyyy-MM-dd")), t_int_v2 = Visita(t_int_equipo, t_dat_mes.AddDays(20).ToString("yyyy-MM-dd"));
            // This visit falls on the first day of next month and must not be picked up.
            int t_int_fuera = Visita(t_int_equipo, t_dat_mes.AddMonths(1).ToString("yyyy-MM-dd"));
            // Only the first visit has a line, 2 × 15 = 30, which becomes the order's planned
            // total.
            Sql("INSERT INTO cnt_visitaFija_catalogo (eid, visitaFija_catalogo, cantidad, precio, id_visitaFija, id_catalogo) VALUES ('01', 'Filtro', 2, 15, @p0, 31)", t_int_v1);

            // The monthly route is a GET, so it bypasses the local Llamar, which always posts.
            JToken t_jtk = Ayudas.Llamar(HttpMethod.Get, "api/cli/fenrofen/otsMensuales", s_usuario);

            int t_int_ot = Sql("SELECT id_documento_ot FROM cnt_visitaFija WHERE id = @p0", t_int_v1);
            Assert.Equal("Creación exitosa", (string)t_jtk["descripcion"]);
            Assert.NotEqual(0, t_int_ot);
            Assert.Equal(t_int_ot, Sql("SELECT id_documento_ot FROM cnt_visitaFija WHERE id = @p0", t_int_v2));
            // The next month's visit keeps id_documento_ot 0, meaning it has no order.
            Assert.Equal(0, Sql("SELECT id_documento_ot FROM cnt_visitaFija WHERE id = @p0", t_int_fuera));
            Assert.Equal(s_int_subOt, Sql("SELECT id_subtipoDocumento FROM doc_documento WHERE id = @p0", t_int_ot));
            Assert.Equal(30, Sql("SELECT totalPlaneado FROM doc_documento WHERE id = @p0", t_int_ot));
        }

        [Fact]
        public void OTs_mensuales_de_un_subtipo_sin_movimiento_a_su_estado_inicial_dos_veces_la_visita_tiene_su_OT_y_no_se_crea_otra()
        {
            // A second OT subtype of the same type. No state move is inserted for it, unlike
            // s_int_subOt.
            int t_int_sub = Sql("INSERT INTO doc_subtipoDocumento (eid, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento) SELECT '01', 'OT', @p0, @p0, id_tipoDocumento FROM doc_subtipoDocumento WHERE id = @p1; SELECT LAST_INSERT_ID()", "M" + s_sufijo, s_int_subOt);
            // The "yyyy-MM-01" format writes day 01 literally, so the visit falls on the first day
            // of the current month.
            int t_int_visita = Visita(ContratoEquipo(t_int_sub), DateTime.Now.ToString("yyyy-MM-01"));

            Ayudas.Llamar(HttpMethod.Get, "api/cli/fenrofen/otsMensuales", s_usuario);
            // The second run must find the visit already has an order and create nothing more.
            Ayudas.Llamar(HttpMethod.Get, "api/cli/fenrofen/otsMensuales", s_usuario);

            Assert.NotEqual(0, Sql("SELECT id_documento_ot FROM cnt_visitaFija WHERE id = @p0", t_int_visita));
            // Only one document of the new subtype exists after the two runs.
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM doc_documento WHERE id_subtipoDocumento = @p0", t_int_sub));
        }

        [Fact]
        public void OTs_mensuales_con_un_contrato_no_valido_antes_de_uno_bueno_crea_la_OT_del_bueno_y_responde_el_fallo()
        {
            // The contract with OT subtype 0 is invalid and is created before the valid one.
            int t_int_mala = Visita(ContratoEquipo(0), DateTime.Now.ToString("yyyy-MM-01"));
            int t_int_buena = Visita(ContratoEquipo(s_int_subOt), DateTime.Now.ToString("yyyy-MM-01"));
            JToken t_jtk;
            try
            {
                // The call runs inside try so the invalid visit is deleted even if the call
                // throws.
                t_jtk = Ayudas.Llamar(HttpMethod.Get, "api/cli/fenrofen/otsMensuales", s_usuario);
            }
            finally
            {
                // Left in the month, the invalid contract's visit would fail every later run of the route.
                Sql("DELETE FROM cnt_visitaFija WHERE id = @p0", t_int_mala);
            }

            // The valid contract's visit still gets its order despite the earlier failure.
            Assert.NotEqual(0, Sql("SELECT id_documento_ot FROM cnt_visitaFija WHERE id = @p0", t_int_buena));
            // The answer's descripcion carries the invalid contract's failure.
            Assert.Contains("Contrato no valido", (string)t_jtk["descripcion"]);
        }

        [Fact]
        public void Una_visita_de_un_contrato_sin_subtipo_de_OT_no_crea_OT_y_nombra_el_contrato()
        {
            // The year 2033 keeps this visit out of any monthly run.
            int t_int_visita = Visita(ContratoEquipo(0), "2033-03-01");

            JToken t_jtk = Llamar("api/cnt/ot/visita", "{\"unificar\":false,\"visitas\":[" + t_int_visita + "],\"allVisitas\":[]}");

            // ContratoEquipo names every contract "Contrato " plus the suffix, which is the name
            // the message must carry.
            Assert.StartsWith("No es valido crear la OT para el contrato Contrato " + s_sufijo, (string)t_jtk["ots"][0]["descripcion"]);
            Assert.Equal(0, Sql("SELECT id_documento_ot FROM cnt_visitaFija WHERE id = @p0", t_int_visita));
        }

        [Fact]
        public void El_cambio_de_una_OT_a_su_mismo_estado_sin_ese_movimiento_en_su_subtipo_no_se_rechaza()
        {
            // The order is inserted directly in APR. The subtype has a move only from NUE, so
            // nothing moves APR to APR.
            int t_int_ot = Sql("INSERT INTO doc_documento (eid, prefijo, documento_numero, id_subtipoDocumento, id_estadoTipoDocumento) VALUES ('01', 'X', 1, @p0, @p1); SELECT LAST_INSERT_ID()", s_int_subOt, s_int_aprOt);

            JToken t_jtk = Llamar("api/cnt/cambiarEstado", "{\"id_doc\":" + t_int_ot + "}");

            // An empty descripcion means the state change was not rejected.
            Assert.Equal("", (string)t_jtk["descripcion"]);
            // Exactly one APR history row is expected for this order.
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM doc_documento_estadoTipoDocumento WHERE id_documento = @p0 AND id_estadoTipoDocumento = @p1", t_int_ot, s_int_aprOt));
        }

        [Fact]
        public void Con_planearOTpreventivaConSP_la_OT_toma_los_items_de_sus_visitas_por_el_procedimiento()
        {
            int t_int_visita = Visita(ContratoEquipo(s_int_subOt), "2034-04-01");
            // A line of 3 × 10 = 30, so the order's planned total must become 30.
            Sql("INSERT INTO cnt_visitaFija_catalogo (eid, visitaFija_catalogo, cantidad, precio, id_visitaFija, id_catalogo) VALUES ('01', 'Correa', 3, 10, @p0, 33)", t_int_visita);
            // The order is created with the flag still off; only the detail step runs with it on.
            int t_int_ot = (int)Llamar("api/cnt/ot/visita", "{\"unificar\":false,\"visitas\":[" + t_int_visita + "],\"allVisitas\":[]}")["ots"][0]["id"];
            // gen_config is shared by the whole run, so the flag is switched on only around the
            // one call that needs it.
            Sql("UPDATE gen_config SET valor = '1' WHERE config = 'planearOTpreventivaConSP' AND modulo = 'cnt' AND eid = '01'");
            try
            {
                // The visits are not sent: with the parameter on, the order's own visits are read.
                Llamar("api/cnt/postCrearOt", "{\"visitas\":[],\"ots\":[" + t_int_ot + "]}");
            }
            finally
            {
                // Turns the flag back off even if the call throws, so later tests of the run see
                // it off.
                Sql("UPDATE gen_config SET valor = '0' WHERE config = 'planearOTpreventivaConSP' AND modulo = 'cnt' AND eid = '01'");
            }

            // The order gets one line named 'Correa' with planned total 30.
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM doc_itemDocumento WHERE id_documento = @p0 AND itemDocumento = 'Correa' AND totalPlaneado = 30", t_int_ot));
            Assert.Equal(30, Sql("SELECT totalPlaneado FROM doc_documento WHERE id = @p0", t_int_ot));
        }

        // ---------------------------------------------------------------------------------------

        /// <summary>A new contract (OT subtype given, request subtype of this run) with one equipment; the equipment's id.</summary>
        private static int ContratoEquipo(int p_int_subtipoOt)
        {
            // Contract with third party 9, the given OT subtype and this run's request subtype.
            // @p0 fills both the name and the number, "Contrato " plus the suffix.
            int t_int_contrato = Sql("INSERT INTO cnt_contrato (eid, contrato, numero, id_tercero, id_subtipoDocumento, id_subtipoDocumento_solicitud) VALUES ('01', @p0, @p0, 9, @p1, @p2); SELECT LAST_INSERT_ID()",
                "Contrato " + s_sufijo, p_int_subtipoOt, s_int_subSol);
            // Equipment 41 is attached to the new contract; the method returns this
            // contract-equipment id, which Visita takes.
            return Sql("INSERT INTO cnt_contratoEquipo (eid, contratoEquipo, id_equipo, id_contrato) VALUES ('01', 'Equipo', 41, @p0); SELECT LAST_INSERT_ID()", t_int_contrato);
        }

        private static int Visita(int p_int_contratoEquipo, string p_str_fecha)
        {
            // Each visit is named 'Preventivo', the text the order's reason joins. Its date is
            // given as "yyyy-MM-dd".
            return Sql("INSERT INTO cnt_visitaFija (eid, visitaFija, fecha_ff, id_contratoEquipo) VALUES ('01', 'Preventivo', @p0, @p1); SELECT LAST_INSERT_ID()", p_str_fecha, p_int_contratoEquipo);
        }

        private static JToken Llamar(string p_str_ruta, string p_str_cuerpo)
        {
            // Every call of this class except the monthly GET is posted as s_usuario.
            return Ayudas.Llamar(HttpMethod.Post, p_str_ruta, s_usuario, p_str_cuerpo);
        }
    }
}
