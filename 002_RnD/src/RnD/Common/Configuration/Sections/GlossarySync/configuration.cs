/*
 * Describes glossary synchronisation connections as a two-level tree: a list of connection
 * entries, each with its own list of target connection entries. Both levels are keyed by the
 * required displayed attribute and carry a required effective value. Targets may also give an
 * optional license server name. Each collection has a string indexer that finds an entry by its
 * displayed key.
 */
using System.Configuration;

namespace RnD.Common.Configuration.Sections.GlossarySync
{
    #region Nested type: ConnectionElement

    public class ConnectionElement : ConfigurationElement
    {
        [ConfigurationProperty("displayed", IsKey = true, IsRequired = true)]
        public string Displayed
        {
            get { return (string)this["displayed"]; }
            set { this["displayed"] = value; }
        }

        [ConfigurationProperty("effective", IsRequired = true)]
        public string Effective
        {
            get { return (string)this["effective"]; }
            set { this["effective"] = value; }
        }

        /// <summary>
        /// This nested collection means each source connection lists its own targets under a
        /// targetConnections element.
        /// </summary>
        [ConfigurationProperty("targetConnections")]
        public TargetConnectionsCollection TargetConnections => (TargetConnectionsCollection)this["targetConnections"];
    }
    #endregion

    #region Nested type: ConnectionsCollection
    public class ConnectionsCollection : ConfigurationElementCollection
    {
        protected override ConfigurationElement CreateNewElement()
        {
            return new ConnectionElement();
        }

        /// <summary>
        /// The displayed value is the key that the string indexer below uses.
        /// </summary>
        protected override object GetElementKey(ConfigurationElement element)
        {
            return ((ConnectionElement)element).Displayed;
        }

        protected override string ElementName => "connection";

        public override ConfigurationElementCollectionType CollectionType => ConfigurationElementCollectionType.BasicMap;

        /// <summary>
        /// BaseGet returns null for an unknown key, so callers must check the result. The new
        /// modifier hides the inherited property-name indexer within this class.
        /// </summary>
        public new ConnectionElement this[string aConnectionStringName] => (ConnectionElement)BaseGet(aConnectionStringName);
    }
    #endregion

    #region Nested type: TargetConnectionElement

    public class TargetConnectionElement : ConfigurationElement
    {
        [ConfigurationProperty("displayed", IsKey = true, IsRequired = true)]
        public string Displayed
        {
            get { return (string)this["displayed"]; }
            set { this["displayed"] = value; }
        }

        [ConfigurationProperty("effective", IsRequired = true)]
        public string Effective
        {
            get { return (string)this["effective"]; }
            set { this["effective"] = value; }
        }

        /// <summary>
        /// Unlike the other two attributes this one is optional, so a target can leave it out
        /// without failing the load.
        /// </summary>
        [ConfigurationProperty("licenseServerName", IsRequired = false)]
        public string LicenseServerName
        {
            get { return (string)this["licenseServerName"]; }
            set { this["licenseServerName"] = value; }
        }
    }
    #endregion

    #region Nested type: TargetConnectionsCollection

    public class TargetConnectionsCollection : ConfigurationElementCollection
    {
        protected override ConfigurationElement CreateNewElement()
        {
            return new TargetConnectionElement();
        }

        protected override object GetElementKey(ConfigurationElement element)
        {
            return ((TargetConnectionElement)element).Displayed;
        }

        protected override string ElementName => "targetConnection";

        public override ConfigurationElementCollectionType CollectionType => ConfigurationElementCollectionType.BasicMap;

        /// <summary>
        /// This uses the same lookup rule as ConnectionsCollection: the key is displayed, and the
        /// result is null when no entry has it.
        /// </summary>
        public new TargetConnectionElement this[string aConnectionStringName] => (TargetConnectionElement)BaseGet(aConnectionStringName);
    }
    #endregion

    #region Nested type: GlossarySyncConfigSection

    public class GlossarySyncConfigSection : ConfigurationElement
    {
        /// <summary>
        /// This is where the tree starts, under the suite section's glossarySync element.
        /// </summary>
        [ConfigurationProperty("connections", IsDefaultCollection = true)]
        public ConnectionsCollection Connections => ((ConnectionsCollection)(this["connections"]));
    }
    #endregion
}
