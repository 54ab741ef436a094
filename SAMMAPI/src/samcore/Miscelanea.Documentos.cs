namespace samcore
{
    public partial class Miscelanea
    {
        /// <summary>
        /// Splits a document reference "prefijo-numero" (the prefix may hold '-' itself, as in
        /// "OT-E-708") into prefix and number. A reference carries no state: the state comes back
        /// empty. "" when the reference is well formed, otherwise why not.
        /// </summary>
        public string f_str_deconstruirDocSAMM(string p_str_documentoSamm, ref string p_str_prefijo, ref string p_str_numero, ref string p_str_estado)
        {
            string t_str_referencia = (p_str_documentoSamm ?? "").Trim();
            int t_int_separador = t_str_referencia.LastIndexOf('-');
            if (t_int_separador <= 0 || !int.TryParse(t_str_referencia.Substring(t_int_separador + 1), out _))
            {
                return "El documento_samm '" + p_str_documentoSamm + "' debe tener la forma prefijo-numero";
            }
            p_str_prefijo = t_str_referencia.Substring(0, t_int_separador);
            p_str_numero = t_str_referencia.Substring(t_int_separador + 1);
            p_str_estado = "";
            return "";
        }
    }
}
