/*
 * Handles the reply step for a generic integration system. When the integration point code is
 * "cambioestado" in any letter case, it copies the web service response body into the shared
 * result field and reports the document state with the call's success flag. Every other code is
 * logged as "No tiene manejo".
 */
using System;
using System.Data;
using System.Data.Common;
using System.Web;
using capadatos;
using Newtonsoft.Json.Linq;
using samcore;
using samm_logica;

namespace Controllers.Clientes.Sincronizacion
{
    public class Generico : SistemaIntegrar
    {

        public Generico(capadatos.samm_datos.syn_sistemaIntegrar p_obj_sistemaIntegrar, int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_urlConsumir, int p_int_idObjetoSAMM, capadatos.samm_datos.syn_puntoIntegracion p_obj_puntoIntegracion)
            : base(p_obj_sistemaIntegrar, p_int_idUsuario, p_str_eid, p_str_uid, p_str_urlConsumir, p_int_idObjetoSAMM, p_obj_puntoIntegracion)
        {

        }

        public void f_autenticar()
        {

        }
        public void f_enviarInformacion(DataSet p_dts_datos)
        {

        }

        public override void f_manejarRespuesta()
        {
            string t_str_resultado;

            switch (m_obj_puntoIntegracion.a_str_puntoIntegracion_codigo.ToLower())
            {

                case "cambioestado":
                    t_str_resultado = f_str_cambiarEstadodocumento();
                    break;
                default:
                    t_str_resultado = "No tiene manejo";
                    break;
            }

            f_generarLog("logManejoResp_" + m_obj_sistemaIntegrar.a_str_sistemaIntegrar_codigo, t_str_resultado);
        }

        /// <summary>
        /// Returns an empty string when the state report completes and the exception message when
        /// it throws, so the log written by f_manejarRespuesta holds only error text.
        /// </summary>
        private string f_str_cambiarEstadodocumento() {
            try
            {
                m_str_resultadoEnvioDatos = m_webService.m_str_bodyResponse;
                f_manejarRespuestaEstadoDocumento(m_obj_puntoIntegracion.a_int_id, m_webService.m_bol_consumoExitoso);
                return string.Empty;
            }
            catch (Exception exc)
            {
                return exc.Message;
            }
        }
    }
}
