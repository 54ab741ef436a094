using System.Data;

namespace samm_logica
{
    /// <summary>
    /// Business rules of documents. Partial: members that one area alone calls live in that area's
    /// own file.
    /// </summary>
    public partial class Documento
    {
        /// <summary>
        /// Id of the state of code <paramref name="p_str_codigoEstado"/> (e.g. "NUE") of the document
        /// type <paramref name="p_int_idTipoDocumento"/>; 0 when the type has no such state.
        /// </summary>
        public static int f_int_estadoDocumento(string p_str_codigoEstado, int p_int_idTipoDocumento, string p_str_eid)
        {
            DataTable t_dtt_estado = samcore.Documento.f_dts_ejecutar("_obtenerEstadoDocumento",
                samcore.Documento.p("p_estadoTipoDocumento_codigo", p_str_codigoEstado),
                samcore.Documento.p("p_id_tipoDocumento", p_int_idTipoDocumento),
                samcore.Documento.p("p_eid", p_str_eid)).Tables[0];
            return t_dtt_estado.Rows.Count == 0 ? 0 : System.Convert.ToInt32(t_dtt_estado.Rows[0]["id"]);
        }
    }
}
