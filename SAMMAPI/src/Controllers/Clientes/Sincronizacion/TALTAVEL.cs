/*
 * Processes the replies the TALTAVEL system returns to SAMM integration calls. f_manejarRespuesta
 * acts only on a successful call with a non-empty body, picks a handler by the lowercased
 * integration-point code, and always logs the handler's text. The stock and third-party handlers
 * expect a {"state": ..., "data": [...]} body. For each data object they add snake_case copies of
 * the camelCase fields, hand the whole object to a samcore service, and collect one result line
 * per row. The state-change handler reads "state" and "message" and passes them to the base
 * class's document-state update, using m_str_resultadoEnvioDatos and a flag.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Linq;
using capadatos;
using Newtonsoft.Json.Linq;
using samcore;

namespace Controllers.Clientes.Sincronizacion
{
    public partial class TALTAVEL : SistemaIntegrar
    {
        public TALTAVEL(capadatos.samm_datos.syn_sistemaIntegrar p_obj_sistemaIntegrar, int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_urlConsumir, int p_int_idObjetoSAMM, capadatos.samm_datos.syn_puntoIntegracion p_obj_puntoIntegracion)
            : base(p_obj_sistemaIntegrar, p_int_idUsuario, p_str_eid, p_str_uid, p_str_urlConsumir, p_int_idObjetoSAMM, p_obj_puntoIntegracion)
        {
        }

        public void f_autenticar()
        {

        }
        /// <summary>
        /// This hides the base method, so calls made through the base type use the base
        /// implementation.
        /// </summary>
        public void f_enviarInformacion(DataSet p_dts_datos)
        {

        }

        /// <summary>
        /// Handles TALTAVEL imports of warehouse stock, third parties and spare parts, plus
        /// document state changes. An empty handler result is logged as "&lt;code&gt; sin
        /// respuesta".
        /// </summary>
        public override void f_manejarRespuesta()
        {
            // Stays empty when the call failed or the body was empty; it is then replaced below.
            string t_str_resultado = string.Empty;
            // Filled only inside the success branch, so a failed call logs " sin respuesta" with
            // no code in front.
            string t_str_PuntoIntegracion = string.Empty;

            if (m_webService.m_bol_consumoExitoso && !string.IsNullOrEmpty(m_webService.m_str_bodyResponse))
            {
                // Lowercasing lets the stored code match the lowercase labels below whatever its
                // case.
                t_str_PuntoIntegracion = m_obj_puntoIntegracion.a_str_puntoIntegracion_codigo.ToLower();
                switch (t_str_PuntoIntegracion)
                {
                    case "getcatalogobodega":
                        t_str_resultado = f_str_getcatalogoBodega();
                        break;
                    case "getterceros":
                        t_str_resultado = f_str_getTerceros();
                        break;
                    case "getrepuestos":
                        t_str_resultado = f_str_getRepuestos();
                        break;
                    case "cambioestado":
                        t_str_resultado = f_str_documentos();
                        break;
                    default:
                        t_str_resultado = "No tiene manejo";
                        break;
                }
            }

            // Only an exactly empty text is replaced. For example, a getcatalogobodega reply whose
            // state is false returns "" and is logged as "getcatalogobodega sin respuesta". "No
            // tiene manejo" and any other handler text are logged unchanged.
            if (t_str_resultado == "")
            {
                t_str_resultado = t_str_PuntoIntegracion + " sin respuesta";
            }
            f_generarLog("logManejoResp_" + m_obj_sistemaIntegrar.a_str_sistemaIntegrar_codigo, t_str_resultado);
        }

        /// <summary>
        /// Imports stock rows only when "state" is true and "data" is a non-empty array. A failure
        /// in one row is logged and the loop continues.
        /// </summary>
        private string f_str_getcatalogoBodega()
        {
            // Gets one line per data row. It stays empty when state is absent, false or
            // unparseable, or when data is empty.
            string t_str_txtres = "";
            string t_str_temp = string.Empty;//variable temporal
            // Parsed outside any try, so a body that is not a JSON object throws out of this
            // method and out of f_manejarRespuesta before anything is logged.
            JObject t_jso_respuesta = JObject.Parse(m_webService.m_str_bodyResponse);
            bool t_bol_estado;
            // Passed by ref to the stock service and reused across rows, so each result line shows
            // whatever id it holds after that row's call.
            capadatos.samm_datos.cat_catalogo_bodega t_obj_stock = null;

            // bool.TryParse ignores case, so a JSON true, whose text is "True", is accepted.
            if (t_jso_respuesta["state"] != null && bool.TryParse(t_jso_respuesta["state"].ToString(), out t_bol_estado))
            {
                if (t_bol_estado) //si esta en true entonces procesa
                {
                    if (t_jso_respuesta["data"] == null || t_jso_respuesta["data"].ToString() == string.Empty)
                    {
                        return t_str_txtres;
                    }

                    // Also outside the per-row try, so a data node that is not an array ends the
                    // whole import with an exception.
                    JArray t_jar_data = JArray.Parse(t_jso_respuesta["data"].ToString());
                    // A single stock service instance handles every row of this reply.
                    samcore.IBodega t_obj_bodega = samcore.FabricaBodega.f_obj_obtenerBodega(m_int_idUsuario, m_str_eid, m_str_uid);

                    // The foreach casts each element to JObject before the row's try begins, so a
                    // non-object element throws out of the loop and no later rows are imported.
                    foreach (JObject t_jso_nodo in t_jar_data)
                    {
                        try
                        {
                            // Copies the camelCase fields into the snake_case names the stock
                            // service reads. Ids are trimmed of spaces.
                            t_jso_nodo.Add("id_catalogo", t_jso_nodo["idCatalogo"] != null ? t_jso_nodo["idCatalogo"].ToString().TrimStart(' ').TrimEnd(' ') : string.Empty);
                            // TrimStart(' ') and TrimEnd(' ') remove only space characters; tabs
                            // and line breaks remain.
                            t_jso_nodo.Add("id_bodega", t_jso_nodo["idBodega"] != null ? t_jso_nodo["idBodega"].ToString().TrimStart(' ').TrimEnd(' ') : string.Empty);
                            // catalogoBodega is copied without trimming.
                            t_jso_nodo.Add("catalogo_bodega", t_jso_nodo["catalogoBodega"] != null ? t_jso_nodo["catalogoBodega"].ToString() : string.Empty);

                            // One variable serves all seven numeric fields, and each TryParse
                            // overwrites it before it is read.
                            double t_dbl_result;
                            // The "." is swapped for the current culture's decimal separator
                            // before parsing. For example, "1.5" becomes "1,5" under a comma
                            // culture. Values that fail to parse are stored as 0.
                            if (!double.TryParse(t_jso_nodo["existencia"].ToString().Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), out t_dbl_result))
                            {
                                t_jso_nodo["existencia"] = 0;
                            }
                            else
                            {
                                // The parsed double replaces the original token, so the service
                                // receives a JSON number instead of text.
                                t_jso_nodo["existencia"] = t_dbl_result;
                            }

                            // As with existencia, a field missing from the row makes ToString
                            // throw and sends the row to the catch without calling the service. A
                            // value that is present but unparseable only becomes 0.
                            if (!(double.TryParse(t_jso_nodo["costo"].ToString().Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), out t_dbl_result)))
                            {
                                t_jso_nodo["costo"] = 0;
                            }
                            else
                            {
                                t_jso_nodo["costo"] = t_dbl_result;
                            }

                            if (!(double.TryParse(t_jso_nodo["existenciaMaxima"].ToString().Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), out t_dbl_result)))
                            {
                                t_jso_nodo["existenciaMaxima"] = 0;
                            }
                            else
                            {
                                t_jso_nodo["existenciaMaxima"] = t_dbl_result;
                            }

                            if (!(double.TryParse(t_jso_nodo["existenciaMinima"].ToString().Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), out t_dbl_result)))
                            {
                                t_jso_nodo["existenciaMinima"] = 0;
                            }
                            else
                            {
                                t_jso_nodo["existenciaMinima"] = t_dbl_result;
                            }

                            if (!(double.TryParse(t_jso_nodo["disponible"].ToString().Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), out t_dbl_result)))
                            {
                                t_jso_nodo["disponible"] = 0;
                            }
                            else
                            {
                                t_jso_nodo["disponible"] = t_dbl_result;
                            }

                            if (!(double.TryParse(t_jso_nodo["enOrdenes"].ToString().Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), out t_dbl_result)))
                            {
                                t_jso_nodo["enOrdenes"] = 0;
                            }
                            else
                            {
                                t_jso_nodo["enOrdenes"] = t_dbl_result;
                            }

                            if (!(double.TryParse(t_jso_nodo["reservado"].ToString().Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator), out t_dbl_result)))
                            {
                                t_jso_nodo["reservado"] = 0;
                            }
                            else
                            {
                                t_jso_nodo["reservado"] = t_dbl_result;
                            }

                            // The node still carries its original camelCase fields alongside the
                            // added snake_case copies and the converted numbers.
                            t_str_temp = t_obj_bodega.f_str_agregarInventario(t_jso_nodo, ref t_obj_stock);
                            // Each line records the service result and the stock id, for example
                            // "ok|42|".
                            t_str_txtres += t_str_temp + "|" + t_obj_stock.a_int_id + "|" + Environment.NewLine;
                        }
                        catch (Exception exc)
                        {
                            // A failed row adds its message and stack trace with no id column, and
                            // the loop continues with the next row.
                            t_str_txtres += exc.Message + "|" + exc.StackTrace + Environment.NewLine;
                        }
                    }
                }
            }
            return t_str_txtres;
        }

        /// <summary>
        /// Creates or updates each third party depending on whether its NIT already exists. It
        /// returns a diagnostic string when nothing was produced.
        /// </summary>
        private string f_str_getTerceros()
        {
            string t_str_txtres = "";
            string t_str_temp = string.Empty;//variable temporal
            // Parsed outside any try, as in the stock import, so a body that is not an object
            // throws out of f_manejarRespuesta.
            JObject t_jso_respuesta = JObject.Parse(m_webService.m_str_bodyResponse);
            bool t_bol_estado;
            // Set by the client service through its out parameter on each call.
            capadatos.samm_datos.ter_tercero t_obj_tercero = null;

            if (t_jso_respuesta["state"] != null && bool.TryParse(t_jso_respuesta["state"].ToString(), out t_bol_estado))
            {
                if (t_bol_estado) //si esta en true entonces procesa
                {
                    if (t_jso_respuesta["data"] == null || t_jso_respuesta["data"].ToString() == string.Empty)
                    {
                        // An absent or empty data node returns the empty text, which the caller
                        // logs as "getterceros sin respuesta".
                        return t_str_txtres;
                    }

                    JArray t_jar_data = JArray.Parse(t_jso_respuesta["data"].ToString());
                    // The client service and the query helper are created once and reused for
                    // every row.
                    samcore.Iclientes t_obj_cliente = samcore.Fabricacliente.obtenerCliente(m_int_idUsuario, m_str_eid, m_str_uid);
                    samcore.ConsultaBD t_obj_consultaBD = new samcore.ConsultaBD();
                    foreach (JObject t_jso_nodo in t_jar_data)
                    {
                        try
                        {
                            // Unlike the stock ids, these copies are not trimmed; a missing
                            // camelCase field becomes an empty string.
                            t_jso_nodo.Add("tercero_nit", t_jso_nodo["terceroNit"] != null ? t_jso_nodo["terceroNit"].ToString() : string.Empty);
                            t_jso_nodo.Add("id_estadoTercero", t_jso_nodo["idEstadoTercero"] != null ? t_jso_nodo["idEstadoTercero"].ToString() : string.Empty);
                            t_jso_nodo.Add("tercero_codigo", t_jso_nodo["terceroCodigo"] != null ? t_jso_nodo["terceroCodigo"].ToString() : string.Empty);
                            t_jso_nodo.Add("id_naturalezaTercero", t_jso_nodo["idNaturalezaTercero"] != null ? t_jso_nodo["idNaturalezaTercero"].ToString() : string.Empty);
                            t_jso_nodo.Add("tercero_nombreCorto", t_jso_nodo["terceroNombreCorto"] != null ? t_jso_nodo["terceroNombreCorto"].ToString() : string.Empty);
                            t_jso_nodo.Add("id_zona", t_jso_nodo["idZona"] != null ? t_jso_nodo["idZona"].ToString() : string.Empty);

                            // Single quotes are doubled because the NIT is placed inside a SQL
                            // filter string.
                            if (t_obj_consultaBD.f_dtt_datosXtabla("ter_tercero", "tercero_nit ='" + t_jso_nodo["tercero_nit"].ToString().Replace("'", "''") + "'", "id", m_str_eid).Rows.Count == 0)
                            {
                                // No row matched the NIT, so the third party is created.
                                t_str_temp = t_obj_cliente.f_str_agregarTerceros(t_jso_nodo, out t_obj_tercero);
                            }
                            else
                            {
                                // Any match, even several rows with the same NIT, leads to an
                                // update.
                                t_str_temp = t_obj_cliente.f_str_actualizarTerceros(t_jso_nodo, out t_obj_tercero);
                            }

                            // The tercero variable is shared across iterations, so a row whose
                            // call fails may log no id because of the exception.
                            t_str_txtres += t_str_temp + "|" + t_obj_tercero.a_int_id + "|" + Environment.NewLine;
                        }
                        catch (Exception exc)
                        {
                            // An error in one row, including a failed NIT lookup, is recorded, and
                            // the remaining rows are still processed.
                            t_str_txtres += exc.Message + "|" + exc.StackTrace + Environment.NewLine;
                        }
                    }
                    // Empty here only when data held no rows, because every row adds either a
                    // result line or an error line. For example, "[]" gives "t_jar_data.Count: 0".
                    if (t_str_txtres == "")
                    {
                        t_str_txtres = "t_jar_data.Count: " + t_jar_data.Count().ToString();
                    }
                }
                else
                {
                    // A false reply is reported as "nodo state:False", because JSON booleans print
                    // with a capital letter.
                    t_str_txtres = "nodo state:" + t_jso_respuesta["state"].ToString();
                }
            }
            else
            {
                // Covers both an absent state node and one whose text is not a boolean, such as
                // "ok".
                t_str_txtres = "no se detecta nodo state en la respuesta";
            }
            return t_str_txtres;
        }

        /// <summary>
        /// A missing or unparseable "state" counts as not processed. When "message" is present, it
        /// becomes the result text for the state update.
        /// </summary>
        private string f_str_documentos()
        {
            // Stays empty on success, so a completed state update is logged as "cambioestado sin
            // respuesta".
            string resultado = string.Empty;
            // Stays false unless state parses to true; TryParse also sets false when parsing
            // fails.
            bool t_bol_procesado = false;
            try
            {
                JObject t_jso_respuesta = JObject.Parse(m_webService.m_str_bodyResponse);
                if (t_jso_respuesta["state"] != null)
                {
                    bool.TryParse(t_jso_respuesta["state"].ToString(), out t_bol_procesado);
                }
                if (t_jso_respuesta["message"] != null)
                {
                    // Without a message node, m_str_resultadoEnvioDatos keeps whatever value it
                    // already held.
                    m_str_resultadoEnvioDatos = t_jso_respuesta["message"].ToString();
                }

                // Runs inside the try, so an exception from the state update is also returned as
                // the result text.
                f_manejarRespuestaEstadoDocumento(m_obj_puntoIntegracion.a_int_id, t_bol_procesado);
            }
            catch (Exception exc)
            {
                resultado = exc.Message;
            }
            return resultado;
        }
    }
}
