/*
 * Builds the document services, each a new object carrying the caller's user id, eid and uid, so
 * no state is shared between calls. The quotation class is handed out through two interfaces:
 * obtenerCotizacion for showing quotations and obtenerCotizacion2 for creating them.
 */
namespace samcore
{
    /// <summary>The document services for the caller (user id, eid, uid).</summary>
    public static partial class FabricaDocumentos
    {
        public static IDocumentoSolicitud obtenerSolicitud(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new DocumentoSolicitud(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        public static IDocumentoEntrable obtenerEntrada(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            // The entry service comes back typed as IDocumentoEntrable, unlike the naming of the
            // other interfaces here.
            return new DocumentoEntrada(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        public static IDocumentoSalida obtenerDocumentoSalida(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new DocumentoSalida(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        public static IDocumentoGasto obtenerDocumentoGasto(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new DocumentoGasto(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        public static IDocumentoOrdenTrabajo obtenerOrdenTrabajo(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new DocumentoOrdenTrabajo(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        public static IDocumentoOrdenCompra obtenerDocumentoOrdenCompra(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new DocumentoOrdenCompra(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        /// <summary>A quotation as the API shows it.</summary>
        public static IDocumentoCotizable obtenerCotizacion(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            // Same class that obtenerCotizacion2 returns, seen only through its display members.
            return new DocumentoCotizacion(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        /// <summary>The creator of quotations.</summary>
        public static IDocumentoCotizacion obtenerCotizacion2(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            // Same class as obtenerCotizacion, exposed through the creation interface; each call
            // still makes a separate instance.
            return new DocumentoCotizacion(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        public static IDocumentoAlquiler obtenerAlquiler(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            return new DocumentoAlquiler(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        public static IDocumentoServicio obtenerDocumentoServicio(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            // The common service has the lookups, state changes and metadata shared by every
            // document kind.
            return new DocumentoServicio(p_int_idUsuario, p_str_eid, p_str_uid);
        }
    }
}
