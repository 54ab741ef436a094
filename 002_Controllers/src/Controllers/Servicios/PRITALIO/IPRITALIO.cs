#region USING'S


#endregion

namespace Controllers.Servicios.PRITALIO
{
    public interface IPRITALIO
    {
        #region METODOS PUBLICOS

        string f_str_crearSolicitudLlamada(string p_str_request);

        #endregion
    }
}
