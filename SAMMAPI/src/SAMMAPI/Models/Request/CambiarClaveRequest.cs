/*
 * Carries a password change: the old password and the new one twice.
 */
namespace SAMMAPI.Models.Request
{
    public class CambiarClaveRequest
    {
        public string ClaveAntigua { get; set; }
        public string ClaveNueva { get; set; }
        public string ClaveNuevaConfirmacion { get; set; }
    }
}
