/*
 * Request input: the document id and the message to classify.
 */
using System.Web;

namespace SAMMAPI.Models.DTO.AI
{
    public class SolicitudClasificacionCasoDTO
    {
        public int IdDocumento { get; set; }
        public string Mensaje { get; set; }
    }
}
