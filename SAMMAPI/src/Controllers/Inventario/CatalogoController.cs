using Controllers.Inventario;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Net;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;
using Controllers.Seguridad;
using Controllers.Miscelanea;
using samcore;
using System.Web.Http.Description;
using Swashbuckle.Examples;
using SAMMAPI.Models.Request;
using SAMMAPI.Models.Response;
using Swashbuckle.Swagger.Annotations;

namespace Controllers.Inventario
{
    /// <summary>
    /// Exponer los servicios para la manipulación del catálogo del sistema
    /// </summary>
    [Authorize]
    [RoutePrefix("api/cat")]
    public class CatalogoController : ApiController
    {
        /// <summary>
        /// Registrar las partes, componentes o repuestos de los equipos que serán reparados o atendidos, 
        /// los cuales son comprados generalmente al fabricante original del equipo.
        /// TIPO => http://localhost/api/cat/repuesto
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// Nota: Cuando se ingresa el mismo código, no se actualiza el registro a menos que se llame
        /// de forma explícita el servicio «actualizarRepuestos», de lo contrario, se vuelve a ingresar a la base
        /// de datos.
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPost()]
        [Route("repuesto")]
        public async Task<JArray> f_str_crearRepuestos()
        {
            // The body is read as raw text instead of being bound to a model, so any JSON shape
            // reaches the catalogue layer unchanged. That text is both logged and passed on as the
            // payload.
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            // The usage log is opened before the user check, so every call leaves a trace,
            // including calls with no valid user.
            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            // The rest of the method branches on this value. Only an id greater than zero counts
            // as an existing user; zero or a negative id takes the "No Existe el usuario" path.
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_crearRepuestos", body);
            if (id_user > 0)
            {
                try
                {
                    // The catalogue object is built per request from the current user's id, Eid
                    // and Uid, so each operation runs under the caller's identity.
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // The text returned here is later passed to JArray.Parse outside the try
                    // block. It must therefore already be a JSON array; anything else throws after
                    // the log entry has been marked as succeeded.
                    return_json = catObj.f_str_crearRepuestos(body);
                    // A success entry is stored as "Exito|" followed by the full response text.
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    // f_job_armarRespuesta yields a single JSON object, so it is wrapped in "["
                    // and "]". This keeps the response a one-element array and lets JArray.Parse
                    // below accept it.
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    // A failure entry keeps the message and the stack trace, separated by "|". The
                    // client only receives the message.
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                // The user name comes from the authenticated identity, because no catalogue user
                // matched it.
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                // In this branch the logged text is the wrapped error array itself, not an
                // exception trace.
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            // Every branch leaves return_json holding array text, so the action always returns a
            // JArray. Errors are reported inside the array, not through the HTTP status.
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Actualizar las partes, componentes o repuestos de los equipos que serán reparados o atendidos, 
        /// los cuales son comprados generalmente al fabricante original del equipo.
        /// TIPO => http://localhost/api/cat/repuesto
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPut()]
        [Route("repuesto")]
        public async Task<JArray> f_str_actualizarRepuestos()
        {
            // The update mirrors the create flow. Only the HTTP verb (PUT vs POST) on the shared
            // "repuesto" route separates them.
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            // The function name logged here is what tells an update apart from a create in the
            // usage log, because both share the same URL.
            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_actualizarRepuestos", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the parse at the end to succeed.
                    return_json = catObj.f_str_actualizarRepuestos(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    // The error is wrapped as a one-element array so the final JArray.Parse
                    // accepts it.
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            // The response is an array both on success and on error, so callers must check the
            // entries and not the status code.
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Registrar los activos móviles que deben ser mantenidos o reparados, como: vehículos, grúas, equipo ligero o pesado, embarcaciones, entre otros.
        /// TIPO => http://localhost/api/cat/equipo
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// Nota: Cuando se ingresa el mismo código, no se actualiza el registro a menos que se llame
        /// de forma explícita el servicio «actualizarEquipos», de lo contrario, se vuelve a ingresar a la base
        /// de datos.
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPost()]
        [Route("equipo")]
        public async Task<JArray> f_str_crearEquipos()
        {
            // POST, PUT and GET all share the "equipo" route, and only the verb selects the
            // action.
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            // The request is logged before the user check, as in every action of this controller.
            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_crearEquipos", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the parse at the end to succeed.
                    return_json = catObj.f_str_crearEquipos(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    // The error is wrapped in brackets so JArray.Parse receives an array.
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Actualizar los activos móviles que deben ser mantenidos o reparados, como: vehículos, grúas, equipo ligero o pesado, embarcaciones, entre otros.
        /// TIPO => http://localhost/api/cat/equipo
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPut()]
        [Route("equipo")]
        public async Task<JArray> f_str_actualizarEquipos()
        {
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            // The name "f_str_actualizarEquipos" separates this PUT from the POST on the same URL
            // in the log.
            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_actualizarEquipos", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the final parse.
                    return_json = catObj.f_str_actualizarEquipos(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    // Same one-element error array as in the other actions.
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Registrar las actividades que se realizan para vehículos, equipo pesado o ligero, para el mantenimiento o reparación de los equipos.
        /// TIPO => http://localhost/api/cat/actividad
        /// Adjuntar un parámetro tipo JObject.Parse().
        ///No se pueden registrar la misma actividad dos veces cuando se utiliza el mismo código, para realizar dicha acción
        /// es necesario utilizar el servicio «actualizarActividades» el cual permite modificar una actividad ya registrada.
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPost()]
        [Route("actividad")]
        public async Task<JArray> f_str_crearActividades()
        {
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            // The request is logged with the raw body before any validation.
            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_crearActividades", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the final parse.
                    return_json = catObj.f_str_crearActividades(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    // The error is wrapped in brackets so the response stays an array.
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Actualizar las actividades que se realizan para vehículos, equipo pesado o ligero, para el mantenimiento o reparación de los equipos.
        /// TIPO => http://localhost/api/cat/actividad
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPut()]
        [Route("actividad")]
        public async Task<JArray> f_str_actualizarActividades()
        {
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            // The function name in the log separates this PUT from the POST on "actividad".
            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_actualizarActividades", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the final parse.
                    return_json = catObj.f_str_actualizarActividades(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Registrar los temparios de las actividades que se realizan para vehículos, equipo pesado o ligero, para el mantenimiento o reparación de los equipos 
        ///No se pueden registrar la misma actividad dos veces cuando se utiliza el mismo código, para realizar dicha acción
        ///es necesario utilizar el servicio «actualizarTemparios» el cual permite modificar una actividad ya registrada.
        /// TIPO => http://localhost/api/cat/tempario
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPost()]
        [Route("tempario")]
        public async Task<JArray> f_str_crearTemparios()
        {
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            // The request is logged with the raw body before the user check.
            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_crearTemparios", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the final parse.
                    return_json = catObj.f_str_crearTemparios(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }
    
        /// <summary>
        /// Actualizar los temparios de las actividades que se realizan para vehículos, equipo pesado o ligero, para el mantenimiento o reparación de los equipos.
        /// Para agregar una actividad nueva es necesario utilizar el servicio «crearTemparios».
        /// TIPO => http://localhost/api/cat/tempario
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPut()]
        [Route("tempario")]
        public async Task<JArray> f_str_actualizarTemparios()
        {
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_actualizarTemparios", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the final parse.
                    return_json = catObj.f_str_actualizarTemparios(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Registrar las productos eléctricos, refrigerantes, aceites o filtros que son vendidos o aplicados a los vehículos, 
        /// vendidos a través de talleres especializados, mantenimiento, reparación, venta de repuestos e insumos.
        /// TIPO => http://localhost/api/cat/producto
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPost()]
        [Route("producto")]
        public async Task<JArray> f_str_crearProductos()
        {
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_crearProductos", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the final parse.
                    return_json = catObj.f_str_crearProductos(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Actualizar las productos eléctricos, refrigerantes, aceites o filtros que son vendidos o aplicados a los vehículos.
        /// TIPO => http://localhost/api/cat/producto
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPut()]
        [Route("producto")]
        public async Task<JArray> f_str_actualizarProductos()
        {
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_actualizarProductos", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the final parse.
                    return_json = catObj.f_str_actualizarProductos(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                    }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Registrar insumos utilizados para la reparación o mantenimiento de los equipos como: fluido de frenos,
        /// papel higiénico (ejemplo solo para probar en la recepción), pasta para engrasar, gas combustible, diesel, 
        /// gasolina, entre otros productos que por lo general son comprados en las bodegas para luego ser utilizados 
        /// por el o los técnicos que se encuentran realizando la reparación.
        /// TIPO => http://localhost/api/cat/otro
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPost()]
        [Route("otro")]
        public async Task<JArray> f_str_crearOtros()
        {
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_crearOtros", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the final parse.
                    return_json = catObj.f_str_crearOtros(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Actualizar insumos utilizados para la reparación o mantenimiento de los equipos como: fluido de frenos,
        /// papel higiénico (ejemplo solo para probar en la recepción), pasta para engrasar, gas combustible, diesel, 
        /// gasolina, entre otros productos que por lo general son comprados en las bodegas para luego ser utilizados 
        /// por el o los técnicos que se encuentran realizando la reparación.
        /// TIPO => http://localhost/api/cat/otro
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPut()]
        [Route("otro")]
        public async Task<JArray> f_str_actualizarOtros()
        {
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_actualizarOtros", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the final parse.
                    return_json = catObj.f_str_actualizarOtros(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Agregar existencias al inventario de los artículos del catálogo.
        /// TIPO => http://localhost/api/cat/inventario
        /// Adjuntar un parámetro tipo JObject.Parse().
        /// </summary>
        /// <returns>Una respuesta exitosa o no por cada registro enviado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpPut()]
        [Route("inventario")]
        public async Task<JArray> f_str_agregarInventario()
        {
            // Stock is added through PUT on "inventario", while the GET on
            // "inventario/{codigoInventario}" reads it back.
            String body = await Request.Content.ReadAsStringAsync();
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_agregarInventario", body);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // Returned text must be a JSON array for the final parse.
                    return_json = catObj.f_str_agregarInventario(body);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Obtener las existencias en bodega de un artículo del inventario, opcionalmente filtradas por bodega.
        /// TIPO => http://localhost/api/cat/inventario/{codigoInventario}/{codigoBodega}
        /// </summary>
        /// <param name="codigoInventario">Código del artículo en el inventario.</param>
        /// <param name="codigoBodega">Código de la bodega (opcional).</param>
        /// <returns>Las existencias encontradas.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpGet()]
        [Route("inventario/{codigoInventario}/{codigoBodega?}")]
        public async Task<JArray> f_str_ObtenerInventario(string codigoInventario, string codigoBodega = null)
        {
            // GET actions have no body, so the logged payload is built from the route values.
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            // A null codigoBodega concatenates as an empty string, so a call for item "A1" with no
            // warehouse logs "A1/", and with warehouse "B2" logs "A1/B2".
            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_ObtenerInventario", codigoInventario + "/" + codigoBodega);
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // codigoBodega is passed as null when the optional segment is absent, and
                    // f_str_traerBodegas receives it unchanged.
                    return_json = catObj.f_str_traerBodegas(codigoInventario, codigoBodega);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            // Both the success and error paths produce array text here.
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Obtener los equipos registrados en el catálogo.
        /// TIPO => http://localhost/api/cat/equipo
        /// </summary>
        /// <returns>Los equipos registrados.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpGet()]
        [Route("equipo")]
        public async Task<JArray> f_str_ObtenerEquipos()
        {
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            // Nothing identifies the request beyond the URL, so an empty payload is logged.
            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_ObtenerEquipos", "");
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // The parameterless overload is used here, separate from the lookup by code
                    // below.
                    return_json = catObj.f_str_traerEquipos();
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }

        /// <summary>
        /// Obtener un equipo del catálogo por su código de inventario.
        /// TIPO => http://localhost/api/cat/equipo/{p_str_codigoInventario}
        /// </summary>
        /// <param name="p_str_codigoInventario">Código de inventario del equipo.</param>
        /// <returns>El equipo encontrado.
        /// </returns>
        /// <response code="200">
        /// <![CDATA[
        /// La petición fue procesada exitosamente
        /// ]]>
        /// </response>
        /// <response code="401">
        /// El usuario no tiene permiso de ejecutar esta acción.
        /// </response>
        /// <response code="404">
        /// <![CDATA[
        /// No se ha encontrado la ruta solicitada.
        /// ]]>
        /// </response>
        [SwaggerResponse(HttpStatusCode.NotFound, Description = "No se ha encontrado la ruta solicitada.", Type = typeof(ResponseStatusNotFoundModel))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, Description = "Se ha denegado la autorización para la solicitud.")]
        [HttpGet()]
        [Route("equipo/{p_str_codigoInventario}")]
        public async Task<JArray> f_str_ObtenerEquipos(string p_str_codigoInventario)
        {
            String return_json = "";

            IUtilizacionServicios InterfaceUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string url = HttpContext.Current.Request.Url.AbsoluteUri;
            IUsuario Usuario = new Usuario();
            int id_user = Usuario.f_int_obtenerIdUsuario();

            IMiscelaneaWS misceláneaWS = new MiscelaneaWS();

            // This overload logs the same function name and an empty payload, so the requested
            // code appears in the log only inside the URL.
            int id_registro = InterfaceUtilizacionServicios.f_int_registrarPeticion(id_user, "[" + misceláneaWS.GetUserIP() + "] [" + url + "]", "cat", "f_str_ObtenerEquipos", "");
            if (id_user > 0)
            {
                try
                {
                    ICatalogo catObj = new Catalogo(Usuario.f_int_obtenerIdUsuario(), Usuario.f_str_obtenerEid(), Usuario.f_str_obtenerUid());
                    // The inventory code taken from the route is passed straight through to the
                    // catalogue lookup.
                    return_json = catObj.f_str_traerEquipos(p_str_codigoInventario);
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, true, respuesta.Exito.ToString() + "|" + return_json);
                }
                catch (Exception e)
                {
                    return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, e.Message, 0)).ToString() + "]";
                    InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + e.Message + "|" + e.StackTrace);
                }
            }
            else
            {
                return_json = "[" + (misceláneaWS.f_job_armarRespuesta(null, "No Existe el usuario " + HttpContext.Current.User.Identity.Name, 0)).ToString() + "]";
                InterfaceUtilizacionServicios.s_marcarRespuestaPeticion(id_registro, false, respuesta.Fallo.ToString() + "|" + return_json);
            }
            // Both paths produce array text, so the single-item lookup also answers with an array.
            JArray jsonA = JArray.Parse(return_json);
            return jsonA;
        }
    }
}
