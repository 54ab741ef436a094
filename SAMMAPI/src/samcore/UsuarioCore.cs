using System;
using System.Collections.Generic;
using System.Data;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Usuarios de seg_usuario. La clave se guarda como la huella de FabricaCriptografia y solo
    /// se compara por ella.
    /// </summary>
    internal class UsuarioCore : IUsuarioCore
    {
        private const string c_str_credencialesInvalidas = "Usuario o clave incorrectos";

        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;
        private readonly ICriptografia m_criptografia = FabricaCriptografia.f_obj_obtenerCriptografia();

        public UsuarioCore(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        /// <summary>
        /// Autenticado cuando el usuario existe en la empresa, la huella de la clave es la guardada
        /// y el usuario está activo y habilitado. Cada intento queda en el usuario: un acierto
        /// suma un ingreso y deja en cero los intentos fallidos, un fallo suma un intento fallido.
        /// p_str_sesion (el token que se emite o la clave guardada) no interviene en la validación.
        /// </summary>
        public est_VariablesAutenticacion f_est_validarUsuario(string p_str_usuario, string p_str_clave, string p_str_eid, string p_str_sesion)
        {
            est_VariablesAutenticacion est_resultado = new est_VariablesAutenticacion { str_mensaje = c_str_credencialesInvalidas };
            int int_id = f_int_idXUsuario(p_str_usuario, p_str_eid);
            if (int_id == 0)
                return est_resultado;

            seg_usuario obj_usuario = new seg_usuario(int_id, int_id);
            if (obj_usuario.a_str_clave != m_criptografia.f_str_crearHASH(p_str_clave))
            {
                obj_usuario.a_int_intentosFallidos += 1;
                obj_usuario.a_dat_fechaIntentoFallido_fh = DateTime.Now;
            }
            else if (!obj_usuario.a_bol_active || !obj_usuario.a_bol_habilitado)
            {
                est_resultado.str_mensaje = "Usuario inactivo";
            }
            else
            {
                obj_usuario.a_int_numeroIngresos += 1;
                obj_usuario.a_dat_fechaUltimoIngreso_fh = DateTime.Now;
                obj_usuario.a_int_intentosFallidos = 0;
                est_resultado = new est_VariablesAutenticacion { bln_autenticado = true, int_id_usuario = int_id, str_mensaje = "" };
            }

            string str_error = obj_usuario.f_strActualizar();
            if (str_error != "")
                throw new ApplicationException(str_error);
            return est_resultado;
        }

        public string f_str_agregarUsuario(JObject p_job_registro, ref seg_usuario p_obj_usuario)
        {
            p_obj_usuario = new seg_usuario(m_int_idUsuario);
            string str_error = s_asignarCampos(p_job_registro, p_obj_usuario);
            if (str_error != "")
                return str_error;
            if (p_obj_usuario.a_str_usuario == "" || p_obj_usuario.a_str_clave == "")
                return "error|El usuario y la clave son obligatorios";
            if (f_int_idXUsuario(p_obj_usuario.a_str_usuario, m_str_eid) != 0)
                return "error|El usuario ya existe";

            str_error = p_obj_usuario.f_strInsertar(m_str_uid, m_str_eid);
            return str_error == "" ? "" : "error|" + str_error;
        }

        public string f_str_actualizarUsuario(JObject p_job_registro, ref seg_usuario p_obj_usuario)
        {
            int int_id = f_int_idXUsuario(p_job_registro.Value<string>("usuario"), m_str_eid);
            p_obj_usuario = int_id == 0 ? new seg_usuario(m_int_idUsuario) : new seg_usuario(int_id, m_int_idUsuario);
            if (int_id == 0)
                return "error|El usuario no existe";

            string str_error = s_asignarCampos(p_job_registro, p_obj_usuario);
            if (str_error != "")
                return str_error;
            str_error = p_obj_usuario.f_strActualizar();
            return str_error == "" ? "" : "error|" + str_error;
        }

        /// <summary>
        /// Cambia la clave del usuario si la antigua es la guardada y la nueva, no vacía, coincide
        /// con su confirmación. p_bol_cambiarClave queda como la marca de "debe cambiar la clave".
        /// </summary>
        public string f_str_cambiarClave(int p_int_idUsuario, string p_str_claveAntigua, string p_str_claveNueva, string p_str_claveNuevaConfirmacion, bool p_bol_cambiarClave)
        {
            seg_usuario obj_usuario = new seg_usuario(p_int_idUsuario, m_int_idUsuario);
            if (obj_usuario.a_int_id == 0)
                return "error|El usuario no existe";
            if (obj_usuario.a_str_clave != m_criptografia.f_str_crearHASH(p_str_claveAntigua))
                return "error|La clave actual no es correcta";
            if (string.IsNullOrEmpty(p_str_claveNueva))
                return "error|La clave nueva no puede estar vacía";
            if (p_str_claveNueva != p_str_claveNuevaConfirmacion)
                return "error|La clave nueva y su confirmación no coinciden";

            obj_usuario.a_str_clave = m_criptografia.f_str_crearHASH(p_str_claveNueva);
            obj_usuario.a_bol_cambiarClave = p_bol_cambiarClave;
            obj_usuario.a_dat_fechaUltimoCambioClave_fh = DateTime.Now;
            string str_error = obj_usuario.f_strActualizar();
            return str_error == "" ? respuesta.positivo + "|Clave actualizada" : "error|" + str_error;
        }

        /// <summary>Los permisos del perfil del usuario en la aplicación, como los lista la base de datos (un arreglo JSON).</summary>
        public JArray f_jar_obtenerPermisosXAplicacion(enu_aplicacion p_enu_aplicacion)
        {
            string str_permisos = seg_perfil_funcionalidad.f_str_listarPermisosXAplicacion(m_int_idUsuario, (int)p_enu_aplicacion, m_str_eid);
            return str_permisos == "" ? new JArray() : JArray.Parse(str_permisos);
        }

        public bool f_bool_tienePermisoXCodigoAplicacion(string p_str_codigo, enu_aplicacion p_enu_aplicacion)
        {
            return seg_perfil_funcionalidad.f_bol_obtenerPermisoXCodigoAplicacion(p_str_codigo, m_int_idUsuario, (int)p_enu_aplicacion, m_str_eid);
        }

        public int f_int_terceroClienteAutenticado(int p_int_idUsuario, string p_str_eid)
        {
            return samm_logica.Seguridad.f_int_terceroClienteAutenticado(p_int_idUsuario, p_str_eid);
        }

        /// <summary>Si el cargo del usuario es de técnico (seg_cargo.esTecnico).</summary>
        public bool f_bol_esTecnico(int p_int_idUsuario)
        {
            seg_usuario obj_usuario = new seg_usuario(p_int_idUsuario, m_int_idUsuario);
            return obj_usuario.a_int_id_cargo != 0 && new seg_cargo(obj_usuario.a_int_id_cargo, m_int_idUsuario).a_bol_esTecnico;
        }

        private static int f_int_idXUsuario(string p_str_usuario, string p_str_eid)
        {
            DataTable dtt_usuario = tablas.f_dts_ejecutarDataSet("_obtenerUsuarioXUsuario", new List<KeyValuePair<string, string>> {
                new KeyValuePair<string, string>("@p_usuario", p_str_usuario ?? ""),
                new KeyValuePair<string, string>("@p_eid", p_str_eid ?? "") }).Tables[0];
            return dtt_usuario.Rows.Count == 0 ? 0 : Convert.ToInt32(dtt_usuario.Rows[0]["id"]);
        }

        /// <summary>
        /// Pasa el registro a los campos de seg_usuario (MapeoJson); una clave recibida se guarda
        /// como su huella. Devuelve el error de un valor que no sirve.
        /// </summary>
        private string s_asignarCampos(JObject p_job_registro, seg_usuario p_obj_usuario)
        {
            try
            {
                MapeoJson.s_asignarCampos(p_job_registro, p_obj_usuario);
            }
            catch (FormatException ex)
            {
                return ex.Message;
            }
            if (!string.IsNullOrEmpty(p_job_registro.GetValue("clave", StringComparison.OrdinalIgnoreCase)?.ToString()))
                p_obj_usuario.a_str_clave = m_criptografia.f_str_crearHASH(p_obj_usuario.a_str_clave);
            return "";
        }
    }
}
