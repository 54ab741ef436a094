/*
 * Declares one parameterless query that returns its result as text.
 */
namespace Controllers.Maestros
{
    internal interface IFamilia
    {
        string f_str_obtenerFamilias();
    }
}
