/*
 * Exercises the customer-facing routes end to end. Each test seeds its rows with raw SQL through
 * Insertar and Sql, calls a route through Llamar or LlamarEnElSitio as the user made once in
 * CrearUsuario, and checks both the JSON reply and the rows left in the database. Codes built in a
 * test join a leading letter with the per-run s_sufijo, so lookups by code find only this run's
 * rows. The phone-call and OT tests first call s_maestrosDeLlamadas or s_maestrosDeOT, whose
 * inserts create shared master rows only when they are absent. xUnit builds the ServicioIA fixture
 * once for the class, so the local AI script is started before the triage tests and killed after
 * the last test.
 */
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Net.Sockets;
using System.Text;
using System.Web;
using System.Web.Hosting;
using System.Web.Http;
using Newtonsoft.Json.Linq;
using Xunit;
using static SAMMAPI.Tests.Ayudas;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// Customer offices (api/cli/melranor), SELVIRO masters (api/cli/selviro), phone calls to
    /// service requests (api/cli/pritalio) and the AI triage (api/ai, with the stand-in of the AI
    /// service, stubs/ServicioIA, on the port of setting urlApiIA), through the API's pipeline.
    /// Rows are made with SQL; every code carries a fresh suffix.
    /// </summary>
    public class LlamadasTests : IClassFixture<LlamadasTests.ServicioIA>
    {
        /// <summary>
        /// Eight hex characters of a new GUID, fixed for the whole run because the field is static.
        /// For example, the suffix "3f9a0c12" makes the nit "N3f9a0c12". Tests put letters of their
        /// own in front of it to build codes that belong only to this run.
        /// </summary>
        private static readonly string s_sufijo = Guid.NewGuid().ToString("N").Substring(0, 8);
        /// <summary>
        /// Made once per run by the static initialiser and used by every test of the class as the
        /// calling user.
        /// </summary>
        private static readonly string s_usuario = CrearUsuario();

        // ---------------------------------------------------------------------------------------
        // customer offices
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Oficinas_de_un_nit_y_una_oficina_con_su_equipo_atributos_y_servicios()
        {
            // One customer with two offices, '05' and '07'. Only '05' gets an address, one piece
            // of equipment with a 'Marca' attribute valued 'Otis', and an OT whose reason is
            // 'Ruido', so each section of the single-office reply has one row to check.
            string t_str_nit = "N" + s_sufijo;
            int t_int_tercero = Insertar("INSERT INTO ter_tercero (eid, tercero, tercero_nit) VALUES ('01', 'Banco', @p0)", t_str_nit);
            int t_int_sucursal = Insertar("INSERT INTO ter_sucursal (eid, sucursal, sucursal_codigo, Direccion, id_tercero) VALUES ('01', 'Norte', '05', 'Av 5', @p0)", t_int_tercero);
            Sql("INSERT INTO ter_sucursal (eid, sucursal, sucursal_codigo, id_tercero) VALUES ('01', 'Sur', '07', @p0)", t_int_tercero);
            int t_int_equipo = Insertar("INSERT INTO equ_equipo (eid, active, equipo, equipo_codigo, id_sucursal) VALUES ('01', 1, 'Ascensor', 'ASC', @p0)", t_int_sucursal);
            int t_int_atributo = Insertar("INSERT INTO cat_atributo (eid, atributo, atributo_codigo) VALUES ('01', 'Marca', @p0)", "M" + s_sufijo);
            Sql("INSERT INTO equ_equipoAtributo (eid, active, equipoAtributo, id_equipo, id_atributo) VALUES ('01', 1, 'Otis', @p0, @p1)", t_int_equipo, t_int_atributo);
            // The OT is a doc_documento row plus a doc_documento_ot row with the same id, and the
            // second row links it to the equipment and the office.
            int t_int_ot = Insertar("INSERT INTO doc_documento (eid, active, documento_codigo, fecha_fh, id_subtipoDocumento) VALUES ('01', 1, 'OT-1', NOW(), 0)");
            Sql("INSERT INTO doc_documento_ot (id, motivoServicio, id_equipo, id_sucursal) VALUES (@p0, 'Ruido', @p1, @p2)", t_int_ot, t_int_equipo, t_int_sucursal);

            // The list route takes only the nit. Adding '/05' selects one office by its code
            // within that nit.
            JObject t_job_oficinas = (JObject)Llamar(HttpMethod.Get, "api/cli/melranor/oficinas/" + t_str_nit, s_usuario);
            JObject t_job_oficina = (JObject)Llamar(HttpMethod.Get, "api/cli/melranor/oficinas/" + t_str_nit + "/05", s_usuario);

            // The codes are compared as an ordered sequence, so '05' must come before '07'.
            Assert.Equal(new[] { "05", "07" }, t_job_oficinas["oficinas"].Select(o => (string)o["codigo"]));
            Assert.Equal("Av 5", (string)t_job_oficina["datosGenerales"][0]["direccion"]);
            Assert.Equal("Otis", (string)t_job_oficina["datosAtributos"][0]["valor"]);
            Assert.Equal("Ruido", (string)t_job_oficina["serviciosPrestados"][0]["motivoServicio"]);
            Assert.Equal("ASC", (string)t_job_oficina["componentes"][0]["codigo"]);
        }

        [Fact]
        public void Un_nit_sin_oficinas_responde_no_hay_datos()
        {
            // 'X' plus the suffix is never inserted as a nit, so the reply carries only the 'No
            // hay datos' description.
            JObject t_job = (JObject)Llamar(HttpMethod.Get, "api/cli/melranor/oficinas/X" + s_sufijo, s_usuario);

            Assert.Equal("No hay datos", (string)t_job["descripcion"]);
        }

        // ---------------------------------------------------------------------------------------
        // SELVIRO masters
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Selviro_crea_la_causa_y_su_servicio_para_el_tercero_del_ramo_producto()
        {
            // The insurer's fax column holds the ramo-producto key 'R<suffix>-P', and the
            // assertion on id_tercero shows the causa is tied to this tercero through that key.
            int t_int_tercero = Insertar("INSERT INTO ter_tercero (eid, tercero, tercero_nit, fax) VALUES ('01', 'Aseguradora', @p0, @p1)", "S" + s_sufijo, "R" + s_sufijo + "-P");
            // Built once as text and parsed twice, so the causa body and the servicios body are
            // separate JObjects that share ramo, producto and causa but not the fields added to
            // each afterwards.
            string t_str_causa = new JObject { { "ramo", "R" + s_sufijo }, { "producto", "P" }, { "causa", "C" + s_sufijo } }.ToString();
            JObject t_job_causa = JObject.Parse(t_str_causa);
            t_job_causa.Add("descripcion", "Choque");
            JObject t_job_servicios = JObject.Parse(t_str_causa);
            t_job_servicios.Add("servicios", new JArray { new JObject { { "claseServicio", "GR" }, { "servicio", s_sufijo }, { "descripcion", "Grua" } } });

            // Each reply holds an array of results, and [0] is the result for the only item sent.
            JToken t_jtk_causa = Llamar(HttpMethod.Post, "api/cli/selviro/causas", s_usuario, new JObject { { "causas", new JArray { t_job_causa } } }.ToString())["causas"][0];
            JToken t_jtk_servicio = Llamar(HttpMethod.Post, "api/cli/selviro/servicios", s_usuario, t_job_servicios.ToString())["servicios"][0];

            Assert.Equal(200, (int)t_jtk_causa["respuesta"]);
            // The code joins ramo, producto and causa with dashes. With suffix 'ab12cd34' it is
            // 'Rab12cd34-P-Cab12cd34'.
            Assert.Equal("R" + s_sufijo + "-P-C" + s_sufijo, (string)t_jtk_causa["codigo"]);
            Assert.Equal(t_int_tercero, Sql("SELECT id_tercero FROM gen_configuracionServicio WHERE id = @p0", (int)t_jtk_causa["id"]));
            Assert.Equal(200, (int)t_jtk_servicio["respuesta"]);
            // The service's descripcion is stored as the name of the catalog row that its
            // gen_configuracionServicio row points to.
            Assert.Equal("Grua", Texto("SELECT c.catalogo FROM gen_configuracionServicio g JOIN cat_catalogo c ON c.id = g.id_catalogo WHERE g.id = @p0", (int)t_jtk_servicio["id"]));
        }

        [Fact]
        public void Selviro_no_cambia_la_descripcion_de_una_causa_ni_acepta_campos_faltantes_o_ramo_sin_tercero()
        {
            // Only ramo 'Q<suffix>' with producto 'P' gets an insurer, so ramo 'Z<suffix>' in the
            // fourth item has none.
            Sql("INSERT INTO ter_tercero (eid, tercero, tercero_nit, fax) VALUES ('01', 'Aseguradora', @p0, @p1)", "T" + s_sufijo, "Q" + s_sufijo + "-P");
            Func<string, string, string, JObject> causa = (ramo, producto, descripcion) =>
                new JObject { { "ramo", ramo }, { "producto", producto }, { "causa", "D" + s_sufijo }, { "descripcion", descripcion } };
            // All four items share causa 'D<suffix>'. The first creates it as 'Robo', the second
            // tries to rename it 'Hurto', the third leaves producto empty and the fourth names a
            // ramo without a tercero.
            var t_jar_causas = new JArray { causa("Q" + s_sufijo, "P", "Robo"), causa("Q" + s_sufijo, "P", "Hurto"), causa("Q" + s_sufijo, "", "Robo"), causa("Z" + s_sufijo, "P", "Robo") };

            JArray t_jar = (JArray)Llamar(HttpMethod.Post, "api/cli/selviro/causas", s_usuario, new JObject { { "causas", t_jar_causas } }.ToString())["causas"];

            Assert.Equal(200, (int)t_jar[0]["respuesta"]);
            // The rename is refused although it comes in the same request as the creation, so the
            // causa made by item 0 is already seen when item 1 is handled.
            Assert.Equal("El tipo servicio 'Hurto' con codigo D" + s_sufijo + " no puede ser modificado", (string)t_jar[1]["descripcion"]);
            Assert.Equal("Falta el campo: producto;, no debe ser vacio/null;", (string)t_jar[2]["descripcion"]);
            Assert.Equal("No existe el tercero con el ramo-producto: Z" + s_sufijo + "-P", (string)t_jar[3]["descripcion"]);
        }

        // ---------------------------------------------------------------------------------------
        // phone call to service request
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Una_llamada_crea_la_solicitud_con_los_datos_de_la_sucursal_y_su_fin_guarda_la_duracion()
        {
            // The master inserts are guarded, so calling this at the start of every phone-call
            // test leaves a single row of each master.
            s_maestrosDeLlamadas();
            // The customer's own address and contact ('Calle', 'Ana') differ from the office's
            // ('Av 9', 'Luis'), so the later check shows which of the two the request copied.
            int t_int_tercero = Insertar("INSERT INTO ter_tercero (eid, tercero, tercero_nit, telefono, direccion, contacto) VALUES ('01', 'Cliente', @p0, '1', 'Calle', 'Ana')", "L" + s_sufijo);
            // The office's telefono is the 'origen' the call sends, and the department code
            // 'E<suffix>' below is the call's extension.
            int t_int_sucursal = Insertar("INSERT INTO ter_sucursal (eid, sucursal, sucursal_codigo, telefono, Direccion, contacto, id_tercero) VALUES ('01', 'Sede', 'S', @p0, 'Av 9', 'Luis', @p1)", "T" + s_sufijo, t_int_tercero);
            int t_int_departamento = Insertar("INSERT INTO ort_departamentoSolicitud (eid, departamentoSolicitud, departamentoSolicitud_codigo) VALUES ('01', 'Siniestros', @p0)", "E" + s_sufijo);
            string t_str_llamada = "LL" + s_sufijo;
            // Wraps one call event in the body's 'llamada' array and returns the first entry of
            // the reply's 'llamadas' array.
            Func<JObject, JToken> llamar = j => Llamar(HttpMethod.Post, "api/cli/pritalio/llamada", s_usuario, new JObject { { "llamada", new JArray { j } } }.ToString())["llamadas"][0];

            // The start event carries nit, origin phone and extension. The two end events carry
            // only the call id, which ties them to the request made by the start.
            JToken t_jtk_inicio = llamar(new JObject { { "id", t_str_llamada }, { "nit", "L" + s_sufijo }, { "origen", "T" + s_sufijo }, { "extension", "E" + s_sufijo }, { "inicio", "2026-12-15 08:00:00" } });
            JToken t_jtk_fin = llamar(new JObject { { "id", t_str_llamada }, { "fin", "2026-12-15 08:12:30" } });
            // A second end for the same call id is also answered with 200.
            JToken t_jtk_otroFin = llamar(new JObject { { "id", t_str_llamada }, { "fin", "2026-12-15 08:20:00" } });

            int t_int_id = (int)t_jtk_inicio["id"];
            Assert.Equal(200, (int)t_jtk_inicio["respuesta"]);
            // Address and requester come from the office, together with the matched office and
            // department ids.
            Assert.Equal("Av 9|Luis|" + t_int_sucursal + "|" + t_int_departamento,
                Texto("SELECT CONCAT(direccion, '|', solicitante, '|', id_sucursal, '|', id_departamentoSolicitud) FROM doc_documento_solicitud WHERE id = @p0", t_int_id));
            Assert.Equal(new[] { 200, 200 }, new[] { (int)t_jtk_fin["respuesta"], (int)t_jtk_otroFin["respuesta"] });
            // The document ends with a single attribute value, measured from start to the second
            // end. 08:00:00 to 08:20:00 is 20 minutes, so the later end replaced the 12½-minute
            // value instead of adding a row.
            Assert.Equal("20", Texto("SELECT GROUP_CONCAT(documentoAtributo) FROM doc_documentoAtributo WHERE id_documento = @p0", t_int_id));
        }

        [Fact]
        public void Una_llamada_de_un_nit_desconocido_va_al_tercero_PIVOT_y_un_fin_invalido_es_error()
        {
            s_maestrosDeLlamadas();
            string t_str_llamada = "LP" + s_sufijo;
            // Neither the nit 'no<suffix>' nor the extension 'no' exists, and the origin is empty,
            // so no customer, office or department can be matched.
            var t_jar = new JArray
            {
                new JObject { { "id", t_str_llamada }, { "nit", "no" + s_sufijo }, { "origen", "" }, { "extension", "no" }, { "inicio", "2026-12-15 09:00:00" } }
            };

            JToken t_jtk_inicio = Llamar(HttpMethod.Post, "api/cli/pritalio/llamada", s_usuario, new JObject { { "llamada", t_jar } }.ToString())["llamadas"][0];
            // Replaces the single item in the same array to send an end event whose 'fin' is not a
            // date.
            t_jar[0] = new JObject { { "id", t_str_llamada }, { "fin", "nunca" } };
            JToken t_jtk_fin = Llamar(HttpMethod.Post, "api/cli/pritalio/llamada", s_usuario, new JObject { { "llamada", t_jar } }.ToString())["llamadas"][0];

            // The request falls back to the tercero with nit 'PIVOT' and the department
            // 'VERIFICA', both made by s_maestrosDeLlamadas.
            Assert.Equal("PIVOT|VERIFICA", Texto("SELECT CONCAT(t.tercero_nit, '|', o.departamentoSolicitud_codigo) FROM doc_documento d JOIN doc_documento_solicitud s ON s.id = d.id " +
                "JOIN ter_tercero t ON t.id = d.id_tercero_cliente JOIN ort_departamentoSolicitud o ON o.id = s.id_departamentoSolicitud WHERE d.id = @p0", (int)t_jtk_inicio["id"]));
            Assert.Equal("Fecha fin invalida", (string)t_jtk_fin["descripcion"]);
        }

        [Fact]
        public void Una_llamada_sin_telefono_de_origen_crea_la_solicitud()
        {
            s_maestrosDeLlamadas();
            // Unlike the previous test, the 'origen' key is left out entirely rather than sent
            // empty.
            var t_jar = new JArray
            {
                new JObject { { "id", "LO" + s_sufijo }, { "nit", "no" + s_sufijo }, { "extension", "no" }, { "inicio", "2026-12-15 10:00:00" } }
            };

            JToken t_jtk_inicio = Llamar(HttpMethod.Post, "api/cli/pritalio/llamada", s_usuario, new JObject { { "llamada", t_jar } }.ToString())["llamadas"][0];

            Assert.Equal(200, (int)t_jtk_inicio["respuesta"]);
            Assert.True((int)t_jtk_inicio["id"] > 0);
        }

        /// <summary>
        /// Appends MySQL's LAST_INSERT_ID() to the statement, so the batch ends by selecting the
        /// auto-increment id of the row just inserted, which callers use as its key.
        /// </summary>
        private static int Insertar(string p_str_sql, params object[] p_objV_valores)
        {
            return Sql(p_str_sql + "; SELECT LAST_INSERT_ID()", p_objV_valores);
        }

        /// <summary>A user of ente 01 whose password is "clave" (SHA-256 hex, as the API's own hash), the one Ayudas.Llamar sends.</summary>
        private static string CrearUsuario()
        {
            // 'u' plus ten hex characters of a new GUID keeps the name unique.
            string t_str_usuario = "u" + Guid.NewGuid().ToString("N").Substring(0, 10);
            // The repeated @p0 fills both usuario and nombre, and cambiarClave 0 means no password
            // change is demanded.
            Sql("INSERT INTO seg_usuario (uid, eid, usuario, nombre, clave, cambiarClave) VALUES ('SIN-LICENCIA', '01', @p0, @p0, SHA2('clave', 256), 0)", t_str_usuario);
            return t_str_usuario;
        }

        /// <summary>The rows the phone calls need once: type 1 (requests), its SOL subtype, NUE state, ALTA priority, VERIFICA department, PT_DURACION and PIVOT.</summary>
        private static void s_maestrosDeLlamadas()
        {
            // Each insert selects from DUAL only when NOT EXISTS finds no matching row, so
            // repeated calls across tests and runs keep one row per master. Type 1 is given its id
            // explicitly because the rows that follow refer to id 1.
            Sql("INSERT INTO doc_tipoDocumento (id, eid, tipoDocumento, tipoDocumento_codigo) SELECT 1, '01', 'Solicitud', 'SOL' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM doc_tipoDocumento WHERE id = 1)");
            Sql("INSERT INTO doc_subtipoDocumento (eid, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento) SELECT '01', 'Solicitud', 'SOL', 'SOL', 1 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM doc_subtipoDocumento WHERE prefijo = 'SOL')");
            Sql("INSERT INTO doc_estadoTipoDocumento (eid, estadoTipoDocumento, estadoTipoDocumento_codigo, id_tipoDocumento) SELECT '01', 'Nueva', 'NUE', 1 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM doc_estadoTipoDocumento WHERE id_tipoDocumento = 1 AND estadoTipoDocumento_codigo = 'NUE')");
            Sql("INSERT INTO doc_prioridadDocumento (eid, prioridadDocumento, prioridadDocumento_codigo, id_tipoDocumento) SELECT '01', 'Alta', 'ALTA', 1 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM doc_prioridadDocumento WHERE prioridadDocumento_codigo = 'ALTA')");
            Sql("INSERT INTO ort_departamentoSolicitud (eid, departamentoSolicitud, departamentoSolicitud_codigo) SELECT '01', 'Verificación', 'VERIFICA' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM ort_departamentoSolicitud WHERE departamentoSolicitud_codigo = 'VERIFICA')");
            Sql("INSERT INTO cat_atributo (eid, atributo, atributo_codigo) SELECT '01', 'Duración', 'PT_DURACION' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM cat_atributo WHERE atributo_codigo = 'PT_DURACION')");
            // PIVOT is the customer that an unmatched nit ends on, as the unknown-nit test
            // asserts.
            Sql("INSERT INTO ter_tercero (eid, tercero, tercero_nit, telefono, direccion, contacto) SELECT '01', 'Pivote', 'PIVOT', '0', 'Calle 0', 'Mesa' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM ter_tercero WHERE tercero_nit = 'PIVOT')");
        }

        // ---------------------------------------------------------------------------------------
        // call-centre lookups and actions
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void El_call_center_busca_el_equipo_y_lee_su_cabecera_componentes_y_sistemas()
        {
            // The parent equipment has id_equipo 0 and the motor points to it, so the motor is its
            // component. Both codes start with 'EQ<suffix>'.
            int t_int_tercero = Insertar("INSERT INTO ter_tercero (eid, tercero, tercero_nit) VALUES ('01', 'Cliente', @p0)", "Q" + s_sufijo);
            int t_int_estado = Insertar("INSERT INTO equ_estadoEquipo (eid, estadoEquipo, activo) VALUES ('01', 'En operación', 1)");
            int t_int_sistema = Insertar("INSERT INTO cat_sistema (eid, sistema, sistema_codigo) VALUES ('01', 'Tracción', @p0)", "S" + s_sufijo);
            int t_int_equipo = Insertar("INSERT INTO equ_equipo (eid, active, equipo, equipo_codigo, id_tercero, id_equipo, id_estadoEquipo, id_sistema) VALUES ('01', 1, 'Ascensor', @p0, @p1, 0, @p2, @p3)",
                "EQ" + s_sufijo, t_int_tercero, t_int_estado, t_int_sistema);
            int t_int_componente = Insertar("INSERT INTO equ_equipo (eid, active, equipo, equipo_codigo, id_tercero, id_equipo) VALUES ('01', 1, 'Motor', @p0, @p1, @p2)", "EQ" + s_sufijo + "M", t_int_tercero, t_int_equipo);
            // 'losdos' with keyword 'EQ<suffix>' is expected to return the equipment and its
            // component, whose code 'EQ<suffix>M' contains the keyword. 'ot' and
            // 'documento_codigo' are left empty.
            string t_str_busqueda = new JObject { { "porComponente", "losdos" }, { "palabraClave", "EQ" + s_sufijo }, { "idCliente", t_int_tercero }, { "ot", "" }, { "documento_codigo", "" } }.ToString();

            JToken t_jtk_equipos = Llamar(HttpMethod.Post, "api/cli/ingresoCall/busEquipos", s_usuario, t_str_busqueda);
            JToken t_jtk_cabecera = Llamar(HttpMethod.Get, "api/cli/ingresoCall/cab/" + t_int_equipo, s_usuario);
            JToken t_jtk_componentes = Llamar(HttpMethod.Get, "api/cli/ingresoCall/infoc/" + t_int_equipo, s_usuario);
            JToken t_jtk_sistemas = Llamar(HttpMethod.Get, "api/cli/ingresoCall/sistemasXEquipo/" + t_int_equipo, s_usuario);

            // Ids are compared in order: the equipment first, then its component.
            Assert.Equal(new[] { t_int_equipo, t_int_componente }, t_jtk_equipos["equ_equipo"].Select(e => (int)e["id"]));
            Assert.Equal("En operación", (string)t_jtk_cabecera["equ_equipo"][0]["estado"]);
            Assert.Equal("EQ" + s_sufijo + "M", (string)t_jtk_componentes["datosComponentesEquipo"].Single()["codigo"]);
            // The systems route replies with a bare array, and its single entry is the equipment's
            // id_sistema row.
            Assert.Equal("S" + s_sufijo, (string)t_jtk_sistemas.Single()["codigo"]);
        }

        [Fact]
        public void Buscar_equipos_por_una_OT_que_no_existe_no_da_ninguno_y_el_caso_SELVIRO_es_el_numero_o_el_rechazo()
        {
            // Only documento_codigo is set, to a code that is never inserted, so the search
            // matches nothing and the reply is an empty JSON object.
            string t_str_busqueda = new JObject { { "porComponente", "losdos" }, { "palabraClave", "" }, { "idCliente", 0 }, { "ot", "" }, { "documento_codigo", "NO" + s_sufijo } }.ToString();
            int t_int_aceptada = Insertar("INSERT INTO doc_documento (eid, documento_codigo, id_subtipoDocumento) VALUES ('01', 'A', 0)");
            int t_int_rechazada = Insertar("INSERT INTO doc_documento (eid, documento_codigo, id_subtipoDocumento) VALUES ('01', 'R', 0)");
            // The state history's notas hold an external reply as JSON. Code '200' carries numCaso
            // 'C-7' and code '500' carries a message, and otSELVIRO answers with numCaso for the
            // first document and message for the second.
            Sql("INSERT INTO doc_documento_estadoTipoDocumento (eid, notas, id_documento, id_estadoTipoDocumento) VALUES ('01', '{\"code\":\"200\",\"numCaso\":\"C-7\"}', @p0, 1)", t_int_aceptada);
            Sql("INSERT INTO doc_documento_estadoTipoDocumento (eid, notas, id_documento, id_estadoTipoDocumento) VALUES ('01', '{\"code\":\"500\",\"message\":\"Poliza vencida\"}', @p0, 1)", t_int_rechazada);

            Assert.Equal("{}", Llamar(HttpMethod.Post, "api/cli/ingresoCall/busEquipos", s_usuario, t_str_busqueda).ToString());
            Assert.Equal("C-7", (string)Llamar(HttpMethod.Get, "api/cli/ingresoCall/otSELVIRO/" + t_int_aceptada, s_usuario)["descripcion"]);
            Assert.Equal("Poliza vencida", (string)Llamar(HttpMethod.Get, "api/cli/ingresoCall/otSELVIRO/" + t_int_rechazada, s_usuario)["descripcion"]);
        }

        [Fact]
        public void Una_OT_del_call_center_toma_el_cliente_del_equipo_y_reabrirla_crea_otra_con_la_actividad_de_garantia_que_se_aprueba()
        {
            int t_int_subtipo = s_maestrosDeOT();
            int t_int_tercero = Insertar("INSERT INTO ter_tercero (eid, tercero, tercero_nit) VALUES ('01', 'Cliente', @p0)", "O" + s_sufijo);
            // The equipment carries the customer, office 7, zone 3 and location 'Piso 2'. The
            // first assertion checks that the new OT copied the customer, office and location.
            int t_int_equipo = Insertar("INSERT INTO equ_equipo (eid, active, equipo, equipo_codigo, id_tercero, id_sucursal, id_zona, ubicacion) VALUES ('01', 1, 'Ascensor', @p0, @p1, 7, 3, 'Piso 2')", "OE" + s_sufijo, t_int_tercero);
            int t_int_tipoServicio = Insertar("INSERT INTO gen_tipoServicio (eid, tipoServicio, tipoServicio_codigo) VALUES ('01', 'Correctivo', @p0)", "G" + s_sufijo);
            // The warranty catalog's code is the service type's code plus '-GAR'. The
            // cat_catalogo_actividad row with the same id makes it an activity, and the reopened
            // OT is asserted to carry it as its item.
            int t_int_garantia = Insertar("INSERT INTO cat_catalogo (eid, catalogo, catalogo_codigo) VALUES ('01', 'Garantía', @p0)", "G" + s_sufijo + "-GAR");
            Sql("INSERT INTO cat_catalogo_actividad (id, eid, `catalogo.actividad`) VALUES (@p0, '01', 'Garantía')", t_int_garantia);
            // Gives the test user a seg_sesion row before the OT routes are called; the returned
            // id is not used.
            Insertar("INSERT INTO seg_sesion (eid, sesion, id_usuario_creo) SELECT '01', 'sesion', id FROM seg_usuario WHERE usuario = @p0", s_usuario);
            string t_str_ot = new JObject { { "doc_documento_ot", new JArray { new JObject {
                { "id_subtipoDocumento", t_int_subtipo }, { "id_equipo", t_int_equipo }, { "id_tipoServicio", t_int_tipoServicio }, { "motivoServicio", "No arranca" } } } } }.ToString();

            // insot answers with an array, and [0].id is the created OT.
            int t_int_ot = (int)Llamar(HttpMethod.Post, "api/cli/ingresoCall/insot", s_usuario, t_str_ot)[0]["id"];
            // reaot receives only the old OT's id and a new reason. The new OT's link to the old
            // one, its equipment and its warranty item are checked afterwards.
            JToken t_jtk_reapertura = Llamar(HttpMethod.Post, "api/cli/ingresoCall/reaot", s_usuario,
                new JObject { { "idOT", t_int_ot }, { "doc_documento_ot", new JObject { { "motivoServicio", "Vuelve a fallar" } } } }.ToString());
            int t_int_nueva = (int)t_jtk_reapertura["id"];
            // Approves the reopened OT with state code 'APR' of type 2. The last assertion checks
            // both its current state and the history row holding the notes.
            JToken t_jtk_aprobacion = Llamar(HttpMethod.Post, "api/cli/ingresoCall/aprot", s_usuario, new JObject { { "id", t_int_nueva }, { "estado", "APR" }, { "notas", "Aprobada" } }.ToString());

            Assert.Equal(t_int_tercero + "|7|Piso 2", Texto("SELECT CONCAT(d.id_tercero_cliente, '|', o.id_sucursal, '|', o.direccionUbicacion) FROM doc_documento d JOIN doc_documento_ot o ON o.id = d.id WHERE d.id = @p0", t_int_ot));
            Assert.Equal(200, (int)t_jtk_reapertura["respuesta"]);
            Assert.Equal(t_int_ot + "|" + t_int_equipo + "|" + t_int_garantia, Texto("SELECT CONCAT(d.id_documento, '|', o.id_equipo, '|', i.id_catalogo) FROM doc_documento d " +
                "JOIN doc_documento_ot o ON o.id = d.id JOIN doc_itemDocumento i ON i.id_documento = d.id WHERE d.id = @p0", t_int_nueva));
            Assert.Equal(200, (int)t_jtk_aprobacion["respuesta"]);
            Assert.Equal("APR|Aprobada", Texto("SELECT CONCAT(e.estadoTipoDocumento_codigo, '|', h.notas) FROM doc_documento d JOIN doc_estadoTipoDocumento e ON e.id = d.id_estadoTipoDocumento " +
                "JOIN doc_documento_estadoTipoDocumento h ON h.id_documento = d.id AND h.id_estadoTipoDocumento = e.id WHERE d.id = @p0", t_int_nueva));
        }

        [Fact]
        public void Aprobar_sin_id_no_hace_nada_e_inactivar_un_equipo_inactiva_sus_componentes()
        {
            // The component points at the parent through id_equipo, and the parent's own id_equipo
            // is 0.
            int t_int_equipo = Insertar("INSERT INTO equ_equipo (eid, active, equipo, id_equipo) VALUES ('01', 1, 'Ascensor', 0)");
            int t_int_componente = Insertar("INSERT INTO equ_equipo (eid, active, equipo, id_equipo) VALUES ('01', 1, 'Motor', @p0)", t_int_equipo);

            // An id of 0 counts as absent.
            JToken t_jtk_aprobacion = Llamar(HttpMethod.Post, "api/cli/ingresoCall/aprot", s_usuario, "{\"id\":0,\"estado\":\"APR\",\"notas\":\"\"}");
            JToken t_jtk_inactivacion = Llamar(HttpMethod.Post, "api/cli/ingresoCall/inactof/" + t_int_equipo, s_usuario, "{}");

            Assert.Equal("No llega ID", (string)t_jtk_aprobacion["descripcion"]);
            // Two rows are inactivated: the parent and its one component. Afterwards neither row
            // is active.
            Assert.Equal(2, (int)t_jtk_inactivacion["Table"][0]["inactivados"]);
            Assert.Equal(0, Sql("SELECT COUNT(*) FROM equ_equipo WHERE id IN (@p0, @p1) AND active = 1", t_int_equipo, t_int_componente));
        }

        /// <summary>Work orders are document type 2 (the approval reads its states there): the type, its NUE and APR states and a subtype of this run.</summary>
        private static int s_maestrosDeOT()
        {
            // Type 2 with a fixed id and guarded state inserts. The subtype is inserted unguarded
            // because its code carries the run's suffix.
            Sql("INSERT INTO doc_tipoDocumento (id, eid, tipoDocumento, tipoDocumento_codigo) SELECT 2, '01', 'Orden de trabajo', 'OT' FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM doc_tipoDocumento WHERE id = 2)");
            // @p0 is used as both the name and the code of each state.
            foreach (string t_str_estado in new[] { "NUE", "APR" })
                Sql("INSERT INTO doc_estadoTipoDocumento (eid, estadoTipoDocumento, estadoTipoDocumento_codigo, id_tipoDocumento) SELECT '01', @p0, @p0, 2 FROM DUAL WHERE NOT EXISTS (SELECT 1 FROM doc_estadoTipoDocumento WHERE id_tipoDocumento = 2 AND estadoTipoDocumento_codigo = @p0)", t_str_estado);
            return Insertar("INSERT INTO doc_subtipoDocumento (eid, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento) VALUES ('01', 'OT', @p0, @p0, 2)", "OT" + s_sufijo);
        }

        // ---------------------------------------------------------------------------------------
        // AI triage
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Clasificar_un_caso_da_la_prioridad_y_el_usuario_que_el_servicio_de_IA_deduce_del_mensaje()
        {
            // The document to classify only needs to exist. It has subtype 0 and code
            // 'SOL-<suffix>'.
            int t_int_documento = Insertar("INSERT INTO doc_documento (eid, active, documento_codigo, fecha_fh, id_subtipoDocumento) VALUES ('01', 1, @p0, NOW(), 0)", "SOL-" + s_sufijo);
            int t_int_usuario = Sql("SELECT id FROM seg_usuario WHERE usuario = @p0", s_usuario);
            // The message says 'urgente' and names the test user. The reply is expected to give
            // priority 'Alta' and to assign that user by id and name.
            string t_str_cuerpo = new JObject { { "IdDocumento", t_int_documento }, { "Mensaje", "Ascensor detenido, urgente; que lo vea " + s_usuario } }.ToString();

            // Sent through LlamarEnElSitio so that the route's Server.MapPath calls resolve inside
            // the site's folder.
            Tuple<int, string> t_tup = LlamarEnElSitio(HttpMethod.Post, "api/ai/solicitudes/clasificarCaso", s_usuario, t_str_cuerpo);

            JObject t_job = JObject.Parse(t_tup.Item2);
            Assert.Equal(200, t_tup.Item1);
            Assert.Equal("Alta", (string)t_job["Analisis"]["Prioridad"]);
            Assert.Equal(t_int_usuario, (int)t_job["Analisis"]["IdAsignado"]);
            Assert.Equal(s_usuario, (string)t_job["Analisis"]["UsuarioAsignado"]);
        }

        [Fact]
        public void Clasificar_un_caso_sin_mensaje_es_error()
        {
            // A Mensaje made only of a space counts as missing.
            JObject t_job = JObject.Parse(LlamarEnElSitio(HttpMethod.Post, "api/ai/solicitudes/clasificarCaso", s_usuario, "{\"IdDocumento\":1,\"Mensaje\":\" \"}").Item2);

            Assert.Equal("El campo 'Mensaje' es requerido.", (string)t_job["descripcion"]);
        }

        /// <summary>
        /// A call as Ayudas.Llamar makes it, but with an ASP.NET request of the site's folder (a
        /// worker request), so that Server.MapPath("~/plantillas/...") maps as on the host. Gives the
        /// status and the text of the reply.
        /// </summary>
        private static Tuple<int, string> LlamarEnElSitio(HttpMethod p_mtd_metodo, string p_str_ruta, string p_str_usuario, string p_str_cuerpo)
        {
            Respuesta t_rsp = Enviar(p_mtd_metodo, p_str_ruta, Basic(p_str_usuario), p_str_cuerpo, null, new PeticionDelSitio(new Uri("http://localhost/" + p_str_ruta)));
            // Estado is cast to its numeric code, such as 200.
            return Tuple.Create((int)t_rsp.Estado, t_rsp.Texto);
        }

        private class PeticionDelSitio : SimpleWorkerRequest
        {
            /// <summary>
            /// Goes five levels up from the test binaries' folder, then into SAMMAPI/src/.
            /// GetFullPath collapses the '..' steps into one absolute path.
            /// </summary>
            private static readonly string s_str_sitio = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../SAMMAPI/src/"));

            /// <summary>
            /// Runs once, before the first instance is built. It stores in the AppDomain the
            /// physical and virtual application paths that HttpRuntime reads (.appPath and
            /// .appVPath), so the site root is SAMMAPI/src mapped to '/'.
            /// </summary>
            static PeticionDelSitio()
            {
                AppDomain.CurrentDomain.SetData(".appPath", s_str_sitio);
                AppDomain.CurrentDomain.SetData(".appVPath", "/");
            }

            /// <summary>
            /// The base class takes the page without its leading slash and the query without '?'.
            /// For '/api/x?a=1' these are 'api/x' and 'a=1'. Output is discarded through
            /// TextWriter.Null.
            /// </summary>
            public PeticionDelSitio(Uri p_uri_url)
                : base("/", s_str_sitio, p_uri_url.AbsolutePath.TrimStart('/'), p_uri_url.Query.TrimStart('?'), TextWriter.Null) { }

            public override string MapPath(string p_str_ruta)
            {
                // Leading slashes are stripped because Path.Combine returns a rooted second
                // argument unchanged. With the strip, '/plantillas/a.html' maps to
                // '<site>/plantillas/a.html' instead of '/plantillas/a.html'.
                return Path.Combine(s_str_sitio, p_str_ruta.TrimStart('/'));
            }
        }

        /// <summary>The AI service's stand-in (stubs/ServicioIA) on the port of setting urlApiIA, while the class runs.</summary>
        public sealed class ServicioIA : IDisposable
        {
            private readonly Process m_proceso;

            public ServicioIA()
            {
                // Only the port of the configured URL is used, and the script is started locally
                // on that port.
                int t_int_puerto = new Uri(ConfigurationManager.AppSettings["urlApiIA"]).Port;
                string t_str_guion = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/ServicioIA/servicio_ia.py"));
                // Runs python3 without a shell, with the quoted script path and the port as
                // arguments.
                m_proceso = Process.Start(new ProcessStartInfo("python3", $"\"{t_str_guion}\" {t_int_puerto}") { UseShellExecute = false });
                // Polls up to 100 times, 50 ms apart (about five seconds), and returns at the
                // first TCP connection that succeeds, so the tests start once the script is
                // listening.
                for (int i = 0; i < 100; i++)
                {
                    try { using (new TcpClient("127.0.0.1", t_int_puerto)) return; }
                    catch (SocketException) { System.Threading.Thread.Sleep(50); }
                }
            }

            public void Dispose()
            {
                // xUnit calls this after the class's last test, and the process is killed unless
                // it has already exited.
                if (!m_proceso.HasExited) m_proceso.Kill();
            }
        }
    }
}
