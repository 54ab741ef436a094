/*
 * Holds the caller's id, eid and uid for the partial Servicio class and obtains from FServicios,
 * once per instance, the IServicios object to which its checklist methods delegate.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Controllers.Miscelanea;
using samcore;

namespace Controllers.Servicios.Servicio
{
    public partial class Servicio : IServicio
    {
        private int a_int_idUsuario { get; }
        private string a_str_eid { get; }
        private string a_str_uid { get; }
        private IServicios a_servicios { get; }

        public Servicio(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            a_int_idUsuario = p_int_idUsuario;
            a_str_eid = p_str_eid;
            a_str_uid = p_str_uid;
            a_servicios = FServicios.getServicios(a_str_eid, a_str_uid, a_int_idUsuario);
        }
    }
}
