/*
 * Pairs a response message with the nested classification analysis.
 */
using System.Web;

namespace SAMMAPI.Models.DTO.AI
{
    public class RespuestaClasificacionCasoDTO
    {
        public string Respuesta { get; set; }
        public AnalisisClasificacionCasoDTO Analisis { get; set; }
    }
}
