/*
 * Declares four text-returning operations, two of them taking an EnviarCorreoRequest, plus
 * FirebaseAppCreate, which returns nothing.
 */
using SAMMAPI.Models.Request;

namespace Controllers.Notificaciones
{
    public interface INotificaciones
    {
        void FirebaseAppCreate();
        string f_str_enviarCorreo(EnviarCorreoRequest request);
        string f_str_enviarCorreoGSuite(EnviarCorreoRequest request);
        string f_str_recordarContrasena(string data,string key);
        string f_str_enviarCorreoMasivo(int p_int_idEnvioCorreo);
    }
}
