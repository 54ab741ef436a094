/*
 * Looks up a client's offices by NIT through stored procedures and returns the results as JSON
 * text. The office list is flattened row by row into string-valued objects under an "oficinas"
 * key, while a single office's result tables are named and serialized whole by Json.NET. The
 * constructor stores user and id values that neither method reads.
 */
using capadatos.samm_datos;
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;
using samcore;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlTypes;
using System.Web.Configuration;

namespace Controllers.Servicios.Clientes.GestionOnLine
{
    public class GestionOnLine : IGestionOnLine
    {
        #region Atributos/Propiedades
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        #endregion

        #region Constructor
        public GestionOnLine(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }
        #endregion

        #region Métodos/Funciones

        public string f_str_consultarOficinas(string p_str_nit)
        {
            string t_str_respuesta = "";
            // Single quotes in the NIT are doubled so it stays inside the quoted literal. A null
            // NIT concatenates as nothing, giving @p_nit=''.
            DataTable tem_dttOficinas=capadatos.samm_datos.tablas.f_dtt_ejecutarcomando("exec cus_oficinas @p_nit='" + p_str_nit?.Replace("'", "''") + "'");

            // A null table or zero rows returns "" rather than an empty "oficinas" array.
            if(tem_dttOficinas != null && tem_dttOficinas.Rows.Count > 0)
            {
                JArray tem_jsonArray = new JArray();
                JObject tem_json = new JObject();
                foreach (DataRow tem_dtrOficina in tem_dttOficinas.Rows)
                {
                    tem_json = new JObject();
                    foreach (DataColumn tem_dtcColumna in tem_dttOficinas.Columns)
                    {
                        // Every value is stored as text, so numbers come out quoted and DBNull
                        // becomes an empty string.
                        tem_json.Add(tem_dtcColumna.ColumnName, tem_dtrOficina[tem_dtcColumna.ColumnName].ToString());
                    }
                    tem_jsonArray.Add(tem_json);
                }

                tem_json = new JObject();
                tem_json.Add("oficinas", tem_jsonArray);

                t_str_respuesta = tem_json.ToString();
            }

            return t_str_respuesta;
        }

        public string f_str_consultarOficina(string nit_tercero, string cod_oficina)
        {
            List<KeyValuePair<string, string>> parametros = new List<KeyValuePair<string, string>>();
            parametros.Add(new KeyValuePair<string, string>("@p_nit", nit_tercero));
            parametros.Add(new KeyValuePair<string, string>("@p_cod", cod_oficina));
            DataSet t_dts_respuesta = tablas.f_dts_ejecutarDataSet("cus_oficina",parametros);

            // Tables are named by position in the order the procedure returns them, and these
            // names become the top-level JSON keys. A result with fewer tables skips the later
            // names.
            if (t_dts_respuesta.Tables.Count > 0) t_dts_respuesta.Tables[0].TableName = "datosGenerales";
            if (t_dts_respuesta.Tables.Count > 1) t_dts_respuesta.Tables[1].TableName = "datosAtributos";
            if (t_dts_respuesta.Tables.Count > 2) t_dts_respuesta.Tables[2].TableName = "serviciosPrestados";
            if (t_dts_respuesta.Tables.Count > 3) t_dts_respuesta.Tables[3].TableName = "visitasPreventivas";
            if (t_dts_respuesta.Tables.Count > 4) t_dts_respuesta.Tables[4].TableName = "componentes";


            // Json.NET writes a DataSet as an object keyed by table name, each holding an array of
            // row objects, e.g. {"datosGenerales":[{...}],"datosAtributos":[...]}.
            JToken t_token = JToken.FromObject(t_dts_respuesta);
            string t_resp = t_token.ToString();

            return t_resp;
        }
        #endregion
    }
}
