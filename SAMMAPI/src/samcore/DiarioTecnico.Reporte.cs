/*
 * Creates technical reports of work orders and answers the app's reads about them.
 * f_str_crearReporteTecnico can validate the times first. It then inserts the report, gives it its
 * rep- code and links each order. Next it inserts one programming per order, technician and
 * activity, and last it records the location when valid coordinates come. An error stops the work
 * at the next check and becomes the reply. The other methods record delivered parts, gather a
 * report with its programmings and checklist as compact JSON, and list the customer's services.
 */
using System;
using System.Collections;
using System.Data;
using System.Globalization;
using System.Linq;
using capadatos.samm_datos;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samm_logica;

namespace samcore
{
    public partial interface IDiarioTecnico
    {
        /// <summary>
        /// Creates a technical report of the orders, activities and technicians, the hours spread over
        /// the activities from p_dat_desde; "ok|id" or the fault. The texts are (text, html) pairs.
        /// </summary>
        string f_str_crearReporteTecnico(ArrayList p_objV_ordenes, ArrayList p_objV_actividades, ArrayList p_objV_usuarios, DateTime p_dat_desde, double p_dbl_horas,
            dynamic p_trabajos, dynamic p_recomendaciones, dynamic p_compromisos, bool p_bol_validarTiempos, bool p_bol_esDiagnostico,
            string p_str_idmob, string p_str_numero, string p_str_comentario, string p_str_latitud, string p_str_longitud, int p_int_idCanalAtencion, bool p_bol_desdeApp);
        /// <summary>Records the parts the technician delivered on the order (pending items of the kind "entregado").</summary>
        string f_str_entregarElementos(int p_int_idOT, JArray p_jar_elementos);
        /// <summary>The report for the app: {"reporte": {...}, "programaciones": [...], "checkList": [...]}.</summary>
        string f_job_reporteApp(int p_int_idReporte);
        /// <summary>The services of the customer the user belongs to (mob_serviciosCliente).</summary>
        DataTable f_dtt_serviciosCliente();
    }

    public partial class DiarioTecnico
    {
        /// <summary>
        /// The ArrayLists hold ids as objects that are converted with Convert.ToInt32. Each dynamic
        /// text must convert to a (string, string) tuple, or its assignment below throws at run
        /// time.
        /// </summary>
        public string f_str_crearReporteTecnico(ArrayList p_objV_ordenes, ArrayList p_objV_actividades, ArrayList p_objV_usuarios, DateTime p_dat_desde, double p_dbl_horas,
            dynamic p_trabajos, dynamic p_recomendaciones, dynamic p_compromisos, bool p_bol_validarTiempos, bool p_bol_esDiagnostico,
            string p_str_idmob, string p_str_numero, string p_str_comentario, string p_str_latitud, string p_str_longitud, int p_int_idCanalAtencion, bool p_bol_desdeApp)
        {
            // The activity list may be empty, but then no programming is inserted because the
            // innermost loop never runs.
            if (p_objV_ordenes.Count == 0 || p_objV_usuarios.Count == 0)
            {
                return "No hay órdenes o técnicos para el reporte";
            }
            if (p_bol_validarTiempos)
            {
                // Orders and technicians go to the validation as comma-joined id lists. Any text
                // it returns is the reply, and nothing is written.
                string t_str_validacion = ort_reporteTecnico.f_str_validarReporteTecnico(string.Join(",", p_objV_ordenes.ToArray()), string.Join(",", p_objV_usuarios.ToArray()), p_dat_desde, m_str_eid);
                if (!string.IsNullOrEmpty(t_str_validacion))
                {
                    return t_str_validacion;
                }
            }
            (string texto, string html) t_trabajos = p_trabajos;
            (string texto, string html) t_recomendaciones = p_recomendaciones;
            (string texto, string html) t_compromisos = p_compromisos;
            ort_reporteTecnico t_obj_reporte = new ort_reporteTecnico(m_int_idUsuario)
            {
                a_str_reporteTecnico = p_str_comentario,
                a_str_numero = p_str_numero,
                a_str_recomendaciones = t_recomendaciones.texto,
                a_str_recomendaciones_enriquecido = t_recomendaciones.html,
                a_str_compromisos = t_compromisos.texto,
                a_str_compromisos_enriquecido = t_compromisos.html,
                a_int_id_canalAtencion = p_int_idCanalAtencion
            };
            // In a diagnosis report the trabajos pair fills the diagnostic columns; otherwise it
            // fills the work columns, and the other pair of columns is not set.
            if (p_bol_esDiagnostico)
            {
                t_obj_reporte.a_str_diagnostico = t_trabajos.texto;
                t_obj_reporte.a_str_diagnostico_enriquecido = t_trabajos.html;
            }
            else
            {
                t_obj_reporte.a_str_trabajos = t_trabajos.texto;
                t_obj_reporte.a_str_trabajos_enriquecido = t_trabajos.html;
            }
            // An empty result means success. Any other result returns before the code and the
            // order links are made.
            string t_str_resultado = t_obj_reporte.f_strInsertar(m_str_uid, m_str_eid, null);
            if (t_str_resultado != string.Empty)
            {
                return t_str_resultado;
            }
            // the code of a report is rep-{id}
            t_obj_reporte = new ort_reporteTecnico(t_obj_reporte.a_int_id, m_int_idUsuario);
            t_obj_reporte.a_str_reporteTecnico_codigo = "rep-" + t_obj_reporte.a_int_id;
            t_str_resultado = t_obj_reporte.f_strActualizar(null);

            // The hours are split evenly over the activities, so 6 hours with 3 activities gives 2
            // hours each.
            double t_dbl_horasActividad = p_objV_actividades.Count == 0 ? p_dbl_horas : p_dbl_horas / p_objV_actividades.Count;
            foreach (object t_obj_ot in p_objV_ordenes)
            {
                int t_int_idOT = Convert.ToInt32(t_obj_ot);
                // Only the first order link is attempted after a failure; the result is then
                // returned inside the loops.
                if (t_str_resultado == string.Empty)
                {
                    t_str_resultado = t_obj_reporte.f_strInsertar_ort_reporteTecnico_ot(0, m_str_uid, m_str_eid, m_int_idUsuario, m_int_idUsuario, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), t_obj_reporte.a_int_id, t_int_idOT, p_str_comentario);
                    // The link insert returns the new id on success. A number becomes an empty
                    // result so that one emptiness check serves every step.
                    t_str_resultado = int.TryParse(t_str_resultado, out _) ? string.Empty : t_str_resultado;
                }
                foreach (object t_obj_usuario in p_objV_usuarios)
                {
                    // Each technician restarts at p_dat_desde, and the same times repeat for every
                    // order. Within one technician, activities follow each other: from 08:00 with
                    // 2 hours each they start at 08:00, 10:00 and 12:00.
                    DateTime t_dat_desde = p_dat_desde;
                    foreach (object t_obj_actividad in p_objV_actividades)
                    {
                        // This check comes before each insert, so a failure of the link or of the
                        // previous programming ends the method here. A failure of the last
                        // programming is caught after the loops.
                        if (t_str_resultado != string.Empty)
                        {
                            return t_str_resultado;
                        }
                        // The programacion text records the origin (mob| or web|) followed by the
                        // app id.
                        ort_programacion t_obj_programacion = new ort_programacion(m_int_idUsuario)
                        {
                            a_str_programacion = (p_bol_desdeApp ? "mob|" : "web|") + p_str_idmob,
                            a_dat_desde_fh = t_dat_desde,
                            a_dbl_duracion = t_dbl_horasActividad,
                            a_int_id_documento_ot = t_int_idOT,
                            a_int_id_catalogo_actividad = Convert.ToInt32(t_obj_actividad),
                            a_int_id_tipoProgramacion = (int)enu_tipoProgramacion.OT,
                            a_int_id_usuario = Convert.ToInt32(t_obj_usuario),
                            a_int_id_reporteTecnico = t_obj_reporte.a_int_id
                        };
                        t_str_resultado = t_obj_programacion.f_strInsertar(m_str_uid, m_str_eid, null);
                        t_dat_desde = t_dat_desde.AddHours(t_dbl_horasActividad);
                    }
                }
            }
            // The coordinates accept a comma or a dot and are read in invariant culture, so "4,61"
            // becomes 4.61. When either coordinate is missing or unreadable, no location is
            // recorded and the reply is still ok.
            if (t_str_resultado == string.Empty
                && double.TryParse(p_str_latitud?.Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out double t_dbl_latitud)
                && double.TryParse(p_str_longitud?.Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out double t_dbl_longitud))
            {
                // The location is tied to the report by its class name and id.
                t_str_resultado = FabricaGeolocalizacion.f_str_obtenerGeolocalizacion(m_str_eid, m_int_idUsuario)
                    .f_str_registrarUbicacion(t_dbl_latitud, t_dbl_longitud, typeof(ort_reporteTecnico).Name, t_obj_reporte.a_int_id, DateTime.Now, out geo_ubicacion _, null);
            }
            return t_str_resultado == string.Empty ? "ok|" + t_obj_reporte.a_int_id : t_str_resultado;
        }

        public string f_str_entregarElementos(int p_int_idOT, JArray p_jar_elementos)
        {
            // Each element is checked just before its own insert, so elements ahead of a bad one
            // are already written when the schema reply comes back.
            foreach (JObject t_job_elemento in p_jar_elementos)
            {
                // A failed parse leaves 0, which the next check rejects like any zero or negative
                // value.
                int.TryParse(t_job_elemento["id_catalogo"]?.ToString(), out int t_int_idCatalogo);
                double.TryParse(t_job_elemento["cantidad"]?.ToString(), out double t_dbl_cantidad);
                if (t_int_idCatalogo <= 0 || t_dbl_cantidad <= 0)
                {
                    return "schema|Los campos id_catalogo y cantidad en repuestosEjecutados deben ser mayores que cero";
                }
                doc_pendienteDocumento t_obj_entrega = new doc_pendienteDocumento(m_int_idUsuario)
                {
                    a_int_id_documento = p_int_idOT,
                    a_int_id_catalogo = t_int_idCatalogo,
                    a_dbl_cantidad = t_dbl_cantidad,
                    a_str_pendienteDocumento = t_job_elemento["elemento"]?.ToString() ?? string.Empty,
                    a_int_id_tipoPendiente = c_int_tipoPendienteEntregado
                };
                string t_str_resultado = t_obj_entrega.f_strInsertar(m_str_uid, m_str_eid, null);
                if (t_str_resultado != string.Empty)
                {
                    // The insert's message is prefixed with error| to mark a failure in writing
                    // the part, as opposed to the schema reply for bad input.
                    return "error|" + t_str_resultado;
                }
            }
            // An empty string means every element was recorded; an empty array also gives it.
            return string.Empty;
        }

        /// <summary>Kind of pending item of a part the technician delivered (doc_pendienteDocumento.id_tipoPendiente).</summary>
        private const int c_int_tipoPendienteEntregado = 2;

        public string f_job_reporteApp(int p_int_idReporte)
        {
            ConsultaBD t_obj_consulta = new ConsultaBD();
            // An empty column list means the campos parameter is not sent to the procedure.
            DataTable t_dtt_reporte = t_obj_consulta.f_dtt_datosXtabla("ort_reporteTecnico", "id = " + p_int_idReporte, "", m_str_eid);
            if (t_dtt_reporte.Rows.Count == 0)
            {
                // An unknown report id gives an empty string rather than JSON.
                return string.Empty;
            }
            // The report is the single row converted to JSON. Programmings and active checklist
            // attributes are read by the report id and ordered by id.
            JObject t_job_resultado = new JObject
            {
                ["reporte"] = JArray.FromObject(t_dtt_reporte)[0],
                ["programaciones"] = JArray.FromObject(t_obj_consulta.f_dtt_datosXtabla("ort_programacion", "id_reporteTecnico = " + p_int_idReporte, "", m_str_eid, "id")),
                ["checkList"] = JArray.FromObject(t_obj_consulta.f_dtt_datosXtabla("equ_equipoAtributo", "active = 1 and id_reporteTecnico = " + p_int_idReporte, "", m_str_eid, "id"))
            };
            return t_job_resultado.ToString(Formatting.None);
        }

        public DataTable f_dtt_serviciosCliente()
        {
            return ort_reporteTecnico.f_dtt_serviciosCliente(m_int_idUsuario, m_str_eid);
        }
    }
}
