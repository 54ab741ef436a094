namespace Controllers.Utilitario
{
    /// <summary>
    /// Cómo se muestran los reportes de inteligencia de negocio (ajuste tipoReportServices). Con
    /// Popup el token lleva además el nombre, el id y el ente del usuario y la licencia.
    /// </summary>
    public enum enu_tipoBI
    {
        Popup = 1
    }
}
