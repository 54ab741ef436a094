/*
 * Supplies Swagger example payloads for the shared BaseResponse type: a two-item success list, a
 * single success, a one-item success list and a not-found result. All of them are built by one
 * static helper, so the enum value and its string code always match.
 */
using Swashbuckle.Examples;
using System.Collections.Generic;
using System.Web.Http;

namespace SAMMAPI.Models.DTO.Base.Examples
{

    /// <summary>
    /// Ejemplo para mostrar el BaseResponseListSt.
    /// </summary>
    public class OkBaseListResponseExample : IExamplesProvider
    {
        public object GetExamples()
        {
            // Distinct ids 1001 and 1002 show that each list entry reports on its own item.
            return new List<BaseResponse>
            {
                BaseResponseExampleBuilder.Ok(1001),
                BaseResponseExampleBuilder.Ok(1002)
            };
        }
    }

    public static class BaseResponseExampleBuilder
    {
        /// <summary>
        /// codigo is the enum's name, so respuesta and codigo cannot disagree; a null description
        /// falls back to the generic success text, and id defaults to 1000.
        /// </summary>
        public static BaseResponse Ok(int id = 1000, string descripcion = null)
        {
            return new BaseResponse
            {
                respuesta = global::Models.Miscelanea.enu_tipoRespuestaWS.exitoso,
                codigo = global::Models.Miscelanea.enu_tipoRespuestaWS.exitoso.ToString(),
                descripcion = descripcion ?? "Devuelve el objeto en formato JSON con información correspondiente.",
                id = id
            };
        }

        /// <summary>
        /// Same shape as Ok but with datoNoExistente, so a not-found example differs only in status
        /// and default text.
        /// </summary>
        public static BaseResponse NotFound(int id = 1000, string descripcion = null)
        {
            return new BaseResponse
            {
                respuesta = global::Models.Miscelanea.enu_tipoRespuestaWS.datoNoExistente,
                codigo = global::Models.Miscelanea.enu_tipoRespuestaWS.datoNoExistente.ToString(),
                descripcion = descripcion ?? "No se ha encontrado la ruta solicitada.",
                id = id
            };
        }
    }

    /// <summary>
    /// Ejemplo para mostrar el BaseResponseSt.
    /// </summary>
    public class OkBaseResponseExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return BaseResponseExampleBuilder.Ok();
        }
    }

    /// <summary>
    /// Ejemplo para mostrar el BaseResponseListSt.
    /// </summary>
    public class OkBaseResponseListExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new List<BaseResponse>
            {
                BaseResponseExampleBuilder.Ok()
            };

        }
    }

    public class NotFoundBaseExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return BaseResponseExampleBuilder.NotFound();
        }
    }


}
