using Models.Miscelanea;

namespace SAMMAPI.Models.DTO
{
    /// <summary>The reply envelope of the API.</summary>
    public class BaseResponse
    {
        public enu_tipoRespuestaWS respuesta { get; set; }
        public string codigo { get; set; }
        public string descripcion { get; set; }
        public int id { get; set; }
    }
}
