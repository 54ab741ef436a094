/*
 * Serves signature endpoints under api/fir, behind Authorize and a basic-auth filter, with a
 * bearer filter added on the GET. firmarReporte hands the raw body to the signing service. If the
 * reply has the form "ok|<id>", it returns that numeric id. obtener/idFirma returns a stored
 * signature file, or a 404 envelope when none is found. Each endpoint registers a request with the
 * usage service before working and marks its outcome afterwards.
 */
using System;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SAMMAPI.Models.ReportService;
using samcore;
using samcore.Modelos.Utilitario;

namespace Controllers.Utilitario
{
    #region Controlador Firmas
    /// <summary>
    /// Controlador del api
    /// </summary>
    [Authorize]
    [BasicAuthFilter]
    [RoutePrefix("api/fir")]
    public class FirmaController : ApiController
    {
        #region "Declaración variables"
        private readonly IMiscelaneaWS a_miscelanea = null;
        /// <summary>
        /// Signature service built by the factory from the user's eid and id fields.
        /// </summary>
        private readonly IFirmas a_firmas;
        private readonly IUtilizacionServicios a_utilizacion;
        private readonly Usuario a_usuario;

        #endregion

        #region "Constructor y destructores"
        /// <summary>
        /// The user must be created before the signature service, whose factory reads its m_str_eid
        /// and m_int_idUsuario fields.
        /// </summary>
        public FirmaController()
        {
            a_usuario = new Usuario();
            a_miscelanea = new MiscelaneaWS();
            a_firmas = FabricaFirmas.f_obj_obtenerFirma(a_usuario.m_str_eid, a_usuario.m_int_idUsuario);
            a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
        }
        #endregion
        #region "Métodos públicos"
        /// <summary>
        /// The success reply always carries the message "ok|". The id is 0 unless the service reply
        /// starts with "ok|".
        /// </summary>
        [HttpPost]
        [Route("firmarReporte")]
        public async Task<IHttpActionResult> f_firmarReporteAsync()
        {
            int idFirma = 0;
            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            string respuestaStatus; string content = await Request.Content.ReadAsStringAsync();
            // Only IP and URL are recorded. The body is read but registered with empty content, so
            // the signing payload is not stored in the log.
            int idPeticion = a_utilizacion.f_int_registrarPeticion(p_int_idUsuario: a_usuario.m_int_idUsuario, p_str_ip: "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", p_str_modulo: "firma", p_str_nombre: "f_firmarReporteAsync", p_str_contenido: string.Empty);

            try
            {
                respuestaStatus = a_firmas.f_str_firmarReporteTecnico(content);
                // The request is marked successful before the id is parsed. If int.Parse then
                // throws, the catch marks the same request again as failed.
                a_utilizacion.s_marcarRespuestaPeticion(
                        IdDetallePeticion: idPeticion,
                        Estado: true,
                        Respuesta: $"{respuesta.exitoso}|"
                );

                //nuevo Retorno de Id de Firma
                if (respuestaStatus.StartsWith("ok|"))
                {
                    // Drops the three-character "ok|" prefix and parses the rest. For example,
                    // "ok|57" becomes "57" and then 57, while "ok|" alone throws.
                    idFirma = int.Parse(respuestaStatus.Remove(0, 3));
                }

                return Ok(a_miscelanea.f_job_armarRespuesta(null, "ok|", idFirma));
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, respuesta.fallido.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
                // Errors are also returned with HTTP 200. The failure shows only in the JSON built
                // from the exception message.
                return Ok(a_miscelanea.f_job_armarRespuesta(respuesta: null, mensaje: ex.Message));
            }
        }

        [HttpGet]
        [BearerAuthFilter]
        [Route("obtener/idFirma/{p_int_idFirma}")]
        public HttpResponseMessage f_obtenerFirmaXId(int p_int_idFirma)
        {
            // The response starts at 200 and is changed only on the not-found and error paths.
            var response = new HttpResponseMessage(HttpStatusCode.OK);

            var url = HttpContext.Current.Request.Url.AbsoluteUri;
            int idPeticion = a_utilizacion.f_int_registrarPeticion(p_int_idUsuario: a_usuario.m_int_idUsuario, p_str_ip: "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + url + "]", p_str_modulo: "firma", p_str_nombre: "f_obtenerFirmaXId", p_str_contenido: string.Empty);

            try
            {
                ArchivoModel firma = a_firmas.f_obj_obtenerFirmaXId(p_int_idFirma);

                StringBuilder string_respuesta = new StringBuilder();
                if (firma != null)
                {
                    // Hands the response by ref along with the file bytes and name, so the file
                    // becomes the reply content.
                    MiscelaneaWS.f_cargarArchivoResponse(ref response, firma.Contenido, firma.Nombre);
                    // The bytes are cleared so that the JSON built next, which is used only for
                    // the log record, holds the file metadata without the content.
                    firma.Contenido = null;

                    string_respuesta.Append(JObject.FromObject(firma).ToString());
                }
                else
                {
                    // When no file exists, the 404 envelope serves both as the response body and
                    // as the logged text.
                    string_respuesta.Append(JObject.FromObject(new ReportServiceBaseReponse
                    {
                        Status = HttpStatusCode.NotFound.ToString(),
                        StatusCode = (int)HttpStatusCode.NotFound
                    }).ToString());

                    response.StatusCode = HttpStatusCode.NotFound;
                    response.Content = new StringContent($"{string_respuesta.ToString()}", Encoding.UTF8, "application/json");
                }

                // Marked successful in both the found and the not-found cases. Only exceptions are
                // logged as failures.
                a_utilizacion.s_marcarRespuestaPeticion(
                    IdDetallePeticion: idPeticion,
                    Estado: true,
                    Respuesta: $"{respuesta.exitoso}|{string_respuesta.ToString()}");
            }
            catch (Exception ex)
            {

                // The failure record keeps the message and stack trace, while the client gets only
                // the message in a 500 envelope.
                a_utilizacion.s_marcarRespuestaPeticion(idPeticion, false, $"{respuesta.fallido}|{ex.Message}|{ex.StackTrace}");

                response.StatusCode = HttpStatusCode.InternalServerError;
                response.Content = new StringContent(JObject.FromObject(new ReportServiceBaseReponse
                {
                    StatusCode = (int)HttpStatusCode.InternalServerError,
                    Status = HttpStatusCode.InternalServerError.ToString(),
                    Message = ex.Message
                }).ToString(), Encoding.UTF8, "application/json");

            }

            return response;
        }
        #endregion
    }
    #endregion
}
