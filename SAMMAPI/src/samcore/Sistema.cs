/*
 * Gives the systems of a piece of equipment as a JSON array, for the user and ente this object was
 * built with. The query itself runs in cat_sistema.
 */
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    internal class Sistema : ISistema
    {
        private readonly int m_int_idUsuario;
        private readonly string m_str_eid;
        private readonly string m_str_uid;

        public Sistema(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
        }

        /// <summary>The procedure gives the systems as JSON text (an array); none gives an empty list.</summary>
        public object f_obj_obtenerSistemasXEquipo(int p_int_idEquipo)
        {
            // The user id and eid set in the constructor scope the query, and the equipment id
            // comes from the caller.
            string t_str_sistemas = cat_sistema.f_str_obtenerSistemasXEquipo(p_int_idEquipo, m_int_idUsuario, m_str_eid);
            return string.IsNullOrEmpty(t_str_sistemas) ? new JArray() : JArray.Parse(t_str_sistemas);
        }
    }
}
