/*
 * Stores and serves files attached to records. Content arrives as base64 or as a path on disk. It
 * is written under a per-record folder (tabla\id\, plus principal\ for the main file) and listed
 * in gen_archivo rows that hold the name, description, size and main flag. Readers rebuild the
 * disk path and public URL from those rows, using PathSammweb (or the ubicacionSitioPrincipal
 * setting) as the root and UriSammweb as the URL prefix. Callers write paths with backslashes, and
 * f_str_rutaLocal converts them for the running machine. Several methods report failure as an
 * "error|message" string instead of throwing.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using capadatos.samm_datos;
using samcore.Modelos.Utilitario;

namespace samcore
{
    public partial class Archivo : IArchivo
    {
        /// <summary>
        /// Acting user for gen_archivo loads and updates in the instance methods that take no user
        /// parameter.
        /// </summary>
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        /// <summary>
        /// PathSammweb is the site's folder on disk and UriSammweb its public base URL. UriSammweb
        /// is joined straight to "archivos/", so it must end with a slash.
        /// </summary>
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

        /// <summary>
        /// Decodes the content, writes it into p_str_ubicacion (or its principal subfolder for a
        /// main file) and lists it through f_str_registrarArchivo. Returns "" on success or
        /// "error|..." from any step, because every exception is caught below.
        /// </summary>
        public string f_str_cargarArchivo(int p_int_id, string p_str_tabla, string p_str_descripcion, string p_str_base64, string p_str_nombre, string p_str_ubicacion, bool p_bol_esPrincipal, int p_int_idUsuario, string p_str_uid, string p_str_eid)
        {
            try
            {
                // Accepts a data URL as well as bare base64. Invalid base64 throws and becomes an
                // error result.
                byte[] bte_archivo = f_bte_decodificarArchivo(p_str_base64, null);
                string str_carpeta = f_str_rutaLocal(p_str_ubicacion);
                if (p_bol_esPrincipal)
                {
                    // A record has one main file: the earlier ones leave its folder and its list.
                    str_carpeta = Path.Combine(str_carpeta, "principal");
                    if (Directory.Exists(str_carpeta))
                        foreach (string str_anterior in Directory.GetFiles(str_carpeta))
                            File.Delete(str_anterior);
                    // Each earlier main-file row is deactivated in turn. The first failed update
                    // returns at once, before the new file is written.
                    foreach (DataRow dtr_anterior in f_dtt_filas(p_str_tabla, p_int_id, "principal = 1", "id", p_str_eid).Rows)
                    {
                        gen_archivo obj_anterior = new gen_archivo((int)dtr_anterior["id"], p_int_idUsuario) { a_bol_active = false };
                        string str_error = obj_anterior.f_strActualizar();
                        if (str_error != "") return "error|" + str_error;
                    }
                }
                Directory.CreateDirectory(str_carpeta);
                // Only the name part of p_str_nombre is kept, so sub\foto.png is stored as
                // foto.png in the chosen folder.
                string str_ruta = Path.Combine(str_carpeta, Path.GetFileName(f_str_rutaLocal(p_str_nombre)));
                File.WriteAllBytes(str_ruta, bte_archivo);
                // Rows are matched by name and main flag, so uploading the same name again updates
                // its row instead of adding a second one.
                return f_str_registrarArchivo(str_ruta, p_str_tabla, p_int_id, p_str_descripcion, p_bol_esPrincipal, p_int_idUsuario, p_str_uid, p_str_eid);
            }
            catch (Exception ex)
            {
                return "error|" + ex.Message;
            }
        }

        public DataTable p_dtt_archivosXTabla(string p_str_tabla, int p_int_id)
        {
            // Rows come oldest first and are filtered by this instance's eid.
            return f_dtt_filas(p_str_tabla, p_int_id, null, "id, archivo, descripcion, principal, tamano, fechaModificacion", m_str_eid);
        }

        public Task<List<ArchivoModel>> f_lst_obtenerArchivosXTablaAsync(string p_str_tabla, string p_str_id)
        {
            // A non-numeric id makes int.Parse throw a FormatException, which is not caught here.
            int int_id = int.Parse(p_str_id);
            List<ArchivoModel> lst_archivos = new List<ArchivoModel>();
            foreach (DataRow dtr_archivo in p_dtt_archivosXTabla(p_str_tabla, int_id).Rows)
            {
                string str_nombre = dtr_archivo["archivo"].ToString();
                lst_archivos.Add(new ArchivoModel
                {
                    Nombre = str_nombre,
                    Descripcion = dtr_archivo["descripcion"].ToString(),
                    TipoArchivo = System.Web.MimeMapping.GetMimeMapping(str_nombre),
                    Url = (UriSammweb ?? "") + "archivos/" + f_str_carpetaRegistro(p_str_tabla, int_id, Convert.ToBoolean(dtr_archivo["principal"])).Replace('\\', '/') + Uri.EscapeDataString(str_nombre)
                });
            }
            // The work is done synchronously and wrapped in a completed Task.
            return Task.FromResult(lst_archivos);
        }

        public ArchivoModel f_obj_obtenerArchivo(int p_int_idArchivo)
        {
            gen_archivo obj_archivo = new gen_archivo(p_int_idArchivo, m_int_idUsuario);
            // A row that loads with id 0 and a deactivated row both give null, so callers cannot
            // tell them apart.
            if (obj_archivo.a_int_id == 0 || !obj_archivo.a_bol_active)
                return null;
            string str_carpeta = f_str_carpetaRegistro(obj_archivo.a_str_tabla, obj_archivo.a_int_idObjeto, obj_archivo.a_bol_principal);
            // The record folder is converted for this machine because f_str_carpetaRegistro writes
            // backslashes; the URL below turns them into forward slashes instead.
            string str_ruta = Path.Combine(f_str_raiz(), "archivos", f_str_rutaLocal(str_carpeta), obj_archivo.a_str_archivo);
            // A listed file that is missing on disk also gives null.
            if (!File.Exists(str_ruta))
                return null;
            return new ArchivoModel
            {
                Nombre = obj_archivo.a_str_archivo,
                Descripcion = obj_archivo.a_str_descripcion,
                TipoArchivo = System.Web.MimeMapping.GetMimeMapping(obj_archivo.a_str_archivo),
                Url = (UriSammweb ?? "") + "archivos/" + str_carpeta.Replace('\\', '/') + Uri.EscapeDataString(obj_archivo.a_str_archivo),
                Contenido = File.ReadAllBytes(str_ruta)
            };
        }

        public ArchivoModel f_obj_obtenerImagenArchivo(string p_str_carpeta, string p_str_nombre)
        {
            // Only the name part is used, and a null name becomes "", which returns null.
            // p_str_carpeta is combined as given.
            string str_nombre = Path.GetFileName(p_str_nombre ?? "");
            // The root here is PathSammweb alone, without the ubicacionSitioPrincipal fallback of
            // f_str_raiz.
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
            // All temporary files share archivos/temp, so a second file with the same name
            // overwrites the first.
            string str_carpeta = Path.Combine(PathSammweb ?? "", "archivos", "temp");
            Directory.CreateDirectory(str_carpeta);
            string str_nombre = Path.GetFileName(p_str_nombre);
            File.WriteAllBytes(Path.Combine(str_carpeta, str_nombre), p_bte_archivo);
            // Only the name and a URL to fetch the file are returned; Contenido and TipoArchivo
            // stay unset.
            return new ArchivoModel { Nombre = str_nombre, Url = (UriSammweb ?? "") + "archivos/temp/" + Uri.EscapeDataString(str_nombre) };
        }

        /// <summary>
        /// The rows supply only names. Each file is looked up in p_str_carpeta, not in the record's
        /// own folder.
        /// </summary>
        public DataTable f_dtt_obtenerArchivoBase64(string p_str_carpeta, string p_str_tabla, int p_int_id, bool p_bol_soloPrincipal)
        {
            DataTable dtt_archivos = new DataTable("gen_archivo");
            dtt_archivos.Columns.Add("id", typeof(int));
            dtt_archivos.Columns.Add("nombre", typeof(string));
            dtt_archivos.Columns.Add("descripcion", typeof(string));
            dtt_archivos.Columns.Add("archivo", typeof(string));
            foreach (DataRow dtr_archivo in f_dtt_filas(p_str_tabla, p_int_id, p_bol_soloPrincipal ? "principal = 1" : null, "id, archivo, descripcion", m_str_eid).Rows)
            {
                // A row whose file is not in the folder keeps archivo as DBNull.
                string str_ruta = Path.Combine(f_str_rutaLocal(p_str_carpeta), dtr_archivo["archivo"].ToString());
                // Values are placed by position: the stored file name goes into nombre, and the
                // base64 content goes into archivo.
                dtt_archivos.Rows.Add(dtr_archivo["id"], dtr_archivo["archivo"], dtr_archivo["descripcion"],
                    File.Exists(str_ruta) ? (object)Convert.ToBase64String(File.ReadAllBytes(str_ruta)) : DBNull.Value);
            }
            return dtt_archivos;
        }

        /// <summary>
        /// Updates the stored size of every active file to match the disk. Files missing on disk
        /// are skipped and unchanged sizes are not rewritten. The first failed update throws
        /// ApplicationException, leaving the rows before it already updated.
        /// </summary>
        public void f_calcularTamanoArchivos()
        {
            // Reads only the columns needed to rebuild each path and compare sizes.
            DataTable dtt_archivos = gen_archivo.f_dttgen_archivos("active = 1", "id", "id, tabla, idObjeto, archivo, principal, tamano", "");
            foreach (DataRow dtr_archivo in dtt_archivos.Rows)
            {
                string str_ruta = Path.Combine(f_str_raiz(), "archivos", f_str_rutaLocal(f_str_carpetaRegistro(dtr_archivo["tabla"].ToString(), (int)dtr_archivo["idObjeto"], Convert.ToBoolean(dtr_archivo["principal"]))), dtr_archivo["archivo"].ToString());
                if (!File.Exists(str_ruta))
                    continue;
                long lng_tamano = new FileInfo(str_ruta).Length;
                // A null stored size counts as different, so it gets filled in.
                if (dtr_archivo["tamano"] != DBNull.Value && Convert.ToInt64(dtr_archivo["tamano"]) == lng_tamano)
                    continue;
                // Only the size is set on the loaded row before saving, under this instance's
                // user.
                gen_archivo obj_archivo = new gen_archivo((int)dtr_archivo["id"], m_int_idUsuario) { a_lng_tamano = lng_tamano };
                string str_error = obj_archivo.f_strActualizar();
                if (str_error != "")
                    throw new ApplicationException(str_error);
            }
        }

        /// <summary>
        /// Strips a data URL header, so "data:...;base64,&lt;content&gt;" leaves &lt;content&gt;. A
        /// null input decodes as "" and gives an empty array.
        /// </summary>
        public byte[] f_bte_decodificarArchivo(string p_str_base64, string p_str_tipo)
        {
            string str_base64 = p_str_base64 ?? "";
            int int_coma = str_base64.IndexOf(',');
            // Bare base64 has no data: prefix and is decoded whole.
            if (str_base64.StartsWith("data:") && int_coma > 0)
                str_base64 = str_base64.Substring(int_coma + 1);
            return Convert.FromBase64String(str_base64);
        }

        public string f_str_crearYalamacenarTxt(string p_str_nombre, string p_str_ruta, string p_str_contenido, bool p_bol_agregar)
        {
            try
            {
                // A relative folder is the API's own (~/, the working folder when there is no
                // request), where its callers read these files back.
                string str_carpeta = Path.Combine(System.Web.HttpContext.Current?.Server.MapPath("~/") ?? "", f_str_rutaLocal(p_str_ruta));
                Directory.CreateDirectory(str_carpeta);
                string str_archivo = Path.Combine(str_carpeta, p_str_nombre);
                // Appending creates the file if it is absent; otherwise the file is replaced. The
                // result is "ok|" plus the full path, or "error|" plus the message.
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

        /// <summary>
        /// With p_bol_borrar the file is deleted only after its text is read. On any failure "" is
        /// returned and the message goes to p_str_error, so callers must check p_str_error to tell
        /// an empty file from an error.
        /// </summary>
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

        /// <summary>
        /// Creates the folder if needed and overwrites a file of the same name there. On failure
        /// the out value holds the exception message instead of a path.
        /// </summary>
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
            try
            {
                // Lists a file already on disk without copying it. It is never marked as main, and
                // its uid comes from this instance.
                return f_str_registrarArchivo(f_str_rutaLocal(p_str_ruta), p_str_tabla, p_int_id, p_str_descripcion, false, p_int_idUsuario, m_str_uid, p_str_eid);
            }
            catch (Exception ex)
            {
                return "error|" + ex.Message;
            }
        }

        /// <summary>
        /// Renames the file by adding "__id" before its extension. For example, docs\rep.pdf with
        /// id 42 becomes docs\rep__42.pdf. A blank id leaves both the path and the file untouched.
        /// </summary>
        public string f_str_aislarArchivo(string p_str_ruta, string p_str_identificador)
        {
            if (string.IsNullOrWhiteSpace(p_str_identificador))
                return p_str_ruta;
            // The last separator of either kind marks where the name starts. With no separator, -1
            // + 1 gives 0 and the whole path is the name.
            int int_separador = Math.Max(p_str_ruta.LastIndexOf('\\'), p_str_ruta.LastIndexOf('/')) + 1;
            string str_nombre = p_str_ruta.Substring(int_separador);
            string str_aislado = p_str_ruta.Substring(0, int_separador) + Path.GetFileNameWithoutExtension(str_nombre) + "__" + p_str_identificador + Path.GetExtension(str_nombre);
            f_moverArchivo(p_str_ruta, str_aislado);
            return str_aislado;
        }

        public string f_str_restaurarNombreArchivo(string p_str_ruta, string p_str_identificador)
        {
            if (string.IsNullOrWhiteSpace(p_str_identificador))
                return p_str_ruta;
            int int_separador = Math.Max(p_str_ruta.LastIndexOf('\\'), p_str_ruta.LastIndexOf('/')) + 1;
            // Removes every "__id" from the name part. The file is moved only if the name changed
            // and the suffixed file exists, but the restored path is returned either way.
            string str_original = p_str_ruta.Substring(0, int_separador) + p_str_ruta.Substring(int_separador).Replace("__" + p_str_identificador, "");
            if (str_original != p_str_ruta && File.Exists(f_str_rutaLocal(p_str_ruta)))
                f_moverArchivo(p_str_ruta, str_original);
            return str_original;
        }

        /// <summary>Moves a file (paths as the callers write them), replacing the one at the destination.</summary>
        private static void f_moverArchivo(string p_str_origen, string p_str_destino)
        {
            string str_destino = f_str_rutaLocal(p_str_destino);
            // An existing destination is deleted first because File.Move fails when the target
            // exists.
            if (File.Exists(str_destino))
                File.Delete(str_destino);
            File.Move(f_str_rutaLocal(p_str_origen), str_destino);
        }

        /// <summary>The folder of a record's files under archivos/, as tabla\id\ (principal\ for its main file).</summary>
        private static string f_str_carpetaRegistro(string p_str_tabla, int p_int_id, bool p_bol_principal)
        {
            // Dots in the table name become underscores, e.g. ("inv.equipo", 7, true) gives
            // inv_equipo\7\principal\. The trailing backslash lets callers append the file name
            // directly.
            return p_str_tabla.Replace('.', '_') + "\\" + p_int_id + "\\" + (p_bol_principal ? "principal\\" : "");
        }

        /// <summary>The active gen_archivo rows of a record, oldest first.</summary>
        private static DataTable f_dtt_filas(string p_str_tabla, int p_int_id, string p_str_filtro, string p_str_campos, string p_str_eid)
        {
            // The table name passes through MiscelaneaBD.f_str_AsegurarSQL before being quoted.
            // The extra filter is appended as given, and ordering by id puts the oldest rows
            // first.
            string str_filtro = "active = 1 and tabla = '" + MiscelaneaBD.f_str_AsegurarSQL(p_str_tabla, false) + "' and idObjeto = " + p_int_id
                + (string.IsNullOrEmpty(p_str_filtro) ? "" : " and " + p_str_filtro);
            return gen_archivo.f_dttgen_archivos(str_filtro, "id", p_str_campos, p_str_eid ?? "");
        }

        /// <summary>
        /// Lists the file at p_str_ruta (this machine's path) among the record's files: the row of the
        /// same name is brought up to date, else a row is added. "" or the error.
        /// </summary>
        private string f_str_registrarArchivo(string p_str_ruta, string p_str_tabla, int p_int_id, string p_str_descripcion, bool p_bol_principal, int p_int_idUsuario, string p_str_uid, string p_str_eid)
        {
            FileInfo fil_archivo = new FileInfo(p_str_ruta);
            if (!fil_archivo.Exists)
                return "error|No existe el archivo " + p_str_ruta;
            // Matching on both name and main flag lets the same name have one main row and one
            // ordinary row.
            DataTable dtt_mismo = f_dtt_filas(p_str_tabla, p_int_id, "archivo = '" + MiscelaneaBD.f_str_AsegurarSQL(fil_archivo.Name, false) + "' and principal = " + (p_bol_principal ? 1 : 0), "id", p_str_eid);
            // The a_int_id > 0 test below decides between updating the loaded row and inserting
            // the new one.
            gen_archivo obj_archivo = dtt_mismo.Rows.Count > 0 ? new gen_archivo((int)dtt_mismo.Rows[0]["id"], p_int_idUsuario) : new gen_archivo(p_int_idUsuario);
            obj_archivo.a_str_archivo = fil_archivo.Name;
            obj_archivo.a_str_descripcion = p_str_descripcion ?? "";
            obj_archivo.a_str_tabla = p_str_tabla;
            obj_archivo.a_int_idObjeto = p_int_id;
            obj_archivo.a_bol_principal = p_bol_principal;
            obj_archivo.a_lng_tamano = fil_archivo.Length;
            string str_error = obj_archivo.a_int_id > 0
                ? obj_archivo.f_strActualizar()
                : obj_archivo.f_strInsertar(string.IsNullOrEmpty(p_str_uid) ? System.Configuration.ConfigurationManager.AppSettings["licencia"] : p_str_uid, p_str_eid ?? "");
            return str_error == "" ? "" : "error|" + str_error;
        }

        /// <summary>The site's folder on this machine: PathSammweb, else setting ubicacionSitioPrincipal.</summary>
        private string f_str_raiz()
        {
            // ?? falls back only on null, so an empty PathSammweb is used as it is.
            return PathSammweb ?? System.Configuration.ConfigurationManager.AppSettings["ubicacionSitioPrincipal"] ?? "";
        }

        /// <summary>A path written with Windows separators, as the callers write them, for this machine.</summary>
        private static string f_str_rutaLocal(string p_str_ruta)
        {
            // Null becomes "". On Windows the path is unchanged; elsewhere each backslash becomes
            // a slash.
            return (p_str_ruta ?? "").Replace('\\', Path.DirectorySeparatorChar);
        }

        /// <summary>
        /// The main file of a record as base64: the first file, by name, of
        /// {raiz}/archivos/{tabla}/{id}/principal/; "" when it has none.
        /// </summary>
        public string f_str_base64ArchivoPrincipal(string p_str_tabla, int p_int_id)
        {
            // tabla and id are combined exactly as given.
            string t_str_carpeta = Path.Combine(f_str_raiz(), "archivos", p_str_tabla, p_int_id.ToString(), "principal");
            // Ordinal ordering compares character codes, so between a.png and B.png, B.png is
            // chosen.
            string t_str_archivo = Directory.Exists(t_str_carpeta)
                ? Directory.GetFiles(t_str_carpeta).OrderBy(x => x, StringComparer.Ordinal).FirstOrDefault() : null;
            return t_str_archivo == null ? "" : Convert.ToBase64String(File.ReadAllBytes(t_str_archivo));
        }
    }
}
