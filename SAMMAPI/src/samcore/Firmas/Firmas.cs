/*
 * Stores and reads signature images in gen_firma, each tied to a record by table name and id. The
 * technical report path parses the app's JSON and decodes the image through the file service. It
 * then delegates to the full f_str_firmarObjeto and turns any result other than "ok|id" into an
 * exception. f_str_firmarObjeto can first deactivate the record's active signatures. It then
 * inserts the new one with the configured serial as uid.
 */
using System;
using System.Configuration;
using System.Data;
using System.Web;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;
using samcore.Modelos.Utilitario;

namespace samcore
{
    public class Firmas : IFirmas
    {
        private readonly string m_str_eid;
        private readonly int m_int_idUsuario;

        public Firmas(string p_str_eid, int p_int_idUsuario)
        {
            m_str_eid = p_str_eid;
            m_int_idUsuario = p_int_idUsuario;
        }

        public string f_str_firmarReporteTecnico(string p_str_request)
        {
            JObject l_job_reporte = JObject.Parse(p_str_request);
            // A missing id_reporte gives 0, which the check below rejects together with an empty
            // image or encoding.
            int l_int_idReporte = l_job_reporte["id_reporte"]?.Value<int>() ?? 0;
            JObject l_job_firma = l_job_reporte["firma"] as JObject;
            string l_str_firma = l_job_firma?["firma"]?.ToString() ?? "";
            string l_str_codificacion = l_job_firma?["codificacion"]?.ToString() ?? "";
            if (l_int_idReporte <= 0 || l_str_firma == "" || l_str_codificacion == "")
            {
                throw new ApplicationException("schema|Se requieren id_reporte y firma (firma, codificacion)");
            }
            // The date defaults to now. A fechaFirma that is present but unparsable makes TryParse
            // set it to DateTime.MinValue instead.
            DateTime l_dat_fecha = DateTime.Now;
            if (!string.IsNullOrEmpty(l_job_reporte["fechaFirma"]?.ToString()))
            {
                DateTime.TryParse(l_job_reporte["fechaFirma"].ToString(), out l_dat_fecha);
            }
            byte[] l_bte_firma = FabricaArchivo.f_obj_obtenerArchivo().f_bte_decodificarArchivo(l_str_firma, l_str_codificacion);
            // The table name is the data class's type name. Earlier signatures stay active because
            // replace is false, and the signature code is "appsamm".
            string l_str_resultado = f_str_firmarObjeto(l_int_idReporte, typeof(capadatos.samm_datos.ort_reporteTecnico).Name, "", l_bte_firma, false, "appsamm", l_job_firma["formato"]?.ToString() ?? "", l_dat_fecha);
            if (!l_str_resultado.StartsWith("ok|"))
            {
                throw new ApplicationException(l_str_resultado);
            }
            return l_str_resultado;
        }

        public ArchivoModel f_obj_obtenerFirmaXId(int p_int_idFirma)
        {
            gen_firma l_obj_firma = new gen_firma(p_int_idFirma, m_int_idUsuario);
            // An id of 0 or no stored bytes means there is nothing to return.
            if (l_obj_firma.a_int_id == 0 || l_obj_firma.a_str_archivobinario == null)
            {
                return null;
            }
            // The MIME type is derived from the extension of the stored name, which
            // f_str_extension added when the signature was saved.
            return new ArchivoModel
            {
                Nombre = l_obj_firma.a_str_firma,
                Descripcion = l_obj_firma.a_str_tabla + " " + l_obj_firma.a_int_idobjeto,
                TipoArchivo = MimeMapping.GetMimeMapping(l_obj_firma.a_str_firma),
                Contenido = l_obj_firma.a_str_archivobinario
            };
        }

        public string f_str_firmarObjeto(int p_int_idObjeto, string p_str_tabla, string p_str_nombre, byte[] p_bte_firma)
        {
            // Short form: earlier signatures are kept, there is no code and no file type (so no
            // extension), and the date is now.
            return f_str_firmarObjeto(p_int_idObjeto, p_str_tabla, p_str_nombre, p_bte_firma, false, "", "", DateTime.Now);
        }

        public string f_str_firmarObjeto(int p_int_idObjeto, string p_str_tabla, string p_str_nombre, byte[] p_bte_firma, bool p_bol_reemplazar, string p_str_aplicacion, string p_str_tipoArchivo, DateTime p_dat_fecha)
        {
            if (p_bol_reemplazar)
            {
                // The table name passes through f_str_AsegurarSQL before going into the filter,
                // and only active signatures of this record are fetched.
                DataTable l_dtt_anteriores = gen_firma.f_dttgen_firmas("active = 1 and tabla = '" + MiscelaneaBD.f_str_AsegurarSQL(p_str_tabla, false) + "' and idobjeto = " + p_int_idObjeto, "", "id", m_str_eid);
                foreach (DataRow l_dtr_anterior in l_dtt_anteriores.Rows)
                {
                    // Stops at the first failed deactivation; earlier ones stay deactivated and no
                    // new signature is inserted.
                    string l_str_error = gen_firma.f_strActivarXID(l_dtr_anterior["id"].ToString(), "0", m_int_idUsuario, null);
                    if (l_str_error != "") return "error|" + l_str_error;
                }
            }

            // Without a name the file is named table_id: report 15 with format "image/png" gives
            // "ort_reporteTecnico_15.png".
            gen_firma l_obj_firma = new gen_firma(m_int_idUsuario)
            {
                a_str_firma = (string.IsNullOrEmpty(p_str_nombre) ? p_str_tabla + "_" + p_int_idObjeto : p_str_nombre) + f_str_extension(p_str_tipoArchivo),
                a_str_firma_codigo = p_str_aplicacion,
                a_str_tabla = p_str_tabla,
                a_int_idobjeto = p_int_idObjeto,
                a_str_archivobinario = p_bte_firma,
                a_dat_fecha_fh = p_dat_fecha
            };
            // The uid is the installation serial from configuration, not the caller's, and
            // a_int_id is read after the insert as the new id.
            string l_str_resultado = l_obj_firma.f_strInsertar(ConfigurationManager.AppSettings["licencia"], m_str_eid);
            return l_str_resultado == "" ? "ok|" + l_obj_firma.a_int_id : "error|" + l_str_resultado;
        }

        /// <summary>".png" for "png" or "image/png", ".jpg" for jpeg; "" when no type is given.</summary>
        private static string f_str_extension(string p_str_tipoArchivo)
        {
            // For example, " IMAGE/JPEG " becomes "image/jpeg", then "jpeg", then ".jpg"; other
            // types pass through, so "pdf" gives ".pdf".
            string l_str_tipo = (p_str_tipoArchivo ?? "").Trim().ToLowerInvariant();
            if (l_str_tipo.Contains("/")) l_str_tipo = l_str_tipo.Substring(l_str_tipo.IndexOf('/') + 1);
            if (l_str_tipo == "jpeg") l_str_tipo = "jpg";
            return l_str_tipo == "" ? "" : "." + l_str_tipo;
        }
    }
}
