/*
 * Declares two pairs of agregar/actualizar operations, each taking the request body as text and
 * returning text.
 */
namespace Controllers.Maestros
{
    internal interface Iter
    {
        //TERCERO
        string f_str_agregarTerceros(string p_str_request);
        string f_str_actualizarTerceros(string p_str_request);
        //LISTA DE PRECIOS
        string f_str_agregarListaPrecio(string p_str_request);
        string f_str_actualizarListaPrecio(string p_str_request);
    }
}
