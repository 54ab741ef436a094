/*
 * Builds the IReportService for one caller: a ReportService holding the user, eid, uid,
 * Authorization token, site folder and report server address.
 */
namespace samcore.ReportService
{
    public static class FabricaReportService
    {
        public static IReportService obtenerDatosReportService(int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_token, string p_str_ubicacionSitioPrincipal, string p_str_urlReportService)
        {
            return new ReportService(p_int_idUsuario, p_str_eid, p_str_uid, p_str_token, p_str_ubicacionSitioPrincipal, p_str_urlReportService);
        }
    }
}
