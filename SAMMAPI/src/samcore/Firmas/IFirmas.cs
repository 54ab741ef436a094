using System;
using samcore.Modelos.Utilitario;

namespace samcore
{
    /// <summary>Signatures (images) attached to records, kept in gen_firma.</summary>
    public interface IFirmas
    {
        /// <summary>
        /// Signs a technical report from the app's JSON: {"id_reporte": n, "firma": {"firma": base64,
        /// "formato": type, "codificacion": "base64"}, "fechaFirma": date}. "ok|idFirma"; throws when the request lacks them or the signature is not stored.
        /// </summary>
        string f_str_firmarReporteTecnico(string p_str_request);

        /// <summary>The signature image; null when there is none with that id.</summary>
        ArchivoModel f_obj_obtenerFirmaXId(int p_int_idFirma);

        string f_str_firmarObjeto(int p_int_idObjeto, string p_str_tabla, string p_str_nombre, byte[] p_bte_firma);

        /// <summary>
        /// Stores the signature of record p_int_idObjeto of p_str_tabla. p_bol_reemplazar deactivates the
        /// record's earlier signatures; p_str_aplicacion is the signature's code (where it was signed).
        /// "ok|idFirma" or "error|...".
        /// </summary>
        string f_str_firmarObjeto(int p_int_idObjeto, string p_str_tabla, string p_str_nombre, byte[] p_bte_firma, bool p_bol_reemplazar, string p_str_aplicacion, string p_str_tipoArchivo, DateTime p_dat_fecha);
    }

    public static class FabricaFirmas
    {
        public static IFirmas f_obj_obtenerFirma(string p_str_eid, int p_int_idUsuario)
        {
            return new Firmas(p_str_eid, p_int_idUsuario);
        }
    }
}
