using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using Controllers.Miscelanea;

namespace Controllers.Servicios.Servicio
{
    public partial class Servicio : IServicio
    {
        /// <summary>
        /// Permite obtener la lista de chequeo de inicio de SAMM
        /// </summary>
        /// <returns>Devuelve un objeto en formato JSON con la lista de chequeo.</returns>
        public string f_str_obtenerChecklistInicio()
        {
            string result = a_servicios.f_jar_listaChequeoInicio().ToString();
            return result;
        }

        /// <summary>
        /// Permite registrar una lista de chequeo de SAMM
        /// </summary>
        /// <param name="p_str_request">Cadena de texto con el objeto JSON que contiene la información de la lista de chequeo.</param>
        /// <returns>Devuelve un objeto en formato JSON con el resultado del guardado.</returns>
        public string f_str_guardarChecklistInicio(String p_str_request)
        {
            // JObject.Parse throws on a body that is not a JSON object, so an array or a malformed
            // body fails before anything is saved.
            var strResult = a_servicios.f_str_guardarListaChequeoInicio(JObject.Parse(p_str_request));

            // An empty or null result from the store means success; any other text is treated as
            // the error message.
            if (!String.IsNullOrEmpty(strResult))
                throw new Exception($"error|{strResult}");

            // The success reply is built from an "ok|message" string, the same status-pipe-text
            // form used in the request log.
            return MiscelaneaWS.f_job_armarRespuestaExitosa("ok|Guardado exitoso").ToString();
        }


        /// <summary>
        /// Permite obtener todos los registros de checklists.
        /// </summary>
        /// <returns>Devuelve un objeto en formato JSON.</returns>
        public JArray f_jar_obtenerChecklists()
        {
            return a_servicios.f_jar_obtenerListasChequeo();
        }
    }
}
