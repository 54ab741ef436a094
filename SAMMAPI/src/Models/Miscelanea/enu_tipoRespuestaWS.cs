/*
 * Web-service result codes that reuse HTTP-style numbers: 200 and 201 on success, 400 to 404 on
 * failure.
 */
namespace Models.Miscelanea
{
    public enum enu_tipoRespuestaWS
    {
        exitoso = 200,
        info = 201,
        estructuraJSON = 400,
        datosJSON = 401,
        aplicacion = 402,
        datoExistente = 403,
        datoNoExistente = 404
    }
}
