namespace samcore
{
    /// <summary>Systems (cat_sistema) of an equipment, as the list the caller turns into JSON.</summary>
    public interface ISistema
    {
        object f_obj_obtenerSistemasXEquipo(int p_int_idEquipo);
    }
}
