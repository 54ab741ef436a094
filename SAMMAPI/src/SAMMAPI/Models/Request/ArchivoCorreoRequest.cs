/*
 * Carries one mail attachment: its file name and base64 content.
 */
namespace SAMMAPI.Models.Request
{
    public class ArchivoCorreoRequest
    {
        public string Nombre { get; set; }
        public string Base64 { get; set; }
    }
}
