/*
 * Drives the API's notification, signature, report, attachment, stored-procedure and utility
 * routes end to end: tests seed rows through Ayudas, call a route through Enviar and check the
 * JSON reply against database rows, files or captured mail. Correo runs a local SMTP server on a
 * free port, and Servidores runs a shell script that starts the report and exchange-rate servers;
 * both stop when their using block ends. Usuario, Regla and Correo.Remitente insert the user,
 * bulk-mail rule and sender rows that the routes read. The static constructor runs Ayudas' setup
 * before any test reaches the pipeline.
 */
using System;
using System.Diagnostics;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using Newtonsoft.Json.Linq;
using Stubs;
using Xunit;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// Notifications, signatures, report PDFs, the stored-procedure gateway, report sections and the
    /// exchange rate, through the API's pipeline with the stand-ins of the mail server, the report
    /// server and the exchange-rate service started in-process.
    /// </summary>
    public class UtilidadesTests
    {
        /// <summary>
        /// Root folder of the site from the settings; uploaded attachments land under its archivos
        /// folder and the basic mail reads extra files from archivos/temp, so tests write and read
        /// files there directly.
        /// </summary>
        private static readonly string s_str_sitio = ConfigurationManager.AppSettings["ubicacionSitioPrincipal"];

        [Fact]
        public void Un_correo_basico_sale_por_el_remitente_de_su_regla_con_sus_adjuntos()
        {
            // A fresh mail server per test, so Mensajes sees only what this test sent and Single
            // can check that exactly one message went out.
            using (var correo = new Correo())
            {
                // An empty table and template give a rule used only for its sender, so the basic
                // route has a sender row to send through.
                int regla = Regla(correo.Remitente(), "", "");
                string temporal = Path.Combine(s_str_sitio, "archivos", "temp");
                Directory.CreateDirectory(temporal);
                string identificador = Guid.NewGuid().ToString("N");
                // The file name is "acta__" plus this request's identifier; the assert further
                // down expects it attached as plain "acta.txt", with the double underscore and the
                // identifier dropped from the name.
                File.WriteAllText(Path.Combine(temporal, "acta__" + identificador + ".txt"), "acta firmada");
                // The body is sent in base64, IdEnvioCorreo selects the rule created above, and
                // Archivos carries one inline attachment alongside the file matched through
                // IdentificadorArchivos.
                var cuerpo = new JObject
                {
                    ["Asunto"] = "Orden lista", ["Cuerpo"] = B64("<p>Su orden está lista</p>"), ["Receptores"] = new JArray("cliente@correo.example"),
                    ["Bcc"] = new JArray(), ["ResponderA"] = "ana@correo.example", ["IdEnvioCorreo"] = regla, ["IdRegistroEnvio"] = 5,
                    ["IdentificadorArchivos"] = identificador, ["Archivos"] = new JArray(new JObject { ["Nombre"] = "nota.txt", ["Base64"] = B64("nota") })
                };

                JObject respuesta = JObject.Parse(Enviar(HttpMethod.Post, "api/notificaciones/correo/basic", Usuario(), cuerpo).Item2);

                Assert.Equal(200, (int)respuesta["respuesta"]);
                string mensaje = correo.Mensajes().Single();
                // The server writes the envelope recipients into the saved message, so this header
                // shows who the mail went to.
                Assert.Contains("X-Envelope-To: cliente@correo.example", mensaje);
                Assert.Contains("Subject: Orden lista", mensaje);
                Assert.Contains("filename=nota.txt", mensaje);
                Assert.Contains("filename=acta.txt", mensaje);
            }
        }

        [Fact]
        public void El_envio_masivo_registra_cada_destinatario_y_avisa_el_que_no_tiene_correo()
        {
            using (var correo = new Correo())
            {
                // A random table suffix keeps runs from colliding with tables left by earlier
                // runs.
                string tabla = "prueba_masivo_" + Guid.NewGuid().ToString("N").Substring(0, 8);
                // Row 1 has an address and row 2 has an empty one, so exactly one recipient can be
                // sent.
                Ayudas.Valor($"CREATE TABLE {tabla} (id INT PRIMARY KEY, email VARCHAR(100), nombre VARCHAR(50)); " +
                    $"INSERT INTO {tabla} VALUES (1, 'uno@correo.example', 'Uno'), (2, '', 'Dos')");
                // The template's {nombre} placeholder is filled from the matching column of each
                // row.
                int regla = Regla(correo.Remitente(), tabla, "<p>Hola {nombre}</p>");

                JObject respuesta = JObject.Parse(Enviar(HttpMethod.Post, "api/notificaciones/correo/masivo/" + regla, Usuario(), null).Item2);

                // 402 rather than 200: one recipient without an address marks the whole run as
                // failed even though the other mail went out.
                Assert.Equal(402, (int)respuesta["respuesta"]);
                // Each detail row is read as idObjeto:estado:reintentar, so "1:1:0,2:0:0" means
                // row 1 was sent, row 2 was not, and neither is flagged for retry.
                Assert.Equal("1:1:0,2:0:0", Ayudas.Valor("SELECT GROUP_CONCAT(CONCAT(d.idObjeto, ':', d.estado, ':', d.reintentar) ORDER BY d.idObjeto) " +
                                                "FROM gen_detalleRegistroEnvio d JOIN gen_registroEnvio r ON r.id = d.id_registroEnvio WHERE r.id_envioCorreo = @p0", regla));
                string mensaje = correo.Mensajes().Single();
                // The rule's correoAdicional address from Regla is added to each recipient's
                // envelope.
                Assert.Contains("X-Envelope-To: uno@correo.example, copia@correo.example", mensaje);
                // The message body is base64 encoded, so the rendered template is searched for in
                // that form; "Uno" is the nombre of row 1.
                Assert.Contains(B64("<p>Hola Uno</p>"), mensaje);
            }
        }

        [Fact]
        public void El_envio_masivo_avisa_un_destinatario_fallido_aunque_el_siguiente_salga_bien()
        {
            using (var correo = new Correo())
            {
                string tabla = "prueba_masivo_" + Guid.NewGuid().ToString("N").Substring(0, 8);
                // The failing row now comes first, so the test shows that a later success does not
                // clear the earlier failure from the result.
                Ayudas.Valor($"CREATE TABLE {tabla} (id INT PRIMARY KEY, email VARCHAR(100), nombre VARCHAR(50)); " +
                    $"INSERT INTO {tabla} VALUES (1, '', 'Uno'), (2, 'dos@correo.example', 'Dos')");
                int regla = Regla(correo.Remitente(), tabla, "<p>Hola {nombre}</p>");

                JObject respuesta = JObject.Parse(Enviar(HttpMethod.Post, "api/notificaciones/correo/masivo/" + regla, Usuario(), null).Item2);

                Assert.Equal(402, (int)respuesta["respuesta"]);
                // Same encoding as above, with the sent and failed rows swapped.
                Assert.Equal("1:0:0,2:1:0", Ayudas.Valor("SELECT GROUP_CONCAT(CONCAT(d.idObjeto, ':', d.estado, ':', d.reintentar) ORDER BY d.idObjeto) " +
                                                "FROM gen_detalleRegistroEnvio d JOIN gen_registroEnvio r ON r.id = d.id_registroEnvio WHERE r.id_envioCorreo = @p0", regla));
            }
        }

        [Fact]
        public void Recordar_la_clave_descifra_el_enlace_envia_una_clave_temporal_y_obliga_a_cambiarla()
        {
            using (var correo = new Correo())
            {
                // Deactivating every sender leaves the row added next as the only active one, so
                // the recovery mail can only reach this test's server.
                Ayudas.Valor("UPDATE gen_remitenteCorreo SET active = 0");
                correo.Remitente();
                string usuario = Usuario();
                // The key material is the license setting followed by the current UTC time
                // formatted to the hour, as the route is expected to rebuild it at request time.
                string p = ConfigurationManager.AppSettings["licencia"] + DateTime.UtcNow.ToString("yyyyMMddhh");
                // k is the seed encrypted under p, and d is "user|email" encrypted under the seed
                // followed by p; the route has to decrypt k first to get the key for d.
                string k = Cifrar("semilla", p), d = Cifrar(usuario + "|" + usuario + "@correo.example", "semilla" + p);

                // Anonymous call: a null user sends no Authorization header.
                JObject respuesta = JObject.Parse(Enviar(HttpMethod.Get, "api/notificaciones/correo/recordarContrasena?d=" + Uri.EscapeDataString(d) + "&k=" + Uri.EscapeDataString(k), null, null).Item2);

                Assert.True(200 == (int)respuesta["respuesta"], respuesta.ToString());
                // "1:0" means cambiarClave was set to 1 and the stored hash no longer matches
                // "clave", so a new temporary password replaced the old one.
                Assert.Equal("1:0", Ayudas.Valor("SELECT CONCAT(cambiarClave, ':', clave = SHA2('clave', 256)) FROM seg_usuario WHERE usuario = @p0", usuario));
                Assert.Contains("X-Envelope-To: " + usuario + "@correo.example", correo.Mensajes().Single());
            }
        }

        [Fact]
        public void Una_firma_de_reporte_se_guarda_y_se_devuelve_como_imagen()
        {
            string usuario = Usuario();
            // Arbitrary bytes; the download must return them unchanged.
            byte[] imagen = { 0x89, 0x50, 0x4E, 0x47, 1, 2, 3 };
            // The image is nested under "firma" with its media type and encoding, next to the
            // report id.
            var firma = new JObject { ["id_reporte"] = 15, ["firma"] = new JObject { ["firma"] = Convert.ToBase64String(imagen), ["formato"] = "image/png", ["codificacion"] = "base64" } };

            int idFirma = (int)JObject.Parse(Enviar(HttpMethod.Post, "api/fir/firmarReporte", usuario, firma).Item2)["id"];
            var respuesta = Enviar(HttpMethod.Get, "api/fir/obtener/idFirma/" + idFirma, usuario, null);

            Assert.True(idFirma > 0);
            // Item3 holds the raw response bytes, so the stored image is compared byte for byte.
            Assert.Equal(imagen, respuesta.Item3);
            // The same route without the firma object must be refused with 400.
            JObject sinFirma = JObject.Parse(Enviar(HttpMethod.Post, "api/fir/firmarReporte", usuario, new JObject { ["id_reporte"] = 15 }).Item2);
            Assert.Equal(400, (int)sinFirma["respuesta"]);
        }

        [Fact]
        public void Los_pdf_vienen_del_servidor_de_reportes_con_lo_que_se_pidio()
        {
            // Only the report server is needed here, so no rates file is passed.
            using (new Servidores(null))
            {
                string codigo = "R" + Guid.NewGuid().ToString("N").Substring(0, 8);
                // A report row with a random code; LAST_INSERT_ID in the same batch returns its id
                // for the second route.
                int idReporte = Convert.ToInt32(Ayudas.Valor("INSERT INTO rep_reporte (eid, reporte, reporte_codigo, tabla) VALUES ('01', 'Orden', @p0, 'doc_documento_ot'); SELECT LAST_INSERT_ID();", codigo));
                string usuario = Usuario();

                // documentopdf finds the report by its code and passes each campoReporte entry on
                // as a parameter.
                var documento = JObject.Parse(Enviar(HttpMethod.Post, "api/util/documentopdf", usuario,
                    new JObject { ["reporte_codigo"] = codigo, ["campoReporte"] = new JArray(new JObject { ["campo"] = "id", ["valor"] = "42" }) }).Item2);
                var ssrs = JObject.Parse(Enviar(HttpMethod.Get, $"api/util/reporte/{idReporte}/objeto/7/pdf", usuario, null).Item2);

                // The report server echoes its parameters inside the PDF text, so decoding it as
                // ASCII lets the asserts look for them.
                string pdf = Encoding.ASCII.GetString(Convert.FromBase64String((string)documento["base64"]));
                Assert.StartsWith("%PDF", pdf);
                Assert.Contains("(p_int_idObjeto: 42)", pdf);
                Assert.Contains("(p_int_idReporte: " + idReporte + ")", pdf);
                // The SSRS-style route takes the report id and object id from the path; 7 must
                // reach the server as IdObjeto.
                Assert.Contains("(IdObjeto: 7)", Encoding.ASCII.GetString(Convert.FromBase64String((string)ssrs["base64"])));
            }
        }

        [Fact]
        public void La_descarga_masiva_de_ordenes_cuenta_las_ordenes_del_filtro()
        {
            // The filter id = -1 matches no order, so the count is zero while the process is still
            // reported as started.
            JObject respuesta = JObject.Parse(Enviar(HttpMethod.Post, "api/util/descargaMasiva", Usuario(),
                new JObject { ["reporte_codigo"] = "R", ["campoReporte"] = "id", ["tabla"] = "doc_documento_ot", ["filtro"] = "id = -1" }).Item2);

            Assert.Equal("0", (string)respuesta["resultado"]);
            Assert.Equal("Inicia proceso", (string)respuesta["detalle"]);
        }

        [Fact]
        public void El_reenvio_responde_con_el_error_de_una_peticion_cuyo_archivo_no_existe()
        {
            // A unique path under the temp folder that is never created.
            string ruta = Path.Combine(Path.GetTempPath(), "no-existe-" + Guid.NewGuid().ToString("N") + ".json");
            // Port 1 on loopback is never reached, because reading the missing file fails before
            // any forwarding.
            int peticion = Ayudas.Sql("INSERT INTO gen_peticionReenviar (url, rutaJSON) VALUES ('http://127.0.0.1:1/api', @p0); SELECT LAST_INSERT_ID()", ruta);
            try
            {
                var respuesta = Enviar(HttpMethod.Get, "api/util/reenvio", Usuario(), null);

                Assert.Equal(HttpStatusCode.OK, respuesta.Item1);
                // Single requires that this is the only active pending request, which is why the
                // finally block deactivates it.
                JObject error = (JObject)JArray.Parse(respuesta.Item2).Single();
                Assert.Equal(402, (int)error["respuesta"]);
                Assert.Contains(ruta, (string)error["descripcion"]);
            }
            finally
            {
                // Deactivating keeps this row from showing up in later runs of the forwarding
                // route.
                Ayudas.Sql("UPDATE gen_peticionReenviar SET active = 0 WHERE id = @p0", peticion);
            }
        }

        [Fact]
        public void El_reporte_masivo_se_rechaza_mientras_otro_usuario_tiene_uno_pendiente_y_lo_nombra()
        {
            string otro = Usuario();
            // Setting nombre equal to the user name lets the expected message be built from the
            // user name alone.
            Ayudas.Sql("UPDATE seg_usuario SET nombre = @p0 WHERE usuario = @p0", otro);
            // A pending (esExitosa = 0) reporteMasivo request belonging to another user is what
            // blocks the new request.
            int pendiente = Ayudas.Sql("INSERT INTO seg_registroPeticion (eid, registroPeticion_codigo, esExitosa, id_usuario) SELECT '01', 'reporteMasivo', 0, id FROM seg_usuario WHERE usuario = @p0; SELECT LAST_INSERT_ID()", otro);
            // The resource texts are read from the site's folder, as on the host.
            AppDomain.CurrentDomain.SetData(".appPath", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../SAMMAPI/src/")));
            try
            {
                // A different user asks, so the reply must name the first user, not the caller.
                JObject respuesta = JObject.Parse(Enviar(HttpMethod.Post, "api/util/documentoMasivoZip", Usuario(),
                    new JObject { ["reporte_codigo"] = "R", ["campoReporte"] = "id", ["tabla"] = "doc_documento_ot", ["filtro"] = "id = -1" }).Item2);

                Assert.Equal("El usuario " + otro + " tiene un reporte masivo en proceso; intente de nuevo cuando termine.", (string)respuesta["detalle"]);
            }
            finally
            {
                // Deactivated afterwards so the pending request does not block later tests.
                Ayudas.Sql("UPDATE seg_registroPeticion SET active = 0 WHERE id = @p0", pendiente);
            }
        }

        [Fact]
        public void La_pasarela_de_procedimientos_rechaza_nombres_con_caracteres_especiales_y_ejecuta_con_parametros()
        {
            string usuario = Usuario();

            // The semicolon in the name must make the route refuse the call before anything is
            // run.
            JArray rechazo = JArray.Parse(Enviar(HttpMethod.Get, "api/util/mobsp/sel_x;drop", usuario, null).Item2);
            // Parameters go by name as clave and valor pairs; these select the database version
            // row of the general parameters.
            JArray filas = JArray.Parse(Enviar(HttpMethod.Post, "api/util/mobspParametros", usuario, new JObject
            {
                ["nombreSp"] = "sel_parametroGeneral",
                ["parametros"] = new JArray(new JObject { ["clave"] = "p_config", ["valor"] = "versionbd" }, new JObject { ["clave"] = "p_modulo", ["valor"] = "general" }, new JObject { ["clave"] = "p_eid", ["valor"] = "01" })
            }).Item2);

            Assert.Equal("El nombre del SP no debe contener caracteres especiales", (string)rechazo[0]["descripcion"]);
            Assert.Equal("1.0.0", (string)filas[0]["valor"]);
        }

        [Fact]
        public void El_orden_de_secciones_sigue_la_configuracion_sin_firma_evaluacion_ni_gastos()
        {
            // Replaces any earlier seccionesreporte row so that only this six-entry order applies.
            Ayudas.Valor("DELETE FROM gen_config WHERE config = 'seccionesreporte'; INSERT INTO gen_config (eid, config, modulo, valor) VALUES ('01', 'seccionesreporte', 'ots', '3,8,1,9,11,6')");

            JArray secciones = JArray.Parse(Enviar(HttpMethod.Get, "api/util/mostrarOrden", Usuario(), null).Item2);

            // Only three of the six configured entries come back, in the order shown, so the route
            // drops the others.
            Assert.Equal(new[] { "trabajos", "datosGenerales", "repuestos" }, secciones.Select(s => (string)s["seccion"]));
        }

        [Fact]
        public void Comprimir_logs_lleva_al_zip_los_logs_de_las_subcarpetas()
        {
            // A throwaway site folder holding two log subfolders with one file each.
            string sitio = Path.Combine(Path.GetTempPath(), "sitio-" + Guid.NewGuid().ToString("N"));
            foreach (string carpeta in new[] { "a", "b" })
            {
                Directory.CreateDirectory(Path.Combine(sitio, "plantillas", "logs", carpeta));
                File.WriteAllText(Path.Combine(sitio, "plantillas", "logs", carpeta, carpeta + ".txt"), carpeta);
            }

            // Called directly instead of through a route, with the throwaway folder as the site
            // root and a fixed date.
            new global::Controllers.Utilitario.Utilitario(1, "01", "").f_vd_logComprimir(sitio, "2020-01-01");

            // Exactly one zip is expected in plantillas/ziplogs.
            string zip = Directory.GetFiles(Path.Combine(sitio, "plantillas", "ziplogs")).Single();
            using (var archivo = System.IO.Compression.ZipFile.OpenRead(zip))
                Assert.Equal(new[] { "a.txt", "b.txt" }, archivo.Entries.Select(e => e.Name).OrderBy(n => n));
        }

        [Fact]
        public void La_TRM_del_dia_actualiza_el_cambio_de_la_moneda_configurada()
        {
            // The rates file is passed to the exchange-rate server that Servidores starts.
            string tasas = Path.GetTempFileName();
            // One line: a date three days before today and the rate 4100.5.
            File.WriteAllText(tasas, DateTime.Now.AddDays(-3).ToString("yyyy-MM-dd") + " 4100.5\n");
            using (new Servidores(tasas))
            {
                // A currency whose rate starts at 1, so a change to 4100.5 can only come from the
                // update.
                int moneda = Convert.ToInt32(Ayudas.Valor("INSERT INTO gen_moneda (eid, moneda, moneda_codigo, cambio, fechaModificacion) VALUES ('01', 'Dólar', @p0, 1, '2020-01-01'); SELECT LAST_INSERT_ID();", "USD"));
                // The superfinancieraTrm setting points at this currency's id; any earlier row is
                // removed first.
                Ayudas.Valor("DELETE FROM gen_config WHERE config = 'superfinancieraTrm'; INSERT INTO gen_config (eid, config, modulo, valor) VALUES ('01', 'superfinancieraTrm', 'general', @p0)", moneda.ToString());

                new global::Controllers.Utilitario.Utilitario(1, "01", "").s_actualizarTRM();

                // Compared to two decimal places.
                Assert.Equal(4100.5, Convert.ToDouble(Ayudas.Valor("SELECT cambio FROM gen_moneda WHERE id = @p0", moneda)), 2);
            }
        }

        [Fact]
        public void Un_adjunto_subido_se_lista_con_su_url_y_se_descarga_por_su_id()
        {
            string usuario = Usuario();
            // A random object id keeps the files and rows apart from earlier runs.
            int id = new Random().Next(100000, 999999);
            // Three uploads: plain base64, a data URI marked PRINCIPAL, and text that is not valid
            // base64.
            var adjuntos = new JObject { ["doc_documento_ot"] = new JArray(
                new JObject { ["id"] = id, ["descripcion"] = "Foto", ["base64"] = B64("foto del equipo"), ["nombre"] = "foto.txt" },
                new JObject { ["id"] = id, ["codigo"] = "PRINCIPAL", ["descripcion"] = "Portada", ["base64"] = "data:text/plain;base64," + B64("portada"), ["nombre"] = "portada.txt" },
                new JObject { ["id"] = id, ["descripcion"] = "Dañado", ["base64"] = "%%%", ["nombre"] = "malo.txt" }) };

            JArray subida = JArray.Parse(Enviar(HttpMethod.Post, "api/util/adjunto", usuario, adjuntos).Item2);
            JObject lista = JObject.Parse(Enviar(HttpMethod.Get, $"api/util/adjuntos/doc_documento_ot/{id}", usuario, null).Item2);
            int idArchivo = Convert.ToInt32(Ayudas.Valor("SELECT id FROM gen_archivo WHERE tabla = 'doc_documento_ot' AND idObjeto = @p0 AND principal = 1", id));
            var descarga = Enviar(HttpMethod.Get, "api/util/adjuntos/idArchivo/" + idArchivo, usuario, null);

            // One reply per upload, in order; only the invalid base64 fails with 402.
            Assert.Equal(new[] { 200, 200, 402 }, subida.Select(r => (int)r["respuesta"]));
            // The principal file is stored in a principal subfolder; the failed upload is not
            // listed.
            Assert.Equal(new[] { "archivos/doc_documento_ot/" + id + "/foto.txt", "archivos/doc_documento_ot/" + id + "/principal/portada.txt" },
                lista["archivos"].Select(a => new Uri((string)a["url"]).AbsolutePath.TrimStart('/')));
            // The download returns the decoded content, without the data URI prefix.
            Assert.Equal("portada", descarga.Item2);
            // An id with no file gives 404.
            Assert.Equal(HttpStatusCode.NotFound, Enviar(HttpMethod.Get, "api/util/adjuntos/idArchivo/0", usuario, null).Item1);
        }

        [Fact]
        public void Calcular_tamano_guarda_el_tamano_actual_de_cada_adjunto()
        {
            string usuario = Usuario();
            int id = new Random().Next(100000, 999999);
            // Uploads three bytes ("uno") as the stored size.
            Enviar(HttpMethod.Post, "api/util/adjunto", usuario, new JObject { ["equ_equipo"] = new JArray(new JObject { ["id"] = id, ["descripcion"] = "Manual", ["base64"] = B64("uno"), ["nombre"] = "manual.txt" }) });
            // Rewrites the file on disk to five bytes ("cinco") without going through the API, so
            // only a recount can pick up the new size.
            File.WriteAllText(Path.Combine(s_str_sitio, "archivos", "equ_equipo", id.ToString(), "manual.txt"), "cinco");

            JObject respuesta = JObject.Parse(Enviar(HttpMethod.Post, "api/util/adjunto/calcularTamano", usuario, null).Item2);

            Assert.Equal(200, (int)respuesta["respuesta"]);
            // The stored size now matches the file as it is on disk.
            Assert.Equal(5L, Convert.ToInt64(Ayudas.Valor("SELECT tamano FROM gen_archivo WHERE tabla = 'equ_equipo' AND idObjeto = @p0", id)));
        }

        // ---------------------------------------------------------------------------------------

        /// <summary>
        /// The report server's and the exchange-rate service's stand-ins (stubs/iniciar.sh) on the ports
        /// of the settings, the reports under the folder of ubicacionSitioReportes, in processes of
        /// their own: an HttpListener inside the test process stops answering once some routes ran.
        /// </summary>
        private sealed class Servidores : IDisposable
        {
            /// <summary>
            /// The parent folder of the ubicacionSitioReportes setting, after trimming any trailing
            /// slash; the script gets it as SAMM_RUN.
            /// </summary>
            private readonly string m_str_run = Path.GetDirectoryName(ConfigurationManager.AppSettings["ubicacionSitioReportes"].TrimEnd('/'));

            public Servidores(string p_str_tasas)
            {
                // Binding port 0 makes the OS pick a free port; the listener is stopped so the
                // script can take that port for SMTP.
                var libre = new TcpListener(IPAddress.Loopback, 0);
                libre.Start();
                string smtp = ((IPEndPoint)libre.LocalEndpoint).Port.ToString();
                libre.Stop();
                // Arguments: start, the SMTP port, the report port from urlSAMMReportes, the
                // exchange-rate port from the client endpoint, and the rates file quoted when one
                // is given.
                Iniciar("start " + smtp + " " + new Uri(ConfigurationManager.AppSettings["urlSAMMReportes"]).Port + " " + new Uri(ClienteTrm()).Port +
                        (p_str_tasas == null ? "" : " \"" + p_str_tasas + "\""));
            }

            public void Dispose()
            {
                // Stops the servers that start launched.
                Iniciar("stop");
            }

            private void Iniciar(string p_str_argumentos)
            {
                string guion = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/iniciar.sh"));
                // Standard output is redirected so it can be read to the end before waiting, which
                // keeps a full pipe from stalling the script.
                var inicio = new ProcessStartInfo("bash", "\"" + guion + "\" " + p_str_argumentos) { UseShellExecute = false, RedirectStandardOutput = true };
                inicio.EnvironmentVariables["SAMM_RUN"] = m_str_run;
                using (Process proceso = Process.Start(inicio))
                {
                    proceso.StandardOutput.ReadToEnd();
                    proceso.WaitForExit();
                }
            }
        }

        /// <summary>The SMTP stand-in on a free port, its messages in a folder of its own.</summary>
        private sealed class Correo : IDisposable
        {
            private readonly string m_str_carpeta = Path.Combine(Path.GetTempPath(), "correo-" + Guid.NewGuid().ToString("N"));
            private readonly ServidorCorreo m_servidor;

            public Correo()
            {
                // Same free-port step as in Servidores, but the mail server runs inside the test
                // process.
                var libre = new TcpListener(IPAddress.Loopback, 0);
                libre.Start();
                int puerto = ((IPEndPoint)libre.LocalEndpoint).Port;
                libre.Stop();
                m_servidor = new ServidorCorreo(puerto, m_str_carpeta);
                m_servidor.Iniciar();
            }

            /// <summary>An active sender row pointing at this stand-in; its id.</summary>
            public int Remitente()
            {
                return Convert.ToInt32(Ayudas.Valor("INSERT INTO gen_remitenteCorreo (eid, remitenteCorreo, servidor, puerto, credenciales) VALUES ('01', 'avisos@empresa.example', '127.0.0.1', @p0, 'secreto'); SELECT LAST_INSERT_ID();", m_servidor.Puerto.ToString()));
            }

            public string[] Mensajes()
            {
                // Messages are sorted by file name and read as text.
                return Directory.GetFiles(m_str_carpeta, "*.eml").OrderBy(f => f).Select(File.ReadAllText).ToArray();
            }

            public void Dispose() { m_servidor.Detener(); }
        }

        /// <summary>A bulk-mail rule (code 7_...) of the sender over the table; its id.</summary>
        private static int Regla(int p_int_remitente, string p_str_tabla, string p_str_plantilla)
        {
            return Ayudas.Sql("INSERT INTO gen_envioCorreo (eid, envioCorreo, envioCorreo_codigo, estrategia, tabla, correoAdicional, plantillaAdjunto, cantidadMensajes, id_remitenteCorreo) " +
                              "VALUES ('01', 'Aviso', '7_AVISO', 1, @p0, 'copia@correo.example', @p1, 10, @p2); SELECT LAST_INSERT_ID();", p_str_tabla, p_str_plantilla, p_int_remitente);
        }

        /// <summary>A new user with password "clave"; its name.</summary>
        private static string Usuario()
        {
            // "u" plus ten hex digits, so every test works with a user of its own.
            string usuario = "u" + Guid.NewGuid().ToString("N").Substring(0, 10);
            // The license setting is stored as uid; the e-mail is the user name at correo.example,
            // which the password-recovery test checks.
            Ayudas.Sql("INSERT INTO seg_usuario (uid, eid, usuario, clave, nombre, email, accesoActivo, cambiarClave) VALUES (@p1, '01', @p0, SHA2('clave', 256), 'Prueba', CONCAT(@p0, '@correo.example'), 1, 0)",
                usuario, ConfigurationManager.AppSettings["licencia"]);
            return usuario;
        }

        private static string ClienteTrm()
        {
            // Reads the app config as XML and takes the address of the TcrmServicesInterfacePort
            // endpoint; First throws if no endpoint has that name.
            return System.Xml.Linq.XDocument.Load(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
                .Descendants("endpoint").First(e => (string)e.Attribute("name") == "TcrmServicesInterfacePort").Attribute("address").Value;
        }

        /// <summary>
        /// UTF-8 text to base64, as the routes expect in file and body fields.
        /// </summary>
        private static string B64(string p_str_texto) { return Convert.ToBase64String(Encoding.UTF8.GetBytes(p_str_texto)); }

        /// <summary>AES-256-CBC with the key SHA-256(clave), the IV ahead of the text, in base64: the site's link cipher.</summary>
        private static string Cifrar(string p_str_texto, string p_str_clave)
        {
            using (Aes aes = Aes.Create())
            using (SHA256 sha = SHA256.Create())
            {
                // Hashing the key text gives the 32-byte key that AES-256 needs, whatever the key
                // text's length.
                aes.Key = sha.ComputeHash(Encoding.UTF8.GetBytes(p_str_clave));
                // A new random IV on each call, so the same input encrypts differently every time;
                // it is prepended so the reader can take it back off.
                aes.GenerateIV();
                byte[] plano = Encoding.UTF8.GetBytes(p_str_texto);
                byte[] cifrado = aes.CreateEncryptor().TransformFinalBlock(plano, 0, plano.Length);
                return Convert.ToBase64String(aes.IV.Concat(cifrado).ToArray());
            }
        }

        static UtilidadesTests()
        {
            // Runs once, before any test in this class uses Ayudas or the pipeline.
            Ayudas.s_configuracionAntesDelContexto();
        }

        /// <summary>A call through the pipeline, as the user with password "clave" (none: anonymous). Status, text and bytes.</summary>
        private static Tuple<HttpStatusCode, string, byte[]> Enviar(HttpMethod p_metodo, string p_str_ruta, string p_str_usuario, JToken p_jtk_cuerpo)
        {
            // A null user sends no credentials; otherwise Basic credentials for that user are
            // built. The body is sent as JSON text, or not at all when null.
            Ayudas.Respuesta respuesta = Ayudas.Enviar(p_metodo, p_str_ruta, p_str_usuario == null ? null : Ayudas.Basic(p_str_usuario), p_jtk_cuerpo?.ToString());
            return Tuple.Create(respuesta.Estado, respuesta.Texto, respuesta.Bytes);
        }
    }
}
