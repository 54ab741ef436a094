/*
 * Declares operations that take request text and return text. The exception is
 * f_proyectarVisitasPeriodicas, which is asynchronous, takes a list of
 * ProyectarVisitasPeriodicasRequest and yields a JObject.
 */
using Newtonsoft.Json.Linq;
using System.Threading.Tasks;
using System.Collections.Generic;
using SAMMAPI.Models.Request;

namespace Controllers.Mantenimiento
{
    public interface IContrato
    {
        string f_str_crearOTVista(string request);
        string f_str_agruparOTsXSol(string request);
        string f_str_postCrearOtCronograma(string request);
        string f_str_cambiarEstadoDocumentoAPI(string request);
        Task<JObject> f_proyectarVisitasPeriodicas(List<ProyectarVisitasPeriodicasRequest> proyectarVisitasPeriodicasRequests);
        string f_str_guardarContrato(string request);
    }
}
