/*
 * Registers insurance-style causes and services as catalog data linked to a third party found by a
 * ramo-producto code, and exposes this through two authorized POST endpoints. Each controller
 * action logs the raw body, builds a SELVIRO with the session user's id, eid and uid, calls one of
 * its methods, and marks the logged request with the outcome. f_str_crearCausas finds or creates a
 * gen_tipoServicio row per cause and links it to the third party in gen_configuracionServicio.
 * f_str_crearServicios requires that type to exist already; for each service it finds or creates a
 * cat_catalogo.actividad row and links it the same way. Results are JSON objects built by
 * f_job_armarRespuesta from a status string shaped like kind|message.
 */
using capadatos.samm_datos;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json.Linq;
using samcore;
using System;
using System.Data;
using System.Data.Common;
using System.Net.Http;
using System.Web.Http;

namespace Controllers.Servicios.SELVIRO
{
    /// <summary>
    /// Holds the session identity that every query and insert uses. m_int_idUsuario goes to the
    /// entity constructors, while m_str_uid and m_str_eid go to f_strInsertar and
    /// f_dtt_datosXtabla.
    /// </summary>
    public class SELVIRO : ISIAB
    {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        public SELVIRO(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        /// <summary>
        /// Expects a body like {"causas":[...]} where each element carries ramo, producto, causa
        /// and descripcion. It returns {"causas":[...]} with one result per element, or a single
        /// schema error object when causas is missing or an empty string. Elements are handled
        /// independently, so a failing cause does not stop the ones after it.
        /// </summary>
        public string f_str_crearCausas(string p_str_request)
        {
            string resp = "";
            IMiscelaneaWS miscActual = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            JObject request = JObject.Parse(p_str_request);
            JArray arrCausas = new JArray();
            JObject jobResp = new JObject();
            if (request.SelectToken("causas") != null && request.SelectToken("causas").ToString() != "")
            {
                JArray jsonCausas = JArray.Parse(request.SelectToken("causas").ToString());
                // The foreach casts each element to JObject, so an element that is not an object
                // throws. The exception reaches the controller's catch, which replaces the whole
                // response with one error.
                foreach (JObject causa in jsonCausas)
                {
                    int idTipoServicio = 0;
                    // The "xx" defaults stay in the reported id when a field is missing, so the
                    // caller can still tell which cause failed. For example, a missing ramo with
                    // producto P and causa C gives the id xx-P-C.
                    string ramo = "xx", producto = "xx", tipoServicio = "xx", descripcion = "";
                    // resp starts as the semicolon list of missing field names. An empty string
                    // means ramo, producto and causa were all present.
                    resp = f_str_evaluarCamposCausa(causa, ref producto, ref tipoServicio, ref ramo);

                    if (causa.SelectToken("descripcion") == null || causa.SelectToken("descripcion").ToString() == "")
                        resp += "descripcion;";
                    else
                        descripcion = causa.SelectToken("descripcion").ToString();

                    // This id is echoed in the result for this cause. For example, ramo 10,
                    // producto 20 and causa 7 give 10-20-7.
                    string id = ramo + "-" + producto + "-" + tipoServicio;
                    if (resp == "")
                    {
                        // Zero means no third party matched. That is reported as an error for this
                        // cause only.
                        int idTercero = f_int_buscarTercero(ramo, producto);
                        if (idTercero > 0)
                        {
                            int tipoServicioId = 0;
                            bool esInsert = false;
                            // Single quotes are doubled so the code value can sit inside the SQL
                            // string literal of the filter.
                            DataTable dtblConsulta = new ConsultaBD().f_dtt_datosXtabla("gen_tipoServicio",
                                "tipoServicio_codigo = '" + tipoServicio.Replace("'", "''") + "'", "id, tipoServicio", m_str_eid);
                            // A code that does not exist yet is inserted with the sent description
                            // and no warranty, and esInsert then allows the link step. When
                            // f_strInsertar returns a message, esInsert stays false.
                            if (dtblConsulta.Rows.Count == 0)
                            {
                                gen_tipoServicio tipoServicioAc = new gen_tipoServicio(m_int_idUsuario)
                                {
                                    a_str_tipoServicio_codigo = tipoServicio,
                                    a_str_tipoServicio = descripcion,
                                    a_bol_tieneGarantia = false,
                                    a_int_diasGarantia = 0
                                };
                                resp = tipoServicioAc.f_strInsertar(m_str_uid, m_str_eid, null);
                                if (resp == "")
                                {
                                    tipoServicioId = tipoServicioAc.a_int_id;
                                    esInsert = true;
                                }
                            }
                            else
                            {
                                tipoServicioId = int.Parse(dtblConsulta.Rows[0]["id"].ToString());
                                // An existing code is accepted only when its stored description
                                // equals the one sent. DataTable.Select filters the rows already
                                // loaded, in memory. A different description leads to the
                                // cannot-be-modified error instead of updating the row.
                                esInsert = dtblConsulta.Select("tipoServicio = '" + descripcion.Replace("'", "''") + "'").Length > 0;
                            }

                            if (esInsert)
                            {
                                // The link is keyed by third party and service type, with
                                // id_catalogo left at 0. An existing link is reused, so resending
                                // the same cause returns the same id instead of adding a second
                                // row.
                                DataTable dtblConsCatEnc = new ConsultaBD().f_dtt_datosXtabla("gen_configuracionServicio",
                                    "id_tercero = " + idTercero + " and " + "id_tipoServicio = " + tipoServicioId, "id", m_str_eid);
                                if (dtblConsCatEnc.Rows.Count == 0)
                                {
                                    gen_configuracionServicio catalogoEncAc = new gen_configuracionServicio(m_int_idUsuario)
                                    {
                                        a_int_id_catalogo = 0,
                                        a_int_id_tercero = idTercero,
                                        a_int_id_tipoServicio = tipoServicioId
                                    };
                                    resp = catalogoEncAc.f_strInsertar(m_str_uid, m_str_eid, null);
                                    // The new id is read even if the insert returned a message. In
                                    // that case resp is non-empty and the result carries that
                                    // message instead of ok|.
                                    idTipoServicio = catalogoEncAc.a_int_id;
                                }
                                else
                                {
                                    idTipoServicio = int.Parse(dtblConsCatEnc.Rows[0]["id"].ToString());
                                }
                            }
                            else
                            {
                                resp = "error|El tipo servicio '" + descripcion + "' con codigo " + tipoServicio + " no puede ser modificado";
                            }

                            // Only a run where no step produced a message becomes ok|, the success
                            // status handed to f_job_armarRespuesta.
                            if (resp == "")
                                resp = "ok|";
                        }
                        else
                        {
                            resp = "error|No existe el tercero con el ramo-producto: " + ramo + "-" + producto;
                        }
                    }
                    else
                    {
                        // Worked example: a missing descripcion alone gives schema|Falta el campo:
                        // descripcion;, no debe ser vacio/null;.
                        resp = "schema|Falta el campo: " + resp + ", no debe ser vacio/null;";
                    }

                    // idTipoServicio is the gen_configuracionServicio id when linking succeeded,
                    // and 0 on any early error.
                    arrCausas.Add(miscActual.f_job_armarRespuesta(id, resp, idTipoServicio));
                }
                jobResp.Add("causas", arrCausas);
            }
            else
            {
                jobResp = miscActual.f_job_armarRespuesta(null, "schema|El campo causas es requerido no null/vacio", 0);
            }
            return jobResp.ToString();
        }

        /// <summary>
        /// Expects one object with ramo, producto, causa and a servicios array. Unlike
        /// f_str_crearCausas, it never creates the service type. A header-level problem (a missing
        /// field, an unknown third party or an unknown type) returns a single error object instead
        /// of per-service results.
        /// </summary>
        public string f_str_crearServicios(string p_str_request)
        {
            string resp = "";
            IMiscelaneaWS miscActual = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            JObject causa = JObject.Parse(p_str_request);
            JObject jobResp = new JObject();
            JArray arrJobRespServicios = new JArray();
            JArray jsonServicios = new JArray();
            string ramo = "", producto = "", tipoServicio = "";
            resp = f_str_evaluarCamposCausa(causa, ref producto, ref tipoServicio, ref ramo);

            if (causa.SelectToken("servicios") == null || causa.SelectToken("servicios").ToString() == "")
                resp += "servicios;";
            else
                jsonServicios = JArray.Parse(causa.SelectToken("servicios").ToString());

            if (resp == "")
            {
                int idTipoServicio = 0;
                int idTercero = f_int_buscarTercero(ramo, producto);
                if (idTercero > 0)
                {
                    DataTable dtblConsulta = new ConsultaBD().f_dtt_datosXtabla("gen_tipoServicio",
                        "tipoServicio_codigo = '" + tipoServicio.Replace("'", "''") + "'", "id, tipoServicio", m_str_eid);

                    // A code created by f_str_crearCausas is found here by the same
                    // tipoServicio_codigo filter. Only the first matching row is used.
                    if (dtblConsulta.Rows.Count > 0)
                    {
                        idTipoServicio = int.Parse(dtblConsulta.Rows[0]["id"].ToString());
                        // Each service is validated and stored on its own, so the servicios array
                        // holds one result per element, in input order.
                        foreach (JObject servicio in jsonServicios)
                        {
                            arrJobRespServicios.Add(f_job_insertarServicio(servicio, idTercero, idTipoServicio, miscActual));
                        }
                    }
                    else
                    {
                        resp = "error|No existe el tipo servicio con codigo: " + tipoServicio;
                    }
                }
                else
                {
                    resp = "error|No existe el tercero con el ramo-producto: " + ramo + "-" + producto;
                }
            }

            // resp stays empty only when every header check passed. Per-service errors live inside
            // arrJobRespServicios and do not change it.
            if (resp == "")
            {
                jobResp.Add("servicios", arrJobRespServicios);
            }
            else
            {
                jobResp = miscActual.f_job_armarRespuesta(null, resp, 0);
            }

            return jobResp.ToString();
        }

        /// <summary>
        /// Validates one service, then finds or creates its catalog activity under the code
        /// claseServicio-servicio and links it to the third party and service type. It returns a
        /// result whose numeric id is the gen_configuracionServicio id, or 0 when nothing was
        /// linked.
        /// </summary>
        private JObject f_job_insertarServicio(JObject p_job_servicio, int p_int_idTercero, int p_int_idTipoServicio, IMiscelaneaWS p_miscelanea)
        {
            string resp = "";
            int idConfigServ = 0;
            string claseServ = "xx", servicio = "xx", descServicio = "";
            if (p_job_servicio.SelectToken("claseServicio") == null || p_job_servicio.SelectToken("claseServicio").ToString() == "")
            {
                resp += "claseServicio;";
            }
            else
            {
                claseServ = p_job_servicio.SelectToken("claseServicio").ToString();
            }

            if (p_job_servicio.SelectToken("servicio") == null || p_job_servicio.SelectToken("servicio").ToString() == "")
            {
                resp += "servicio;";
            }
            else
            {
                servicio = p_job_servicio.SelectToken("servicio").ToString();
            }

            if (p_job_servicio.SelectToken("descripcion") == null || p_job_servicio.SelectToken("descripcion").ToString() == "")
            {
                resp += "descripcion;";
            }
            else
            {
                descServicio = p_job_servicio.SelectToken("descripcion").ToString();
            }

            // For example, claseServicio 3 and servicio 15 give the code 3-15. That code is both
            // the catalog code looked up and the id reported back.
            string code = claseServ + "-" + servicio;
            if (resp == "")
            {
                int catalogoId = 0;
                bool esInsert = false;
                // The column catalogo.actividad is aliased to catalogo so the in-memory Select
                // below can filter on the plain name.
                DataTable dtblConsulta = new ConsultaBD().f_dtt_datosXtabla("cat_catalogo.actividad",
                    "cat_catalogo_actividad_catalogo_codigo = '" + code.Replace("'", "''") + "'", "id, [catalogo.actividad] as catalogo", m_str_eid);
                if (dtblConsulta.Rows.Count == 0)
                {
                    // A new activity gets the description as both of its name fields and sub-type
                    // 5, and esInsert is set only if the insert returns no message.
                    cat_catalogo_actividad catActividadAc = new cat_catalogo_actividad(m_int_idUsuario)
                    {
                        a_str_catalogo_actividad = descServicio,
                        a_str_catalogo = descServicio,
                        a_str_catalogo_codigo = code,
                        a_int_id_subTipoCatalogo = 5
                    };
                    resp = catActividadAc.f_strInsertar(m_str_uid, m_str_eid, null);
                    if (resp == "")
                    {
                        catalogoId = catActividadAc.a_int_id;
                        esInsert = true;
                    }
                }
                else
                {
                    // As with service types, an existing code is reused only when its stored
                    // description matches exactly.
                    esInsert = dtblConsulta.Select("catalogo = '" + descServicio.Replace("'", "''") + "'").Length > 0;
                    catalogoId = int.Parse(dtblConsulta.Rows[0]["id"].ToString());
                }

                if (esInsert)
                {
                    DataTable dtblConsCatEnc = new ConsultaBD().f_dtt_datosXtabla("gen_configuracionServicio",
                        "id_tercero = " + p_int_idTercero + " and " + "id_tipoServicio = " + p_int_idTipoServicio + " and " + "id_catalogo = " + catalogoId, "id", m_str_eid);
                    if (dtblConsCatEnc.Rows.Count == 0)
                    {
                        gen_configuracionServicio catalogoEncAc = new gen_configuracionServicio(m_int_idUsuario)
                        {
                            a_int_id_catalogo = catalogoId,
                            a_int_id_tercero = p_int_idTercero,
                            a_int_id_tipoServicio = p_int_idTipoServicio
                        };
                        resp = catalogoEncAc.f_strInsertar(m_str_uid, m_str_eid, null);
                        idConfigServ = catalogoEncAc.a_int_id;
                    }
                    else
                    {
                        idConfigServ = int.Parse(dtblConsCatEnc.Rows[0]["id"].ToString());
                    }

                    if (resp == "")
                        resp = "ok|";
                }
                else if (resp == "")
                {
                    // This is reached only when resp is still empty, meaning the code exists with
                    // a different description. An insert failure from the catalog step keeps its
                    // own message because of the else-if guard.
                    resp = "error|La actividad '" + descServicio + "' con codigo " + code + " no puede ser modificada";
                }
            }
            else
            {
                resp = "schema|Falta el campo: " + resp + ", no debe ser vacio/null";
            }
            // The code travels as the result's id and idConfigServ as its numeric value; with a
            // schema error the code may contain xx placeholders.
            return p_miscelanea.f_job_armarRespuesta(code, resp, idConfigServ);
        }

        /// <summary>
        /// Looks up ter_tercero rows whose fax column equals ramo-producto, for example 10-20. It
        /// returns the first matching id, or 0 when none match.
        /// </summary>
        private int f_int_buscarTercero(string p_str_ramo, string p_str_producto)
        {
            DataTable dtblTercero = new ConsultaBD().f_dtt_datosXtabla("ter_tercero", "fax = '" + p_str_ramo.Replace("'", "''") + "-" + p_str_producto.Replace("'", "''") + "'", "id", m_str_eid);
            if (dtblTercero.Rows.Count > 0)
            {
                return int.Parse(dtblTercero.Rows[0]["id"].ToString());
            }
            return 0;
        }

        /// <summary>
        /// Checks ramo, producto and causa in that order and appends each missing name to a
        /// semicolon list. It fills a ref value only for fields that are present, so the caller's
        /// defaults survive otherwise. For example, a body missing only causa returns causa;.
        /// </summary>
        private string f_str_evaluarCamposCausa(JObject p_job_causa, ref string p_str_producto, ref string p_str_causa, ref string p_str_ramo)
        {
            string resp = "";
            if (p_job_causa.SelectToken("ramo") == null || p_job_causa.SelectToken("ramo").ToString() == "")
            {
                resp += "ramo;";
            }
            else
            {
                p_str_ramo = p_job_causa.SelectToken("ramo").ToString();
            }
            if (p_job_causa.SelectToken("producto") == null || p_job_causa.SelectToken("producto").ToString() == "")
            {
                resp += "producto;";
            }
            else
            {
                p_str_producto = p_job_causa.SelectToken("producto").ToString();
            }
            if (p_job_causa.SelectToken("causa") == null || p_job_causa.SelectToken("causa").ToString() == "")
            {
                resp += "causa;";
            }
            else
            {
                p_str_causa = p_job_causa.SelectToken("causa").ToString();
            }

            return resp;
        }
    }


    /// <summary>
    /// Both actions follow the same flow. Each reads the body, logs it with the caller IP and URL,
    /// runs the matching SELVIRO method, and then marks the logged request as succeeded or failed.
    /// </summary>
    [Authorize]
    [RoutePrefix("api/cli/selviro")]
    public class SELVIROController : ApiController
    {

        [HttpPost]
        [Route("causas")]
        public async System.Threading.Tasks.Task<JObject> f_str_crearCausas()
        {
            string str_pet = await Request.Content.ReadAsStringAsync();
            IUtilizacionServicios utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string url = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;

            IUsuario objUsuario = new Usuario();
            int int_idUsuario = objUsuario.f_int_obtenerIdUsuario();
            int pet_id = 0;
            IMiscelaneaWS miscActual = new MiscelaneaWS();
            // The request is logged before processing, so the catch path below can still mark it
            // through pet_id.
            pet_id = utilizacion.f_int_registrarPeticion(int_idUsuario,
                "[" + miscActual.GetUserIP() + "] [" + url + "]",
                "gen", "f_str_crearCausas-selviro", str_pet);
            string str_resp = "{}";
            try
            {
                // eid and uid come from the authenticated session user and scope every query and
                // insert that SELVIRO makes.
                ISIAB selviro = new SELVIRO(int_idUsuario, objUsuario.f_str_obtenerEid(), objUsuario.f_str_obtenerUid());
                str_resp = selviro.f_str_crearCausas(str_pet);
                utilizacion.s_marcarRespuestaPeticion(pet_id, true, respuesta.JOB_OK + "|" + str_resp);
            }
            catch (Exception ex)
            {
                // Any exception, including invalid JSON in the body, becomes a single error object
                // built from its message. The stack trace goes only to the usage log.
                str_resp = miscActual.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                utilizacion.s_marcarRespuestaPeticion(pet_id, false, respuesta.JOB_ERROR + "|" + ex.Message + "|" + ex.StackTrace);
            }
            // The string is parsed back into a JObject so Web API writes it as a JSON object
            // rather than as a quoted string.
            return JObject.Parse(str_resp);
        }

        [HttpPost]
        [Route("servicios")]
        public async System.Threading.Tasks.Task<JObject> f_str_crearServicios()
        {
            string str_pet = await Request.Content.ReadAsStringAsync();
            IUtilizacionServicios utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            string url = System.Web.HttpContext.Current.Request.Url.AbsoluteUri;

            IUsuario objUsuario = new Usuario();
            int int_idUsuario = objUsuario.f_int_obtenerIdUsuario();
            int pet_id = 0;
            IMiscelaneaWS miscActual = new MiscelaneaWS();
            pet_id = utilizacion.f_int_registrarPeticion(int_idUsuario,
                "[" + miscActual.GetUserIP() + "] [" + url + "]",
                "gen", "f_str_crearServicios-selviro", str_pet);
            // Unlike the causas action, str_resp has no initial value. Both the try and the catch
            // assign it before it is used.
            string str_resp;
            try
            {
                ISIAB selviro = new SELVIRO(int_idUsuario, objUsuario.f_str_obtenerEid(), objUsuario.f_str_obtenerUid());
                str_resp = selviro.f_str_crearServicios(str_pet);
                utilizacion.s_marcarRespuestaPeticion(pet_id, true, respuesta.JOB_OK + "|" + str_resp);
            }
            catch (Exception ex)
            {
                str_resp = miscActual.f_job_armarRespuesta(null, ex.Message, 0).ToString();
                utilizacion.s_marcarRespuestaPeticion(pet_id, false, respuesta.JOB_ERROR + "|" + ex.Message + "|" + ex.StackTrace);
            }
            return JObject.Parse(str_resp);
        }
    }
}
