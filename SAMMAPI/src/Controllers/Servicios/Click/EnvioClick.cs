/*
 * Sends integration confirmations to a remote REST service and records each call in the
 * usage-tracking service. s_envioConfirmacion pulls identifiers out of an incoming JSON request
 * through f_str_dato and builds one of three JSON bodies, depending on the confirmation type. It
 * then POSTs that body with Basic authentication to an endpoint read from application settings.
 * The request is registered before sending, and the outcome, HTTP status code and body are
 * attached to that same request id afterwards. m_str_endPoint carries the endpoint from body
 * selection to sending, so the selection must run first.
 */
using Controllers.Miscelanea;
using Controllers.Seguridad;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using System;
using System.Configuration;
using System.IO;
using System.Net;
using System.Text;

namespace Controllers.Servicios.Click
{
    public class EnvioClick : IEnvioClick
    {
        #region | PROPIEDADES |

        /// <summary>
        /// Endpoint chosen per call in s_envioConfirmacion from the confirmation type; the instance
        /// keeps whichever endpoint was used last.
        /// </summary>
        private string m_str_endPoint { get; set; }

        /// <summary>
        /// user:password text built once in the constructor and Base64-encoded only when the
        /// Authorization header is added.
        /// </summary>
        private string m_str_usuarioRest { get; set; }

        public string m_str_mensaje { get; set; }

        public EnvioClick()
        {
            // String concatenation treats a missing setting (null) as empty, so this never throws;
            // with both settings absent the value is just ":".
            m_str_usuarioRest = ConfigurationManager.AppSettings["userClick"] + ":" + ConfigurationManager.AppSettings["passwordClick"];
        }

        #endregion

        #region | METODOS |

        /// <summary>
        /// Selects the field f_str_dato extracts: CallID and Number come from the Task object,
        /// FileName and ExternalKey_SO from the Attachment object.
        /// </summary>
        private enum m_enu_datosConfirma
        {
            DAT_CALLID = 0,
            DAT_NUMBER = 1,
            DAT_FILE = 2,
            DAT_URLSO = 3
        }

        /// <summary>
        /// Parses the whole request on every call, so one confirmation body parses it once per
        /// field it needs. If Task or Attachment is absent, SelectToken returns null and the
        /// following ToString throws, which propagates to s_envioConfirmacion's caller.
        /// </summary>
        private string f_str_dato(m_enu_datosConfirma enuDato, string strPeticion)
        {
            string datoReturn = "";
            var job_peticion = JObject.Parse(strPeticion);
            switch (enuDato)
            {
                case m_enu_datosConfirma.DAT_CALLID:
                    datoReturn = job_peticion.SelectToken("Task").SelectToken("CallID").ToString();
                    break;
                case m_enu_datosConfirma.DAT_NUMBER:
                    datoReturn = job_peticion.SelectToken("Task").SelectToken("Number").ToString();
                    break;
                case m_enu_datosConfirma.DAT_FILE:
                    datoReturn = job_peticion.SelectToken("Attachment").SelectToken("FileName").ToString();
                    break;
                case m_enu_datosConfirma.DAT_URLSO:
                    datoReturn = job_peticion.SelectToken("Attachment").SelectToken("ExternalKey_SO").ToString();
                    break;
            }

            // JsonConvert.ToString returns the value as a quoted, escaped JSON string, and the
            // Substring drops the outer quotes. For example, ab"c becomes "ab\"c", then ab\"c,
            // which is safe to splice between the quotes of the hand-built body.
            string l_str_json = JsonConvert.ToString(datoReturn);
            return l_str_json.Substring(1, l_str_json.Length - 2);
        }

        /// <summary>
        /// Realiza la confirmación de recibido en Click.
        /// </summary>
        public void s_envioConfirmacion(m_tipoConfirmacion p_tipo, string p_strPeticion)
        {
            string l_str_mensaje = "";
            string l_str_peticion = "";

            // Each branch sets both the body and the endpoint; a type matching no branch leaves
            // the body empty.
            if (p_tipo == m_tipoConfirmacion.CONF_SERVICIO)
            {
                // Marks the task, identified by CallID and Number, as integrated. The values go
                // into the JSON text escaped as string content.
                l_str_peticion = "{\"Task\": {" +
                                    "\"@Update\": true," +
                                    "\"@objectType\": \"Task\"," +
                                    "\"CallID\": \"" + f_str_dato(m_enu_datosConfirma.DAT_CALLID, p_strPeticion) + "\"," +
                                    "\"Number\": \"" + f_str_dato(m_enu_datosConfirma.DAT_NUMBER, p_strPeticion) + "\"," +
                                    "\"Integrated\": true" +
                                "}," +
                                "\"TaskRequestedProperties\":[\"CallID\",\"Number\"],\"ReturnSchedulingError\": true}";

                m_str_endPoint = ConfigurationManager.AppSettings["urlConfirmaServicioClick"];
            }
            else if (p_tipo == m_tipoConfirmacion.CONF_IMAGEN)
            {
                // Image confirmation sends a single Update operation on an Attachment identified
                // by ExternalKey_SO and FileName, with the batch flags OneTransaction and
                // ContinueOnError set.
                l_str_peticion = "{\"Operations\": [{\"Action\": \"Update\",\"Object\":" +
                                    "{\"@objectType\": \"Attachment\"," +
                                    "\"@createOrUpdate\": true," +
                                    "\"Key\": -1," +
                                    "\"ExternalKey_SO\": \"" + f_str_dato(m_enu_datosConfirma.DAT_URLSO, p_strPeticion) + "\"," +
                                    " \"FileName\": \"" + f_str_dato(m_enu_datosConfirma.DAT_FILE, p_strPeticion) + "\"," +
                                    "\"Integrated\": true" +
                                "}}]," +
                                "\"OneTransaction\": true," +
                                "\"ContinueOnError\": true" +
                                "}";

                m_str_endPoint = ConfigurationManager.AppSettings["urlConfirmaArchivoClick"];
            }
            else if (p_tipo == m_tipoConfirmacion.CONF_COMPLETO)
            {
                // Same Task update as CONF_SERVICIO plus CompletedImages, and it goes to the same
                // service endpoint.
                l_str_peticion = "{\"Task\": {\"@Update\": true,\"@objectType\": \"Task\"," +
                                    "\"CallID\": \"" + f_str_dato(m_enu_datosConfirma.DAT_CALLID, p_strPeticion) + "\"," +
                                    "\"Number\": \"" + f_str_dato(m_enu_datosConfirma.DAT_NUMBER, p_strPeticion) + "\"," +
                                    "\"Integrated\": true," +
                                    "\"CompletedImages\": true" +
                                "}," +
                                "\"TaskRequestedProperties\":[\"CallID\",\"Number\"],\"ReturnSchedulingError\": true}";

                m_str_endPoint = ConfigurationManager.AppSettings["urlConfirmaServicioClick"];
            }

            if(l_str_mensaje == "")
            {
                bool l_bol_resultado = false;

                int? l_int_codigoRetorno = null;

                IUtilizacionServicios l_usa_utilizacion = FabricaUtilizacionServicios.f_obtenerUtilizacionServicios();

                // The returned id ties this registration to the result recorded at the end; the
                // description combines the caller's IP and the target endpoint.
                int l_int_idPeticion = l_usa_utilizacion.f_int_registrarPeticion(new Usuario().m_int_idUsuario, "[" + MiscelaneaWS.f_str_getUserIP() + "] [" + m_str_endPoint + "]", "ClickSoftware", "s_envioConfirmacion", l_str_peticion);

                string l_str_responseValue = string.Empty;

                // ContentLength must be the UTF-8 byte count rather than the character count, so
                // that non-ASCII text is sized correctly; StreamWriter also writes UTF-8 by
                // default, so both agree.
                var cadenaTexto = Encoding.UTF8.GetBytes(l_str_peticion);

                // ServicePointManager is process-wide, so this forces TLS 1.2 for every later
                // request in the application, not just this one.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;

                var request = WebRequest.Create(m_str_endPoint);
                request.ContentType = "application/json; charset=utf-8";
                request.Method = "POST";
                request.ContentLength = cadenaTexto.Length;
                // The header value is Base64 of the user:password bytes in Encoding.Default, while
                // the body itself is UTF-8.
                request.Headers.Add("Authorization", "Basic " + Convert.ToBase64String(Encoding.Default.GetBytes(m_str_usuarioRest)));

                // The server is asked for gzip or deflate, and the response is decompressed
                // automatically.
                request.Headers.Add("Accept-Encoding", "gzip, deflate");
                request.UseDefaultCredentials = false;
                ((HttpWebRequest)request).AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;

                // The body is written before the try block below, so an exception while opening or
                // writing the request stream reaches the caller and nothing is recorded for the
                // registered request.
                using (var stream = new StreamWriter(request.GetRequestStream()))
                {
                    stream.Write(l_str_peticion);
                    stream.Flush();
                    stream.Close();
                }

                // l_bol_resultado becomes true only when a response is fully read; HTTP error
                // statuses arrive as a WebException instead.
                try
                {
                    using (WebResponse response = request.GetResponse())
                    {
                        using (Stream strReader = response.GetResponseStream())
                        {
                            if (strReader != null)
                            {
                                // The body arrives already decompressed by the request.
                                using (MemoryStream decompressedFileStream = new MemoryStream(ReadFullyStream(strReader)))
                                {
                                    using (StreamReader objReader = new StreamReader(decompressedFileStream))
                                    {
                                        l_str_responseValue = objReader.ReadToEnd();
                                    }
                                }
                            }
                            // Status code for the success path, e.g. 200.
                            l_int_codigoRetorno = (int?)((HttpWebResponse)response)?.StatusCode;
                        }
                    }

                    l_bol_resultado = true;
                }
                catch (WebException ex)
                {
                    // A failure with no response, such as a connection error, leaves the body
                    // empty and the status code null.
                    if (ex.Response != null)
                    {
                        var exResponse = (HttpWebResponse)ex.Response;
                        // Error bodies are read as plain text.
                        l_str_responseValue = new StreamReader(exResponse?.GetResponseStream())?.ReadToEnd();
                        l_int_codigoRetorno = ((int)exResponse.StatusCode);
                    }
                }
                catch (Exception e)
                {
                    // Any other exception is recorded with its message and no status code.
                    l_str_responseValue = "Error en SAMM: " + e.Message;
                }

                // Records a text like "StatusCode:200 | Body:{...}"; a null code prints as empty,
                // giving "StatusCode: | Body:".
                l_usa_utilizacion.s_marcarRespuestaPeticion(l_int_idPeticion, l_bol_resultado, string.Format("StatusCode:{0} | Body:{1}", l_int_codigoRetorno, l_str_responseValue), false, SAMMAPI.Global.g_int_idPeticion.ToString());
            }
        }

        /// <summary>
        /// Reads in 16 KB chunks until Read returns 0, so it works for streams of unknown length;
        /// ToArray returns exactly the bytes read, and an empty stream gives an empty array.
        /// </summary>
        public static byte[] ReadFullyStream(Stream input)
        {
            byte[] buffer = new byte[16 * 1024];
            using (MemoryStream ms = new MemoryStream())
            {
                int read;
                while ((read = input.Read(buffer, 0, buffer.Length)) > 0)
                {
                    ms.Write(buffer, 0, read);
                }
                return ms.ToArray();
            }
        }

        /// <summary>
        /// Requests credentials from the urlTokenClick endpoint with Basic authentication. On
        /// success it writes the response body into the ref parameter and returns an empty string;
        /// otherwise it returns an error message.
        /// </summary>
        private string f_str_consultarCredencialesClick(int p_int_contador, ref string p_str_credencialesClick)
        {
            string l_str_respuesta = "";

            try
            {
                string l_str_tokenURL = ConfigurationManager.AppSettings["urlTokenClick"];
                string usuario = ConfigurationManager.AppSettings["userClick"];
                string password = ConfigurationManager.AppSettings["passwordClick"];

                // Missing settings return a message at once, without sending a request or
                // retrying.
                if (string.IsNullOrEmpty(l_str_tokenURL) || string.IsNullOrEmpty(usuario) || string.IsNullOrEmpty(password))
                {
                    return "Las credenciales del token para el AWS son vacias o null";
                }

                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(l_str_tokenURL);

                string l_str_userPassencode = usuario + ":" + password;
                l_str_userPassencode = Convert.ToBase64String(Encoding.Default.GetBytes(l_str_userPassencode));
                request.Headers["Authorization"] = "Basic " + l_str_userPassencode;

                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
                var response = (HttpWebResponse)request.GetResponse();
                Stream str = response.GetResponseStream();
                StreamReader sr = new StreamReader(str, Encoding.UTF8);

                using (Stream respStream = response.GetResponseStream())
                using (StreamReader sYS = new StreamReader(respStream))
                    p_str_credencialesClick = sYS.ReadToEnd();

                response.Close();
            }
            catch (Exception e)
            {
                // Retries by recursion on a by-value counter. Starting at 0, failures raise it to
                // 1, 2 and 3 and retry each time; at 4 it stops, so there are four attempts in
                // total and only the last exception's message is returned.
                p_int_contador = p_int_contador + 1;

                if (p_int_contador <= 3)
                {
                    l_str_respuesta = f_str_consultarCredencialesClick(p_int_contador, ref p_str_credencialesClick);
                }
                else
                {
                    l_str_respuesta = "Error f_str_consultarCredencialesClick: " + e.Message;
                }
            }

            return l_str_respuesta;
        }

        #endregion
    }
}
