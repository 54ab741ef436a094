using System.Data;

namespace samcore.Mantenimiento
{
    /// <summary>Readers of one piece of equipment for the integrations (basic data, components, plans, services).</summary>
    public partial interface IEquipo
    {
        DataTable f_dtt_ConsultarInfoBasicaEquipo(int p_int_idEquipo);
        DataTable f_dtt_datosComponentesEquipo(int p_int_idEquipo);
        DataTable f_dtt_planesMttoEquipo(int p_int_idEquipo);
        DataTable f_dtt_serviciosEquipo(int p_int_idEquipo);
        DataTable f_dtt_InactivarEquipo(int p_int_idEquipo);
        DataTable f_dta_ConsultarEquipo(string p_str_filtro, string p_str_orden, string p_str_campos, string p_str_eid);
    }
}
