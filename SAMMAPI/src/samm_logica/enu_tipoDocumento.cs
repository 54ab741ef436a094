namespace samm_logica
{
    /// <summary>The kind of document whose detail is saved: a work order, or an invoice.</summary>
    public enum enu_tipoDocumento
    {
        OT,
        fact
    }
}
