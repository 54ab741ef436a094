using System.Collections.Generic;
using Newtonsoft.Json.Linq;

namespace SAMMAPI.Models.DTO.Documentos
{
    /// <summary>
    /// Body of POST api/docs/solicitud: the service requests to create, each a record whose keys
    /// are column names of doc_documento and doc_documento_solicitud, and attributes that apply to
    /// every request that brings none of its own.
    /// </summary>
    public class DocumentosSolicitudDTO
    {
        public List<JObject> doc_documento_solicitud { get; set; }
        public List<JObject> atributos { get; set; }
    }
}
