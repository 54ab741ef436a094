namespace SAMMAPI.Controllers.Clientes
{
    /// <summary>
    /// Clase que describe los metodos de Anexos.
    /// </summary>
    public interface IArchivos
    {
        /// <summary>
        /// Both identifier and token arrive as strings, not typed values.
        /// </summary>
        string f_str_obtenerArchivo(string p_str_idArchivo, string p_str_token);
    }
}
