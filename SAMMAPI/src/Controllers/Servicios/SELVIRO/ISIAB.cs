/*
 * Declares two operations, each taking request text and returning text.
 */
namespace Controllers.Servicios.SELVIRO
{
    internal interface ISIAB
    {
        string f_str_crearCausas(string p_str_request);
        string f_str_crearServicios(string p_str_request);
    }
}
