/*
 * Serves the anonymous login endpoints: an echo check, a caller identity echo, component versions,
 * the licensed companies for a calling app, credential login that returns a JWT, and token
 * renewal. The version, company and login actions first register the request with the
 * usage-tracking service and keep its id, then mark that record as succeeded or failed with
 * pipe-separated text. Login builds the token through TokenGenerator, passes an app-version gate,
 * validates the user, and returns either the token or a 401 with an error object. Renewal passes
 * the bearer token from the header to TokenGenerator, which validates it and issues a new one.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Controllers.Utilitario;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using SAMMAPI.Models.DTO;
using System;
using System.Configuration;
using System.Data;
using System.Net;
using System.Net.Http;
using System.Web;
using System.Web.Http;
using Swashbuckle.Swagger.Annotations;

namespace Controllers
{
    /// <summary>
    /// AllowAnonymous on the class covers every action below, so EchoUser reports IsAuthenticated
    /// instead of requiring it.
    /// </summary>
    [AllowAnonymous]
    [RoutePrefix("api/login")]
    public class LoginController : ApiController
    {
        

        #region "variables"
        const string c_str_modulo = "login";
        #endregion

        #region "metodos"

        #region "api"

        #region "metodos get"

        /// <summary>
        /// Metodo de prueba para verificar conectividad. Puede invocarse sin estar autennticado
        /// </summary>
        /// <returns>true, si el servicio está disponible</returns>
        [HttpGet]
        [Route("echoping")]
        public IHttpActionResult EchoPing()
        {
            return Ok(true);
        }


        /// <summary>
        /// Metodo para validar el usuario que realiza la invocación. Para que el servicio funcione el usuario debe estar autenticado.
        /// </summary>
        /// <returns>nombre del usuario</returns>
        [HttpGet]
        [Route("echouser")]
        public IHttpActionResult EchoUser()
        {
            // The identity comes from the principal set on the current thread, and its name and
            // authentication flag are returned together as one string.
            var identity = System.Threading.Thread.CurrentPrincipal.Identity;
            return Ok($" IPrincipal-user: {identity.Name} - IsAuthenticated: {identity.IsAuthenticated}");
        }

        /// <summary>
        /// Returns one JSON object with an entry per component version, or the standard error
        /// envelope if any lookup fails.
        /// </summary>
        [HttpGet]
        [Route("version")]
        public JObject f_job_obtenerVersiones()
        {
            string str_respuesta = "";
            IUtilizacionServicios objUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            IMiscelaneaWS objMiscelaneaWS = new MiscelaneaWS();
            // The request is registered before any work, with the caller IP and URL as its
            // description; the returned id is needed later to mark the outcome.
            int int_id_peticion = objUtilizacionServicios.f_int_registrarPeticion(1, "[" + objMiscelaneaWS.GetUserIP() + "] [" + str_url + "]", "gen", "f_job_obtenerVersiones", "");
            try
            {
                JObject jsonVersiones = new JObject();
                jsonVersiones.Add("samm_logica", samm_logica.Aplicacion.f_str_version());
                jsonVersiones.Add("capadatos", capadatos.samm_datos.Aplication.f_str_version());
                jsonVersiones.Add("recursos", samcore.Aplicacion.f_str_textoRecurso("res_etiquetas", "version"));
                // The database version is the valor column of the first gen_config row for module
                // general and config versionbd; if no row matches, Rows[0] throws and the catch
                // builds the error response.
                jsonVersiones.Add("bd", new ConsultaBD().f_dtt_datosXtabla("gen_config", "modulo = 'general' and config = 'versionbd'", "", "01").Rows[0]["valor"].ToString());
                jsonVersiones.Add("samcore", samcore.Aplicacion.f_str_obtenerVersionSamcore());
                jsonVersiones.Add("sammapi", objMiscelaneaWS.f_str_obtenerVersionSammapi());
                str_respuesta = jsonVersiones.ToString();
                // The success log text is the exitoso enum name, a pipe, then the full JSON sent
                // back.
                objUtilizacionServicios.s_marcarRespuestaPeticion(int_id_peticion, true, respuesta.exitoso.ToString() + "|" + str_respuesta);

            }
            catch (Exception ex)
            {
                // On failure the response is the envelope from f_job_armarRespuesta with no data
                // and the exception message, while the log also keeps the stack trace.
                str_respuesta = objMiscelaneaWS.f_job_armarRespuesta(null, ex.Message).ToString();
                objUtilizacionServicios.s_marcarRespuestaPeticion(int_id_peticion, false, respuesta.fallido.ToString() + "|" + ex.Message + "|" + ex.StackTrace);

            }
            // Both paths end in a JSON string, so parsing it here gives a single return type; the
            // error envelope is also sent with HTTP 200.
            return JObject.Parse(str_respuesta);
        }


        /// <summary>
        /// Lista las licencias de empresa que aceptan el dispositivo por medio de la aplicación que lo invoca.
        /// </summary>
        /// <param name="app">
        /// Nombre de la aplicación que invoca al servicio. Son válidos los valores: "voluntariadoapp","samfac","vehiculos","sammovil","cardapio","cartulina","tasaria","kpisForestales"
        /// </param>
        /// <returns></returns>
        [HttpGet]
        [Route("empresas/{app}")]
        public JObject f_job_obtenerEmpresas(string app)
        {
            string str_respuesta = "";
            IUtilizacionServicios objUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

            string str_url = HttpContext.Current.Request.Url.AbsoluteUri;
            IMiscelaneaWS objMiscelaneaWS = new MiscelaneaWS();
            // The app argument is stored as the logged parameter text, so the record shows which
            // application asked.
            int int_id_peticion = objUtilizacionServicios.f_int_registrarPeticion(1, "[" + objMiscelaneaWS.GetUserIP() + "] [" + str_url + "]", "gen", "f_job_obtenerEmpresas", app);
            try
            {
                JArray json_empresas = new JArray();
                ILicencia objLicencia = FabricaLicencia.f_obj_obtenerLicencia();
                // Each licence row becomes an object with empresa, licencia, url and imagenUrl as
                // strings, where DBNull becomes empty text; an empty table yields an empty
                // empresas array.
                foreach (DataRow rowEmpresa in objLicencia.f_dtt_obtenerEmpresas(app).Rows)
                {
                    JObject jsonEmpresa = new JObject();
                    jsonEmpresa.Add("empresa", rowEmpresa["empresa"].ToString());
                    jsonEmpresa.Add("licencia", rowEmpresa["licencia"].ToString());
                    jsonEmpresa.Add("url", rowEmpresa["url"].ToString());
                    jsonEmpresa.Add("imagenUrl", rowEmpresa["imagenUrl"].ToString());
                    json_empresas.Add(jsonEmpresa);
                }
                JObject jsonEmpresas = new JObject();
                jsonEmpresas.Add("empresas", json_empresas);

                str_respuesta = jsonEmpresas.ToString();
                objUtilizacionServicios.s_marcarRespuestaPeticion(int_id_peticion, true, respuesta.exitoso.ToString() + "|" + str_respuesta);

            }
            catch (Exception ex)
            {
                str_respuesta = objMiscelaneaWS.f_job_armarRespuesta(null, ex.Message).ToString();
                objUtilizacionServicios.s_marcarRespuestaPeticion(int_id_peticion, false, respuesta.fallido.ToString() + "|" + ex.Message + "|" + ex.StackTrace);

            }
            return JObject.Parse(str_respuesta);
        }
        #endregion

        #region "metodos post"

        [HttpPost]
        [Route("authenticate")]
        public IHttpActionResult Authenticate(Models.LoginRequest login)
        {
            // A missing body binds to null and is rejected with 400 before anything is logged.
            if (login == null)
            {
                throw new HttpResponseException(HttpStatusCode.BadRequest);
            }
            bool bln_autenticado = false;

            // The token is built from the login data first; it is handed back only on success and
            // is also passed into f_est_validarUsuario.
            string _Token = TokenGenerator.GenerateTokenJwt(login);

            string str_app_version = "";
            string str_version_valida = "";
            int int_id_usuario = 0;
            string str_url = HttpContext.Current.Request.Url.AbsoluteUri;

            IUtilizacionServicios objUtilizacionServicios = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            // App and version are joined with a space, e.g. app appLevantamiento and version 2.3
            // give "appLevantamiento 2.3", which fp_validarVersionApp later parses; with only a
            // version the text starts with a space.
            if (login.app != null)
            {
                str_app_version = login.app;
            }

            if (login.version != null)
            {
                str_app_version += " " + login.version;
            }

            IMiscelaneaWS _objMiscelaneaWS = new MiscelaneaWS();
            // Only username, app, version and device id go into the logged parameters, so the
            // password is not written to the usage record.
            int _int_id_peticion =
                objUtilizacionServicios.f_int_registrarPeticion(1, "[" + _objMiscelaneaWS.GetUserIP() + "] [" + str_url + "]", "seg", str_app_version,
                JsonConvert.SerializeObject(new { login.Username, login.app, login.version, login.idDispositivo }));
            // The version gate runs only when app or version was sent; an empty result means the
            // app is accepted.
            if (str_app_version != "")
            {
                str_version_valida = fp_validarVersionApp(str_app_version);
            }


            // A non-empty version message skips user validation, and that message becomes the 401
            // error text.
            if (str_version_valida == "")
            {
                samcore.IUsuarioCore objUsuario = FabricaUsuario.f_obtenerUsuario();
                try
                {
                    // When the user core rejects the login, its message takes the place of the
                    // empty text, so the client sees the reason.
                    est_VariablesAutenticacion objVariablesAutenticacion = objUsuario.f_est_validarUsuario(login.Username, login.Password, "01", _Token);
                    bln_autenticado = objVariablesAutenticacion.bln_autenticado;
                    if (!objVariablesAutenticacion.bln_autenticado)
                        str_version_valida = objVariablesAutenticacion.str_mensaje;

                    int_id_usuario = objVariablesAutenticacion.int_id_usuario;
                }
                catch (Exception ex)
                {
                    // Exceptions from validation become a failed login that carries the exception
                    // message, instead of an unhandled error.
                    bln_autenticado = false;
                    str_version_valida = ex.Message;
                }
            }

            if (bln_autenticado)
            {
                // After a successful login, s_actualizarTRM runs for the user id returned by
                // validation before the token is sent.
                new Utilitario.Utilitario(int_id_usuario, "01", "").s_actualizarTRM();

                // The log record is closed only when registration returned a positive id; the
                // success text is the exitoso name and that id.
                if (_int_id_peticion > 0)
                {
                    objUtilizacionServicios.s_marcarRespuestaPeticion(_int_id_peticion, true, respuesta.exitoso.ToString() + "|" + _int_id_peticion.ToString());
                }
                // Return the token back
                return Ok(_Token);
            }
            // return 401, I could not log you in
            else
            {
                // Failed logins are logged with the fallido name and the reason, and the client
                // gets a 401 whose body has the reason under error.
                objUtilizacionServicios.s_marcarRespuestaPeticion(_int_id_peticion, false, respuesta.fallido.ToString() + "|" + str_version_valida);
                
                JObject joError = new JObject();
                joError.Add("error" , str_version_valida);

                return Content(HttpStatusCode.Unauthorized, joError);
            }
        }

        [HttpPost]
        [Route("renovarToken")]
        [SAMMAPI.ActionFilters.LogRequest("login", "f_job_renovarToken", true, true, true, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.", null)]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.", null)]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.", null)]
        public IHttpActionResult f_job_renovarToken()
        {
            try
            {
                // Only an Authorization header whose scheme is Bearer, matched without regard to
                // case, is accepted; anything else gets 400 with a message.
                var auth = HttpContext.Current.Request.Headers["Authorization"];
                if (string.IsNullOrWhiteSpace(auth) || !auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase))
                {
                    return BadRequest("Se requiere header Authorization con esquema Bearer.");
                }

                // The prefix is cut by length, so any casing works; e.g. "bearer abc.def.ghi"
                // leaves "abc.def.ghi".
                var token = auth.Substring("Bearer ".Length).Trim();
                var nuevoToken = TokenGenerator.RenovarTokenJwt(token);
                
                // The renewed token is sent as the data of a BaseResponse<string>.
                return Ok(new SAMMAPI.Models.DTO.BaseResponse<string>(nuevoToken));
            }
            catch (Exception)
            {
                // Any failure during renewal, including a token that fails validation, is reported
                // as a bare 401.
                return Unauthorized();
            }
        }






        /// <summary>
        /// Returns empty text when the app is accepted and a message otherwise. The check applies
        /// only when versionAppLevantamiento is configured and the text starts with the 16
        /// characters appLevantamiento; the rest, trimmed, must equal the setting exactly. With a
        /// setting of 2.3, "appLevantamiento 2.3" passes, "appLevantamiento 2.2" and
        /// "appLevantamiento" alone fail, and "samfac 1.0" passes.
        /// </summary>
        private string fp_validarVersionApp(string pVersion)
        {
            string str_versionValida = "";
            string str_version = ConfigurationManager.AppSettings["versionAppLevantamiento"];
            if (str_version != null && str_version != "")
            {
                // A length over 15 ensures the 16-character prefix can be taken without throwing.
                if (pVersion.Length > 15 && pVersion.Substring(0, 16) == "appLevantamiento")
                {
                    string str_versionApp = pVersion.Substring(16, pVersion.Length - 16);
                    if (str_versionApp.Trim() != str_version)
                    {
                        str_versionValida = "Debes actualizar el app";
                    }
                }
                else
                {
                    str_versionValida = "";
                }

            }
            return str_versionValida;
        }

        #endregion

        #endregion



        #endregion
    }

}
