/*
 * Holds the credentials and calling-app details posted to the login endpoint.
 */
namespace Models
{
    public class LoginRequest
    {
        public string Username { get; set; }
        public string Password { get; set; }
        public string app { get; set; }
        public string version { get; set; }
        public string idDispositivo { get; set; }
    }
}
