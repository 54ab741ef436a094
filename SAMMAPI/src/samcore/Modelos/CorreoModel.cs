using System.Collections.Generic;

namespace samcore.Modelos
{
    /// <summary>
    /// Un correo a enviar por INotificacion. El cuerpo viaja en base64 (HTML), como lo arman los
    /// llamadores (samm_logica.Miscelanea.f_str_stringToBase64, EnviarCorreoRequest.Cuerpo).
    /// </summary>
    public class CorreoModel
    {
        /// <summary>Regla gen_envioCorreo que elige el remitente; 0 = remitente por defecto.</summary>
        public int m_int_idEnvioCorreo { get; set; }
        public string m_str_asunto { get; set; }
        public string m_str_cuerpo { get; set; }
        public List<string> m_str_receptores { get; set; }
        public List<string> m_str_bcc { get; set; }
        public string m_str_responderA { get; set; }
        public List<ArchivoCorreoModel> m_str_archivos { get; set; }
        /// <summary>Identificador con el que se subieron archivos temporales (nombre__identificador.ext).</summary>
        public string m_str_identificadorArchivos { get; set; }
    }

    /// <summary>Adjunto de un correo: nombre del archivo y contenido en base64.</summary>
    public class ArchivoCorreoModel
    {
        public string m_str_nombre { get; set; }
        public string m_str_base64 { get; set; }
    }
}
