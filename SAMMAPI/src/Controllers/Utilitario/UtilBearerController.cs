/*
 * Serves utility endpoints under api/util. POST adjunto hands the raw body to a new Utilitario and
 * returns its reply parsed as a JSON array, or a one-element array holding an error object. GET
 * def/{app} returns definitions for an application. For the "col" application the object reply is
 * wrapped in an array, and each reply is returned as an array or an object depending on its text.
 * Only adjunto registers requests explicitly, while def uses the LogRequest attribute.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json.Linq;
using SAMMAPI.ActionFilters;
using samcore;
using System;
using System.IO.Compression;
using System.Net;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using Swashbuckle.Swagger.Annotations;
using Newtonsoft.Json;
using SAMMAPI.Models.DTO;
using Swashbuckle.Examples;

namespace Controllers.Utilitario
{
    #region "UtilBearerController"
    /// <summary>
    /// Controlador del api
    /// </summary>
    [Authorize]
    [RoutePrefix("api/util")]
    public class UtilBearerController : ApiController
    {
        #region "Declaración variables"

        private const string c_str_modulo = "util";
        /// <summary>
        /// Built in the constructor from the current user. Only f_job_definiciones uses it, and
        /// adjunto builds its own.
        /// </summary>
        private readonly IUtilitario a_utilitario;

        #endregion

        #region "Constructor y destructores"
        public UtilBearerController()
        {
            IUsuario l_obj_usuario = new Usuario();
            a_utilitario = new Utilitario(p_int_idUsuario: l_obj_usuario.f_int_obtenerIdUsuario(), p_str_eid: l_obj_usuario.f_str_obtenerEid(), p_str_uid: l_obj_usuario.f_str_obtenerUid());
        }

        #endregion

        #region "Operaciones públicas post"

        /// <summary>
        /// Permite subir un adjunto al servidor
        /// </summary>
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", typeof(SAMMAPI.Models.Response.ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", Type = null)]
        [HttpPost]
        [Route("adjunto")]
        public async Task<JArray> f_job_procesarAdjunto()
        {
            #region "Variables"
            string l_str_contenido = await Request.Content.ReadAsStringAsync(), l_str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUtilizacionServicios l_obj_utilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            IUsuario l_obj_usuario = new Usuario();
            int l_int_idUsuario = l_obj_usuario.f_int_obtenerIdUsuario(), l_int_peticion = 0;
            string l_str_respuesta = "";
            IMiscelaneaWS l_obj_miscelanea = new MiscelaneaWS();
            #endregion

            // Registered outside the try, so a failure here escapes without a JSON error reply.
            // The full body is stored with the record.
            l_int_peticion = l_obj_utilizacionServicios.f_int_registrarPeticion(l_int_idUsuario, "[" + l_obj_miscelanea.GetUserIP() + "] [" + l_str_url + "]", c_str_modulo, "f_job_procesarAdjunto", l_str_contenido);

            #region "Procesamiento"
            try
            {
                // A fresh Utilitario is built for this call from the same user identifiers, rather
                // than using a_utilitario.
                IUtilitario l_obj_utilitario = new Utilitario(p_int_idUsuario: l_int_idUsuario, p_str_eid: l_obj_usuario.f_str_obtenerEid(), p_str_uid: l_obj_usuario.f_str_obtenerUid());

                // Procesamos solicitud
                l_str_respuesta = l_obj_utilitario.f_str_subirAdjunto(l_str_contenido);
                // The logged success text is the success marker, a pipe, and the service's full
                // reply.
                l_obj_utilizacionServicios.s_marcarRespuestaPeticion(l_int_peticion, true, respuesta.exitoso.ToString() + "|" + l_str_respuesta);
            }
            catch (Exception ex) // Manejo de error
            {
                // The error object is wrapped in a JArray and turned into text, so the single
                // parse below covers both paths.
                l_str_respuesta = new JArray(l_obj_miscelanea.f_job_armarRespuesta(respuesta: null, mensaje: ex.Message)).ToString();
                l_obj_utilizacionServicios.s_marcarRespuestaPeticion(l_int_peticion, false, respuesta.fallido.ToString() + "|" + ex.Message + "|" + ex.StackTrace);
            }
            // This parse sits outside the try. A success reply that is not JSON array text throws
            // straight to the framework.
            return JArray.Parse(l_str_respuesta);
            #endregion
        }
        #endregion

        #region "Operaciones públicas get"
        /// <summary>
        /// Permite obtener información de diferentes definiciones
        /// </summary>
        [HttpGet]
        [Route("def/{app}")]
        [LogRequest(c_str_modulo, "f_job_definiciones", true, true, true, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]

        public IHttpActionResult f_job_definiciones(string app)
        {
            // Variables                
            string l_str_respuesta = a_utilitario.f_str_definiciones(app);
            // Matches the name of enu_aplicacion.col ignoring case. For that application the reply
            // is parsed as one object and wrapped, so {"a":1} becomes [{"a":1}].
            if (app.Equals(enu_aplicacion.col.ToString(), StringComparison.OrdinalIgnoreCase))
            {
                l_str_respuesta = new JArray(JObject.Parse(l_str_respuesta)).ToString();
            }

            // Uses the helper's check to decide whether to return an array. Any other text must
            // parse as a JSON object.
            if (MiscelaneaWS.f_bol_esJsonArray(l_str_respuesta))
            {
                return Ok(JArray.Parse(l_str_respuesta));
            }

            // There is no try block in this method, so unparsable text or a service exception goes
            // to the framework's error handling.
            return Ok(JObject.Parse(l_str_respuesta));
        }
        #endregion
    }
    #endregion
}
