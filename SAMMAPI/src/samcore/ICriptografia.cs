namespace samcore
{
    public interface ICriptografia
    {
        /// <summary>Huella de una clave, la que guarda seg_usuario.clave.</summary>
        string f_str_crearHASH(string p_str_texto);
    }
}
