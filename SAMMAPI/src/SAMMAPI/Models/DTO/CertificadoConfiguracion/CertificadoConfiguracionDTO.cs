using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.CertificadoConfiguracion
{
    /// <summary>
    /// DTO de entrada/salida para la entidad equ_certificadoConfiguracion.
    /// </summary>
    public class CertificadoConfiguracionDTO
    {
        /// <summary>
        /// Null on create and set on update or read, so one DTO serves every direction.
        /// </summary>
        public int? id { get; set; }
        public string certificadoConfiguracion { get; set; }
        public string certificadoConfiguracion_codigo { get; set; }
        public int? id_certificado { get; set; }
        public string tabla { get; set; }
        public int? idObjeto { get; set; }
    }

    /// <summary>
    /// Cuerpo requerido por la regla de backend: listas dentro de DTO raíz.
    /// </summary>
    public class CertificadoConfiguracionListDTO
    {
        /// <summary>
        /// Requests wrap the rows in a root object under this key instead of sending a bare list;
        /// the key name matches the entity name.
        /// </summary>
        public List<CertificadoConfiguracionDTO> equ_certificadoConfiguracion { get; set; }
    }
}
