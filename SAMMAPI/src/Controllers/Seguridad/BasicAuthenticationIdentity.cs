/*
 * A GenericIdentity of type "Basic" that also carries the password, which is later read as a
 * password or a session key.
 */
using System.Security.Principal;

namespace Controllers.Seguridad {
    public class BasicAuthenticationIdentity : GenericIdentity
    {
        public string Password { get; set; }

        public BasicAuthenticationIdentity(string name, string password) : base(name, "Basic")
        {
            Password = password;
        }
    }
}
