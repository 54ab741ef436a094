/*
 * Checks the plumbing that every route relies on: the response envelope, the caller resolved from
 * Basic authentication, and the request log that LogRequest writes. A test-only controller either
 * answers with the caller's ids or throws, so one route covers both the success and the failure
 * path. The tests reach it through Get, which sends through Ayudas with or without a Basic header,
 * and then read the log back with SQL. The static constructor runs
 * Ayudas.s_configuracionAntesDelContexto once, before the first test of the class runs.
 */
using System;
using System.Configuration;
using System.Net.Http;
using System.Web.Http;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json.Linq;
using SAMMAPI.ActionFilters;
using Xunit;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// A route of the tests only: says who is calling, as Usuario sees it, under the request log
    /// of LogRequest; "fallar" makes it throw.
    /// </summary>
    [Authorize]
    public class SondaPlumbingController : ApiController
    {
        /// <summary>
        /// The module and application given to LogRequest ("pruebas", "sonda") are the values the
        /// log query in the Basic test filters on. Changing either one breaks that assertion.
        /// </summary>
        [HttpGet, Route("api/pruebas/sonda")]
        [LogRequest("pruebas", "sonda")]
        public JObject Get(bool fallar = false)
        {
            // The "error|" prefix is the message type. The test expects a 402 envelope whose
            // description is the text after the prefix.
            if (fallar)
                throw new ApplicationException("error|La sonda falló a propósito");
            // The reply exposes only what Usuario resolves for the authenticated request, so the
            // test can compare it with the row it inserted.
            var usuario = new Usuario();
            return new JObject { { "id", usuario.m_int_idUsuario }, { "eid", usuario.m_str_eid }, { "uid", usuario.m_str_uid } };
        }
    }

    public class PlumbingTests
    {
        [Fact]
        public void El_sobre_lleva_el_tipo_del_mensaje_y_sin_tipo_es_error_de_aplicacion()
        {
            // With the "schema" type, the envelope is expected to carry 400, the given code and
            // id, and only the text after the first '|'.
            var sobre = new MiscelaneaWS().f_job_armarRespuesta("R-1", "schema|Falta el campo codigo", 7);
            Assert.Equal(400, (int)sobre["respuesta"]);
            Assert.Equal("R-1", (string)sobre["codigo"]);
            Assert.Equal("Falta el campo codigo", (string)sobre["descripcion"]);
            Assert.Equal(7, (int)sobre["id"]);

            // This text has no recognised type before its '|'. The description therefore keeps the
            // whole string, spaces included, and the code falls back to 402.
            var error = MiscelaneaWS.f_job_armarRespuestaError("Objeto no encontrado | detalle");
            Assert.Equal(402, (int)error["respuesta"]);
            Assert.Equal("Objeto no encontrado | detalle", (string)error["descripcion"]);
        }

        [Fact]
        public void Quien_llama_por_Basic_queda_en_la_respuesta_y_en_el_registro_de_la_peticion()
        {
            string usuario = "sonda" + Guid.NewGuid().ToString("N").Substring(0, 8);
            // The user row sets eid '07' but no uid. The uid the probe reports is therefore
            // expected to come from the "licencia" app setting (checked below), not from this row.
            int idUsuario = Ayudas.Sql("INSERT INTO seg_usuario (eid, usuario, nombre) VALUES ('07', @p0, 'Sonda'); SELECT LAST_INSERT_ID();", usuario);

            JObject quien = JObject.Parse(Get("api/pruebas/sonda", usuario));
            Assert.Equal(idUsuario, (int)quien["id"]);
            Assert.Equal("07", (string)quien["eid"]);
            Assert.Equal(ConfigurationManager.AppSettings["licencia"], (string)quien["uid"]);

            JObject error = JObject.Parse(Get("api/pruebas/sonda?fallar=true", usuario));
            Assert.Equal(402, (int)error["respuesta"]);
            Assert.Equal("La sonda falló a propósito", (string)error["descripcion"]);

            // GROUP_CONCAT orders the rows by id, so the success row comes first. SUBSTRING_INDEX
            // keeps each response up to its first '|'.
            string marcas = (string)Ayudas.Valor("SELECT GROUP_CONCAT(CONCAT(esExitosa, ':', SUBSTRING_INDEX(mensajeRespuesta, '|', 1)) ORDER BY id SEPARATOR ',') " +
                                        "FROM seg_registroPeticion WHERE id_usuario = @p0 AND modulo = 'pruebas' AND aplicacion = 'sonda'", idUsuario);
            // The comparison is exact, so the trailing space after NoOk is part of the expected
            // text.
            Assert.Equal("1:Ok,0:NoOk ", marcas);
        }

        [Fact]
        public void Una_version_ilegible_da_el_sobre_de_error_y_marca_la_peticion_fallida()
        {
            // A random suffix makes the value unique, so the log row can be found by
            // registroPeticion alone.
            string valor = "no-es-base64-" + Guid.NewGuid().ToString("N");
            JObject sobre = JObject.Parse(Get("api/actualizacion/validarVersion/" + valor, null));
            Assert.Equal(402, (int)sobre["respuesta"]);

            string marca = (string)Ayudas.Valor("SELECT CONCAT(esExitosa, ':', SUBSTRING_INDEX(mensajeRespuesta, '|', 1)) FROM seg_registroPeticion " +
                                       "WHERE aplicacion = 'f_str_validarVersion' AND registroPeticion = @p0", valor);
            Assert.Equal("0:fallido", marca);
        }

        [Fact]
        public void El_detalle_de_un_reporte_trae_la_foto_que_la_app_envio()
        {
            string usuario = "foto" + Guid.NewGuid().ToString("N").Substring(0, 8);
            // Builds the minimum data chain: a user, an order type, a subtype with
            // archivosAdjuntosApp = 1, an order of that subtype and a report. The photo body then
            // points at that order and report.
            Ayudas.Sql("INSERT INTO seg_usuario (uid, eid, usuario, nombre, clave, cambiarClave) VALUES ('SIN-LICENCIA', '01', @p0, @p0, SHA2('clave', 256), 0); SELECT LAST_INSERT_ID()", usuario);
            int tipo = Ayudas.Sql("INSERT INTO doc_tipoDocumento (eid, tipoDocumento, tipoDocumento_codigo) VALUES ('01', 'OT', @p0); SELECT LAST_INSERT_ID()", usuario);
            int subtipo = Ayudas.Sql("INSERT INTO doc_subtipoDocumento (eid, subtipoDocumento, subtipoDocumento_codigo, prefijo, id_tipoDocumento, archivosAdjuntosApp) VALUES ('01', 'Servicio', @p0, @p0, @p1, 1); SELECT LAST_INSERT_ID()", usuario, tipo);
            int ot = Ayudas.Sql("INSERT INTO doc_documento (eid, documento, id_subtipoDocumento) VALUES ('01', 'OT', @p0); SELECT LAST_INSERT_ID()", subtipo);
            int reporte = Ayudas.Sql("INSERT INTO ort_reporteTecnico (eid, reporteTecnico) VALUES ('01', 'Reporte'); SELECT LAST_INSERT_ID()");
            // The JSON uses single quotes, which Json.NET accepts, so no escaping is needed inside
            // the C# string.
            string foto = "{'reporteServicioArchivo': {'id_ot': " + ot + ", 'id_reporte': " + reporte + ", 'id_programacion': 1, 'descripcion': 'Tablero', 'imagen': {'base64': 'iVBORw0KGgoAAAANSUhEUgAAAAQAAAAECAIAAAAmkwkpAAAAEElEQVR4nGP4z8AARwzEcQCukw/x0F8jngAAAABJRU5ErkJggg=='}}}";

            JToken enviada = Ayudas.Llamar(HttpMethod.Post, "api/servicio/actArcSer", usuario, foto);
            JToken detalle = Ayudas.Llamar(HttpMethod.Get, "api/servicio/detalleCli/" + reporte, usuario);

            Assert.Equal(200, (int)enviada["respuesta"]);
            Assert.Equal(reporte, (int)detalle["reporte"]["id"]);
            Assert.Equal("Tablero", (string)detalle["archivos"][0]["descripcion"]);
        }

        static PlumbingTests()
        {
            Ayudas.s_configuracionAntesDelContexto();
        }

        /// <summary>GET through the pipeline as the user by Basic (none: anonymous); the reply's text.</summary>
        private static string Get(string ruta, string usuario)
        {
            // A null user sends no Authorization header, so the request is anonymous.
            return Ayudas.Enviar(HttpMethod.Get, ruta, usuario == null ? null : Ayudas.Basic(usuario)).Texto;
        }
    }
}
