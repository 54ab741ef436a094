using System;
using System.Collections.Generic;
using System.Data;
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
            throw new NotImplementedException();
        }

        public ArchivoModel f_obj_generarArchivoTemporal(byte[] p_bte_archivo, string p_str_nombre)
        {
            throw new NotImplementedException();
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
            throw new NotImplementedException();
        }

        public string f_str_crearYalamacenarTxt(string p_str_nombre, string p_str_ruta, string p_str_contenido, bool p_bol_agregar)
        {
            throw new NotImplementedException();
        }

        public string f_str_leerArchivoTxt(string p_str_ruta, out string p_str_error)
        {
            throw new NotImplementedException();
        }

        public string f_str_leerArchivoTxt(string p_str_ruta, out string p_str_error, bool p_bol_borrar)
        {
            throw new NotImplementedException();
        }

        public bool f_bol_copiarArchivo(string p_str_origen, string p_str_carpetaDestino, out string p_str_rutaDestino)
        {
            throw new NotImplementedException();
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

        /// <summary>
        /// The main file of a record as base64: the first file, by name, of
        /// {PathSammweb}/archivos/{tabla}/{id}/principal/; "" when it has none.
        /// </summary>
        public string f_str_base64ArchivoPrincipal(string p_str_tabla, int p_int_id)
        {
            string t_str_carpeta = System.IO.Path.Combine(PathSammweb ?? "", "archivos", p_str_tabla, p_int_id.ToString(), "principal");
            string t_str_archivo = System.IO.Directory.Exists(t_str_carpeta)
                ? System.IO.Directory.GetFiles(t_str_carpeta).OrderBy(x => x, StringComparer.Ordinal).FirstOrDefault() : null;
            return t_str_archivo == null ? "" : Convert.ToBase64String(System.IO.File.ReadAllBytes(t_str_archivo));
        }
    }
}
