using samcore.Modelos.Utilitario;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.CertificadoValor;
using System;

namespace SAMMAPI.Controllers.Mantenimiento
{
    /// <summary>
    /// Interfaz con los servicios CRUD de CertificadoValor.
    /// </summary>
    interface ICertificadoValor
    {
        /// <summary>
        /// Consulta certificados por filtros
        /// </summary>
        /// <param name="p_obj_consulta"></param>
        /// <returns></returns>
        CertificadoValorConsultaPaginadaDTO f_obj_consultar(CertificadoValorConsultaDTO p_obj_consulta);

        /// <summary>
        /// Descarga un zip de todos los certificados incluidos en la consulta
        /// </summary>
        /// <param name="p_obj_consulta"></param>
        /// <returns></returns>
        ArchivoModel f_obj_descargarZip(CertificadoValorConsultaDTO p_obj_consulta);

        /// <summary>
        /// Actualiza un solo registro
        /// </summary>
        /// <param name="p_str_json">JSON</param>
        /// <returns>String con el resultado de la solicitud</returns>
        string f_str_actualizarCertificadoValor(string p_str_json);

        /// <summary>
        /// Busca un ID especifico
        /// </summary>
        /// <param name="id">Integer</param>
        /// <returns>CertificadoValorDTO</returns>
        CertificadoValorDTO f_obj_consultarCertificadoValor(int id);

        /// <summary>
        /// Busca el archivo de un certificadoValor
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        ArchivoModel f_obj_consultarCertificadoValorArchivo(int id);

        /// <summary>
        /// Busca todos los registros
        /// </summary>
        /// <returns>JSON</returns>
        string f_str_consultarCertificadoValores();

        /// <summary>
        /// Agregar un registro
        /// </summary>
        /// <param name="p_str_json"></param>
        /// <returns>Resultado de la solicitud</returns>
        string f_str_agregarCertificadoValor(string p_str_json);

        /// <summary>
        /// Agrega un registro con archivo
        /// </summary>
        /// <param name="p_obj_certificado"></param>
        /// <param name="p_obj_archivo"></param>
        /// <returns></returns>
        BaseResponse f_str_agregarCertificadoValor(CertificadoValorDTO p_obj_certificado, ArchivoBaseModel p_obj_archivo);

        /// <summary>
        /// Actualiza el archivo de un certificadoValor
        /// </summary>
        /// <param name="id"></param>
        /// <param name="p_obj_archivo"></param>
        /// <returns></returns>
        BaseResponse f_str_actualizarCertificadoValorArchivo(int id, ArchivoBaseModel p_obj_archivo);

        /// <summary>
        /// Borra un solo registro
        /// </summary>
        /// <param name="id">Integer</param>
        /// <returns>Resultado</returns>
        string f_str_eliminarCertificadoValor(int id);
    }
}
