/*
 * Serves read-only catalogs for the technical report module under api/cat/reporteTecnico, and only
 * to authorized callers. Each controller instance gets a catalog object from a factory, scoped to
 * the current user's eid and user id, and every GET action reads through that object. Most actions
 * receive a DataTable and turn it into a JSON array of row objects with the private converter. The
 * spare-parts action returns the catalog's own result unchanged, and each action logs its request
 * under the shared module name.
 */
namespace Controllers.Servicios.Inventario
{
    using System;
    using System.Data;
    using System.Net;
    using System.Web.Http;
    using Newtonsoft.Json.Linq;
    using SAMMAPI.ActionFilters;
    using Swashbuckle.Swagger.Annotations;

    /// <summary>
    /// Catálogos del módulo de reporte técnico.
    /// </summary>
    [Authorize]
    [RoutePrefix("api/cat/reporteTecnico")]
    public class CatalogoReporteTecnicoController : ApiController
    {
        /// <summary>
        /// Catalog object bound at construction to the caller's eid and user id, so every action in
        /// this instance queries with that identity.
        /// </summary>
        private readonly samcore.ICatalogoReporteTecnico a_catalogo;
        private readonly Controllers.Seguridad.Usuario a_usuario;
        /// <summary>
        /// Module name passed to each LogRequest attribute, together with the action name, to label
        /// logged requests.
        /// </summary>
        private const string c_str_modulo = "cat/reporteTecnico";

        /// <summary>
        /// Web API creates a controller per request, so the user lookup and catalog creation run
        /// again for each call.
        /// </summary>
        public CatalogoReporteTecnicoController()
        {
            // Must be created before the factory call, because both factory arguments are read
            // from this object.
            this.a_usuario = new Controllers.Seguridad.Usuario();
            this.a_catalogo = samcore.FabricaCatalogo.f_obj_obtenerCatalogoReporte(
                this.a_usuario.f_str_obtenerEid(), this.a_usuario.f_int_obtenerIdUsuario());
        }

        [HttpGet]
        [Route("bodegas")]
        [LogRequest(c_str_modulo, "f_jar_obtenerBodegas", true, true, true, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public IHttpActionResult f_jar_obtenerBodegas()
        {
            // A null table from the catalog gives an empty JSON array instead of a null body.
            return Ok(f_jar_convertirDataTable(this.a_catalogo.f_dtt_obtenerBodegas()));
        }

        [HttpGet]
        [Route("centrosCosto")]
        [LogRequest(c_str_modulo, "f_jar_obtenerCentrosCosto", true, true, true, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public IHttpActionResult f_jar_obtenerCentrosCosto()
        {
            // Converted the same way as the warehouses list: one JSON object per row, keyed by
            // column name.
            return Ok(f_jar_convertirDataTable(this.a_catalogo.f_dtt_obtenerCentrosCosto()));
        }

        [HttpGet]
        [Route("tiposDocumento")]
        [LogRequest(c_str_modulo, "f_jar_obtenerTiposDocumento", true, true, true, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public IHttpActionResult f_jar_obtenerTiposDocumento()
        {
            // Converted row by row, like the other table-based catalogs.
            return Ok(f_jar_convertirDataTable(this.a_catalogo.f_dtt_obtenerTiposDocumento()));
        }

        [HttpGet]
        [Route("textosDefecto")]
        [LogRequest(c_str_modulo, "f_jar_obtenerTextosDefecto", true, true, true, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public IHttpActionResult f_jar_obtenerTextosDefecto()
        {
            // Converted row by row, like the other table-based catalogs.
            return Ok(f_jar_convertirDataTable(this.a_catalogo.f_dtt_obtenerTextosDefecto()));
        }

        [HttpGet]
        [Route("repuestos")]
        [LogRequest(c_str_modulo, "f_jar_obtenerRepuestos", true, true, true, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public IHttpActionResult f_jar_obtenerRepuestos()
        {
            // Returned as the catalog gives it, without the DataTable conversion used by the other
            // actions.
            return Ok(this.a_catalogo.f_jar_obtenerRepuestos());
        }

        /// <summary>
        /// The int constraints keep non-numeric segments from matching this route, so such requests
        /// never reach the action.
        /// </summary>
        [HttpGet]
        [Route("actividadesXid/{otId:int}/{progId:int}")]
        [LogRequest(c_str_modulo, "f_jar_obtenerActividadesXid", true, true, true, true)]
        [SwaggerResponse(HttpStatusCode.OK, "Devuelve el objeto en formato JSON con información correspondiente.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.BadRequest, "La solicitud no es válida.", typeof(SAMMAPI.Models.DTO.BaseResponse))]
        [SwaggerResponse(HttpStatusCode.Unauthorized, "Se ha denegado la autorización para la solicitud.")]
        [SwaggerResponse(HttpStatusCode.NotFound, "No se ha encontrado la ruta solicitada.")]
        [SwaggerResponse(HttpStatusCode.InternalServerError, "Ha ocurrido un error interno.")]
        public IHttpActionResult f_jar_obtenerActividadesXid(int otId, int progId)
        {
            // The two route values go to the catalog in route order, otId first and progId second.
            return Ok(f_jar_convertirDataTable(this.a_catalogo.f_dtt_obtenerActividadesXid(otId, progId)));
        }

        /// <summary>
        /// Convierte un DataTable a JArray.
        /// </summary>
        /// <param name="t_dtt">Tabla a convertir.</param>
        /// <returns>Resultado en formato JSON.</returns>
        private static JArray f_jar_convertirDataTable(DataTable t_dtt)
        {
            // Created up front so every exit path returns an array, never null.
            JArray r_jar_resultado = new JArray();

            // A null table is treated as no rows: the result serializes as an empty array.
            if (t_dtt == null)
            {
                return r_jar_resultado;
            }

            // Rows are emitted in the table's own order, one JSON object per row.
            foreach (DataRow a_dtr_fila in t_dtt.Rows)
            {
                JObject a_job_objeto = new JObject();

                // Each column becomes a property named after ColumnName, added in the table's
                // column order.
                foreach (DataColumn a_dtc_col in t_dtt.Columns)
                {
                    // DBNull is stored as a JSON null, and any other value is converted with
                    // JToken.FromObject; for example, a row with Id 3 and a DBNull Nombre becomes
                    // {"Id":3,"Nombre":null}.
                    a_job_objeto[a_dtc_col.ColumnName] = a_dtr_fila[a_dtc_col] == DBNull.Value
                        ? null
                        : JToken.FromObject(a_dtr_fila[a_dtc_col]);
                }

                // The row object is added only after all of its columns are filled, so every
                // element has the same set of keys.
                r_jar_resultado.Add(a_job_objeto);
            }

            // The array has as many elements as the table has rows, so an empty table also gives
            // [].
            return r_jar_resultado;
        }
    }
}
