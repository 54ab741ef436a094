/*
 * Declares a single check that takes one text value and answers with text.
 */
namespace Controllers.Actualizaciones
{
    public interface IActualizacion
    {
        string f_str_validarVersion(string p_str_licencia_version);
    }
}
