using System.Data;
using System.Linq;
using capadatos.samm_datos;

namespace samcore
{
    /// <summary>The technician's services in the app: the tray of scheduled visits and the checklist of a work order.</summary>
    public partial interface IServicios
    {
        /// <summary>The caller's open visits (mob_serviciosCliente); only the visit <paramref name="p_int_idProgramacion"/> when it is not 0.</summary>
        DataTable bandejaServicios(int p_int_idProgramacion);

        /// <summary>The checklist items of the work order (mob_plantillaListaChequeo_ot).</summary>
        DataTable listaChequeo(int p_int_idOT);
    }

    public static partial class FServicios
    {
        public static IServicios getServicios(string p_str_eid, string p_str_uid, int p_int_idUsuario)
        {
            return new Servicios(p_str_eid, p_str_uid, p_int_idUsuario);
        }
    }

    internal partial class Servicios : IServicios
    {
        private readonly string m_str_eid;
        private readonly string m_str_uid;
        private readonly int m_int_idUsuario;

        public Servicios(string p_str_eid, string p_str_uid, int p_int_idUsuario)
        {
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            m_int_idUsuario = p_int_idUsuario;
        }

        public DataTable bandejaServicios(int p_int_idProgramacion)
        {
            DataTable t_dtt_servicios = ort_reporteTecnico.f_dtt_serviciosCliente(m_int_idUsuario, m_str_eid);
            if (p_int_idProgramacion == 0) return t_dtt_servicios;
            DataTable t_dtt_visita = t_dtt_servicios.Clone();
            foreach (DataRow t_dtr_fila in t_dtt_servicios.Rows.Cast<DataRow>().Where(r => System.Convert.ToInt32(r["id_programacion"]) == p_int_idProgramacion))
            {
                t_dtt_visita.ImportRow(t_dtr_fila);
            }
            return t_dtt_visita;
        }

        public DataTable listaChequeo(int p_int_idOT)
        {
            return cat_pruebaCheckList.f_dtt_itemsListaAllenar_ot(p_int_idOT);
        }
    }
}
