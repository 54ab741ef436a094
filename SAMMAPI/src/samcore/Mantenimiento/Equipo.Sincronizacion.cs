using System;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore.Mantenimiento
{
    /// <summary>
    /// Equipment written from the JSON records of an outside system (Clientes.Sincronizacion.Siesa):
    /// adding makes a new equipment from the record; updating finds it by equipo_serial, loads it
    /// and writes the keys the record carries over it.
    /// </summary>
    public partial interface IEquipo
    {
        string f_str_agregarEquipo(JObject p_job_equipo, ref equ_equipo p_obj_equipo);
        string f_str_actualizarEquipo(JObject p_job_equipo, ref equ_equipo p_obj_equipo);
    }

    public static partial class FabricaEquipo
    {
        public static IEquipo f_str_CrearEquipo(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new Equipo(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }

    public partial class Equipo
    {
        private readonly string m_str_uid;

        public Equipo(int p_int_idUsuario, string p_str_eid, string p_str_uid) : this(p_int_idUsuario, p_str_eid)
        {
            m_str_uid = p_str_uid;
        }

        public string f_str_agregarEquipo(JObject p_job_equipo, ref equ_equipo p_obj_equipo)
        {
            p_obj_equipo = new equ_equipo(m_int_idUsuario);
            try
            {
                MapeoJson.s_asignarCampos(p_job_equipo, p_obj_equipo);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            return p_obj_equipo.f_strInsertar(m_str_uid, m_str_eid);
        }

        /// <summary>An equipment that is not there (no equipo_serial match) is reported, not written.</summary>
        public string f_str_actualizarEquipo(JObject p_job_equipo, ref equ_equipo p_obj_equipo)
        {
            string t_str_serial = p_job_equipo.GetValue("equipo_serial", StringComparison.OrdinalIgnoreCase)?.ToString() ?? "";
            int t_int_id = new ConsultaBD().f_int_buscarValor("equipo_serial", t_str_serial, "equ_equipo");
            p_obj_equipo = t_int_id == 0 ? new equ_equipo(m_int_idUsuario) : new equ_equipo(t_int_id, m_int_idUsuario);
            if (t_int_id == 0)
                return "noexist|No existe el serial " + t_str_serial;
            try
            {
                MapeoJson.s_asignarCampos(p_job_equipo, p_obj_equipo);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            return p_obj_equipo.f_strActualizar();
        }
    }
}
