/*
 * Declares the utility operations behind a controller: report and document PDFs, bulk reports,
 * attachments, resource text, temporary files, compressed logs, application logs and
 * stored-procedure runs. Most members take a single request string and return a string or JObject
 * rather than typed models, so callers parse the result themselves. Only the report-PDF lookup by
 * ids and the bulk-report start are asynchronous.
 */
using Newtonsoft.Json.Linq;
using System.Collections.Generic;
using System.Threading.Tasks;
using samcore.Modelos.ReportService;
using samcore.Modelos.Utilitario;
using SAMMAPI.Models.Request;

namespace Controllers.Utilitario
{
    public interface IUtilitario
    {
        string f_str_obtenerReportePDF(string p_str_request);

        Task<string> f_job_obtenerReportePdfSsrs(int idReporte, int idObjeto);

        string f_str_obtenerDocumentoPDF(string p_str_request);
        
        string f_str_reenviarPeticiones();

        string f_str_subirAdjunto(string p_str_request);

        string f_str_definiciones(string p_str_app);

        string f_str_ejecutarReporteMasivo(string p_str_request);

        string f_str_generarReporte(string p_str_request);

        Task<string> f_str_iniciarReporteMasivoAsync(string p_str_request);

        JObject f_job_calcularTamanoAdjuntos();

        JObject f_job_obtenerTextoRecurso(string p_str_archivo, string p_str_key);

        JObject f_job_obtenerRecursosXArchivo(string p_str_archivo);

        JObject f_job_obtenerAdjuntosXtabla(string p_str_tabla, string p_str_id);

        ArchivoModel f_obj_obtenerImagenReporteXNombre(string p_str_nombreImagen);

        void f_vd_logComprimir(string p_str_path, string fechaCompresion);

        void f_vd_eliminarTemp();

        string f_job_mostrarOrd();

        /// <summary>
        /// Overload of f_job_mostrarOrd that takes an infoBasica string; the call site's argument
        /// count picks which one runs.
        /// </summary>
        string f_job_mostrarOrd(string infoBasica);

        string f_str_estadoDescarga(string keyGen);

        string f_job_ejecutarSP(string p_str_nombreSP, string p_str_idUsuario);

        /// <summary>
        /// Adds name/value string pairs to the two-argument overload; a List allows a name to
        /// repeat.
        /// </summary>
        string f_job_ejecutarSP(string p_str_nombreSP, string p_str_idUsuario, List<KeyValuePair<string, string>> p_lst_parametros);

        string f_registrarLogAplicacion(RegistrarErroresRequest log);

        ArchivoModel f_obj_obtenerArchivoXId(int p_int_idArchivo);

        /// <summary>
        /// Takes the raw file bytes, a file name and an identifier, and reports its result as a
        /// JObject.
        /// </summary>
        JObject f_obj_subirArchivoTemporal(byte[] p_bte_archivo, string t_str_nombreArchivo, string p_str_identificador);

    }
}
