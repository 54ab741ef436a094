using System.Data;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Catalogues the technicians' app reads for the technical report, for one ente and user.
    /// </summary>
    public interface ICatalogoReporteTecnico
    {
        DataTable f_dtt_obtenerBodegas();
        DataTable f_dtt_obtenerCentrosCosto();
        DataTable f_dtt_obtenerTiposDocumento();
        DataTable f_dtt_obtenerTextosDefecto();
        JArray f_jar_obtenerRepuestos();
        DataTable f_dtt_obtenerActividadesXid(int p_int_idOT, int p_int_idProgramacion);
    }
}
