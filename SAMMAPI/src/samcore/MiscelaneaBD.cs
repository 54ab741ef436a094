namespace samcore
{
    public static class MiscelaneaBD
    {
        /// <summary>
        /// Makes a text safe to put between quotes in a SQL filter: doubles the quotes. With
        /// <paramref name="p_bol_esLike"/> it also escapes the LIKE wildcards.
        /// </summary>
        public static string f_str_AsegurarSQL(string p_str_valor, bool p_bol_esLike)
        {
            if (p_str_valor == null)
                return "";
            string str_valor = p_str_valor.Replace("'", "''");
            if (p_bol_esLike)
                str_valor = str_valor.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]");
            return str_valor;
        }
    }
}
