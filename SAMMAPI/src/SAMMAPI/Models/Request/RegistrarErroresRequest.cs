namespace SAMMAPI.Models.Request
{
    /// <summary>An error an app reports, for the request log.</summary>
    public class RegistrarErroresRequest
    {
        public string modulo { get; set; }
        public string metodo { get; set; }
        public string mensaje { get; set; }
        public string detalle { get; set; }
    }
}
