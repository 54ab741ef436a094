/*
 * Carries one case classification: priority, reasoning, assignee id and user name, and guidance
 * text.
 */
using System.Web;

namespace SAMMAPI.Models.DTO.AI
{
    public class AnalisisClasificacionCasoDTO
    {
        public string Prioridad { get; set; }
        public string Razonamiento { get; set; }
        public int IdAsignado { get; set; }
        public string UsuarioAsignado { get; set; }
        public string Orientacion { get; set; }
    }
}
