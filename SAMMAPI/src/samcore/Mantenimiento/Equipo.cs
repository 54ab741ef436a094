/*
 * Read side of equipment for one user and ente. Each reader hands straight through to a static
 * equ_equipo query, so the constructor's fields are not read here; they serve the writes in the
 * other half of this partial class.
 */
using System.Data;
using capadatos.samm_datos;

namespace samcore.Mantenimiento
{
    /// <summary>The equipment readers of capadatos.samm_datos.equ_equipo for one user and ente.</summary>
    public partial class Equipo : IEquipo
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;

        public Equipo(int p_int_idUsuario, string p_str_eid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
        }

        public DataTable f_dtt_ConsultarInfoBasicaEquipo(int p_int_idEquipo)
        {
            return equ_equipo.f_dtt_infoBasicaEquipo(p_int_idEquipo);
        }

        public DataTable f_dtt_datosComponentesEquipo(int p_int_idEquipo)
        {
            return equ_equipo.f_dtt_datosComponentesEquipo(p_int_idEquipo);
        }

        public DataTable f_dtt_planesMttoEquipo(int p_int_idEquipo)
        {
            return equ_equipo.f_dtt_planesMttoEquipo(p_int_idEquipo);
        }

        public DataTable f_dtt_serviciosEquipo(int p_int_idEquipo)
        {
            return equ_equipo.f_dtt_serviciosEquipo(p_int_idEquipo);
        }

        /// <summary>
        /// Like the readers, this passes straight through to equ_equipo and returns whatever table
        /// it gives back.
        /// </summary>
        public DataTable f_dtt_InactivarEquipo(int p_int_idEquipo)
        {
            return equ_equipo.f_dtt_inactivarEquipo(p_int_idEquipo);
        }

        /// <summary>
        /// The ente comes from the p_str_eid parameter, not from m_str_eid.
        /// </summary>
        public DataTable f_dta_ConsultarEquipo(string p_str_filtro, string p_str_orden, string p_str_campos, string p_str_eid)
        {
            return equ_equipo.f_dttequ_equipos(p_str_filtro, p_str_orden, p_str_campos, p_str_eid);
        }
    }
}
