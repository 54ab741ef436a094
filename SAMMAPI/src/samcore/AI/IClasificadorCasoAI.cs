using System.Threading.Tasks;

namespace samcore.AI
{
    /// <summary>Triage of a case (a document and the message about it) by the AI service, with the prompt of a template.</summary>
    public interface IClasificadorCasoAI
    {
        Task<ResultadoClasificacionCaso> f_tsk_clasificarSolicitud(int p_int_idDocumento, string p_str_mensaje, string p_str_rutaPlantilla);
    }
}
