/*
 * Supplies the Swashbuckle sample for an event submission: an EventoRequestDTO whose dis_evento
 * list holds the single event from EventoExampleBuilder.Crear.
 */
using Swashbuckle.Examples;
using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Equipo.Examples
{
    public class EventoRequestExample : IExamplesProvider
    {
        public object GetExamples()
        {
            return new EventoRequestDTO()
            {
                dis_evento = new List<EventoDTO>
                {
                    EventoExampleBuilder.Crear()
                }
            };
        }
    }
}
