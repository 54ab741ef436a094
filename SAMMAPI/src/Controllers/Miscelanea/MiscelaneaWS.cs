using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;
using System.Web;
using Models.Miscelanea;
using Newtonsoft.Json.Linq;
using samcore;
using samcore.Modelos.Utilitario;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.Request;

namespace Controllers.Miscelanea
{
    /// <summary>
    /// What every service of the API shares: the reply envelope {respuesta, codigo, descripcion,
    /// id}, the caller's address, the body and query strings of the request, and file replies.
    /// </summary>
    public class MiscelaneaWS : IMiscelaneaWS
    {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        public MiscelaneaWS()
        {
        }

        public MiscelaneaWS(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        #region Respuestas

        public JObject f_job_armarRespuesta(string p_str_codigo, string p_str_descripcion, int p_int_id)
        {
            return f_job_definirRespuesta(p_str_codigo, p_str_descripcion, p_int_id);
        }

        public JObject f_job_armarRespuesta(string respuesta, string mensaje)
        {
            return f_job_definirRespuesta(respuesta, mensaje, 0);
        }

        /// <summary>
        /// The envelope of a message written "tipo|texto" (ok|, info|, schema|, error|, noexist|
        /// or a name of enu_tipoRespuestaWS): respuesta is the type's number and descripcion the
        /// text. A message without a known type is an error of the application.
        /// </summary>
        public static JObject f_job_definirRespuesta(string p_str_codigo, string p_str_mensaje, int p_int_id = 0)
        {
            return f_job_definirRespuesta(p_str_codigo, p_str_mensaje, p_int_id, enu_tipoRespuestaWS.aplicacion);
        }

        /// <summary>The envelope with its four parts given as they are.</summary>
        public static JObject f_job_definirRespuesta(int p_int_respuesta, string p_str_codigo, string p_str_descripcion)
        {
            return new JObject
            {
                { "respuesta", p_int_respuesta },
                { "codigo", p_str_codigo },
                { "descripcion", p_str_descripcion },
                { "id", 0 }
            };
        }

        public static JObject f_job_armarRespuestaExitosa(string p_str_mensaje)
        {
            return f_job_definirRespuesta(null, p_str_mensaje, 0, enu_tipoRespuestaWS.exitoso);
        }

        public static BaseResponse f_obj_armarRespuestaExitosa(string p_str_mensaje)
        {
            return f_job_armarRespuestaExitosa(p_str_mensaje).ToObject<BaseResponse>();
        }

        public static JObject f_job_armarRespuestaError(string p_str_mensaje)
        {
            return f_job_definirRespuesta(null, p_str_mensaje, 0, enu_tipoRespuestaWS.aplicacion);
        }

        public static JArray f_jar_armarRespuestaError(string p_str_mensaje)
        {
            return new JArray(f_job_armarRespuestaError(p_str_mensaje));
        }

        private static JObject f_job_definirRespuesta(string p_str_codigo, string p_str_mensaje, int p_int_id, enu_tipoRespuestaWS p_enu_tipoDefecto)
        {
            enu_tipoRespuestaWS enu_tipo = p_enu_tipoDefecto;
            string str_descripcion = p_str_mensaje ?? "";
            int int_separador = str_descripcion.IndexOf('|');
            if (int_separador >= 0 && f_bol_tipoRespuesta(str_descripcion.Substring(0, int_separador), out enu_tipoRespuestaWS enu_tipoMensaje))
            {
                enu_tipo = enu_tipoMensaje;
                str_descripcion = str_descripcion.Substring(int_separador + 1);
            }
            return new JObject
            {
                { "respuesta", (int)enu_tipo },
                { "codigo", p_str_codigo },
                { "descripcion", str_descripcion },
                { "id", p_int_id }
            };
        }

        private static bool f_bol_tipoRespuesta(string p_str_tipo, out enu_tipoRespuestaWS p_enu_tipo)
        {
            switch (p_str_tipo.Trim().ToLowerInvariant())
            {
                case "ok":
                case "exito":
                case "positivo":
                    p_enu_tipo = enu_tipoRespuestaWS.exitoso;
                    return true;
                case "schema":
                    p_enu_tipo = enu_tipoRespuestaWS.estructuraJSON;
                    return true;
                case "error":
                    p_enu_tipo = enu_tipoRespuestaWS.aplicacion;
                    return true;
                case "noexist":
                    p_enu_tipo = enu_tipoRespuestaWS.datoNoExistente;
                    return true;
            }
            return Enum.TryParse(p_str_tipo.Trim(), true, out p_enu_tipo) && Enum.IsDefined(typeof(enu_tipoRespuestaWS), p_enu_tipo)
                && !int.TryParse(p_str_tipo, out _);
        }

        public JObject f_job_dataRowToJObject(DataRow p_dtr_registro)
        {
            JObject job_registro = new JObject();
            foreach (DataColumn dtc_columna in p_dtr_registro.Table.Columns)
            {
                object obj_valor = p_dtr_registro[dtc_columna];
                job_registro.Add(dtc_columna.ColumnName, obj_valor == DBNull.Value ? JValue.CreateNull() : JToken.FromObject(obj_valor));
            }
            return job_registro;
        }

        /// <summary>
        /// The objects of the array with the first letter of each property name in lower case
        /// ("CodigoInventario" becomes "codigoInventario", the column's name); the array held
        /// under the property <paramref name="p_str_propiedadHijos"/> of each object, when given,
        /// is converted too.
        /// </summary>
        public JArray f_jar_convertirMinusculasNombresAtributos(JArray p_jar_objetos, string p_str_propiedadHijos)
        {
            JArray jar_resultado = new JArray();
            foreach (JToken jtk_item in p_jar_objetos)
            {
                if (!(jtk_item is JObject job_item))
                {
                    jar_resultado.Add(jtk_item);
                    continue;
                }
                JObject job_nuevo = new JObject();
                foreach (JProperty jpr_propiedad in job_item.Properties())
                {
                    JToken jtk_valor = jpr_propiedad.Value;
                    if (!string.IsNullOrEmpty(p_str_propiedadHijos) && jpr_propiedad.Name == p_str_propiedadHijos && jtk_valor is JArray jar_hijos)
                        jtk_valor = f_jar_convertirMinusculasNombresAtributos(jar_hijos, p_str_propiedadHijos);
                    job_nuevo[char.ToLowerInvariant(jpr_propiedad.Name[0]) + jpr_propiedad.Name.Substring(1)] = jtk_valor;
                }
                jar_resultado.Add(job_nuevo);
            }
            return jar_resultado;
        }

        public static bool f_bol_esJsonObject(string p_str_texto)
        {
            return f_jtk_parsear(p_str_texto) is JObject;
        }

        public static bool f_bol_esJsonArray(string p_str_texto)
        {
            return f_jtk_parsear(p_str_texto) is JArray;
        }

        private static JToken f_jtk_parsear(string p_str_texto)
        {
            if (string.IsNullOrWhiteSpace(p_str_texto))
                return null;
            try
            {
                return JToken.Parse(p_str_texto);
            }
            catch (Newtonsoft.Json.JsonReaderException)
            {
                return null;
            }
        }

        #endregion

        #region Peticion

        /// <summary>Address of the caller: the first address of X-Forwarded-For, else the remote address.</summary>
        public static string f_str_getUserIP()
        {
            HttpRequest htr_request = HttpContext.Current?.Request;
            if (htr_request == null)
                return "";
            string str_reenviada = htr_request.ServerVariables["HTTP_X_FORWARDED_FOR"];
            if (!string.IsNullOrWhiteSpace(str_reenviada))
                return str_reenviada.Split(',')[0].Trim();
            return htr_request.UserHostAddress;
        }

        public string GetUserIP()
        {
            return f_str_getUserIP();
        }

        /// <summary>Caller and address of the request as the request log writes them: "[ip] [url]".</summary>
        public static string f_str_obtenerUrlServicio()
        {
            return "[" + f_str_getUserIP() + "] [" + HttpContext.Current?.Request.Url.AbsoluteUri + "]";
        }

        /// <summary>
        /// The body of the request as text; the stream is left at its start for the next reader.
        /// The buffered body is read at once, so the caller goes on in the request's own context.
        /// </summary>
        public static Task<string> f_str_obtenerBodyRequest()
        {
            HttpRequest htr_request = HttpContext.Current?.Request;
            // A request without a body (e.g. DELETE with no Content-Length) has nothing to read;
            // reading its stream would block under Mono's host.
            if (htr_request == null || htr_request.ContentLength <= 0)
                return Task.FromResult("");
            Stream stm_cuerpo = htr_request.InputStream;
            stm_cuerpo.Position = 0;
            string str_cuerpo = new StreamReader(stm_cuerpo).ReadToEnd();
            stm_cuerpo.Position = 0;
            return Task.FromResult(str_cuerpo);
        }

        public static List<KeyValuePair<string, string>> f_lst_obtenerQueryStrings()
        {
            var nvc_query = HttpContext.Current.Request.QueryString;
            return nvc_query.AllKeys.Where(k => k != null)
                .Select(k => new KeyValuePair<string, string>(k, nvc_query[k])).ToList();
        }

        /// <summary>The first file of a multipart request.</summary>
        public static Task<ArchivoBaseModel> f_obj_obtenerArchivo(HttpRequest p_htr_request)
        {
            if (p_htr_request.Files.Count == 0)
                throw new ArgumentException("schema|La petición no trae archivo");
            HttpPostedFile hpf_archivo = p_htr_request.Files[0];
            byte[] bte_archivo = new byte[hpf_archivo.ContentLength];
            hpf_archivo.InputStream.Read(bte_archivo, 0, bte_archivo.Length);
            return Task.FromResult(new ArchivoBaseModel { Nombre = Path.GetFileName(hpf_archivo.FileName), Archivo = bte_archivo });
        }

        #endregion

        #region Archivos

        /// <summary>Puts the bytes in the reply as a file download (inline when asked).</summary>
        public static void f_cargarArchivoResponse(ref HttpResponseMessage p_hrm_respuesta, byte[] p_bte_contenido, string p_str_nombre, string p_str_tipoMime = null, bool p_bol_enLinea = false)
        {
            p_hrm_respuesta.Content = new ByteArrayContent(p_bte_contenido ?? new byte[0]);
            p_hrm_respuesta.Content.Headers.ContentType = new MediaTypeHeaderValue(p_str_tipoMime ?? MimeMapping.GetMimeMapping(p_str_nombre ?? ""));
            p_hrm_respuesta.Content.Headers.ContentDisposition = new ContentDispositionHeaderValue(p_bol_enLinea ? "inline" : "attachment") { FileName = p_str_nombre };
        }

        /// <summary>Puts the file at the path in the reply as a file download.</summary>
        public static void f_cargarArchivoResponse(ref HttpResponseMessage p_hrm_respuesta, string p_str_ruta, string p_str_nombre, string p_str_tipoMime = null, bool p_bol_enLinea = false)
        {
            f_cargarArchivoResponse(ref p_hrm_respuesta, File.ReadAllBytes(p_str_ruta), p_str_nombre, p_str_tipoMime, p_bol_enLinea);
        }

        public string f_str_leerArchivo(string p_str_ruta, out string p_str_error)
        {
            p_str_error = "";
            try
            {
                return File.ReadAllText(p_str_ruta);
            }
            catch (Exception ex)
            {
                p_str_error = ex.Message;
                return "";
            }
        }

        #endregion

        #region Aplicacion

        public string f_str_obtenerVersionSammapi()
        {
            return typeof(MiscelaneaWS).Assembly.GetName().Version.ToString();
        }

        /// <summary>
        /// Whether this installation is the vendor's own API: its address (setting urlAPI) is the
        /// vendor API's address (setting urlApiQUAVAVAN), host and port. The request's Host header
        /// plays no part.
        /// </summary>
        public static bool f_bol_esApiQuavavan()
        {
            if (!Uri.TryCreate(ConfigurationManager.AppSettings["urlAPI"], UriKind.Absolute, out Uri uri_propia)
                || !Uri.TryCreate(ConfigurationManager.AppSettings["urlApiQUAVAVAN"], UriKind.Absolute, out Uri uri_proveedor))
                return false;
            return string.Equals(uri_propia.Authority, uri_proveedor.Authority, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Whether calls of the action are written to the request log: yes, unless the setting
        /// aplicacionesSinLog (names separated by commas) names it.
        /// </summary>
        public static bool f_bol_permitirLog(string p_str_aplicacion)
        {
            string str_sinLog = ConfigurationManager.AppSettings["aplicacionesSinLog"] ?? "";
            return !str_sinLog.Split(',').Select(a => a.Trim()).Contains(p_str_aplicacion, StringComparer.OrdinalIgnoreCase);
        }

        public bool f_bol_permitirRegistrarLog(string p_str_aplicacion)
        {
            return f_bol_permitirLog(p_str_aplicacion);
        }

        /// <summary>Writes an error the app reports to the request log, marked failed.</summary>
        public bool RegistrarLog(RegistrarErroresRequest p_obj_log)
        {
            IUtilizacionServicios obj_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();
            int int_idPeticion = obj_utilizacion.f_int_registrarPeticion(m_int_idUsuario, "[" + f_str_getUserIP() + "]",
                p_obj_log.modulo, p_obj_log.metodo, p_obj_log.mensaje);
            if (int_idPeticion == 0)
                return false;
            obj_utilizacion.s_marcarRespuestaPeticion(int_idPeticion, false, $"{respuesta.error}|{p_obj_log.mensaje}|{p_obj_log.detalle}");
            return true;
        }

        #endregion
    }
}
