namespace RnD.Common.Constants
{
    /// <summary>
    /// Logger instance names
    /// </summary>
    public static class LoggerInstanceNames
    {
        /// <summary>
        /// Logger instance for RnD Glossary Sync.
        /// </summary>
        public const string RnDGlossarySync = "RnD.Glossary.Sync";

    }
}
