/*
 * Tests the outbound sync routes (api/syn) against a small Python HTTP server that records each
 * request it receives, and the inbound routes under api/cli. Each outbound test builds its own
 * third party, and its own integration point with fields through Punto, or with SQL for other
 * systems. It posts to the sync route through Llamar and then checks the recorded requests and the
 * state row in syn_documentosASincronizar. The server lives for the length of one using block, and
 * disposing it kills the process. The static constructor creates the calling user and an order
 * type with NUE and Completed states, which the inbound tests need.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Net.Sockets;
using Newtonsoft.Json.Linq;
using Xunit;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// The outbound sync engine (api/syn) with the outside systems' stand-in
    /// (stubs/SistemaExterno) started on a free port, and the Click inbound routes (api/cli).
    /// </summary>
    public class SincronizacionTests
    {
        /// <summary>
        /// Six hex digits from a fresh Guid keep each run's codes, nits and names apart.
        /// </summary>
        private static readonly string s_sufijo = Guid.NewGuid().ToString("N").Substring(0, 6);
        private static readonly string s_usuario = "syn_" + s_sufijo;
        /// <summary>
        /// The order type whose NUE and Completed states Ot looks up and the inbound test checks
        /// against.
        /// </summary>
        private static readonly int s_int_tipoOt;

        static SincronizacionTests()
        {
            // The uid is the "licencia" app setting. Access is active, the password is "clave"
            // hashed with SHA2 and cambiarClave is 0, so the inbound test can log in as this user.
            Ayudas.Sql("INSERT INTO seg_usuario (uid, eid, usuario, nombre, clave, accesoActivo, cambiarClave) VALUES (@p1, '01', @p0, @p0, SHA2('clave', 256), 1, 0); SELECT LAST_INSERT_ID()",
                s_usuario, System.Configuration.ConfigurationManager.AppSettings["licencia"]);
            s_int_tipoOt = Ayudas.Sql("INSERT INTO doc_tipoDocumento (eid, tipoDocumento, tipoDocumento_codigo) VALUES ('01', 'OT', @p0); SELECT LAST_INSERT_ID()", "T" + s_sufijo);
            // The second state's code is "Completed", the same text the inbound Task sends as its
            // Status.
            Ayudas.Sql("INSERT INTO doc_estadoTipoDocumento (eid, estadoTipoDocumento, estadoTipoDocumento_codigo, id_tipoDocumento) VALUES ('01', 'Nueva', 'NUE', @p0), ('01', 'Completada', 'Completed', @p0)", s_int_tipoOt);
        }

        // ---------------------------------------------------------------------------------------
        // outbound sync engine
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Sincronizar_envia_los_campos_del_punto_a_su_url_con_credenciales_y_registra_el_estado()
        {
            using (var externo = new SistemaExterno())
            {
                // The nit doubles as the third party's code, for example "900a1b2c3".
                int tercero = Tercero("900" + s_sufijo);
                // The point is only sent for rows matching "active = 1". The {nit} in the url is
                // expected to be replaced with the third party's nit.
                int punto = Punto(externo.Url + "/terceros/{nit}", "active = 1");

                JArray respuesta = (JArray)Llamar("api/syn/sincronizar", new JArray(new JObject { ["idObjeto"] = tercero, ["id_puntoIntegracion"] = punto }));

                Assert.Equal("OK", (string)respuesta[0]["rta"]);
                JObject recibido = (JObject)externo.Recibidos()[0];
                // With suffix "a1b2c3" the server is expected to record the path
                // "/terceros/900a1b2c3".
                Assert.Equal("/terceros/900" + s_sufijo, (string)recibido["path"]);
                Assert.Equal("erp", (string)recibido["usuario"]);
                // The body holds exactly nombre, nit and the fixed pais. Neither the id key field
                // nor the second nit field appears as a body field.
                Assert.Equal(new JObject { ["nombre"] = "Tercero " + s_sufijo, ["nit"] = "900" + s_sufijo, ["pais"] = "CO" }, recibido["cuerpo"]);
                // "1:1" means synchronised after one attempt.
                Assert.Equal("1:1", Estado(tercero, punto));
            }
        }

        [Fact]
        public void Sincronizar_documentos_envia_los_pendientes_y_los_marca()
        {
            using (var externo = new SistemaExterno())
            {
                int tercero = Tercero("800" + s_sufijo);
                int punto = Punto(externo.Url + "/terceros", "");
                // Queues the third party for the point directly in the pending table, which the
                // batch route then reads.
                Ayudas.Sql("INSERT INTO syn_documentosASincronizar (eid, id_documento, id_puntoIntegracion) VALUES ('01', @p0, @p1)", tercero, punto);

                // Sent with no body. Llamar's null-conditional turns a null token into a null
                // body.
                JObject respuesta = (JObject)Llamar("api/syn/sincronizarDocumentos", null);

                // JToken.EqualityComparer compares the JSON deeply, so the entry must match on all
                // three properties.
                Assert.Contains(new JObject { ["id_documento"] = tercero, ["id_puntoIntegracion"] = punto, ["rta"] = "OK" }, (JArray)respuesta["datos"], JToken.EqualityComparer);
                Assert.Equal("1:1", Estado(tercero, punto));
            }
        }

        [Fact]
        public void Un_sistema_que_no_responde_se_reintenta_una_vez_y_queda_pendiente()
        {
            int tercero = Tercero("700" + s_sufijo);
            // PuertoLibre returns a port with its listener already stopped, so nothing answers
            // there and the connection fails.
            int punto = Punto("http://127.0.0.1:" + PuertoLibre() + "/terceros", "");

            // The last route segment matches the point code "cambioEstado" that Punto sets. The
            // body is a bare array of object ids.
            JArray respuesta = (JArray)Llamar("api/syn/sincronizar/" + "cambioEstado", new JArray(tercero));

            Assert.Contains(new JObject { ["id_puntoIntegracion"] = punto, ["idObjeto"] = tercero, ["rta"] = "OK" }, respuesta, JToken.EqualityComparer);
            // "0:2" means not synchronised after two attempts, the first try plus one retry. The
            // reply is still "OK" for the point.
            Assert.Equal("0:2", Estado(tercero, punto));
            Assert.Equal(1, Ayudas.Sql("SELECT resultado LIKE 'Fallo al consumir%' FROM syn_documentosASincronizar WHERE id_documento = @p0 AND id_puntoIntegracion = @p1", tercero, punto));
        }

        [Fact]
        public void Un_punto_inexistente_o_un_objeto_fuera_de_la_condicion_se_informan_sin_enviar()
        {
            int tercero = Tercero("600" + s_sufijo);
            // Port 9 is never contacted. With the condition "active = 0" the object is expected to
            // fail the point's condition before anything is sent.
            int punto = Punto("http://127.0.0.1:9/terceros", "active = 0");

            JArray respuesta = (JArray)Llamar("api/syn/estado", new JArray(
                new JObject { ["id_documento"] = tercero, ["id_puntoIntegracion"] = 0 },
                new JObject { ["id_documento"] = tercero, ["id_puntoIntegracion"] = punto }));

            // Point id 0 matches no point and is reported as an "error|" message.
            Assert.Equal("error|No existe el punto de integración con id = 0", (string)respuesta[0]["rta"]);
            Assert.Equal("error|El punto de integración con id = " + punto + " no cumple con las condiciones configuradas", (string)respuesta[1]["rta"]);
            // "" means no row was written for the object at the point, so nothing was queued or
            // sent.
            Assert.Equal("", Estado(tercero, punto));
        }

        [Fact]
        public void Un_campo_de_dos_columnas_llega_como_un_solo_valor()
        {
            using (var externo = new SistemaExterno())
            {
                // The code and the nit differ here ("CA" and "NA" plus the suffix), so the test
                // can tell which column comes first in the joined field.
                int tercero = Ayudas.Sql("INSERT INTO ter_tercero (eid, tercero, tercero_codigo, tercero_nit) VALUES ('01', @p0, @p1, @p2); SELECT LAST_INSERT_ID()", "Tercero " + s_sufijo, "CA" + s_sufijo, "NA" + s_sufijo);
                int punto = Punto(externo.Url + "/terceros", "");
                // A campoLocal holding two columns separated by '/' is expected to send them
                // joined with no separator. With suffix a1b2c3 that gives "CAa1b2c3NAa1b2c3".
                Ayudas.Sql("INSERT INTO syn_campoIntegracion (eid, campoIntegracion, campoLocal, tipoDato, esLlave, orden, id_puntoIntegracion) VALUES ('01', 'codigoNit', 'tercero_codigo/tercero_nit', 0, 0, 4, @p0)", punto);

                Llamar("api/syn/sincronizar", new JArray(new JObject { ["idObjeto"] = tercero, ["id_puntoIntegracion"] = punto }));

                Assert.Equal("CA" + s_sufijo + "NA" + s_sufijo, (string)externo.Recibidos()[0]["cuerpo"]["codigoNit"]);
            }
        }

        [Fact]
        public void Un_punto_con_tabla_local_de_esquema_y_punto_se_sincroniza()
        {
            using (var externo = new SistemaExterno())
            {
                int tercero = Tercero("400" + s_sufijo);
                int punto = Punto(externo.Url + "/terceros", "");
                // Writes the local table in schema.table form instead of ter_tercero. The sync is
                // still expected to succeed and to record "1:1".
                Ayudas.Sql("UPDATE syn_puntoIntegracion SET tablaLocal = 'ter.tercero' WHERE id = @p0", punto);

                JArray respuesta = (JArray)Llamar("api/syn/sincronizar", new JArray(new JObject { ["idObjeto"] = tercero, ["id_puntoIntegracion"] = punto }));

                Assert.Equal("OK", (string)respuesta[0]["rta"]);
                Assert.Equal("1:1", Estado(tercero, punto));
            }
        }

        [Fact]
        public void Un_get_de_Siesa_agrega_el_tercero_que_el_sistema_responde()
        {
            using (var externo = new SistemaExterno())
            {
                int tercero = Tercero("500" + s_sufijo);
                // This system and its point are inserted by hand because they need their own
                // system code and point code, which Punto does not set.
                int sistema = Ayudas.Sql("INSERT INTO syn_sistemaIntegrar (eid, sistemaIntegrar, sistemaIntegrar_codigo, usuario, clave) VALUES ('01', 'Siesa', 'siesa', 'erp', 'clave.erp'); SELECT LAST_INSERT_ID()");
                int punto = Ayudas.Sql("INSERT INTO syn_puntoIntegracion (eid, puntoIntegracion, puntoIntegracion_codigo, id_puntoIntegracion, id_sistemaIntegrar, tablaLocal, condicion, urlConsumir) " +
                                       "VALUES ('01', @p0, 'getterceros', 0, @p1, 'ter_tercero', '', @p2); SELECT LAST_INSERT_ID()", "siesa_" + s_sufijo, sistema, externo.Url + "/siesa/terceros");
                // The name and nit fields have only default values, no local column. The test
                // expects a third party with that nit and name to exist locally after the sync.
                Ayudas.Sql("INSERT INTO syn_campoIntegracion (eid, campoIntegracion, campoLocal, valorXDefecto, tipoDato, esLlave, orden, id_puntoIntegracion) VALUES " +
                           "('01', 'tercero', NULL, @p1, 0, 0, 1, @p0), ('01', 'tercero_nit', NULL, @p2, 0, 0, 2, @p0), ('01', 'id', 'id', NULL, 1, 1, -1, @p0)", punto, "Siesa " + s_sufijo, "SI" + s_sufijo);

                Llamar("api/syn/sincronizar", new JArray(new JObject { ["idObjeto"] = tercero, ["id_puntoIntegracion"] = punto }));

                Assert.Equal("Siesa " + s_sufijo, Ayudas.Texto("SELECT tercero FROM ter_tercero WHERE tercero_nit = @p0", "SI" + s_sufijo));
            }
        }

        [Fact]
        public void SELVIRO_envia_un_campo_booleano_con_su_tipo()
        {
            using (var externo = new SistemaExterno())
            {
                int tercero = Tercero("300" + s_sufijo);
                int sistema = Ayudas.Sql("INSERT INTO syn_sistemaIntegrar (eid, sistemaIntegrar, sistemaIntegrar_codigo, usuario, clave) VALUES ('01', 'SELVIRO', 'jalvevia_selviro', 'erp', 'clave.erp'); SELECT LAST_INSERT_ID()");
                int punto = Ayudas.Sql("INSERT INTO syn_puntoIntegracion (eid, puntoIntegracion, puntoIntegracion_codigo, id_puntoIntegracion, id_sistemaIntegrar, tablaLocal, condicion, urlConsumir) " +
                                       "VALUES ('01', @p0, 'casos', 0, @p1, 'ter_tercero', '', @p2); SELECT LAST_INSERT_ID()", "selviro_" + s_sufijo, sistema, externo.Url + "/casos");
                // Field type 4 over the active column. The recorded body is expected to carry it
                // as a JSON boolean true, not as a number or a string.
                Ayudas.Sql("INSERT INTO syn_campoIntegracion (eid, campoIntegracion, campoLocal, tipoDato, esLlave, orden, id_puntoIntegracion) VALUES ('01', 'activo', 'active', 4, 0, 1, @p0)", punto);

                Llamar("api/syn/sincronizar", new JArray(new JObject { ["idObjeto"] = tercero, ["id_puntoIntegracion"] = punto }));

                JToken activo = externo.Recibidos()[0]["cuerpo"]["activo"];
                Assert.Equal(JTokenType.Boolean, activo.Type);
                Assert.True((bool)activo);
            }
        }

        // ---------------------------------------------------------------------------------------
        // Click inbound
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Click_reporta_la_tarea_y_su_adjunto_y_la_app_obtiene_el_archivo_con_su_token()
        {
            // The order code is the CallID the inbound Task sends, and the order starts in NUE.
            int ot = Ot("CLK-" + s_sufijo);

            JToken tarea = Llamar("api/cli/reporte", new JObject { ["Task"] = new JObject { ["CallID"] = "CLK-" + s_sufijo, ["Number"] = 1, ["Status"] = "Completed", ["Comment"] = "Probado" } });
            // The attachment is found by the same code through ExternalKey_SO. Body is base64 of
            // the four UTF-8 bytes of "acta".
            JToken adjunto = Llamar("api/cli/reporte/archivo", new JObject { ["Attachment"] = new JObject {
                ["ExternalKey_SO"] = "CLK-" + s_sufijo, ["FileName"] = "acta_" + s_sufijo + ".txt", ["Body"] = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("acta")) } });
            // The stored file row is keyed by table doc_documento_ot, the order id and the file
            // name.
            int archivo = Ayudas.Sql("SELECT id FROM gen_archivo WHERE tabla = 'doc_documento_ot' AND idObjeto = @p0 AND archivo = @p1", ot, "acta_" + s_sufijo + ".txt");
            // Logging in with the user's password "clave" returns the token that the download link
            // takes as "t".
            string token = (string)Ayudas.Llamar(HttpMethod.Post, "api/login/authenticate", s_usuario, new JObject { ["Username"] = s_usuario, ["Password"] = "clave" }.ToString());
            // The download call is anonymous, so it relies on the token alone.
            JObject descarga = (JObject)Ayudas.Llamar(HttpMethod.Get, "api/cli/archivoAWS?id=" + archivo + "&t=" + token, null);

            Assert.Equal("<MessageResult Status='1'/>", (string)tarea);
            Assert.Equal("<MessageResult Status='1'/>", (string)adjunto);
            // The query returns 1 only when the order's state is the Completed state of the test's
            // own type.
            Assert.Equal(1, Ayudas.Sql("SELECT d.id_estadoTipoDocumento = e.id FROM doc_documento d JOIN doc_estadoTipoDocumento e ON e.estadoTipoDocumento_codigo = 'Completed' AND e.id_tipoDocumento = @p1 WHERE d.id = @p0", ot, s_int_tipoOt));
            Assert.Equal(200, (int)descarga["respuesta"]);
            // The description ends with the stored path, for example
            // "archivos/doc_documento_ot/55/acta_a1b2c3.txt".
            Assert.EndsWith("archivos/doc_documento_ot/" + ot + "/acta_" + s_sufijo + ".txt", (string)descarga["descripcion"]);
        }

        [Fact]
        public void Click_recibe_un_error_por_una_orden_desconocida_o_sin_tarea_y_el_archivo_pide_un_token_valido()
        {
            // A CallID that matches no order is expected to come back as a "noexist|" message
            // wrapped in an <Error> element.
            JToken desconocida = Llamar("api/cli/reporte", new JObject { ["Task"] = new JObject { ["CallID"] = "NO-" + s_sufijo, ["Number"] = 1, ["Status"] = "Completed" } });
            JToken vacia = Llamar("api/cli/reporte/archivo", new JObject { ["Otro"] = 1 });
            // "abc" is not a token from the login route, so the download must not answer 200.
            JObject sinToken = (JObject)Ayudas.Llamar(HttpMethod.Get, "api/cli/archivoAWS?id=1&t=abc", null);

            Assert.Equal("<Error>noexist|No existe un documento con el código NO-" + s_sufijo + "</Error>", (string)desconocida);
            Assert.Equal("<Error>error|La petición no trae Task ni Attachment</Error>", (string)vacia);
            Assert.NotEqual(200, (int)sinToken["respuesta"]);
        }

        // ---------------------------------------------------------------------------------------
        // Helpers
        // ---------------------------------------------------------------------------------------

        private static JToken Llamar(string p_str_ruta, JToken p_jtk_cuerpo)
        {
            // Every call here is a POST as the class's user.
            return Ayudas.Llamar(HttpMethod.Post, p_str_ruta, s_usuario, p_jtk_cuerpo?.ToString());
        }

        private static int Tercero(string p_str_nit)
        {
            // The nit is also used as the third party's code, because @p1 appears twice.
            return Ayudas.Sql("INSERT INTO ter_tercero (eid, tercero, tercero_codigo, tercero_nit) VALUES ('01', @p0, @p1, @p1); SELECT LAST_INSERT_ID()", "Tercero " + s_sufijo, p_str_nit);
        }

        /// <summary>
        /// A main point (code cambioEstado, of a generic system with user "erp") over ter_tercero
        /// that sends nombre and nit, the fixed value pais = CO and, hidden, the id; {nit} in the url
        /// is the third party's nit.
        /// </summary>
        private static int Punto(string p_str_url, string p_str_condicion)
        {
            // Each call makes a new system row with code GEN and user "erp", the user the server
            // is expected to record.
            int sistema = Ayudas.Sql("INSERT INTO syn_sistemaIntegrar (eid, sistemaIntegrar, sistemaIntegrar_codigo, usuario, clave) VALUES ('01', 'ERP', 'GEN', 'erp', 'clave.erp'); SELECT LAST_INSERT_ID()");
            // A top-level point (parent 0) with code cambioEstado over ter_tercero. The condition
            // and url come from the caller, and an empty condition applies no filter.
            int punto = Ayudas.Sql("INSERT INTO syn_puntoIntegracion (eid, puntoIntegracion, puntoIntegracion_codigo, id_puntoIntegracion, id_sistemaIntegrar, tablaLocal, condicion, urlConsumir) " +
                                   "VALUES ('01', @p0, 'cambioEstado', 0, @p1, 'ter_tercero', @p2, @p3); SELECT LAST_INSERT_ID()", "terceros_" + s_sufijo, sistema, p_str_condicion, p_str_url);
            // Five field rows: nombre and nit from columns, pais with the default CO, id as the
            // key with orden -1, and a second nit with type 6 and orden 0.
            Ayudas.Sql("INSERT INTO syn_campoIntegracion (eid, campoIntegracion, campoLocal, valorXDefecto, tipoDato, esLlave, orden, id_puntoIntegracion) VALUES " +
                       "('01', 'nombre', 'tercero', NULL, 0, 0, 1, @p0), ('01', 'nit', 'tercero_nit', NULL, 0, 0, 2, @p0), ('01', 'pais', NULL, 'CO', 0, 0, 3, @p0), " +
                       "('01', 'id', 'id', NULL, 1, 1, -1, @p0), ('01', 'nit', 'tercero_nit', NULL, 6, 0, 0, @p0)", punto);
            return punto;
        }

        /// <summary>"sincronizado:intentos" of the object at the point; "" when it was never sent.</summary>
        private static string Estado(int p_int_objeto, int p_int_punto)
        {
            return Ayudas.Texto("SELECT CONCAT(sincronizado, ':', intentos) FROM syn_documentosASincronizar WHERE id_documento = @p0 AND id_puntoIntegracion = @p1", p_int_objeto, p_int_punto);
        }

        /// <summary>
        /// A work order of code <paramref name="p_str_codigo"/> in state NUE of the test's type,
        /// whose subtype lets it go to state Completed.
        /// </summary>
        private static int Ot(string p_str_codigo)
        {
            // Each call creates a new subtype with code "O" plus the suffix, used as both its code
            // and its prefix.
            int sub = Ayudas.Sql("INSERT INTO doc_subtipoDocumento (eid, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento) VALUES ('01', 'OT', @p0, @p0, @p1); SELECT LAST_INSERT_ID()", "O" + s_sufijo, s_int_tipoOt);
            int nue = Ayudas.Sql("SELECT id FROM doc_estadoTipoDocumento WHERE id_tipoDocumento = @p0 AND estadoTipoDocumento_codigo = 'NUE'", s_int_tipoOt);
            int com = Ayudas.Sql("SELECT id FROM doc_estadoTipoDocumento WHERE id_tipoDocumento = @p0 AND estadoTipoDocumento_codigo = 'Completed'", s_int_tipoOt);
            // Lets orders of the new subtype go from NUE to Completed. This is the change the
            // inbound Task asks for.
            Ayudas.Sql("INSERT INTO doc_estadoTipoDocumento_subtipoDocumento (eid, id_estadoTipoDocumento, id_subtipoDocumento, id_estadoTipoDocumento_destino) VALUES ('01', @p0, @p1, @p2)", nue, sub, com);
            // documento_codigo is the code the inbound routes look the order up by.
            return Ayudas.Sql("INSERT INTO doc_documento (eid, documento, documento_codigo, documento_numero, prefijo, id_subtipoDocumento, id_estadoTipoDocumento) " +
                              "VALUES ('01', 'Revisión', @p0, 1, @p1, @p2, @p3); SELECT LAST_INSERT_ID()", p_str_codigo, "O" + s_sufijo, sub, nue);
        }

        private static int PuertoLibre()
        {
            // Port 0 lets the operating system pick any free loopback port.
            var t_tcp = new TcpListener(IPAddress.Loopback, 0);
            t_tcp.Start();
            int t_int_puerto = ((IPEndPoint)t_tcp.LocalEndpoint).Port;
            // The listener is stopped, so the port is left unbound for whoever uses the number
            // next.
            t_tcp.Stop();
            return t_int_puerto;
        }

        /// <summary>stubs/SistemaExterno/sistema_externo.py on a free port for one test.</summary>
        private sealed class SistemaExterno : IDisposable
        {
            private readonly Process m_prc_proceso;
            public string Url { get; }

            public SistemaExterno()
            {
                // Walks up from the test binaries until a folder holding stubs/SistemaExterno is
                // found. If none exists, GetDirectoryName reaches null at the root and
                // Path.Combine then throws.
                string t_str_dir = AppDomain.CurrentDomain.BaseDirectory;
                while (!Directory.Exists(Path.Combine(t_str_dir, "stubs", "SistemaExterno")))
                    t_str_dir = Path.GetDirectoryName(t_str_dir);
                int t_int_puerto = PuertoLibre();
                Url = "http://127.0.0.1:" + t_int_puerto;
                // Runs python3 with the quoted script path and the port. UseShellExecute = false
                // starts it directly, with no shell.
                m_prc_proceso = Process.Start(new ProcessStartInfo("python3", "\"" + Path.Combine(t_str_dir, "stubs", "SistemaExterno", "sistema_externo.py") + "\" " + t_int_puerto)
                { UseShellExecute = false });
                // Polls /recibidos up to 100 times, 50 ms apart, roughly five seconds in all. It
                // returns on the first answer, and if the server never answers the constructor
                // ends without an error.
                for (int i = 0; i < 100; i++)
                {
                    try { new WebClient().DownloadString(Url + "/recibidos"); return; }
                    catch (WebException) { System.Threading.Thread.Sleep(50); }
                }
            }

            public JArray Recibidos()
            {
                // The recorded requests are read as UTF-8 so accented text in bodies comes back
                // intact.
                return JArray.Parse(new WebClient { Encoding = System.Text.Encoding.UTF8 }.DownloadString(Url + "/recibidos"));
            }

            public void Dispose()
            {
                // Kills the server process at the end of the using block, so no server outlives
                // its test.
                m_prc_proceso.Kill();
                m_prc_proceso.Dispose();
            }
        }
    }
}
