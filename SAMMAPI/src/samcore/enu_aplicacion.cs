namespace samcore
{
    /// <summary>The applications that call the API, as named in the "app" claim of a token.</summary>
    public enum enu_aplicacion
    {
        col,
        hotsite
    }
}
