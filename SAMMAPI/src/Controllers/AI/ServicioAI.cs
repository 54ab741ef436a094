/*
 * Classifies a case for one user, eid and uid. It validates the request, then passes the document
 * id, the message and a template path to a classifier from FabricaIA, and copies the classifier's
 * answer into response DTOs. The constructor resolves the log folder and f_tsk_clasificarCaso
 * resolves the template, both through Server.MapPath on HttpContext.Current, so both must run
 * inside a web request.
 */
using System;
using System.Threading.Tasks;
using samcore.AI;
using SAMMAPI.Models.DTO.AI;

namespace Controllers.AI
{
    public class ServicioAI : IServicioAI
    {
        private readonly int a_int_idUsuario;
        private readonly string a_str_eid;
        private readonly string a_str_uid;
        private readonly IClasificadorCasoAI a_clasificadorCasoAI;

        public ServicioAI(int p_int_idUsuario, string p_str_eid, string p_str_uid) 
        {
            this.a_int_idUsuario = p_int_idUsuario;
            this.a_str_eid = p_str_eid;
            this.a_str_uid = p_str_uid;
            // Built once per instance; the classifier receives the same user, eid and uid plus the
            // mapped log folder.
            this.a_clasificadorCasoAI = FabricaIA.f_obj_obtenerClasificadorCaso(this.a_int_idUsuario, this.a_str_eid, this.a_str_uid,
                System.Web.HttpContext.Current.Server.MapPath("~/plantillas/logs/anthropic"));
        }

        public async Task<RespuestaClasificacionCasoDTO> f_tsk_clasificarCaso(SolicitudClasificacionCasoDTO p_obj_solicitud)
        {
            // A null request or an id of zero or less fails first, so a request missing both
            // fields reports only the id.
            if (p_obj_solicitud == null || p_obj_solicitud.IdDocumento <= 0)
                throw new Exception("El campo 'IdDocumento' es requerido.");
            if (string.IsNullOrWhiteSpace(p_obj_solicitud.Mensaje))
                throw new Exception("El campo 'Mensaje' es requerido.");

            var ruta_plantilla = System.Web.HttpContext.Current.Server.MapPath("~/plantillas/agents/triage1.xml");
            var resultado = await a_clasificadorCasoAI.f_tsk_clasificarSolicitud(p_obj_solicitud.IdDocumento, p_obj_solicitud.Mensaje, ruta_plantilla);
            return new RespuestaClasificacionCasoDTO
            {
                Respuesta = resultado.Respuesta,
                Analisis = new AnalisisClasificacionCasoDTO
                {
                    Prioridad = resultado.Analisis.Prioridad,
                    Razonamiento = resultado.Analisis.Razonamiento,
                    IdAsignado = resultado.Analisis.IdAsignado,
                    UsuarioAsignado = resultado.Analisis.UsuarioAsignado,
                    Orientacion = resultado.Analisis.Orientacion
                }
            };
        }
    }
}
