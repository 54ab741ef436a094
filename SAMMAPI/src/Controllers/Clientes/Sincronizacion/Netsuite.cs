/*
 * Builds the outgoing payload from a DataSet as a one-element JSON array and passes it to the base
 * class's string send path. After a call, it routes handling by the integration point's code:
 * "cambioestado" stores the response body and hands the point id and success flag to the shared
 * document-state handler. Every other code is recorded as unhandled. The outcome text is always
 * written to a log named after the integrated system's code.
 */
using System;
using SAMMAPI.Models;
using capadatos.samm_datos;
using samcore;
using System.Data;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json;
using System.Runtime.InteropServices.ComTypes;

namespace Controllers.Clientes.Sincronizacion
{
    public class Netsuite : SistemaIntegrar
    {
        public Netsuite(syn_sistemaIntegrar p_obj_sistemaIntegrar, int p_int_idUsuario, string p_str_eid, string p_str_uid, string p_str_urlConsumir, int p_int_idObjetoSAMM, syn_puntoIntegracion p_obj_puntoIntegracion) : base(p_obj_sistemaIntegrar, p_int_idUsuario, p_str_eid, p_str_uid, p_str_urlConsumir, p_int_idObjetoSAMM, p_obj_puntoIntegracion)
        {
        }

        public void f_autenticar()
        {
        }

        public override void f_enviarInformacion(DataSet p_dts_datos)
        {
            // Wraps the parsed JSON as the array's only element, so the string overload receives
            // "[ … ]" even when f_str_armarJSON yields a single object; text that is not valid
            // JSON makes JToken.Parse throw.
            JArray jsonArray = new JArray
        {
            JToken.Parse(f_str_armarJSON(p_dts_datos))
        };

            f_enviarInformacion(jsonArray.ToString());
        }

        public override void f_manejarRespuesta()
        {
            string resultado;
            // Lower-casing makes the code comparison case-insensitive, so "CambioEstado" also
            // matches.
            switch (m_obj_puntoIntegracion.a_str_puntoIntegracion_codigo.ToLower())
            {
                case "cambioestado":
                    resultado = f_str_cambiarEstadodocumento();
                    break;

                default:
                    resultado = "No tiene manejo";
                    break;
            }
            f_generarLog("logManejoResp_" + m_obj_sistemaIntegrar.a_str_sistemaIntegrar_codigo, resultado);
        }

		private string f_str_cambiarEstadodocumento()
		{
			try
			{
				// The raw body is copied into the shared result field before the state handler
				// runs.
				m_str_resultadoEnvioDatos = m_webService.m_str_bodyResponse;
				f_manejarRespuestaEstadoDocumento(m_obj_puntoIntegracion.a_int_id, m_webService.m_bol_consumoExitoso);
				return string.Empty;
			}
			catch (Exception ex)
			{
				// The exception text becomes the logged result instead of propagating out of
				// f_manejarRespuesta.
				return ex.Message;
			}
		}
	}
}
