/*
 * Declares the file service. It uploads base64 content against a table record, lists and reads a
 * record's files, and builds temporary files. It also decodes content, writes and reads text
 * files, and copies and saves files on disk. The two properties locate the main site.
 */
using System.Collections.Generic;
using System.Data;
using System.Threading.Tasks;
using samcore.Modelos.Utilitario;

namespace samcore
{
    /// <summary>Files of the site: attachments of records, text files, temporary files.</summary>
    public interface IArchivo
    {
        /// <summary>Folder of the main site on this machine.</summary>
        string PathSammweb { get; set; }
        /// <summary>Address of the main site.</summary>
        string UriSammweb { get; set; }

        /// <summary>
        /// Takes user id, uid and eid per call, although the factory can also bind them to the
        /// instance.
        /// </summary>
        string f_str_cargarArchivo(int p_int_id, string p_str_tabla, string p_str_descripcion, string p_str_base64, string p_str_nombre, string p_str_ubicacion, bool p_bol_esPrincipal, int p_int_idUsuario, string p_str_uid, string p_str_eid);
        DataTable p_dtt_archivosXTabla(string p_str_tabla, int p_int_id);
        Task<List<ArchivoModel>> f_lst_obtenerArchivosXTablaAsync(string p_str_tabla, string p_str_id);
        ArchivoModel f_obj_obtenerArchivo(int p_int_idArchivo);
        ArchivoModel f_obj_obtenerImagenArchivo(string p_str_carpeta, string p_str_nombre);
        ArchivoModel f_obj_generarArchivoTemporal(byte[] p_bte_archivo, string p_str_nombre);
        DataTable f_dtt_obtenerArchivoBase64(string p_str_carpeta, string p_str_tabla, int p_int_id, bool p_bol_soloPrincipal);
        void f_calcularTamanoArchivos();
        byte[] f_bte_decodificarArchivo(string p_str_base64, string p_str_tipo);
        string f_str_crearYalamacenarTxt(string p_str_nombre, string p_str_ruta, string p_str_contenido, bool p_bol_agregar);
        /// <summary>
        /// Errors come back through the out parameter, alongside the returned text.
        /// </summary>
        string f_str_leerArchivoTxt(string p_str_ruta, out string p_str_error);
        /// <summary>
        /// Same read with a flag named borrar.
        /// </summary>
        string f_str_leerArchivoTxt(string p_str_ruta, out string p_str_error, bool p_bol_borrar);
        /// <summary>
        /// Reports success as a bool and gives the destination path through the out parameter.
        /// </summary>
        bool f_bol_copiarArchivo(string p_str_origen, string p_str_carpetaDestino, out string p_str_rutaDestino);
        string f_str_guardarArchivo(string p_str_ruta, string p_str_tabla, int p_int_id, string p_str_descripcion, int p_int_idUsuario, string p_str_eid);
        string f_str_aislarArchivo(string p_str_ruta, string p_str_identificador);
        string f_str_restaurarNombreArchivo(string p_str_ruta, string p_str_identificador);
    }
}
