using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// Usuarios del sistema (seg_usuario): autenticación, altas y cambios, clave y permisos por
    /// aplicación.
    /// </summary>
    public interface IUsuarioCore
    {
        est_VariablesAutenticacion f_est_validarUsuario(string p_str_usuario, string p_str_clave, string p_str_eid, string p_str_sesion);

        /// <summary>Crea el usuario del registro JSON; "" si quedó creado, si no "error|motivo".</summary>
        string f_str_agregarUsuario(JObject p_job_registro, ref seg_usuario p_obj_usuario);

        /// <summary>Actualiza el usuario que nombra el registro JSON; "" si quedó actualizado, si no "error|motivo".</summary>
        string f_str_actualizarUsuario(JObject p_job_registro, ref seg_usuario p_obj_usuario);

        /// <summary>"positivo|..." si la clave quedó cambiada, si no "error|motivo".</summary>
        string f_str_cambiarClave(int p_int_idUsuario, string p_str_claveAntigua, string p_str_claveNueva, string p_str_claveNuevaConfirmacion, bool p_bol_cambiarClave);

        JArray f_jar_obtenerPermisosXAplicacion(enu_aplicacion p_enu_aplicacion);

        bool f_bool_tienePermisoXCodigoAplicacion(string p_str_codigo, enu_aplicacion p_enu_aplicacion);

        int f_int_terceroClienteAutenticado(int p_int_idUsuario, string p_str_eid);

        bool f_bol_esTecnico(int p_int_idUsuario);
    }
}
