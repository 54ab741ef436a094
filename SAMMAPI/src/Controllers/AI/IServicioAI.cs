/*
 * Declares one asynchronous call mapping a request DTO to a response DTO.
 */
using System.Threading.Tasks;
using SAMMAPI.Models.DTO.AI;

namespace Controllers.AI
{
    public interface IServicioAI
    {
        Task<RespuestaClasificacionCasoDTO> f_tsk_clasificarCaso(SolicitudClasificacionCasoDTO p_obj_solicitud);
    }
}
