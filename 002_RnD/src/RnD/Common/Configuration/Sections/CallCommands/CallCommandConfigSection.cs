/*
 * Maps the EXFN authorization settings and the list of call command entries to typed configuration
 * objects. AuthorizationSection holds one token element with the auth server URL and the request
 * payload. CommandElementCollection holds command entries keyed by their type attribute. Every
 * value is read as a string, so callers parse numbers such as the retry count themselves.
 */
using System.Configuration;

namespace RnD.Common.Configuration.Sections.CallCommands
{
    public class AuthorizationSection : ConfigurationElement
    {
        [ConfigurationProperty("token", IsDefaultCollection = true)]
        public TokenElement Token => (TokenElement)this["token"];
    }

    [ConfigurationCollection(typeof(CommandElement))]
    public class CommandElementCollection : ConfigurationElementCollection
    {
        public override ConfigurationElementCollectionType CollectionType => ConfigurationElementCollectionType.BasicMapAlternate;

        /// <summary>
        /// Returning false lets entries be added or changed in memory after the section is loaded,
        /// instead of the base collection rejecting such changes.
        /// </summary>
        public override bool IsReadOnly()
        {
            return false;
        }

        protected override string ElementName => "command";

        protected override ConfigurationElement CreateNewElement()
        {
            return new CommandElement();
        }

        /// <summary>
        /// The type attribute is the key that tells one command entry from another in lookups.
        /// </summary>
        protected override object GetElementKey(ConfigurationElement element)
        {
            return ((CommandElement)element).Type;
        }

        /// <summary>
        /// The match ignores case, so both &lt;Command&gt; and &lt;command&gt; count as entries.
        /// </summary>
        protected override bool IsElementName(string elementName)
        {
            return elementName.Equals("command", System.StringComparison.InvariantCultureIgnoreCase);
        }
    }

    public class CommandElement : ConfigurationElement
    {
        [ConfigurationProperty("type", IsRequired = false)]
        public string Type
        {
            get { return (string)this["type"]; }
            set { this["type"] = value; }
        }

        /// <summary>
        /// A required attribute such as this one makes loading the section fail with a
        /// configuration error when it is absent.
        /// </summary>
        [ConfigurationProperty("exfnInstanceIp", IsRequired = true)]
        public string EXFNInstanceIp
        {
            get { return (string)this["exfnInstanceIp"]; }
            set { this["exfnInstanceIp"] = value; }
        }

        [ConfigurationProperty("exfnInstanceUrl", IsRequired = true)]
        public string EXFNInstanceUrl
        {
            get { return (string)this["exfnInstanceUrl"]; }
            set { this["exfnInstanceUrl"] = value; }
        }

        [ConfigurationProperty("username", IsRequired = true)]
        public string Username
        {
            get { return (string)this["username"]; }
            set { this["username"] = value; }
        }

        [ConfigurationProperty("password", IsRequired = true)]
        public string Password
        {
            get { return (string)this["password"]; }
            set { this["password"] = value; }
        }

        /// <summary>
        /// This is stored as text, so a non-numeric value is accepted here and only fails where a
        /// caller parses it.
        /// </summary>
        [ConfigurationProperty("retries", IsRequired = true)]
        public string Retries
        {
            get { return (string)this["retries"]; }
            set { this["retries"] = value; }
        }

        [ConfigurationProperty("retryEveryMinutes", IsRequired = true)]
        public string RetryEveryMinutes
        {
            get { return (string)this["retryEveryMinutes"]; }
            set { this["retryEveryMinutes"] = value; }
        }
    }

    public class TokenElement : ConfigurationElement
    {
        [ConfigurationProperty("authServerUrl", IsRequired = true)]
        public string AuthServerUrl
        {
            get { return (string)this["authServerUrl"]; }
            set { this["authServerUrl"] = value; }
        }

        [ConfigurationProperty("serverRequestPayload", IsRequired = true)]
        public string ServerRequestPayload
        {
            get { return (string)this["serverRequestPayload"]; }
            set { this["serverRequestPayload"] = value; }
        }
    }
}
