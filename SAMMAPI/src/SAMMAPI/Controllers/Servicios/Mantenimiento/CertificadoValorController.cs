/*
 * Serves certificate-value records over a Web API under api/equ/certificadoValor, with routes to
 * fetch, search, download, create, update and delete them. Every action hands its work to one
 * ICertificadoValor service, built in the constructor from the current user's identifiers. Actions
 * then either return the service result, parse the JSON text it returns into a JArray or JObject,
 * or turn a returned file into a binary HttpResponseMessage through
 * MiscelaneaWS.f_cargarArchivoResponse. The bulk create and update actions send the raw request
 * body text to the service. The single create and file-replace actions read multipart form data
 * from HttpContext.Current.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json.Linq;
using SAMMAPI.ActionFilters;
using SAMMAPI.Controllers.Mantenimiento;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.Base.Examples;
using SAMMAPI.Models.DTO.CertificadoValor;
using SAMMAPI.Models.DTO.CertificadoValor.Examples;
using samcore.Modelos.Utilitario;
using Swashbuckle.Examples;
using Swashbuckle.Swagger.Annotations;
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web;
using System.Web.Http;

namespace SAMMAPI.Controllers.Servicios.Mantenimiento
{
    /// <summary>
    /// Because this is set on the class, every route below requires an authenticated caller, and a
    /// request without one is rejected before any action body runs.
    /// </summary>
    [Authorize]
    [RoutePrefix("api/equ/certificadoValor")]
    public class CertificadoValorController : ApiController
    {
        /// <summary>
        /// The only service all actions delegate to; it is assigned once in the constructor, so
        /// every action on this instance works with the same user context.
        /// </summary>
        readonly ICertificadoValor a_certificadoValor;
        /// <summary>
        /// The module name given to every LogRequest attribute.
        /// </summary>
        const string c_str_modulo = "certificadoValor";

        /// <summary>
        /// Web API builds the controller before dispatching an action, so the user identity is read
        /// here, before any action logic runs.
        /// </summary>
        public CertificadoValorController()
        {
            var l_obj_usuario = new Usuario();
            // The service gets the three user identifiers at construction and is never rebuilt, so
            // it cannot switch user mid-request.
            a_certificadoValor = new CertificadoValor(l_obj_usuario.m_int_idUsuario, l_obj_usuario.m_str_eid, l_obj_usuario.m_str_uid);
        }

        //GET: api/equ/certificadoValor/obtener/{id}
        [HttpGet]
        [LogRequest(c_str_modulo, nameof(f_obtenerCertificadoValorXId), true, true, true, true)]
        [Route("obtener/{id}")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(CertificadoValorDTO))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(CertificadoValorInfoExample))]
        public CertificadoValorDTO f_obtenerCertificadoValorXId(int id)
        {
            // Web API serializes the returned DTO as the response body.
            return a_certificadoValor.f_obj_consultarCertificadoValor(id);
        }

        /// <summary>
        /// Returns the stored file for one record as a binary download rather than JSON.
        /// </summary>
        [HttpGet]
        [LogRequest(c_str_modulo, nameof(f_obtenerCertificadoValorArchivoXId), true, true, true, true)]
        [Route("obtener/{id}/archivo")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(byte[]))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerResponseHeader(HttpStatusCode.OK, "Content-Type", "string", "application/octet-stream")]
        public HttpResponseMessage f_obtenerCertificadoValorArchivoXId(int id)
        {
            // Both Contenido and Nombre are read from the result with no null check, so a null
            // result throws here before any response is built.
            var l_file = a_certificadoValor.f_obj_consultarCertificadoValorArchivo(id);
            HttpResponseMessage l_response = new HttpResponseMessage(HttpStatusCode.OK);
            // Passing null for the content type leaves that header to the helper, whereas the zip
            // download passes application/zip explicitly. The response goes by ref, so the helper
            // may fill in or replace the object created above.
            MiscelaneaWS.f_cargarArchivoResponse(ref l_response, l_file.Contenido, l_file.Nombre, null, false);
            return l_response;
        }

        //GET: api/equ/certificadoValor/obtenerTodos
        [HttpGet]
        [LogRequest(c_str_modulo, nameof(f_obtenerCertificadoValores), true, true, true, true)]
        [Route("obtenerTodos")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<CertificadoValorDTO>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(CertificadoValorListExample))]
        public JArray f_obtenerCertificadoValores()
        {
            // The service returns the list already serialized as JSON text, not as objects.
            string l_str_certificadoValores = a_certificadoValor.f_str_consultarCertificadoValores();
            // JArray.Parse accepts only a JSON array, so if the service returns an object or an
            // empty string, it throws instead of returning an empty list.
            return JArray.Parse(l_str_certificadoValores);
        }

        /// <summary>
        /// Search uses POST so the filter can travel in the body; the bound DTO is passed whole to
        /// the service and its result is wrapped in a 200 response.
        /// </summary>
        [HttpPost]
        [LogRequest(c_str_modulo, nameof(f_consultarCertificadoValores), false, true, true, true)]
        [Route("consultar")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(CertificadoValorConsultaPaginadaDTO))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerRequestExample(typeof(CertificadoValorConsultaDTO), typeof(CertificadoValorConsultaExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(CertificadoValorConsultaPaginadaExample))]
        public IHttpActionResult f_consultarCertificadoValores([FromBody] CertificadoValorConsultaDTO p_obj_consulta)
        {
            return Ok(a_certificadoValor.f_obj_consultar(p_obj_consulta));
        }

        /// <summary>
        /// Takes the same filter DTO as the search route but returns the matching certificates
        /// packed into one zip file.
        /// </summary>
        [HttpPost]
        [LogRequest(c_str_modulo, nameof(f_descargarCertificadoValoresZip), false, true, true, true)]
        [Route("descargarZip")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(byte[]))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerResponseHeader(HttpStatusCode.OK, "Content-Type", "string", "application/zip")]
        [SwaggerRequestExample(typeof(CertificadoValorConsultaDTO), typeof(CertificadoValorConsultaExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(CertificadoValorZipExample))]
        public HttpResponseMessage f_descargarCertificadoValoresZip([FromBody] CertificadoValorConsultaDTO p_obj_consulta)
        {
            var l_file = a_certificadoValor.f_obj_descargarZip(p_obj_consulta);
            HttpResponseMessage l_response = new HttpResponseMessage(HttpStatusCode.OK);
            // The content type is fixed to application/zip here, and the file name comes from the
            // service result.
            MiscelaneaWS.f_cargarArchivoResponse(ref l_response, l_file.Contenido, l_file.Nombre, "application/zip", false);
            return l_response;
        }

        /// <summary>
        /// Bulk create takes a list in the body and returns one response entry per item, going by
        /// the declared response type.
        /// </summary>
        [HttpPost]
        [LogRequest(c_str_modulo, nameof(f_crearCertificadoValorMasivo), false, true, true, true)]
        [Route("crearMasivo")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerRequestExample(typeof(CertificadoValorListDTO), typeof(CertificadoValorCreateExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(OkBaseListResponseExample))]
        public async Task<JArray> f_crearCertificadoValorMasivo([FromBody] CertificadoValorListDTO p_obj_request)
        {
            // The body is read again as raw text, and that text, not the bound list object, goes
            // to the service, so the service parses exactly the JSON the client sent.
            var l_str_body = await MiscelaneaWS.f_str_obtenerBodyRequest();

            var l_str_response = a_certificadoValor.f_str_agregarCertificadoValor(l_str_body);
            // As with the list route, the service's reply must be a JSON array or parsing throws.
            return JArray.Parse(l_str_response);
        }

        /// <summary>
        /// Single create reads multipart form data, not a JSON body, because a file is uploaded
        /// together with the record fields.
        /// </summary>
        [HttpPost]
        [LogRequest(c_str_modulo, nameof(f_crearCertificadoValor), true, true, true, true)]
        [Route("crear")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(OkBaseResponseExample))]
        public async Task<IHttpActionResult> f_crearCertificadoValor()
        {
            // The request is taken from HttpContext.Current because the action has no bound
            // parameters and needs both the form fields and the uploaded file.
            var t_htr_request = HttpContext.Current.Request;
            ArchivoBaseModel l_obj_archivo = await MiscelaneaWS.f_obj_obtenerArchivo(t_htr_request);

            // Missing or unparseable numeric fields become 0 and an unparseable date becomes
            // DateTime.MinValue, so a form with id "abc" produces id 0. The date is parsed with
            // the server's current culture. A missing text field comes back as null from the form
            // collection.
            CertificadoValorDTO l_obj_certificadoValor = new CertificadoValorDTO
            {
                id = int.TryParse(t_htr_request.Form["id"], out int t_id) ? t_id : 0,
                certificadoValor = t_htr_request.Form["certificadoValor"],
                certificadoValor_codigo = t_htr_request.Form["certificadoValor_codigo"],
                id_certificadoConfiguracion = int.TryParse(t_htr_request.Form["id_certificadoConfiguracion"], out int t_id_certificadoConfiguracion) ? t_id_certificadoConfiguracion : 0,
                fecha_fh = DateTime.TryParse(t_htr_request.Form["fecha_fh"], out DateTime t_fecha_fh) ? t_fecha_fh : DateTime.MinValue
            };
            // The DTO built from the form and the uploaded file go to the service together in one
            // call, and its result is wrapped in a 200 response.
            return Ok(a_certificadoValor.f_str_agregarCertificadoValor(l_obj_certificadoValor, l_obj_archivo));
        }

        /// <summary>
        /// Replaces only the file of an existing record, taking the record id from the route.
        /// </summary>
        [HttpPatch]
        [LogRequest(c_str_modulo, nameof(f_actualizarCertificadoValorArchivoXId), true, true, true, true)]
        [Route("actualizar/{id}/archivo")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(OkBaseResponseExample))]
        public async Task<IHttpActionResult> f_actualizarCertificadoValorArchivoXId([FromUri] int id)
        {
            var t_htr_request = HttpContext.Current.Request;
            // The file is read from the multipart request the same way as on create, and no other
            // form fields are read.
            ArchivoBaseModel l_obj_archivo = await MiscelaneaWS.f_obj_obtenerArchivo(t_htr_request);

            // Only the id and the new file reach the service, so the record's other fields are not
            // sent.
            return Ok(a_certificadoValor.f_str_actualizarCertificadoValorArchivo(id, l_obj_archivo));
        }

        /// <summary>
        /// Bulk update follows the same raw-body pattern as bulk create.
        /// </summary>
        [HttpPut]
        [LogRequest(c_str_modulo, nameof(f_actualizarCertificadoValor), false, true, true, true)]
        [Route("actualizar")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(List<BaseResponse>))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        [SwaggerRequestExample(typeof(CertificadoValorListDTO), typeof(CertificadoValorUpdateExample))]
        [SwaggerResponseExample(HttpStatusCode.OK, typeof(OkBaseListResponseExample))]
        public async Task<JArray> f_actualizarCertificadoValor([FromBody] CertificadoValorListDTO p_obj_request)
        {
            // As in bulk create, the raw JSON text is what the service receives.
            var l_str_body = await MiscelaneaWS.f_str_obtenerBodyRequest();

            var l_str_response = a_certificadoValor.f_str_actualizarCertificadoValor(l_str_body);
            // The reply must be a JSON array, one entry per submitted item, or JArray.Parse
            // throws.
            return JArray.Parse(l_str_response);
        }

        [HttpDelete]
        [LogRequest(c_str_modulo, nameof(f_eliminarCertificadoValor), true, true, true, true)]
        [Route("eliminar/{id}")]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public JObject f_eliminarCertificadoValor(int id)
        {
            // Deletion is keyed only by the route id, and the service returns its result as JSON
            // text.
            var l_str_response = a_certificadoValor.f_str_eliminarCertificadoValor(id);
            // JObject.Parse accepts only a single JSON object, so an array or an empty reply from
            // the service makes this throw.
            return JObject.Parse(l_str_response);
        }
    }
}
