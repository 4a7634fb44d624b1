/*
 * Describes named solver configurations, each holding a list of name/value parameters.
 * SolverConfigSection exposes the outer collection, whose entries are keyed and looked up by name.
 * Each entry owns a parameters collection keyed by parameter name. Values are kept as strings for
 * callers to interpret.
 */
using System.Configuration;

namespace RnD.Common.Configuration.Sections.Solver
{
    /// <summary>
    /// Summary description for SolverConfigSection.
    /// </summary>
    public class SolverConfigSection : ConfigurationElement
    {
        [ConfigurationProperty("solverConfigurations")]
        public SolverConfigurationCollection SolverConfigurations => (SolverConfigurationCollection)this["solverConfigurations"];
    }

    public class SolverConfigurationCollection : ConfigurationElementCollection
    {
        protected override ConfigurationElement CreateNewElement()
        {
            return new SolverConfigurationElement();
        }

        protected override object GetElementKey(ConfigurationElement element)
        {
            return ((SolverConfigurationElement)element).Name;
        }

        protected override string ElementName => "solverConfiguration";

        public override ConfigurationElementCollectionType CollectionType => ConfigurationElementCollectionType.BasicMap;

        /// <summary>
        /// Looks up a configuration by its name attribute. BaseGet returns null when no entry has
        /// that name.
        /// </summary>
        public new SolverConfigurationElement this[string aSolverConfigurationName] => (SolverConfigurationElement)BaseGet(aSolverConfigurationName);
    }

    public class SolverConfigurationElement : ConfigurationElement
    {
        [ConfigurationProperty("name", IsKey = true, IsRequired = true)]
        public string Name
        {
            get { return (string)this["name"]; }
            set { this["name"] = value; }
        }

        /// <summary>
        /// Each configuration reads its parameters from its own parameters child element.
        /// </summary>
        [ConfigurationProperty("parameters")]
        public SolverParameterCollection SolverParameters => (SolverParameterCollection)this["parameters"];

    }

    /// <summary>
    /// Unlike the outer collection, this one has no typed indexer, so callers reach parameters by
    /// enumerating or through base members.
    /// </summary>
    public class SolverParameterCollection : ConfigurationElementCollection
    {
        protected override ConfigurationElement CreateNewElement()
        {
            return new SolverParameterElement();
        }

        protected override object GetElementKey(ConfigurationElement element)
        {
            return ((SolverParameterElement)element).Name;
        }

        protected override string ElementName => "parameter";

        public override ConfigurationElementCollectionType CollectionType => ConfigurationElementCollectionType.BasicMap;
    }

    public class SolverParameterElement : ConfigurationElement
    {
        [ConfigurationProperty("name", IsKey = true, IsRequired = true)]
        public string Name
        {
            get { return (string)this["name"]; }
            set { this["name"] = value; }
        }

        /// <summary>
        /// Both name and value are required, so a parameter missing either one stops the section
        /// from loading.
        /// </summary>
        [ConfigurationProperty("value", IsRequired = true)]
        public string Value
        {
            get { return (string)this["value"]; }
            set { this["value"] = value; }
        }

    }
}
