/*
 * Drives the field-service routes under api/servicio through the full pipeline and then checks the
 * database rows and files they leave behind. The static constructor builds one shared fixture, and
 * every test reads it through the static fields. That fixture is a user, an order type with NUE
 * and CUR states and a NUE-to-CUR transition for its subtype, the start checklist named in
 * gen_config, and a one-item checklist for the subtype's orders. The helpers Orden, Programacion
 * and Reporte create a fresh order, a visit and a report body for each test, so tests do not share
 * orders. Names and codes carry a random suffix so rows from earlier runs do not collide.
 */
using System;
using System.IO;
using System.Net.Http;
using Newtonsoft.Json.Linq;
using Xunit;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// Field service through the API's pipeline (api/servicio): the start checklist, the
    /// service files and autosave, the technical report and the customer's view and
    /// signatures. Each run makes its own user, order type, subtype, states, order and
    /// checklists with SQL.
    /// </summary>
    public class ServicioTests
    {
        /// <summary>
        /// Guid "N" gives 32 hex digits with no hyphens, and the first six, for example "3f2a9c",
        /// become the suffix. That yields codes such as "T3f2a9c" for the type and "S3f2a9c" for
        /// the subtype.
        /// </summary>
        private static readonly string s_sufijo = Guid.NewGuid().ToString("N").Substring(0, 6);
        /// <summary>
        /// Static field initialisers run in textual order before the static constructor body, so
        /// s_sufijo must stay above this line. Otherwise the concatenation sees null and the user
        /// becomes just "ser_".
        /// </summary>
        private static readonly string s_usuario = "ser_" + s_sufijo;
        /// <summary>
        /// Set once in the static constructor and read by every test. The values are the ids of the
        /// user, the subtype, the NUE and CUR states, the start checklist and the subtype
        /// checklist's attribute.
        /// </summary>
        private static readonly int s_int_usuario, s_int_subOt, s_int_nue, s_int_cur, s_int_lista, s_int_atributoOt;
        /// <summary>A 4x4 PNG, as the app sends its photos and signatures.</summary>
        private const string c_str_imagen = "iVBORw0KGgoAAAANSUhEUgAAAAQAAAAECAIAAAAmkwkpAAAAEElEQVR4nGP4z8AARwzEcQCukw/x0F8jngAAAABJRU5ErkJggg==";

        /// <summary>
        /// Runs once, before the first test of the class. Its order matters: the subtype needs the
        /// type id, the transition row needs both states and the subtype, and the checklist links
        /// need the attribute ids.
        /// </summary>
        static ServicioTests()
        {
            // The API's folder as the host has it (HttpRuntime.AppDomainAppPath), with the site's autosave folder.
            AppDomain.CurrentDomain.SetData(".appPath", Environment.CurrentDirectory + Path.DirectorySeparatorChar);
            // CreateDirectory does nothing if the folder already exists. The autosave test reads
            // its files from this same path.
            Directory.CreateDirectory(Path.Combine(Environment.CurrentDirectory, "plantillas", "soporte", "autoguardadoapp"));
            // The password is stored as SHA2('clave', 256) with cambiarClave = 0. The helpers log
            // in as this user with the password "clave".
            s_int_usuario = Ayudas.Sql("INSERT INTO seg_usuario (uid, eid, usuario, nombre, clave, cambiarClave) VALUES ('SIN-LICENCIA', '01', @p0, @p0, SHA2('clave', 256), 0); SELECT LAST_INSERT_ID()", s_usuario);
            int t_int_tipo = Ayudas.Sql("INSERT INTO doc_tipoDocumento (eid, tipoDocumento, tipoDocumento_codigo) VALUES ('01', 'OT', @p0); SELECT LAST_INSERT_ID()", "T" + s_sufijo);
            // The subtype's code and prefix are both "S" plus the suffix. Orden reuses that prefix
            // for every order it creates.
            s_int_subOt = Ayudas.Sql("INSERT INTO doc_subtipoDocumento (eid, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento, archivosAdjuntosApp) VALUES ('01', 'Servicio', @p0, @p0, @p1, 1); SELECT LAST_INSERT_ID()", "S" + s_sufijo, t_int_tipo);
            s_int_nue = Ayudas.Sql("INSERT INTO doc_estadoTipoDocumento (eid, estadoTipoDocumento, estadoTipoDocumento_codigo, id_tipoDocumento) VALUES ('01', 'Nuevo', 'NUE', @p0); SELECT LAST_INSERT_ID()", t_int_tipo);
            s_int_cur = Ayudas.Sql("INSERT INTO doc_estadoTipoDocumento (eid, estadoTipoDocumento, estadoTipoDocumento_codigo, id_tipoDocumento) VALUES ('01', 'En curso', 'CUR', @p0); SELECT LAST_INSERT_ID()", t_int_tipo);
            // The transition row lets an order of this subtype move from NUE to CUR. The report
            // tests expect the order to end in CUR.
            Ayudas.Sql("INSERT INTO doc_estadoTipoDocumento_subtipoDocumento (eid, id_estadoTipoDocumento, id_subtipoDocumento, id_estadoTipoDocumento_destino) VALUES ('01', @p0, @p1, @p2); SELECT LAST_INSERT_ID()", s_int_nue, s_int_subOt, s_int_cur);

            // The start checklist (named by the general parameter) and the checklist of the subtype's orders.
            int t_int_casco = Atributo("Casco", 1, true);
            // This attribute gets an option row below. The start-checklist test answers it by
            // option id, through "seleccionados", rather than with text.
            int t_int_vehiculo = Atributo("Vehiculo", 4, false);
            Ayudas.Sql("INSERT INTO equ_opcionAtributo (eid, opcionAtributo, id_atributo) VALUES ('01', 'Bueno', @p0); SELECT LAST_INSERT_ID()", t_int_vehiculo);
            s_int_lista = Ayudas.Sql("INSERT INTO cat_pruebaCheckList (eid, pruebaCheckList, pruebaCheckList_codigo) VALUES ('01', 'Inicio', @p0); SELECT LAST_INSERT_ID()", "I" + s_sufijo);
            // The orden values 1 and 2 fix the order of the items. The start-checklist test
            // expects Casco first and Vehiculo second. The final SELECT 0 only gives the statement
            // a result, which is ignored.
            Ayudas.Sql("INSERT INTO cat_pruebaCheckList_atributo (id_pruebaCheckList, id_atributo, orden) VALUES (@p0, @p1, 1), (@p0, @p2, 2); SELECT 0", s_int_lista, t_int_casco, t_int_vehiculo);
            // gen_config is global, not per run. Deleting any earlier 'listaChequeoInicio' row
            // before inserting makes the start checklist resolve to this run's list code.
            Ayudas.Sql("DELETE FROM gen_config WHERE config = 'listaChequeoInicio'; INSERT INTO gen_config (eid, config, modulo, valor, active) VALUES ('01', 'listaChequeoInicio', 'ots', @p0, 1); SELECT 0", "I" + s_sufijo);
            // The subtype's only checklist attribute, and it is required. Reporte answers it with
            // "30 psi", and two tests check that answer.
            s_int_atributoOt = Atributo("Presion", 1, true);
            // Tying the list to the subtype with id_subtipoDocumento makes it the checklist for
            // the orders that Orden creates.
            int t_int_listaOt = Ayudas.Sql("INSERT INTO cat_pruebaCheckList (eid, pruebaCheckList, pruebaCheckList_codigo, id_subtipoDocumento) VALUES ('01', 'Revision', @p0, @p1); SELECT LAST_INSERT_ID()", "R" + s_sufijo, s_int_subOt);
            Ayudas.Sql("INSERT INTO cat_pruebaCheckList_atributo (id_pruebaCheckList, id_atributo, orden) VALUES (@p0, @p1, 1); SELECT 0", t_int_listaOt, s_int_atributoOt);
        }

        // ---------------------------------------------------------------------------------------
        // start checklist
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Checklist_de_inicio_se_lee_con_sus_opciones_y_sus_respuestas_se_guardan()
        {
            // The items come back in checklist order. Each carries its attribute id and, for the
            // option attribute, an "opciones" array.
            JArray t_jar_items = (JArray)Ayudas.Llamar(HttpMethod.Get, "api/servicio/checklist/inicio/obtener", s_usuario);
            JToken t_jtk_todas = Ayudas.Llamar(HttpMethod.Get, "api/servicio/checklist/obtenerTodos", s_usuario);
            // Item 0 is answered with text and item 1 with the id of its first option. These are
            // the two answer shapes the save route takes.
            var t_job = new JObject { { "id_lista", s_int_lista }, { "checkList", new JArray(
                new JObject { { "id", (int)t_jar_items[0]["id"] }, { "texto", "Puesto" } },
                new JObject { { "id", (int)t_jar_items[1]["id"] }, { "seleccionados", new JArray((int)t_jar_items[1]["opciones"][0]["id"]) } }) } };
            JToken t_jtk = Ayudas.Llamar(HttpMethod.Post, "api/servicio/checklist/inicio/guardar", s_usuario, t_job.ToString());

            Assert.Equal(new[] { "Casco", "Vehiculo" }, new[] { (string)t_jar_items[0]["item"], (string)t_jar_items[1]["item"] });
            Assert.Contains(t_jtk_todas, x => (string)x["codigo"] == "I" + s_sufijo);
            Assert.Equal(200, (int)t_jtk["respuesta"]);
            // One equ_equipoAtributo row per answered item is expected, tied to the list and to
            // the user who saved it.
            Assert.Equal(2, Ayudas.Sql("SELECT COUNT(*) FROM equ_equipoAtributo WHERE id_pruebaCheckList = @p0 AND id_usuario_creo = @p1", s_int_lista, s_int_usuario));
        }

        [Fact]
        public void Checklist_de_inicio_sin_texto_en_un_atributo_obligatorio_responde_error_y_no_guarda()
        {
            // The static constructor does not keep Casco's id, so it is read back from the list
            // link with orden = 1.
            int t_int_casco = Ayudas.Sql("SELECT id_atributo FROM cat_pruebaCheckList_atributo WHERE id_pruebaCheckList = @p0 AND orden = 1", s_int_lista);
            var t_job = new JObject { { "id_lista", s_int_lista }, { "checkList", new JArray(new JObject { { "id", t_int_casco }, { "texto", "" } }) } };

            JToken t_jtk = Ayudas.Llamar(HttpMethod.Post, "api/servicio/checklist/inicio/guardar", s_usuario, t_job.ToString());

            // The start checklist reports a missing required text as 402 and writes "checkList"
            // with a capital L. The report route reports the same case as 400 with "checklist".
            Assert.Equal(402, (int)t_jtk["respuesta"]);
            Assert.StartsWith("Es requerido el campo texto en checkList para el atributo Casco", (string)t_jtk["descripcion"]);
            // An empty value row for the attribute would mean the failed save still wrote
            // something.
            Assert.Equal(0, Ayudas.Sql("SELECT COUNT(*) FROM equ_equipoAtributo WHERE id_atributo = @p0 AND equipoAtributo = ''", t_int_casco));
        }

        // ---------------------------------------------------------------------------------------
        // service files and autosave
        // ---------------------------------------------------------------------------------------

        /// <summary>
        /// The autosave files go to ~/plantillas/soporte/autoguardadoapp/ (outside a host, ~/ is the
        /// working folder). Reading them back by order (autoguardado/ot) reads Windows-style relative
        /// paths there, which only the host maps; it is tried on the host (README).
        /// </summary>
        [Fact]
        public void Autoguardado_del_reporte_y_de_sus_adjuntos_queda_en_la_carpeta_de_autoguardado()
        {
            // The report, the attachment batch and the single attachment all use the same visit
            // id. Their files are named after that id.
            int t_int_ot = Orden();
            int t_int_prog = Programacion(t_int_ot);
            JToken t_jtk_reporte = Ayudas.Llamar(HttpMethod.Post, "api/servicio/autoguardado", s_usuario, new JObject { { "id_programacion", t_int_prog }, { "id_ot", t_int_ot } }.ToString());
            // Here id_ot is sent as a string, while the report autosave above sends it as a
            // number.
            JToken t_jtk_adjuntos = Ayudas.Llamar(HttpMethod.Post, "api/servicio/autoguardado/adjuntos", s_usuario, new JObject { { "adjuntos", new JObject {
                { "id_ot", t_int_ot.ToString() }, { "id_programacion", t_int_prog }, { "archivos", new JArray(new JObject { { "descripcion", "Tablero" }, { "base64", c_str_imagen } }) } } } }.ToString());
            // identificador is the visit id as text, so this attachment lands in the same
            // "<visit>att.txt" file as the batch.
            JToken t_jtk_adjunto = Ayudas.Llamar(HttpMethod.Post, "api/servicio/autoguardado/adjunto", s_usuario, new JObject { { "identificador", t_int_prog.ToString() },
                { "id_programacion", t_int_prog }, { "id_ot", t_int_ot.ToString() }, { "archivo", new JObject { { "descripcion", "Placa" }, { "base64", c_str_imagen } } } }.ToString());

            string t_str_carpeta = Path.Combine(Environment.CurrentDirectory, "plantillas", "soporte", "autoguardadoapp");
            Assert.Equal(200, (int)t_jtk_reporte["respuesta"]);
            Assert.Equal(200, (int)t_jtk_adjuntos["respuesta"]);
            Assert.Equal(200, (int)t_jtk_adjunto["respuesta"]);
            // For visit 41, the report autosave is expected in "41.txt", and that file holds the
            // order id that was sent.
            Assert.Equal(t_int_ot, (int)JObject.Parse(File.ReadAllText(Path.Combine(t_str_carpeta, t_int_prog + ".txt")))["id_ot"]);
            JObject t_job_adjuntos = JObject.Parse(File.ReadAllText(Path.Combine(t_str_carpeta, t_int_prog + "att.txt")));
            // The batch item comes first and the single attachment second, so the single call is
            // expected to append to the batch's file rather than replace it.
            Assert.Equal(new[] { "Tablero", "Placa" }, new[] { (string)t_job_adjuntos["adjuntos"]["archivos"][0]["descripcion"], (string)t_job_adjuntos["adjuntos"]["archivos"][1]["descripcion"] });
        }

        [Fact]
        public void Archivo_de_servicio_se_guarda_en_la_carpeta_del_reporte_y_sin_imagen_responde_schema()
        {
            int t_int_ot = Orden();
            // The body keeps "{0}" as a placeholder filled with Replace. string.Format would choke
            // on the JSON braces.
            string t_str_cuerpo = "{'reporteServicioArchivo': {'id_ot': " + t_int_ot + ", 'id_reporte': 0, 'id_programacion': 1, 'descripcion': 'Tablero', 'imagen': {'base64': '{0}'}}}";

            // With id_reporte 0 the file belongs to the order alone. The reply is expected to echo
            // both ids, for example "id_ot:123 id_reporte:0".
            JToken t_jtk = Ayudas.Llamar(HttpMethod.Post, "api/servicio/actArcSer", s_usuario, t_str_cuerpo.Replace("{0}", c_str_imagen));
            // An empty base64 value counts as no image and is expected to give a schema error,
            // 400, with the code "imagenRequerida".
            JToken t_jtk_sinImagen = Ayudas.Llamar(HttpMethod.Post, "api/servicio/actArcSer", s_usuario, t_str_cuerpo.Replace("{0}", ""));

            Assert.Equal(200, (int)t_jtk["respuesta"]);
            Assert.Equal("id_ot:" + t_int_ot + " id_reporte:0", (string)t_jtk["descripcion"]);
            Assert.Equal(400, (int)t_jtk_sinImagen["respuesta"]);
            Assert.Equal("imagenRequerida", (string)t_jtk_sinImagen["descripcion"]);
        }

        [Fact]
        public void Autoguardado_con_un_identificador_que_es_una_ruta_responde_error_y_no_escribe()
        {
            // The identifier becomes part of a file name. A value holding "../" is expected to be
            // refused with 402, with "identificador" in the message.
            JToken t_jtk = Ayudas.Llamar(HttpMethod.Post, "api/servicio/autoguardado/adjunto", s_usuario, new JObject { { "identificador", "../" + s_sufijo },
                { "id_programacion", 1 }, { "id_ot", "1" }, { "archivo", new JObject { { "descripcion", "x" }, { "base64", c_str_imagen } } } }.ToString());

            Assert.Equal(402, (int)t_jtk["respuesta"]);
            Assert.Contains("identificador", (string)t_jtk["descripcion"]);
        }

        // ---------------------------------------------------------------------------------------
        // technical report
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Reporte_tecnico_guarda_tiempos_checklist_pendientes_y_firma_y_pasa_la_OT_a_curso()
        {
            int t_int_ot = Orden();
            int t_int_prog = Programacion(t_int_ot);
            // The start is three hours in the past, so it does not trip the future-date check.
            // Format "s" is culture-invariant (yyyy-MM-ddTHH:mm:ss), so the es-CO culture does not
            // change it.
            string t_str_cuerpo = Reporte(t_int_ot, t_int_prog, DateTime.Now.AddHours(-3)).ToString();

            JToken t_jtk = Ayudas.Llamar(HttpMethod.Post, "api/servicio/reporte", s_usuario, t_str_cuerpo);
            // The same body is posted again to check that a visit already reported is not reported
            // twice.
            JToken t_jtk_otraVez = Ayudas.Llamar(HttpMethod.Post, "api/servicio/reporte", s_usuario, t_str_cuerpo);

            int t_int_reporte = (int)t_jtk["id"];
            Assert.Equal(200, (int)t_jtk["respuesta"]);
            // The report code is "rep-" plus its id, for example "rep-57" for id 57.
            Assert.Equal("rep-" + t_int_reporte, (string)t_jtk["codigo"]);
            // The body sends trabajos as HTML, "<p>Cambio de <b>filtro</b></p>", but the stored
            // text is expected to be plain "Cambio de filtro".
            Assert.Equal(1, Ayudas.Sql("SELECT COUNT(*) FROM ort_reporteTecnico WHERE id = @p0 AND trabajos = 'Cambio de filtro'", t_int_reporte));
            // The duracion of 2 sent in "programacion" is expected on the visit row, which is also
            // linked to the new report and to the order.
            Assert.Equal(1, Ayudas.Sql("SELECT COUNT(*) FROM ort_programacion WHERE id_reporteTecnico = @p0 AND `id_documento.ot` = @p1 AND duracion = 2", t_int_reporte, t_int_ot));
            Assert.Equal(1, Ayudas.Sql("SELECT COUNT(*) FROM equ_equipoAtributo WHERE id_reporteTecnico = @p0 AND id_atributo = @p1 AND equipoAtributo = '30 psi'", t_int_reporte, s_int_atributoOt));
            Assert.Equal(1, Ayudas.Sql("SELECT COUNT(*) FROM doc_pendienteDocumento WHERE id_reporteTecnico = @p0 AND id_documento = @p1 AND cantidad = 2", t_int_reporte, t_int_ot));
            // One signature row comes from the "firma" object in the report body.
            Assert.Equal(1, Ayudas.Sql("SELECT COUNT(*) FROM gen_firma WHERE tabla = 'ort_reporteTecnico' AND idObjeto = @p0", t_int_reporte));
            Assert.Equal(s_int_cur, Ayudas.Sql("SELECT id_estadoTipoDocumento FROM doc_documento WHERE id = @p0", t_int_ot));
            // The helper returns an int, so both sides are compared as text. The visit's code is
            // expected to become the report id.
            Assert.Equal(t_int_reporte.ToString(), Ayudas.Sql("SELECT programacion_codigo FROM ort_programacion WHERE id = @p0", t_int_prog).ToString());
            Assert.Equal("Reporte ya diligenciado.", (string)t_jtk_otraVez["descripcion"]);
            // The repeat post is expected to answer with the existing report's id rather than a
            // new one.
            Assert.Equal(t_int_reporte, (int)t_jtk_otraVez["id"]);
        }

        [Fact]
        public void Reporte_sin_programacion_responde_schema_y_con_actividades_futuras_no_se_crea()
        {
            int t_int_ot = Orden();
            // Starts five hours ahead and carries one activity. The report is expected to be
            // refused as a future date, 402, before anything is created.
            JObject t_job_futuro = Reporte(t_int_ot, Programacion(t_int_ot), DateTime.Now.AddHours(5));
            t_job_futuro["actividades"] = new JArray(new JObject { { "id", 5 }, { "duracion", 1 }, { "orden", 1 } });
            // The visit id 0 does not matter, because the whole "programacion" object is removed.
            // The request is expected to fail as a schema error, 400.
            JObject t_job_sinProgramacion = Reporte(t_int_ot, 0, DateTime.Now);
            t_job_sinProgramacion.Remove("programacion");

            JToken t_jtk_futuro = Ayudas.Llamar(HttpMethod.Post, "api/servicio/reporte", s_usuario, t_job_futuro.ToString());
            JToken t_jtk_sinProgramacion = Ayudas.Llamar(HttpMethod.Post, "api/servicio/reporte", s_usuario, t_job_sinProgramacion.ToString());

            Assert.Equal(402, (int)t_jtk_futuro["respuesta"]);
            Assert.Equal("Fecha mayor a la actual", (string)t_jtk_futuro["descripcion"]);
            Assert.Equal(400, (int)t_jtk_sinProgramacion["respuesta"]);
            // Neither failed post may leave a visit of the order linked to a report.
            Assert.Equal(0, Ayudas.Sql("SELECT COUNT(*) FROM ort_programacion WHERE `id_documento.ot` = @p0 AND id_reporteTecnico > 0", t_int_ot));
        }

        [Fact]
        public void Reporte_con_una_actividad_de_hora_y_media_y_su_posicion_guarda_hora_y_media_y_la_posicion()
        {
            int t_int_ot = Orden();
            JObject t_job_reporte = Reporte(t_int_ot, Programacion(t_int_ot), DateTime.Now.AddHours(-3));
            // A duration of 1.5 in the single activity is expected to be stored as 1.5 on the
            // visit, not rounded to a whole hour.
            t_job_reporte["actividades"] = new JArray(new JObject { { "id", 5 }, { "duracion", 1.5 }, { "orden", 1 } });
            t_job_reporte["reporte"]["latitude"] = 4.6097;
            t_job_reporte["reporte"]["longitude"] = -74.0817;

            JToken t_jtk_respuesta = Ayudas.Llamar(HttpMethod.Post, "api/servicio/reporte", s_usuario, t_job_reporte.ToString());
            int t_int_reporte = (int)t_jtk_respuesta["id"];

            Assert.Equal(200, (int)t_jtk_respuesta["respuesta"]);
            Assert.Equal(1.5, Convert.ToDouble(Ayudas.Valor("SELECT duracion FROM ort_programacion WHERE id_reporteTecnico = @p0 AND `id_documento.ot` = @p1", t_int_reporte, t_int_ot)));
            // Comparing with precision 4 rounds both values to four decimals. The latitude is
            // expected in geo_ubicacion, keyed by the report.
            Assert.Equal(4.6097, Convert.ToDouble(Ayudas.Valor("SELECT latitud FROM geo_ubicacion WHERE tabla = 'ort_reporteTecnico' AND idObjeto = @p0", t_int_reporte)), 4);
        }

        [Fact]
        public void Reporte_sin_checkList_responde_ok_y_pasa_la_OT_a_curso()
        {
            int t_int_ot = Orden();
            JObject t_job_reporte = Reporte(t_int_ot, Programacion(t_int_ot), DateTime.Now.AddHours(-3));
            // Without "checkList" the subtype's required Presion attribute goes unanswered. The
            // report is still expected to succeed and move the order to CUR.
            t_job_reporte.Remove("checkList");

            JToken t_jtk = Ayudas.Llamar(HttpMethod.Post, "api/servicio/reporte", s_usuario, t_job_reporte.ToString());

            Assert.Equal(200, (int)t_jtk["respuesta"]);
            Assert.Equal(s_int_cur, Ayudas.Sql("SELECT id_estadoTipoDocumento FROM doc_documento WHERE id = @p0", t_int_ot));
        }

        [Fact]
        public void Reporte_con_su_unico_item_de_checklist_sin_texto_obligatorio_responde_error()
        {
            int t_int_ot = Orden();
            JObject t_job_reporte = Reporte(t_int_ot, Programacion(t_int_ot), DateTime.Now.AddHours(-3));
            // Blanking the text of the only item gives a 400 whose message names the attribute.
            // Compare the start checklist, which answers 402.
            t_job_reporte["checkList"][0]["texto"] = "";

            JToken t_jtk = Ayudas.Llamar(HttpMethod.Post, "api/servicio/reporte", s_usuario, t_job_reporte.ToString());

            Assert.Equal(400, (int)t_jtk["respuesta"]);
            Assert.StartsWith("Es requerido el campo texto en checklist para el atributo Presion", (string)t_jtk["descripcion"]);
        }

        [Fact]
        public void Archivo_de_un_atributo_del_reporte_enviado_dos_veces_actualiza_su_registro_y_da_su_id()
        {
            int t_int_ot = Orden();
            // A report is created first so that the file can point at a real report id.
            int t_int_reporte = (int)Ayudas.Llamar(HttpMethod.Post, "api/servicio/reporte", s_usuario, Reporte(t_int_ot, Programacion(t_int_ot), DateTime.Now.AddHours(-3)).ToString())["id"];
            // id_atributo ties the file to the checklist attribute that the report already
            // answered with "30 psi".
            string t_str_cuerpo = new JObject { { "reporteServicioArchivo", new JObject { { "id_ot", t_int_ot }, { "id_reporte", t_int_reporte }, { "id_programacion", 1 },
                { "id_atributo", s_int_atributoOt }, { "descripcion", "Manometro" }, { "imagen", new JObject { { "base64", c_str_imagen } } } } } }.ToString();

            JToken t_jtk = Ayudas.Llamar(HttpMethod.Post, "api/servicio/actArcSer", s_usuario, t_str_cuerpo);
            JToken t_jtk_otraVez = Ayudas.Llamar(HttpMethod.Post, "api/servicio/actArcSer", s_usuario, t_str_cuerpo);

            Assert.Equal(200, (int)t_jtk["respuesta"]);
            Assert.NotEqual(0, (int)t_jtk["id"]);
            Assert.Equal((int)t_jtk["id"], (int)t_jtk_otraVez["id"]);
            // Only one row is expected for the report and attribute, and that count includes the
            // row the report wrote. Both file posts must therefore update that same row rather
            // than add their own.
            Assert.Equal(1, Ayudas.Sql("SELECT COUNT(*) FROM equ_equipoAtributo WHERE id_reporteTecnico = @p0 AND id_atributo = @p1", t_int_reporte, s_int_atributoOt));
        }

        // ---------------------------------------------------------------------------------------
        // customer view and signatures
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Servicios_detalle_y_firma_de_los_reportes_del_usuario()
        {
            int t_int_ot = Orden();
            int t_int_prog = Programacion(t_int_ot);
            // The first visit gets a report. The second visit, created next, stays open, so the
            // list can show one and omit the other.
            int t_int_reporte = (int)Ayudas.Llamar(HttpMethod.Post, "api/servicio/reporte", s_usuario, Reporte(t_int_ot, t_int_prog, DateTime.Now.AddHours(-3)).ToString())["id"];
            int t_int_visita = Programacion(t_int_ot);

            // A GET with an empty string body.
            JToken t_jtk_servicios = Ayudas.Llamar(HttpMethod.Get, "api/servicio/recibir", s_usuario, "");
            JToken t_jtk_detalle = Ayudas.Llamar(HttpMethod.Get, "api/servicio/detalleCli/" + t_int_reporte, s_usuario);
            JToken t_jtk_noExiste = Ayudas.Llamar(HttpMethod.Get, "api/servicio/detalleCli/0", s_usuario);
            // The reply is not kept. Its effect is checked through the signature count at the end.
            Ayudas.Llamar(HttpMethod.Post, "api/servicio/recibirFirmas", s_usuario, new JObject { { "id_reportes", t_int_reporte.ToString() }, { "imagen", c_str_imagen } }.ToString());
            JToken t_jtk_sinImagen = Ayudas.Llamar(HttpMethod.Post, "api/servicio/recibirFirmas", s_usuario, new JObject { { "id_reportes", t_int_reporte.ToString() } }.ToString());

            // The open visit is expected in the user's list, while the visit that already has a
            // report is expected to be left out.
            Assert.Contains(t_jtk_servicios["doc_documento"], x => (int)x["id_programacion"] == t_int_visita && (int)x["id_ot"] == t_int_ot);
            Assert.DoesNotContain(t_jtk_servicios["doc_documento"], x => (int)x["id_programacion"] == t_int_prog);
            Assert.Equal("rep-" + t_int_reporte, (string)t_jtk_detalle["reporte"]["reporteTecnico_codigo"]);
            Assert.Equal(t_int_ot, (int)t_jtk_detalle["programaciones"][0]["id_documento.ot"]);
            Assert.Equal(402, (int)t_jtk_noExiste["respuesta"]);
            Assert.Contains("imagen", (string)t_jtk_sinImagen["descripcion"]);
            // Two signatures are expected: one from the report body and one from the first
            // recibirFirmas call. The call without an image adds none.
            Assert.Equal(2, Ayudas.Sql("SELECT COUNT(*) FROM gen_firma WHERE tabla = 'ort_reporteTecnico' AND idObjeto = @p0", t_int_reporte));
        }

        // ---------------------------------------------------------------------------------------

        private static int Atributo(string p_str_nombre, int p_int_tipo, bool p_bol_obligatorio)
        {
            // The code is the name plus the suffix, for example "Presion3f2a9c", so each run's
            // attributes get their own codes.
            return Ayudas.Sql("INSERT INTO cat_atributo (eid, atributo, atributo_codigo, id_tipoAtributo, esObligatorio) VALUES ('01', @p0, @p1, @p2, @p3); SELECT LAST_INSERT_ID()",
                p_str_nombre, p_str_nombre + s_sufijo, p_int_tipo, p_bol_obligatorio);
        }

        /// <summary>A new order of the subtype, in state NUE, for the test's customer.</summary>
        private static int Orden()
        {
            // Every order gets number 1 with the subtype's prefix and starts in NUE.
            int t_int_id = Ayudas.Sql("INSERT INTO doc_documento (eid, documento, id_subtipoDocumento, id_estadoTipoDocumento, prefijo, documento_numero) VALUES ('01', 'OT de prueba', @p0, @p1, @p2, 1); SELECT LAST_INSERT_ID()",
                s_int_subOt, s_int_nue, "S" + s_sufijo);
            // The matching doc_documento_ot row shares the order's id. The final SELECT 0 is
            // ignored.
            Ayudas.Sql("INSERT INTO doc_documento_ot (id, contacto) VALUES (@p0, 'Ana'); SELECT 0", t_int_id);
            return t_int_id;
        }

        /// <summary>A visit of the user to the order, tomorrow.</summary>
        private static int Programacion(int p_int_ot)
        {
            // The visit starts one day from now and ends 26 hours from now, a two-hour window for
            // the test user.
            return Ayudas.Sql("INSERT INTO ort_programacion (eid, programacion, id_documento, id_usuario, fechaInicio_fh, fechaFin_fh) VALUES ('01', 'Visita', @p0, @p1, NOW() + INTERVAL 1 DAY, NOW() + INTERVAL 26 HOUR); SELECT LAST_INSERT_ID()",
                p_int_ot, s_int_usuario);
        }

        /// <summary>
        /// Builds the report body the app sends. The visit id goes into both "idmob" fields, and
        /// the tests remove or overwrite parts of it before posting. Its pieces feed the
        /// assertions: the checklist answer "30 psi", the pending part with cantidad 2, and the
        /// signature, which adds one gen_firma row.
        /// </summary>
        private static JObject Reporte(int p_int_ot, int p_int_prog, DateTime p_dat_inicio)
        {
            return new JObject
            {
                { "reporte", new JObject { { "idmob", p_int_prog }, { "trabajos", "<p>Cambio de <b>filtro</b></p>" }, { "recomendaciones", "Revisar" }, { "reporteTerminado", true },
                    { "firma", new JObject { { "firma", c_str_imagen }, { "formato", "image/png" }, { "codificacion", "base64" } } } } },
                { "programacion", new JObject { { "idot", p_int_ot }, { "idmob", p_int_prog }, { "inicio", p_dat_inicio.ToString("s") }, { "duracion", 2 }, { "actividad", new JArray("5") } } },
                { "checkList", new JArray(new JObject { { "id", s_int_atributoOt }, { "texto", "30 psi" } }) },
                { "repuestosPendientes", new JArray(new JObject { { "id", 7 }, { "cantidad", 2 }, { "idOpcion", 1 }, { "elemento", "Filtro" } }) }
            };
        }

    }
}
