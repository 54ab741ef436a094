/*
 * Declares a contract with one operation that takes a request string and returns a string.
 */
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
