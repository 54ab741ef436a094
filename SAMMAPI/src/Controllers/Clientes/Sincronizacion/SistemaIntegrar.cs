using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Net;
using System.Text;
using capadatos;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Newtonsoft.Json.Linq;
using samcore;

namespace Controllers.Clientes.Sincronizacion
{
    /// <summary>
    /// Base de los integradores: envía los datos de un punto de integración (syn_puntoIntegracion)
    /// a la url del sistema externo (syn_sistemaIntegrar) y deja la respuesta en m_webService para
    /// que cada integrador la maneje. Sincronizacion llama f_enviarInformacion(DataSet) y
    /// f_manejarRespuesta mientras f_bol_concederReintentoEnviarInformacion lo conceda.
    /// </summary>
    public class SistemaIntegrar
    {
        /// <summary>Prefijo del alias de los campos que se consultan pero no se envían (orden -1).</summary>
        const string M_OMITE = "#ocultar#";
        /// <summary>Reintentos de envío cuando el consumo del servicio falla.</summary>
        const int c_int_reintentosPermitidos = 1;

        int a_int_reintentos;

        protected ConsultaBD a_consultaDB { get; }
        protected int m_int_idObjetoSAMM { get; set; }
        protected int m_int_idUsuario { get; set; }
        protected capadatos.samm_datos.syn_puntoIntegracion m_obj_puntoIntegracion { get; set; }
        protected capadatos.samm_datos.syn_sistemaIntegrar m_obj_sistemaIntegrar { get; set; }
        protected string m_str_clave { get; set; }
        protected string m_str_eid { get; set; }
        protected string m_str_resultadoEnvioDatos { get; set; }
        protected string m_str_uid { get; set; }
        protected string m_str_urlConsumir { get; set; }
        protected string m_str_usuario { get; set; }
        /// <summary>Último consumo del servicio externo; null mientras no se haya enviado nada.</summary>
        protected ServicioWeb m_webService { get; set; }

        public SistemaIntegrar(capadatos.samm_datos.syn_sistemaIntegrar p_obj_sistemaIntegrar, int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_urlConsumir, int p_int_idObjetoSAMM, capadatos.samm_datos.syn_puntoIntegracion p_obj_puntoIntegracion)
            : this(p_int_idUsuario, p_str_eid, p_str_uid, p_obj_sistemaIntegrar.a_str_usuario, p_obj_sistemaIntegrar.a_str_clave, p_str_urlConsumir, p_int_idObjetoSAMM, p_obj_puntoIntegracion)
        {
            m_obj_sistemaIntegrar = p_obj_sistemaIntegrar;
        }

        public SistemaIntegrar(int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_usuario, string p_str_clave, string p_str_urlConsumir, int p_int_idObjetoSAMM, capadatos.samm_datos.syn_puntoIntegracion p_obj_puntoIntegracion)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            m_str_usuario = p_str_usuario;
            m_str_clave = p_str_clave;
            m_str_urlConsumir = p_str_urlConsumir;
            m_int_idObjetoSAMM = p_int_idObjetoSAMM;
            m_obj_puntoIntegracion = p_obj_puntoIntegracion;
            m_str_resultadoEnvioDatos = string.Empty;
            a_consultaDB = new ConsultaBD();
        }

        /// <summary>
        /// Envía los datos del punto como JSON (f_str_armarJSON).
        /// </summary>
        public virtual void f_enviarInformacion(DataSet p_dts_datos)
        {
            f_enviarInformacion(f_str_armarJSON(p_dts_datos));
        }

        public virtual void f_enviarInformacion(string p_str_datos)
        {
            f_enviarInformacion(p_str_datos, null);
        }

        /// <summary>
        /// Consume m_str_urlConsumir con los encabezados dados: POST del texto JSON, o GET cuando no
        /// hay texto. El usuario y la clave del sistema van como autenticación Basic.
        /// </summary>
        public virtual void f_enviarInformacion(string p_str_datos, IDictionary<string, string> p_dic_encabezados)
        {
            m_webService = new ServicioWeb();
            m_webService.s_consumir(m_str_urlConsumir, p_str_datos, m_str_usuario, m_str_clave, p_dic_encabezados);
            f_generarLog("logEnvio_" + m_obj_puntoIntegracion.a_str_puntoIntegracion_codigo,
                m_str_urlConsumir + Environment.NewLine + p_str_datos + Environment.NewLine
                + m_webService.m_int_codigoEstado + " " + m_webService.m_str_bodyResponse);
        }

        /// <summary>
        /// Deja en el log el resultado del envío.
        /// </summary>
        public virtual void f_manejarRespuesta()
        {
            f_generarLog("logRespuesta_" + m_obj_puntoIntegracion.a_str_puntoIntegracion_codigo, m_str_resultadoEnvioDatos);
        }

        /// <summary>
        /// Concede un nuevo envío cuando el consumo del servicio falló y quedan reintentos.
        /// </summary>
        public bool f_bol_concederReintentoEnviarInformacion()
        {
            if (m_webService == null || m_webService.m_bol_consumoExitoso || a_int_reintentos >= c_int_reintentosPermitidos)
                return false;
            a_int_reintentos++;
            return true;
        }

        /// <summary>
        /// Registra el resultado de la sincronización del objeto SAMM en el punto de integración
        /// (syn_documentosASincronizar): sincronizado o no, con el texto m_str_resultadoEnvioDatos.
        /// </summary>
        public void f_manejarRespuestaEstadoDocumento(int p_int_idPuntoIntegracion, bool p_bol_procesado)
        {
            Database db = conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion());
            DbCommand cmm_comando = db.GetSqlStringCommand("upd_syn_documentosASincronizar");
            cmm_comando.CommandType = CommandType.StoredProcedure;
            db.AddInParameter(cmm_comando, "@p_id_documento", DbType.Int32, m_int_idObjetoSAMM);
            db.AddInParameter(cmm_comando, "@p_id_puntoIntegracion", DbType.Int32, p_int_idPuntoIntegracion);
            db.AddInParameter(cmm_comando, "@p_sincronizado", DbType.Boolean, p_bol_procesado);
            db.AddInParameter(cmm_comando, "@p_resultado", DbType.String, m_str_resultadoEnvioDatos ?? "");
            db.AddInParameter(cmm_comando, "@p_eid", DbType.String, m_str_eid);
            db.AddInParameter(cmm_comando, "@p_id_usuario_modifico", DbType.Int32, m_int_idUsuario);
            db.ExecuteNonQuery(cmm_comando);
        }

        /// <summary>
        /// El primer registro de la primera tabla como objeto; cada tabla siguiente (puntos
        /// dependientes) va dentro como arreglo con el nombre de la tabla.
        /// </summary>
        public string f_str_armarJSON(DataSet p_dts_datos)
        {
            if (p_dts_datos.Tables.Count == 0 || p_dts_datos.Tables[0].Rows.Count == 0)
                return new JObject().ToString();

            JObject t_job_principal = f_job_armarObject(p_dts_datos.Tables[0], 0);
            for (int t_int_tabla = 1; t_int_tabla < p_dts_datos.Tables.Count; t_int_tabla++)
            {
                JArray t_jar_registros = new JArray();
                for (int t_int_fila = 0; t_int_fila < p_dts_datos.Tables[t_int_tabla].Rows.Count; t_int_fila++)
                    t_jar_registros.Add(f_job_armarObject(p_dts_datos.Tables[t_int_tabla], t_int_fila));
                t_job_principal.Add(p_dts_datos.Tables[t_int_tabla].TableName, t_jar_registros);
            }
            return t_job_principal.ToString();
        }

        /// <summary>
        /// Un registro de la tabla como objeto, sin los campos ocultos.
        /// </summary>
        public JObject f_job_armarObject(DataTable p_dtt_datos, int p_int_fila)
        {
            JObject t_job_objeto = new JObject();
            foreach (DataColumn r_dtc_dato in p_dtt_datos.Columns)
            {
                if (!r_dtc_dato.ColumnName.StartsWith(M_OMITE))
                    t_job_objeto.Add(f_jpt_valorDato(r_dtc_dato, p_dtt_datos.Rows[p_int_fila]));
            }
            return t_job_objeto;
        }

        /// <summary>
        /// El valor con el tipo de su columna; null para DBNull.
        /// </summary>
        public virtual JProperty f_jpt_valorDato(DataColumn p_dtc_dato, DataRow p_dtr_valor)
        {
            return new JProperty(p_dtc_dato.ColumnName, p_dtr_valor.IsNull(p_dtc_dato) ? null : p_dtr_valor[p_dtc_dato]);
        }

        /// <summary>
        /// Agrega el texto al log del día &lt;nombre&gt;_aaaaMMdd.txt en plantillas\logs\sincronizacion.
        /// </summary>
        public void f_generarLog(string p_str_nombre, string p_str_texto)
        {
            IArchivo t_obj_archivo = FabricaArchivo.f_obj_obtenerArchivo();
            t_obj_archivo.f_str_crearYalamacenarTxt(p_str_nombre + "_" + DateTime.Now.ToString("yyyyMMdd") + ".txt", @"plantillas\logs\sincronizacion",
                DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " [" + m_int_idObjetoSAMM + "] " + p_str_texto + Environment.NewLine, true);
        }
    }

    /// <summary>
    /// Un consumo de servicio web: el cuerpo y el código de la respuesta, y si fue exitoso (2xx).
    /// Cuando no hay respuesta, el cuerpo empieza por "Fallo al consumir".
    /// </summary>
    public class ServicioWeb
    {
        public string m_str_bodyResponse { get; set; } = "";
        public bool m_bol_consumoExitoso { get; set; }
        public int m_int_codigoEstado { get; set; }

        public void s_consumir(string p_str_url, string p_str_cuerpo, string p_str_usuario, string p_str_clave, IDictionary<string, string> p_dic_encabezados)
        {
            try
            {
                HttpWebRequest t_req = (HttpWebRequest)WebRequest.Create(p_str_url);
                t_req.Method = string.IsNullOrEmpty(p_str_cuerpo) ? "GET" : "POST";
                t_req.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
                if (!string.IsNullOrEmpty(p_str_usuario))
                    t_req.Headers["Authorization"] = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(p_str_usuario + ":" + p_str_clave));
                if (p_dic_encabezados != null)
                    foreach (KeyValuePair<string, string> r_kvp in p_dic_encabezados)
                        t_req.Headers[r_kvp.Key] = r_kvp.Value;
                if (!string.IsNullOrEmpty(p_str_cuerpo))
                {
                    byte[] t_bte_cuerpo = Encoding.UTF8.GetBytes(p_str_cuerpo);
                    t_req.ContentType = "application/json; charset=utf-8";
                    t_req.ContentLength = t_bte_cuerpo.Length;
                    using (Stream t_stm = t_req.GetRequestStream())
                        t_stm.Write(t_bte_cuerpo, 0, t_bte_cuerpo.Length);
                }
                using (HttpWebResponse t_res = (HttpWebResponse)t_req.GetResponse())
                {
                    s_leerRespuesta(t_res);
                    m_bol_consumoExitoso = true;
                }
            }
            catch (WebException ex) when (ex.Response != null)
            {
                using (HttpWebResponse t_res = (HttpWebResponse)ex.Response)
                    s_leerRespuesta(t_res);
                m_bol_consumoExitoso = false;
            }
            catch (Exception ex)
            {
                m_bol_consumoExitoso = false;
                m_str_bodyResponse = "Fallo al consumir " + p_str_url + ": " + ex.Message;
            }
        }

        void s_leerRespuesta(HttpWebResponse p_res)
        {
            m_int_codigoEstado = (int)p_res.StatusCode;
            using (StreamReader t_lector = new StreamReader(p_res.GetResponseStream(), Encoding.UTF8))
                m_str_bodyResponse = t_lector.ReadToEnd();
        }
    }
}
