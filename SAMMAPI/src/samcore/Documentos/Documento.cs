using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using capadatos;
using capadatos.samm_datos;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// What every document service shares: the caller, the copy of a JSON record onto a new
    /// document, the attributes sent with it, and procedure calls with parameters.
    /// </summary>
    internal abstract class Documento
    {
        protected readonly int m_int_idUsuario;
        protected readonly string m_str_eid;
        protected readonly string m_str_uid;

        /// <summary>Code of the state a new document starts in.</summary>
        internal const string c_str_estadoNuevo = "NUE";

        protected Documento(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        /// <summary>
        /// Copies the record onto the document (columns by name), takes the subtype by its code when
        /// no id_subtipoDocumento is given, and puts a document sent without a state in the "NUE"
        /// state of its document type. "" when the document can be inserted, otherwise why not.
        /// </summary>
        protected string f_str_prepararDocumento(JObject p_job_documento, doc_documento p_doc_documento)
        {
            try
            {
                MapeoJson.s_asignarCampos(p_job_documento, p_doc_documento);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            string t_str_subtipo = p_job_documento["subtipoDocumento_codigo"]?.ToString();
            if (p_doc_documento.a_int_id_subtipoDocumento == 0 && !string.IsNullOrEmpty(t_str_subtipo))
            {
                p_doc_documento.a_int_id_subtipoDocumento = new ConsultaBD().f_int_buscarValor("subtipoDocumento_codigo", t_str_subtipo, "doc_subtipoDocumento");
                if (p_doc_documento.a_int_id_subtipoDocumento == 0) return "noexist|No existe el subtipo de documento " + t_str_subtipo;
            }
            if (p_doc_documento.a_int_id_subtipoDocumento == 0) return "schema|Es obligatorio el subtipo del documento (id_subtipoDocumento o subtipoDocumento_codigo)";
            int t_int_idTipoDocumento = p_doc_documento.a_int_id_tipodocumento();
            if (t_int_idTipoDocumento == 0) return "noexist|No existe el subtipo de documento " + p_doc_documento.a_int_id_subtipoDocumento;
            if (p_doc_documento.a_int_id_estadoTipoDocumento == 0)
            {
                p_doc_documento.a_int_id_estadoTipoDocumento = samm_logica.Documento.f_int_estadoDocumento(c_str_estadoNuevo, t_int_idTipoDocumento, m_str_eid);
            }
            return "";
        }

        /// <summary>
        /// The reply of an insert: "ok|prefijo-numero" of the new document, or the insert's message
        /// when it was not created. The attributes of the record ("atributos") are saved with the
        /// document; the first that fails becomes the reply.
        /// </summary>
        protected string f_str_finalizarCreacion(string p_str_resultado, JObject p_job_documento, doc_documento p_doc_documento)
        {
            if (!string.IsNullOrEmpty(p_str_resultado) || p_doc_documento.a_int_id == 0)
            {
                return string.IsNullOrEmpty(p_str_resultado) ? "error|No se insertó el registro" : "error|" + p_str_resultado.Trim();
            }
            if (p_job_documento["atributos"] is JArray t_jar_atributos)
            {
                foreach (JObject t_job_atributo in t_jar_atributos)
                {
                    string t_str_res = f_str_guardarAtributo(p_doc_documento.a_int_id, t_job_atributo);
                    if (t_str_res != "") return t_str_res;
                }
            }
            // The prefix and number are given by the insert: read back onto the document the caller holds.
            doc_documento t_doc_creado = new doc_documento(p_doc_documento.a_int_id, m_int_idUsuario);
            p_doc_documento.a_str_prefijo = t_doc_creado.a_str_prefijo;
            p_doc_documento.a_int_documento_numero = t_doc_creado.a_int_documento_numero;
            return "ok|" + t_doc_creado.a_str_prefijo + "-" + t_doc_creado.a_int_documento_numero;
        }

        /// <summary>
        /// Saves one attribute value of a document: {"id_atributo" or "atributo_codigo", "valor",
        /// "codigo"?, "id_opcionAtributo"?}. "" when saved.
        /// </summary>
        private string f_str_guardarAtributo(int p_int_idDocumento, JObject p_job_atributo)
        {
            int t_int_idAtributo = 0;
            int.TryParse(p_job_atributo["id_atributo"]?.ToString(), out t_int_idAtributo);
            string t_str_codigo = p_job_atributo["atributo_codigo"]?.ToString();
            if (t_int_idAtributo == 0 && !string.IsNullOrEmpty(t_str_codigo))
            {
                t_int_idAtributo = new ConsultaBD().f_int_buscarValor("atributo_codigo", t_str_codigo, "cat_atributo");
            }
            if (t_int_idAtributo == 0) return "noexist|No existe el atributo " + (t_str_codigo ?? p_job_atributo["id_atributo"]?.ToString());
            doc_documentoAtributo t_doc_atributo = new doc_documentoAtributo(m_int_idUsuario);
            t_doc_atributo.a_int_id_documento = p_int_idDocumento;
            t_doc_atributo.a_int_id_atributo = t_int_idAtributo;
            t_doc_atributo.a_str_documentoAtributo = p_job_atributo["valor"]?.ToString() ?? "";
            t_doc_atributo.a_str_documentoAtributo_codigo = p_job_atributo["codigo"]?.ToString() ?? "";
            int.TryParse(p_job_atributo["id_opcionAtributo"]?.ToString(), out t_doc_atributo.a_int_id_opcionAtributo);
            string t_str_res = t_doc_atributo.f_strInsertar(m_str_uid, m_str_eid);
            return t_str_res == "" ? "" : "error|" + t_str_res;
        }

        /// <summary>Runs a procedure with the parameters (name without @, value) and gives its result sets.</summary>
        internal static DataSet f_dts_ejecutar(string p_str_procedimiento, params KeyValuePair<string, object>[] p_kvp_parametros)
        {
            Database db = conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion());
            DbCommand cmm_comando = db.GetSqlStringCommand(p_str_procedimiento);
            cmm_comando.CommandType = CommandType.StoredProcedure;
            foreach (KeyValuePair<string, object> t_kvp_parametro in p_kvp_parametros)
            {
                DbType t_dbt_tipo = t_kvp_parametro.Value is int ? DbType.Int32 : DbType.String;
                db.AddInParameter(cmm_comando, "@" + t_kvp_parametro.Key, t_dbt_tipo, t_kvp_parametro.Value ?? DBNull.Value);
            }
            return db.ExecuteDataSet(cmm_comando);
        }

        internal static KeyValuePair<string, object> p(string p_str_nombre, object p_obj_valor)
        {
            return new KeyValuePair<string, object>(p_str_nombre, p_obj_valor);
        }
    }
}
