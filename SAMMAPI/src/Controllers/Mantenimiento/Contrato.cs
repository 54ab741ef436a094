/*
 * Exposes contract-maintenance operations as endpoints that take and return JSON strings. They
 * create work orders (OTs) from fixed visits, change a document's state, project periodic visits,
 * group OTs under requests (SOL), finish scheduled OTs and save contracts. Each public method
 * parses its request with Newtonsoft and delegates to samm_logica and capadatos types. It then
 * wraps the outcome with f_job_armarRespuesta, whose status strings begin with a prefix such as
 * "ok|", "info|", "error|" or "schema|". The constructor stores the user id, eid and uid that
 * every later call passes on, and the session used for state changes.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Security.Principal;
using System.Threading;
using System.Threading.Tasks;
using capadatos.samm_datos;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using samcore.Modelos;
using samcore.Modelos.Contratos;
using samm_logica;
using SAMMAPI.Models.Request;
using enu_operadorbd = samcore.enu_operadorbd;

namespace Controllers.Mantenimiento
{
    public class Contrato : IContrato
    {
        public int m_int_idUsuario { get; set; }
        /// <summary>
        /// Passed as the eid and also as the sede and planta arguments when OTs and SOLs are
        /// created.
        /// </summary>
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        /// <summary>
        /// Used both for document state changes and for inserting contract items into an OT.
        /// </summary>
        private samm_logica.Documento a_documento { get; set; }

        protected ConsultaBD a_consultaBD = new ConsultaBD();
        private IMiscelaneaWS a_miscelanea;
        /// <summary>
        /// Sent to every state change; null when the current principal's identity is not a
        /// BasicAuthenticationIdentity, because of the ?. below.
        /// </summary>
        private string a_str_sesion;

        public Contrato(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;

            a_documento = new samm_logica.Documento();
            a_miscelanea = new MiscelaneaWS();

            // Read once here, so the object must be built while the current thread's principal
            // carries the caller's identity.
            var identity = Thread.CurrentPrincipal.Identity;
            var basicIdentity = identity as BasicAuthenticationIdentity;

            this.a_str_sesion = basicIdentity?.Password;
        }

        #region API


        #region DOCUMENTO OT

        /// <summary>
        /// Expects "unificar" (a boolean), "visitas" (the ids to process) and, when unifying,
        /// "allVisitas". A visit without an OT is validated, gets a new OT, and that OT is stored
        /// either on the visit or on every matching selected visit. A visit that already has an OT
        /// is reported as "info". Each visit adds one entry to "ots", so one failure does not stop
        /// the rest.
        /// </summary>
        public string f_str_crearOTVista(string request)
        {
            var jso_visita = JObject.Parse(request);
            var jo_result = a_miscelanea.f_job_armarRespuesta(null, "ok|", 0);
            capadatos.samm_datos.doc_documento obj_ot;
            DataView viewVisitas = new DataView();
            // This parse sits outside the per-visit try, so a missing or non-boolean flag fails
            // the whole request rather than one visit.
            if (bool.Parse(jso_visita["unificar"].ToString()))
            {
                // Builds the id list for the IN clause; for allVisitas [4,7,9] it gives "4,7,9".
                // The table is loaded once, before any OT is created in this call.
                var ids = string.Join(",", JArray.Parse(jso_visita["allVisitas"].ToString()).ToObject<int[]>().ToArray());
                
                var visitas = cnt_visitaFija.f_dttcnt_visitaFijas("id in (" + ids + ")", "", "id, cnt_contratoEquipo_id_equipo id_equipo, cnt_contratoEquipo_id_contrato id_contrato, [id_documento.ot] id_ot", m_str_eid);
                viewVisitas = new DataView(visitas, "", "", DataViewRowState.CurrentRows);
            }
            var jar_respuestas = new JArray();
            foreach (var id in JArray.Parse(jso_visita["visitas"].ToString()))
            {
                // The cast also sits outside the try, so a non-integer entry in visitas aborts the
                // loop instead of producing an error entry.
                int int_id = (int)id;
                try
                {
                    // Loaded fresh from the database each pass, not from the view, so OTs assigned
                    // earlier in this same loop are seen here.
                    var visitafija = new cnt_visitaFija(p_id: int_id, p_int_idUsuarioModifico: m_int_idUsuario);

                    if (visitafija.a_int_id_documento_ot == 0)
                    {
                        // A result of -1 means creation is allowed; any other value leads to the
                        // error that names the contract.
                        if (samm_logica.Contrato.f_bol_validarCrear_OT(p_obj_visitaFija: visitafija) == -1)
                        {
                            obj_ot = samm_logica.Contrato.f_OT_nuevaOT(p_obj_visitaFija: visitafija, p_int_idUsuario: m_int_idUsuario, p_str_uid: m_str_uid, p_str_eid: m_str_eid, p_str_sede: m_str_eid, p_str_planta: m_str_eid);
                            if (obj_ot != null && obj_ot.a_int_id > 0)
                            {
                                if (bool.Parse(jso_visita["unificar"].ToString()))
                                {
                                    viewVisitas.RowFilter = "id = " + visitafija.a_int_id.ToString();
                                    
                                    // The first filter narrows the view to the current visit so
                                    // its equipment and contract can be read; the second replaces
                                    // it with every selected visit sharing that pair that had no
                                    // work order when the request came. If the visit
                                    // id is not among allVisitas, Rows[0] throws and the visit is
                                    // reported as an error.
                                    viewVisitas.RowFilter = string.Format("id_equipo = {0} and id_contrato = {1} and id_ot = 0", viewVisitas.ToTable().Rows[0]["id_equipo"], viewVisitas.ToTable().Rows[0]["id_contrato"]);
                                    if (viewVisitas.ToTable().Rows.Count > 0)
                                    {
                                        // Collects the ids of the matching visits; for visits 4
                                        // and 9 sharing equipment and contract, "4,9" is sent to
                                        // the assignment.
                                        string[] dr = viewVisitas.ToTable().Select().Select(row => row["id"].ToString()).ToArray();
                                        
                                        // Those visits get the one new work order, including
                                        // visits that appear later in the visits list; a later
                                        // matching visit then reports "info" with this order
                                        // instead of creating another.
                                        cnt_visitaFija.f_str_asignarOTVisitasFijas(obj_ot.a_int_id, string.Join(",", dr) ?? "", m_int_idUsuario);
                                    }
                                }
                                else
                                {
                                    // Without unifying, only this visit gets the OT, and it must
                                    // be saved for the link to persist.
                                    visitafija.a_int_id_documento_ot = obj_ot.a_int_id;
                                    visitafija.f_strActualizar();
                                }

                                // The label is the OT prefix and number joined by " - ", so prefix
                                // P and number 15 give "P - 15"; the status carries the visit id.
                                jar_respuestas.Add(a_miscelanea.f_job_armarRespuesta(obj_ot.a_str_prefijo + " - " + obj_ot.a_int_documento_numero,
                                    "ok|" + visitafija.a_int_id, obj_ot.a_int_id));
                            }
                            else
                                throw new ApplicationException("error|No se creo la OT: id_visita = " + visitafija.a_int_id);
                        }
                        else
                        {
                            // Reads only the contract name, for the error message.
                            var dtt_contratoEquipo = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id = " + visitafija.a_int_id_contratoEquipo, p_str_orden: "",
                                p_str_campos: "top 1 cnt_contrato_contrato", m_str_eid);
                            throw new ApplicationException(string.Format("error|No es valido crear la OT para el contrato {0}: id_visita = ",
                                                               dtt_contratoEquipo.Rows[0]["cnt_contrato_contrato"]) +
                                                           visitafija.a_int_id);
                        }
                    }
                    else
                    {
                        // The existing OT is loaded only to build its label, and no new document
                        // is created.
                        var doc_ot = new doc_documento(p_id: visitafija.a_int_id_documento_ot,
                            p_int_idUsuarioModifico: m_int_idUsuario);
                        jar_respuestas.Add(a_miscelanea.f_job_armarRespuesta(
                            doc_ot.a_str_prefijo + " - " + doc_ot.a_int_documento_numero,
                            "info|" + visitafija.a_int_id, doc_ot.a_int_id));
                    }
                }
                catch (Exception e)
                {
                    // The exception message becomes the status, so the ApplicationExceptions above
                    // report "error|..." while any other exception passes its raw message.
                    jar_respuestas.Add(a_miscelanea.f_job_armarRespuesta(null, e.Message, 0));
                }
            }

            // The top-level status stays "ok|" even when every visit failed; callers must inspect
            // each entry in "ots".
            jo_result.Add("ots", jar_respuestas);

            return jo_result.ToString();
        }

        #region Cambio de Estado Documentos

        /// <summary>
        /// Loads the document named by id_doc and runs the state change starting from its current
        /// state. Whatever string the change returns is placed after "ok|", so an empty result
        /// gives just "ok|".
        /// </summary>
        public String f_str_cambiarEstadoDocumentoAPI(String request)
        {
            var json_request = JObject.Parse(request);
            var doc_documento = new doc_documento(int.Parse(json_request["id_doc"].ToString()), m_int_idUsuario);
            string str_respuesta = a_documento.f_str_cambiarEstadoDocumentoAPI(ref doc_documento, doc_documento.a_int_id_estadoTipoDocumento, m_str_eid, m_str_uid, m_int_idUsuario, m_str_eid,
                m_str_eid, false, "", DateTime.Now, true, null, null, null, true, "", a_str_sesion, true, false);

            return a_miscelanea.f_job_armarRespuesta(null, "ok|" + str_respuesta).ToString();
        }
        #endregion

        /// <summary>
        /// Converts the request DTOs to logic models by serializing and deserializing, so
        /// properties map by matching JSON names. The logs returned by the factory's contract are
        /// attached under "log".
        /// </summary>
        public async Task<JObject> f_proyectarVisitasPeriodicas(List<ProyectarVisitasPeriodicasRequest> proyectarVisitasPeriodicasRequests)
        {            
            List<ProyectarVisitaPeriodicaModelo> modelos = JsonConvert.DeserializeObject<List<ProyectarVisitaPeriodicaModelo>>(JsonConvert.SerializeObject(proyectarVisitasPeriodicasRequests));
            
            var logs = await FabricaContrato.GetContrato(m_str_eid, m_str_uid, m_int_idUsuario).f_proyectarVisitasPeriodicas(modelos);

            var job_respuesta = MiscelaneaWS.f_job_armarRespuestaExitosa("ok|");
            job_respuesta.Add("log", JArray.FromObject(logs));
            
            return job_respuesta;
        }

        /// <summary>
        /// Replaces the caller's visit object, through ref, with one freshly loaded by p_int_id.
        /// Returns that visit's OT id, or t_int_idOT when the visit has none (0).
        /// </summary>
        private int f_int_obtenerIdOT(ref cnt_visitaFija p_obj_visitaFija, int p_int_id, int t_int_idOT)
        {
            p_obj_visitaFija = new cnt_visitaFija(p_int_id, m_int_idUsuario);

            if (p_obj_visitaFija.a_int_id_documento_ot == 0)
            {
                return t_int_idOT;
            }
            else
                return p_obj_visitaFija.a_int_id_documento_ot;
        }

        /// <summary>
        /// Creates an OT for a single visit, stores it on the visit and then runs the OT's state
        /// change. The document is returned only when that change gives an empty string; any other
        /// text is thrown as an "error|" message with the visit id. A failed validation throws with
        /// the contract name, as in f_str_crearOTVista.
        /// </summary>
        private doc_documento f_obj_crearOTNoUnificada(cnt_visitaFija p_obj_visitaFija)
        {
            if (samm_logica.Contrato.f_bol_validarCrear_OT(p_obj_visitaFija) == -1)
            {
                var obj_ot = samm_logica.Contrato.f_OT_nuevaOT(p_obj_visitaFija: p_obj_visitaFija, p_int_idUsuario: m_int_idUsuario, p_str_uid: m_str_uid, p_str_eid: this.m_str_eid, p_str_sede: this.m_str_eid, p_str_planta: this.m_str_eid);
                if (obj_ot != null && obj_ot.a_int_id > 0)
                {
                    p_obj_visitaFija.a_int_id_documento_ot = obj_ot.a_int_id;
                    p_obj_visitaFija.f_strActualizar();

                    var arg_doc_doc = new doc_documento(obj_ot.a_int_id, m_int_idUsuario);
                    var str_retorno = a_documento.f_str_cambiarEstadoDocumentoAPI(ref arg_doc_doc, arg_doc_doc.a_int_id_estadoTipoDocumento, m_str_eid, m_str_uid, m_int_idUsuario, m_str_eid, m_str_eid, false, "", DateTime.Now, true, null, null, null, true, "", a_str_sesion, true, false);
                    if (string.IsNullOrEmpty(str_retorno))
                        return arg_doc_doc;
                    else
                        throw new ApplicationException("error|Cambio de estado " + str_retorno + " : id_visita = " + p_obj_visitaFija.a_int_id);
                }
                else
                    throw new ApplicationException("error|No se creo la OT: id_visita = " + p_obj_visitaFija.a_int_id);
            }
            else
            {
                var dtt_contratoEquipo = cnt_contratoEquipo.f_dttcnt_contratoEquipos("id = " + p_obj_visitaFija.a_int_id_contratoEquipo, p_str_orden: "",
                    p_str_campos: "top 1 cnt_contrato_contrato", m_str_eid);
                throw new ApplicationException(string.Format("error|No es valido crear la OT para el contrato {0}: id_visita = ",
                                   dtt_contratoEquipo.Rows[0]["cnt_contrato_contrato"]) +
                               p_obj_visitaFija.a_int_id);
            }
        }

        /// <summary>
        /// Gives OT p_int_idOT to the other visits in p_jar_visitas that share this visit's
        /// equipment and contract and have no OT yet. The given visit itself is excluded from the
        /// query. The assigned ids are returned in a JArray, which is empty when p_jar_visitas is
        /// empty or nothing matches.
        /// </summary>
        private JArray f_jar_crearOTUnificada(int p_int_idOT, cnt_visitaFija p_obj_visitaFija, JArray p_jar_visitas)
        {
            var jar_ = new JArray();

            if (p_jar_visitas.Count > 0)
            {
                // Equipment and contract are read from the contract-equipment record, not from the
                // visit.
                var obj_contratoEquipo = new cnt_contratoEquipo(p_obj_visitaFija.a_int_id_contratoEquipo, m_int_idUsuario);

                var ids = string.Join(",", p_jar_visitas.ToObject<int[]>().ToArray());

                var visitas = cnt_visitaFija.f_dttcnt_visitaFijas(
                    $@"cnt_contratoEquipo_id_equipo = {obj_contratoEquipo.a_int_id_equipo} and cnt_contratoEquipo_id_contrato = {obj_contratoEquipo.a_int_id_contrato} and [id_documento.ot] = 0 and id in ({ids}) and id <> " + p_obj_visitaFija.a_int_id, "",
                    "id", m_str_eid);
                if (visitas.Rows.Count > 0)
                {
                    var jar = visitas.Select().Select(row => int.Parse(row["id"].ToString())).ToArray();
                    jar_.Add(jar);
                    cnt_visitaFija.f_str_asignarOTVisitasFijas(p_int_idOT, string.Join(",", jar) ?? "", m_int_idUsuario);
                }
                
                return jar_;

            }            
            else
                return jar_;
        }
                
        /// <summary>
        /// Takes a JSON array of OT ids and looks up the visits holding them. For each distinct
        /// contract whose request subtype is above 0, it creates one SOL from that contract's first
        /// visit and links all of its OTs to it. Contracts with subtype 0 are skipped. For example,
        /// OTs 10 and 11 on contract 3 give one SOL linked to "10, 11".
        /// </summary>
        public string f_str_agruparOTsXSol(string request)
        {
            var ids = string.Join(",", JArray.Parse(request).ToObject<int[]>().ToArray());
            // An empty array gives an empty string, so no query runs and "ok|Ok" is returned at
            // once.
            if (string.IsNullOrEmpty(ids))
            {
                return a_miscelanea.f_job_armarRespuesta(null, "ok|Ok").ToString();
            }
            var dttOTs = cnt_visitaFija.f_dttcnt_visitaFijas(
                "[id_documento.ot] in (" + ids + ")", "",
                "id, cnt_contratoEquipo_id_contrato id_contrato, [id_documento.ot] id_ot", m_str_eid);
            var view = new DataView(dttOTs, "", "id_contrato", DataViewRowState.CurrentRows);
            // The distinct contract ids are copied into a separate table, so changing
            // view.RowFilter inside the loop does not affect what is iterated.
            foreach (DataRow drId in view.ToTable(true, new string[] {"id_contrato"}).Rows)
            {
                var obj_contrato = new cnt_contrato(int.Parse(drId["id_contrato"].ToString()), m_int_idUsuario);
                if (obj_contrato.a_int_id_subtipoDocumento_solicitud > 0)
                {
                    view.RowFilter = "id_contrato = " + drId["id_contrato"];
                    // The first visit of the contract, in the view's order, is the one used to
                    // create the SOL.
                    var obj_visitaFija = new cnt_visitaFija(int.Parse(view.ToTable().Rows[0]["id"].ToString()),
                        m_int_idUsuario);
                    var obj_sol = samm_logica.Contrato.f_SOL_nuevaSOL(p_obj_visitaFija: obj_visitaFija,
                        p_int_idUsuario: m_int_idUsuario,
                        p_int_id_subtipoDocumento_sol: obj_contrato.a_int_id_subtipoDocumento_solicitud,
                        p_str_uid: m_str_uid, p_str_eid: m_str_eid, p_str_sede: m_str_eid, p_str_planta: m_str_eid);
                    var ots = view.ToTable().Select().Select(row => row["id_ot"].ToString()).ToArray();
                    cnt_visitaFija.f_str_agruparOtsXSol(
                        p_int_idSol: obj_sol.a_int_id,
                        p_str_ots: string.Join(", ", ots) ?? "",
                        p_int_idUsuario: m_int_idUsuario);
                }
            }

            return a_miscelanea.f_job_armarRespuesta(null, "ok|Ok").ToString();
        }

        /// <summary>
        /// Post-processing for OTs created from the schedule. When the general parameter
        /// planearOTpreventivaConSP in "cnt" equals "1", OTs are planned automatically. Otherwise
        /// each visit's contract items are first inserted into its OT. Every OT then gets its
        /// service reason, detail save and totalization, and all returned texts are joined after
        /// "ok|".
        /// </summary>
        public string f_str_postCrearOtCronograma(string request)
        {
            var json_request = JObject.Parse(request);
            string respuestaDetalles = "";
            var habilitarProcesoAutomatico = samcore.Aplicacion.f_str_parametroGeneral("planearOTpreventivaConSP", "cnt", m_str_eid) == "1";

            if (!habilitarProcesoAutomatico)
            {
                // Runs only in manual mode; in automatic mode the "visitas" key is never read.
                foreach (var jo_id in JArray.Parse(json_request["visitas"].ToString()))
                {                    
                    int int_id = (int) jo_id;
                    var obj_visita = new cnt_visitaFija(int_id, m_int_idUsuario);
                    var obj_ot = new doc_documento_ot(obj_visita.a_int_id_documento_ot, m_int_idUsuario);
                    respuestaDetalles += a_documento.f_str_insertarItemContrato(obj_visita, obj_ot, m_str_uid, m_str_eid, m_int_idUsuario);
                }
            }

            var contrato = new samm_logica.Contrato();

            foreach (var jo_item in JArray.Parse(json_request["ots"].ToString()))
            {
                int int_id = (int)jo_item;

                var obj_ot = new doc_documento_ot(int_id, m_int_idUsuario);

                // Planning comes before the service reason and detail save, so those steps work on
                // the planned OT.
                if (habilitarProcesoAutomatico)
                {
                    contrato.s_planearOT(int_id);
                }

                contrato.s_setMotivoServicio(obj_ot);
                respuestaDetalles += samm_logica.Documento.f_str_guardarDetalleDocumento(int_id, m_str_uid, m_str_eid, m_int_idUsuario, samm_logica.enu_tipoDocumento.OT);
                // Totalizing follows the detail save so the totals include the details just
                // stored.
                respuestaDetalles += samm_logica.Documento.f_str_totalizarDocumento(int_id, true, m_str_eid, m_int_idUsuario);
            }

            return a_miscelanea.f_job_armarRespuesta(null, "ok|" + respuestaDetalles).ToString();
        }

        #endregion

        #region CONTRATO
        /// <summary>
        /// Reads the "cnt_contrato" array and looks up each contract by its "numero". It creates
        /// the contract when none matches and updates the first match otherwise. Each element adds
        /// one entry holding the numero, a status and the contract id.
        /// </summary>
        public String f_str_guardarContrato(String p_str_request)
        {
            String str_respuesta = "";

            #region Creacion de arreglos

            String campo = "numero";
            MiscelaneaWS miscelanea = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            JObject json = JObject.Parse(p_str_request);

            JArray jar_respuesta = new JArray();
            JArray jar_postContrato = JArray.Parse(json.SelectToken("cnt_contrato").ToString());

            #endregion
            #region Valida si el campo consecutito o numero esta lleno

            foreach (JObject jobj_contrato in jar_postContrato)
            {
                Int32 id = 0;
                String consecutivosolicitud = null;
                // A missing or empty numero skips the lookup and yields a "schema|" status with id
                // 0 and no label.
                if (jobj_contrato.SelectToken(campo) != null && jobj_contrato.SelectToken(campo).ToString() != "")
                {
                    consecutivosolicitud = jobj_contrato.SelectToken(campo) == null
                        ? null
                        : jobj_contrato.SelectToken(campo).ToString();

                    capadatos.samm_datos.cnt_contrato obj_contrato = null;
                    // A new contract handler comes from the factory for each element.
                    samcore.IContrato contrato = FabricaContrato.f_obj_obtenerContrato(m_int_idUsuario, m_str_eid, m_str_uid);

                    // Single quotes are doubled so the numero can sit inside the quoted SQL
                    // literal; a numero of O'Brien becomes 'O''Brien'.
                    var dtt_contrato_id = a_consultaBD.f_dtt_datosXtabla("cnt_contrato",
                        campo + " = '" + jobj_contrato.SelectToken(campo).ToString().Replace("'", "''") + "'",
                        "id", m_str_eid);
                    if (dtt_contrato_id.Rows.Count == 0)
                    {
                        str_respuesta = contrato.f_str_crearContrato(jobj_contrato, ref obj_contrato);
                    }
                    else
                    {
                        obj_contrato = new capadatos.samm_datos.cnt_contrato((int)dtt_contrato_id.Rows[0]["id"], m_int_idUsuario);
                        str_respuesta = contrato.f_str_actualizarContrato(jobj_contrato, ref obj_contrato);
                    }

                    // A success, or an empty result, is rewritten as "ok|" plus the contract name;
                    // any other status from create or update is kept as it is.
                    if (str_respuesta.ToLower().StartsWith("ok|") || str_respuesta == "")
                    {
                        str_respuesta = "ok|" + obj_contrato.a_str_contrato;
                    }

                    id = obj_contrato.a_int_id;
                }
                else
                {
                    str_respuesta = "schema|El campo " + campo + " es obligatorio";
                }

                jar_respuesta.Add(miscelanea.f_job_armarRespuesta(consecutivosolicitud, str_respuesta, id));
            }


            #endregion

            // Unlike the other endpoints, this one returns the bare array of per-contract entries
            // rather than an object.
            return jar_respuesta.ToString();
        }

        #endregion

        #endregion
    }
}
