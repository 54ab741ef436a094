using System.Collections.Generic;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Servicio.Examples
{
    /// <summary>Swagger sample of a start checklist with a text answer and a chosen option.</summary>
    public class RegistrarChecklistInicioExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new RegistrarChecklistInicioDTO
            {
                id_lista = 1,
                checkList = new List<RespuestaChecklistInicioDTO>
                {
                    new RespuestaChecklistInicioDTO { id = 10, texto = "Sin novedad" },
                    new RespuestaChecklistInicioDTO { id = 11, seleccionados = new List<int> { 3 } }
                }
            };
        }
    }
}
