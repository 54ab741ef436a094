using SAMMAPI.Models.DTO.CertificadoConfiguracion;

namespace SAMMAPI.Controllers.Mantenimiento
{
    /// <summary>
    /// Interfaz con los servicios CRUD de CertificadoConfiguracion.
    /// </summary>
    interface ICertificadoConfiguracion
    {
        /// <summary>
        /// Actualiza un solo registro
        /// </summary>
        /// <param name="p_str_json">JSON</param>
        /// <returns>String con el resultado de la solicitud</returns>
        string f_str_actualizarCertificadoConfiguracion(string p_str_json);

        /// <summary>
        /// Busca un ID especifico
        /// </summary>
        /// <param name="id">Integer</param>
        /// <returns>CertificadoConfiguracionDTO</returns>
        CertificadoConfiguracionDTO f_obj_consultarCertificadoConfiguracion(int id);

        /// <summary>
        /// Busca todos los registros
        /// </summary>
        /// <returns>JSON</returns>
        string f_str_consultarCertificadoConfiguraciones();

        /// <summary>
        /// Agregar un registro
        /// </summary>
        /// <param name="p_str_json"></param>
        /// <returns>Resultado de la solicitud</returns>
        string f_str_agregarCertificadoConfiguracion(string p_str_json);

        /// <summary>
        /// Borra un solo registro
        /// </summary>
        /// <param name="id">Integer</param>
        /// <returns>Resultado</returns>
        string f_str_eliminarCertificadoConfiguracion(int id);
    }
}
