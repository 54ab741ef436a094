namespace samcore
{
    public partial class Miscelanea
    {
        /// <summary>
        /// Fills a mail template: {0}, {1}, ... take the values in order and {sitioWeb} the site's address.
        /// </summary>
        public static string f_str_rellenarPlantillaCorreo(string p_str_plantilla, string[] p_arr_valores, string p_str_sitioWeb)
        {
            string l_str_texto = p_str_plantilla ?? "";
            for (int i = 0; i < p_arr_valores.Length; i++)
            {
                l_str_texto = l_str_texto.Replace("{" + i + "}", p_arr_valores[i]);
            }
            return l_str_texto.Replace("{sitioWeb}", p_str_sitioWeb);
        }
    }
}
