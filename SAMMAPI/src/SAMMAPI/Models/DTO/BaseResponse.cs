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

    /// <summary>A successful envelope that also carries the data of the reply.</summary>
    public class BaseResponse<T> : BaseResponse
    {
        public T datos { get; set; }

        public BaseResponse(T p_obj_datos)
        {
            respuesta = enu_tipoRespuestaWS.exitoso;
            datos = p_obj_datos;
        }
    }
}
