/*
 * Runs the document and report routes end to end, then checks answers and rows. The static
 * constructor seeds a user and request and OT types with SQL. Subtipo derives each subtype's code
 * (name plus suffix) and prefix (first letter plus suffix), so OT numbers read like "O1a2b3c-5".
 * It also adds NUE states for both types, an APR state for OT, and one move from NUE to APR on the
 * OT subtype. Most tests make a fresh order with Ot, call a route through the local Llamar as
 * s_usuario, and filter by this run's ids. Other tests add documents of the same subtype in the
 * meantime. The mail tests start a local stub server and point the active sender at it; the report
 * test swaps an app setting through ConTipoReportServices.
 */
using System;
using System.Linq;
using System.Net.Http;
using Newtonsoft.Json.Linq;
using Xunit;
using static SAMMAPI.Tests.Ayudas;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// Documents through the API's pipeline (api/docs): creation, export and confirmation,
    /// metadata and the technician's tray; and the report catalogue (api/rep). Each run makes its own document types,
    /// subtypes (codes with a fresh suffix) and states with SQL.
    /// </summary>
    public class DocumentosTests
    {
        /// <summary>
        /// Six hex characters of a new GUID, shared by every code, prefix and user name of this
        /// run.
        /// </summary>
        private static readonly string s_sufijo = Guid.NewGuid().ToString("N").Substring(0, 6);
        private static readonly string s_usuario = "doc_" + s_sufijo;
        /// <summary>
        /// Ids kept from the static constructor. s_int_usuario is needed for the technician's
        /// scheduled rows.
        /// </summary>
        private static readonly int s_int_usuario, s_int_tipoSol, s_int_tipoOt, s_int_subSol, s_int_subOt, s_int_nueOt, s_int_aprOt;

        static DocumentosTests()
        {
            // The new user's id is kept because the tray reads schedules by user id.
            s_int_usuario = Sql("INSERT INTO seg_usuario (eid, usuario, nombre) VALUES ('01', @p0, @p0); SELECT LAST_INSERT_ID()", s_usuario);
            s_int_tipoSol = Sql("INSERT INTO doc_tipoDocumento (eid, tipoDocumento, tipoDocumento_codigo) VALUES ('01', 'Solicitud', @p0); SELECT LAST_INSERT_ID()", "S" + s_sufijo);
            s_int_tipoOt = Sql("INSERT INTO doc_tipoDocumento (eid, tipoDocumento, tipoDocumento_codigo) VALUES ('01', 'OT', @p0); SELECT LAST_INSERT_ID()", "O" + s_sufijo);
            // This becomes code "SOL" plus the suffix, with prefix "S" plus the suffix.
            s_int_subSol = Subtipo("SOL", s_int_tipoSol);
            // This becomes code "OT" plus the suffix, with prefix "O" plus the suffix.
            s_int_subOt = Subtipo("OT", s_int_tipoOt);
            Estado("NUE", s_int_tipoSol);
            s_int_nueOt = Estado("NUE", s_int_tipoOt);
            s_int_aprOt = Estado("APR", s_int_tipoOt);
            // The only move on the OT subtype is NUE to APR, so confirming APR works and going
            // back to NUE is refused.
            Sql("INSERT INTO doc_estadoTipoDocumento_subtipoDocumento (eid, id_estadoTipoDocumento, id_subtipoDocumento, id_estadoTipoDocumento_destino) VALUES ('01', @p0, @p1, @p2); SELECT LAST_INSERT_ID()", s_int_nueOt, s_int_subOt, s_int_aprOt);
        }

        // ---------------------------------------------------------------------------------------
        // creation
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Crear_solicitud_con_atributos_responde_el_codigo_y_guarda_sus_atributos()
        {
            // Attribute type 2, code "DUR" plus the suffix; the request refers to it by that code.
            int t_int_atributo = Atributo("DUR", 2);
            // The request names its subtype by code rather than id and carries an external code of
            // its own.
            var t_job = new JObject
            {
                { "doc_documento_solicitud", new JArray(new JObject { { "documento_codigo", "EXT-" + s_sufijo }, { "subtipoDocumento_codigo", "SOL" + s_sufijo }, { "solicitante", "Ana" } }) },
                { "atributos", new JArray(new JObject { { "atributo_codigo", "DUR" + s_sufijo }, { "valor", "2" } }) }
            };

            JToken t_jtk = Llamar(HttpMethod.Post, "api/docs/solicitud", t_job.ToString())[0];

            Assert.Equal(200, (int)t_jtk["respuesta"]);
            // codigo echoes the external code that was sent.
            Assert.Equal("EXT-" + s_sufijo, (string)t_jtk["codigo"]);
            // descripcion holds the generated number, which starts with the SOL subtype's prefix.
            Assert.StartsWith("S" + s_sufijo + "-", (string)t_jtk["descripcion"]);
            // The attribute value is stored as the text '2' against the new document's id.
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM doc_documentoAtributo WHERE id_documento = @p0 AND id_atributo = @p1 AND documentoAtributo = '2'", (int)t_jtk["id"], t_int_atributo));
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM doc_documento_solicitud WHERE id = @p0 AND solicitante = 'Ana'", (int)t_jtk["id"]));
        }

        [Fact]
        public void Crear_OT_la_numera_en_su_subtipo_y_la_deja_en_estado_nuevo_con_su_historia()
        {
            // The order is created by subtype id and sends no external code.
            JToken t_jtk = Llamar(HttpMethod.Post, "api/docs/ot", Cuerpo("doc_documento_ot", new JObject { { "id_subtipoDocumento", s_int_subOt }, { "contacto", "Luis" } }))[0];

            int t_int_id = (int)t_jtk["id"];
            Assert.Equal(200, (int)t_jtk["respuesta"]);
            // With no external code, codigo and descripcion both hold the generated number.
            Assert.Equal((string)t_jtk["codigo"], (string)t_jtk["descripcion"]);
            Assert.StartsWith("O" + s_sufijo + "-", (string)t_jtk["descripcion"]);
            // The new order's current state is NUE.
            Assert.Equal(s_int_nueOt, Sql("SELECT id_estadoTipoDocumento FROM doc_documento WHERE id = @p0", t_int_id));
            // One NUE history row is written at creation.
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM doc_documento_estadoTipoDocumento WHERE id_documento = @p0 AND id_estadoTipoDocumento = @p1", t_int_id, s_int_nueOt));
        }

        [Fact]
        public void Crear_OT_cuyo_procedimiento_final_falla_la_responde_creada()
        {
            // Subtipo gives this subtype prefix "F" plus the suffix.
            int t_int_sub = Subtipo("FIN", s_int_tipoOt);
            // A move from state 0 into NUE that names a final procedure which does not exist. The
            // order must still be answered as created.
            Sql("INSERT INTO doc_estadoTipoDocumento_subtipoDocumento (eid, estadoTipoDocumento_subtipoDocumento, id_estadoTipoDocumento, id_subtipoDocumento, id_estadoTipoDocumento_destino, sp_ejecucionFinal) VALUES ('01', '', 0, @p0, @p1, @p2); SELECT LAST_INSERT_ID()",
                t_int_sub, s_int_nueOt, "fin_no_existe_" + s_sufijo);

            JToken t_jtk = Llamar(HttpMethod.Post, "api/docs/ot", Cuerpo("doc_documento_ot", new JObject { { "id_subtipoDocumento", t_int_sub } }))[0];

            Assert.Equal(200, (int)t_jtk["respuesta"]);
            Assert.StartsWith("F" + s_sufijo + "-", (string)t_jtk["descripcion"]);
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM doc_documento WHERE id = @p0 AND id_subtipoDocumento = @p1", (int)t_jtk["id"], t_int_sub));
        }

        [Fact]
        public void Crear_salida_escribe_el_documento_y_su_tabla_de_salida()
        {
            // The exit document uses the request subtype; no exit subtype is seeded.
            JToken t_jtk = Llamar(HttpMethod.Post, "api/docs/salida", Cuerpo("doc_documento_salida", new JObject { { "id_subtipoDocumento", s_int_subSol }, { "asunto", "Despacho" } }))[0];

            Assert.Equal(200, (int)t_jtk["respuesta"]);
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM doc_documento_salida WHERE id = @p0 AND asunto = 'Despacho'", (int)t_jtk["id"]));
        }

        [Fact]
        public void Crear_un_documento_sin_subtipo_o_con_un_valor_invalido_responde_schema_y_no_lo_crea()
        {
            // Two orders in one POST: one without a subtype, one whose client id is text.
            JArray t_jar = (JArray)Llamar(HttpMethod.Post, "api/docs/ot", new JObject { { "doc_documento_ot", new JArray(
                new JObject { { "contacto", "Sin subtipo" } },
                new JObject { { "id_subtipoDocumento", s_int_subOt }, { "id_tercero_cliente", "uno" } }) } }.ToString());

            // Each item gets its own 400, in the order sent.
            Assert.Equal(new[] { 400, 400 }, t_jar.Select(x => (int)x["respuesta"]));
            Assert.Contains("subtipo", (string)t_jar[0]["descripcion"]);
            Assert.Equal("El valor 'uno' del campo id_tercero_cliente no es válido", (string)t_jar[1]["descripcion"]);
            // A rejected item answers id 0.
            Assert.Equal(0, (int)t_jar[1]["id"]);
        }

        // ---------------------------------------------------------------------------------------
        // export and confirmation
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Enviar_da_los_documentos_del_subtipo_en_el_estado_con_sus_items()
        {
            int t_int_ot = Ot();
            // A line with code F10 and quantity 2 on the new order.
            Sql("INSERT INTO doc_itemDocumento (eid, itemDocumento, itemDocumento_codigo, cantidadPlaneado, id_documento) VALUES ('01', 'Fusible', 'F10', 2, @p0); SELECT LAST_INSERT_ID()", t_int_ot);

            // consultar names the subtype and state by their codes, with the keys in lower case.
            JToken t_jtk = Llamar(HttpMethod.Post, "api/docs/enviar", new JObject { { "consultar", new JObject { { "subtipodocumento", "OT" + s_sufijo }, { "estadotipodocumento", "NUE" } } } }.ToString());

            // Other tests of the run also leave orders of this subtype in NUE, so the order is
            // picked by id.
            JToken t_jtk_doc = t_jtk["doc_documento"].Single(x => (int)x["id"] == t_int_ot);
            Assert.Equal("F10", (string)t_jtk_doc["doc_itemDocumento"].Single()["itemDocumento_codigo"]);
            // Leaving out estadotipodocumento answers a message instead of a document list.
            Assert.Equal("No esta el campo estadotipodocumento en consultar",
                (string)Llamar(HttpMethod.Post, "api/docs/enviar", new JObject { { "consultar", new JObject { { "subtipodocumento", "OT" } } } }.ToString())["descripcion"]);
        }

        [Fact]
        public void Confirmar_cambia_el_estado_permitido_y_rechaza_el_que_el_subtipo_no_permite()
        {
            int t_int_ot = Ot();
            // Sql gives the number as an int, which is turned into text for the document code.
            string t_str_ref = Sql("SELECT documento_numero FROM doc_documento WHERE id = @p0", t_int_ot).ToString();
            // Confirmations name a document as prefix-number, for example "O1a2b3c-5".
            string t_str_doc = "O" + s_sufijo + "-" + t_str_ref;
            // Two confirmations for the same order in one call: first to APR, which the move
            // allows, then back to NUE, which the subtype does not allow.
            var t_jar_docs = new JArray(
                new JObject { { "documento_samm", t_str_doc }, { "codigo_estado", "APR" }, { "mensaje", "Aprobada" } },
                new JObject { { "documento_samm", t_str_doc }, { "codigo_estado", "NUE" }, { "mensaje", "Vuelve" } });

            JToken t_jtk = Llamar(HttpMethod.Post, "api/docs/confirma", new JObject { { "documentos", t_jar_docs } }.ToString());

            Assert.Equal(t_str_doc, (string)t_jtk["confirmaciones_ok"].Single()["documento_samm"]);
            Assert.Equal("El documento " + t_str_doc + " no puede pasar a NUE desde su estado actual", (string)t_jtk["confirmaciones_error"].Single()["descripcion"]);
            // The order ends in APR because the refused second step changes nothing.
            Assert.Equal(s_int_aprOt, Sql("SELECT id_estadoTipoDocumento FROM doc_documento WHERE id = @p0", t_int_ot));
            // The message sent with the confirmation is saved as the notes of the history row.
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM doc_documento_estadoTipoDocumento WHERE id_documento = @p0 AND notas = 'Aprobada'", t_int_ot));
        }

        [Fact]
        public void Confirmar_con_email_envia_el_correo_del_cambio_de_estado()
        {
            string t_str_carpeta = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "correo-" + s_sufijo);
            // The mail stub writes each message it receives as an .eml file in its own folder.
            var t_srv_correo = new Stubs.ServidorCorreo(0, t_str_carpeta);
            t_srv_correo.Iniciar();
            Sql("UPDATE gen_remitenteCorreo SET active = 0; INSERT INTO gen_remitenteCorreo (eid, remitenteCorreo, servidor, puerto) VALUES ('01', 'avisos@empresa.example', '127.0.0.1', @p0)", t_srv_correo.Puerto.ToString());
            string t_str_doc = "O" + s_sufijo + "-" + Sql("SELECT documento_numero FROM doc_documento WHERE id = @p0", Ot());

            JToken t_jtk = Llamar(HttpMethod.Post, "api/docs/confirma", new JObject { { "documentos", new JArray(
                new JObject { { "documento_samm", t_str_doc }, { "codigo_estado", "APR" }, { "mensaje", "listo" }, { "email", "jefe@ejemplo.test" } }) } }.ToString());
            // Stopping the stub before reading the folder means the test reads it only after the
            // server has shut down.
            t_srv_correo.Detener();

            Assert.Equal(t_str_doc, (string)t_jtk["confirmaciones_ok"].Single()["documento_samm"]);
            string t_str_mensaje = System.IO.File.ReadAllText(System.IO.Directory.GetFiles(t_str_carpeta, "*.eml").Single());
            // The X-Envelope-To header carries the confirmation's email.
            Assert.Contains("X-Envelope-To: jefe@ejemplo.test", t_str_mensaje);
            // The body is searched for as Base64 of its UTF-8 bytes, so the text, with <br/> and
            // the accented letter, must match exactly.
            Assert.Contains(Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("El documento " + t_str_doc + " pasó al estado APR.<br/>listo")), t_str_mensaje);
        }

        [Fact]
        public void Confirmar_un_documento_sin_email_tras_otro_con_email_no_le_envia_correo()
        {
            string t_str_carpeta = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "correo2-" + s_sufijo);
            var t_srv_correo = new Stubs.ServidorCorreo(0, t_str_carpeta);
            t_srv_correo.Iniciar();
            Sql("UPDATE gen_remitenteCorreo SET active = 0; INSERT INTO gen_remitenteCorreo (eid, remitenteCorreo, servidor, puerto) VALUES ('01', 'avisos@empresa.example', '127.0.0.1', @p0)", t_srv_correo.Puerto.ToString());
            string t_str_doc1 = "O" + s_sufijo + "-" + Sql("SELECT documento_numero FROM doc_documento WHERE id = @p0", Ot());
            string t_str_doc2 = "O" + s_sufijo + "-" + Sql("SELECT documento_numero FROM doc_documento WHERE id = @p0", Ot());

            // The first document carries an email and the second does not.
            JToken t_jtk = Llamar(HttpMethod.Post, "api/docs/confirma", new JObject { { "documentos", new JArray(
                new JObject { { "documento_samm", t_str_doc1 }, { "codigo_estado", "APR" }, { "mensaje", "listo" }, { "email", "jefe@ejemplo.test" } },
                new JObject { { "documento_samm", t_str_doc2 }, { "codigo_estado", "APR" }, { "mensaje", "listo" } }) } }.ToString());
            t_srv_correo.Detener();

            // Both documents are confirmed.
            Assert.Equal(2, t_jtk["confirmaciones_ok"].Count());
            // One .eml file shows the second confirmation sent no mail using the email of the
            // first.
            Assert.Single(System.IO.Directory.GetFiles(t_str_carpeta, "*.eml"));
        }

        // ---------------------------------------------------------------------------------------
        // metadata
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Campos_del_subtipo_lista_sus_atributos_con_las_opciones_de_las_listas()
        {
            // Attribute type 9 is used for the list here; its single option is 'Bueno'.
            int t_int_lista = Atributo("LST", 9);
            Sql("INSERT INTO equ_opcionAtributo (eid, opcionAtributo, opcionAtributo_codigo, id_atributo, orden) VALUES ('01', 'Bueno', 'B', @p0, 1); SELECT LAST_INSERT_ID()", t_int_lista);
            // The list attribute is linked to the request subtype, so the request subtype's fields
            // include it.
            Sql("INSERT INTO doc_subtipoDocumento_atributo (eid, id_subtipoDocumento, id_atributo, orden) VALUES ('01', @p0, @p1, 1); SELECT LAST_INSERT_ID()", s_int_subSol, t_int_lista);

            JToken t_jtk = Llamar(HttpMethod.Get, "api/docs/campos/" + s_int_subSol);

            Assert.Equal("SOL" + s_sufijo, (string)t_jtk["subtipoDocumento_codigo"]);
            Assert.Equal("Bueno", (string)t_jtk["campos"].Single()["opciones"].Single()["opcion"]);
            // A subtype id that is not a number answers 400.
            Assert.Equal(400, (int)Llamar(HttpMethod.Get, "api/docs/campos/x")["respuesta"]);
        }

        [Fact]
        public void Evaluaciones_agrupa_las_preguntas_y_sus_opciones_en_orden()
        {
            // The evaluation belongs to the OT subtype; the column is named id_subTipodocumento.
            int t_int_ev = Sql("INSERT INTO doc_evaluacion (eid, evaluacion, evaluacion_codigo, id_subTipodocumento) VALUES ('01', 'Satisfacción', 'SAT', @p0); SELECT LAST_INSERT_ID()", s_int_subOt);
            // The second question is inserted first, so the output order must come from orden, not
            // from insertion.
            int t_int_p2 = Sql("INSERT INTO doc_pregunta (eid, pregunta, pregunta_codigo, orden, valor, id_evaluacion) VALUES ('01', 'Segunda', 'P2', 2, 5, @p0); SELECT LAST_INSERT_ID()", t_int_ev);
            Sql("INSERT INTO doc_pregunta (eid, pregunta, pregunta_codigo, orden, valor, id_evaluacion) VALUES ('01', 'Primera', 'P1', 1, 5, @p0); SELECT LAST_INSERT_ID()", t_int_ev);
            // The options are inserted NO (orden 2) then SI (orden 1), and must come back SI then
            // NO.
            Sql("INSERT INTO doc_opcionRespuesta (eid, opcionRespuesta, opcionRespuesta_codigo, orden, valor, id_pregunta) VALUES ('01', 'No', 'NO', 2, 0, @p0), ('01', 'Sí', 'SI', 1, 5, @p0); SELECT LAST_INSERT_ID()", t_int_p2);

            JToken t_jtk = Llamar(HttpMethod.Get, "api/docs/evaluaciones/" + s_int_subOt)["evaluaciones"].Single();

            Assert.Equal(new[] { "Primera", "Segunda" }, t_jtk["preguntas"].Select(x => (string)x["pregunta"]));
            // The second question's options are listed under opcResp, each with its codigo.
            Assert.Equal(new[] { "SI", "NO" }, t_jtk["preguntas"][1]["opcResp"].Select(x => (string)x["codigo"]));
        }

        [Fact]
        public void Cotizacion_da_sus_campos_y_atributos_y_una_que_no_existe_responde_schema()
        {
            // The attribute is sent inside the quotation by id, not by code.
            int t_int_atributo = Atributo("COT", 2);
            int t_int_cot = (int)Llamar(HttpMethod.Post, "api/docs/cotizacion", new JObject { { "doc_documento_cotizacion", new JArray(new JObject {
                { "id_subtipoDocumento", s_int_subSol }, { "contacto", "Eva" }, { "atributos", new JArray(new JObject { { "id_atributo", t_int_atributo }, { "valor", "x" } }) } }) } }.ToString())[0]["id"];

            // The quotation's fields come back under doc_documento_cotizacion, with its attributes
            // under doc_documentoAtributo.
            JToken t_jtk = Llamar(HttpMethod.Get, "api/docs/cotizacion/" + t_int_cot)["doc_documento_cotizacion"];

            Assert.Equal("Eva", (string)t_jtk["contacto"]);
            Assert.Equal("COT" + s_sufijo, (string)t_jtk["doc_documentoAtributo"].Single()["atributo_codigo"]);
            // The id of an order is not a quotation, so asking for it as one answers the "not
            // found" message.
            Assert.Equal("No existe la cotizacion", (string)Llamar(HttpMethod.Get, "api/docs/cotizacion/" + Ot())["descripcion"]);
        }

        [Fact]
        public void Flujos_del_tipo_son_los_que_salen_de_sus_subtipos()
        {
            // A flow from the request subtype to the OT subtype.
            Sql("INSERT INTO doc_flujoDocumento (eid, flujoDocumento, flujoDocumento_codigo, id_subtipoDocumento_origen, id_subtipoDocumento_destino) VALUES ('01', 'Sol a OT', @p0, @p1, @p2); SELECT LAST_INSERT_ID()", "F" + s_sufijo, s_int_subSol, s_int_subOt);

            // Flows are looked up by the type id of the origin subtype, so the request type finds
            // this flow.
            JArray t_jar = (JArray)Llamar(HttpMethod.Get, "api/docs/flujosDocumento/" + s_int_tipoSol);

            Assert.Equal("F" + s_sufijo, (string)t_jar.Single()["flujoDocumento_codigo"]);
            // The OT type has no flows out of its subtypes.
            Assert.Empty((JArray)Llamar(HttpMethod.Get, "api/docs/flujosDocumento/" + s_int_tipoOt));
        }

        [Fact]
        public void Flujos_de_un_tipo_que_no_es_numero_responden_el_error_en_la_lista()
        {
            // A type that is not a number answers a list whose first entry holds the 400.
            Assert.Equal(400, (int)Llamar(HttpMethod.Get, "api/docs/flujosDocumento/x")[0]["respuesta"]);
        }

        // ---------------------------------------------------------------------------------------
        // tray
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Bandeja_da_las_visitas_abiertas_del_tecnico_con_estado_y_subtipo_de_su_OT()
        {
            int t_int_ot = Ot();
            // An open schedule for this user, starting now; this is the row the tray must return.
            int t_int_prog = Sql("INSERT INTO ort_programacion (eid, id_documento, id_usuario, fechaInicio_fh) VALUES ('01', @p0, @p1, NOW()); SELECT LAST_INSERT_ID()", t_int_ot, s_int_usuario);
            // A finished schedule for the same order, which the tray must leave out.
            Sql("INSERT INTO ort_programacion (eid, id_documento, id_usuario, terminada) VALUES ('01', @p0, @p1, 1); SELECT LAST_INSERT_ID()", t_int_ot, s_int_usuario);

            JToken t_jtk = Llamar(HttpMethod.Get, "api/docs/bandejaServicios").Single();

            Assert.Equal(t_int_prog, (int)t_jtk["id_programacion"]);
            Assert.Equal(s_int_subOt, (int)t_jtk["id_subtipoDocumento"]);
            Assert.Equal(s_int_nueOt, (int)t_jtk["id_estadoTipoDocumento"]);
            // reporteTerminado is false for the open schedule.
            Assert.False((bool)t_jtk["reporteTerminado"]);
        }

        [Fact]
        public void Lista_de_servicio_da_la_lista_de_chequeo_de_la_OT_con_opciones()
        {
            // Attribute type 10, which must come back as the item's tipo.
            int t_int_lista = Atributo("CHK", 10);
            Sql("INSERT INTO equ_opcionAtributo (eid, opcionAtributo, opcionAtributo_codigo, id_atributo, orden) VALUES ('01', 'Malo', 'M', @p0, 1); SELECT LAST_INSERT_ID()", t_int_lista);
            // The checklist belongs to the OT subtype, so any order of that subtype gets it.
            int t_int_chk = Sql("INSERT INTO cat_pruebaCheckList (eid, pruebaCheckList, id_subtipoDocumento) VALUES ('01', 'Revisión', @p0); SELECT LAST_INSERT_ID()", s_int_subOt);
            Sql("INSERT INTO cat_pruebaCheckList_atributo (id_pruebaCheckList, id_atributo, orden) VALUES (@p0, @p1, 1); SELECT LAST_INSERT_ID()", t_int_chk, t_int_lista);

            // The new order's checklist must hold exactly one item.
            JToken t_jtk = Llamar(HttpMethod.Get, "api/docs/listaServicio/" + Ot()).Single();

            Assert.Equal(10, (int)t_jtk["tipo"]);
            Assert.Equal("Malo", (string)t_jtk["opciones"].Single()["opcion"]);
        }

        // ---------------------------------------------------------------------------------------
        // indicators and report catalogue
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Ejecutar_indicador_corre_el_procedimiento_de_su_reporte_con_sus_parametros()
        {
            // Makes sure at least one order of the subtype is in NUE before the indicator runs.
            Ot();
            // The report's tabla names the procedure the indicator runs.
            int t_int_reporte = Sql("INSERT INTO rep_reporte (eid, reporte, reporte_codigo, tabla) VALUES ('01', 'Por estado', @p0, '_indicadorDocumentosXestado'); SELECT LAST_INSERT_ID()", "R" + s_sufijo);
            Sql("INSERT INTO rep_indicador (eid, indicador, indicador_codigo, id_reporte) VALUES ('01', 'Por estado', @p0, @p1); SELECT LAST_INSERT_ID()", "I" + s_sufijo, t_int_reporte);

            // Parameters are sent as strings, with the subtype id converted with ToString.
            JToken t_jtk = Llamar(HttpMethod.Post, "api/rep/ejecutarIndicadores", new JObject { { "indicador_codigo", "I" + s_sufijo }, { "parametros", new JObject { { "id_subtipoDocumento", s_int_subOt.ToString() } } } }.ToString());

            Assert.Contains(Llamar(HttpMethod.Post, "api/rep/obtenerIndicadores", "{}"), x => (string)x["indicador_codigo"] == "I" + s_sufijo);
            // Other tests of the run add orders too, so the expected NUE count is read from the
            // table at this point.
            Assert.Equal(Sql("SELECT COUNT(*) FROM doc_documento WHERE id_subtipoDocumento = @p0 AND id_estadoTipoDocumento = @p1", s_int_subOt, s_int_nueOt),
                (int)t_jtk["datos"].Single(x => (string)x["estado"] == "NUE")["documentos"]);
            // An unknown indicator code answers a descripcion naming it.
            Assert.Equal("No existe el indicador X" + s_sufijo, (string)Llamar(HttpMethod.Post, "api/rep/ejecutarIndicadores", new JObject { { "indicador_codigo", "X" + s_sufijo } }.ToString())["descripcion"]);
        }

        [Fact]
        public void Formato_y_nombre_de_un_codigo_salen_de_sus_reportes_de_formato()
        {
            // The suffix makes the table name unique, so only this run's format report matches.
            string t_str_tabla = "equ_equipo" + s_sufijo;
            Sql("INSERT INTO rep_reporte (eid, reporte, reporte_codigo, esFormato, tabla) VALUES ('01', 'Formato OT', @p0, 1, @p1); SELECT LAST_INSERT_ID()", "F" + s_sufijo, t_str_tabla);

            JToken t_jtk_formatos = Llamar(HttpMethod.Get, "api/rep/formatoCodigo/" + t_str_tabla + "/7");
            JToken t_jtk_nombre = Llamar(HttpMethod.Get, "api/rep/nombreFormato/" + t_str_tabla + "/7");

            // formatoCodigo answers the codes of the table's format reports in Data.
            Assert.Equal(new[] { "F" + s_sufijo }, t_jtk_formatos["Data"].Select(x => (string)x));
            // nombreFormato joins the report name and the given id with a space: "Formato OT" and
            // 7 give "Formato OT 7".
            Assert.Equal("Formato OT 7", (string)t_jtk_nombre["Data"]);
        }

        [Fact]
        public void Reportes_por_categorias_se_leen_de_la_base_con_el_ajuste_entregado_y_otro_valor_no_esta_implementado()
        {
            // id_categoria 0 makes this a top-level category.
            int t_int_padre = Sql("INSERT INTO rep_categoria (eid, categoria, id_categoria) VALUES ('01', @p0, 0); SELECT LAST_INSERT_ID()", "Cat " + s_sufijo);
            int t_int_hija = Sql("INSERT INTO rep_categoria (eid, categoria, id_categoria) VALUES ('01', 'Hija', @p0); SELECT LAST_INSERT_ID()", t_int_padre);
            // The code "C" plus the suffix fills both reporte_codigo and tabla.
            int t_int_reporte = Sql("INSERT INTO rep_reporte (eid, reporte, reporte_codigo, tabla) VALUES ('01', 'En la hija', @p0, @p0); SELECT LAST_INSERT_ID()", "C" + s_sufijo);
            // The report is linked only to the child category.
            Sql("INSERT INTO rep_reporte_categoria (eid, id_categoria, id_reporte) VALUES ('01', @p0, @p1); SELECT LAST_INSERT_ID()", t_int_hija, t_int_reporte);

            // With the setting at "0", the route must answer StatusCode 500.
            JToken t_jtk_no = ConTipoReportServices("0", () => Llamar(HttpMethod.Get, "api/rep/obtenerReportesXCategorias?codigo=C" + s_sufijo));
            // With the setting back to its normal value, the categories are read from the
            // database.
            JToken t_jtk = Llamar(HttpMethod.Get, "api/rep/obtenerReportesXCategorias?codigo=C" + s_sufijo);

            Assert.Equal(500, (int)t_jtk_no["StatusCode"]);
            JToken t_jtk_padre = t_jtk["Data"]["Categorias"].Single(x => (int)x["Id"] == t_int_padre);
            // The parent holds no report itself; the report comes under its child in Hijos.
            Assert.Empty(t_jtk_padre["Reportes"]);
            Assert.Equal("En la hija", (string)t_jtk_padre["Hijos"].Single()["Reportes"].Single()["Reporte"]);
        }

        /// <summary>Runs the call with the setting tipoReportServices set to the value, then puts the setting back.</summary>
        private static JToken ConTipoReportServices(string p_str_valor, Func<JToken> p_fnc_llamada)
        {
            // f_obj_configuracionDeLaAplicacion gives the configuration whose AppSettings this
            // helper changes.
            var t_kvc_ajustes = Ayudas.f_obj_configuracionDeLaAplicacion().AppSettings.Settings;
            // The current value is saved so the finally block can put it back.
            string t_str_antes = t_kvc_ajustes["tipoReportServices"].Value;
            t_kvc_ajustes["tipoReportServices"].Value = p_str_valor;
            try
            {
                return p_fnc_llamada();
            }
            finally
            {
                // Restores the value even if the call throws, so later tests see the setting
                // unchanged.
                t_kvc_ajustes["tipoReportServices"].Value = t_str_antes;
            }
        }

        // ---------------------------------------------------------------------------------------

        private static int Subtipo(string p_str_codigo, int p_int_tipo)
        {
            // Code is the name plus the suffix, and prefix is the name's first letter plus the
            // suffix: "OT" gives code "OT1a2b3c" and prefix "O1a2b3c". Two names sharing a first
            // letter would share a prefix.
            return Sql("INSERT INTO doc_subtipoDocumento (eid, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento) VALUES ('01', @p0, @p1, @p2, @p3); SELECT LAST_INSERT_ID()",
                p_str_codigo, p_str_codigo + s_sufijo, p_str_codigo.Substring(0, 1) + s_sufijo, p_int_tipo);
        }

        private static int Estado(string p_str_codigo, int p_int_tipo)
        {
            // The state's name and code are the same text, for example "NUE".
            return Sql("INSERT INTO doc_estadoTipoDocumento (eid, estadoTipoDocumento, estadoTipoDocumento_codigo, id_tipoDocumento) VALUES ('01', @p0, @p0, @p1); SELECT LAST_INSERT_ID()", p_str_codigo, p_int_tipo);
        }

        private static int Atributo(string p_str_codigo, int p_int_tipo)
        {
            // The attribute type is the given number, and its code is the name plus the suffix.
            return Sql("INSERT INTO cat_atributo (eid, atributo, atributo_codigo, id_tipoAtributo) VALUES ('01', @p0, @p1, @p2); SELECT LAST_INSERT_ID()", p_str_codigo, p_str_codigo + s_sufijo, p_int_tipo);
        }

        /// <summary>A new work order of the test's subtype, made through the API.</summary>
        private static int Ot()
        {
            // The new order starts in NUE through the API, like any order created in
            // Crear_OT_la_numera_en_su_subtipo_y_la_deja_en_estado_nuevo_con_su_historia.
            return (int)Llamar(HttpMethod.Post, "api/docs/ot", Cuerpo("doc_documento_ot", new JObject { { "id_subtipoDocumento", s_int_subOt } }))[0]["id"];
        }

        private static string Cuerpo(string p_str_raiz, JObject p_job_registro)
        {
            // Wraps one record in an array under the given root key, for example
            // {"doc_documento_ot":[{...}]}.
            return new JObject { { p_str_raiz, new JArray(p_job_registro) } }.ToString();
        }

        private static JToken Llamar(HttpMethod p_mtd_metodo, string p_str_ruta, string p_str_cuerpo = null)
        {
            // Every call of this class goes out as s_usuario; GET calls leave the body null.
            return Ayudas.Llamar(p_mtd_metodo, p_str_ruta, s_usuario, p_str_cuerpo);
        }
    }
}
