using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Certificado
{
    /// <summary>
    /// DTO de entrada/salida para la entidad equ_certificado.
    /// </summary>
    public class CertificadoDTO
    {
        public int? id { get; set; }
        public string certificado { get; set; }
        public string certificado_codigo { get; set; }
        public string componente { get; set; }
        public string unidad { get; set; }
        public string categoria { get; set; }
        public string alcance { get; set; }
        /// <summary>
        /// Nullable, so an omitted value stays distinct from zero days.
        /// </summary>
        public int? dias { get; set; } 
        public string estandaresAplicables { get; set; }
        public string observaciones { get; set; }
    }

    /// <summary>
    /// Cuerpo requerido por la regla de backend: listas dentro de DTO raíz.
    /// </summary>
    public class CertificadoListDTO
    {
        /// <summary>
        /// Create and update bodies must nest the rows under this key; a bare array does not match
        /// this wrapper shape.
        /// </summary>
        public List<CertificadoDTO> equ_certificado { get; set; }
    }
}
