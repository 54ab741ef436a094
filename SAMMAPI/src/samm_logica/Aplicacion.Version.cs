namespace samm_logica
{
    public static partial class Aplicacion
    {
        /// <summary>Versión de la lógica de negocio (su ensamblado).</summary>
        public static string f_str_version()
        {
            return typeof(Aplicacion).Assembly.GetName().Version.ToString();
        }
    }
}
