/*
 * Exposes the duplex communication timeout from the messageDispatcher element as an integer.
 */
using System;
using System.Configuration;

namespace RnD.Common.Configuration.Sections.MessageDispatcher
{
    public class DuplexCommunicationTimeoutElement : ConfigurationElement
    {
        [ConfigurationProperty("value", IsRequired = false)]
        public int WCFTimeout
        {
            // The property is typed int, so a missing value attribute yields 0 and a non-numeric
            // one fails when the section loads.
            get { return Convert.ToInt32(this["value"]); }
        }
    }

    /// <summary>
    /// Summary description for MessageDispatcherConfigSection.
    /// </summary>
    public class MessageDispatcherConfigSection : ConfigurationElement
    {
        [ConfigurationProperty("duplexCommunicationTimeout", IsDefaultCollection = true)]
        public DuplexCommunicationTimeoutElement DuplexCommunicationTimeout => (DuplexCommunicationTimeoutElement)this["duplexCommunicationTimeout"];
    }
}
