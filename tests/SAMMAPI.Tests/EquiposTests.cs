/*
 * Exercises the equipment endpoints under api/equ over HTTP, and certificate values through the
 * controller class directly, against a shared database. The static constructor seeds one admin
 * user, a section and two attributes tied to a random model id, and every test reuses them. Tests
 * add their own equipment and certificates with the helpers at the end, appending the shared
 * suffix to names and codes so runs don't collide. Requests go through Llamar as that admin, raw
 * rows through Sql, and the assertions read the per-item respuesta codes and descripcion messages
 * the API returns.
 */
using System;
using System.Configuration;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net.Http;
using Newtonsoft.Json.Linq;
using samcore.Modelos.Utilitario;
using SAMMAPI.Controllers.Mantenimiento;
using SAMMAPI.Models.DTO.CertificadoValor;
using Xunit;
using static SAMMAPI.Tests.Ayudas;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// Equipment (api/equ): records by serial, attribute values, events, checklist and the
    /// fields of a model, and certificates. Models and attributes are made with SQL;
    /// every serial and code carries a fresh suffix.
    /// </summary>
    public class EquiposTests
    {
        /// <summary>
        /// Static initializers run in textual order, so the suffix exists before s_admin and the
        /// attribute codes use it. It is the first eight hex characters of a GUID.
        /// </summary>
        private static readonly string s_sufijo = Guid.NewGuid().ToString("N").Substring(0, 8);
        private static readonly string s_admin = "admin_" + s_sufijo;
        /// <summary>
        /// The model id is drawn at random rather than inserted up front, so attribute links and
        /// equipment rows point at it before any cat_catalogo_equipo row exists.
        /// </summary>
        private static readonly int s_int_modelo = new Random().Next(100000, 900000);
        /// <summary>
        /// Assigned in the static constructor, which runs after the initializers above and before
        /// any test touches the class.
        /// </summary>
        private static readonly int s_int_color, s_int_temperatura;

        static EquiposTests()
        {
            // Creates the user that every Llamar call in this class authenticates as; the returned
            // id is not kept, and the zip test looks it up again by name.
            Sql("INSERT INTO seg_usuario (eid, usuario, nombre) VALUES ('01', @p0, @p1); SELECT LAST_INSERT_ID()", s_admin, s_admin);
            int t_int_seccion = Sql("INSERT INTO cat_seccionAtributo (eid, seccionAtributo, orden) VALUES ('01', 'General', 1); SELECT LAST_INSERT_ID()");
            // Color is a characteristic (esVariable 0) at order 1 and Temperatura a variable
            // (esVariable 1) at order 2; the campos and checklist tests depend on this order.
            s_int_color = Atributo("Color", 0, t_int_seccion, 1);
            s_int_temperatura = Atributo("Temperatura", 1, t_int_seccion, 2);
            // Both options point at Color, inserted in order Rojo then Azul, which the checklist
            // test expects back in that order. The trailing SELECT 0 gives the statement a value
            // to return, as the id-returning inserts get from LAST_INSERT_ID.
            Sql("INSERT INTO equ_opcionAtributo (eid, opcionAtributo, id_atributo, orden) VALUES ('01', 'Rojo', @p0, 1), ('01', 'Azul', @p0, 2); SELECT 0", s_int_color);
        }

        // ---------------------------------------------------------------------------------------
        // equipment
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Equipo_se_crea_se_actualiza_por_su_serial_y_se_consulta_con_sus_valores()
        {
            string t_str_serial = "S-" + s_sufijo;
            // One POST carries two items, and the response holds one result per item in the same
            // order: the second lacks equipo_serial.
            JToken t_jtk_creados = Llamar(HttpMethod.Post, "api/equ/equipo", s_admin, Equipos(
                new JObject { { "equipo", "Compresor" }, { "equipo_serial", t_str_serial }, { "id_catalogo_equipo", s_int_modelo } },
                new JObject { { "equipo", "Sin serial" } }));
            // The PUT matches rows by serial rather than id; the second serial was never created,
            // so it should answer 404.
            JToken t_jtk_actualizados = Llamar(HttpMethod.Put, "api/equ/equipo", s_admin, Equipos(
                new JObject { { "equipo_serial", t_str_serial }, { "ubicacion", "Bodega" } },
                new JObject { { "equipo_serial", "NO-" + s_sufijo } }));

            Assert.Equal(new[] { 200, 400 }, t_jtk_creados.Select(x => (int)x["respuesta"]));
            Assert.Equal("El campo equipo_serial es obligatorio", (string)t_jtk_creados[1]["descripcion"]);
            Assert.Equal(new[] { 200, 404 }, t_jtk_actualizados.Select(x => (int)x["respuesta"]));
            // The model row is inserted only now, with manejaHorometro set, so the later GET can
            // join it and report that flag.
            Sql("INSERT INTO cat_catalogo_equipo (id, eid, manejaHorometro) VALUES (@p0, '01', 1); SELECT 0", s_int_modelo);
            // The folder is built from the ubicacionSitioPrincipal setting plus the new equipment
            // id; it is emptied first so files from a previous run don't change what the GET
            // returns.
            string t_str_carpeta = Path.Combine(ConfigurationManager.AppSettings["ubicacionSitioPrincipal"], "archivos", "equ_equipo", t_jtk_creados[0]["id"].ToString(), "principal");
            if (Directory.Exists(t_str_carpeta)) Directory.Delete(t_str_carpeta, true);
            Directory.CreateDirectory(t_str_carpeta);
            // The three bytes written here are what the imagen assertion below checks.
            File.WriteAllBytes(Path.Combine(t_str_carpeta, "foto.png"), new byte[] { 1, 2, 3 });
            // conForeignIds=true is what makes id_catalogo.equipo come back; values such as
            // ubicacion arrive wrapped in an object with a valor field.
            JToken t_jtk_equipo = Llamar(HttpMethod.Get, "api/equ/equipo/" + t_str_serial + "?conForeignIds=true", s_admin)["equ_equipo"];
            Assert.Equal((int)t_jtk_creados[0]["id"], (int)t_jtk_equipo["id"]);
            Assert.Equal("Bodega", (string)t_jtk_equipo["ubicacion"]["valor"]);
            Assert.Equal("metadata_eid", (string)t_jtk_equipo["eid"]["recurso"]);
            Assert.Equal(s_int_modelo, (int)t_jtk_equipo["id_catalogo.equipo"]);
            Assert.True((bool)t_jtk_equipo["manejaHorometro"]);
            Assert.Equal("AQID", (string)t_jtk_equipo["imagen"]);
            // The same GET without conForeignIds returns a null for the foreign key.
            Assert.Null(Llamar(HttpMethod.Get, "api/equ/equipo/" + t_str_serial, s_admin)["equ_equipo"]["id_catalogo.equipo"]);
        }

        [Fact]
        public void Consultar_un_serial_que_no_existe_responde_noexist()
        {
            // The suffix ensures this serial was never created, even by the PUT in the first test.
            JToken t_jtk = Llamar(HttpMethod.Get, "api/equ/equipo/NO-" + s_sufijo, s_admin);

            Assert.Equal(404, (int)t_jtk["respuesta"]);
        }

        // ---------------------------------------------------------------------------------------
        // fields, attribute values, checklist, events
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Campos_del_modelo_son_sus_atributos_en_orden_y_la_consulta_los_filtra()
        {
            // With no filter, both attributes linked to the model come back ordered by their link
            // orden.
            Assert.Equal(new[] { "Color", "Temperatura" }, Llamar(HttpMethod.Get, "api/equ/campos/" + s_int_modelo, s_admin)["campos"].Select(x => (string)x["atributo"]));
            // esVariable=1 drops Color, and noEsColumna=1 leaves Temperatura, so exactly one field
            // remains.
            Assert.Equal(new[] { "Temperatura" }, Llamar(HttpMethod.Get, "api/equ/campos/" + s_int_modelo + "?esVariable=1&noEsColumna=1", s_admin)["campos"].Select(x => (string)x["atributo"]));
            // A non-numeric model segment is rejected with 400 instead of returning an empty list.
            Assert.Equal(400, (int)Llamar(HttpMethod.Get, "api/equ/campos/modelo", s_admin)["respuesta"]);
        }

        [Fact]
        public void La_caracteristica_reemplaza_su_valor_la_variable_acumula_lecturas_y_el_checklist_muestra_la_ultima()
        {
            int t_int_equipo = Equipo("C");
            // Saving a characteristic twice should leave one row holding the last value, while
            // registering a variable twice keeps both readings.
            foreach (string t_str_valor in new[] { "Rojo", "Azul" })
                Llamar(HttpMethod.Post, "api/equ/guardarCaracteristica", s_admin, Valor(t_int_equipo, s_int_color, t_str_valor));
            foreach (string t_str_valor in new[] { "70", "71.5" })
                Llamar(HttpMethod.Post, "api/equ/registrarVariable", s_admin, Valor(t_int_equipo, s_int_temperatura, t_str_valor));
            // The body has no id_equipo, so the endpoint rejects it with a message naming that
            // field.
            JToken t_jtk_sinEquipo = Llamar(HttpMethod.Post, "api/equ/registrarVariable", s_admin, new JObject { { "id_atributo", s_int_temperatura } }.ToString());

            Assert.Equal(1, Sql("SELECT COUNT(*) FROM equ_equipoAtributo WHERE id_equipo = @p0 AND id_atributo = @p1", t_int_equipo, s_int_color));
            Assert.Equal(2, Sql("SELECT COUNT(*) FROM equ_equipoAtributo WHERE id_equipo = @p0 AND id_atributo = @p1", t_int_equipo, s_int_temperatura));
            Assert.Equal("El campo id_equipo es obligatorio", (string)t_jtk_sinEquipo["descripcion"]);
            // The checklist returns one entry per attribute, Color first; vrDefecto holds the
            // latest value for each, Azul and 71.5.
            JToken t_jtk_checklist = Llamar(HttpMethod.Get, "api/equ/checklist/" + t_int_equipo, s_admin);
            Assert.Equal(new[] { "Azul", "71.5" }, t_jtk_checklist.Select(x => (string)x["vrDefecto"]));
            Assert.Equal(new[] { "Rojo", "Azul" }, t_jtk_checklist[0]["opciones"].Select(x => (string)x["opcion"]));
        }

        [Fact]
        public void Evento_registra_su_duracion_y_el_horometro_del_equipo_y_rechaza_equipo_ajeno_o_fin_antes_del_inicio()
        {
            int t_int_equipo = Equipo("E");
            // Three events in one body: a valid one lasting from 17:00 to 18:30 with a meter
            // reading, one with equipment id 0, and one whose end precedes its start.
            string t_str_cuerpo = new JObject { { "dis_evento", new JArray(
                new JObject { { "evento", "Parada" }, { "evento_codigo", "EV1" + s_sufijo }, { "id_equipo", t_int_equipo }, { "Inicio", "2026-04-26T17:00:00" }, { "Fin", "2026-04-26T18:30:00" }, { "horometro", 1300 } },
                new JObject { { "evento", "Otro" }, { "id_equipo", 0 } },
                new JObject { { "evento", "Al reves" }, { "id_equipo", t_int_equipo }, { "Inicio", "2026-04-26T18:00:00" }, { "Fin", "2026-04-26T17:00:00" } }) } }.ToString();

            JToken t_jtk = Llamar(HttpMethod.Post, "api/equ/evento", s_admin, t_str_cuerpo);

            // Results come back per event, in order: 200, then 404 for the unknown equipment, then
            // 400 for the reversed times.
            Assert.Equal(new[] { 200, 404, 400 }, t_jtk.Select(x => (int)x["respuesta"]));
            // Saving the valid event also writes its horometro value into the equipment's current
            // meter.
            Assert.Equal(1300, Sql("SELECT horometroActual FROM equ_equipo WHERE id = @p0", t_int_equipo));
            JToken t_jtk_eventos = Llamar(HttpMethod.Get, "api/equ/evento/campos?id_equipo=" + t_int_equipo, s_admin)["dis_evento"];
            // Only the valid event was stored; its 1.5 hours come back as a time of day, 01:30, on
            // a fixed base date.
            Assert.Equal("1900-01-01T01:30:00", t_jtk_eventos.Single()["duracion_hh"].ToObject<DateTime>().ToString("s"));
        }

        // ---------------------------------------------------------------------------------------
        // certificates
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Certificados_de_una_sucursal_y_de_sus_equipos_con_su_estado_por_paginas()
        {
            // Name and code of the branch are both the suffixed text.
            int t_int_sucursal = Sql("INSERT INTO ter_sucursal (eid, sucursal, sucursal_codigo) VALUES ('01', @p0, @p0); SELECT LAST_INSERT_ID()", "Planta " + s_sufijo);
            int t_int_equipo = Equipo("K", t_int_sucursal);
            // The certificate lasts 365 days, which drives the status and days-left assertions
            // below.
            int t_int_certificado = (int)Llamar(HttpMethod.Post, "api/equ/certificado/crear", s_admin, new JObject { { "equ_certificado", new JArray(
                new JObject { { "certificado", "Motor " + s_sufijo }, { "dias", 365 } }) } }.ToString())[0]["id"];
            // Links the certificate to the branch and to its equipment; the third link uses the
            // certificate id plus 1000, which the test expects not to exist.
            JToken t_jtk_configuraciones = Llamar(HttpMethod.Post, "api/equ/certificadoConfiguracion/crear", s_admin, new JObject { { "equ_certificadoConfiguracion", new JArray(
                new JObject { { "id_certificado", t_int_certificado }, { "tabla", "ter_sucursal" }, { "idObjeto", t_int_sucursal } },
                new JObject { { "id_certificado", t_int_certificado }, { "tabla", "equ_equipo" }, { "idObjeto", t_int_equipo } },
                new JObject { { "id_certificado", t_int_certificado + 1000 }, { "tabla", "equ_equipo" }, { "idObjeto", t_int_equipo } }) } }.ToString());
            // Only the equipment link gets a value, dated 400 days back: 400 minus 365 days of
            // validity leaves it expired by 35 days, so diasFaltantes is -35 and the state is
            // noVigente.
            Llamar(HttpMethod.Post, "api/equ/certificadoValor/crearMasivo", s_admin, new JObject { { "equ_certificadoValor", new JArray(
                new JObject { { "id_certificadoConfiguracion", (int)t_jtk_configuraciones[1]["id"] }, { "fecha_fh", DateTime.Today.AddDays(-400).ToString("s") } }) } }.ToString());
            // The query starts at the branch and also follows equipo rows whose branch is in
            // idsOrigen; page 2 with size 1 should hold the equipment's record.
            string t_str_consulta = new JObject { { "tablas", new JArray(new JObject { { "origen", "ter_sucursal" }, { "idsOrigen", new JArray(t_int_sucursal) }, { "foraneas", new JArray("equ_equipo") } }) },
                { "pagina", 2 }, { "tamanoPagina", 1 } }.ToString();

            JToken t_jtk = Llamar(HttpMethod.Post, "api/equ/certificadoValor/consultar", s_admin, t_str_consulta);

            Assert.Equal(404, (int)t_jtk_configuraciones[2]["respuesta"]);
            // Two records in total, the branch link and the equipment link, so a page size of 1
            // gives two pages.
            Assert.Equal(2, (int)t_jtk["totalRegistros"]);
            Assert.Equal(2, (int)t_jtk["totalPaginas"]);
            JToken t_jtk_item = t_jtk["datos"].Single();
            Assert.Equal("K" + s_sufijo, (string)t_jtk_item["objeto"]);
            Assert.Equal("noVigente", (string)t_jtk_item["estadoCertificado"]);
            Assert.Equal(-35, (int)t_jtk_item["diasFaltantes"]);
        }

        [Fact]
        public void Consultar_certificados_por_una_foranea_sin_la_columna_del_origen_es_un_error_de_esquema()
        {
            // dis_evento is listed as a foreign table of ter_sucursal but has no id_sucursal
            // column, so the query fails before reading data.
            string t_str_consulta = new JObject { { "tablas", new JArray(new JObject { { "origen", "ter_sucursal" }, { "idsOrigen", new JArray(1) }, { "foraneas", new JArray("dis_evento") } }) } }.ToString();

            JToken t_jtk = Llamar(HttpMethod.Post, "api/equ/certificadoValor/consultar", s_admin, t_str_consulta);

            Assert.Equal(400, (int)t_jtk[0]["respuesta"]);
            Assert.Equal("La tabla dis_evento no tiene la columna id_sucursal", (string)t_jtk[0]["descripcion"]);
        }

        [Fact]
        public void El_zip_lleva_el_archivo_de_cada_certificado_consultado_y_omite_los_que_no_tienen()
        {
            // Prepares the application configuration before the controller class is used directly
            // rather than over HTTP.
            s_configuracionDeLaAplicacion();
            int t_int_usuario = Sql("SELECT id FROM seg_usuario WHERE usuario = @p0", s_admin);
            int t_int_equipo = Equipo("Z");
            int t_int_certificado = Sql("INSERT INTO equ_certificado (eid, certificado) VALUES ('01', 'Zip'); SELECT LAST_INSERT_ID()");
            // The controller is built with the admin's id and the same eid '01' used by every
            // inserted row.
            var t_cer = new CertificadoValor(t_int_usuario, "01", "u");
            // Each pass adds its own configuration for the same equipment: the first saves a value
            // with a file, the second a value through the JSON overload with no file.
            foreach (string t_str_archivo in new[] { "a.pdf", null })
            {
                int t_int_configuracion = Sql("INSERT INTO equ_certificadoConfiguracion (eid, id_certificado, tabla, idObjeto) VALUES ('01', @p0, 'equ_equipo', @p1); SELECT LAST_INSERT_ID()", t_int_certificado, t_int_equipo);
                var t_dto = new CertificadoValorDTO { certificadoValor = "Z", id_certificadoConfiguracion = t_int_configuracion, fecha_fh = DateTime.Today };
                if (t_str_archivo != null) Assert.Equal(200, (int)t_cer.f_str_agregarCertificadoValor(t_dto, new ArchivoBaseModel { Nombre = t_str_archivo, Archivo = new byte[] { 1, 2 } }).respuesta);
                else t_cer.f_str_agregarCertificadoValor(new JObject { { "equ_certificadoValor", new JArray(JObject.FromObject(t_dto)) } }.ToString());
            }

            // Querying by the equipment alone covers both values, but the zip should hold one
            // entry, the saved file with a prefix ahead of its original name.
            ArchivoModel t_arc = t_cer.f_obj_descargarZip(new CertificadoValorConsultaDTO { tablas = new System.Collections.Generic.List<CertificadoValorConsultaTablaDTO> {
                new CertificadoValorConsultaTablaDTO { origen = "equ_equipo", idsOrigen = new System.Collections.Generic.List<int> { t_int_equipo } } } });

            using (var t_zip = new ZipArchive(new MemoryStream(t_arc.Contenido)))
                Assert.EndsWith("_a.pdf", t_zip.Entries.Single().Name);
        }

        // ---------------------------------------------------------------------------------------
        // Helpers
        // ---------------------------------------------------------------------------------------

        private static int Atributo(string p_str_nombre, int p_int_esVariable, int p_int_seccion, int p_int_orden)
        {
            // The code gets the suffix so repeated runs don't clash on attribute codes; the
            // returned id is then linked to the shared model.
            int t_int_atributo = Sql("INSERT INTO cat_atributo (eid, atributo, atributo_codigo, esVariable, id_seccionAtributo) VALUES ('01', @p0, @p1, @p2, @p3); SELECT LAST_INSERT_ID()",
                p_str_nombre, p_str_nombre + s_sufijo, p_int_esVariable, p_int_seccion);
            Sql("INSERT INTO cat_catalogo_equipo_atributo (eid, id_atributo, id_catalogo_equipo, orden) VALUES ('01', @p0, @p1, @p2); SELECT 0", t_int_atributo, s_int_modelo, p_int_orden);
            return t_int_atributo;
        }

        private static int Equipo(string p_str_nombre, int p_int_sucursal = 0)
        {
            // Name and serial are both the given letter plus the suffix, which the certificate
            // test matches as objeto. A branch of 0 is passed when the caller gives none.
            return Sql("INSERT INTO equ_equipo (eid, equipo, equipo_serial, `id_catalogo.equipo`, id_sucursal) VALUES ('01', @p0, @p0, @p1, @p2); SELECT LAST_INSERT_ID()",
                p_str_nombre + s_sufijo, s_int_modelo, p_int_sucursal);
        }

        private static string Equipos(params JObject[] p_jobV_equipos)
        {
            // Wraps the items under equ_equipo, the body shape the create and update calls above
            // send.
            return new JObject { { "equ_equipo", new JArray(p_jobV_equipos) } }.ToString();
        }

        private static string Valor(int p_int_equipo, int p_int_atributo, string p_str_valor)
        {
            // Builds the body used by both guardarCaracteristica and registrarVariable, with the
            // value in equipoAtributo.
            return new JObject { { "id_equipo", p_int_equipo }, { "id_atributo", p_int_atributo }, { "equipoAtributo", p_str_valor } }.ToString();
        }
    }
}
