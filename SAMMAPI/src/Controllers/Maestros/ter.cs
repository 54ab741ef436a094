/*
 * Processes batch requests for third parties and price lists. Each public method parses the
 * request as a JSON object and takes one named array from it. It then makes one business-layer
 * call per element and gathers one envelope per element from MiscelaneaWS.f_job_armarRespuesta
 * into a JSON array, which it returns as text. An element whose key field (tercero_nit or
 * listaPrecio_codigo) is missing or empty gets a "schema|" message and id 0, and no call is made
 * for it. The user id, eid and uid given at construction are passed to every factory and helper
 * call.
 */
namespace Controllers.Maestros
{
    using System;
    using System.Data;
    using SAMMAPI.Models.Response;
    using Controllers.Miscelanea;
    using System.Web.Http;
    using Controllers.Seguridad;
    using System.Web;
    using capadatos;
    using Newtonsoft.Json.Linq;
    using Swashbuckle.Swagger.Annotations;
    using samm_logica;
    using System.IdentityModel.Tokens.Jwt;
    using samcore;
    using capadatos.samm_datos;

    public class ter: Iter
    {
        #region constructor

        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }


        /// <summary>
        /// Used only by f_str_agregarTerceros, to decide between insert and update.
        /// </summary>
        protected ConsultaBD a_consultaBD = new ConsultaBD();

        public ter(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }
        #endregion



        public string f_str_agregarTerceros(string p_str_request)
        {
            string stre = "";
            string str_campoCodigo = "tercero_nit";
            IMiscelaneaWS mis = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            // If the request has no "ter_tercero" token, ToString on the null token throws. If the
            // token is not an array, JArray.Parse throws. Any element that is not an object makes
            // the foreach cast throw, so the whole batch fails rather than one entry.
            JObject obj_jsonResultado = JObject.Parse(p_str_request);
            JArray jarr_respuesta = new JArray();
            JArray jarr_terceros = JArray.Parse(obj_jsonResultado
                                  .SelectToken("ter_tercero").ToString());
            foreach (JObject json1 in jarr_terceros)
            {
                int intId = 0;
                string t_str_codigo = null;
                // Both a missing token and an empty string count as absent. In that case the
                // business client is never created and the envelope code stays null.
                if (json1.SelectToken(str_campoCodigo) != null && json1.SelectToken(str_campoCodigo).ToString() != "")
                {
                    t_str_codigo = json1.SelectToken(str_campoCodigo).ToString() == null ? null : json1.SelectToken(str_campoCodigo).ToString();
                    samcore.Iclientes cli = Fabricacliente.obtenerCliente(m_int_idUsuario, m_str_eid, m_str_uid);
                    ter_tercero tercero;
                    // The nit is embedded in a SQL literal, so single quotes are doubled (O'Neil
                    // becomes O''Neil). Only the row count is used: zero rows means insert,
                    // anything else means update.
                    DataTable dtt_tercero = a_consultaBD.f_dtt_datosXtabla("ter_tercero"
                                                                    , "tercero_nit = '" + json1.SelectToken(str_campoCodigo).ToString().Replace("'", "''") + "'"
                                                                    , "id"
                                                                    , m_str_eid);
                    if (dtt_tercero.Rows.Count == 0)
                    {
                        stre = cli.f_str_agregarTerceros(json1, out tercero);
                    }
                    else
                    {
                        stre = cli.f_str_actualizarTerceros(json1, out tercero);
                    }


                    // An "ok|..." result (in any letter case) or an empty result is rewritten to
                    // "ok|" plus the saved third party's name. Any other text is passed through as
                    // the error message.
                    if ((stre.ToLower().StartsWith("ok|")) || (stre == ""))
                    {
                        stre = "ok|" + tercero.a_str_tercero;
                    }
                    intId = tercero.a_int_id;

                }
                else
                {
                    stre = "schema|El campo tercero_nit es obligatorio";
                }
                jarr_respuesta.Add(mis.f_job_armarRespuesta(t_str_codigo, stre, intId));
            }

            return jarr_respuesta.ToString();
        }

        /// <summary>
        /// Unlike f_str_agregarTerceros, this method does no existence lookup and always calls the
        /// update. Only an empty result is rewritten to "ok|"; a result already starting with "ok|"
        /// is returned unchanged.
        /// </summary>
        public string f_str_actualizarTerceros(string p_str_request)
        {
            string stre = "";
            string str_campoCodigo = "tercero_nit";
            IMiscelaneaWS mis = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            JObject obj_jsonResultado = JObject.Parse(p_str_request);
            JArray jarr_respuesta = new JArray();
            JArray jarr_terceros = JArray.Parse(obj_jsonResultado
                                  .SelectToken("ter_tercero").ToString());
            foreach (JObject json1 in jarr_terceros)
            {
                int intId = 0;
                string t_str_codigo = null;
                if (json1.SelectToken(str_campoCodigo) != null && json1.SelectToken(str_campoCodigo).ToString() != "")
                {
                    samcore.Iclientes cli = Fabricacliente.obtenerCliente(m_int_idUsuario, m_str_eid, m_str_uid);
                    ter_tercero tercero;
                    stre = cli.f_str_actualizarTerceros(json1, out tercero);
                    if (stre == "")
                    {
                        stre = "ok|" + tercero.a_str_tercero;
                    }
                    intId = tercero.a_int_id;
                    t_str_codigo = json1.SelectToken(str_campoCodigo).ToString() == null ? null : json1.SelectToken(str_campoCodigo).ToString();
                }
                else
                {
                    stre = "schema|El campo tercero_nit es obligatorio";
                }
                jarr_respuesta.Add(mis.f_job_armarRespuesta(t_str_codigo, stre, intId));
            }

            return jarr_respuesta.ToString();
        }

        /// <summary>
        /// Same flow as the third-party methods, but there is no existence lookup and the business
        /// call always inserts. Only an empty result becomes "ok|" plus the list name.
        /// </summary>
        public string f_str_agregarListaPrecio(string p_str_request)
        {
            string stre = "";
            IMiscelaneaWS mis = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            JObject obj_jsonResultado = JObject.Parse(p_str_request);
            JArray jarr_respuesta = new JArray();
            JArray jarr_cat_listaPrecio = JArray.Parse(obj_jsonResultado
                                  .SelectToken("cat_listaPrecio").ToString());
            foreach (JObject json1 in jarr_cat_listaPrecio)
            {
                int intId = 0;
                if (json1.SelectToken("listaPrecio_codigo") != null && json1.SelectToken("listaPrecio_codigo").ToString() != "")
                {
                    IListaPrecio consultarListaPrecio = FabricaListaPrecio.obtenerLista(m_int_idUsuario, m_str_eid, m_str_uid);
                  
                    cat_listaPrecio listaPrecio;
                    stre = consultarListaPrecio.f_str_agregarListaPrecio(json1, out listaPrecio);
                    if (stre.Equals(""))
                    {
                        stre = "ok|" + listaPrecio.a_str_listaPrecio;
                    }
                    intId = listaPrecio.a_int_id;
                }
                else
                {
                    stre = "schema|El campo listaPrecio_codigo es obligatorio";
                }
                // The code is read after the branch, so it appears in the envelope even on a
                // schema error. With {"listaPrecio_codigo": ""} the envelope carries code "", the
                // schema message and id 0. With the field absent, the code is null.
                String t_str_codigo = json1.SelectToken("listaPrecio_codigo") != null ? json1.SelectToken("listaPrecio_codigo").ToString() : null;
                jarr_respuesta.Add(mis.f_job_armarRespuesta(t_str_codigo, stre, intId));
            }

            return jarr_respuesta.ToString();
        }

        /// <summary>
        /// Mirror of f_str_agregarListaPrecio that calls the update method of the price-list
        /// service instead of the insert.
        /// </summary>
        public string f_str_actualizarListaPrecio(string p_str_request)
        {
            string stre = "";
            IMiscelaneaWS mis = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            JObject obj_jsonResultado = JObject.Parse(p_str_request);
            JArray jarr_respuesta = new JArray();
            JArray jarr_cat_listaPrecio = JArray.Parse(obj_jsonResultado
                                  .SelectToken("cat_listaPrecio").ToString());
            foreach (JObject json1 in jarr_cat_listaPrecio)
            {
                int intId = 0;
                if (json1.SelectToken("listaPrecio_codigo") != null && json1.SelectToken("listaPrecio_codigo").ToString() != "")
                {
                    IListaPrecio consultarListaPrecio = FabricaListaPrecio.obtenerLista(m_int_idUsuario, m_str_eid, m_str_uid);
                   
                    cat_listaPrecio listaPrecio;
                    stre = consultarListaPrecio.f_str_actualizarListaPrecio(json1, out listaPrecio);
                    if (stre.Equals(""))
                    {
                        stre = "ok|" + listaPrecio.a_str_listaPrecio;
                    }
                    intId = listaPrecio.a_int_id;
                }
                else
                {
                    stre = "schema|El campo listaPrecio_codigo es obligatorio";
                }
                String t_str_codigo = json1.SelectToken("listaPrecio_codigo") != null ? json1.SelectToken("listaPrecio_codigo").ToString() : null;
                jarr_respuesta.Add(mis.f_job_armarRespuesta(t_str_codigo, stre, intId));
            }

            return jarr_respuesta.ToString();
        }
    }
}
