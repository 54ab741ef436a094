/*
 * Declares two request-text operations and one parameterless query, all returning text.
 */
namespace Controllers.Maestros
{
    internal interface Isucursal
    {
        string f_str_agregarSucursal(string p_str_request);
        string f_str_actualizarSucursal(string p_str_request);
        string f_str_obtenerSucursales();
    }
}
