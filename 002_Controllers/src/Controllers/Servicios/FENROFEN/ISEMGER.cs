#region USING'S


#endregion

namespace Controllers.Servicios.FENROFEN
{
    public interface ISEMGER
    {
        #region METODOS PUBLICOS

        string f_str_generarOTsMensuales();

        #endregion
    }
}
