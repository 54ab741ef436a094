/*
 * Integration tests that drive the API's master-data routes as a named user and check both the
 * JSON reply and the rows left in the database. Each test seeds its own rows with raw SQL through
 * Sql, whose int result is either the new id from LAST_INSERT_ID() or a scalar such as a COUNT. It
 * then calls a route through the local Llamar wrapper, which always hands back a JArray of result
 * items. Every code, NIT and user name ends in the class-wide s_sufijo, so rows from earlier runs
 * never collide with or show up in this run's filters. The shared admin user is created once,
 * before any test runs.
 */
using System;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Runtime.Remoting.Messaging;
using System.Security.Principal;
using System.Web;
using System.Web.Http.Controllers;
using Newtonsoft.Json.Linq;
using Xunit;
using static SAMMAPI.Tests.Ayudas;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// Master data through the API's pipeline: the generic lookup (api/buscar), families and branches
    /// (api/maestros), third parties, price lists and branches (api/ter), attributes (api/cat/atributo)
    /// and the user's position (api/geo). Rows are made with SQL; every code carries a fresh suffix.
    /// </summary>
    public class MaestrosTests
    {
        /// <summary>
        /// The first 8 characters of a GUID in "N" format, which is 32 hex digits with no hyphens,
        /// shared by every test in the class so its seeded codes stay unique per run.
        /// </summary>
        private static readonly string s_sufijo = Guid.NewGuid().ToString("N").Substring(0, 8);
        private static readonly string s_admin = "admin_" + s_sufijo;

        /// <summary>
        /// A static constructor runs once, before the class is first used, so s_admin exists in
        /// seg_usuario before any test calls the API as that user; the returned id is not needed
        /// and is dropped.
        /// </summary>
        static MaestrosTests()
        {
            Sql("INSERT INTO seg_usuario (eid, usuario, nombre) VALUES ('01', @p0, @p1); SELECT LAST_INSERT_ID()", s_admin, s_admin);
        }

        // ---------------------------------------------------------------------------------------
        // generic lookup
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Buscar_lista_id_nombre_y_codigo_del_maestro_por_su_nombre_corto()
        {
            // The id_tercero filter in the route limits the lookup to this tercero, so the only
            // rows returned are the two branches seeded here.
            int t_int_tercero = Tercero("B");
            Sucursal("B1", t_int_tercero, 0);
            Sucursal("B2", t_int_tercero, 0);

            JArray t_jar = Llamar(HttpMethod.Get, "api/buscar/sucursal/id_tercero=" + t_int_tercero, s_admin);

            Assert.Equal(new[] { "Sucursal B1", "Sucursal B2" }, t_jar.Select(x => (string)x["sucursal"]));
            // Assert.Equal on sequences also checks order, so the reply's properties must come
            // exactly as id, then the name column, then the code column.
            Assert.Equal(new[] { "id", "sucursal", "sucursal_codigo" }, ((JObject)t_jar[0]).Properties().Select(x => x.Name));
        }

        [Fact]
        public void Buscar_un_maestro_que_no_existe_responde_noexist()
        {
            // An unknown table gets its 404 inside the first item of the reply body, which is why
            // the status is read from "respuesta".
            JArray t_jar = Llamar(HttpMethod.Get, "api/buscar/noexiste/1=1", s_admin);

            Assert.Equal(404, (int)t_jar[0]["respuesta"]);
            Assert.Equal("No existe el maestro noexiste", (string)t_jar[0]["descripcion"]);
        }

        [Fact]
        public void Buscar_con_un_procedimiento_fil_que_no_existe_lo_nombra()
        {
            JArray t_jar = Llamar(HttpMethod.Get, "api/buscar/sucursal/fil_noexiste", s_admin);

            // The error text must include the name of the fil_ procedure that could not be run.
            Assert.Equal("f_dtt_consultaTablaFiltrada - No se pudo ejecutar fil_noexiste", (string)t_jar[0]["descripcion"]);
        }

        /// <summary>A user who is a contact of the tercero, so the API treats it as that client.</summary>
        private static string UsuarioCliente(string p_str_usuario, int p_int_tercero)
        {
            // A client user needs its own seg_usuario row, and the ter_contacto row below links
            // that user id to the tercero.
            int t_int_usuario = Sql("INSERT INTO seg_usuario (eid, usuario, nombre) VALUES ('01', @p0, @p1); SELECT LAST_INSERT_ID()", p_str_usuario, p_str_usuario);
            Sql("INSERT INTO ter_contacto (eid, contacto, id_tercero, id_usuario) VALUES ('01', @p0, @p1, @p2); SELECT LAST_INSERT_ID()", p_str_usuario, p_int_tercero, t_int_usuario);
            return p_str_usuario;
        }

        [Fact]
        public void Un_usuario_cliente_solo_ve_las_sucursales_de_su_tercero()
        {
            int t_int_suyo = Tercero("C1"), t_int_otro = Tercero("C2");
            Sucursal("C1", t_int_suyo, 0);
            Sucursal("C2", t_int_otro, 0);
            string t_str_cliente = UsuarioCliente("cliente_" + s_sufijo, t_int_suyo);
            // The filter holds spaces, parentheses and a comma, so it is escaped to travel as one
            // segment of the route.
            string t_str_filtro = Uri.EscapeDataString("id_tercero in (" + t_int_suyo + "," + t_int_otro + ")");

            // The same filter as admin returns both branches, which shows that the narrower result
            // on the next line comes from who the user is, not from the filter.
            Assert.Equal(new[] { "Sucursal C1", "Sucursal C2" }, Llamar(HttpMethod.Get, "api/buscar/sucursal/" + t_str_filtro, s_admin).Select(x => (string)x["sucursal"]));
            Assert.Equal(new[] { "Sucursal C1" }, Llamar(HttpMethod.Get, "api/buscar/sucursal/" + t_str_filtro, t_str_cliente).Select(x => (string)x["sucursal"]));
        }

        [Fact]
        public void Un_usuario_cliente_con_un_filtro_con_or_no_ve_la_sucursal_de_otro_tercero()
        {
            int t_int_suyo = Tercero("O1"), t_int_otro = Tercero("O2");
            Sucursal("O1", t_int_suyo, 0);
            Sucursal("O2", t_int_otro, 0);
            string t_str_cliente = UsuarioCliente("clienteo_" + s_sufijo, t_int_suyo);
            // The OR would match the other tercero's branch by code alone; the test expects the
            // client restriction to hold even so, leaving only O1.
            string t_str_filtro = Uri.EscapeDataString("sucursal_codigo = 'O1" + s_sufijo + "' or sucursal_codigo = 'O2" + s_sufijo + "'");

            Assert.Equal(new[] { "Sucursal O1" }, Llamar(HttpMethod.Get, "api/buscar/sucursal/" + t_str_filtro, t_str_cliente).Select(x => (string)x["sucursal"]));
        }

        [Fact]
        public void Identado_pone_cada_hija_bajo_su_madre_con_un_identador_por_nivel()
        {
            int t_int_tercero = Tercero("I");
            // Passing 0 as the mother makes I1 and I2 top-level, and I11 is then placed under I1
            // by using I1's id.
            int t_int_madre = Sucursal("I1", t_int_tercero, 0);
            Sucursal("I2", t_int_tercero, 0);
            Sucursal("I11", t_int_tercero, t_int_madre);

            JArray t_jar = Llamar(HttpMethod.Post, "api/buscar/identado", s_admin,
                new JObject { { "tabla", "sucursal" }, { "filtro", "id_tercero=" + t_int_tercero }, { "identador", "-" } }.ToString());

            // The child must come right after its mother and carry one "-" for its one level,
            // ahead of the next top-level sibling I2.
            Assert.Equal(new[] { "Sucursal I1", "-Sucursal I11", "Sucursal I2" }, t_jar.Select(x => (string)x["sucursal"]));
        }

        // ---------------------------------------------------------------------------------------
        // families, branches list
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Familias_lista_las_de_primer_nivel_con_su_imagen_principal()
        {
            // A family with id_familia 0 is top-level; the next insert hangs a child under it so
            // the test can check that children are left out.
            int t_int_raiz = Sql("INSERT INTO gen_familia (eid, familia, familia_codigo, id_familia) VALUES ('01', @p0, @p1, 0); SELECT LAST_INSERT_ID()", "Raiz " + s_sufijo, "R" + s_sufijo);
            Sql("INSERT INTO gen_familia (eid, familia, familia_codigo, id_familia) VALUES ('01', @p0, @p1, @p2); SELECT LAST_INSERT_ID()", "Hija " + s_sufijo, "H" + s_sufijo, t_int_raiz);
            // The image folder is built from the ubicacionSitioPrincipal app setting plus
            // archivos, gen_familia, the family id and principal.
            string t_str_carpeta = Path.Combine(ConfigurationManager.AppSettings["ubicacionSitioPrincipal"], "archivos", "gen_familia", t_int_raiz.ToString(), "principal");
            // Removing any existing folder first leaves foto.png as the only file, so the returned
            // image can only be its bytes.
            if (Directory.Exists(t_str_carpeta)) Directory.Delete(t_str_carpeta, true);
            Directory.CreateDirectory(t_str_carpeta);
            File.WriteAllBytes(Path.Combine(t_str_carpeta, "foto.png"), new byte[] { 1, 2, 3 });

            JArray t_jar = Llamar(HttpMethod.Get, "api/maestros/familias", s_admin);

            JToken t_jtk_raiz = t_jar.Single(x => (int)x["id"] == t_int_raiz);
            Assert.Equal("Raiz " + s_sufijo, (string)t_jtk_raiz["familia"]);
            // The image comes back base64-encoded, so the bytes {1, 2, 3} written above must
            // arrive as "AQID".
            Assert.Equal("AQID", (string)t_jtk_raiz["imagen"]);
            Assert.DoesNotContain(t_jar, x => (string)x["familia"] == "Hija " + s_sufijo);
        }

        [Fact]
        public void Sucursales_lista_cada_sucursal_con_el_nombre_corto_de_su_tercero()
        {
            int t_int_tercero = Tercero("L");
            int t_int_sucursal = Sucursal("L1", t_int_tercero, 0);

            JArray t_jar = Llamar(HttpMethod.Get, "api/maestros/sucursales", s_admin);

            // Each branch name is followed by its tercero's short name in brackets: Tercero("L")
            // stores "Corto L", which gives "Sucursal L1[Corto L]".
            Assert.Equal("Sucursal L1[Corto L]", (string)t_jar.Single(x => (int)x["id"] == t_int_sucursal)["sucursal"]);
        }

        // ---------------------------------------------------------------------------------------
        // third parties and price lists, branches, attributes: create or update by code
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Tercero_se_crea_y_con_el_mismo_nit_se_actualiza_y_cada_llamada_queda_en_el_registro()
        {
            string t_str_nit = "900" + s_sufijo;
            // The first POST creates the tercero with id_zona 3; the second POST sends the same
            // NIT without id_zona and is expected to update that row rather than add one.
            JObject t_job_primero = (JObject)Llamar(HttpMethod.Post, "api/ter/tercero", s_admin, Cuerpo("ter_tercero", new JObject { { "tercero_nit", t_str_nit }, { "tercero", "Primero" }, { "id_zona", "3" } }))[0];
            JObject t_job_segundo = (JObject)Llamar(HttpMethod.Post, "api/ter/tercero", s_admin, Cuerpo("ter_tercero", new JObject { { "tercero_nit", t_str_nit }, { "tercero", "Segundo" } }))[0];

            Assert.Equal(200, (int)t_job_primero["respuesta"]);
            Assert.Equal(t_str_nit, (string)t_job_primero["codigo"]);
            Assert.Equal("Segundo", (string)t_job_segundo["descripcion"]);
            Assert.Equal((int)t_job_primero["id"], (int)t_job_segundo["id"]);
            // id_zona is still 3 after the second call, so a field left out of an update keeps its
            // stored value.
            Assert.Equal(3, Sql("SELECT id_zona FROM ter_tercero WHERE tercero_nit = @p0", t_str_nit));
            // Each of the two calls must leave a successful entry in seg_registroPeticion under
            // this user and the f_str_agregarTerceros application name.
            Assert.Equal(2, Sql("SELECT COUNT(*) FROM seg_registroPeticion r JOIN seg_usuario u ON u.id = r.id_usuario "
                + "WHERE u.usuario = @p0 AND r.aplicacion = 'f_str_agregarTerceros' AND r.esExitosa = 1", s_admin));
        }

        [Fact]
        public void Actualizar_un_tercero_que_no_existe_responde_noexist()
        {
            // A PUT for a NIT that was never created gets 404 in the body and id 0 in place of a
            // row id.
            JObject t_job = (JObject)Llamar(HttpMethod.Put, "api/ter/tercero", s_admin, Cuerpo("ter_tercero", new JObject { { "tercero_nit", "nadie" + s_sufijo } }))[0];

            Assert.Equal(404, (int)t_job["respuesta"]);
            Assert.Equal(0, (int)t_job["id"]);
        }

        [Fact]
        public void Lista_de_precios_se_agrega_y_con_el_mismo_codigo_se_actualiza()
        {
            string t_str_codigo = "LP" + s_sufijo;
            // A POST with an existing code updates the list instead of failing, and the PUT after
            // it changes the same row again.
            JObject t_job_agregada = (JObject)Llamar(HttpMethod.Post, "api/ter/lista", s_admin, Cuerpo("cat_listaPrecio", new JObject { { "listaPrecio_codigo", t_str_codigo }, { "listaPrecio", "Base" } }))[0];
            JObject t_job_otra = (JObject)Llamar(HttpMethod.Post, "api/ter/lista", s_admin, Cuerpo("cat_listaPrecio", new JObject { { "listaPrecio_codigo", t_str_codigo }, { "listaPrecio", "Mayorista" } }))[0];
            JObject t_job_cambiada = (JObject)Llamar(HttpMethod.Put, "api/ter/lista", s_admin, Cuerpo("cat_listaPrecio", new JObject { { "listaPrecio_codigo", t_str_codigo }, { "listaPrecio", "Detal" } }))[0];

            Assert.Equal("Base", (string)t_job_agregada["descripcion"]);
            Assert.Equal("Mayorista", (string)t_job_otra["descripcion"]);
            Assert.Equal("Detal", (string)t_job_cambiada["descripcion"]);
            Assert.Equal((int)t_job_agregada["id"], (int)t_job_cambiada["id"]);
            // Three calls on one code leave exactly one row.
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM cat_listaPrecio WHERE listaPrecio_codigo = @p0", t_str_codigo));
        }

        [Fact]
        public void Sucursal_se_agrega_y_con_el_mismo_codigo_se_actualiza()
        {
            string t_str_codigo = "S" + s_sufijo;
            int t_int_tercero = Tercero("S");
            JObject t_job_agregada = (JObject)Llamar(HttpMethod.Post, "api/ter/sucursal", s_admin, Cuerpo("ter_sucursal", new JObject { { "sucursal_codigo", t_str_codigo }, { "sucursal", "Norte" }, { "id_tercero", t_int_tercero }, { "paraSoporte", true } }))[0];
            // The PUT sends only the code and Direccion; the check below expects paraSoporte and
            // id_tercero from the POST to be kept and the boolean true to be stored as 1.
            JObject t_job_cambiada = (JObject)Llamar(HttpMethod.Put, "api/ter/sucursal", s_admin, Cuerpo("ter_sucursal", new JObject { { "sucursal_codigo", t_str_codigo }, { "Direccion", "Calle 1" } }))[0];

            Assert.Equal("Norte", (string)t_job_agregada["descripcion"]);
            Assert.Equal((int)t_job_agregada["id"], (int)t_job_cambiada["id"]);
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM ter_sucursal WHERE sucursal_codigo = @p0 AND paraSoporte = 1 AND Direccion = 'Calle 1' AND id_tercero = @p1", t_str_codigo, t_int_tercero));
        }

        [Fact]
        public void Un_valor_que_no_es_del_tipo_de_su_columna_responde_schema()
        {
            // "abc" cannot be stored in the numeric id_tercero column, so the reply is expected to
            // be 400 and the row count below to stay 0.
            JObject t_job = (JObject)Llamar(HttpMethod.Post, "api/ter/sucursal", s_admin, Cuerpo("ter_sucursal", new JObject { { "sucursal_codigo", "X" + s_sufijo }, { "id_tercero", "abc" } }))[0];

            Assert.Equal(400, (int)t_job["respuesta"]);
            Assert.Equal(0, Sql("SELECT COUNT(*) FROM ter_sucursal WHERE sucursal_codigo = @p0", "X" + s_sufijo));
        }

        [Fact]
        public void Atributo_se_crea_y_con_el_mismo_codigo_se_actualiza()
        {
            string t_str_codigo = "AT" + s_sufijo;
            // The second POST sends the same code without valorMinimo and is expected to rename
            // the same row, keeping its id.
            JObject t_job_creado = (JObject)Llamar(HttpMethod.Post, "api/cat/atributo", s_admin, Cuerpo("cat_atributo", new JObject { { "atributo_codigo", t_str_codigo }, { "atributo", "Voltaje" }, { "valorMinimo", 110.5 } }))[0];
            JObject t_job_cambiado = (JObject)Llamar(HttpMethod.Post, "api/cat/atributo", s_admin, Cuerpo("cat_atributo", new JObject { { "atributo_codigo", t_str_codigo }, { "atributo", "Tension" } }))[0];

            Assert.Equal("Voltaje", (string)t_job_creado["descripcion"]);
            Assert.Equal("Tension", (string)t_job_cambiado["descripcion"]);
            Assert.Equal((int)t_job_creado["id"], (int)t_job_cambiado["id"]);
        }

        // ---------------------------------------------------------------------------------------
        // user's position
        // ---------------------------------------------------------------------------------------

        [Fact]
        public void Ubicacion_del_usuario_se_guarda_y_la_que_no_tiene_coordenadas_se_clasifica()
        {
            // The user's id is read back so that the expected codigo and the row check can be
            // built from it.
            int t_int_usuario = Sql("SELECT id FROM seg_usuario WHERE usuario = @p0", s_admin);
            // Two readings are sent in one array; the second has a non-numeric latitude, and the
            // reply holds one item per reading in the same order.
            JArray t_jar = Llamar(HttpMethod.Post, "api/geo/ubicacion/usuario", s_admin, new JArray(
                new JObject { { "latitud", "4.65" }, { "longitud", "-74.05" }, { "fecha", "2024-05-01T10:00:00" } },
                new JObject { { "latitud", "norte" }, { "longitud", "-74.05" }, { "fecha", "2024-05-01T10:05:00" } }).ToString());

            Assert.Equal(200, (int)t_jar[0]["respuesta"]);
            // A saved reading's code joins the table name, the user id and the reading's time
            // compacted to digits, separated by "|".
            Assert.Equal("seg_usuario|" + t_int_usuario + "|20240501100000", (string)t_jar[0]["codigo"]);
            Assert.StartsWith("GeolocalizacionInvalida|", (string)t_jar[1]["descripcion"]);
            // Both readings are stored, the valid one with its latitude and the invalid one marked
            // as GeolocalizacionInvalida, so two rows match.
            Assert.Equal(2, Sql("SELECT COUNT(*) FROM geo_ubicacion WHERE tabla = 'seg_usuario' AND idObjeto = @p0 AND (latitud = 4.65 OR ubicacion = 'GeolocalizacionInvalida')", t_int_usuario));
        }

        // ---------------------------------------------------------------------------------------
        // Helpers
        // ---------------------------------------------------------------------------------------

        private static string Cuerpo(string p_str_raiz, JObject p_job_registro)
        {
            // Wraps one record in an array under its table name, for example {"ter_tercero":
            // [{...}]}, the body shape the create and update routes read.
            return new JObject { { p_str_raiz, new JArray(p_job_registro) } }.ToString();
        }

        private static int Tercero(string p_str_nombre)
        {
            // Tercero("L") stores name "TL", NIT "TL" plus the suffix and short name "Corto L",
            // and returns the new id.
            return Sql("INSERT INTO ter_tercero (eid, tercero, tercero_nit, tercero_nombreCorto) VALUES ('01', @p0, @p1, @p2); SELECT LAST_INSERT_ID()", "T" + p_str_nombre, "T" + p_str_nombre + s_sufijo, "Corto " + p_str_nombre);
        }

        private static int Sucursal(string p_str_nombre, int p_int_tercero, int p_int_madre)
        {
            // The code is the given name plus the suffix, so Sucursal("O1", ...) can be matched by
            // the filter built from "O1" + s_sufijo; id_sucursal takes the mother's id, or 0 for a
            // top-level branch.
            return Sql("INSERT INTO ter_sucursal (eid, sucursal, sucursal_codigo, id_tercero, id_sucursal) VALUES ('01', @p0, @p1, @p2, @p3); SELECT LAST_INSERT_ID()",
                "Sucursal " + p_str_nombre, p_str_nombre + s_sufijo, p_int_tercero, p_int_madre);
        }

        /// <summary>
        /// Calls the route as the user and reads the reply as an array; a reply that is a JSON
        /// string holding the array (api/maestros/sucursales) is read inside.
        /// </summary>
        private static JArray Llamar(HttpMethod p_mtd_metodo, string p_str_ruta, string p_str_usuario, string p_str_cuerpo = null)
        {
            JToken t_jtk = Ayudas.Llamar(p_mtd_metodo, p_str_ruta, p_str_usuario, p_str_cuerpo);
            // api/maestros/sucursales replies with a JSON string that holds the array, so a string
            // token is parsed again, while any other token is cast straight to JArray.
            return t_jtk.Type == JTokenType.String ? JArray.Parse((string)t_jtk) : (JArray)t_jtk;
        }
    }
}
