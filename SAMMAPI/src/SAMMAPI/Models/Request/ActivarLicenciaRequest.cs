/*
 * Carries the serial to activate, the previous serial and swl.
 */
namespace SAMMAPI.Models.Request
{
    public class ActivarLicenciaRequest
    {
        public string Serial { get; set; }
        public string SerialAnterior { get; set; }
        public string swl { get; set; }
    }
}
