/*
 * Runs the catalogue and stock routes end to end and checks both the JSON answer and the rows the
 * API wrote. Each test builds a body with Cuerpo, sends it through Ayudas.Llamar as the user the
 * static constructor inserts, and reads the tables back with Ayudas.Sql or Texto. The answer to a
 * write is an array with one entry per item sent, in the same order. Tests can therefore check a
 * rejected item and an accepted one from the same call. The random suffix is shared by every test
 * of the run, so queries filtered on the suffixed codes find only this run's rows.
 */
using System;
using System.Linq;
using System.Net.Http;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Xunit;
using static SAMMAPI.Tests.Ayudas;

namespace SAMMAPI.Tests
{
    /// <summary>
    /// Catalogue and stock through the API's pipeline: items of every subtype (api/cat/{subtipo}),
    /// stock per warehouse and equipment models (api/cat/inventario, api/cat/equipo), the
    /// technicians' catalogues (api/cat/reporteTecnico) and the expense catalogue (api/gas/catalogo).
    /// Every code carries a fresh suffix.
    /// </summary>
    public class CatalogoTests
    {
        /// <summary>
        /// The first 8 characters of a GUID in "N" format, which has 32 hex digits and no hyphens.
        /// The value is fixed once per run.
        /// </summary>
        private static readonly string s_sufijo = Guid.NewGuid().ToString("N").Substring(0, 8);
        private static readonly string s_admin = "admin_" + s_sufijo;

        /// <summary>
        /// Runs once before the first test of the class touches its members. Every call is made in
        /// the name of s_admin, so this row must exist before any request.
        /// </summary>
        static CatalogoTests()
        {
            // The appended SELECT LAST_INSERT_ID() gives back the new row's id, which this
            // constructor does not keep.
            Sql("INSERT INTO seg_usuario (eid, usuario, nombre) VALUES ('01', @p0, @p1); SELECT LAST_INSERT_ID()", s_admin, s_admin);
        }

        // items of every subtype --------------------------------------------------------------

        [Fact]
        public void Crear_un_item_de_cada_subtipo_hace_el_catalogo_y_la_fila_del_subtipo_con_el_mismo_id()
        {
            // Each subtype name is used three ways: in the route api/cat/{tipo}, in the body key
            // cat_catalogo_{tipo} and in the table cat_catalogo_{tipo}.
            foreach (string t_str_tipo in new[] { "repuesto", "equipo", "actividad", "tempario", "producto", "otro" })
            {
                string t_str_codigo = t_str_tipo + "-" + s_sufijo;
                // The name field key carries the subtype too, for example catalogo_repuesto for
                // "repuesto".
                JArray t_jar = Crear(t_str_tipo, new JObject { { "codigoInventario", t_str_codigo }, { "catalogo_" + t_str_tipo, "Item " + t_str_codigo }, { "precioVenta", 10 } });

                Assert.Equal(200, (int)t_jar[0]["respuesta"]);
                int t_int_id = (int)t_jar[0]["id"];
                // The generic row is found by code, name and price, and must carry the id the API
                // answered.
                Assert.Equal(t_int_id, Sql("SELECT id FROM cat_catalogo WHERE codigoInventario = @p0 AND catalogo = @p1 AND precioVenta = 10", t_str_codigo, "Item " + t_str_codigo));
                // The subtype table keeps the same id as cat_catalogo. Its name column has a dot
                // in it, for example `catalogo.repuesto`, so it must be back-quoted in SQL.
                Assert.Equal(t_int_id, Sql("SELECT id FROM cat_catalogo_" + t_str_tipo + " WHERE `catalogo." + t_str_tipo + "` = @p0", "Item " + t_str_codigo));
            }
        }

        [Fact]
        public void Crear_con_un_codigo_que_ya_existe_actualiza_el_item_y_acepta_nombres_con_mayuscula_inicial()
        {
            string t_str_codigo = "REP-" + s_sufijo;
            // The keys start with a capital letter here (CodigoInventario, Catalogo_repuesto,
            // Peso), and the API is expected to take them like the lower-case ones.
            int t_int_id = (int)Crear("repuesto", new JObject { { "CodigoInventario", t_str_codigo }, { "Catalogo_repuesto", "Filtro" }, { "Peso", 1.5 } })[0]["id"];

            // A second POST with the same code sends only the weight, so it must update the
            // existing item rather than add one.
            JArray t_jar = Crear("repuesto", new JObject { { "CodigoInventario", t_str_codigo }, { "Peso", 2.5 } });

            // Comparing [respuesta, id] as compact JSON checks both values in one assertion, for
            // example "[200,57]" against "[200,57]".
            Assert.Equal(new JArray(200, t_int_id).ToString(Formatting.None), new JArray(t_jar[0]["respuesta"], t_jar[0]["id"]).ToString(Formatting.None));
            // The weight moves to 2.5 while the name 'Filtro', which was not sent again, keeps its
            // value.
            Assert.Equal(t_int_id, Sql("SELECT id FROM cat_catalogo_repuesto WHERE peso = 2.5 AND `catalogo.repuesto` = 'Filtro' AND id = @p0", t_int_id));
            // Only one generic row exists for the code after both posts.
            Assert.Equal(1, Sql("SELECT COUNT(*) FROM cat_catalogo WHERE codigoInventario = @p0", t_str_codigo));
        }

        [Fact]
        public void Actualizar_cambia_solo_lo_enviado_y_un_codigo_que_no_existe_responde_noexist()
        {
            string t_str_codigo = "TMP-" + s_sufijo;
            int t_int_id = (int)Crear("tempario", new JObject { { "codigoInventario", t_str_codigo }, { "catalogo_tempario", "250h" }, { "periodoHoras", 250 } })[0]["id"];

            // A single PUT carries two items: one existing code with a new period and one code
            // that was never created.
            JArray t_jar = Llamar(HttpMethod.Put, "api/cat/tempario", s_admin, Cuerpo("tempario", new JObject { { "codigoInventario", t_str_codigo }, { "periodoHoras", 500 } }, new JObject { { "codigoInventario", "NO-" + s_sufijo } })) as JArray;

            Assert.Equal(new JArray(200, t_int_id).ToString(Formatting.None), new JArray(t_jar[0]["respuesta"], t_jar[0]["id"]).ToString(Formatting.None));
            Assert.Equal(t_int_id, Sql("SELECT id FROM cat_catalogo_tempario WHERE periodoHoras = 500 AND `catalogo.tempario` = '250h' AND id = @p0", t_int_id));
            // The unknown code fails on its own with 404 while the first item still answers 200.
            Assert.Equal(404, (int)t_jar[1]["respuesta"]);
            Assert.Equal("No existe el código de inventario NO-" + s_sufijo, (string)t_jar[1]["descripcion"]);
        }

        [Fact]
        public void El_codigo_de_un_producto_enviado_como_equipo_no_existe_para_el_equipo_y_no_escribe_nada()
        {
            string t_str_codigo = "PXE-" + s_sufijo;
            int t_int_id = (int)Crear("producto", new JObject { { "codigoInventario", t_str_codigo }, { "catalogo_producto", "Aceite" } })[0]["id"];

            // The code exists only as a product, so the equipment route must not find it.
            JArray t_jar = Crear("equipo", new JObject { { "codigoInventario", t_str_codigo }, { "catalogo_equipo", "Compresor" } });

            Assert.Equal(404, (int)t_jar[0]["respuesta"]);
            Assert.Equal("No existe el código de inventario " + t_str_codigo, (string)t_jar[0]["descripcion"]);
            // The product row keeps its name; nothing was overwritten with "Compresor".
            Assert.Equal("Aceite", Texto("SELECT catalogo FROM cat_catalogo WHERE id = @p0", t_int_id));
            Assert.Equal(0, Sql("SELECT COUNT(*) FROM cat_catalogo_equipo WHERE id = @p0", t_int_id));
        }

        [Fact]
        public void Un_item_sin_codigo_o_con_un_valor_que_no_es_del_tipo_se_rechaza_y_el_resto_se_escribe()
        {
            string t_str_codigo = "PRO-" + s_sufijo;
            // Three items in one POST: one with no code, one whose price is text, and one valid
            // item under a different code (suffix plus "b").
            JArray t_jar = Llamar(HttpMethod.Post, "api/cat/producto", s_admin, Cuerpo("producto",
                new JObject { { "catalogo_producto", "Sin código" } },
                new JObject { { "codigoInventario", t_str_codigo }, { "precioVenta", "caro" } },
                new JObject { { "codigoInventario", t_str_codigo + "b" } })) as JArray;

            Assert.Equal("Es requerido el campo codigoInventario", (string)t_jar[0]["descripcion"]);
            Assert.Equal(400, (int)t_jar[1]["respuesta"]);
            Assert.Equal("El valor 'caro' del campo precioVenta no es válido", (string)t_jar[1]["descripcion"]);
            Assert.Equal(200, (int)t_jar[2]["respuesta"]);
            // Only the item with the invalid price used this exact code, so a count of zero shows
            // it was not written even though a later item was.
            Assert.Equal(0, Sql("SELECT COUNT(*) FROM cat_catalogo WHERE codigoInventario = @p0", t_str_codigo));
        }

        [Fact]
        public void Un_usuario_que_no_existe_no_escribe_nada()
        {
            // The third argument names the calling user; "nadie_" plus the suffix was never
            // inserted.
            JArray t_jar = Llamar(HttpMethod.Post, "api/cat/otro", "nadie_" + s_sufijo, Cuerpo("otro", new JObject { { "codigoInventario", "X-" + s_sufijo } })) as JArray;

            Assert.Equal("No Existe el usuario nadie_" + s_sufijo, (string)t_jar[0]["descripcion"]);
            Assert.Equal(0, Sql("SELECT COUNT(*) FROM cat_catalogo WHERE codigoInventario = @p0", "X-" + s_sufijo));
        }

        // stock per warehouse and equipment models --------------------------------------------

        [Fact]
        public void Existencias_por_bodega_se_agregan_se_actualizan_y_se_leen_por_codigo()
        {
            // Stock rows refer to the item and the warehouse by their codes, not by their ids.
            string t_str_codigo = "INV-" + s_sufijo, t_str_bodega = "B" + s_sufijo;
            Crear("repuesto", new JObject { { "codigoInventario", t_str_codigo }, { "catalogo_repuesto", "Correa" } });
            // The warehouse is inserted with SQL because these tests call no route that creates
            // one.
            Sql("INSERT INTO gen_bodega (eid, bodega, bodega_codigo) VALUES ('01', 'Central', @p0)", t_str_bodega);
            JObject t_job_stock = new JObject { { "id_catalogo", t_str_codigo }, { "id_bodega", t_str_bodega }, { "existencia", 10 }, { "costo", 7.5 } };

            // The first PUT adds 10 units at cost 7.5 for the item in this warehouse.
            JArray t_jar1 = Llamar(HttpMethod.Put, "api/cat/inventario", s_admin, new JObject { { "cat_catalogo_bodega", new JArray(t_job_stock) } }.ToString()) as JArray;
            // The same JObject is changed and sent again, so the second PUT targets the same item
            // and warehouse pair.
            t_job_stock["existencia"] = 12;
            // The second PUT also carries a row for a warehouse code that does not exist.
            JArray t_jar2 = Llamar(HttpMethod.Put, "api/cat/inventario", s_admin, new JObject { { "cat_catalogo_bodega", new JArray(t_job_stock, new JObject { { "id_catalogo", t_str_codigo }, { "id_bodega", "NO" + s_sufijo } }) } }.ToString()) as JArray;
            JArray t_jar = Llamar(HttpMethod.Get, "api/cat/inventario/" + t_str_codigo + "/" + t_str_bodega, s_admin) as JArray;

            // The answer's codigo joins the two codes with "|", for example
            // "INV-1a2b3c4d|B1a2b3c4d".
            Assert.Equal(t_str_codigo + "|" + t_str_bodega, (string)t_jar1[0]["codigo"]);
            // The same id on both PUTs shows the second one updated the row instead of adding
            // another.
            Assert.Equal((int)t_jar1[0]["id"], (int)t_jar2[0]["id"]);
            Assert.Equal("No existe la bodega NO" + s_sufijo, (string)t_jar2[1]["descripcion"]);
            Assert.Single(t_jar);
            // The expected 12.0 is a double, which Newtonsoft writes as "12.0". An integer 12 in
            // the answer would serialize as "12" and fail the comparison.
            Assert.Equal(new JArray(t_str_codigo, t_str_bodega, 12.0, 7.5).ToString(Formatting.None), new JArray(t_jar[0]["id_catalogo"], t_jar[0]["id_bodega"], t_jar[0]["existencia"], t_jar[0]["costo"]).ToString(Formatting.None));
            // A code with no stock answers a first entry whose Mensaje field holds the no-results
            // text.
            Assert.Equal("No se encontraron resultados", (string)(Llamar(HttpMethod.Get, "api/cat/inventario/NO" + s_sufijo, s_admin)[0]["Mensaje"]));
        }

        [Fact]
        public void Los_modelos_de_equipo_se_listan_con_las_columnas_que_muestra_la_API()
        {
            string t_str_codigo = "EQ-" + s_sufijo;
            int t_int_id = (int)Crear("equipo", new JObject { { "codigoInventario", t_str_codigo }, { "catalogo_equipo", "Compresor" }, { "garantiaMeses", 12 } })[0]["id"];

            JArray t_jar = Llamar(HttpMethod.Get, "api/cat/equipo/" + t_str_codigo, s_admin) as JArray;

            // Assert.Single both checks that exactly one model came back and returns it.
            JObject t_job = (JObject)Assert.Single(t_jar);
            // The listing uses the dotted column name "catalogo.equipo" as the JSON key.
            Assert.Equal(new JArray(t_int_id, "Compresor", 12, t_str_codigo).ToString(Formatting.None), new JArray(t_job["id"], t_job["catalogo.equipo"], t_job["garantiaMeses"], t_job["codigoInventario"]).ToString(Formatting.None));
            // The uid column is not part of what the route returns.
            Assert.Null(t_job["uid"]);
            // The list without a code must also include the new model.
            Assert.Contains(Llamar(HttpMethod.Get, "api/cat/equipo", s_admin), x => (string)x["codigoInventario"] == t_str_codigo);
        }

        // the technicians' catalogues and the expense catalogue -------------------------------

        [Fact]
        public void Los_catalogos_del_reporte_tecnico_listan_lo_activo()
        {
            Sql("INSERT INTO doc_centroCosto (eid, centroCosto, centroCosto_codigo) VALUES ('01', 'Taller', @p0)", "CC" + s_sufijo);
            Sql("INSERT INTO doc_tipoDocumento (eid, tipoDocumento, tipoDocumento_codigo) VALUES ('01', 'Orden', @p0)", "TD" + s_sufijo);
            // This default text is inserted with active = 0, so the technicians' list must leave
            // it out.
            Sql("INSERT INTO gui_textoDefecto (eid, active, textoDefecto, textoDefecto_codigo, Texto) VALUES ('01', 0, 'Viejo', @p0, 'x')", "TX" + s_sufijo);
            Sql("INSERT INTO gen_bodega (eid, bodega, bodega_codigo) VALUES ('01', 'Móvil', @p0)", "BM" + s_sufijo);
            Crear("repuesto", new JObject { { "codigoInventario", "APP-" + s_sufijo }, { "catalogo_repuesto", "Fusible" } });

            Assert.Contains(Llamar(HttpMethod.Get, "api/cat/reporteTecnico/centrosCosto", s_admin), x => (string)x["centroCosto_codigo"] == "CC" + s_sufijo);
            Assert.Contains(Llamar(HttpMethod.Get, "api/cat/reporteTecnico/tiposDocumento", s_admin), x => (string)x["tipoDocumento_codigo"] == "TD" + s_sufijo);
            Assert.DoesNotContain(Llamar(HttpMethod.Get, "api/cat/reporteTecnico/textosDefecto", s_admin), x => (string)x["textoDefecto_codigo"] == "TX" + s_sufijo);
            Assert.Contains(Llamar(HttpMethod.Get, "api/cat/reporteTecnico/bodegas", s_admin), x => (string)x["bodega_codigo"] == "BM" + s_sufijo);
            Assert.Contains(Llamar(HttpMethod.Get, "api/cat/reporteTecnico/repuestos", s_admin), x => (string)x["codigoInventario"] == "APP-" + s_sufijo && (string)x["catalogo.repuesto"] == "Fusible");
            // No activity has id -7, so this route must answer an empty list rather than an error.
            Assert.Empty(Llamar(HttpMethod.Get, "api/cat/reporteTecnico/actividadesXid/-7/0", s_admin));
        }

        [Fact]
        public void El_catalogo_de_gastos_lista_los_otros_activos()
        {
            string t_str_codigo = "GAS-" + s_sufijo;
            int t_int_id = (int)Crear("otro", new JObject { { "codigoInventario", t_str_codigo }, { "catalogo_otro", "Peaje" } })[0]["id"];

            JToken t_jtk = Llamar(HttpMethod.Get, "api/gas/catalogo", s_admin);

            // The expense catalogue answers an object whose cat_catalogo_gasto array must hold
            // this code exactly once.
            JToken t_jtk_gasto = Assert.Single(t_jtk["cat_catalogo_gasto"], x => (string)x["codigoInventario"] == t_str_codigo);
            // The item's name comes back under gasto and its id as a string, which is why the
            // expected id is t_int_id.ToString().
            Assert.Equal(new JArray("Peaje", t_int_id.ToString()).ToString(Formatting.None), new JArray(t_jtk_gasto["gasto"], t_jtk_gasto["id"]).ToString(Formatting.None));
        }

        // -------------------------------------------------------------------------------------

        private static JArray Crear(string p_str_tipo, JObject p_job_item)
        {
            // Posts one item for the subtype as s_admin. The cast assumes the answer is an array.
            return (JArray)Llamar(HttpMethod.Post, "api/cat/" + p_str_tipo, s_admin, Cuerpo(p_str_tipo, p_job_item));
        }

        private static string Cuerpo(string p_str_tipo, params JObject[] p_jobV_items)
        {
            // The params array lets one body carry several items under the key
            // cat_catalogo_{tipo}, for example {"cat_catalogo_producto":[{...},{...}]}.
            return new JObject { { "cat_catalogo_" + p_str_tipo, new JArray(p_jobV_items) } }.ToString();
        }
    }
}
