using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using samcore.Modelos.Utilitario;

namespace samcore
{
    public partial class Archivo : IArchivo
    {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        public string PathSammweb { get; set; }
        public string UriSammweb { get; set; }

        public Archivo()
        {
        }

        public Archivo(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public string f_str_cargarArchivo(int p_int_id, string p_str_tabla, string p_str_descripcion, string p_str_base64, string p_str_nombre, string p_str_ubicacion, bool p_bol_esPrincipal, int p_int_idUsuario, string p_str_uid, string p_str_eid)
        {
            throw new NotImplementedException();
        }

        public DataTable p_dtt_archivosXTabla(string p_str_tabla, int p_int_id)
        {
            throw new NotImplementedException();
        }

        public Task<List<ArchivoModel>> f_lst_obtenerArchivosXTablaAsync(string p_str_tabla, string p_str_id)
        {
            throw new NotImplementedException();
        }

        public ArchivoModel f_obj_obtenerArchivo(int p_int_idArchivo)
        {
            throw new NotImplementedException();
        }

        public ArchivoModel f_obj_obtenerImagenArchivo(string p_str_carpeta, string p_str_nombre)
        {
            string str_nombre = Path.GetFileName(p_str_nombre ?? "");
            string str_ruta = Path.Combine(PathSammweb ?? "", "archivos", p_str_carpeta, str_nombre);
            if (str_nombre == "" || !File.Exists(str_ruta))
                return null;
            return new ArchivoModel
            {
                Nombre = str_nombre,
                TipoArchivo = System.Web.MimeMapping.GetMimeMapping(str_nombre),
                Url = (UriSammweb ?? "") + "archivos/" + p_str_carpeta + "/" + Uri.EscapeDataString(str_nombre),
                Contenido = File.ReadAllBytes(str_ruta)
            };
        }

        public ArchivoModel f_obj_generarArchivoTemporal(byte[] p_bte_archivo, string p_str_nombre)
        {
            string str_carpeta = Path.Combine(PathSammweb ?? "", "archivos", "temp");
            Directory.CreateDirectory(str_carpeta);
            string str_nombre = Path.GetFileName(p_str_nombre);
            File.WriteAllBytes(Path.Combine(str_carpeta, str_nombre), p_bte_archivo);
            return new ArchivoModel { Nombre = str_nombre, Url = (UriSammweb ?? "") + "archivos/temp/" + Uri.EscapeDataString(str_nombre) };
        }

        public DataTable f_dtt_obtenerArchivoBase64(string p_str_carpeta, string p_str_tabla, int p_int_id, bool p_bol_soloPrincipal)
        {
            throw new NotImplementedException();
        }

        public void f_calcularTamanoArchivos()
        {
            throw new NotImplementedException();
        }

        public byte[] f_bte_decodificarArchivo(string p_str_base64, string p_str_tipo)
        {
            string str_base64 = p_str_base64 ?? "";
            int int_coma = str_base64.IndexOf(',');
            if (str_base64.StartsWith("data:") && int_coma > 0)
                str_base64 = str_base64.Substring(int_coma + 1);
            return Convert.FromBase64String(str_base64);
        }

        public string f_str_crearYalamacenarTxt(string p_str_nombre, string p_str_ruta, string p_str_contenido, bool p_bol_agregar)
        {
            try
            {
                string str_carpeta = Path.Combine(f_str_raiz(), f_str_rutaLocal(p_str_ruta));
                Directory.CreateDirectory(str_carpeta);
                string str_archivo = Path.Combine(str_carpeta, p_str_nombre);
                if (p_bol_agregar)
                    File.AppendAllText(str_archivo, p_str_contenido);
                else
                    File.WriteAllText(str_archivo, p_str_contenido);
                return "ok|" + str_archivo;
            }
            catch (Exception ex)
            {
                return "error|" + ex.Message;
            }
        }

        public string f_str_leerArchivoTxt(string p_str_ruta, out string p_str_error)
        {
            return f_str_leerArchivoTxt(p_str_ruta, out p_str_error, false);
        }

        public string f_str_leerArchivoTxt(string p_str_ruta, out string p_str_error, bool p_bol_borrar)
        {
            p_str_error = "";
            try
            {
                string str_texto = File.ReadAllText(p_str_ruta);
                if (p_bol_borrar)
                    File.Delete(p_str_ruta);
                return str_texto;
            }
            catch (Exception ex)
            {
                p_str_error = ex.Message;
                return "";
            }
        }

        public bool f_bol_copiarArchivo(string p_str_origen, string p_str_carpetaDestino, out string p_str_rutaDestino)
        {
            p_str_rutaDestino = "";
            try
            {
                Directory.CreateDirectory(p_str_carpetaDestino);
                p_str_rutaDestino = Path.Combine(p_str_carpetaDestino, Path.GetFileName(f_str_rutaLocal(p_str_origen)));
                File.Copy(p_str_origen, p_str_rutaDestino, true);
                return true;
            }
            catch (Exception ex)
            {
                p_str_rutaDestino = ex.Message;
                return false;
            }
        }

        public string f_str_guardarArchivo(string p_str_ruta, string p_str_tabla, int p_int_id, string p_str_descripcion, int p_int_idUsuario, string p_str_eid)
        {
            throw new NotImplementedException();
        }

        public string f_str_aislarArchivo(string p_str_ruta, string p_str_identificador)
        {
            throw new NotImplementedException();
        }

        public string f_str_restaurarNombreArchivo(string p_str_ruta, string p_str_identificador)
        {
            throw new NotImplementedException();
        }

        /// <summary>The site's folder on this machine: PathSammweb, else setting ubicacionSitioPrincipal.</summary>
        private string f_str_raiz()
        {
            return PathSammweb ?? System.Configuration.ConfigurationManager.AppSettings["ubicacionSitioPrincipal"] ?? "";
        }

        /// <summary>A path written with Windows separators, as the callers write them, for this machine.</summary>
        private static string f_str_rutaLocal(string p_str_ruta)
        {
            return (p_str_ruta ?? "").Replace('\\', Path.DirectorySeparatorChar);
        }

        /// <summary>
        /// The main file of a record as base64: the first file, by name, of
        /// {raiz}/archivos/{tabla}/{id}/principal/; "" when it has none.
        /// </summary>
        public string f_str_base64ArchivoPrincipal(string p_str_tabla, int p_int_id)
        {
            string t_str_carpeta = Path.Combine(f_str_raiz(), "archivos", p_str_tabla, p_int_id.ToString(), "principal");
            string t_str_archivo = Directory.Exists(t_str_carpeta)
                ? Directory.GetFiles(t_str_carpeta).OrderBy(x => x, StringComparer.Ordinal).FirstOrDefault() : null;
            return t_str_archivo == null ? "" : Convert.ToBase64String(File.ReadAllBytes(t_str_archivo));
        }
    }
}
