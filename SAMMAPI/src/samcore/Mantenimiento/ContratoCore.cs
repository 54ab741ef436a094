/*
 * Contracts for one user. Create and update map a JSON record onto a cnt_contrato and prefix a
 * write failure with "error|". Projection inserts cnt_visitaFija rows every cadaNDias days between
 * two dates for each contract equipment, adding one log line per model. All of the work runs
 * synchronously, and the returned task is already complete.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;
using samcore.Modelos.Contratos;

namespace samcore
{
    internal class ContratoCore : IContrato
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public ContratoCore(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public string f_str_crearContrato(JObject p_job_contrato, ref cnt_contrato p_obj_contrato)
        {
            // The caller's object is replaced, so a new contract never carries over values from
            // what was passed in.
            p_obj_contrato = new cnt_contrato(m_int_idUsuario);
            try
            {
                MapeoJson.s_asignarCampos(p_job_contrato, p_obj_contrato);
            }
            catch (FormatException ex)
            {
                // Mapping errors already start with "schema|", so they are returned unchanged and
                // are not wrapped in "error|".
                return ex.Message;
            }
            string t_str_res = p_obj_contrato.f_strInsertar(m_str_uid, m_str_eid);
            return t_str_res == "" ? "" : "error|" + t_str_res;
        }

        public string f_str_actualizarContrato(JObject p_job_contrato, ref cnt_contrato p_obj_contrato)
        {
            try
            {
                // No lookup by key happens here: whatever contract p_obj_contrato already holds is
                // the one updated.
                MapeoJson.s_asignarCampos(p_job_contrato, p_obj_contrato);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            string t_str_res = p_obj_contrato.f_strActualizar();
            return t_str_res == "" ? "" : "error|" + t_str_res;
        }

        public Task<IEnumerable<string>> f_proyectarVisitasPeriodicas(List<ProyectarVisitaPeriodicaModelo> p_lst_modelos)
        {
            List<string> t_lst_log = new List<string>();
            // A null list is treated as empty, which gives an empty log.
            foreach (ProyectarVisitaPeriodicaModelo t_mod_visita in p_lst_modelos ?? new List<ProyectarVisitaPeriodicaModelo>())
            {
                cnt_contratoEquipo t_obj_contratoEquipo = new cnt_contratoEquipo(t_mod_visita.id_contratoEquipo, m_int_idUsuario);
                // An id of 0 after loading means no such contract equipment; that model is logged
                // and skipped.
                if (t_obj_contratoEquipo.a_int_id == 0)
                {
                    t_lst_log.Add("noexist|No existe el equipo del contrato " + t_mod_visita.id_contratoEquipo);
                    continue;
                }
                // Without this guard, AddDays(0) would never pass fechaFin and the loop would not
                // end, while a negative step would run backwards.
                if (t_mod_visita.cadaNDias <= 0)
                {
                    t_lst_log.Add("schema|cadaNDias debe ser mayor que cero: id_contratoEquipo = " + t_mod_visita.id_contratoEquipo);
                    continue;
                }
                int t_int_visitas = 0;
                string t_str_error = "";
                // Both ends are inclusive and compared by day. For example, from 1 March to 10
                // March every 3 days gives the 1st, 4th, 7th and 10th: four visits. The loop stops
                // at the first failed insert, and visits already inserted stay.
                for (DateTime t_dat_fecha = t_mod_visita.fechaInicio.Date; t_dat_fecha <= t_mod_visita.fechaFin.Date && t_str_error == ""; t_dat_fecha = t_dat_fecha.AddDays(t_mod_visita.cadaNDias))
                {
                    cnt_visitaFija t_obj_visita = new cnt_visitaFija(m_int_idUsuario);
                    t_obj_visita.a_str_visitaFija = t_mod_visita.visitaFija ?? "";
                    t_obj_visita.a_dat_fecha_ff = t_dat_fecha;
                    t_obj_visita.a_dat_fechaCreada_ff = DateTime.Now;
                    t_obj_visita.a_int_id_contratoEquipo = t_obj_contratoEquipo.a_int_id;
                    // Each visit is tied to the contract equipment and to the contract visit
                    // detail that the equipment row points to.
                    t_obj_visita.a_int_id_contratoDetalleVisita = t_obj_contratoEquipo.a_int_id_contratoDetalleVisita;
                    t_str_error = t_obj_visita.f_strInsertar(m_str_uid, m_str_eid);
                    if (t_str_error == "") t_int_visitas++;
                }
                // One line per model: "ok|count" when every insert worked, otherwise
                // "error|reason" with the count that was inserted before the failure.
                t_lst_log.Add(t_str_error == ""
                    ? "ok|" + t_int_visitas + " visitas proyectadas: id_contratoEquipo = " + t_obj_contratoEquipo.a_int_id
                    : "error|" + t_str_error + ": id_contratoEquipo = " + t_obj_contratoEquipo.a_int_id + " (" + t_int_visitas + " visitas proyectadas)");
            }
            return Task.FromResult<IEnumerable<string>>(t_lst_log);
        }
    }
}
