/*
 * Describes one configurable equipment attribute. AtributoEquipoDTO holds its settings plus an
 * opciones list of OpcionAtributoDTO for the selectable values, and AtributoExampleBuilder fills
 * these fields for the documented sample.
 */
using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Equipo
{
    public class AtributoEquipoDTO
    {
        public int id { get; set; }
        public string item { get; set; }
        public string seccion { get; set; }
        public int tipo { get; set; }
        public string IDsOpciones { get; set; }
        public string textosOpciones { get; set; }
        public bool esVariable { get; set; }
        public int orden { get; set; }
        public string rango { get; set; }
        public bool obligatorio { get; set; }
        public int id_lista { get; set; }
        public bool esDependiente { get; set; }
        public string vrDefecto { get; set; }
        public string lista { get; set; }
        /// <summary>
        /// AtributoExampleBuilder leaves this list and lista null, and sets IDsOpciones and
        /// textosOpciones to empty strings.
        /// </summary>
        public List<OpcionAtributoDTO> opciones { get; set; }
    }

    public class OpcionAtributoDTO
    {
        public int id { get; set; }
        public string opcion { get; set; }
        public string atributoDependiente { get; set; }
    }
}
