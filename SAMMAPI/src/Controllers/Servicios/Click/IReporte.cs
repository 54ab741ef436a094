/*
 * Declares settable user id, eid and uid properties and one f_str_reportar call that returns text
 * and passes a code out. The enum beside it numbers six states from 0 to 5.
 */
namespace Controllers.Servicios.Click
{
    internal interface IReporte
    {
        // PROPIEDADES
        int m_int_idUsuario { get; set; }
        string m_str_eid { get; set; }
        string m_str_uid { get; set; }

        string f_str_reportar(string p_str_request, out string p_str_codigo);
    }

    public enum enu_estadosSharepointCLARO
    {
        FINALIZADO_NO_APROBADO = 0,
        PENDIENTE_POR_APROBAR_COTIZACION_CLARO = 1,
        APROBACION_COTIZACION_CLARO = 2,
        COTIZACION_NO_APROBADA = 3,
        EN_EJECUCION = 4,
        FINALIZADO_EJECUTADO = 5,
    }
}
