/*
 * Carries one mail to send: two ids, the recipients and blind copies, a reply-to address, subject,
 * body, an attachments identifier and a list of ArchivoCorreoRequest files.
 */
using System.Collections.Generic;

namespace SAMMAPI.Models.Request
{
    public class EnviarCorreoRequest
    {
        public int IdEnvioCorreo { get; set; }
        public int IdRegistroEnvio { get; set; }
        public List<string> Receptores { get; set; }
        public List<string> Bcc { get; set; }
        public string ResponderA { get; set; }
        public string Asunto { get; set; }
        public string Cuerpo { get; set; }
        public string IdentificadorArchivos { get; set; }
        public List<ArchivoCorreoRequest> Archivos { get; set; }
    }
}
