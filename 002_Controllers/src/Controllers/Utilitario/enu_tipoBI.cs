namespace Controllers.Utilitario
{
    /// <summary>How the reports (BI) are integrated, as setting tipoReportServices gives it by number.</summary>
    public enum enu_tipoBI
    {
        Popup
    }
}
