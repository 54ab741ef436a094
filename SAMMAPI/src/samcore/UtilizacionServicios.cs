using System.Configuration;
using System.Text;
using capadatos.samm_datos;

namespace samcore
{
    /// <summary>
    /// The request log over seg_registroPeticion: a row per request (who, from where, which
    /// service, the content), then its outcome (success and the answer).
    /// </summary>
    internal class UtilizacionServicios : IUtilizacionServicios
    {
        /// <summary>Ente the rows are written under; the calls of the log carry none.</summary>
        private const string c_str_eid = "01";

        private int m_int_idPeticion;
        private int m_int_idUsuario;

        /// <summary>Returns the id of the new row, 0 when it could not be written.</summary>
        public int f_int_registrarPeticion(int p_int_idUsuario, string p_str_ip, string p_str_modulo, string p_str_nombre, string p_str_contenido)
        {
            seg_registroPeticion obj_peticion = new seg_registroPeticion(p_int_idUsuario)
            {
                a_str_urlServicio = p_str_ip ?? "",
                a_str_modulo = p_str_modulo ?? "",
                a_str_aplicacion = p_str_nombre ?? "",
                a_str_registroPeticion = p_str_contenido ?? "",
                a_int_id_usuario = p_int_idUsuario,
                a_dbl_tamanoPeticion = Encoding.UTF8.GetByteCount(p_str_contenido ?? ""),
                a_bol_esExitosa = false,
                a_str_mensajeRespuesta = ""
            };
            obj_peticion.f_strInsertar(ConfigurationManager.AppSettings["licencia"], c_str_eid);
            m_int_idPeticion = obj_peticion.a_int_id;
            m_int_idUsuario = p_int_idUsuario;
            return obj_peticion.a_int_id;
        }

        /// <summary>
        /// Marks the row with the outcome and the answer; <paramref name="p_str_codigoPeticion"/>,
        /// when given, becomes the row's code. With <paramref name="p_bol_respuestaEnArchivo"/> the
        /// answer is also written to ~/plantillas/logs/&lt;aplicacion&gt;/&lt;id&gt;_response.txt in the site.
        /// </summary>
        public void s_marcarRespuestaPeticion(int IdDetallePeticion, bool Estado, string Respuesta, bool p_bol_respuestaEnArchivo = false, string p_str_codigoPeticion = "")
        {
            seg_registroPeticion obj_peticion = new seg_registroPeticion(IdDetallePeticion, m_int_idUsuario);
            obj_peticion.a_bol_esExitosa = Estado;
            obj_peticion.a_str_mensajeRespuesta = Respuesta ?? "";
            if (!string.IsNullOrEmpty(p_str_codigoPeticion))
                obj_peticion.a_str_registroPeticion_codigo = p_str_codigoPeticion;
            obj_peticion.f_strActualizar();

            if (p_bol_respuestaEnArchivo && obj_peticion.a_int_id > 0)
                FabricaArchivo.f_obj_obtenerArchivo().f_str_crearYalamacenarTxt(obj_peticion.a_int_id + "_response.txt", @"plantillas\logs\" + obj_peticion.a_str_aplicacion, Respuesta ?? "", false);
        }

        public void s_marcarRespuestaPeticion(bool Estado, string Respuesta, bool p_bol_respuestaEnArchivo = false, string p_str_codigoPeticion = "")
        {
            s_marcarRespuestaPeticion(m_int_idPeticion, Estado, Respuesta, p_bol_respuestaEnArchivo, p_str_codigoPeticion);
        }
    }
}
