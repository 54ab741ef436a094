namespace samcore
{
    /// <summary>Operators of the database filters the callers build. None is used yet.</summary>
    public enum enu_operadorbd
    {
    }
}
