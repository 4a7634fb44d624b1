namespace RnD.Common.Constants
{
    /// <summary>
    /// The contants for custom function names
    /// </summary>
    public static class CustomFunctions
    {
        /// <summary>
        /// The timed event scheduler
        /// </summary>
        public const string TimedEventScheduler = "TimedEventScheduler";
    }
}
