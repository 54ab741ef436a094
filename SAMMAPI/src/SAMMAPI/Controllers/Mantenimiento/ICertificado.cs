using SAMMAPI.Models.DTO.Certificado;

namespace SAMMAPI.Controllers.Mantenimiento
{
    /// <summary>
    /// Interfaz con los servicios CRUD de Certificado.
    /// </summary>
    interface ICertificado
    {
        /// <summary>
        /// Actualiza un solo registro
        /// </summary>
        /// <param name="p_str_json">JSON</param>
        /// <returns>String con el resultado de la solicitud</returns>
        string f_str_actualizarCertificado(string p_str_json);

        /// <summary>
        /// Busca un ID especifico
        /// </summary>
        /// <param name="id">Integer</param>
        /// <returns>CertificadoDTO</returns>
        CertificadoDTO f_obj_consultarCertificado(int id);

        /// <summary>
        /// Busca todos los registros
        /// </summary>
        /// <returns>JSON</returns>
        string f_str_consultarCertificados();

        /// <summary>
        /// Agregar un registro
        /// </summary>
        /// <param name="p_str_json"></param>
        /// <returns>Resultado de la solicitud</returns>
        string f_str_agregarCertificado(string p_str_json);

        /// <summary>
        /// Borra un solo registro
        /// </summary>
        /// <param name="id">Integer</param>
        /// <returns>Resultado</returns>
        string f_str_eliminarCertificado(int id);
    }
}
