using System;
using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.CertificadoValor
{
    /// <summary>
    /// DTO de entrada para consulta de certificados por origen multiple.
    /// </summary>
    public class CertificadoValorConsultaDTO
    {
        /// <summary>
        /// Each entry names one origin with its ids and the related tables to search through.
        /// </summary>
        public List<CertificadoValorConsultaTablaDTO> tablas { get; set; }
        public DateTime? fechaEmisionDesde { get; set; }
        public DateTime? fechaEmisionHasta { get; set; }
        public string certificado { get; set; }
        public string estadoCertificado { get; set; }
        /// <summary>
        /// Page number; the example starts it at 1 together with tamanoPagina 20.
        /// </summary>
        public int pagina { get; set; }
        public int tamanoPagina { get; set; }
    }

    /// <summary>
    /// Detalle de cada origen y sus foraneas para la consulta de certificados.
    /// </summary>
    public class CertificadoValorConsultaTablaDTO
    {
        public string origen { get; set; }
        public List<int> idsOrigen { get; set; }
        /// <summary>
        /// May be empty, as the example's second origin shows, meaning no related tables for that
        /// origin.
        /// </summary>
        public List<string> foraneas { get; set; }
    }

    /// <summary>
    /// Cada elemento retornado por consultarCertificado.
    /// </summary>
    public class CertificadoValorConsultaItemDTO
    {
        public int id { get; set; }
        public int id_certificadoValor { get; set; }
        public int id_certificadoConfiguracion { get; set; }
        public int id_certificado { get; set; }
        /// <summary>
        /// Nullable because a value row may have no attached file.
        /// </summary>
        public int? id_archivo { get; set; }
        public int idObjeto { get; set; }
        public string tabla { get; set; }
        public string certificado { get; set; }
        public string objeto { get; set; }
        public string unidad { get; set; }
        public string categoria { get; set; }
        public string alcance { get; set; }
        public DateTime? fechaCertificado { get; set; }
        public DateTime? fechaVencimiento { get; set; }
        /// <summary>
        /// Nullable, like the dates, so a row without a due date can leave it unset.
        /// </summary>
        public int? diasFaltantes { get; set; }
        public string estadoCertificado { get; set; }
    }

    /// <summary>
    /// Respuesta encapsulada con metadata de paginación.
    /// </summary>
    public class CertificadoValorConsultaPaginadaDTO
    {
        public int pagina { get; set; }
        public int tamanoPagina { get; set; }
        public int totalRegistros { get; set; }
        /// <summary>
        /// In the example, 2 records with page size 20 give a single page.
        /// </summary>
        public int totalPaginas { get; set; }
        public List<CertificadoValorConsultaItemDTO> datos { get; set; }
    }

    /// <summary>
    /// DTO de entrada/salida para la entidad equ_certificadoValor.
    /// </summary>
    public class CertificadoValorDTO
    {
        public int? id { get; set; }
        public string certificadoValor { get; set; }
        public string certificadoValor_codigo { get; set; }
        public int? id_certificadoConfiguracion { get; set; }
        public DateTime? fecha_fh { get; set; }
        /// <summary>
        /// Only the read example fills this; create and update examples leave it out.
        /// </summary>
        public string certificado_archivo { get; set; }
    }

    /// <summary>
    /// Cuerpo requerido por la regla de backend: listas dentro de DTO raíz.
    /// </summary>
    public class CertificadoValorListDTO
    {
        public List<CertificadoValorDTO> equ_certificadoValor { get; set; }
    }
}
