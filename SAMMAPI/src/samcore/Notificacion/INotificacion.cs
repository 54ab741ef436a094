using samcore.Modelos;

namespace samcore.Notificacion
{
    /// <summary>
    /// Envío de correo con los datos del remitente guardados en gen_remitenteCorreo.
    /// </summary>
    public interface INotificacion
    {
        /// <summary>Envía por el servidor SMTP del remitente (no GSuite).</summary>
        respuesta f_enviarCorreo(CorreoModel p_obj_correo);

        /// <summary>Envía por el remitente marcado como GSuite.</summary>
        respuesta f_enviarCorreoGSuite(CorreoModel p_obj_correo);
    }
}
