/*
 * Carries equipment events. EventoRequestDTO wraps a list of EventoDTO under dis_evento, and each
 * event is tied to one equipment by id_equipo.
 */
using System;
using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Equipo
{
    public class EventoDTO
    {
        public string notas { get; set; }
        public int id_motivoEvento { get; set; }
        public int id_estadoEvento { get; set; }
        public string evento { get; set; }
        public string evento_codigo { get; set; }
        public int id_equipo { get; set; }
        public DateTime Inicio { get; set; }
        public DateTime Fin { get; set; }
        /// <summary>
        /// A long, because readings like the sample's exceed the int maximum of 2,147,483,647.
        /// </summary>
        public long horometro { get; set; }
    }

    public class EventoRequestDTO
    {
        public List<EventoDTO> dis_evento { get; set; }
    }
}
