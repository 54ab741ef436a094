/*
 * Drives the login, user, permission, licence and version routes through Enviar, a wrapper over
 * Ayudas.Enviar that serialises an optional JSON body and passes the authorisation and licence
 * strings on. Users come from CrearUsuario with the fixed password c_str_clave. Token logs a user
 * in to get the JWT that later calls send as 'Bearer …', while TokenFirmado builds tokens by hand
 * to test expiry and foreign signatures. Counters, logs and stored fields are read back with
 * Ayudas.Valor or Ayudas.Sql. The ServidorLicencias fixture is built before the first test: it
 * settles the configuration and starts the licence-server script, so the licence routes reach it
 * and return its refusals.
 */
using System;
using System.Configuration;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IdentityModel.Tokens.Jwt;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Net.Sockets;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Security.Principal;
using System.Text;
using System.Threading;
using System.Web;
using System.Web.Http;
using Newtonsoft.Json.Linq;
using Xunit;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// Log in, users and licences through the API's pipeline. Users are made as the README says
    /// for the first one (a row of seg_usuario with the SHA-256 of the password); no licence row is
    /// made, so every licence route ends at a refusal, several of them at the licence server's
    /// stand-in (stubs/LicenciaServidor).
    /// </summary>
    public class LoginTests : IClassFixture<LoginTests.ServidorLicencias>
    {
        /// <summary>
        /// Every user made by CrearUsuario has this password. Tests that change it use new values
        /// of their own.
        /// </summary>
        private const string c_str_clave = "Clave-de-prueba-1";

        [Fact]
        public void Eco_y_versiones_de_las_partes_y_de_la_base_de_datos()
        {
            // echoping takes no authorisation and answers with the bare text true.
            Assert.Equal("true", Enviar(HttpMethod.Get, "api/login/echoping").Texto);
            JObject versiones = Enviar(HttpMethod.Get, "api/login/version").Json;
            // The reported data-layer version must equal what the referenced capadatos library
            // reports, and the database is expected at 1.0.0.
            Assert.Equal(capadatos.samm_datos.Aplication.f_str_version(), (string)versiones["capadatos"]);
            Assert.Equal("1.0.0", (string)versiones["bd"]);
        }

        [Fact]
        public void Sin_licencias_ninguna_empresa_acepta_la_aplicacion()
        {
            // With no licence rows, the company list for application 'sammovil' is an empty array.
            Assert.Empty(Enviar(HttpMethod.Get, "api/login/empresas/sammovil").Json["empresas"]);
        }

        [Fact]
        public void El_ingreso_da_un_token_con_las_reclamaciones_y_lo_cuenta_en_el_usuario()
        {
            string usuario = CrearUsuario();
            // Sends app 'col' and version '2.1', which the token must carry back as claims.
            var respuesta = Enviar(HttpMethod.Post, "api/login/authenticate", new JObject { { "Username", usuario }, { "Password", c_str_clave }, { "app", "col" }, { "version", "2.1" } });
            Assert.Equal(HttpStatusCode.OK, respuesta.Estado);

            // The body is the token as a JSON string, so its quotes are trimmed before
            // ReadJwtToken parses it; ReadJwtToken does not validate it.
            var token = new JwtSecurityTokenHandler().ReadJwtToken(respuesta.Texto.Trim('"'));
            Assert.Equal(usuario, token.Claims.First(c => c.Type == "unique_name").Value);
            Assert.Equal("col", token.Claims.First(c => c.Type == "app").Value);
            Assert.Equal("2.1", token.Claims.First(c => c.Type == "version").Value);
            Assert.Equal(ConfigurationManager.AppSettings["JWT_ISSUER_TOKEN"], token.Issuer);
            // One successful login gives numeroIngresos 1 and intentosFallidos 0, read as '1:0'.
            Assert.Equal("1:0", Ayudas.Valor("SELECT CONCAT(numeroIngresos, ':', intentosFallidos) FROM seg_usuario WHERE usuario = @p0", usuario));
        }

        [Fact]
        public void Una_clave_errada_o_un_usuario_desconocido_dan_401_y_el_intento_queda_contado()
        {
            string usuario = CrearUsuario();
            var errada = Enviar(HttpMethod.Post, "api/login/authenticate", new JObject { { "Username", usuario }, { "Password", "otra" } });
            // A name with the prefix 'nadie-' matches no row.
            var desconocido = Enviar(HttpMethod.Post, "api/login/authenticate", new JObject { { "Username", "nadie-" + usuario }, { "Password", c_str_clave } });

            Assert.Equal(HttpStatusCode.Unauthorized, errada.Estado);
            Assert.Equal("Usuario o clave incorrectos", (string)errada.Json["error"]);
            Assert.Equal(HttpStatusCode.Unauthorized, desconocido.Estado);
            // '0:1' means the wrong password counted one failure and no login on this user, and
            // the unknown name changed nothing here.
            Assert.Equal("0:1", Ayudas.Valor("SELECT CONCAT(numeroIngresos, ':', intentosFallidos) FROM seg_usuario WHERE usuario = @p0", usuario));
        }

        [Fact]
        public void Renovar_da_un_token_nuevo_con_las_mismas_reclamaciones()
        {
            string token = Token(CrearUsuario(), "col");
            // The renewal sends no body, only the current token.
            var respuesta = Enviar(HttpMethod.Post, "api/login/renovarToken", null, "Bearer " + token);

            // The renewed token is in the 'datos' field of a JSON reply, unlike authenticate's
            // bare string.
            var nuevo = new JwtSecurityTokenHandler().ReadJwtToken((string)respuesta.Json["datos"]);
            var anterior = new JwtSecurityTokenHandler().ReadJwtToken(token);
            Assert.Equal(anterior.Claims.First(c => c.Type == "unique_name").Value, nuevo.Claims.First(c => c.Type == "unique_name").Value);
            Assert.Equal("col", nuevo.Claims.First(c => c.Type == "app").Value);
        }

        [Fact]
        public void Un_token_vencido_o_firmado_con_otra_clave_no_pasa()
        {
            string usuario = CrearUsuario();
            // Signed with the configured key but expired a minute ago.
            string vencido = TokenFirmado(usuario, ConfigurationManager.AppSettings["JWT_SECRET_KEY"], DateTime.UtcNow.AddMinutes(-1));
            // Valid for thirty minutes but signed with a key other than JWT_SECRET_KEY.
            string ajeno = TokenFirmado(usuario, "otra-clave-de-firma-que-nadie-conoce-0123456789", DateTime.UtcNow.AddMinutes(30));

            Assert.Equal(HttpStatusCode.Unauthorized, Enviar(HttpMethod.Post, "api/login/renovarToken", null, "Bearer " + vencido).Estado);
            // The foreign signature is tried on a different protected route from the one used for
            // the expired token.
            Assert.Equal(HttpStatusCode.Unauthorized, Enviar(HttpMethod.Get, "api/seg/obtenerPermisos", null, "Bearer " + ajeno).Estado);
        }

        [Fact]
        public void Crear_y_actualizar_usuarios_responde_por_cada_uno()
        {
            string usuario = CrearUsuario(), nuevo = "n" + usuario;
            string bearer = "Bearer " + Token(usuario, "col");

            // The second item tries to create the calling user again, which already exists.
            JArray creados = JArray.Parse(Enviar(HttpMethod.Post, "api/seg/usuario", new JObject { { "seg_usuario", new JArray(
                new JObject { { "usuario", nuevo }, { "nombre", "Nuevo" }, { "clave", "Nueva-1" } },
                new JObject { { "usuario", usuario }, { "clave", "x" } }) } }, bearer).Texto);
            // The first update sets only telefono, and the second names a user that was never
            // created.
            JArray actualizados = JArray.Parse(Enviar(HttpMethod.Put, "api/seg/usuario", new JObject { { "seg_usuario", new JArray(
                new JObject { { "usuario", nuevo }, { "telefono", "555-0101" } },
                new JObject { { "usuario", "x" + nuevo }, { "nombre", "Nadie" } }) } }, bearer).Texto);

            // Results keep the order of the items sent: success first, then 402.
            Assert.Equal(new[] { 200, 402 }, creados.Select(r => (int)r["respuesta"]));
            Assert.Equal("El usuario ya existe", (string)creados[1]["descripcion"]);
            Assert.Equal(new[] { 200, 402 }, actualizados.Select(r => (int)r["respuesta"]));
            Assert.Equal("El usuario no existe", (string)actualizados[1]["descripcion"]);
            Assert.Equal("555-0101", Ayudas.Valor("SELECT telefono FROM seg_usuario WHERE usuario = @p0", nuevo));
            // The new user logs in with the password given at creation.
            Assert.Equal(HttpStatusCode.OK, Enviar(HttpMethod.Post, "api/login/authenticate", new JObject { { "Username", nuevo }, { "Password", "Nueva-1" } }).Estado);
        }

        [Fact]
        public void Crear_y_actualizar_un_usuario_no_deja_sus_claves_en_el_registro_de_peticiones()
        {
            string usuario = CrearUsuario(), nuevo = "n" + usuario;
            string bearer = "Bearer " + Token(usuario, "col");
            // Random passwords appear nowhere else, so any match in the log can only come from
            // these two requests.
            string clave = "Alta-" + Guid.NewGuid().ToString("N"), otra = "Cambio-" + Guid.NewGuid().ToString("N");

            JArray creados = JArray.Parse(Enviar(HttpMethod.Post, "api/seg/usuario", new JObject { { "seg_usuario", new JArray(
                new JObject { { "usuario", nuevo }, { "nombre", "Nuevo" }, { "clave", clave } }) } }, bearer).Texto);
            JArray actualizados = JArray.Parse(Enviar(HttpMethod.Put, "api/seg/usuario", new JObject { { "seg_usuario", new JArray(
                new JObject { { "usuario", nuevo }, { "clave", otra } }) } }, bearer).Texto);

            Assert.Equal(200, (int)creados[0]["respuesta"]);
            Assert.Equal(200, (int)actualizados[0]["respuesta"]);
            // Searches the logged rows of the create and update operations, with request and reply
            // text joined by '|', for either password. The count must be 0.
            Assert.Equal(0, Ayudas.Sql("SELECT COUNT(*) FROM seg_registroPeticion WHERE aplicacion IN ('f_str_crearUsuario', 'f_str_actualizarUsuario') " +
                                       "AND (CONCAT_WS('|', registroPeticion, mensajeRespuesta) LIKE CONCAT('%', @p0, '%') OR CONCAT_WS('|', registroPeticion, mensajeRespuesta) LIKE CONCAT('%', @p1, '%'))", clave, otra));
        }

        [Fact]
        public void Cambiar_la_clave_pide_la_antigua_y_la_nueva_confirmada()
        {
            string usuario = CrearUsuario();
            string bearer = "Bearer " + Token(usuario, "col");
            // The route ending in '/Bearer' is called with the token header. A wrong current
            // password is refused with a description in the body.
            JObject errada = Enviar(new HttpMethod("PATCH"), "api/seg/cambiarClave/Bearer", Clave("otra", "Nueva-2", "Nueva-2"), bearer).Json;
            // The current password is right, but the new password and its confirmation differ.
            JObject distinta = Enviar(new HttpMethod("PATCH"), "api/seg/cambiarClave/Bearer", Clave(c_str_clave, "Nueva-2", "Nueva-3"), bearer).Json;
            JObject cambiada = Enviar(new HttpMethod("PATCH"), "api/seg/cambiarClave/Bearer", Clave(c_str_clave, "Nueva-2", "Nueva-2"), bearer).Json;

            Assert.Equal("La clave actual no es correcta", (string)errada["descripcion"]);
            Assert.Equal("La clave nueva y su confirmación no coinciden", (string)distinta["descripcion"]);
            Assert.Equal(200, (int)cambiada["respuesta"]);
            // Only the third request changes the password, and after it the old one no longer logs
            // in.
            Assert.Equal(HttpStatusCode.Unauthorized, Enviar(HttpMethod.Post, "api/login/authenticate", new JObject { { "Username", usuario }, { "Password", c_str_clave } }).Estado);
        }

        [Fact]
        public void Cambiar_la_clave_por_Basic_valida_la_clave_del_encabezado()
        {
            string usuario = CrearUsuario();
            // The Basic header's password is checked: a wrong header gives 401 even though the
            // body's current password is right.
            var rechazada = Enviar(new HttpMethod("PATCH"), "api/seg/cambiarClave", Clave(c_str_clave, "Nueva-4", "Nueva-4"), Ayudas.Basic(usuario, "otra"));
            var cambiada = Enviar(new HttpMethod("PATCH"), "api/seg/cambiarClave", Clave(c_str_clave, "Nueva-4", "Nueva-4"), Ayudas.Basic(usuario, c_str_clave));

            Assert.Equal(HttpStatusCode.Unauthorized, rechazada.Estado);
            Assert.Equal(200, (int)cambiada.Json["respuesta"]);
            Assert.Equal(HttpStatusCode.OK, Enviar(HttpMethod.Post, "api/login/authenticate", new JObject { { "Username", usuario }, { "Password", "Nueva-4" } }).Estado);
        }

        [Fact]
        public void Los_permisos_son_los_del_perfil_en_la_aplicacion_del_token()
        {
            string usuario = CrearUsuario();
            string codigo = "P" + usuario;
            // Creates a profile whose code is the user name and assigns it to the user. It gets
            // two functionalities, 'P<user>' in application 0 and 'Q<user>' in application 1. The
            // statement's result is ignored.
            Ayudas.Valor("INSERT INTO seg_perfil (eid, perfil, perfil_codigo) VALUES ('01', 'Perfil de prueba', @p0); " +
                "UPDATE seg_usuario SET id_perfil = (SELECT id FROM seg_perfil WHERE perfil_codigo = @p0) WHERE usuario = @p0; " +
                "INSERT INTO gui_funcionalidad (eid, funcionalidad, funcionalidad_codigo, id_aplicacion) VALUES ('01', 'Ver', CONCAT('P', @p0), 0), ('01', 'Otra app', CONCAT('Q', @p0), 1); " +
                "INSERT INTO seg_perfil_funcionalidad (eid, id_perfil, id_funcionalidad) SELECT '01', p.id, f.id FROM seg_perfil p, gui_funcionalidad f " +
                "WHERE p.perfil_codigo = @p0 AND f.funcionalidad_codigo IN (CONCAT('P', @p0), CONCAT('Q', @p0))", usuario);
            string bearer = "Bearer " + Token(usuario, "col");

            // A token for app 'col' lists only 'P<user>', so the application-1 functionality is
            // left out. The single-permission route agrees for each code.
            Assert.Equal(new[] { codigo }, Enviar(HttpMethod.Get, "api/seg/obtenerPermisos", null, bearer).Json["permisos"].Select(p => (string)p));
            Assert.True((bool)Enviar(HttpMethod.Get, "api/seg/obtenerPermiso/" + codigo, null, bearer).Json["tienePermiso"]);
            Assert.False((bool)Enviar(HttpMethod.Get, "api/seg/obtenerPermiso/Q" + usuario, null, bearer).Json["tienePermiso"]);
            // A token made without an app value is refused with this description.
            Assert.Equal("Especificación erronea de app en el token",
                (string)Enviar(HttpMethod.Get, "api/seg/obtenerPermisos", null, "Bearer " + Token(usuario, null)).Json["descripcion"]);
        }

        [Fact]
        public void Activar_una_licencia_termina_en_el_rechazo_del_servidor_de_licencias()
        {
            // SerialAnterior equals the configured licence value that is checked at the end.
            JObject solicitud = new JObject { { "SerialAnterior", "SIN-LICENCIA" }, { "Serial", "AAAA-BB-CCCC-DDDD" }, { "swl", "x" } };
            CrearUsuario(); // the superadministrator is user 1, so the common user is never the first
            JObject usuarioComun = Enviar(new HttpMethod("PATCH"), "api/lic/activar", solicitud, "Bearer " + Token(CrearUsuario(), "col")).Json;
            // The unknown Basic user is not answered with the superadministrator message; the
            // reply instead carries the licence server's 403.
            JObject sinUsuario = Enviar(new HttpMethod("PATCH"), "api/lic/activar", solicitud, Ayudas.Basic("nadie", "x")).Json;

            Assert.Equal("acción permitida solo al superadministrador", (string)usuarioComun["descripcion"]);
            Assert.Equal("El servidor de licencias rechazó la licencia (403)", (string)sinUsuario["descripcion"]);
            // The refused activation leaves the configured licence setting unchanged.
            Assert.Equal("SIN-LICENCIA", ConfigurationManager.AppSettings["licencia"]);
        }

        [Fact]
        public void Los_scripts_la_actualizacion_y_el_SWL_terminan_en_un_rechazo()
        {
            // The fifth argument goes to Enviar's licencia parameter. The scripts and SWL routes
            // answer with status 403.
            var scripts = Enviar(HttpMethod.Get, "api/lic/obtenerScriptsBD/principal", null, null, "AAAA-BB-CCCC-DDDD");
            JObject actualizacion = Enviar(HttpMethod.Post, "api/lic/actualizarBD", null, "Bearer " + Token(CrearUsuario(), "col")).Json;
            var swl = Enviar(HttpMethod.Get, "api/lic/obtenerSwl", null, null, "AAAA-BB-CCCC-DDDD");

            Assert.Equal(HttpStatusCode.Forbidden, scripts.Estado);
            Assert.Equal("El API del fabricante rechazó la descarga de los scripts (403)", (string)actualizacion["descripcion"]);
            // The refusal still reports the database version 1.0.0 in codigo.
            Assert.Equal("1.0.0", (string)actualizacion["codigo"]);
            Assert.Equal(HttpStatusCode.Forbidden, swl.Estado);
        }

        [Fact]
        public void Sin_licencia_la_validacion_de_version_no_trae_detalle_ni_cambios()
        {
            // The route takes 'licence|version' encoded as Base64 in the URL, here for the
            // unlicensed serial at version 1.0.0.
            string valor = Convert.ToBase64String(Encoding.ASCII.GetBytes("SIN-LICENCIA|1.0.0"));
            JObject respuesta = Enviar(HttpMethod.Get, "api/actualizacion/validarVersion/" + valor).Json;

            Assert.Equal(JTokenType.Null, respuesta["DetalleVersionCliente"].Type);
            Assert.Empty(respuesta["SolicitudesAcercaQUAVAVAN"]);
        }

        [Fact]
        public void La_validacion_de_version_trae_los_cambios_de_la_version_del_cliente_a_la_liberada()
        {
            // Next(1000, 9999) gives, for example, client '8.0.4321' and released '8.1.4321'.
            string cliente = "8.0." + new Random().Next(1000, 9999), liberada = cliente.Replace("8.0.", "8.1.");
            // Both versions are marked released with dates after every existing row and a day
            // apart, so the '8.1' one is the newest. Each gets one change whose text is its
            // version, and the final SELECT 0 ends the batch with a scalar result.
            Ayudas.Sql("INSERT INTO act_version (version, liberada, fechaLiberacion) SELECT @p0, 1, IFNULL(MAX(fechaLiberacion), NOW()) + INTERVAL 1 DAY FROM act_version; " +
                       "INSERT INTO act_version (version, liberada, fechaLiberacion) SELECT @p1, 1, MAX(fechaLiberacion) + INTERVAL 1 DAY FROM act_version; " +
                       "INSERT INTO act_version_cambio (id_version, cambio) SELECT id, version FROM act_version WHERE version IN (@p0, @p1); SELECT 0", cliente, liberada);

            JObject respuesta = Enviar(HttpMethod.Get, "api/actualizacion/validarVersion/" + Convert.ToBase64String(Encoding.ASCII.GetBytes("SIN-LICENCIA|" + cliente))).Json;

            Assert.Equal(liberada, (string)respuesta["VersionLiberada"]);
            // Two changes come back, one for each inserted version row.
            Assert.Equal(2, respuesta["SolicitudesAcercaQUAVAVAN"].Count());
        }

        // ----------------------------------------------------------------------------------------

        private static JObject Clave(string antigua, string nueva, string confirmacion)
        {
            // The property names the password-change routes read.
            return new JObject { { "ClaveAntigua", antigua }, { "ClaveNueva", nueva }, { "ClaveNuevaConfirmacion", confirmacion } };
        }

        /// <summary>A user of ente 01 with the test password, as the README makes the first one.</summary>
        private static string CrearUsuario()
        {
            // 'u' plus ten hex characters of a new GUID.
            string usuario = "u" + Guid.NewGuid().ToString("N").Substring(0, 10);
            // The password is hashed in SQL with SHA2 at 256 bits, a form authenticate accepts as
            // the login tests show. cambiarClave is 0.
            Ayudas.Sql("INSERT INTO seg_usuario (uid, eid, usuario, nombre, clave, cambiarClave) VALUES ('SIN-LICENCIA', '01', @p0, 'Prueba', SHA2(@p1, 256), 0)", usuario, c_str_clave);
            return usuario;
        }

        private static string Token(string usuario, string app)
        {
            var login = new JObject { { "Username", usuario }, { "Password", c_str_clave } };
            // A null app leaves the field out entirely; the permission test uses this to get a
            // token that the permission route refuses.
            if (app != null)
                login.Add("app", app);
            // Returns the token without its JSON quotes.
            return Enviar(HttpMethod.Post, "api/login/authenticate", login).Texto.Trim('"');
        }

        private static string TokenFirmado(string usuario, string clave, DateTime vence)
        {
            // HMAC-SHA256 over the key string's bytes in Encoding.Default.
            var credenciales = new Microsoft.IdentityModel.Tokens.SigningCredentials(
                new Microsoft.IdentityModel.Tokens.SymmetricSecurityKey(Encoding.Default.GetBytes(clave)), Microsoft.IdentityModel.Tokens.SecurityAlgorithms.HmacSha256Signature);
            var handler = new JwtSecurityTokenHandler();
            // Issuer and audience come from configuration, and the only claim is the name.
            // Not-before and issued-at are ten minutes before vence and expiry is vence, so for
            // vence one minute ago the token's window closed a minute ago.
            return handler.WriteToken(handler.CreateJwtSecurityToken(ConfigurationManager.AppSettings["JWT_ISSUER_TOKEN"], ConfigurationManager.AppSettings["JWT_AUDIENCE_TOKEN"],
                new System.Security.Claims.ClaimsIdentity(new[] { new System.Security.Claims.Claim(System.Security.Claims.ClaimTypes.Name, usuario) }),
                vence.AddMinutes(-10), vence, vence.AddMinutes(-10), credenciales));
        }

        private static Ayudas.Respuesta Enviar(HttpMethod metodo, string ruta, JObject cuerpo = null, string autorizacion = null, string licencia = null)
        {
            // A null body is passed on as null rather than as text.
            return Ayudas.Enviar(metodo, ruta, autorizacion, cuerpo?.ToString(), licencia);
        }

        /// <summary>
        /// The licence server's stand-in (stubs/LicenciaServidor) on the port of setting
        /// urlApiQUAVAVAN, for the tests of this class; also keeps the settings read from the tests'
        /// App.config once an ASP.NET context exists (Mono would read a web site's instead).
        /// </summary>
        public class ServidorLicencias : IDisposable
        {
            private readonly Process m_proceso;

            public ServidorLicencias()
            {
                // Runs before any AppSettings read here, so the values read next and in the tests
                // come from the tests' configuration.
                Ayudas.s_configuracionAntesDelContexto();

                // Only the port of the configured URL is used, and the script is started locally
                // on it.
                int puerto = new Uri(ConfigurationManager.AppSettings["urlApiQUAVAVAN"]).Port;
                string guion = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/LicenciaServidor/licencia_servidor.py"));
                // Standard error is redirected and drained by an empty handler, so the script's
                // messages do not reach the test output and do not fill the pipe and block the
                // process.
                m_proceso = Process.Start(new ProcessStartInfo("python3", $"\"{guion}\" {puerto}") { UseShellExecute = false, RedirectStandardError = true });
                m_proceso.ErrorDataReceived += (s, e) => { };
                m_proceso.BeginErrorReadLine();
                // Tries up to 100 times, 100 ms apart (about ten seconds), and returns at the
                // first successful TCP connection.
                for (int i = 0; i < 100; i++)
                {
                    try { using (new TcpClient("127.0.0.1", puerto)) return; }
                    catch (SocketException) { Thread.Sleep(100); }
                }
                // If no connection succeeds, the fixture throws, so the class's tests do not run
                // against a server that never listened.
                throw new InvalidOperationException("the licence server stand-in did not start on port " + puerto);
            }

            public void Dispose()
            {
                // xUnit calls this after the class's last test, and the process is killed unless
                // it has already exited.
                if (!m_proceso.HasExited)
                    m_proceso.Kill();
            }
        }
    }
}
