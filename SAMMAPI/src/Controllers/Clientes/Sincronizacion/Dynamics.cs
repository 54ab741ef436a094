/*
 * Sends data to a Dynamics integration and handles its replies. For an integration point coded
 * "dynamics", the base class turns the DataSet into JSON, which is wrapped under the first table's
 * name before it is sent; other points use the base send. After a call, only a "cambioestado"
 * point gets a reply step, which stores the response body and reports the document state. Every
 * outcome is written to a log named after the system code.
 */
using System;
using System.Data;
using Newtonsoft.Json.Linq;

namespace Controllers.Clientes.Sincronizacion
{
    public class Dynamics : SistemaIntegrar
    {
        public Dynamics(capadatos.samm_datos.syn_sistemaIntegrar p_obj_sistemaIntegrar, int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_urlConsumir, int p_int_idObjetoSAMM, capadatos.samm_datos.syn_puntoIntegracion p_obj_puntoIntegracion)
            : base(p_obj_sistemaIntegrar, p_int_idUsuario, p_str_eid, p_str_uid, p_str_urlConsumir, p_int_idObjetoSAMM, p_obj_puntoIntegracion)
        {
        }

        public override void f_enviarInformacion(DataSet p_dts_datos)
        {
            string t_str_puntoIntegracionDynamics = "dynamics";
            // The point code is compared in lower case, so "Dynamics" and "DYNAMICS" both take
            // this path.
            if (m_obj_puntoIntegracion.a_str_puntoIntegracion_codigo.ToLower() == t_str_puntoIntegracionDynamics)
            {
                // With a first table named Pedido, the payload becomes {"Pedido": <JSON from
                // f_str_armarJSON>}.
                JObject t_jbj_informacion = new JObject
            {
                { p_dts_datos.Tables[0].TableName, JToken.Parse(f_str_armarJSON(p_dts_datos)) }
            };
             
                f_enviarInformacion(t_jbj_informacion.ToString());
            }
            else
            {
                base.f_enviarInformacion(p_dts_datos);
            }
        }

        public override void f_manejarRespuesta()
        {
            string t_str_resultado;

            switch (m_obj_puntoIntegracion.a_str_puntoIntegracion_codigo.ToLower())
            {
                case "cambioestado":
                    t_str_resultado = f_str_cambiarEstadoDocumento();
                    break;
                default:
                    t_str_resultado = "No tiene manejo";
                    break;
            }

            // The log text is empty on success, the exception message on failure, or "No tiene
            // manejo" for a point code with no handling.
            f_generarLog("logManejoResp_" + m_obj_sistemaIntegrar.a_str_sistemaIntegrar_codigo, t_str_resultado);
        }

        private string f_str_cambiarEstadoDocumento()
        {
            try
            {
                m_str_resultadoEnvioDatos = m_webService.m_str_bodyResponse;
                f_manejarRespuestaEstadoDocumento(m_obj_puntoIntegracion.a_int_id, m_webService.m_bol_consumoExitoso);
                return string.Empty;
            }
            catch (Exception t_exc_exception)
            {
                return t_exc_exception.Message;
            }
        }
    }
}
