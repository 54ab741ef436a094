/*
 * Declares one parameterless query that returns its result as text.
 */
namespace Controllers.Servicio
{
    internal interface IGasto
    {
        string f_str_obtenerCatalogoGasto();
    }
}
