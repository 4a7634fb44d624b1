/*
 * Holds the scheduler settings from the timedEvents element: the task action executable path, the
 * account username and password, and a default-settings flag.
 */
using System.Configuration;

namespace RnD.Common.Configuration.Sections.TimedEvents
{
    public class SchedulerElement : ConfigurationElement
    {
        [ConfigurationProperty("pathToTaskActionExecutable", IsRequired = true)]
        public string PathToTaskActionExecutable
        {
            get { return (string)this["pathToTaskActionExecutable"]; }
            set { this["pathToTaskActionExecutable"] = value; }
        }

        [ConfigurationProperty("username", IsRequired = true)]
        public string Username
        {
            get { return (string)this["username"]; }
            set { this["username"] = value; }
        }

        /// <summary>
        /// Unlike the path and the username, this is optional, so a scheduler entry may have no
        /// password.
        /// </summary>
        [ConfigurationProperty("password", IsRequired = false)]
        public string Password
        {
            get { return (string)this["password"]; }
            set { this["password"] = value; }
        }

        [ConfigurationProperty("useDefaultSettings", IsRequired = false)]
        public bool UseDefaultSettings
        {
            // The attribute is optional and typed bool, so leaving it out yields false rather than
            // a load error.
            get { return (bool)this["useDefaultSettings"]; }
            set { this["useDefaultSettings"] = value; }
        }
    }

    public class TimedEventsSection : ConfigurationElement
    {
        [ConfigurationProperty("scheduler", IsDefaultCollection = true)]
        public SchedulerElement Scheduler => (SchedulerElement)this["scheduler"];
    }
}
