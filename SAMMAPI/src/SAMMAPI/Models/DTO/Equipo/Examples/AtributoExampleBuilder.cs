/*
 * Builds sample AtributoEquipoDTO instances for the API documentation. CrearTexto and
 * CrearNumerico each return a new attribute with fixed values, and CrearListaBasica combines them
 * in that order for AtributoListExample. Every call creates fresh objects, so a caller can modify
 * a result without affecting later calls.
 */
using SAMMAPI.Models.DTO.Equipo;
using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Equipo.Examples
{
    public static class AtributoExampleBuilder
    {
        public static AtributoEquipoDTO CrearTexto()
        {
            // orden is 1 here and 2 in CrearNumerico, matching their positions in
            // CrearListaBasica. vrDefecto stays null here, while the numeric sample sets it to the
            // string "1"; both share id_lista 21 and seccion.
            return new AtributoEquipoDTO
            {
                id = 485,
                item = "Atributo tipo texto",
                seccion = "Seccion General",
                tipo = 1,
                IDsOpciones = "",
                textosOpciones = "",
                esVariable = false,
                orden = 1,
                rango = "NI",
                obligatorio = false,
                id_lista = 21,
                esDependiente = false,
                vrDefecto = null,
            };
        }

        public static AtributoEquipoDTO CrearNumerico()
        {
            return new AtributoEquipoDTO
            {
                id = 486,
                item = "Atributo numerico",
                seccion = "Seccion General",
                tipo = 2,
                IDsOpciones = "",
                textosOpciones = "",
                esVariable = false,
                orden = 2,
                rango = "NI",
                obligatorio = false,
                id_lista = 21,
                esDependiente = false,
                vrDefecto = "1",
            };
        }

        public static List<AtributoEquipoDTO> CrearListaBasica()
        {
            return new List<AtributoEquipoDTO>
            {
                CrearTexto(),
                CrearNumerico()
            };
        }
    }
}
