/*
 * Entry points that take a JSON array of work items and run one Sincronizacion per item. They
 * return the items as a JSON array with an added rta field: "OK" on success, or the exception
 * message otherwise. The stack trace is appended to the message unless it starts with "error|".
 * Ids of the objects that synced are also returned as a comma-separated string through an out or
 * ref parameter. Each call creates one Sincronizacion and reuses it for all its items, so the
 * integration configuration is read once per call. f_job_sincronizarDocumentos feeds pending
 * documents from the document service into f_str_cambiarEstado.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Web;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using samcore;
using samcore.Modelos.Documentos;
using Controllers.Miscelanea;

namespace Controllers.Clientes.Sincronizacion
{
    public class Sincronizador : ISincronizador
    {
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        /// <summary>
        /// Used only by the overload that looks up integration points by code.
        /// </summary>
        ConsultaBD a_consultaBD { get; }

        public Sincronizador(int p_int_idUsuario, string p_str_eid, string p_str_uid)        
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            a_consultaBD = new ConsultaBD();
        }

        /// <summary>
        /// Items must be objects with id_documento and id_puntoIntegracion, and a missing or
        /// non-numeric value fails only that item. An element that is not a JSON object, or an item
        /// that already has an rta property, throws outside the try and ends the whole call.
        /// </summary>
        public string f_str_cambiarEstado(string p_str_request, out string p_str_cod)
        {
            Newtonsoft.Json.Linq.JArray v_jar_response = Newtonsoft.Json.Linq.JArray.Parse(p_str_request);
            JArray v_jar_arrayResultado = new JArray();
            Sincronizacion v_sincronizacion = new Sincronizacion(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            p_str_cod = "";
            string v_str_rta;
            foreach (Newtonsoft.Json.Linq.JObject token in v_jar_response)
            {
                try
                {
                    v_sincronizacion.m_int_idObjetoSAMM = int.Parse(token["id_documento"].ToString());
                    v_sincronizacion.m_int_idPuntoIntegracion = int.Parse(token["id_puntoIntegracion"].ToString());
                    v_sincronizacion.f_sincronizar();
                    // Successful ids gather with a trailing comma. For example, 5 and 9 succeeding
                    // build "5,9,", which is trimmed to "5,9" below.
                    p_str_cod += v_sincronizacion.m_int_idObjetoSAMM.ToString() + ",";
                    v_str_rta = "OK";
                }
                catch (Exception exc)
                {
                    v_str_rta = exc.Message;
                    // Messages prefixed error| are thrown by Sincronizacion's own checks and are
                    // returned as they are. All other messages get the stack trace appended.
                    if(!exc.Message.StartsWith("error|"))
                      v_str_rta += "|" + exc.StackTrace;
                }

                token.Add("rta", v_str_rta);
                v_jar_arrayResultado.Add(token);
            }
            if (p_str_cod != "")
                p_str_cod = p_str_cod.Substring(0, p_str_cod.Length - 1);


            return v_jar_arrayResultado.ToString();
            }

        /// <summary>
        /// Same flow as f_str_cambiarEstado, but the object id is read from idObjeto. The
        /// successful ids are joined into p_str_codigos, which is empty when no item succeeds.
        /// </summary>
        public string f_str_sincronizar(string p_str_request, ref string p_str_codigos)
        {
            JArray v_jar_resultado = new JArray();
            List<string> v_lista_codigos = new List<string>();

            JArray v_jar_response = Newtonsoft.Json.Linq.JArray.Parse(p_str_request);
            Sincronizacion v_sincronizacion = new Sincronizacion(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);

            string v_cod;
            foreach(JObject token in v_jar_response)
            {
                try
                {
                    v_sincronizacion.m_int_idObjetoSAMM = int.Parse(token["idObjeto"].ToString());
                    v_sincronizacion.m_int_idPuntoIntegracion = int.Parse(token["id_puntoIntegracion"].ToString());
                    v_sincronizacion.f_sincronizar();
                    v_lista_codigos.Add(v_sincronizacion.m_int_idObjetoSAMM.ToString());
                    v_cod = "OK";
                }
                catch (Exception exc)
                {
                    v_cod = exc.Message;
                    if(!exc.Message.StartsWith("error|"))
                       v_cod += "|" + exc.StackTrace;
                }
                token.Add("rta", v_cod);
                v_jar_resultado.Add(token);
            }

            p_str_codigos = string.Join(",", v_lista_codigos.ToArray());
            
            return v_jar_resultado.ToString();
        }

        /// <summary>
        /// Runs every point whose puntoIntegracion_codigo matches against every id in the request,
        /// which must be an array of integers. Example: two matching points and [3,4] give four
        /// result objects, and "3,4,3,4" as codes if all succeed. When no point matches, the result
        /// is an empty array.
        /// </summary>
        public string f_str_sincronizar(string p_str_codigoPuntoIntegracion, string p_str_request, ref string p_str_codigos)
        {
            JArray v_jar_resultado = new JArray();
            List<string> v_lista_codigos = new List<string>();

            JArray v_jar_response = Newtonsoft.Json.Linq.JArray.Parse(p_str_request);
            Sincronizacion v_sincronizacion = new Sincronizacion(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            // Single quotes in the code are doubled, and a null code is treated as empty, before
            // the value goes into the filter.
            DataTable v_dtt_puntosIntegracion = a_consultaBD.f_dtt_datosXtabla("syn_puntoIntegracion", "puntoIntegracion_codigo = '" + (p_str_codigoPuntoIntegracion ?? "").Replace("'", "''") + "'", "id", m_str_eid);

            string v_cod;
            foreach (DataRow v_fila in v_dtt_puntosIntegracion.Rows)
            {                
                // The foreach converts each element to int. A non-integer element throws outside
                // the try and ends the call.
                foreach(int token in v_jar_response)
                {
                    try
                    {
                        v_sincronizacion.m_int_idObjetoSAMM = token;
                        v_sincronizacion.m_int_idPuntoIntegracion = int.Parse(v_fila["id"].ToString());
                        v_sincronizacion.f_sincronizar();
                        v_lista_codigos.Add(v_sincronizacion.m_int_idObjetoSAMM.ToString());
                        v_cod = "OK";
                    }
                    catch (Exception exc)
                    {
                        v_cod = exc.Message;
                        if(!exc.Message.StartsWith("error|"))
                            v_cod += "|" + exc.StackTrace;
                    }
                    
                    // Each result is a new object, so the request elements are not changed.
                    v_jar_resultado.Add(
                        new JObject {
                            {"id_puntoIntegracion", int.Parse(v_fila["id"].ToString())},
                            {"idObjeto", token},
                            {"rta", v_cod}
                        }
                    );
                }
            }

            p_str_codigos = string.Join(",", v_lista_codigos.ToArray());
            return v_jar_resultado.ToString();
        }


        /// <summary>
        /// Job que ejecuta la sincronización automatica de documentos a partir de la tabla syn_documentosASincronizar
        /// haciendo un llamado al metodo f_str_cambiarEstado que cumple con la misma funcionalidad
        /// </summary>        
        public JObject f_job_sincronizarDocumentos()
        {
            // Pending documents are serialized and passed to f_str_cambiarEstado.
            // DocumentosASincronizar must therefore serialize with id_documento and
            // id_puntoIntegracion properties, or every item gets an error rta.
            IDocumentoServicio documentoServicio = FabricaDocumentos.obtenerDocumentoServicio(this.m_int_idUsuario, this.m_str_eid, this.m_str_uid);
            List<DocumentosASincronizar> lstDocumentoServicio = documentoServicio.f_objV_obtenerDocumentosASincronizar();
            string codigosDocumentoSamm;            
            string v_jarResult = (f_str_cambiarEstado(JsonConvert.SerializeObject(lstDocumentoServicio), out codigosDocumentoSamm));
            // The response is built from the successful ids with an "ok|" status, and the per-item
            // results are added under datos.
            JObject lstRta = MiscelaneaWS.f_job_definirRespuesta(codigosDocumentoSamm, "ok|", 0);
            lstRta.Add("datos", JArray.Parse(v_jarResult));
            return lstRta;
        }

    }
}
