namespace RnD.Common.Enums
{
    /// <summary>
    /// Types of event processing
    /// </summary>
    public enum EventManagerType
    {
        /// <summary>
        /// Processing is asynchronous
        /// </summary>
        Asynchronous,
        /// <summary>
        /// Processing is synchronous
        /// </summary>
        Synchronous
    }
}
