using System;
using System.Configuration;
using System.IO;
using Newtonsoft.Json.Linq;
using samcore;

namespace Controllers.Servicios.Click
{
    /// <summary>
    /// The reports that the scheduling platform (Click) sends about the tasks and attachments of
    /// SAMM work orders:
    /// - {"Task": {CallID, Number, Status, Comment}} moves the document whose code is the CallID to
    ///   the state whose code is the task's Status (as the document's state changes allow it);
    /// - {"Attachment": {ExternalKey_SO, FileName, Body}} keeps Body (base64) as a file of the work
    ///   order whose code is ExternalKey_SO.
    /// The answer is "ok|..." when done, otherwise the reason; the transaction code is the task's
    /// "CallID-Number" or the attachment's "ExternalKey_SO/FileName".
    /// </summary>
    public class Reporte : IReporte
    {
        const string c_str_tablaOT = "doc_documento_ot";

        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        public Reporte(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public string f_str_reportar(string p_str_request, out string p_str_codigo)
        {
            p_str_codigo = "";
            JObject t_job_peticion = JObject.Parse(p_str_request);
            if (t_job_peticion["Task"] is JObject t_job_tarea)
            {
                p_str_codigo = t_job_tarea["CallID"] + "-" + t_job_tarea["Number"];
                return f_str_reportarTarea(t_job_tarea);
            }
            if (t_job_peticion["Attachment"] is JObject t_job_adjunto)
            {
                p_str_codigo = t_job_adjunto["ExternalKey_SO"] + "/" + t_job_adjunto["FileName"];
                return f_str_reportarAdjunto(t_job_adjunto);
            }
            return "error|La petición no trae Task ni Attachment";
        }

        private string f_str_reportarTarea(JObject p_job_tarea)
        {
            string t_str_codigo = (string)p_job_tarea["CallID"] ?? "";
            string t_str_estado = (string)p_job_tarea["Status"] ?? "";
            IDocumentoServicio t_obj_servicio = FabricaDocumentos.obtenerDocumentoServicio(m_int_idUsuario, m_str_eid, m_str_uid);
            string t_str_documento = t_obj_servicio.f_str_buscarDocumentoXcod(t_str_codigo);
            if (t_str_documento == "")
                return "noexist|No existe un documento con el código " + t_str_codigo;

            int t_int_guion = t_str_documento.LastIndexOf('-');
            int t_int_idHistoria = 0;
            string t_str_res = t_obj_servicio.f_str_cambiarEstadoDocumento(t_str_documento.Substring(0, t_int_guion), t_str_documento.Substring(t_int_guion + 1), "",
                (string)p_job_tarea["Comment"] ?? "", t_str_estado, t_str_codigo, "", null, ref t_int_idHistoria);
            return t_str_res == "" ? "ok|" + t_str_documento + "|" + t_str_estado : t_str_res;
        }

        private string f_str_reportarAdjunto(JObject p_job_adjunto)
        {
            string t_str_codigo = (string)p_job_adjunto["ExternalKey_SO"] ?? "";
            string t_str_nombre = (string)p_job_adjunto["FileName"] ?? "";
            int t_int_idOT = new ConsultaBD().f_int_buscarValor("documento_codigo", t_str_codigo, "doc_documento");
            if (t_int_idOT == 0)
                return "noexist|No existe un documento con el código " + t_str_codigo;

            string t_str_carpeta = Path.Combine(ConfigurationManager.AppSettings["ubicacionSitioPrincipal"] ?? "", "archivos", c_str_tablaOT, t_int_idOT.ToString());
            string t_str_res = FabricaArchivo.f_obj_obtenerArchivo().f_str_cargarArchivo(t_int_idOT, c_str_tablaOT, "Archivo de Click", (string)p_job_adjunto["Body"] ?? "",
                t_str_nombre, t_str_carpeta, false, m_int_idUsuario, m_str_uid, m_str_eid);
            return t_str_res == "" ? "ok|" + t_str_nombre : t_str_res;
        }
    }
}
