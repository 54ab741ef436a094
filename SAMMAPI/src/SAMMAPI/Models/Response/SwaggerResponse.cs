/*
 * Spanish description texts for API responses, one for each status: 200, 400, 401, 403, 404 and
 * 500. Because they are const, their values are compiled into every caller, so changing one means
 * rebuilding those callers.
 */
namespace SAMMAPI.Models.Response
{
    public static class SwaggerResponse
    {
        public const string statusOk = "Devuelve el objeto en formato JSON con información correspondiente.";

        public const string statusBadRequest = "La solicitud no es válida.";

        public const string statusUnathorized = "Se ha denegado la autorización para la solicitud.";

        public const string statusForbidden = "Peticion de acceso denegada.";

        public const string statusNotFound = "No se ha encontrado la ruta solicitada.";

        public const string statusInternalServerError = "Ha ocurrido un error interno.";

    }
}
