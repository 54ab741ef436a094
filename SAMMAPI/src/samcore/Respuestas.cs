namespace samcore
{
    /// <summary>Ids put in a reply envelope ("id") to mark its kind.</summary>
    public static class Respuestas
    {
        /// <summary>The envelope reports an error.</summary>
        public const int ERROR = -1;
    }
}
