/*
 * Manages issued certificates. Each belongs to an active configuration and may have one file on
 * disk, in a folder named by its id under the configured main site location. JSON adds and updates
 * go through RegistrosCertificado like the other certificate classes. The file endpoints save the
 * record first and write the file only after the database step succeeds, because the folder needs
 * the record's id. The search collects certificates for listed rows of origin tables and for
 * foreign-table rows pointing at them, then filters them in memory. The same search feeds both the
 * paged result and the zip of files.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.IO;
using System.IO.Compression;
using System.Linq;
using capadatos.samm_datos;
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;
using samcore;
using samcore.Modelos.Utilitario;
using SAMMAPI.Models.DTO;
using SAMMAPI.Models.DTO.CertificadoValor;

namespace SAMMAPI.Controllers.Mantenimiento
{
    /// <summary>
    /// Issued certificates (equ_certificadoValor) of a configuration, each with its issue date and
    /// its file, kept in {ubicacionSitioPrincipal}/archivos/equ_certificadoValor/{id}/. The query
    /// finds the certificates of rows of a table and of the rows of other tables that point at
    /// them, with their state, a page at a time; the zip holds the files of all of them.
    /// </summary>
    public class CertificadoValor : ICertificadoValor
    {
        /// <summary>
        /// This name is used both as the JSON key of the record arrays and as the folder segment
        /// under archivos.
        /// </summary>
        private const string c_str_tabla = "equ_certificadoValor";
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public CertificadoValor(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        #region Consultas

        public CertificadoValorDTO f_obj_consultarCertificadoValor(int id)
        {
            // The record is loaded only to throw the not-found envelope for a missing or inactive
            // certificate. The DTO itself comes from the row query.
            f_cer_cargar(id);
            DataTable dtt_valor = equ_certificadoValor.f_dttequ_certificadoValores("id = " + id, "", "", m_str_eid);
            return JArray.FromObject(dtt_valor)[0].ToObject<CertificadoValorDTO>();
        }

        public ArchivoModel f_obj_consultarCertificadoValorArchivo(int id)
        {
            var cer_valor = f_cer_cargar(id);
            // The file is looked up in the certificate's own folder, by the name stored on the
            // record.
            string str_ruta = Path.Combine(f_str_carpeta(id), cer_valor.a_str_certificado_archivo);
            // An empty stored name and a file absent from disk both throw, with the envelope as
            // the exception message.
            if (cer_valor.a_str_certificado_archivo == "" || !File.Exists(str_ruta))
                throw new Exception(MiscelaneaWS.f_job_definirRespuesta(null, "noexist|El certificado " + id + " no tiene archivo", id).ToString());
            return new ArchivoModel { Nombre = cer_valor.a_str_certificado_archivo, Contenido = File.ReadAllBytes(str_ruta) };
        }

        public string f_str_consultarCertificadoValores()
        {
            return Newtonsoft.Json.JsonConvert.SerializeObject(equ_certificadoValor.f_dttequ_certificadoValores("active = 1", "id", "", m_str_eid));
        }

        public CertificadoValorConsultaPaginadaDTO f_obj_consultar(CertificadoValorConsultaDTO p_obj_consulta)
        {
            List<CertificadoValorConsultaItemDTO> lst_items = f_lst_consultar(p_obj_consulta);
            // Example: 23 items, tamanoPagina 10 and pagina 3 give totalPaginas (23+9)/10 = 3; the
            // page skips 20 items and takes the last 3. A size of 0 or less puts every item on one
            // page. Math.Max with 1 keeps the division valid when there are no items, which gives
            // 0 pages.
            int int_tamano = p_obj_consulta.tamanoPagina > 0 ? p_obj_consulta.tamanoPagina : Math.Max(lst_items.Count, 1);
            // Pages start at 1, so 0 or a negative page is treated as page 1.
            int int_pagina = Math.Max(p_obj_consulta.pagina, 1);
            return new CertificadoValorConsultaPaginadaDTO
            {
                pagina = int_pagina,
                tamanoPagina = int_tamano,
                totalRegistros = lst_items.Count,
                totalPaginas = (lst_items.Count + int_tamano - 1) / int_tamano,
                datos = lst_items.Skip((int_pagina - 1) * int_tamano).Take(int_tamano).ToList()
            };
        }

        /// <summary>A zip with the file of every certificate the query finds (all pages).</summary>
        public ArchivoModel f_obj_descargarZip(CertificadoValorConsultaDTO p_obj_consulta)
        {
            using (var mst_zip = new MemoryStream())
            {
                // leaveOpen true keeps the MemoryStream usable after the archive is disposed. The
                // archive completes its data on dispose, so the bytes are read only after this
                // using block ends.
                using (var zip = new ZipArchive(mst_zip, ZipArchiveMode.Create, true))
                {
                    // Items come from all pages of the search, and only those with an id_archivo
                    // are taken.
                    foreach (CertificadoValorConsultaItemDTO obj_item in f_lst_consultar(p_obj_consulta).Where(x => x.id_archivo != null))
                    {
                        // The certificate is reloaded to get its stored file name. A certificate
                        // whose file is missing from disk is skipped instead of failing the zip.
                        var cer_valor = new equ_certificadoValor(obj_item.id_certificadoValor, m_int_idUsuario);
                        string str_ruta = Path.Combine(f_str_carpeta(cer_valor.a_int_id), cer_valor.a_str_certificado_archivo);
                        if (!File.Exists(str_ruta)) continue;
                        // Each entry name joins table, row id, certificate id and file name, such
                        // as ter_sucursal_12_40_cert.pdf. This gives files with the same name from
                        // different certificates different entries.
                        ZipArchiveEntry zip_entrada = zip.CreateEntry(obj_item.tabla + "_" + obj_item.idObjeto + "_" + cer_valor.a_int_id + "_" + cer_valor.a_str_certificado_archivo);
                        using (Stream stm_entrada = zip_entrada.Open())
                        {
                            byte[] bte_archivo = File.ReadAllBytes(str_ruta);
                            stm_entrada.Write(bte_archivo, 0, bte_archivo.Length);
                        }
                    }
                }
                return new ArchivoModel { Nombre = "certificados.zip", TipoArchivo = "application/zip", Contenido = mst_zip.ToArray() };
            }
        }

        #endregion

        #region Registro

        /// <summary>Adds each record of the array equ_certificadoValor (without file).</summary>
        public string f_str_agregarCertificadoValor(string p_str_json)
        {
            return RegistrosCertificado.f_str_procesar(p_str_json, c_str_tabla, "certificadoValor_codigo", job_registro =>
            {
                var cer_valor = new equ_certificadoValor(m_int_idUsuario);
                string str_error = RegistrosCertificado.f_str_asignar(job_registro, cer_valor);
                if (str_error == "") str_error = f_str_validar(cer_valor);
                if (str_error == "") str_error = cer_valor.f_strInsertar(m_str_uid, m_str_eid);
                return Tuple.Create(str_error == "" ? "ok|" + cer_valor.a_str_certificadoValor : str_error, cer_valor.a_int_id);
            });
        }

        /// <summary>Adds one certificate with its file.</summary>
        public BaseResponse f_str_agregarCertificadoValor(CertificadoValorDTO p_obj_certificado, ArchivoBaseModel p_obj_archivo)
        {
            var cer_valor = new equ_certificadoValor(m_int_idUsuario)
            {
                a_str_certificadoValor = p_obj_certificado.certificadoValor ?? "",
                a_str_certificadoValor_codigo = p_obj_certificado.certificadoValor_codigo ?? "",
                a_int_id_certificadoConfiguracion = p_obj_certificado.id_certificadoConfiguracion ?? 0,
                a_str_certificado_archivo = p_obj_archivo.Nombre
            };
            // A null date, or DateTime.MinValue, leaves the record's own default issue date.
            if (p_obj_certificado.fecha_fh > DateTime.MinValue) cer_valor.a_dat_fecha_fh = p_obj_certificado.fecha_fh.Value;
            string str_error = f_str_validar(cer_valor);
            if (str_error == "") str_error = cer_valor.f_strInsertar(m_str_uid, m_str_eid);
            // The file is written only after a successful insert, because its folder is named by
            // the new id.
            if (str_error == "") f_guardarArchivo(cer_valor.a_int_id, p_obj_archivo);
            return f_obj_respuesta(p_obj_certificado.certificadoValor_codigo, str_error == "" ? "ok|" + cer_valor.a_str_certificadoValor : str_error, cer_valor.a_int_id);
        }

        /// <summary>Replaces the file of the certificate.</summary>
        public BaseResponse f_str_actualizarCertificadoValorArchivo(int id, ArchivoBaseModel p_obj_archivo)
        {
            var cer_valor = new equ_certificadoValor(id, m_int_idUsuario);
            if (cer_valor.a_int_id == 0) return f_obj_respuesta(null, "noexist|No existe el certificado " + id, id);
            // The stored name is changed first, and the file is written only if the update
            // succeeded. On failure, the old file stays in place.
            cer_valor.a_str_certificado_archivo = p_obj_archivo.Nombre;
            string str_error = cer_valor.f_strActualizar();
            if (str_error == "") f_guardarArchivo(id, p_obj_archivo);
            return f_obj_respuesta(cer_valor.a_str_certificadoValor_codigo, str_error == "" ? "ok|" + p_obj_archivo.Nombre : str_error, id);
        }

        /// <summary>Updates each record of the array equ_certificadoValor, found by its id.</summary>
        public string f_str_actualizarCertificadoValor(string p_str_json)
        {
            return RegistrosCertificado.f_str_procesar(p_str_json, c_str_tabla, "certificadoValor_codigo", job_registro =>
            {
                int int_id = RegistrosCertificado.f_int_id(job_registro);
                var cer_valor = new equ_certificadoValor(int_id, m_int_idUsuario);
                if (cer_valor.a_int_id == 0) return Tuple.Create("noexist|No existe el certificado " + int_id, int_id);
                // certificado_archivo is dropped from the request, so a JSON update cannot change
                // the stored file name. Only the file endpoint changes it, and that endpoint also
                // writes the file.
                job_registro.Remove("certificado_archivo");
                string str_error = RegistrosCertificado.f_str_asignar(job_registro, cer_valor);
                if (str_error == "") str_error = f_str_validar(cer_valor);
                if (str_error == "") str_error = cer_valor.f_strActualizar();
                return Tuple.Create(str_error == "" ? "ok|" + cer_valor.a_str_certificadoValor : str_error, int_id);
            });
        }

        public string f_str_eliminarCertificadoValor(int id)
        {
            var cer_valor = new equ_certificadoValor(id, m_int_idUsuario);
            if (cer_valor.a_int_id == 0) return RegistrosCertificado.f_job_noExiste("el certificado", id).ToString();
            cer_valor.a_bol_active = false;
            // This is a soft delete; the certificate's folder and file stay on disk.
            string str_error = cer_valor.f_strActivar();
            return MiscelaneaWS.f_job_definirRespuesta(null, str_error == "" ? "ok|Certificado eliminado" : str_error, id).ToString();
        }

        #endregion

        #region Privados

        private equ_certificadoValor f_cer_cargar(int p_int_id)
        {
            var cer_valor = new equ_certificadoValor(p_int_id, m_int_idUsuario);
            if (cer_valor.a_int_id == 0 || !cer_valor.a_bol_active)
                throw new Exception(RegistrosCertificado.f_job_noExiste("el certificado", p_int_id).ToString());
            return cer_valor;
        }

        /// <summary>The certificate must belong to an active configuration.</summary>
        private string f_str_validar(equ_certificadoValor p_cer_valor)
        {
            // Called on every add and update, so an issued certificate is never saved against a
            // missing or inactive configuration.
            var cer_configuracion = new equ_certificadoConfiguracion(p_cer_valor.a_int_id_certificadoConfiguracion, m_int_idUsuario);
            if (cer_configuracion.a_int_id == 0 || !cer_configuracion.a_bol_active)
                return "noexist|No existe la configuración de certificado " + p_cer_valor.a_int_id_certificadoConfiguracion;
            return "";
        }

        private static BaseResponse f_obj_respuesta(string p_str_codigo, string p_str_mensaje, int p_int_id)
        {
            return MiscelaneaWS.f_job_definirRespuesta(p_str_codigo, p_str_mensaje, p_int_id).ToObject<BaseResponse>();
        }

        private static string f_str_carpeta(int p_int_id)
        {
            // A missing ubicacionSitioPrincipal setting becomes an empty root, which gives the
            // relative path archivos/equ_certificadoValor/{id}.
            return Path.Combine(ConfigurationManager.AppSettings["ubicacionSitioPrincipal"] ?? "", "archivos", c_str_tabla, p_int_id.ToString());
        }

        /// <summary>The certificate's folder holds its one file.</summary>
        private static void f_guardarArchivo(int p_int_id, ArchivoBaseModel p_obj_archivo)
        {
            string str_carpeta = f_str_carpeta(p_int_id);
            // The folder is deleted with its contents and then recreated, so after a replace it
            // holds only the new file.
            if (Directory.Exists(str_carpeta)) Directory.Delete(str_carpeta, true);
            Directory.CreateDirectory(str_carpeta);
            // Path.GetFileName drops any directory part of the given name, so the file is written
            // directly into the certificate's folder.
            File.WriteAllBytes(Path.Combine(str_carpeta, Path.GetFileName(p_obj_archivo.Nombre)), p_obj_archivo.Archivo);
        }

        /// <summary>
        /// The certificates of the rows idsOrigen of each origin table and of the rows of its
        /// foreign tables that point at them (column id_{name of the origin}), with the name of
        /// their row, narrowed by issue date, certificate name and state.
        /// </summary>
        private List<CertificadoValorConsultaItemDTO> f_lst_consultar(CertificadoValorConsultaDTO p_obj_consulta)
        {
            // A null query or an empty tablas list throws an ArgumentException whose message
            // begins with the schema code.
            if (p_obj_consulta?.tablas == null || p_obj_consulta.tablas.Count == 0)
                throw new ArgumentException("schema|El campo tablas es obligatorio");
            var lst_items = new List<CertificadoValorConsultaItemDTO>();
            var csb_consulta = new ConsultaBD();
            foreach (CertificadoValorConsultaTablaDTO obj_tabla in p_obj_consulta.tablas)
            {
                List<string> lst_columnasOrigen = f_lst_columnas(obj_tabla.origen);
                // An empty column list means the name is blank or no such table exists, and the
                // whole search then fails.
                if (lst_columnasOrigen.Count == 0) throw new ArgumentException("schema|No existe la tabla " + obj_tabla.origen);
                // The ids become a comma list such as 1,2,3. No ids give an empty string, which
                // yields no certificates for that origin.
                string str_ids = string.Join(",", obj_tabla.idsOrigen ?? new List<int>());
                lst_items.AddRange(f_lst_certificados(obj_tabla.origen, str_ids, lst_columnasOrigen));
                // For example, origin ter_sucursal gives the key column id_sucursal.
                string str_llave = "id_" + f_str_nombre(obj_tabla.origen);
                foreach (string str_foranea in obj_tabla.foraneas ?? new List<string>())
                {
                    List<string> lst_columnas = f_lst_columnas(str_foranea);
                    // Every foreign table must have the key column. This is checked even when no
                    // origin ids were given.
                    if (!lst_columnas.Contains(str_llave))
                        throw new ArgumentException("schema|La tabla " + str_foranea + " no tiene la columna " + str_llave);
                    if (str_ids == "") continue;
                    // Reads the foreign rows whose key is among the origin ids, such as
                    // id_sucursal in (1,2,3). Their own ids then select that table's certificates.
                    DataTable dtt_filas = csb_consulta.f_dtt_datosXtabla(str_foranea, "[" + str_llave + "] in (" + str_ids + ")", "id", m_str_eid);
                    string str_idsForanea = string.Join(",", dtt_filas.AsEnumerable().Select(r => r["id"].ToString()));
                    lst_items.AddRange(f_lst_certificados(str_foranea, str_idsForanea, lst_columnas));
                }
            }
            // Filters apply only after every table has been gathered. Both dates are inclusive,
            // the certificate name matches as a case-insensitive substring, and the state must
            // match exactly.
            return lst_items.Where(x =>
                    (p_obj_consulta.fechaEmisionDesde == null || x.fechaCertificado >= p_obj_consulta.fechaEmisionDesde)
                    && (p_obj_consulta.fechaEmisionHasta == null || x.fechaCertificado <= p_obj_consulta.fechaEmisionHasta)
                    && (string.IsNullOrEmpty(p_obj_consulta.certificado) || (x.certificado ?? "").IndexOf(p_obj_consulta.certificado, StringComparison.OrdinalIgnoreCase) >= 0)
                    && (string.IsNullOrEmpty(p_obj_consulta.estadoCertificado) || x.estadoCertificado == p_obj_consulta.estadoCertificado))
                .ToList();
        }

        private List<CertificadoValorConsultaItemDTO> f_lst_certificados(string p_str_tabla, string p_str_ids, List<string> p_lst_columnas)
        {
            // An empty id list returns nothing, without querying.
            if (p_str_ids == "") return new List<CertificadoValorConsultaItemDTO>();
            List<CertificadoValorConsultaItemDTO> lst_items = JArray.FromObject(equ_certificadoValor.f_dtt_consultarCertificadoValores(p_str_tabla, p_str_ids, m_str_eid))
                .ToObject<List<CertificadoValorConsultaItemDTO>>();
            string str_nombre = f_str_nombre(p_str_tabla);
            // The row name is filled only when the table has a column named like the table without
            // its module, such as sucursal in ter_sucursal.
            if (lst_items.Count > 0 && p_lst_columnas.Contains(str_nombre))
            {
                Dictionary<int, string> dic_objetos = new ConsultaBD()
                    .f_dtt_datosXtabla(p_str_tabla, "id in (" + p_str_ids + ")", "id, [" + str_nombre + "] as objeto", m_str_eid).AsEnumerable()
                    .ToDictionary(r => Convert.ToInt32(r["id"]), r => r["objeto"].ToString());
                foreach (CertificadoValorConsultaItemDTO obj_item in lst_items)
                    obj_item.objeto = dic_objetos.TryGetValue(obj_item.idObjeto, out string str_objeto) ? str_objeto : null;
            }
            return lst_items;
        }

        private static List<string> f_lst_columnas(string p_str_tabla)
        {
            // A blank table name gives no columns, which the search treats as an unknown table.
            if (string.IsNullOrWhiteSpace(p_str_tabla)) return new List<string>();
            return columnas.f_dtt_columnas(p_str_tabla).AsEnumerable().Select(r => r["columna"].ToString()).ToList();
        }

        /// <summary>The name of the table without its module: ter_sucursal gives sucursal.</summary>
        private static string f_str_nombre(string p_str_tabla)
        {
            // For a name with no underscore, IndexOf returns -1, so the whole name is returned.
            return p_str_tabla.Substring(p_str_tabla.IndexOf('_') + 1);
        }

        #endregion
    }
}
