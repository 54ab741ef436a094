/*
 * Builds one sample EventoDTO with fixed values for EventoRequestExample; each call returns a new
 * instance.
 */
using System;

namespace SAMMAPI.Models.DTO.Equipo.Examples
{
    public static class EventoExampleBuilder
    {
        public static EventoDTO Crear()
        {
            // Inicio and Fin parse the same text, giving a zero-length event. DateTime.Parse reads
            // that text using the current culture's rules.
            return new EventoDTO
            {
                notas = "Registro desde app móvil Android 13",
                id_motivoEvento = 0,
                id_estadoEvento = 1,
                evento = "Registro de evento en equipo: [RENAULT][MACBOOK-AIR][MC-001][ss 1208], el 26/03/2026",
                evento_codigo = "EVT-2026-0001",
                id_equipo = 1208,
                Inicio = DateTime.Parse("2026-04-26 17:37:58"),
                Fin = DateTime.Parse("2026-04-26 17:37:58"),
                horometro = 1300000000004,
            };
        }
    }
}
