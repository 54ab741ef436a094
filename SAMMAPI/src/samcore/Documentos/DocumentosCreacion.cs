/*
 * Every creator here follows the same steps in the same order. It sets a new document of its kind
 * on the ref argument, then runs the base preparation on the JSON record. Only when that reply is
 * empty does it insert the document and pass the insert's reply, the record and the document to
 * the base finishing step. Because the ref is set before preparation, the caller holds the
 * document object even when creation stops early. The creators differ only in the capadatos type
 * they build.
 */
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    // The creators of each kind of document: a new capadatos document of the kind, filled from the
    // record and inserted with the caller's uid and eid.

    internal partial class DocumentoSolicitud : Documento, IDocumentoSolicitud
    {
        public DocumentoSolicitud(int p_int_idUsuario, string p_str_eid, string p_str_uid) : base(p_int_idUsuario, p_str_eid, p_str_uid) { }

        /// <summary>
        /// A non-empty reply from preparation is returned as it is, and nothing is inserted.
        /// </summary>
        public string f_str_crearSolicitud(JObject p_job_solicitud, ref doc_documento_solicitud p_doc_solicitud)
        {
            p_doc_solicitud = new doc_documento_solicitud(m_int_idUsuario);
            string t_str_res = f_str_prepararDocumento(p_job_solicitud, p_doc_solicitud);
            if (t_str_res != "") return t_str_res;
            return f_str_finalizarCreacion(p_doc_solicitud.f_strInsertar(m_str_uid, m_str_eid), p_job_solicitud, p_doc_solicitud);
        }
    }

    /// <summary>
    /// Inputs: a new doc_documento_entrada goes through the same prepare, insert and finish steps.
    /// </summary>
    internal class DocumentoEntrada : Documento, IDocumentoEntrable
    {
        public DocumentoEntrada(int p_int_idUsuario, string p_str_eid, string p_str_uid) : base(p_int_idUsuario, p_str_eid, p_str_uid) { }

        /// <summary>
        /// The same document object is what the insert fills and what the finishing step receives.
        /// </summary>
        public string f_str_crearEntrada(JObject p_job_entrada, ref doc_documento_entrada p_doc_entrada)
        {
            p_doc_entrada = new doc_documento_entrada(m_int_idUsuario);
            string t_str_res = f_str_prepararDocumento(p_job_entrada, p_doc_entrada);
            if (t_str_res != "") return t_str_res;
            return f_str_finalizarCreacion(p_doc_entrada.f_strInsertar(m_str_uid, m_str_eid), p_job_entrada, p_doc_entrada);
        }
    }

    /// <summary>
    /// Outputs: a new doc_documento_salida goes through the same prepare, insert and finish steps.
    /// </summary>
    internal class DocumentoSalida : Documento, IDocumentoSalida
    {
        public DocumentoSalida(int p_int_idUsuario, string p_str_eid, string p_str_uid) : base(p_int_idUsuario, p_str_eid, p_str_uid) { }

        public string f_str_crearSalida(JObject p_job_salida, ref doc_documento_salida p_doc_salida)
        {
            p_doc_salida = new doc_documento_salida(m_int_idUsuario);
            string t_str_res = f_str_prepararDocumento(p_job_salida, p_doc_salida);
            if (t_str_res != "") return t_str_res;
            return f_str_finalizarCreacion(p_doc_salida.f_strInsertar(m_str_uid, m_str_eid), p_job_salida, p_doc_salida);
        }
    }

    internal partial class DocumentoGasto : Documento, IDocumentoGasto
    {
        public DocumentoGasto(int p_int_idUsuario, string p_str_eid, string p_str_uid) : base(p_int_idUsuario, p_str_eid, p_str_uid) { }

        /// <summary>
        /// The report overload in DocumentoGasto.Reporte.cs calls this after reshaping its record.
        /// It then reads a_int_id from the ref document set here.
        /// </summary>
        public string f_str_crearGasto(JObject p_job_gasto, ref doc_documento_gasto p_doc_gasto)
        {
            p_doc_gasto = new doc_documento_gasto(m_int_idUsuario);
            string t_str_res = f_str_prepararDocumento(p_job_gasto, p_doc_gasto);
            if (t_str_res != "") return t_str_res;
            return f_str_finalizarCreacion(p_doc_gasto.f_strInsertar(m_str_uid, m_str_eid), p_job_gasto, p_doc_gasto);
        }
    }

    internal partial class DocumentoOrdenTrabajo : Documento, IDocumentoOrdenTrabajo
    {
        public DocumentoOrdenTrabajo(int p_int_idUsuario, string p_str_eid, string p_str_uid) : base(p_int_idUsuario, p_str_eid, p_str_uid) { }

        /// <summary>
        /// f_str_crearReaperturaOT calls this with a record merged from the reopened order. It
        /// reads the new order's id from the ref document and adds the item to it.
        /// </summary>
        public string f_str_crearOT(JObject p_job_ot, ref doc_documento_ot p_doc_ot)
        {
            p_doc_ot = new doc_documento_ot(m_int_idUsuario);
            string t_str_res = f_str_prepararDocumento(p_job_ot, p_doc_ot);
            if (t_str_res != "") return t_str_res;
            return f_str_finalizarCreacion(p_doc_ot.f_strInsertar(m_str_uid, m_str_eid), p_job_ot, p_doc_ot);
        }
    }

    /// <summary>
    /// Purchase orders: a new doc_documento_ordenCompra, created in the same way.
    /// </summary>
    internal class DocumentoOrdenCompra : Documento, IDocumentoOrdenCompra
    {
        public DocumentoOrdenCompra(int p_int_idUsuario, string p_str_eid, string p_str_uid) : base(p_int_idUsuario, p_str_eid, p_str_uid) { }

        public string f_str_crearOrdenCompra(JObject p_job_ordenCompra, ref doc_documento_ordenCompra p_doc_ordenCompra)
        {
            p_doc_ordenCompra = new doc_documento_ordenCompra(m_int_idUsuario);
            string t_str_res = f_str_prepararDocumento(p_job_ordenCompra, p_doc_ordenCompra);
            if (t_str_res != "") return t_str_res;
            return f_str_finalizarCreacion(p_doc_ordenCompra.f_strInsertar(m_str_uid, m_str_eid), p_job_ordenCompra, p_doc_ordenCompra);
        }
    }

    /// <summary>
    /// Rentals: a new doc_documento_alquiler, created in the same way.
    /// </summary>
    internal class DocumentoAlquiler : Documento, IDocumentoAlquiler
    {
        public DocumentoAlquiler(int p_int_idUsuario, string p_str_eid, string p_str_uid) : base(p_int_idUsuario, p_str_eid, p_str_uid) { }

        /// <summary>
        /// Preparation and finishing are the base document's; only the type built here differs.
        /// </summary>
        public string f_str_crearAlquiler(JObject p_job_alquiler, ref doc_documento_alquiler p_doc_alquiler)
        {
            p_doc_alquiler = new doc_documento_alquiler(m_int_idUsuario);
            string t_str_res = f_str_prepararDocumento(p_job_alquiler, p_doc_alquiler);
            if (t_str_res != "") return t_str_res;
            return f_str_finalizarCreacion(p_doc_alquiler.f_strInsertar(m_str_uid, m_str_eid), p_job_alquiler, p_doc_alquiler);
        }
    }
}
