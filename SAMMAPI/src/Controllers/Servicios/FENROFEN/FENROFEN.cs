/*
 * Creates the current month's work orders from fixed contract visits that have no work order yet.
 * f_str_generarOTsMensuales reads those visits and keeps one representative visit for each
 * contract and equipment pair. It drops contracts without a document subtype. For each remaining
 * pair it creates a work order, runs its state change, links all of the pair's visits to it, plans
 * it, and saves and totals its detail. Every step reads the identity and helpers that the
 * three-argument constructor sets, so the methods need an instance built that way.
 */
#region USING'S

using capadatos.samm_datos;
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;
using samcore;
using samm_logica;
using Documento = samm_logica.Documento;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Net.Http;

#endregion

namespace Controllers.Servicios.FENROFEN
{
    public class FENROFEN : ISEMGER
    {
        #region VARIABLES

        /// <summary>
        /// Get-only identity values, set once in the constructor and passed to every data, document
        /// and state call below.
        /// </summary>
        private int a_int_idUsuario { get; }
        private string a_str_eid { get; }
        private string a_str_uid { get; }
        private IMiscelaneaWS a_miscelanea { get; }
        private ConsultaBD a_consultaDB { get; }
        private Documento a_documento { get; }

        #endregion

        #region PROPIEDADES

        #endregion

        #region CONSTRUCTORES

        public FENROFEN() { }

        public FENROFEN(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            // A user id of 0 becomes 1 and an empty eid becomes "01". A null eid stays null,
            // because only string.Empty is compared.
            a_int_idUsuario = (p_int_idUsuario == 0) ? 1 : p_int_idUsuario;
            a_str_eid = (p_str_eid == string.Empty) ? "01" : p_str_eid;
            a_str_uid = p_str_uid;
            // The helpers are created once per instance and reused on every loop iteration.
            a_miscelanea = new MiscelaneaWS();
            a_consultaDB = new ConsultaBD();
            a_documento = new Documento();
        }

        #endregion

        #region METODOS PUBLICOS

        /// <summary>
        /// Returns the response JSON as a string. Its status is error only when no visits are
        /// found. Otherwise it is ok, with "ok|Creación exitosa" or the accumulated messages.
        /// </summary>
        public string f_str_generarOTsMensuales()
        {
            string l_str_respuesta = string.Empty,
                    l_str_respuestaCambioEstado;

            cnt_visitaFija l_cnt_visitaFija;
            doc_documento_ot l_doc_documento_ot;
            doc_documento l_doc_documento;
            samm_logica.Contrato l_cnt_otrol = new samm_logica.Contrato();

            string l_str_filtroVisitaFijaXId;

            // These are SQL Server expressions that the database evaluates. For any day in March
            // they give March 1 00:00:00 through March 31 23:59:59, so the month's last second is
            // included.
            string l_str_fechaInicioMes = "DATEADD(MONTH, DATEDIFF(MONTH, 0,GETDATE()), 0)";
            string l_str_fechaFinMes = "DATEADD(SECOND, -1, DATEADD(MONTH, DATEDIFF(MONTH, 0,GETDATE()) + 1, 0))";

            // Keeps only this month's visits whose work order id is 0, aliasing the columns to
            // id_visita, id_contrato and id_equipo for the grouping below.
            DataTable l_dtt_visitaFija = a_consultaDB.f_dtt_datosXtabla("cnt_visitaFija",
                                                                        $"fecha_ff between {l_str_fechaInicioMes} and {l_str_fechaFinMes} and [id_documento.ot] = 0",
                                                                        "id id_visita, " +
                                                                        "cnt_contratoEquipo_id_contrato id_contrato, " +
                                                                        "cnt_contratoEquipo_id_equipo id_equipo", a_str_eid, "id_contrato");

            // With no rows there is nothing to group, and the contract IN list below would be
            // empty, so the method stops here.
            if (l_dtt_visitaFija.Rows.Count == 0) { return a_miscelanea.f_job_armarRespuesta(null, "error|No hay contratos para este mes", (int)respuesta.error).ToString(); }

            // Visits (10, contract 5, equipment 7), (12, 5, 7) and (11, 5, 8) become (12, 5, 7)
            // and (11, 5, 8). Each pair gets one work order, based on its highest visit id.
            List<(int id_visita, int id_contrato, int id_equipo)> l_lst_visitaFija =
                                                                        l_dtt_visitaFija.AsEnumerable()
                                                                        .GroupBy(x => new
                                                                        {
                                                                            id_contrato = x["id_contrato"],
                                                                            id_equipo = x["id_equipo"]
                                                                        }).OrderBy(x => x.Key.id_contrato)
                                                                            .Select(x => (
                                                                                            id_visita: int.Parse(x.Max(r => r["id_visita"]).ToString()),
                                                                                            id_contrato: int.Parse(x.Key.id_contrato.ToString()),
                                                                                            id_equipo: int.Parse(x.Key.id_equipo.ToString())
                                                                                         )).ToList();
            // Distinct contract ids for the IN clause. The list is never empty here, because at
            // least one row was found.
            List<int> l_str_contratos = new List<int>();
            l_lst_visitaFija.ForEach(x => { if (!l_str_contratos.Contains(x.id_contrato)) { l_str_contratos.Add(x.id_contrato); } });

            // Only contracts with id_subtipoDocumento > 0 are returned. The per-pair check below
            // treats a missing contract as invalid.
            DataTable l_dtt_contratos = a_consultaDB.f_dtt_datosXtabla("cnt_contrato",
                                                                       $"id in ({string.Join(", ", l_str_contratos.ToArray())}) and id_subtipoDocumento > 0",
                                                                       "id", a_str_eid);

            foreach ((int id_visita, int id_contrato, int id_equipo) in l_lst_visitaFija)
            {
                // Each pair has its own try, so one failure adds an "ERROR:" line with the message
                // and stack trace, and the loop goes on with the next pair.
                try
                {
                    if (l_dtt_contratos.Select($"id = {id_contrato}").Length != 0)
                    {
                        l_cnt_visitaFija = new cnt_visitaFija(id_visita, a_int_idUsuario);

                        // The new work order is built from the representative visit. The visit's
                        // own eid is passed along with the instance eid.
                        l_doc_documento_ot = samm_logica.Contrato.f_OT_nuevaOT(l_cnt_visitaFija, a_int_idUsuario, a_str_uid,
                                                                               a_str_eid, a_str_eid, l_cnt_visitaFija.f_str_getEid());

                        // A null result or an id of 0 means no work order was created, which leads
                        // to the "OT erronea" message.
                        if (l_doc_documento_ot != null && l_doc_documento_ot.a_int_id > 0)
                        {
                            // The date is set and saved before the document is loaded by id, so
                            // the loaded document includes this saved change.
                            l_doc_documento_ot.a_dat_fecha_fh = DateTime.Now;
                            l_doc_documento_ot.f_strActualizar();

                            l_doc_documento = new doc_documento(l_doc_documento_ot.a_int_id, a_int_idUsuario);

                            // Asks for a state change to the document's current state type. An
                            // empty string means success, and any other text is the error.
                            l_str_respuestaCambioEstado = a_documento.f_str_cambiarEstadoDocumentoAPI(ref l_doc_documento, l_doc_documento.a_int_id_estadoTipoDocumento,
                                                                          a_str_eid, a_str_uid, a_int_idUsuario, a_str_eid, a_str_eid, false, "",
                                                                          DateTime.Now, true, null, null, null, true, "", "", true, false);

                            // When the state change fails, continue skips linking visits, planning
                            // and the detail for this work order.
                            if (l_str_respuestaCambioEstado != "")
                            {
                                l_str_respuesta += $"Cambio de estado erroneo [{l_str_respuestaCambioEstado}] id_ot = {l_doc_documento_ot.a_int_id}.{Environment.NewLine}";
                                continue;
                            }

                            // The filter runs on the original ungrouped table, so every visit of
                            // the pair is linked, not only the representative one. In the example,
                            // visits 10 and 12 are passed as "10,12".
                            l_str_filtroVisitaFijaXId = $"id_contrato = {id_contrato} and id_equipo = {id_equipo}";

                            string[] l_scj_visitaFija = l_dtt_visitaFija.Select(l_str_filtroVisitaFijaXId).Select((row) => row["id_visita"]).Select(r => r.ToString()).ToArray();

                            cnt_visitaFija.f_str_asignarOTVisitasFijas(l_doc_documento_ot.a_int_id, string.Join(",", l_scj_visitaFija) ?? "",
                                                                a_int_idUsuario);

                            // Planning and the service reason run only after the visits are
                            // assigned to the work order.
                            l_cnt_otrol.s_planearOT(l_doc_documento_ot.a_int_id);
                            l_cnt_otrol.s_setMotivoServicio(l_doc_documento_ot);

                            // The detail and total results are joined into one string, so text
                            // from either step counts as a failure for this work order.
                            string l_str_respuestaDetalle = Documento.f_str_guardarDetalleDocumento(l_doc_documento_ot.a_int_id, a_str_uid, a_str_eid, a_int_idUsuario, enu_tipoDocumento.fact);
                            l_str_respuestaDetalle += Documento.f_str_totalizarDocumento(l_doc_documento_ot.a_int_id, true, a_str_eid, a_int_idUsuario);

                            if (l_str_respuestaDetalle != "")
                            {
                                l_str_respuesta += l_str_respuestaDetalle + $"[{l_str_respuestaCambioEstado}] id_ot = {l_doc_documento_ot.a_int_id}.{Environment.NewLine}";
                                continue;
                            }
                        }
                        else
                        {
                            l_str_respuesta += $"OT erronea para el contrato id = {id_contrato}, generada en base a la visita id = {l_cnt_visitaFija.a_int_id}.{Environment.NewLine}";
                        }
                    }
                    else
                    {
                        l_str_respuesta += $"Contrato no valido id = {id_contrato}.{Environment.NewLine}";
                    }
                }
                catch (Exception ex)
                {
                    l_str_respuesta += $"ERROR: [id_contrato = {id_contrato} and id_equipo = {id_equipo}] [{ex.Message}|{ex.StackTrace}.{Environment.NewLine}]";
                }
            }

            // The status is ok even when some pairs failed. Callers have to read the message text
            // to tell full success from partial success.
            return a_miscelanea.f_job_armarRespuesta(null, l_str_respuesta == string.Empty ? "ok|Creación exitosa" : l_str_respuesta, (int)respuesta.ok).ToString();
        }

        /// <summary>
        /// Finds contracts that have visits in the date range and that already have a work order.
        /// Rows are grouped by contract id and tercero id, taking the highest tercero value, then a
        /// report request is built from them.
        /// </summary>
        private string f_str_generarPDFsMensuales(DateTime p_dat_fechaInicio, DateTime p_dat_fechaFin, string p_str_codigoReporte)
        {
            DataTable l_dtt_beneficiarios = tablas.f_dtt_ejecutarcomando("select c.id, max(ter_tercero_tercero) tercero " +
                                                                        $"from view_cnt_contrato c inner join view_cnt_visitaFija vf on c.id = vf.cnt_contratoEquipo_id_contrato " +
                                                                        $"where fecha_ff between '{p_dat_fechaInicio}' and '{p_dat_fechaFin}' and [id_documento.ot] > 0 " +
                                                                         "group by c.id, id_tercero");

            // The request names the report code and sends three fields: id_contrato starting at 0,
            // and the range's start and end as fecha_fh and fecha_fh_b.
            JObject l_obj_objetoJson = new JObject
                                        {
                                            { "reporte_codigo", p_str_codigoReporte },
                                            {
                                             "campoReporte", new JArray
                                            {
                                                new JObject
                                                {
                                                    { "campo", "id_contrato" },
                                                    { "valor", 0 }
                                                }, 

                                                new JObject
                                                {
                                                    { "campo", "fecha_fh" },
                                                    { "valor", p_dat_fechaInicio }
                                                },

                                                new JObject
                                                {
                                                    { "campo", "fecha_fh_b" },
                                                    { "valor", p_dat_fechaFin }
                                                }, 
                                                                    }
                                            }//campos
                                        };//reporte

            foreach (DataRow l_drt_beneficiario in l_dtt_beneficiarios.Rows)
            {
            }


            return "";
        }

        #endregion
    }
}
