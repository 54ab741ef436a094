/*
 * Resolves the calling user's id, eid and uid, and exposes user creation and update, password
 * change, role lookup and permission lookups through an IUsuarioCore from FabricaUsuario. The
 * parameterless constructor derives all three values from the current request. A name starting
 * with "token@" is resolved through seg_sesion, with the identity's password as the session key;
 * any other name is resolved through seg_usuario. Batch create and update take JSON with a
 * "seg_usuario" array and return a JSON array holding one response per record, in input order.
 * Permission lookups convert the "app" claim of the current token into an application value.
 */
using System;
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;
using samcore;
using SAMMAPI.Models.Request;
using System.Data;
using capadatos.samm_datos;
using System.Configuration;
using SAMMAPI.Models;
using AngleSharp.Dom;
using System.Net.Http;
using System.Web;
namespace Controllers.Seguridad {
    public class Usuario : IUsuario {

        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        public Usuario(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        public Usuario()
        {
            // Each value is queried independently; none of these calls reads the fields set before
            // it.
            m_int_idUsuario = f_int_obtenerIdUsuario();
            m_str_eid = f_str_obtenerEid();
            m_str_uid = f_str_obtenerUid();
        }

        public string f_str_obtenerEid()
        {
            // The name comes from the HTTP context user, but in the token branch the session key
            // comes from Thread.CurrentPrincipal; if that identity is not a
            // BasicAuthenticationIdentity, reading Password throws NullReferenceException.
            string str_valor = HttpContext.Current.User.Identity.Name;
            DataTable dtt_usuario;

            if (str_valor.StartsWith("token@"))
            {
                var identity = System.Threading.Thread.CurrentPrincipal.Identity;
                var basicAuthenticationIdentity = identity as BasicAuthenticationIdentity;
                dtt_usuario = seg_sesion.f_dttseg_sesiones($"sesion='{samcore.MiscelaneaBD.f_str_AsegurarSQL(basicAuthenticationIdentity.Password, false)}'", "", "eid", "");
            }
            else
            {
                dtt_usuario = seg_usuario.f_dttseg_usuarios($"usuario='{samcore.MiscelaneaBD.f_str_AsegurarSQL(str_valor, false)}'", "", "eid", "");
            }

            // When no row matches, the eid defaults to "01".
            if (dtt_usuario.Rows.Count == 0)
            {
                return "01";
            }

            return dtt_usuario.Rows[0]["eid"].ToString();
        }

        public string f_str_obtenerUid()
        {
            // The uid is the license serial held in the "licencia" appSettings key, the same key
            // that license activation writes.
            return ConfigurationManager.AppSettings["licencia"];
        }

        public int f_int_obtenerIdUsuario()
        {
            string str_valor = HttpContext.Current.User.Identity.Name;
            DataTable dtt_usuario;
            if (str_valor.StartsWith("token@")) {
                var l_identity = System.Threading.Thread.CurrentPrincipal.Identity;
                var basicAuthenticationIdentity = l_identity as BasicAuthenticationIdentity;
                // The session creator's id is requested as "id_usuario_creo id", so both branches
                // are read through the "id" column below.
                dtt_usuario = seg_sesion.f_dttseg_sesiones($"sesion='{samcore.MiscelaneaBD.f_str_AsegurarSQL(basicAuthenticationIdentity.Password, false)}'", "", "id_usuario_creo id", "");
            }
            else {
                dtt_usuario = seg_usuario.f_dttseg_usuarios($"usuario='{samcore.MiscelaneaBD.f_str_AsegurarSQL(str_valor, false)}'", "", "id", "");
            }

            if (dtt_usuario.Rows.Count == 0)
            {
                // An unknown user or session yields id 0 instead of an exception.
                return 0;
            }

            // The value is parsed from its text form; a non-numeric value throws FormatException.
            return int.Parse(dtt_usuario.Rows[0]["id"].ToString());
        }

        #region CRUD

        #region USUARIO

        public string f_str_crearUsuario(string p_str_request)
        {
            int _loc_id;
            string _loc_usuario = "";
            string _loc_letreroLe = "";
            IMiscelaneaWS rmiscelanea = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            var _loc_obet = JObject.Parse(p_str_request);
            JArray _loc_arrayAuxiliar = new JArray();
            // The body must be an object with a "seg_usuario" array; if that key is missing,
            // SelectToken returns null and ToString throws.
            JArray _loc_datos = JArray.Parse(_loc_obet.SelectToken("seg_usuario").ToString());
            samcore.IUsuarioCore usuario = FabricaUsuario.f_obtenerUsuario(m_int_idUsuario, m_str_eid, m_str_uid);
            // Passed by ref on every iteration; after each call its a_int_id becomes the id
            // reported for that record.
            seg_usuario l_seg_usuario = default;
            for (int i = 0; i < _loc_datos.Count; i++)
            {
                var _loc_registro = (JObject)_loc_datos[i];
                _loc_id = 0;
                _loc_letreroLe = usuario.f_str_agregarUsuario(_loc_registro, ref l_seg_usuario);
                // An empty message from the core means success; for example, two valid records
                // produce two "ok|Se creo correctamente" entries, each with its new id.
                if (_loc_letreroLe == "")
                    _loc_letreroLe = "ok|Se creo correctamente";
                _loc_id = l_seg_usuario.a_int_id;
                // A record without "usuario" is reported with a null name.
                _loc_usuario = _loc_registro.SelectToken("usuario") == null ? null : _loc_registro.SelectToken("usuario").ToString();
                _loc_arrayAuxiliar.Add(rmiscelanea.f_job_armarRespuesta(_loc_usuario, _loc_letreroLe, _loc_id));
            }

            return _loc_arrayAuxiliar.ToString();
        }

        public string f_str_actualizarUsuario(string p_str_request)
        {
            int _loc_id;
            string _loc_usuario = "";
            string _loc_letreroLe = "";
            IMiscelaneaWS rmiscelanea = new MiscelaneaWS(m_int_idUsuario, m_str_eid, m_str_uid);
            var _loc_obet = JObject.Parse(p_str_request);
            JArray _loc_arrayAuxiliar = new JArray();
            JArray _loc_datos = JArray.Parse(_loc_obet.SelectToken("seg_usuario").ToString());
            samcore.IUsuarioCore usuario = FabricaUsuario.f_obtenerUsuario(m_int_idUsuario, m_str_eid, m_str_uid);
            seg_usuario l_seg_usuario = default;
            for (int i = 0; i < _loc_datos.Count; i++)
            {
                var _loc_registro = (JObject)_loc_datos[i];
                _loc_id = 0;
                _loc_letreroLe = usuario.f_str_actualizarUsuario(_loc_registro, ref l_seg_usuario);
                // An empty message means success; any other message is passed through unchanged
                // for that record.
                if (_loc_letreroLe == "")
                    _loc_letreroLe = "ok|Se actualizó correctamente";

                _loc_id = l_seg_usuario.a_int_id;
                _loc_usuario = _loc_registro.SelectToken("usuario") == null ? null : _loc_registro.SelectToken("usuario").ToString();
                _loc_arrayAuxiliar.Add(rmiscelanea.f_job_armarRespuesta(_loc_usuario, _loc_letreroLe, _loc_id));
            }

            return _loc_arrayAuxiliar.ToString();
        }

        public JObject f_job_cambiarClave(CambiarClaveRequest request)
        {
            samcore.IUsuarioCore usuario = FabricaUsuario.f_obtenerUsuario(m_int_idUsuario, m_str_eid, m_str_uid);

            // Always changes the password of the current m_int_idUsuario, never of a user named in
            // the request.
            string letrero = usuario.f_str_cambiarClave(m_int_idUsuario, request.ClaveAntigua, request.ClaveNueva, request.ClaveNuevaConfirmacion, false);
            // Any message that does not begin with the text of respuesta.positivo is raised as an
            // ArgumentException carrying that message.
            if (!letrero.StartsWith(respuesta.positivo.ToString()))
            {
                throw new ArgumentException(letrero);
            }

            return MiscelaneaWS.f_job_armarRespuestaExitosa(letrero);
        }
        #endregion USUARIO
        #endregion 

        /// <summary>
        /// Returns "cliente" when the core reports a positive client id for the user. Otherwise, a
        /// technician gets "operador" when the profile code is "OPERADOR" and "tecnico" for any
        /// other profile, and everyone else gets "". For example, a client id of 5 returns
        /// "cliente" without the technician check.
        /// </summary>
        internal string f_str_rolApp()
        {
            string str_rol = "";

            samcore.IUsuarioCore l_usuario = samcore.FabricaUsuario.f_obtenerUsuario(m_int_idUsuario, m_str_eid, m_str_uid);
            int int_clienteAutenticado = l_usuario.f_int_terceroClienteAutenticado(m_int_idUsuario, m_str_eid);

            str_rol = int_clienteAutenticado > 0 ? "cliente" : "";

            if (str_rol == "" && l_usuario.f_bol_esTecnico(m_int_idUsuario))
            {
                seg_usuario l_USR = new seg_usuario(m_int_idUsuario, -1);
                seg_perfil seg_perfil = new seg_perfil(l_USR.a_int_id_perfil, -1);
                str_rol = seg_perfil.a_str_perfil_codigo == "OPERADOR" ? "operador" : "tecnico";
            }

            return str_rol;
        }

        public JObject f_job_obtenerPermisos()
        {
            // A missing or empty "app" claim fails before any permission lookup.
            string app = TokenGenerator.f_str_getClaimValue("app");
            if (string.IsNullOrEmpty(app))
            {
                throw new ArgumentException("error|Especificación erronea de app en el token");
            }

            samcore.IUsuarioCore l_usuario = samcore.FabricaUsuario.f_obtenerUsuario(m_int_idUsuario, m_str_eid, m_str_uid);
            JArray l_jarArrayAux = l_usuario.f_jar_obtenerPermisosXAplicacion(samcore.Miscelanea.f_enu_textToNombreApp(app));

            return new JObject { { "permisos", l_jarArrayAux } };
        }

        public JObject f_job_obtenerPermiso(string p_str_codigo)
        {
            string app = TokenGenerator.f_str_getClaimValue("app");
            if (string.IsNullOrEmpty(app))
            {
                throw new ArgumentException("error|Especificación erronea de app en el token");
            }

            samcore.IUsuarioCore l_usuario = samcore.FabricaUsuario.f_obtenerUsuario(m_int_idUsuario, m_str_eid, m_str_uid);
            // Checks a single permission code for the token's application, rather than listing all
            // permissions as f_job_obtenerPermisos does.
            bool bol_tienePermiso = l_usuario.f_bool_tienePermisoXCodigoAplicacion(p_str_codigo, samcore.Miscelanea.f_enu_textToNombreApp(app));

            return new JObject { { "tienePermiso", bol_tienePermiso } };
        }
    }
}
