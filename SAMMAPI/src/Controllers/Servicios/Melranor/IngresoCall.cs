/*
 * Answers web-service requests about equipment, work orders (OT), service requests (solicitudes),
 * clients and catalogs. Each public method turns a JSON request string or an id into filter text,
 * passes it to a factory-built data or logic object, and returns the resulting DataTable
 * serialized as a string. The instance keeps the user id and the m_str_eid and m_str_uid strings,
 * which it passes to most lower-layer calls, plus a MiscelaneaWS helper that wraps the results of
 * state-changing calls. The create methods first fill each incoming document object with values
 * read from its equipment row, then hand the JSON to Documentos. Beyond construction, no call
 * order is required.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Web.Configuration;
using Controllers.Miscelanea;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using samcore.Mantenimiento;
using samm_logica;

namespace Controllers.Servicios.Melranor
{
    /// <summary>
    /// Holds one caller's context and exposes the IIngresoCall operations; it keeps no state
    /// between calls other than the constructor values.
    /// </summary>
    public class IngresoCall : IIngresoCall 
    {
        #region Atributos/Propiedades
        /// <summary>
        /// User id used in the user lookup, in the session lookup when approving, and passed to
        /// every factory.
        /// </summary>
        public int m_int_idUsuario { get; set; }
        /// <summary>
        /// Passed unchanged as the last or context argument of most data-layer queries and
        /// factories.
        /// </summary>
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        /// <summary>
        /// Builds the JSON envelopes returned by the OT case, reopening and approval methods.
        /// </summary>
        public MiscelaneaWS a_miscelaneaWS { get; }
        #endregion

        #region Constructor
        /// <summary>
        /// Stores the caller context as given, with no validation, and creates the response helper
        /// once per instance.
        /// </summary>
        public IngresoCall(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            a_miscelaneaWS = new MiscelaneaWS();
        }
        #endregion

        #region Métodos/Funciones
        /// <summary>
        /// Returns all columns of the seg_usuario row whose id equals the constructor's user id,
        /// serialized.
        /// </summary>
        public string f_str_infoUsuario()
        {
            string t_str_respuesta = f_str_consultarInfo("seg_usuario",
                        String.Format("id = {0}", m_int_idUsuario));
            return t_str_respuesta;
        }

        /// <summary>
        /// The request must contain porComponente, palabraClave, idCliente, ot and
        /// documento_codigo. A missing key gives a null token, so its ToString throws, and
        /// idCliente must parse as an int. The filter is built in layers: a component clause, then
        /// a keyword clause, then a client clause, then an OT-derived id list.
        /// </summary>
        public string f_str_buscarEquipo(string p_str_request)
        {
            JObject t_job_filtro = JObject.Parse(p_str_request);
            string t_str_porComponente = t_job_filtro["porComponente"].ToString();
            // Single quotes are doubled because these values are placed inside quoted SQL literals
            // below.
            string t_str_palabraClave = t_job_filtro["palabraClave"].ToString().Replace("'", "''");
            int t_int_idCliente = int.Parse(t_job_filtro["idCliente"].ToString());
            string t_str_ot = t_job_filtro["ot"].ToString().Replace("'", "''");
            string t_str_codDoc = t_job_filtro["documento_codigo"].ToString().Replace("'", "''");

            string t_str_filtro = "";
            // "true" keeps rows with id_equipo > 0 and "false" keeps rows with id_equipo = 0.
            // "losdos", or any other value, adds no clause. The trailing " and " is joined to the
            // keyword clause that follows.
            if(t_str_porComponente != "losdos")
            {
                if (t_str_porComponente == "true")
                {
                    t_str_filtro = " id_equipo > 0 and ";
                }
                else if (t_str_porComponente == "false")
                {
                    t_str_filtro = " id_equipo = 0 and ";
                }
            }

            // The keyword is matched as a substring of the name, code or serial. An empty keyword
            // gives '%%', which matches every non-null value.
            t_str_filtro = t_str_filtro + " (equipo like '%" + t_str_palabraClave + "%' or equipo_codigo like '%" + t_str_palabraClave + "%' or equipo_serial like '%" + t_str_palabraClave + "%')";


            // An idCliente of 0 or less means the search is not limited by client.
            if(t_int_idCliente > 0)
            {
                t_str_filtro = String.Format("{0} and id_tercero = {1}", t_str_filtro, t_int_idCliente);
            }
            DataTable t_dttOTs = new DataTable();
            // The OT query asks for "id_equipo id", so the OT's equipment id comes back aliased as
            // id. That is the column f_str_campoToComas collects further down.
            if (t_str_ot != "" || t_str_codDoc != "")
            {
                string t_str_filtroDocumentoOT = "";
                if (t_str_ot != "")
                {
                    t_str_filtroDocumentoOT = "doc_documento_ot_documento_numero = '" + t_str_ot + "'";
                }
                // " and " is inserted only when both criteria are present. For example, ot "15"
                // and code "AB" give "... numero = '15' and ... codigo like 'AB%'".
                if (t_str_ot != "" && t_str_codDoc != "")
                {
                    t_str_filtroDocumentoOT += " and ";
                }
                if (t_str_codDoc != "")
                {
                    t_str_filtroDocumentoOT = t_str_filtroDocumentoOT + "doc_documento_ot_documento_codigo like '" + t_str_codDoc + "%'";
                }
                t_dttOTs = capadatos.samm_datos.doc_documento_ot.f_dttdoc_documento_otes(t_str_filtroDocumentoOT, "", "id_equipo id", m_str_eid);
            }
            // When OT criteria were given but no OT matched, the method returns the literal "{}"
            // instead of a serialized empty table. Otherwise equipment is restricted to the
            // comma-joined ids of the matching OTs.
            if (t_str_ot != "" || t_str_codDoc != "")
            {
                if (t_dttOTs.Rows.Count == 0)
                {
                    return "{}";
                }
                t_str_filtro = t_str_filtro + " and id in (" + samm_logica.Miscelanea.f_str_campoToComas(t_dttOTs, "id", ",") + ")";
            }

            // Search results carry only id and name. The empty Base64 argument means no image
            // column is added.
            string t_str_campos = "id, equipo";

            return f_str_consultarEquipo(t_str_filtro, t_str_campos, "");
        }

        /// <summary>
        /// The number is matched exactly and the document code by prefix. Each absent criterion
        /// falls back to "1 = 1", so the combined "A and B" stays valid. With both empty, every OT
        /// is returned.
        /// </summary>
        public string f_str_buscarOT(string p_str_request) 
        {
            JObject t_job_filtro = JObject.Parse(p_str_request);
            string t_str_ot = t_job_filtro["ot"].ToString().Replace("'", "''");
            string t_str_codDoc = t_job_filtro["documento_codigo"].ToString().Replace("'", "''");

            string t_str_filtroOT = "1 = 1";
            string t_str_filtroCodDoc = " 1 = 1";

            if (t_str_ot != "")
            {
                t_str_filtroOT = "doc_documento_ot_documento_numero = '" + t_str_ot + "'";
            }
            if (t_str_codDoc != "")
            {
                t_str_filtroCodDoc = "doc_documento_ot_documento_codigo like '" + t_str_codDoc + "%'";
            }

            string t_str_filtro = t_str_filtroOT + " and " + t_str_filtroCodDoc;
            string t_str_campos = "id, gen_tipoServicio_tipoServicio tipoServicio";
            DataTable t_dttDocOTs = capadatos.samm_datos.doc_documento_ot.f_dttdoc_documento_otes(t_str_filtro, "", t_str_campos, m_str_eid);
            t_dttDocOTs.TableName = "documentoOT";

            Serializar t_ser_serializador = new Serializar();
            string t_str_OTsSerializadas = t_ser_serializador.Serialize(t_dttDocOTs);
            return t_str_OTsSerializadas;
        }

        /// <summary>
        /// p_str_id must be numeric, because int.Parse throws otherwise. The main image is fetched
        /// first and handed to f_str_consultarEquipo, which attaches it as an "imagen" column on
        /// the first row.
        /// </summary>
        public string f_str_obtenerCabeceraEquipo(string p_str_id)
        {
            string t_str_filtro = "id = " + p_str_id;
            string t_str_campos = "id, equipo as nombre, equipo_codigo as codigo, ubicacion as direccion, nombreContacto as contacto, equ_estadoEquipo_estadoEquipo estado, equ_estadoEquipo_activo estadoActivo";
            string t_dttImagen = f_str_consultarArchivo(int.Parse(p_str_id));
            string t_str_respuesta = f_str_consultarEquipo(t_str_filtro, t_str_campos, t_dttImagen);
            return t_str_respuesta;

        }

        /// <summary>
        /// Basic equipment data comes from the IEquipo logic object. Here, and in the three methods
        /// that follow, a non-numeric id throws from int.Parse.
        /// </summary>
        public string f_str_obtenerInfoBasica(string p_str_id)
        {
            IEquipo t_equ_equipo = FabricaEquipo.f_str_CrearEquipo(m_int_idUsuario, m_str_eid);
            DataTable t_dtt_equipo = t_equ_equipo.f_dtt_ConsultarInfoBasicaEquipo(int.Parse(p_str_id));
            Serializar t_ser_serializador = new Serializar();
            string t_str_equipoSerializado = t_ser_serializador.Serialize(t_dtt_equipo);
            return t_str_equipoSerializado;
        }

        /// <summary>
        /// Returns the equipment's component rows, serialized.
        /// </summary>
        public string f_str_obtenerInfoComponente(string p_str_id)
        {
            IEquipo t_equ_equipo = FabricaEquipo.f_str_CrearEquipo(m_int_idUsuario, m_str_eid);
            DataTable t_dtt_componentes = t_equ_equipo.f_dtt_datosComponentesEquipo(int.Parse(p_str_id));
            Serializar t_ser_serializador = new Serializar();
            string t_str_equipoSerializado = t_ser_serializador.Serialize(t_dtt_componentes);
            return t_str_equipoSerializado;
        }

        /// <summary>
        /// Returns the maintenance plans linked to the equipment, serialized.
        /// </summary>
        public string f_str_obtenerInfoPlanMtto(string p_str_id)
        {
            IEquipo t_equ_equipo = FabricaEquipo.f_str_CrearEquipo(m_int_idUsuario, m_str_eid);
            DataTable t_dtt_planesMtto = t_equ_equipo.f_dtt_planesMttoEquipo(int.Parse(p_str_id));
            Serializar t_ser_serializador = new Serializar();
            string t_str_equipoSerializado = t_ser_serializador.Serialize(t_dtt_planesMtto);
            return t_str_equipoSerializado;
        }

        /// <summary>
        /// Returns the service rows recorded for the equipment, serialized.
        /// </summary>
        public string f_str_obtenerInfoServicios(string p_str_id)
        {
            IEquipo t_equ_equipo = FabricaEquipo.f_str_CrearEquipo(m_int_idUsuario, m_str_eid);
            DataTable t_dtt_servicios = t_equ_equipo.f_dtt_serviciosEquipo(int.Parse(p_str_id));
            Serializar t_ser_serializador = new Serializar();
            string t_str_equipoSerializado = t_ser_serializador.Serialize(t_dtt_servicios);
            return t_str_equipoSerializado;
        }

        /// <summary>
        /// TryParse leaves 0 on a non-numeric id, so the query runs with "id_equipo = 0" instead of
        /// throwing.
        /// </summary>
        public string f_str_obtenerInfoSolicitudes(string p_str_id)
        {
            int t_int_idEquipo;
            int.TryParse(p_str_id, out t_int_idEquipo);
            string t_str_filtro = "id_equipo = " + t_int_idEquipo.ToString();
            // Per-row subqueries fetch the date from doc_documento and the state name from
            // view_doc_documento. "atencion" is always returned as an empty string.
            string t_str_campos = "id idSol, (select fecha_fh from doc_documento where id = view_doc_documento_solicitud.id) fecha, motivoServicio observacion, '' atencion, (select doc_estadoTipoDocumento_estadoTipoDocumento from view_doc_documento where id = view_doc_documento_solicitud.id) estado";
            IDocumentoSolicitud t_docm_solicitud = FabricaDocumentos.obtenerSolicitud(m_int_idUsuario, m_str_eid, m_str_uid);
            DataTable t_dtt_solicitud = t_docm_solicitud.f_dtt_consultarSolicitud(t_str_filtro, "", t_str_campos, "");
            t_dtt_solicitud.TableName = "solicitudesEquipo";
            Serializar t_ser_serializador = new Serializar();
            string t_str_solitudesSerializadas = t_ser_serializador.Serialize(t_dtt_solicitud);
            return t_str_solitudesSerializadas;
        }

        /// <summary>
        /// Returns every active service type. The overload below narrows this by client.
        /// </summary>
        public string f_str_obtenerTiposServicio()
        {
            string t_str_respuesta = f_str_consultarInfo("gen_tipoServicio",
                        "active = 1");
            return t_str_respuesta;
        }

        /// <summary>
        /// Returns only the service types that have an active gen_configuracionServicio row for the
        /// given tercero.
        /// </summary>
        public string f_str_obtenerTiposServicio(int id_tercero)
        {
            string t_str_respuesta = f_str_consultarInfo("gen_tipoServicio", "id in (select id_tiposervicio from gen_configuracionServicio where active = 1 and id_tercero =" + id_tercero.ToString() + ")");
            return t_str_respuesta;
        }

        public string f_str_obtenerDepartamento()
        {
            string t_str_respuesta = f_str_consultarInfo("ort_departamentoSolicitud",
                        "active = 1");
            return t_str_respuesta;
        }

        /// <summary>
        /// Two overloads share one catalog object. This one selects by service-type id and client;
        /// the string overload selects by service-type code.
        /// </summary>
        public string f_str_obtenerCatalogosOT(int p_int_idTipoServicio, int p_int_idTercero)
        {
            ICatalogo t_datosCatalogos = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid);
            DataTable t_dttOTs = t_datosCatalogos.f_dtt_consultarCatalogoXTipoServicio(p_int_idTipoServicio, p_int_idTercero);

            Serializar t_ser_serializador = new Serializar();
            string t_str_OTsSerializadas = t_ser_serializador.Serialize(t_dttOTs);
            return t_str_OTsSerializadas;
        }

        public string f_str_obtenerCatalogosOT(string p_str_codTipoServicio)
        {
            ICatalogo t_datosCatalogos = FabricaCatalogo.f_obj_crearcata(m_int_idUsuario, m_str_eid);
            DataTable t_dttOTs = t_datosCatalogos.f_dtt_consultarCatalogoXTipoServicio(p_str_codTipoServicio);

            Serializar t_ser_serializador = new Serializar();
            string t_str_OTsSerializadas = t_ser_serializador.Serialize(t_dttOTs);
            return t_str_OTsSerializadas;
        }

        /// <summary>
        /// Keeps active catalogs whose subtype belongs to catalog type id 3.
        /// </summary>
        public string f_str_obtenerCatalogosSOL()
                {
            string t_str_respuesta = f_str_consultarInfo("cat_catalogo",
                        "id_subtipoCatalogo in (SELECT id FROM cat_subtipoCatalogo WHERE id_tipoCatalogo = 3) and active = 1");
            return t_str_respuesta;
        }
        /// <summary>
        /// Unlike most queries here, these two attribute lookups do not receive m_str_eid. The
        /// equipment id must be numeric.
        /// </summary>
        public string f_str_obtenerAtributosOT(string p_str_idEquipo, string p_str_codOpcionAtributo)
        {
            DataTable t_dtt_atributosOT = capadatos.samm_datos.doc_subtipoDocumento_atributo.f_dtt_atributosSubtipoDoc(int.Parse(p_str_idEquipo), p_str_codOpcionAtributo);
            t_dtt_atributosOT.TableName = "atributosOT";
            Serializar t_ser_serializador = new Serializar();
            string t_str_atributosOTSerializados = t_ser_serializador.Serialize(t_dtt_atributosOT);
            return t_str_atributosOTSerializados;
        }

        public string f_str_obteneOpcionAtributosDpt(string p_str_idEquipo, string p_str_codOpcionAtributo)
        {
            DataTable t_dtt_opcAtributosDpt = capadatos.samm_datos.equ_opcionAtributoDependiente.f_dtt_opcionesAtributoDepentientes(int.Parse(p_str_idEquipo), p_str_codOpcionAtributo);
            t_dtt_opcAtributosDpt.TableName = "opcAtributosDpt";
            Serializar t_ser_serializador = new Serializar();
            string t_str_opcAtributosDptSerial = t_ser_serializador.Serialize(t_dtt_opcAtributosDpt);
            return t_str_opcAtributosDptSerial;
        }

        public string f_str_obtenerActividades()
        {
            string t_str_respuesta = f_str_consultarInfo("cat_catalogo_actividad",
                        "active = 1");
            return t_str_respuesta;
        }

        public string f_str_obtenerClientes()
        {
            string t_str_respuesta = f_str_consultarInfo("ter_tercero",
                        "escliente = 1 and active = 1");
            return t_str_respuesta;
        }

        /// <summary>
        /// Reads the most recent state row of the OT ("top 1", ordered by id desc) and interprets
        /// its notas text as JSON only when that text contains "code". With code "200" the result
        /// is numCaso; with any other code it is message. Without a code property, the message of
        /// each objectResponse entry is appended, followed by a newline. If the OT has no state
        /// rows, Rows[0] throws.
        /// </summary>
        public string f_str_obtenerCasoSELVIRO(string p_str_idOT)
        {
            string t_strCaso = string.Empty;
            int t_int_idOT;
            int.TryParse(p_str_idOT, out t_int_idOT);
            DataTable t_docDocEst = capadatos.samm_datos.doc_documento_estadoTipoDocumento.f_dttdoc_documento_estadoTipoDocumentos("id_documento = " + t_int_idOT.ToString(), "id desc", "top 1 * ", m_str_eid);
            if (t_docDocEst.Rows[0]["notas"].ToString().Contains("code"))
            {
                JObject t_JObjectRespuesta = JObject.Parse(t_docDocEst.Rows[0]["notas"].ToString());
                if (t_JObjectRespuesta["code"] != null)
                {
                    if (t_JObjectRespuesta["code"].ToString() == "200")
                    {
                        t_strCaso = t_JObjectRespuesta["numCaso"].ToString();
                    }
                    else if (t_JObjectRespuesta["code"].ToString() != "200")
                    {
                        t_strCaso = t_JObjectRespuesta["message"].ToString();
                    }
                }
                else if (t_JObjectRespuesta["objectResponse"].ToString() != null)
                {
                    JArray t_JarrMensajes = JArray.Parse(t_JObjectRespuesta["objectResponse"].ToString());
                    foreach (JObject t_JObjectMensaje in t_JarrMensajes)
                    {
                        t_strCaso += t_JObjectMensaje["message"].ToString() + "\n";
                    }
                }
            }
            // The result always carries the "ok|" prefix, even when t_strCaso holds an error
            // message or is empty. The OT id is passed both as text and as the parsed int (0 if it
            // is not numeric).
            return a_miscelaneaWS.f_job_armarRespuesta(p_str_idOT, "ok|" + t_strCaso, t_int_idOT).ToString();
        }

        /// <summary>
        /// The systems object returned by the logic layer is converted directly to a JArray and
        /// returned without serialization to a string.
        /// </summary>
        public JArray f_jar_obtenerSistemasXEquipo(int p_int_idEquipo)
        {
            ISistema t_job_sistemas = FabricaSistema.f_obtenerSistema(m_int_idUsuario, m_str_eid, m_str_uid);
            JArray t_jar_Sistemas = JArray.FromObject(t_job_sistemas.f_obj_obtenerSistemasXEquipo(p_int_idEquipo));
            return t_jar_Sistemas;
        }

        /// <summary>
        /// The request's "doc_documento_ot" must be an array of objects. Each one is filled from
        /// its equipment row before Documentos creates the OT.
        /// </summary>
        public string f_str_crearOT(string p_str_request)
        {
            JObject t_job_OTs = JObject.Parse(p_str_request);
            f_adicionarCamposJSON_OT(ref t_job_OTs);
            Controllers.Documentos.IDocumentos t_openDocument = new Controllers.Documentos.Documentos(m_int_idUsuario, m_str_eid,m_str_uid);
            return t_openDocument.f_str_crearOT(t_job_OTs.ToString());
        }
        /// <summary>
        /// The request needs an integer "idOT" and a "doc_documento_ot" object. The department code
        /// comes from the existing OT, and a warranty activity line is added before the order-work
        /// logic creates the reopening.
        /// </summary>
        public string f_str_reaperturaOT(string t_str_request)
        {
            JObject t_json_documentoReapertura = JObject.Parse(t_str_request);
            int t_int_idOT = (int)t_json_documentoReapertura["idOT"];
            
            // Rows[0] throws if no OT has that id.
            DataRow t_dtr_documentoOT = capadatos.samm_datos.doc_documento_ot.f_dttdoc_documento_otes(string.Format("id = {0}", t_int_idOT), string.Empty, "ort_departamentoSolicitud_departamentoSolicitud_codigo departamentoSolicitud_codigo", m_str_eid).Rows[0];
            JObject td_job_documentoOT = JObject.Parse(t_json_documentoReapertura["doc_documento_ot"].ToString());
            // JObject.Add throws if "departamentoSolicitud" is already present in the incoming
            // object, so callers must not send it.
            td_job_documentoOT.Add("departamentoSolicitud", t_dtr_documentoOT["departamentoSolicitud_codigo"].ToString());
            t_json_documentoReapertura["doc_documento_ot"].Replace(td_job_documentoOT);

            // The catalog value comes from the scalar database function f_asis_actividadGarantia
            // evaluated for this OT id.
            DataRow t_dtr_actividadGarantia = capadatos.samm_datos.tablas.f_dtt_ejecutarcomando(string.Format("select [dbo].[f_asis_actividadGarantia]({0}) as catalogo", t_int_idOT)).Rows[0];
            JObject t_job_itemACtividadGarantia = new JObject
            {
                { "catalogo", t_dtr_actividadGarantia["catalogo"].ToString() },
                { "cantidad", 1 }
            };
            // A single item with quantity 1 is added. Add throws if the request already has a
            // top-level "doc_itemDocumento".
            t_json_documentoReapertura.Add("doc_itemDocumento", t_job_itemACtividadGarantia);
            IDocumentoOrdenTrabajo t_objOrdenTrabajo = FabricaDocumentos.obtenerOrdenTrabajo(m_int_idUsuario, m_str_eid, m_str_uid);

            string t_str_resultadoReapertura = t_objOrdenTrabajo.f_str_crearReaperturaOT(t_json_documentoReapertura.ToString());

            // Only a result with exactly three "|" parts is split. For example, "ok|123|45" passes
            // "123" as the identifier and 45 as the id. Any other result is wrapped with an empty
            // identifier and id 0. A non-numeric third part makes int.Parse throw.
            if (t_str_resultadoReapertura.Contains('|') && t_str_resultadoReapertura.Split('|').Length == 3)
            {
                string[] t_resultado = t_str_resultadoReapertura.Split('|');
                return a_miscelaneaWS.f_job_armarRespuesta(t_resultado[1], t_str_resultadoReapertura, int.Parse(t_resultado[2].ToString())).ToString();
            } else
            {
                return a_miscelaneaWS.f_job_armarRespuesta(string.Empty, t_str_resultadoReapertura, 0).ToString();
            }
        }
        /// <summary>
        /// The request's "doc_documento_solicitud" must be an array of objects. These are filled in
        /// the same way before Documentos creates the requests.
        /// </summary>
        public string f_str_crearSOL(string p_str_request)
        {
            JObject t_job_SOLs = JObject.Parse(p_str_request);
            f_adicionarCamposJSON_SOL(ref t_job_SOLs);
            Controllers.Documentos.IDocumentos t_openDocument = new Controllers.Documentos.Documentos(m_int_idUsuario, m_str_eid, m_str_uid);
            return t_openDocument.f_str_crearSolicitud(t_job_SOLs.ToString());
        }

        /// <summary>
        /// The request needs "id", "estado" and "notas". The state text is mapped to a state id and
        /// applied through the document logic, using a session string taken from this user's
        /// sessions.
        /// </summary>
        public string f_str_aprobarOT(string p_str_request)
        {
            JObject t_job_OT = JObject.Parse(p_str_request);
            string t_str_respuestaCambioEstado;
            int t_idDocumento;
            int.TryParse(t_job_OT["id"].ToString(), out t_idDocumento);
            // An id that is missing from the numeric range, non-numeric or not positive skips the
            // state change and returns "No llega ID" with id 0.
            if (t_idDocumento > 0)
            {
                samm_logica.Documento t_doc = new samm_logica.Documento();
                // Only the first row whose sesion is not 'ok' is used. If the user has no such
                // row, Rows[0] throws.
                DataTable t_dtt_sesion = capadatos.samm_datos.seg_sesion.f_dttseg_sesiones("sesion<>'ok' and id_usuario_creo=" + m_int_idUsuario.ToString(), "", "sesion", m_str_eid);
                capadatos.samm_datos.doc_documento t_docm_documento = new capadatos.samm_datos.doc_documento(t_idDocumento, m_int_idUsuario);
                t_docm_documento.a_int_id_estadoTipoDocumento = samm_logica.Documento.f_int_estadoDocumento(t_job_OT["estado"].ToString(),2, m_str_eid);
                t_str_respuestaCambioEstado = t_doc.f_str_cambiarEstadoDocumentoAPI(ref t_docm_documento, t_docm_documento.a_int_id_estadoTipoDocumento, m_str_eid,m_str_uid, m_int_idUsuario, "", "", false, t_job_OT.SelectToken("notas").ToString(), DateTime.MinValue, false, null, null, null, false, "",t_dtt_sesion.Rows[0]["sesion"].ToString(),true,false);
                // An empty answer from the state change is turned into "ok|". Any non-empty answer
                // is passed on unchanged.
                if(string.IsNullOrEmpty(t_str_respuestaCambioEstado))
                    t_str_respuestaCambioEstado = "ok|" + t_str_respuestaCambioEstado;
            } else {
                t_str_respuestaCambioEstado = "No llega ID";
            }
            
            return a_miscelaneaWS.f_job_armarRespuesta(string.Empty, t_str_respuestaCambioEstado, t_idDocumento).ToString();
        }
        /// <summary>
        /// A non-numeric id throws. The data layer's result table is returned serialized.
        /// </summary>
        public string f_str_inactivarEquipo(string p_str_idEquipo)
        {
            IEquipo t_equ_equipo = FabricaEquipo.f_str_CrearEquipo(m_int_idUsuario, m_str_eid);
            DataTable t_dtt_exitoso = t_equ_equipo.f_dtt_InactivarEquipo(int.Parse(p_str_idEquipo));
            Serializar t_ser_serializador = new Serializar();
            string t_str_resultadoSerializado = t_ser_serializador.Serialize(t_dtt_exitoso);
            return t_str_resultadoSerializado;
        }

        /// <summary>
        /// Returns the field rules object built by f_job_detalleCamposOT as JSON text.
        /// </summary>
        public string f_str_obtenerDetalleCamposOT()
        {
            return f_job_detalleCamposOT().ToString();
        }
        #endregion


        #region MetodosPrivados

        /// <summary>
        /// Builds one entry per metadata row of _columnas for a fixed set of OT form columns, keyed
        /// by column name. For example, a "telefono" row yields {"telefono": {"esObligatorio": …,
        /// "tipo": …, "tamano": …, "expReg": …}}.
        /// </summary>
        private JObject f_job_detalleCamposOT()
        {
            DataTable t_dtt_campos = capadatos.samm_datos.tablas.f_dtt_ejecutarcomando("select columna, requerido, tipo, tamano, expresionRegular from _columnas where tabla in ('doc_documento', 'doc_documento.ot') and columna in ( 'contacto', 'fecha_fh', 'id_tipoServicio', 'id_departamentoSolicitud', 'telefono', 'motivoServicio', 'id_sistema')");
            JObject t_job_campos = new JObject();
            foreach (DataRow t_dtr_campo in t_dtt_campos.Rows)
            {
                // Add throws if the same column name comes back twice, such as from both listed
                // tables. bool.Parse requires "requerido" to read as "True" or "False".
                t_job_campos.Add(
                    t_dtr_campo["columna"].ToString(),
                    new JObject
                    {
                        { "esObligatorio", bool.Parse(t_dtr_campo["requerido"].ToString()) },
                        { "tipo", t_dtr_campo["tipo"].ToString() },
                        { "tamano", t_dtr_campo["tamano"].ToString() },
                        { "expReg", t_dtr_campo["expresionRegular"].ToString() }
                    }
                );
                
            }
            return t_job_campos;
        }

        /// <summary>
        /// An empty p_str_Base64 means no image. Any other value, including null since it is not
        /// equal to "", adds an "imagen" column. That value is set only on the first row, and
        /// Rows[0] throws if no equipment matched.
        /// </summary>
        private string f_str_consultarEquipo(string p_str_filtro, string p_str_campo, string p_str_Base64)
        {
            IEquipo t_equ_equipo = FabricaEquipo.f_str_CrearEquipo(m_int_idUsuario, m_str_eid);
            DataTable t_dtt_equipo = t_equ_equipo.f_dta_ConsultarEquipo(p_str_filtro, "", p_str_campo, "");

            if (p_str_Base64 != "")
            {
                t_dtt_equipo.Columns.Add("imagen");
                t_dtt_equipo.Rows[0]["imagen"] = p_str_Base64;
            }

            Serializar t_ser_serializador = new Serializar();
            string t_str_equipoSerializado = t_ser_serializador.Serialize(t_dtt_equipo);
            return t_str_equipoSerializado;
        }

        /// <summary>
        /// Shared lookup for the catalog and user methods. It reads the table's full column list
        /// from samcore.Aplicacion, applies the given filter and returns the rows serialized.
        /// </summary>
        private string f_str_consultarInfo(string p_str_tabla, string p_str_filtro)
        {
            ConsultaBD t_csb_consultaDatos = new ConsultaBD();
            DataTable t_dtt_dtos = t_csb_consultaDatos.f_dtt_datosXtabla(p_str_tabla, p_str_filtro, samcore.Aplicacion.f_str_todasColumnas(p_str_tabla, false, true), m_str_eid);
            Serializar t_ser_serializador = new Serializar();
            string t_str_cabeceraSerializada = t_ser_serializador.Serialize(t_dtt_dtos);
            return t_str_cabeceraSerializada;
        }

        /// <summary>
        /// The folder path is built from the "ubicacionSitioPrincipal" app setting. For example, id
        /// 7 gives "&lt;setting&gt;\archivos\equ_equipo\7\principal\".
        /// </summary>
        private string f_str_consultarArchivo(int p_int_idEquipo)
        {
            string t_str_carpetaLocal = WebConfigurationManager.AppSettings["ubicacionSitioPrincipal"];
            t_str_carpetaLocal = t_str_carpetaLocal + String.Format(@"\archivos\equ_equipo\{0}\principal\", p_int_idEquipo);
            IArchivo t_arc_archivo = FabricaArchivo.f_obj_obtenerArchivo();
            DataTable t_dttArchivo = t_arc_archivo.f_dtt_obtenerArchivoBase64(t_str_carpetaLocal, "equ_equipo", p_int_idEquipo, true);
            // There are three outcomes. No row gives an empty string, so no image column is added.
            // A DBNull value gives null. Otherwise the stored string is returned.
            if (t_dttArchivo.Rows.Count > 0)
            {
                if (t_dttArchivo.Rows[0]["archivo"].GetType().ToString() == "System.DBNull")
                {
                    return null;
                }
                else
                {
                    return t_dttArchivo.Rows[0]["archivo"].ToString();
                }
            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Only entries with a non-blank id_equipo are enriched. A non-numeric value becomes 0 and
        /// then finds no row, so Rows[0] throws. The (int) casts need the columns to hold non-null
        /// ints, and Add throws if the entry already has any of these keys.
        /// </summary>
        private void f_adicionarCamposJSON_OT(ref JObject p_job_OTs)
        {
            foreach (JObject t_job_OT in p_job_OTs["doc_documento_ot"])
            {
                if (!string.IsNullOrWhiteSpace(t_job_OT["id_equipo"]?.ToString()))
                {
                    int t_int_idEquipo;
                    int.TryParse(t_job_OT["id_equipo"].ToString(), out t_int_idEquipo);
                    IEquipo t_job_equipo = FabricaEquipo.f_str_CrearEquipo(m_int_idUsuario, m_str_eid);
                    DataRow t_dtr_dtsEquipo = t_job_equipo.f_dta_ConsultarEquipo($"id = {t_int_idEquipo}", "", "id, id_sucursal, id_tercero, id_zona, ubicacion", m_str_eid).Rows[0];
                    t_job_OT.Add("id_sucursal", (int)t_dtr_dtsEquipo["id_sucursal"]);
                    t_job_OT.Add("id_tercero_cliente", (int)t_dtr_dtsEquipo["id_tercero"]);
                    t_job_OT.Add("id_zona", (int)t_dtr_dtsEquipo["id_zona"]);
                    t_job_OT.Add("direccionUbicacion", t_dtr_dtsEquipo["ubicacion"].ToString());
                }
                // A missing or empty fecha_fh is replaced with today's date. The empty key is
                // removed first because Add throws on an existing key. In "dd/MM/yyyy" the "/" is
                // replaced by the current culture's date separator.
                if (string.IsNullOrEmpty(t_job_OT["fecha_fh"]?.ToString()))
                {
                    if (t_job_OT.ContainsKey("fecha_fh"))
                    {
                        t_job_OT.Remove("fecha_fh");
                    }
                    t_job_OT.Add("fecha_fh", DateTime.Today.ToString("dd/MM/yyyy"));
                }
            }
        }

        /// <summary>
        /// This mirrors the OT enrichment, with some differences. The address goes to "direccion",
        /// the contact phone is added as "telefono", and two more defaults are applied below.
        /// </summary>
        private void f_adicionarCamposJSON_SOL(ref JObject p_job_SOLs)
        {
            foreach (JObject t_job_SOL in p_job_SOLs["doc_documento_solicitud"])
            {
                // The equipment row is looked up once per entry. It is subject to the same rules:
                // no match throws on Rows[0], and any key that already exists makes Add throw.
                if (!string.IsNullOrWhiteSpace(t_job_SOL["id_equipo"]?.ToString()))
                {
                    int t_int_idEquipo;
                    int.TryParse(t_job_SOL["id_equipo"].ToString(), out t_int_idEquipo);
                    IEquipo t_job_equipo = FabricaEquipo.f_str_CrearEquipo(m_int_idUsuario, m_str_eid);
                    DataRow t_dtr_dtsEquipo = t_job_equipo.f_dta_ConsultarEquipo($"id = {t_int_idEquipo}", "", "id, id_sucursal, id_tercero, id_zona, ubicacion, telefonoContacto", m_str_eid).Rows[0];
                    t_job_SOL.Add("id_sucursal", (int)t_dtr_dtsEquipo["id_sucursal"]);
                    t_job_SOL.Add("id_tercero_cliente", (int)t_dtr_dtsEquipo["id_tercero"]);
                    t_job_SOL.Add("id_zona", (int)t_dtr_dtsEquipo["id_zona"]);
                    t_job_SOL.Add("direccion", t_dtr_dtsEquipo["ubicacion"].ToString());
                    t_job_SOL.Add("telefono", t_dtr_dtsEquipo["telefonoContacto"].ToString());
                }
                if (string.IsNullOrEmpty(t_job_SOL["fecha_fh"]?.ToString()))
                {
                    if (t_job_SOL.ContainsKey("fecha_fh"))
                    {
                        t_job_SOL.Remove("fecha_fh");
                    }
                    t_job_SOL.Add("fecha_fh", DateTime.Today.ToString("dd/MM/yyyy"));
                }
                // A missing suggested date defaults to 01/01/1900, formatted the same way as
                // fecha_fh.
                if (string.IsNullOrEmpty(t_job_SOL["fechaSugerida_fh"]?.ToString()))
                {
                    if (t_job_SOL.ContainsKey("fechaSugerida_fh"))
                    {
                        t_job_SOL.Remove("fechaSugerida_fh");
                    }
                    t_job_SOL.Add("fechaSugerida_fh", new DateTime(1900, 01, 01).ToString("dd/MM/yyyy"));
                }
                // An empty or missing solucionTelefonica becomes the boolean false. Non-empty
                // values are left as sent.
                if (string.IsNullOrEmpty(t_job_SOL["solucionTelefonica"]?.ToString()))
                {
                    if (t_job_SOL.ContainsKey("solucionTelefonica"))
                    {
                        t_job_SOL.Remove("solucionTelefonica");
                    }
                    t_job_SOL.Add("solucionTelefonica", false);
                }
            }
        }
        #endregion
    }
}
