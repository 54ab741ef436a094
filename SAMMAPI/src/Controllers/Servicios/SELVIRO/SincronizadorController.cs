/*
 * Exposes the synchronization endpoints under api/syn, each wrapping one call on an ISincronizador
 * with request logging. The constructor creates the session user, captures the request URL and
 * builds the Sincronizador from the user's id, eid and uid, so every action runs as that user.
 * Each action logs the request first, then calls the synchronizer. It then marks the logged
 * request with either the result or the exception message and stack trace, along with any file
 * name the synchronizer reported. Failures come back as a response built from the exception
 * message, not as an HTTP error status.
 */
using System;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using capadatos.samm_datos;
using Controllers.Clientes.Sincronizacion;
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json.Linq;
using samcore;

namespace Controllers.Servicios.SELVIRO
{
    /// <summary>
    /// Controlador para la sincronizacion de los datos del cliente
    /// </summary>
    [Authorize]
    [BasicAuthFilter]
    [RoutePrefix("api/syn")]
    public class SincronizadorController : ApiController
    {
        #region Variables
        /// <summary>
        /// Dependencia para la sincronizacion de datos
        /// </summary>
        private readonly Controllers.Clientes.Sincronizacion.ISincronizador a_sincronizador;

        /// <summary>
        /// Utilizacion de servicios
        /// </summary>
        private readonly samcore.IUtilizacionServicios a_utilizacion;

        /// <summary>
        /// Usuario de sesion
        /// </summary>
        private readonly Controllers.Seguridad.Usuario a_usuario;

        /// <summary>
        /// Url de la solicitud
        /// </summary>
        private readonly string a_str_url;
        #endregion

        #region Constructor
        /// <summary>
        /// Constructor del controlador SincronizadorController
        /// </summary>
        public SincronizadorController()
        {
            a_usuario = new Usuario();
            // HttpContext.Current is read in the constructor, so the controller can only be
            // created while a request is being handled.
            a_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            a_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            // A new controller instance is created for each request, so this synchronizer is bound
            // to that request's user identifiers.
            a_sincronizador = new Sincronizador(this.a_usuario.m_int_idUsuario, this.a_usuario.m_str_eid, this.a_usuario.m_str_uid);
        }
        #endregion

        #region Metodos
        /// <summary>
        /// Endpoint que cambia el estado de sincronizacion
        /// </summary>
        [HttpPost]
        [Route("estado")]
        public async Task<JArray> f_job_cambiarEstado()
        {
            var str_pet = await Request.Content.ReadAsStringAsync();
            // The request is logged before the work starts, so a failure can still be recorded
            // against pet_id.
            int pet_id = a_utilizacion.f_int_registrarPeticion(this.a_usuario.m_int_idUsuario
                , $"[{MiscelaneaWS.f_str_getUserIP()} [{this.a_str_url}]"
                , "syn", "f_job_cambiarEstado", str_pet);
            string str_resp;
            try
            {
                string str_nameFile;
                // str_nameFile is an out value declared inside the try block. The catch path
                // cannot see it and logs an empty file name instead.
                str_resp = a_sincronizador.f_str_cambiarEstado(str_pet, out str_nameFile);
                a_utilizacion.s_marcarRespuestaPeticion(pet_id, true, $"{respuesta.JOB_OK}|{str_resp}", false, str_nameFile);
            }
            catch (Exception ex)
            {
                str_resp = MiscelaneaWS.f_jar_armarRespuestaError(ex.Message).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(pet_id, false, $"{respuesta.JOB_ERROR}|{ex.Message}|{ex.StackTrace}", false, string.Empty);
            }
            // The response string is parsed into an array on both paths and returned with a normal
            // status.
            return JArray.Parse(str_resp);
        }

        /// <summary>
        /// Endpoint que sincroniza los datos del cliente
        /// </summary>
        [HttpPost]
        [Route("sincronizar")]
        public async Task<IHttpActionResult> f_jar_sincronizar()
        {
            var str_pet = await Request.Content.ReadAsStringAsync();
            int pet_id = a_utilizacion.f_int_registrarPeticion(this.a_usuario.m_int_idUsuario
                , $"[{MiscelaneaWS.f_str_getUserIP()} [{this.a_str_url}]"
                , "syn", "f_jar_sincronizar", str_pet);
            // The file name is declared before the try and passed by ref. A name assigned before
            // an exception is therefore still logged in the catch.
            string str_nameFile = string.Empty;
            string str_resp;
            try
            {
                str_resp = a_sincronizador.f_str_sincronizar(str_pet, ref str_nameFile);
                a_utilizacion.s_marcarRespuestaPeticion(pet_id, true, $"{respuesta.JOB_OK}|{str_resp}", false, str_nameFile);
            }
            catch (Exception ex)
            {
                str_resp = MiscelaneaWS.f_jar_armarRespuestaError(ex.Message).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(pet_id, false, $"{respuesta.JOB_ERROR}|{ex.Message}|{ex.StackTrace}", false, str_nameFile);
            }
            // Ok wraps the array in a 200 response on both the success and the failure paths.
            return Ok(JArray.Parse(str_resp));
        }

        /// <summary>
        /// Endpoint que sincroniza los datos del cliente
        /// </summary>
        [HttpPost]
        [Route("sincronizar/{codigoPuntoIntegracion}")]
        public async Task<IHttpActionResult> f_jar_sincronizar(string codigoPuntoIntegracion)
        {
            var str_pet = await Request.Content.ReadAsStringAsync();
            int pet_id = a_utilizacion.f_int_registrarPeticion(this.a_usuario.m_int_idUsuario
                , $"[{MiscelaneaWS.f_str_getUserIP()} [{this.a_str_url}]"
                , "syn", "f_jar_sincronizar", str_pet);
            string str_nameFile = string.Empty;
            string str_resp;
            try
            {
                // This is the same flow as the route without a code, except that the integration
                // point code from the URL is passed as the first argument.
                str_resp = a_sincronizador.f_str_sincronizar(codigoPuntoIntegracion, str_pet, ref str_nameFile);
                a_utilizacion.s_marcarRespuestaPeticion(pet_id, true, $"{respuesta.JOB_OK}|{str_resp}", false, str_nameFile);
            }
            catch (Exception ex)
            {
                str_resp = MiscelaneaWS.f_jar_armarRespuestaError(ex.Message).ToString();
                a_utilizacion.s_marcarRespuestaPeticion(pet_id, false, $"{respuesta.JOB_ERROR}|{ex.Message}|{ex.StackTrace}", false, str_nameFile);
            }
            return Ok(JArray.Parse(str_resp));
        }

        /// <summary>
        /// Endpoint que sincroniza los documentos del cliente
        /// </summary>
        [HttpPost]
        [Route("sincronizarDocumentos")]
        public IHttpActionResult f_sincronizarDocumentos()
        {
            // This route reads no body, so the request is logged with an empty payload.
            int pet_id = a_utilizacion.f_int_registrarPeticion(this.a_usuario.m_int_idUsuario
                , $"[{MiscelaneaWS.f_str_getUserIP()} [{this.a_str_url}]"
                , "syn", "f_sincronizarDocumentos", string.Empty);
            JObject response;
            try
            {
                response = a_sincronizador.f_job_sincronizarDocumentos();
                a_utilizacion.s_marcarRespuestaPeticion(pet_id, true, $"{respuesta.JOB_OK}|{response}");
            }
            catch (Exception ex)
            {
                a_utilizacion.s_marcarRespuestaPeticion(pet_id, false, $"{respuesta.JOB_ERROR}|{ex.Message}|{ex.StackTrace}");
                // Unlike the other actions, this route returns a JObject rather than an array on
                // both paths, and the failure is logged before the error response is built.
                response = MiscelaneaWS.f_job_armarRespuestaError(ex.Message);
            }
            return Ok(response);
        }
        #endregion        
    }
}
