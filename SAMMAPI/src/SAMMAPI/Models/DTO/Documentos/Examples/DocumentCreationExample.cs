using System.Collections.Generic;
using Models.Miscelanea;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Documentos.Examples
{
    /// <summary>Swagger sample of the reply to a document creation: one envelope per document.</summary>
    public class DocumentCreationExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new List<BaseResponse>
            {
                new BaseResponse { respuesta = enu_tipoRespuestaWS.exitoso, codigo = "EXT-1001", descripcion = "SOL-15", id = 15 }
            };
        }
    }
}
