using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>The technicians' daily report (technical report). Partial: each area adds the members it calls.</summary>
    public partial interface IDiarioTecnico
    {
        /// <summary>Names of the report sections in the configured order (gen_config seccionesreporte).</summary>
        JToken f_str_seccionesReporte();
    }

    public static partial class FabricaDiarioTecnico
    {
        public static IDiarioTecnico f_obj_obtenerDiario(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new DiarioTecnico(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
