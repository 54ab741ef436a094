using System;
using System.Data;
using capadatos.samm_datos;

namespace samm_logica
{
    /// <summary>Rules of the technical report: the times of its programmings and the state it leaves the order in.</summary>
    public static partial class Reporte
    {
        /// <summary>
        /// Sets the times of the report's programmings from the grid (id, cantidad, id_catalogoActividad,
        /// hasta_h), one after the other from p_dat_desde. With p_bol_todosTecnicos the other technicians'
        /// programmings of the report take the same times, row by row in the grid's order.
        /// </summary>
        public static string f_str_guardarTiempos(ort_programacion p_obj_programacion, DataTable p_dtt_tiempos, DateTime p_dat_desde, int p_int_idUsuario, string p_str_eid, string p_str_uid, bool p_bol_todosTecnicos)
        {
            if (p_dtt_tiempos.Rows.Count == 0)
            {
                return "No hay tiempos para guardar";
            }
            DataTable t_dtt_programaciones = p_bol_todosTecnicos
                ? ort_programacion.f_dttort_programaciones("id_reporteTecnico = " + p_obj_programacion.a_int_id_reporteTecnico, "id", "id", p_str_eid)
                : p_dtt_tiempos;
            DateTime t_dat_desde = p_dat_desde;
            for (int i = 0; i < t_dtt_programaciones.Rows.Count; i++)
            {
                int t_int_fila = i % p_dtt_tiempos.Rows.Count;
                if (t_int_fila == 0)
                {
                    t_dat_desde = p_dat_desde;
                }
                DataRow t_dtr_tiempo = p_dtt_tiempos.Rows[t_int_fila];
                double t_dbl_cantidad = Convert.ToDouble(t_dtr_tiempo["cantidad"]);
                ort_programacion t_obj_programacion = new ort_programacion(Convert.ToInt32(t_dtt_programaciones.Rows[i]["id"]), p_int_idUsuario)
                {
                    a_int_id_catalogo_actividad = Convert.ToInt32(t_dtr_tiempo["id_catalogoActividad"]),
                    a_dbl_duracion = t_dbl_cantidad,
                    a_dat_desde_fh = t_dat_desde
                };
                string t_str_resultado = t_obj_programacion.f_strActualizar(null);
                if (t_str_resultado != string.Empty)
                {
                    return t_str_resultado;
                }
                t_dat_desde = t_dat_desde.AddHours(t_dbl_cantidad);
            }
            return string.Empty;
        }

        /// <summary>
        /// Moves the order to its type's state of code p_str_codigoEstado, when the order is not in it
        /// already and its subtype allows the move; otherwise the order stays as it is.
        /// </summary>
        public static void s_cambiarEstado(int p_int_idOT, dynamic p_str_codigoEstado, int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            doc_documento t_doc_ot = new doc_documento(p_int_idOT, p_int_idUsuario);
            int t_int_idEstado = Documento.f_int_estadoDocumento((string)p_str_codigoEstado, t_doc_ot.a_int_id_tipodocumento(), p_str_eid);
            if (t_int_idEstado == 0 || t_int_idEstado == t_doc_ot.a_int_id_estadoTipoDocumento)
            {
                return;
            }
            samcore.FabricaDocumentos.obtenerDocumentoServicio(p_int_idUsuario, p_str_eid, p_str_uid)
                .f_str_cambiarEstadoDocumento(ref t_doc_ot, t_int_idEstado, DateTime.Now, true, string.Empty, true);
        }
    }

    /// <summary>Codes of the states of documents (doc_estadoTipoDocumento.estadoTipoDocumento_codigo) the code names.</summary>
    public enum enu_estadoDocumentoCodigo
    {
        /// <summary>In progress: a technical report was made on the order.</summary>
        CUR
    }

    /// <summary>Programming of technicians' time on orders.</summary>
    public static class Programacion
    {
        /// <summary>
        /// Programs a new visit to the order (a report left unfinished asks for it): the user, from
        /// p_dat_inicio for p_dbl_duracion hours; empty text or the fault.
        /// </summary>
        public static string f_dtt_generarProgramacion(DateTime p_dat_inicio, double p_dbl_duracion, int p_int_idOT, int p_int_idUsuario, int p_int_idSesionMaquina, int p_int_idReporte, string p_str_uid)
        {
            if (p_dbl_duracion <= 0)
            {
                return "La duración debe ser mayor que cero";
            }
            doc_documento_ot t_obj_ot = new doc_documento_ot(p_int_idOT, p_int_idUsuario);
            if (t_obj_ot.a_int_id == 0)
            {
                return "No existe la orden " + p_int_idOT;
            }
            ort_programacion t_obj_programacion = new ort_programacion(p_int_idUsuario)
            {
                a_str_programacion = "rep|" + p_int_idReporte,
                a_dat_desde_fh = p_dat_inicio,
                a_dbl_duracion = p_dbl_duracion,
                a_int_id_documento_ot = p_int_idOT,
                a_int_id_tipoProgramacion = (int)enu_tipoProgramacion.OT,
                a_int_id_usuario = p_int_idUsuario,
                a_int_id_sesionMaquina = p_int_idSesionMaquina
            };
            return t_obj_programacion.f_strInsertar(p_str_uid, t_obj_ot.f_str_getEid(), null);
        }
    }
}
