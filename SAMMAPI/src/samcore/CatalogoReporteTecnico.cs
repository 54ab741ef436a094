using System.Data;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    /// <summary>
    /// The catalogues of the technicians' app: active warehouses, cost centres, document types and
    /// default texts of the ente, the spare parts list of the app (mob_repuestos) and the activities
    /// of a work order or one of its programmings (_actividadesReporteUnificado).
    /// </summary>
    internal class CatalogoReporteTecnico : ICatalogoReporteTecnico
    {
        private readonly string m_str_eid;
        private readonly int m_int_idUsuario;

        public CatalogoReporteTecnico(string p_str_eid, int p_int_idUsuario)
        {
            m_str_eid = p_str_eid;
            m_int_idUsuario = p_int_idUsuario;
        }

        public DataTable f_dtt_obtenerBodegas()
        {
            return gen_bodega.f_dttgen_bodegas("active = 1", "bodega", "id, bodega, bodega_codigo", m_str_eid);
        }

        public DataTable f_dtt_obtenerCentrosCosto()
        {
            return doc_centroCosto.f_dttdoc_centroCostos("active = 1", "centroCosto", "id, centroCosto, centroCosto_codigo", m_str_eid);
        }

        public DataTable f_dtt_obtenerTiposDocumento()
        {
            return doc_tipoDocumento.f_dttdoc_tipoDocumentos("active = 1", "tipoDocumento", "id, tipoDocumento, tipoDocumento_codigo", m_str_eid);
        }

        public DataTable f_dtt_obtenerTextosDefecto()
        {
            return gui_textoDefecto.f_dttgui_textoDefectos("active = 1", "textoDefecto", "id, textoDefecto, textoDefecto_codigo, Texto, id_campoTexto", m_str_eid);
        }

        public JArray f_jar_obtenerRepuestos()
        {
            return JArray.FromObject(cat_catalogo_repuesto.f_dtt_repuestosApp());
        }

        public DataTable f_dtt_obtenerActividadesXid(int p_int_idOT, int p_int_idProgramacion)
        {
            return cat_catalogo_actividad.f_dtt_ejecutar_actividadesReporteUnificado(p_int_idOT, p_int_idProgramacion, m_str_eid, m_int_idUsuario, "_actividadesReporteUnificado");
        }
    }
}
