/*
 * Imports data returned by a sync call into the local model. The handling is chosen by the
 * integration point's code: warehouse inventory, third parties, catalogs, branches or equipment.
 * Handling runs only when the call succeeded and the body is non-empty. Each importer first runs
 * f_str_validarRespuesta, which returns the rows under detalle.Table or an error message. It then
 * normalizes numeric fields, decides insert or update, and calls a factory-created business object
 * once per row. Results build up as one line per row ("message|id|"), and a failing row adds its
 * exception text without stopping the rest. The combined text is written to a log named after the
 * system code.
 */
using System;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Data;
using SAMMAPI.Models;
using Newtonsoft.Json;
using System.ServiceModel;
using System.Web;
using capadatos.samm_datos;
using System.Web.Http;
using Microsoft.IdentityModel.Tokens;
using System.IdentityModel.Tokens.Jwt;
using System.Security.Claims;
using Google.Apis.Auth.OAuth2;
using samm_logica;
using samcore;
using samcore.Mantenimiento;
using Newtonsoft.Json.Linq;
using System.Linq;
using samcore;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Microsoft.IdentityModel.Tokens;
using System.IdentityModel.Tokens.Jwt;
using System.Linq;
using System.Security.Claims;
using Newtonsoft.Json.Linq;
using System.Globalization;
using System;
using Newtonsoft.Json.Linq;
using System.Drawing.Printing;


namespace Controllers.Clientes.Sincronizacion
{
    public class Siesa : SistemaIntegrar
    {
        public Siesa(syn_sistemaIntegrar p_obj_sistemaIntegrar, int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_urlConsumir, int p_int_idObjetoSAMM, syn_puntoIntegracion p_obj_puntoIntegracion) :
            base(p_obj_sistemaIntegrar, p_int_idUsuario, p_str_eid, p_str_uid, p_str_urlConsumir, p_int_idObjetoSAMM, p_obj_puntoIntegracion)
        {
        }

        public void f_autenticar()
        {

        }

        public void f_enviarInformacion(DataSet p_dts_datos)
        {

        }

        public override void f_manejarRespuesta()
        {
            // It stays empty when the call failed or returned no body, and is then replaced by the
            // fallback text after the switch.
            string resultado = string.Empty;

            string puntoIntegracion = string.Empty;
            puntoIntegracion = m_obj_puntoIntegracion.a_str_puntoIntegracion_codigo.ToLower();
            if (m_webService.m_bol_consumoExitoso && !string.IsNullOrEmpty(m_webService.m_str_bodyResponse))
            {
                switch (puntoIntegracion)
                {
                    case "getcatalogobodega":
                        resultado = f_str_getcatalogoBodega();
                        break;
                    case "getterceros":
                        resultado = f_str_getTerceros();
                        break;
                    case "getcatalogos":
                        resultado = f_str_getCatalogos();
                        break;
                    case "getsucursales":
                        resultado = f_str_getSucursales();
                        break;
                    case "getequipos":
                        resultado = f_str_getEquipos();

                        break;
                    default:
                        resultado = "No tiene manejo";
                        break;
                }

            }

            // Example: a failed "getSucursales" call, or a getcatalogobodega import with zero rows
            // that returns "", is logged as "getsucursales sin respuesta".
            if (resultado == "")
                resultado = puntoIntegracion + " sin respuesta";

            f_generarLog("logManejoResp_" + m_obj_sistemaIntegrar.a_str_sistemaIntegrar_codigo, resultado);
        }//Fin f_manejarRespuesta

        /// <summary>
        /// Returns an empty string on success, with p_jar_data set to the rows. Any other return
        /// value is a message and leaves p_jar_data as an empty array. The expected shape is
        /// {"codigo":0,"detalle":{"Table":[…]}}.
        /// </summary>
        private string f_str_validarRespuesta(out JArray p_jar_data)
        {
            string resultado = string.Empty;
            p_jar_data = new JArray();

            try
            {
                JObject jsonResponse = JObject.Parse(m_webService.m_str_bodyResponse);

                // codigo must be present and parse to 0. A body with no detalle key makes the
                // ToString call throw, which ends in the general catch below.
                if (jsonResponse["codigo"] != null && int.TryParse(jsonResponse["codigo"].ToString(), out int codigo) && codigo == 0 && !string.IsNullOrEmpty(jsonResponse["detalle"].ToString()))
                {
                    // A detalle that is a plain string, or a Table that renders as empty text,
                    // means there is nothing to import. An empty array "[]" passes this check and
                    // yields zero rows.
                    if (jsonResponse["detalle"] is JObject == false || string.IsNullOrEmpty(jsonResponse["detalle"]["Table"].ToString()))
                    {
                        resultado = "no se detecta información para sincronizar";
                        return resultado;
                    }

                    // A Table that is not a JSON array makes JArray.Parse throw
                    // JsonReaderException, which is caught below.
                    p_jar_data = JArray.Parse(jsonResponse["detalle"]["Table"].ToString());
                }
                else
                {
                    // Example: {"codigo":3,"detalle":"x"} returns "código de respuesta: 3 y
                    // detalle: x".
                    resultado = $"código de respuesta: {jsonResponse["codigo"]} y detalle: {jsonResponse["detalle"]}";
                }

                return resultado;
            }
            catch (JsonReaderException ex)
            {
                // Reached when the body is not valid JSON, since JObject.Parse throws
                // JsonReaderException.
                resultado = "error al parsear la respuesta JSON: " + ex.Message;
                return resultado;
            }
            catch (Exception ex)
            {
                resultado = "ocurrió un error inesperado: " + ex.Message;
                return resultado;
            }
        }

        /// <summary>
        /// Returns the attribute as a double, or 0 when the key is missing or the text does not
        /// parse. The "." is swapped for the current culture's decimal separator because
        /// double.TryParse uses that culture. Example: with "," as separator, "12.5" becomes "12,5"
        /// and parses to 12.5.
        /// </summary>
        private double f_dbl_ajustarDecimal(JObject p_job_inventario, string p_str_atributo)
        {
            if (p_job_inventario.ContainsKey(p_str_atributo) && double.TryParse(p_job_inventario[p_str_atributo].ToString().Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), out double decimalValue))
            {
                return decimalValue;
            }

            return 0;
        }

        /// <summary>
        /// Builds the body of an SQL IN list from the distinct values of one attribute. Each value
        /// is wrapped in single quotes, and embedded quotes are doubled. Example: A, B, A, O'K
        /// gives "'A','B','O''K'". If no row has the attribute, it returns a message and leaves
        /// p_str_valores empty.
        /// </summary>
        private string f_str_ArrayToComas(JArray p_jar_data, string p_str_atributo, out string p_str_valores)
        {

            string resultado = string.Empty;
            p_str_valores = string.Empty;
            var valoresUnicos = p_jar_data
                        .Where(row => row[p_str_atributo] != null)
                        .Select(row => row[p_str_atributo].ToString())
                            .Distinct()
                                .Select(value => $"'{value.Replace("'", "''")}'");
            if (valoresUnicos.Count() == 0)
            {
                resultado += $"No existe {p_str_atributo} en la respuesta" + Environment.NewLine;
                return resultado;
            }   

            p_str_valores = string.Join(",", valoresUnicos);

            return resultado;
        }

        /// <summary>
        /// Every row is normalized and handed to f_str_agregarInventario with no prior lookup.
        /// Insert-versus-update for inventory is left to that call.
        /// </summary>
        private string f_str_getcatalogoBodega()
        {
            string resultado;

            string resultadoSincro = string.Empty;
            JArray t_jar_data = new JArray();
            resultadoSincro = f_str_validarRespuesta(out t_jar_data);
            if (resultadoSincro != "")
                return resultadoSincro;

            //Inicio el script para actualizar cada registro
            IBodega a_obj_bodega = FabricaBodega.f_obj_obtenerBodega(m_int_idUsuario, m_str_eid, m_str_uid);
            // One entity object is reused for all rows through ref, so the id logged per row is
            // whatever the last call left in it.
            cat_catalogo_bodega t_cat_catalogo_bodega = new cat_catalogo_bodega(m_int_idUsuario);
            foreach (JObject job_inventario in t_jar_data)
            {
                try
                {

                    // Each of the seven stock and cost fields is rewritten as a double, and
                    // missing ones become 0, before the row reaches the inventory logic.
                    job_inventario["existencia"] = f_dbl_ajustarDecimal(job_inventario, "existencia");
                    job_inventario["costo"] = f_dbl_ajustarDecimal(job_inventario, "costo");
                    job_inventario["existenciaMaxima"] = f_dbl_ajustarDecimal(job_inventario, "existenciaMaxima");
                    job_inventario["existenciaMinima"] = f_dbl_ajustarDecimal(job_inventario, "existenciaMinima");
                    job_inventario["disponible"] = f_dbl_ajustarDecimal(job_inventario, "disponible");
                    job_inventario["enOrdenes"] = f_dbl_ajustarDecimal(job_inventario, "enOrdenes");
                    job_inventario["reservado"] = f_dbl_ajustarDecimal(job_inventario, "reservado");

                    resultado = a_obj_bodega.f_str_agregarInventario(job_inventario, ref t_cat_catalogo_bodega);
                    resultadoSincro += resultado + "|" + t_cat_catalogo_bodega.a_int_id.ToString() + "|" + Environment.NewLine;
                    
                }
                catch (Exception ex)
                {
                    // Catching per row lets the remaining rows still import, and the stack trace
                    // goes into the log.
                    resultadoSincro += ex.Message + "|" + ex.StackTrace + Environment.NewLine;
                }

            }

            // With zero rows this returns "", which the caller turns into the "sin respuesta"
            // text.
            return resultadoSincro;
        }

        /// <summary>
        /// Imports third parties by tercero_nit, adding those not yet in ter_tercero and updating
        /// the rest.
        /// </summary>
        private string f_str_getTerceros()
        {
            string resultado;

            string resultadoSincro = string.Empty;
            JArray t_jar_data = new JArray();
            resultadoSincro = f_str_validarRespuesta(out t_jar_data);
            if (resultadoSincro != "")
                return resultadoSincro;

            //Inicio el script para actualizar cada registro
            Iclientes a_obj_cliente = Fabricacliente.obtenerCliente(m_int_idUsuario, m_str_eid, m_str_uid);
            ConsultaBD t_cons_consultarTercero = new ConsultaBD();
            ter_tercero t_ter_tercero = new ter_tercero(m_int_idUsuario);
            foreach (JObject job_tercero in t_jar_data)
            {
                try
                {
                    // Quotes in the NIT are doubled before the lookup. A row without tercero_nit
                    // compares against '' through the null-conditional.
                    if (t_cons_consultarTercero.f_dtt_datosXtabla("ter_tercero", $"tercero_nit ='{job_tercero["tercero_nit"]?.ToString().Replace("'", "''")}'", "id", m_str_eid).Rows.Count == 0)
                        resultado = a_obj_cliente.f_str_agregarTerceros(job_tercero, out t_ter_tercero);
                    else
                        resultado = a_obj_cliente.f_str_actualizarTerceros(job_tercero, out t_ter_tercero);

                    // Each line is the business call's message followed by the id that call put
                    // into t_ter_tercero.
                    resultadoSincro += resultado + "|" + t_ter_tercero.a_int_id.ToString() + "|" + Environment.NewLine;

                }
                catch (Exception ex)
                {
                    resultadoSincro += ex.Message + "|" + ex.StackTrace + Environment.NewLine;
                }

            }

            // An empty row set yields "t_jar_data.Count: 0", so the caller's fallback text does
            // not apply here.
            if (resultadoSincro == "")
                resultadoSincro = "t_jar_data.Count: " + t_jar_data.Count();

            return resultadoSincro;
        }

        /// <summary>
        /// Two lookups run once for the whole batch instead of once per row. One fetches the
        /// subtypes matching the incoming id_subTipoCatalogo codes, the other the existing catalogs
        /// matching the incoming codigoInventario values. Each row is then typed through its
        /// subtype's id_tipoCatalogo and added or updated in the matching catalog entity.
        /// </summary>
        private string f_str_getCatalogos()
        {
            ConsultaBD t_cbd_consultaDB = new ConsultaBD();
            cat_catalogo_equipo t_cc_cateqipo = null;
            cat_catalogo_repuesto t_cc_catrepuesto = null;
            cat_catalogo_actividad t_cc_catrealizar = null;
            cat_catalogo_tempario t_cc_catmanodeobra = null;
            cat_catalogo_producto t_cc_catproducto = null;
            cat_catalogo_otro t_cc_catotros = null;
            ICatalogo t_i_catalogo = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid, m_str_uid);

            string resultado;

            string resultadoSincro = string.Empty;
            JArray t_jar_data = new JArray();
            resultadoSincro = f_str_validarRespuesta(out t_jar_data);
            if (resultadoSincro != "")
                return resultadoSincro;

            // Stops the whole import if no row carries id_subTipoCatalogo. resultadoSincro is
            // empty here, so the += acts as a plain assignment.
            resultadoSincro += f_str_ArrayToComas(t_jar_data, "id_subTipoCatalogo", out string valoresCatalogo);
            if (resultadoSincro != "")
                return resultadoSincro;
            DataTable dttsubtipoCatalogo = t_cbd_consultaDB.f_dtt_datosXtabla("cat_subtipoCatalogo", "subtipoCatalogo_Codigo IN (" + valoresCatalogo + ")", "id, subtipoCatalogo_Codigo, id_tipoCatalogo", m_str_eid);
            // The same out variable is reused, now holding the list of inventory codes for the
            // second lookup.
            resultadoSincro += f_str_ArrayToComas(t_jar_data, "codigoInventario", out valoresCatalogo);
            if (resultadoSincro != "")
                return resultadoSincro;
            DataTable dttCatalogo = t_cbd_consultaDB.f_dtt_datosXtabla("cat_catalogo", "codigoInventario IN (" + valoresCatalogo + ")", "id,codigoInventario", m_str_eid);

            foreach (JObject job_catalogo in t_jar_data)
            {
                try
                {
                    bool existe = true;
                    // Fifteen numeric fields are normalized through f_dbl_ajustarDecimal so the
                    // catalog logic receives doubles, with 0 for missing or unparsable values.
                    job_catalogo["duracionEstimada"] = f_dbl_ajustarDecimal(job_catalogo, "duracionEstimada");
                    job_catalogo["garantiaDias"] = f_dbl_ajustarDecimal(job_catalogo, "garantiaDias");
                    job_catalogo["garantiaHoras"] = f_dbl_ajustarDecimal(job_catalogo, "garantiaHoras");
                    job_catalogo["garantiaMeses"] = f_dbl_ajustarDecimal(job_catalogo, "garantiaMeses");
                    job_catalogo["horasDetencion"] = f_dbl_ajustarDecimal(job_catalogo, "horasDetencion");
                    job_catalogo["modoAjuste"] = f_dbl_ajustarDecimal(job_catalogo, "modoAjuste");
                    job_catalogo["periodoAlquiler"] = f_dbl_ajustarDecimal(job_catalogo, "periodoAlquiler");
                    job_catalogo["periodoDias"] = f_dbl_ajustarDecimal(job_catalogo, "periodoDias");
                    job_catalogo["periodoHoras"] = f_dbl_ajustarDecimal(job_catalogo, "periodoHoras");
                    job_catalogo["peso"] = f_dbl_ajustarDecimal(job_catalogo, "peso");
                    job_catalogo["precioVenta"] = f_dbl_ajustarDecimal(job_catalogo, "precioVenta");
                    job_catalogo["porcGarantia"] = f_dbl_ajustarDecimal(job_catalogo, "porcGarantia");
                    job_catalogo["porcTropicalizacion"] = f_dbl_ajustarDecimal(job_catalogo, "porcTropicalizacion");
                    job_catalogo["tiempoConsecucion"] = f_dbl_ajustarDecimal(job_catalogo, "tiempoConsecucion");
                    job_catalogo["costo"] = f_dbl_ajustarDecimal(job_catalogo, "costo");

                    //Para determinar el tipo de catalogo
                    DataRow[] drs;
                    // A row is skipped with a message when it lacks the subtype code or matches
                    // zero or more than one subtype row. This guarantees drs holds exactly one row
                    // at the switch.
                    if (job_catalogo.ContainsKey("id_subTipoCatalogo"))
                    {
                        drs = dttsubtipoCatalogo.Select($"subtipoCatalogo_Codigo = '{job_catalogo["id_subTipoCatalogo"]}'");
                        if (drs.Length != 1)
                        {
                            resultadoSincro += $"El subtipoCatalogo no existe o está duplicado" + Environment.NewLine;
                            continue;
                        }
                    }
                    else
                    {
                        resultadoSincro += $"El campo id_subTipoCatalogo no está en la respuesta" + Environment.NewLine;
                        continue;
                    }

                    // existe becomes false only when no stored catalog has this codigoInventario,
                    // which selects the agregar call over actualizar.
                    var drsCatalogo = dttCatalogo.Select($"codigoInventario = '{job_catalogo["codigoInventario"]}'");
                    if (drsCatalogo.Length == 0)
                        existe = false;

                    object idSubtidoCatalogo = null;
                    // The subtype's stored catalog type chooses the entity. Each case copies the
                    // generic "catalogo" object under a type-specific key such as
                    // "catalogo_equipo" before calling the matching add or update method.
                    switch ((enu_tipoCatalogo)drs[0]["id_tipoCatalogo"])
                    {
                        case enu_tipoCatalogo.Equipo:
                            job_catalogo["catalogo_equipo"] = job_catalogo["catalogo"];
                            resultado = existe ? t_i_catalogo.f_str_actualizarEquipo(job_catalogo, ref t_cc_cateqipo) : t_i_catalogo.f_str_agregarEquipo(job_catalogo, ref t_cc_cateqipo);
                            idSubtidoCatalogo = t_cc_cateqipo.a_int_id;
                            break;
                        case enu_tipoCatalogo.Repuesto:
                            job_catalogo["catalogo_repuesto"] = job_catalogo["catalogo"];
                            resultado = existe ? t_i_catalogo.f_str_actualizarRepuesto(job_catalogo, ref t_cc_catrepuesto) : t_i_catalogo.f_str_agregarRepuesto(job_catalogo, ref t_cc_catrepuesto);
                            idSubtidoCatalogo = t_cc_catrepuesto.a_int_id;
                            break;
                        case enu_tipoCatalogo.Actividad:
                            job_catalogo["catalogo_actividad"] = job_catalogo["catalogo"];
                            resultado = existe ? t_i_catalogo.f_str_actualizarActividad(job_catalogo, ref t_cc_catrealizar) : t_i_catalogo.f_str_agregarActividad(job_catalogo, ref t_cc_catrealizar);
                            idSubtidoCatalogo = t_cc_catrealizar.a_int_id;
                            break;
                        case enu_tipoCatalogo.Tempario:
                            job_catalogo["catalogo_tempario"] = job_catalogo["catalogo"];
                            resultado = existe ? t_i_catalogo.f_str_actualizarTempario(job_catalogo, ref t_cc_catmanodeobra) : t_i_catalogo.f_str_agregarTempario(job_catalogo, ref t_cc_catmanodeobra);
                            idSubtidoCatalogo = t_cc_catmanodeobra.a_int_id;
                            break;
                        case enu_tipoCatalogo.Producto:
                            job_catalogo["catalogo_producto"] = job_catalogo["catalogo"];
                            resultado = existe ? t_i_catalogo.f_str_actualizarProducto(job_catalogo, ref t_cc_catproducto) : t_i_catalogo.f_str_agregarProducto(job_catalogo, ref t_cc_catproducto);
                            idSubtidoCatalogo = t_cc_catproducto.a_int_id;
                            break;
                        case enu_tipoCatalogo.Otros:
                            job_catalogo["catalogo_otro"] = job_catalogo["catalogo"];
                            resultado = existe ? t_i_catalogo.f_str_actualizarOtro(job_catalogo, ref t_cc_catotros) : t_i_catalogo.f_str_agregarOtro(job_catalogo, ref t_cc_catotros);
                            idSubtidoCatalogo = t_cc_catotros.a_int_id;
                            break;
                        default:
                            // For an unhandled type, idSubtidoCatalogo stays null, so the line
                            // reads "SubtipoCatalogo sin manejo||".
                            resultado = ("SubtipoCatalogo sin manejo");
                            break;
                    }

                    // Example: an update that returns "ok" for entity id 57 adds "ok|57|".
                    resultadoSincro += resultado + "|" + idSubtidoCatalogo + "|" + Environment.NewLine;

                }
                catch (Exception ex)
                {
                    resultadoSincro += ex.Message + "|" + ex.StackTrace + Environment.NewLine;
                }
            }

            return resultadoSincro;
        }

        /// <summary>
        /// Same pattern as the third-party import, keyed by sucursal_codigo against ter_sucursal.
        /// This factory receives no uid argument.
        /// </summary>
        private string f_str_getSucursales()
        {
            string resultado;

            string resultadoSincro = string.Empty;
            JArray t_jar_data = new JArray();
            resultadoSincro = f_str_validarRespuesta(out t_jar_data);

            if (resultadoSincro != "")
                return resultadoSincro;

            //Inicio el script para actualizar cada registro
            Isucursal a_obj_sucursal = Fabricasucursal.obtenerSucursal(m_int_idUsuario, m_str_eid);
            ConsultaBD t_cons_consultaSucursal = new ConsultaBD();
            ter_sucursal t_ter_sucursal = new ter_sucursal(m_int_idUsuario);
            foreach (JObject job_sucursal in t_jar_data)
            {
                try
                {
                    // A missing sucursal_codigo becomes '' in the filter, so such rows are looked
                    // up against that empty code.
                    if (t_cons_consultaSucursal.f_dtt_datosXtabla("ter_sucursal", $"sucursal_codigo ='{job_sucursal["sucursal_codigo"]?.ToString().Replace("'", "''")}'", "id", m_str_eid).Rows.Count == 0)
                        resultado = a_obj_sucursal.f_str_agregarSucursal(job_sucursal, ref t_ter_sucursal);
                    else
                        resultado = a_obj_sucursal.f_str_actualizarSucursal(job_sucursal, ref t_ter_sucursal);

                    resultadoSincro += resultado + "|" + t_ter_sucursal.a_int_id.ToString() + "|" + Environment.NewLine;

                }
                catch (Exception ex)
                {
                    resultadoSincro += ex.Message + "|" + ex.StackTrace + Environment.NewLine;
                }

            }

            // An empty row set is reported as a count instead of empty text.
            if (resultadoSincro == "")
                resultadoSincro = "t_jar_data.Count: " + t_jar_data.Count();

            return resultadoSincro;
        }

        /// <summary>
        /// Same insert-or-update pattern, keyed by equipo_serial against equ_equipo. The lookup
        /// uses the inherited a_consultaDB rather than a new ConsultaBD.
        /// </summary>
        private string f_str_getEquipos()
        {
            IEquipo equipo = FabricaEquipo.f_str_CrearEquipo(m_int_idUsuario, m_str_eid, m_str_uid);
            string resultado;

            string resultadoSincro = string.Empty;
            JArray t_jar_data = new JArray();
            resultadoSincro = f_str_validarRespuesta(out t_jar_data);
            if (!string.IsNullOrEmpty(resultadoSincro))
                return resultadoSincro;

            equ_equipo t_equ_equipo = new equ_equipo(m_int_idUsuario);
            foreach (JObject job_equipo in t_jar_data.Cast<JObject>())
            {
                try
                {
                    if (a_consultaDB.f_dtt_datosXtabla("equ_equipo", $"equipo_serial = '{job_equipo["equipo_serial"]?.ToString().Replace("'", "''")}'", "id", m_str_eid).Rows.Count == 0)
                        resultado = equipo.f_str_agregarEquipo(job_equipo, ref t_equ_equipo);
                    else
                        resultado = equipo.f_str_actualizarEquipo(job_equipo, ref t_equ_equipo);

                    // Unlike the other importers, lines here use " | " with spaces and no trailing
                    // pipe, for example "ok | 12".
                    resultadoSincro += $"{resultado} | {t_equ_equipo.a_int_id}{Environment.NewLine}";
                }
                catch (Exception ex)
                {
                    resultadoSincro += $"{ex.Message} | {ex.StackTrace}{Environment.NewLine}";
                }
            }

            // With zero rows this returns "t_jar_data.Count: 0" instead of empty text.
            if (string.IsNullOrEmpty(resultadoSincro))
                resultadoSincro = $"t_jar_data.Count: {t_jar_data.Count()}";

            return resultadoSincro;
        }
    }
}
