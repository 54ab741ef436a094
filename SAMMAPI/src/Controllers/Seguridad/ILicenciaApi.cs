/*
 * Internal contract with one method that turns an ActivarLicenciaRequest into a JObject.
 */
namespace Controllers.Seguridad
{
    using SAMMAPI.Models.Request;
    using Newtonsoft.Json.Linq;

    internal interface ILicenciaApi
    {
        JObject f_job_activarLicencia(ActivarLicenciaRequest request);
    }
}
