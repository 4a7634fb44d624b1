namespace RnD.Common.Configuration.Sections.TimedEvents
{
    /// <summary>
    /// Timed events configuration section constants
    /// </summary>
    public static class TimedEventsConfigSectionConsts
    {
        /// <summary>
        /// The timed events configuration section name
        /// </summary>
        public const string TimedEventsConfigSection = "timedEvents";
        /// <summary>
        /// The scheduler section name
        /// </summary>
        public const string Scheduler = "scheduler";
        /// <summary>
        /// The path to the task action executable section name
        /// </summary>
        public const string PathToTaskActionExecutable = "pathToTaskActionExecutable";
        /// <summary>
        /// The username section name
        /// </summary>
        public const string Username = "username";
        /// <summary>
        /// The password section name
        /// </summary>
        public const string Password = "password";
        /// <summary>
        /// The use default settings section name
        /// </summary>
        public const string UseDefaultSettings = "useDefaultSettings";
    }
}
