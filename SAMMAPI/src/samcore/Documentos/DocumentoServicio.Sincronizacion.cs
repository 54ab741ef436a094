/*
 * Lists the documents waiting for synchronisation. Each row from the data layer, queried for the
 * current user and eid, becomes a pair of document id and integration point id, in the order
 * returned.
 */
using System;
using System.Collections.Generic;
using System.Data;
using capadatos.samm_datos;
using samcore.Modelos.Documentos;

namespace samcore
{
    public partial interface IDocumentoServicio
    {
        /// <summary>The documents still to be synchronised, each with its integration point.</summary>
        List<DocumentosASincronizar> f_objV_obtenerDocumentosASincronizar();
    }

    internal partial class DocumentoServicio
    {
        public List<DocumentosASincronizar> f_objV_obtenerDocumentosASincronizar()
        {
            List<DocumentosASincronizar> t_lst_documentos = new List<DocumentosASincronizar>();
            // Both columns go through Convert.ToInt32, so each row must hold integer values in
            // id_documento and id_puntoIntegracion.
            foreach (DataRow r_dtr_documento in doc_documento.f_dtt_obtenerDocumentosASincronizar(m_int_idUsuario, m_str_eid).Rows)
            {
                t_lst_documentos.Add(new DocumentosASincronizar
                {
                    id_documento = Convert.ToInt32(r_dtr_documento["id_documento"]),
                    id_puntoIntegracion = Convert.ToInt32(r_dtr_documento["id_puntoIntegracion"])
                });
            }
            return t_lst_documentos;
        }
    }
}
