/*
 * Declares one operation that takes request text and returns text.
 */
namespace Controllers.Geolocalizacion
{
    internal interface IGeolocalizacion
    {
        string f_str_crearUbicacionUsuario(string p_str_request);
    }
}
