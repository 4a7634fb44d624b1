namespace RnD.Common.Configuration.Sections.MessageDispatcher
{
    /// <summary>
    /// Message dispatcher configuration section constants
    /// </summary>
    public static class MessageDispatcherConfigSectionConsts
    {
        /// <summary>
        /// Message dispatcher configuration section name
        /// </summary>
        public const string MessageDispatcherConfigSection = "messageDispatcher";

        /// <summary>
        /// Duplex communication timeout section name
        /// </summary>
        public const string DuplexCommunicationTimeoutSection = "duplexCommunicationTimeout";

        /// <summary>
        /// Duplex communication timeout value
        /// </summary>
        public const string DuplexCommunicationTimeoutValue = "value";
    }
}
