using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Servicio
{
    /// <summary>The technician's start checklist: the list answered and one answer per attribute.</summary>
    public class RegistrarChecklistInicioDTO
    {
        public int id_lista { get; set; }
        public List<RespuestaChecklistInicioDTO> checkList { get; set; }
    }

    public class RespuestaChecklistInicioDTO
    {
        public int id { get; set; }
        public string texto { get; set; }
        public List<int> seleccionados { get; set; }
    }
}
